' Lets the user pick a Word or Excel template stored as an attachment on an Outlook item and opens
' a copy filled with data from a chosen source item. On load the form reads folder and store IDs
' from a per-user registry key and lists the templates in three parallel list boxes holding title,
' description and EntryID. It also shows the first template's description. Clicking LoadDocument
' resolves the template and source items and hands them to LoadFile. LoadFile saves the
' attachment, opens it in a new Word or Excel instance, and writes lookup values, registry user
' details and custom document properties into it. The form closes itself after a load attempt, or
' at once through Button1.
Imports System.IO.FileStream
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

''' <summary>
''' The public fields are filled by the Load handler and read by the click handler and LoadFile, so
''' the form must have loaded before LoadDocument is clicked.
''' </summary>
Public Class frmSpreadsheet
    ''' <summary>
    ''' Late-bound Word or Excel Application that LoadFile creates according to the template type.
    ''' CreateContactFields reads its ActiveDocument, so that method needs this to hold a Word
    ''' instance with an open document.
    ''' </summary>
    Dim objApp As Object

    ''' <summary>
    ''' Point and rectangle layouts passed to the user32 declarations below. RECT goes by reference,
    ''' so DrawText can write back into it when given DT_CALCRECT.
    ''' </summary>
    Private Structure POINTAPI
        Private X As Long
        Private Y As Long
    End Structure

    Private Structure RECT
        Private Left As Long
        Private Top As Long
        Private Right As Long
        Private Bottom As Long
    End Structure

    Private Const DT_CALCRECT As Integer = &H400
    Private Const DT_SINGLELINE As Integer = &H20
    Private Const DT_TOP As Integer = &H0

    Private Const LB_GETTEXTLEN As Integer = &H18A
    Private Const LB_GETTEXT As Integer = &H189
    Private Const LB_ITEMFROMPOINT As Integer = &H1A9
    Private Const LB_GETITEMRECT As Integer = &H198

    Private lbWidth As Long

    ''' <summary>
    ''' The Declare has no Ansi or Unicode modifier and the Alias picks the A entry point, so lpStr
    ''' is marshaled as an ANSI string.
    ''' </summary>
    Private Declare Function DrawText Lib "user32" _
            Alias "DrawTextA" _
            ( _
            ByVal hdc As Long, _
            ByVal lpStr As String, _
            ByVal nCount As Long, _
            lpRect As RECT, _
            ByVal wFormat As Long _
            ) As Long

    ''' <summary>
    ''' ClientToScreen and ScreenToClient convert a point between a window's client coordinates and
    ''' screen coordinates, writing the result back through the by-reference point.
    ''' </summary>
    Private Declare Function ClientToScreen Lib "user32.dll" _
        ( _
        ByVal hWnd As Long, _
        ByRef lpPoint As POINTAPI) As Long

    Private Declare Function GetCursorPos Lib "user32" _
        ( _
        ByVal lpPoint As POINTAPI _
        ) As Long

    Private Declare Function ScreenToClient Lib "user32" _
        ( _
        ByVal hWnd As Long, _
        lpPoint As POINTAPI _
        ) As Long

    ''' <summary>
    ''' LoadFile declares a local variable named oFolder, so its folder lookups use that local and
    ''' not this field.
    ''' </summary>
    Public oFolder As Outlook.MAPIFolder
    Public startFolder As Outlook.MAPIFolder
    Public objMessCol As Outlook.Items
    Public objMess As Outlook.Items
    ''' <summary>
    ''' fid is the EntryID of the account profile folder and sid the ID of the store holding it.
    ''' Both are read from the registry in the Load handler and are used to resolve folders and
    ''' items in the click handler and in LoadFile.
    ''' </summary>
    Public fid As String
    Public sid As String
    ''' <summary>
    ''' Display name of the account profile folder, read from the registry in the Load handler
    ''' alongside fid and sid.
    ''' </summary>
    Public gFolderPath As String
    ''' <summary>
    ''' Outlook Application object created with the form; every folder and item lookup in this form
    ''' goes through its Session, and LoadFile calls Quit on it once a document has been filled.
    ''' </summary>
    Public oOutlook As New Outlook.Application
    Public oVersion As String

    ''' <summary>
    ''' Per-user working folder under the roaming AppData path; template attachments are saved here
    ''' before opening, so SaveAsFile needs this folder to exist.
    ''' </summary>
    Dim gAppPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"

    ''' <summary>
    ''' Untyped, so every member access is late bound. Load reads its Subject, the click handler
    ''' falls back to its EntryID when goMessageID is empty, and it is set to Nothing after each
    ''' load attempt.
    ''' </summary>
    Public gAttachItemDocument

    ''' <summary>
    ''' Load fills List1, List2 and List3 together, so one index gives the title, description and
    ''' template EntryID of the same template; clicking a title shows the matching description in
    ''' Text1.
    ''' </summary>
    Private Sub List1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles List1.Click
        Text1.Text = List2.Items(List1.SelectedIndex)
    End Sub

    Private Sub List1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles List1.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Resolves the selected template item and the source item, then calls LoadFile with the host
    ''' application chosen from the template subject. On Error Resume Next skips any failing COM
    ''' call and carries on, so a failed step does not stop the cleanup at the end, which closes the
    ''' wait form and disposes this form.
    ''' </summary>
    Private Sub LoadDocument_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadDocument.Click

        On Error Resume Next

        ' Hiding first keeps the picker off screen while the wait form and the Office window
        ' appear.
        Me.Hide()

        Dim objMailItm
        Dim myMailItm

        Dim myFrmWait As New frmWait

        myFrmWait.Label1.Text = "Opening Document"
        myFrmWait.Refresh()
        myFrmWait.Show()

        Dim objRDO As Redemption.RDOSession

        ' Redemption session created through a registered ProgID string. Here it is only used to
        ' reach the Drop Downs subfolder of the account profile folder, and it is logged off after
        ' LoadFile returns.
        objRDO = CreateObject("SalesOutlookOMG.RDOSession")

        objRDO.Logon(, , , True, , True)

        ' List3 holds the EntryIDs at the same indexes as the titles in List1, so this is the
        ' template behind the selected title.
        Dim TemplateEntryID As String = List3.Items(List1.SelectedIndex)
        Dim sourceFolder = oOutlook.Session.GetFolderFromID(fid, sid)
        Dim objRDOfolder = objRDO.GetFolderFromID(fid, sid)

        objMailItm = oOutlook.Session.GetItemFromID(TemplateEntryID, sid)
        myMailItm = oOutlook.Session.GetItemFromID(goMessageID, sid)

        ' When goMessageID is empty, the source item is taken instead from gAttachItemDocument's
        ' EntryID in the same store; otherwise the item found by goMessageID stands.
        If goMessageID = "" Then
            myMailItm = oOutlook.Session.GetItemFromID(gAttachItemDocument.EntryID, sid)
        End If

        ' Without a template item nothing is opened. The source item may still be Nothing at this
        ' point, and LoadFile reports that case itself.
        If Not objMailItm Is Nothing Then

            myFrmWait.Label1.Text = "Adding SalesOutlook Fields"
            myFrmWait.Refresh()


            ' The subject decides the host. Any subject containing ".xls", such as "Quote.xls" or
            ' "Quote.xlsx", opens in Excel; every other subject, including "Letter.doc" or
            ' "Notes.txt", goes to Word. Both calls pass the Drop Downs subfolder, whose items
            ' define the fields to fill.
            If InStr(objMailItm.subject, ".xls") > 0 Then
                'excel document
                LoadFile(objMailItm, myMailItm, "Excel", objRDOfolder.Folders("Drop Downs"))

            Else
                'word document
                LoadFile(objMailItm, myMailItm, "Word", objRDOfolder.Folders("Drop Downs"))

            End If

        Else
            MsgBox("Document Template missing or invalid!", MsgBoxStyle.Critical, "SalesOutlook")

        End If

        ' Clearing gAttachItemDocument means the next use of this form needs it set again before
        ' the form loads.
        objMailItm = Nothing
        myMailItm = Nothing
        gAttachItemDocument = Nothing

        ' Pairs with the Logon above; the RDO folder reference is no longer needed once LoadFile
        ' has returned.
        objRDO.Logoff()

        myFrmWait.Hide()
        myFrmWait.Close()
        myFrmWait.Dispose()

        ' The form closes after every attempt, whether or not a document opened, so a new pick
        ' means opening the form again.
        Me.Close()
        MyBase.Dispose()

    End Sub

    ''' <summary>
    ''' Reports whether another process holds the file by trying to open it for read/write with an
    ''' exclusive lock; if the open throws, the file counts as in use. A file that does not exist
    ''' returns False, the Boolean default, because the function value is never assigned on that
    ''' path.
    ''' </summary>
    Public Function FileInUse(ByVal sFile As String) As Boolean

        Dim hFile As Short
        If System.IO.File.Exists(sFile) Then
            Try
                ' FreeFile gives the next unused file number, which FileOpen and FileClose then
                ' share.
                hFile = CShort(FreeFile())
                FileOpen(hFile, sFile, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                ' Closing at once releases the lock taken only to test the file, so a successful
                ' check leaves the file free for the save that follows.
                FileClose(hFile)
                FileInUse = False
            Catch
                FileInUse = True
            End Try
        End If

    End Function

    ''' <summary>
    ''' Saves the first attachment of pFolderMessage, opens it in a new Word or Excel instance
    ''' chosen by pApplication, and fills it from pSourceMessage using field definitions found in
    ''' pDropDowns. Each definition item gives a target name in its Subject, a property name in
    ''' Other, an optional PropertyAccessor schema name in FieldTag, and a Product Group array
    ''' saying where to look the value up. On Error Resume Next skips every failing COM call, so a
    ''' missing field, folder or property leaves that step undone and the loop moves on.
    ''' </summary>
    Sub LoadFile(ByVal pFolderMessage As Object, ByVal pSourceMessage As Object, ByVal pApplication As String, ByVal pDropDowns As Object)

        On Error Resume Next

        Dim objMessageCol
        Dim objMessage

        Dim strFields() As String
        ' Eleven record ID names that are copied from the source item into custom document
        ' properties of the same name; UBound is 10, so the loops over this array run from 0 to
        ' 10.
        strFields = Split("AccountID~ContactID~OppID~Alignment~Team~Account Manager~Inquiry ID~OpportunityProductID~NoteID~ApptID~TaskID", "~")
        Dim lngField As Long

        Dim strFieldValue As String
        Dim strOtherInfo As String
        Dim strFieldTag As String
        Dim strNewValue As String
        Dim objGroup
        Dim objFound

        ' The account profile folder. It is searched directly for "Account Profiles" lookups and
        ' is the parent of the subfolders used for other lookups.
        Dim oFolder = oOutlook.Session.GetFolderFromID(fid, sid)
        Dim oSubFolder
        Dim strSubFolder As String

        Dim strSearchFilter As String
        ' DASL restriction on the named string property RecordType, keeping only the items in the
        ' drop-down folder marked 'Document Management Fields'.
        strSearchFilter = ("@SQL=(""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/RecordType"" = 'Document Management Fields')")

        objMessageCol = pDropDowns.Items.Restrict(strSearchFilter)

        ' Sorting by subject makes the field definitions apply in alphabetical order, so fields
        ' are written and properties added in the same order on every run.
        objMessageCol.Sort("[Subject]")

        Dim objAtt
        ' Only the first attachment of the template item is used; the Attachments collection is
        ' 1-based.
        objAtt = pFolderMessage.Attachments(1)

        ' GetFileName strips any path from the attachment name so the copy lands directly in
        ' gAppPath.
        Dim strAttFileName As String = System.IO.Path.GetFileName(Convert.ToString(objAtt.FileName))

        Dim myFile As String = gAppPath & "\" & strAttFileName

        ' If an earlier copy with this name is still locked, for example open in Word, a prefix
        ' from Rnd gives a new name such as "0.53Quote.doc" instead of touching the locked file.
        If FileInUse(myFile) Then
            myFile = gAppPath & "\" & Rnd(2).ToString & strAttFileName
        End If

        ' Deleting first lets SaveAsFile write a fresh copy; File.Delete does nothing when the
        ' file is absent.
        System.IO.File.Delete(myFile)

        objAtt.SaveAsFile(myFile)

        ' Only the Word branch sets oDoc; the Excel branch reaches its custom properties through
        ' ActiveWorkbook instead.
        Dim oDoc As Microsoft.Office.Interop.Word.Document = Nothing

        ' Without a source item nothing is opened, and only the error message in the Else branch
        ' is shown.
        If Not pSourceMessage Is Nothing Then
            Select Case pApplication

                Case "Word"
                    'Word Document

                    objApp = New Microsoft.Office.Interop.Word.Application
                    objApp.Activate()

                    objApp.Documents.Open(myFile)

                    ' Opening the copy makes it the ActiveDocument, which oDoc captures for the
                    ' custom property calls in this branch.
                    oDoc = objApp.ActiveDocument

                    For Each objMessage In objMessageCol

                        ' Adds the form's default user properties to the definition item so that
                        ' the Other, FieldTag and Product Group reads below can find them.
                        objMessage.UserProperties.AddDefaultFormProperties()

                        ' All four values are reset on each pass. Under Resume Next a failed read
                        ' leaves the variable unchanged, so without the reset one definition's
                        ' value could carry into the next field.
                        strFieldValue = ""
                        strFieldTag = ""
                        strOtherInfo = ""
                        strNewValue = ""

                        strOtherInfo = objMessage.UserProperties("Other").Value
                        strFieldTag = objMessage.UserProperties("FieldTag").Value
                        ' Product Group holds an array. Element 0 says where to look, either the
                        ' literal "Account Profiles" or the name of a subfolder of the profile
                        ' folder. Element 1 names the property that links the source item to the
                        ' lookup item. With fewer than two elements the value comes straight from
                        ' the source item.
                        objGroup = New String() {}
                        objGroup = objMessage.UserProperties("Product Group").Value

                        ' UBound greater than 0 means the array has at least two elements, so both
                        ' the location and the key property are present.
                        If UBound(objGroup) > 0 Then

                            ' The profile folder itself is searched for the item whose property
                            ' named by element 1 equals the source item's value of that same
                            ' property. Single quotes are doubled for the filter, so O'Brien
                            ' becomes 'O''Brien'. The value is then the found item's user property
                            ' named by Other.
                            If objGroup(0) = "Account Profiles" Then
                                'get value from another site

                                objFound = oFolder.Items.Find("[" & objGroup(1) & "] = '" & Replace(pSourceMessage.UserProperties(objGroup(1)).Value, "'", "''") & "'")

                                strFieldValue = objFound.UserProperties(strOtherInfo).Value

                                ' Closing with olDiscard drops any change made to the looked-up
                                ' item while reading it.
                                objFound.close(Outlook.OlInspectorClose.olDiscard)
                                objFound = Nothing

                            Else
                                'Get value from source folder

                                oSubFolder = oFolder.Folders(objGroup(0))

                                ' If no subfolder has the full name, the name is tried again
                                ' without its first two characters, so "1 Contacts" falls back to
                                ' "Contacts"; Mid keeps up to 99 characters from the third on.
                                If oSubFolder Is Nothing Then
                                    strSubFolder = ""

                                    strSubFolder = Mid(objGroup(0), 3, 99)

                                    oSubFolder = oFolder.Folders(strSubFolder)

                                End If

                                Err.Clear()
                                ' Same key match as the "Account Profiles" case, but run in the
                                ' chosen subfolder.
                                objFound = oSubFolder.Items.Find("[" & objGroup(1) & "] = '" & Replace(pSourceMessage.UserProperties(objGroup(1)).Value, "'", "''") & "'")

                                ' An empty FieldTag reads the user property named by Other.
                                ' Otherwise the schema name in FieldTag is read through the
                                ' PropertyAccessor, so either kind of property can feed a field.
                                If strFieldTag = "" Then
                                    strFieldValue = objFound.UserProperties(strOtherInfo).Value
                                End If

                                If strFieldTag <> "" Then
                                    Dim myprops = objFound.PropertyAccessor
                                    strFieldValue = myprops.GetProperty(strFieldTag)
                                    myprops = Nothing
                                End If

                                objFound.close(Outlook.OlInspectorClose.olDiscard)
                                objFound = Nothing
                                oSubFolder = Nothing

                            End If

                        Else
                            'No Source Field Needed, just use object and value only

                            If strFieldTag = "" Then
                                ' Direct case: the source item itself supplies the value, by Other
                                ' or by FieldTag under the same rule as the lookup case.
                                strFieldValue = pSourceMessage.UserProperties(strOtherInfo).Value
                            End If

                            'Need to take field from Pick List and copy value of source message tag to Pick list's other.

                            If strFieldTag <> "" Then
                                Dim myprops = pSourceMessage.PropertyAccessor
                                strFieldValue = myprops.GetProperty(strFieldTag)
                                myprops = Nothing
                            End If

                        End If

                        ' Empty values are not written, so the template's own text stays in that
                        ' field. The custom property below is still added, with an empty value,
                        ' because strNewValue was reset at the top of the pass.
                        If strFieldValue <> "" Then

                            strNewValue = ""
                            strNewValue = strFieldValue
                            ' CRLF pairs become "~" here, and the document-wide replace near the
                            ' end of this branch turns every "~" into a paragraph mark. A "~"
                            ' already in the data therefore becomes a paragraph break too.
                            strNewValue = Replace(strNewValue, vbCrLf, "~")
                            ' Clearing here means each Err.Number check inside the Select sees
                            ' only the form field write. When that write fails, the text goes into
                            ' the bookmark with the same name instead.
                            Err.Clear()

                            'Pop Field versus Bookmark
                            Select Case objApp.ActiveDocument.FormFields(objMessage.Subject).Type
                                Case "70" 'Text Field
                                    objApp.ActiveDocument.FormFields(objMessage.Subject).Result = strNewValue

                                    If Err.Number <> 0 Then objApp.ActiveDocument.Bookmarks(objMessage.Subject).Range.Text = strNewValue

                                Case "71" 'Check Box
                                    ' Text that CBool cannot convert raises an error, and the
                                    ' bookmark fallback then writes the raw text.
                                    objApp.ActiveDocument.FormFields(objMessage.Subject).CheckBox.Value = CBool(strNewValue)

                                    If Err.Number <> 0 Then objApp.ActiveDocument.Bookmarks(objMessage.Subject).Range.Text = strNewValue

                                Case "83" 'Drop Down Field

                                    objApp.ActiveDocument.FormFields(objMessage.Subject).DropDown.Value = strNewValue

                                    If Err.Number <> 0 Then objApp.ActiveDocument.Bookmarks(objMessage.Subject).Range.Text = strNewValue
                                Case Else
                                    objApp.ActiveDocument.FormFields(objMessage.Subject).Result = strNewValue

                                    If Err.Number <> 0 Then objApp.ActiveDocument.Bookmarks(objMessage.Subject).Range.Text = strNewValue

                            End Select

                        End If

                        ' The custom property is named by the definition's Other value and holds
                        ' the value written above, so the document keeps a copy of each filled
                        ' value.
                        Err.Clear()
                        Dim strNewField As String = objMessage.UserProperties("Other").Value
                        Err.Clear()
                        Dim objDocProps = oDoc.CustomDocumentProperties

                        objDocProps.Add(Name:=strNewField, LinkToContent:=False, Type:=MsoDocProperties.msoPropertyTypeString, Value:=strNewValue)
                        objDocProps = Nothing

                        ' Err was cleared just before, so this reports only a failure of the
                        ' property lines. It shows the error text with the property name, and the
                        ' loop carries on.
                        If Err.Number > 0 Then
                            MsgBox(Err.Description & " Field " & strNewField)
                        End If

                        ' Closing with olDiscard means the properties added by
                        ' AddDefaultFormProperties are never saved back to the item.
                        objMessage.close(Outlook.OlInspectorClose.olDiscard)
                        objMessage = Nothing

                    Next

                    ' The Word branch adds only the IDs for which the source item has a non-empty
                    ' value; & "" turns a missing value into an empty string.
                    For lngField = 0 To UBound(strFields)

                        If pSourceMessage.UserProperties(strFields(lngField)).Value <> "" Then
                            Dim objDocProps = oDoc.CustomDocumentProperties
                            objDocProps.Add(Name:=strFields(lngField), LinkToContent:=False, _
                                Type:=MsoDocProperties.msoPropertyTypeString, _
                                Value:=pSourceMessage.UserProperties(strFields(lngField)).Value & "")
                            objDocProps = Nothing
                        End If

                    Next

                    oSubFolder = Nothing
                    objFound = Nothing

                    Dim RegKey As Microsoft.Win32.RegistryKey
                    ' User details come from the per-user registry key. CreateSubKey opens the key
                    ' and creates it empty if it is absent; a missing value reads as Nothing, and
                    ' Convert.ToString turns that into an empty string.
                    RegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0" & _
                                                     "\Outlook\Options\SalesOutlook")

                    ' Each user detail is stored twice: as a custom property, and in the form
                    ' field of the same name. A template without that form field just skips the
                    ' write.
                    Dim objDocProps2 = oDoc.CustomDocumentProperties

                    objDocProps2.Add(Name:="UserName", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserName")))

                    objApp.ActiveDocument.FormFields("UserName").Result = Convert.ToString(RegKey.GetValue("UserName") & "")

                    objDocProps2.Add(Name:="UserFirstName", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserFirstName")))

                    objApp.ActiveDocument.FormFields("UserFirstName").Result = Convert.ToString(RegKey.GetValue("UserFirstName") & "")

                    objDocProps2.Add(Name:="UserLastName", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserLastName")))

                    objApp.ActiveDocument.FormFields("UserLastName").Result = Convert.ToString(RegKey.GetValue("UserLastName") & "")

                    objDocProps2.Add(Name:="UserJobTitle", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserJobTitle")))

                    objApp.ActiveDocument.FormFields("UserJobTitle").Result = Convert.ToString(RegKey.GetValue("UserJobTitle") & "")

                    objDocProps2.Add(Name:="UserDepartment", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserDepartment")))

                    objApp.ActiveDocument.FormFields("UserDepartment").Result = Convert.ToString(RegKey.GetValue("UserDepartment") & "")

                    objDocProps2.Add(Name:="UserCompanyName", LinkToContent:=False, _
                           Type:=MsoDocProperties.msoPropertyTypeString, _
                           Value:=Convert.ToString(RegKey.GetValue("UserCompanyName") & ""))

                    objApp.ActiveDocument.FormFields("UserCompanyName").Result = Convert.ToString(RegKey.GetValue("UserCompanyName") & "")

                    objDocProps2.Add(Name:="UserCompanyAddress", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserCompanyAddress")))

                    objApp.ActiveDocument.FormFields("UserCompanyAddress").Result = Convert.ToString(RegKey.GetValue("UserCompanyAddress") & "")

                    objDocProps2.Add(Name:="UserCompanyAddress2", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserCompanyAddress2")))

                    objApp.ActiveDocument.FormFields("UserCompanyAddress2").Result = Convert.ToString(RegKey.GetValue("UserCompanyAddress2") & "")

                    objDocProps2.Add(Name:="UserCompanyAddress3", LinkToContent:=False, _
                           Type:=MsoDocProperties.msoPropertyTypeString, _
                           Value:=Convert.ToString(RegKey.GetValue("UserCompanyAddress3")))

                    objApp.ActiveDocument.FormFields("UserCompanyAddress3").Result = Convert.ToString(RegKey.GetValue("UserCompanyAddress3") & "")

                    objDocProps2.Add(Name:="UserPhoneOffice", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserPhoneOffice")))

                    objApp.ActiveDocument.FormFields("UserPhoneOffice").Result = Convert.ToString(RegKey.GetValue("UserPhoneOffice") & "")

                    objDocProps2.Add(Name:="UserPhoneCell", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserPhoneCell")))

                    objApp.ActiveDocument.FormFields("UserPhoneCell").Result = Convert.ToString(RegKey.GetValue("UserPhoneCell") & "")

                    objDocProps2.Add(Name:="UserFax", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserFax")))

                    objApp.ActiveDocument.FormFields("UserFax").Result = Convert.ToString(RegKey.GetValue("UserFax") & "")

                    objDocProps2.Add(Name:="UserEmail1", LinkToContent:=False, _
                           Type:=MsoDocProperties.msoPropertyTypeString, _
                           Value:=Convert.ToString(RegKey.GetValue("UserEmail1")))

                    objApp.ActiveDocument.FormFields("UserEmail1").Result = Convert.ToString(RegKey.GetValue("UserEmail1") & "")

                    objDocProps2.Add(Name:="UserEmail2", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserEmail2")))

                    objApp.ActiveDocument.FormFields("UserEmail2").Result = Convert.ToString(RegKey.GetValue("UserEmail2") & "")

                    objDocProps2.Add(Name:="UserSalutation", LinkToContent:=False, _
                           Type:=MsoDocProperties.msoPropertyTypeString, _
                           Value:=Convert.ToString(RegKey.GetValue("UserSalutation")))

                    objApp.ActiveDocument.FormFields("UserSalutation").Result = Convert.ToString(RegKey.GetValue("UserSalutation") & "")

                    objDocProps2.Add(Name:="UserClosing", LinkToContent:=False, _
                           Type:=MsoDocProperties.msoPropertyTypeString, _
                           Value:=Convert.ToString(RegKey.GetValue("UserClosing")))

                    objApp.ActiveDocument.FormFields("UserClosing").Result = Convert.ToString(RegKey.GetValue("UserClosing") & "")
                    ' Closing the key releases its handle once all fifteen user values have been
                    ' read.
                    RegKey.Close()

                    objDocProps2 = Nothing

                    'TargetFolder

                    Dim objDocProps3 = oDoc.CustomDocumentProperties

                    ' Three fixed properties follow: the target folder path held in
                    ' gTargetFolderPath, the host name, and a Boolean Posted flag that starts as
                    ' False.
                    objDocProps3.Add(Name:="TargetFolder", LinkToContent:=False, _
                        Type:=MsoDocProperties.msoPropertyTypeString, _
                        Value:=gTargetFolderPath)
                    objDocProps3 = Nothing

                    Dim objDocProps4 = oDoc.CustomDocumentProperties

                    objDocProps4.Add(Name:="DocumentType", LinkToContent:=False, _
                        Type:=MsoDocProperties.msoPropertyTypeString, _
                        Value:="Word")

                    objDocProps4 = Nothing

                    Dim objDocProps5 = oDoc.CustomDocumentProperties

                    objDocProps5.Add(Name:="Posted", LinkToContent:=False, _
                        Type:=MsoDocProperties.msoPropertyTypeBoolean, _
                        Value:=False)

                    objDocProps5 = Nothing

                    ' Replace:=2 is Word's replace-all setting, so every "~" left by the field
                    ' loop becomes a paragraph mark "^p".
                    objApp.ActiveDocument.Range.Find.Execute(FindText:="~", ReplaceWith:="^p", Replace:=2)

                    ' Fields are updated in two passes by type, every type 85 field first and then
                    ' every type 3 field, both after all properties and form results are written.
                    For Each fldTest As Object In objApp.ActiveDocument.Fields
                        If fldTest.Type = 85 Then
                            fldTest.Update()
                        End If
                    Next

                    For Each fldTest As Object In objApp.ActiveDocument.Fields
                        If fldTest.Type = 3 Then
                            fldTest.Update()
                        End If
                    Next

                    ' The window is shown only after the filling is done, so the user first sees
                    ' the finished document.
                    objApp.Activate()
                    objApp.Visible = True

                    ' Marks the Normal template as unchanged so Word does not prompt to save it
                    ' when it closes.
                    objApp.NormalTemplate.Saved = True

                    '***************************************
                Case "Excel"
                    'Excel Document

                    objApp = New Microsoft.Office.Interop.Excel.Application
                    objApp.Activate()

                    ' Opening the copy makes it ActiveWorkbook. ActiveSheet is the sheet that was
                    ' active when the workbook was saved, and all cell writes below go to that
                    ' sheet.
                    objApp.Workbooks.Open(myFile)

                    For Each objMessage In objMessageCol

                        objMessage.UserProperties.AddDefaultFormProperties()

                        Err.Clear()

                        ' Reset each pass, as in the Word branch, so a failed read cannot reuse
                        ' the previous definition's value.
                        strFieldValue = ""
                        strFieldTag = ""
                        strOtherInfo = ""

                        strOtherInfo = objMessage.UserProperties("Other").Value
                        strFieldTag = objMessage.UserProperties("FieldTag").Value

                        objGroup = New String() {}
                        objGroup = objMessage.UserProperties("Product Group").Value

                        ' Same Product Group rule as the Word branch: two or more elements mean a
                        ' lookup through the profile folder or one of its subfolders.
                        If UBound(objGroup) > 0 Then

                            If objGroup(0) = "Account Profiles" Then

                                ' Matches on the property named by element 1, with single quotes
                                ' doubled, in the profile folder itself.
                                objFound = oFolder.Items.Find("[" & objGroup(1) & "] = '" & Replace(pSourceMessage.UserProperties(objGroup(1)).Value, "'", "''") & "'")

                                strFieldValue = objFound.UserProperties(strOtherInfo).Value

                                objFound.close(Outlook.OlInspectorClose.olDiscard)
                                objFound = Nothing

                            Else

                                oSubFolder = oFolder.Folders(objGroup(0))

                                If oSubFolder Is Nothing Then
                                    strSubFolder = ""

                                    ' Retries the subfolder name without its first two characters,
                                    ' so "1 Contacts" becomes "Contacts".
                                    strSubFolder = Mid(objGroup(0), 3, 99)

                                    oSubFolder = oFolder.Folders(strSubFolder)

                                End If

                                Err.Clear()
                                objFound = oSubFolder.Items.Find("[" & objGroup(1) & "] = '" & Replace(pSourceMessage.UserProperties(objGroup(1)).Value, "'", "''") & "'")

                                Err.Clear()
                                ' The Excel branch reads Other first and falls back to the
                                ' FieldTag schema name only when that result is empty. The Word
                                ' branch instead picks one source by whether FieldTag is empty.
                                strFieldValue = objFound.UserProperties(strOtherInfo).Value

                                If strFieldValue = "" Then
                                    Err.Clear()
                                    Dim myprops = objFound.PropertyAccessor
                                    strFieldValue = myprops.GetProperty(strFieldTag)
                                End If

                                objFound.close(Outlook.OlInspectorClose.olDiscard)
                                objFound = Nothing
                                oSubFolder = Nothing

                            End If

                        Else

                            Err.Clear()
                            ' The source item supplies the value directly, by Other first and then
                            ' by FieldTag if that is empty.
                            strFieldValue = pSourceMessage.UserProperties(strOtherInfo).Value

                            If strFieldValue = "" Then

                                Dim myprops = pSourceMessage.PropertyAccessor
                                strFieldValue = myprops.GetProperty(strFieldTag)
                                myprops = Nothing

                            End If

                        End If

                        strNewValue = ""

                        strNewValue = strFieldValue

                        ' CRLF pairs become "~", and then every "~" becomes a line feed, the
                        ' in-cell line break Excel uses. Two lines joined by CRLF end up joined by
                        ' a single LF, and any "~" already in the data also turns into a line
                        ' break.
                        strNewValue = Replace(strNewValue, vbCrLf, "~")
                        strNewValue = Replace(strNewValue, "~", Chr(10))

                        ' The definition's Subject is used as a range reference on the active
                        ' sheet, such as a defined name or an address like "B4". Unlike the Word
                        ' branch, empty values are written too, clearing that cell; a reference
                        ' the sheet cannot resolve makes the write fail, and it is skipped.
                        objApp.ActiveSheet.Range(objMessage.Subject).value = strNewValue

                        'Editable Document Properties

                        Dim strNewField As String
                        strNewField = objMessage.UserProperties("Other").Value

                        Dim objFieldProps = objApp.ActiveWorkbook.CustomDocumentProperties

                        ' Added for every definition, empty or not, under the definition's Other
                        ' name.
                        objFieldProps.Add(name:=strNewField, LinkToContent:=False, Type:=MsoDocProperties.msoPropertyTypeString, Value:=strNewValue)
                        objFieldProps = Nothing

                        objMessage.close(Outlook.OlInspectorClose.olDiscard)
                        objMessage = Nothing

                    Next

                    'RegKey Document Properties
                    Dim RegKey As Microsoft.Win32.RegistryKey
                    ' Same per-user registry key and empty-string handling as the Word branch;
                    ' here each value goes to a custom property and to the range with the same
                    ' name on the active sheet.
                    RegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0" & _
                                                    "\Outlook\Options\SalesOutlook")

                    Dim objDocProps = objApp.ActiveWorkbook.CustomDocumentProperties
                    objDocProps.Add(Name:="UserName", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserName")))

                    ' This write has no & ""; Convert.ToString still returns an empty string for a
                    ' missing value.
                    objApp.ActiveSheet.Range("UserName").value = Convert.ToString(RegKey.GetValue("UserName"))

                    objDocProps.Add(Name:="UserFirstName", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserFirstName")))

                    objApp.ActiveSheet.Range("UserFirstName").Value = Convert.ToString(RegKey.GetValue("UserFirstName") & "")

                    objDocProps.Add(Name:="UserLastName", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserLastName")))

                    objApp.ActiveSheet.Range("UserLastName").Value = Convert.ToString(RegKey.GetValue("UserLastName") & "")

                    objDocProps.Add(Name:="UserJobTitle", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserJobTitle")))

                    objApp.ActiveSheet.Range("UserJobTitle").Value = Convert.ToString(RegKey.GetValue("UserJobTitle") & "")

                    objDocProps.Add(Name:="UserDepartment", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserDepartment")))

                    objApp.ActiveSheet.Range("UserDepartment").Value = Convert.ToString(RegKey.GetValue("UserDepartment") & "")

                    objDocProps.Add(Name:="UserCompanyName", LinkToContent:=False, _
                           Type:=MsoDocProperties.msoPropertyTypeString, _
                           Value:=Convert.ToString(RegKey.GetValue("UserCompanyName") & ""))

                    objApp.ActiveSheet.Range("UserCompanyName").Value = Convert.ToString(RegKey.GetValue("UserCompanyName") & "")

                    objDocProps.Add(Name:="UserCompanyAddress", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserCompanyAddress")))

                    objApp.ActiveSheet.Range("UserCompanyAddress").Value = Convert.ToString(RegKey.GetValue("UserCompanyAddress") & "")

                    objDocProps.Add(Name:="UserCompanyAddress2", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserCompanyAddress2")))

                    objApp.ActiveSheet.Range("UserCompanyAddress2").Value = Convert.ToString(RegKey.GetValue("UserCompanyAddress2") & "")

                    objDocProps.Add(Name:="UserCompanyAddress3", LinkToContent:=False, _
                           Type:=MsoDocProperties.msoPropertyTypeString, _
                           Value:=Convert.ToString(RegKey.GetValue("UserCompanyAddress3")))

                    objApp.ActiveSheet.Range("UserCompanyAddress3").Value = Convert.ToString(RegKey.GetValue("UserCompanyAddress3") & "")

                    objDocProps.Add(Name:="UserPhoneOffice", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserPhoneOffice")))

                    objApp.ActiveSheet.Range("UserPhoneOffice").Value = Convert.ToString(RegKey.GetValue("UserPhoneOffice") & "")

                    objDocProps.Add(Name:="UserPhoneCell", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserPhoneCell")))

                    objApp.ActiveSheet.Range("UserPhoneCell").Value = Convert.ToString(RegKey.GetValue("UserPhoneCell") & "")

                    objDocProps.Add(Name:="UserFax", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserFax")))

                    objApp.ActiveSheet.Range("UserFax").Value = Convert.ToString(RegKey.GetValue("UserFax") & "")

                    objDocProps.Add(Name:="UserEmail1", LinkToContent:=False, _
                           Type:=MsoDocProperties.msoPropertyTypeString, _
                           Value:=Convert.ToString(RegKey.GetValue("UserEmail1")))

                    objApp.ActiveSheet.Range("UserEmail1").Value = Convert.ToString(RegKey.GetValue("UserEmail1") & "")

                    objDocProps.Add(Name:="UserEmail2", LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=Convert.ToString(RegKey.GetValue("UserEmail2")))

                    objApp.ActiveSheet.Range("UserEmail2").Value = Convert.ToString(RegKey.GetValue("UserEmail2") & "")

                    objDocProps.Add(Name:="UserSalutation", LinkToContent:=False, _
                           Type:=MsoDocProperties.msoPropertyTypeString, _
                           Value:=Convert.ToString(RegKey.GetValue("UserSalutation")))

                    objApp.ActiveSheet.Range("UserSalutation").Value = Convert.ToString(RegKey.GetValue("UserSalutation") & "")

                    objDocProps.Add(Name:="UserClosing", LinkToContent:=False, _
                           Type:=MsoDocProperties.msoPropertyTypeString, _
                           Value:=Convert.ToString(RegKey.GetValue("UserClosing")))

                    objApp.ActiveSheet.Range("UserClosing").Value = Convert.ToString(RegKey.GetValue("UserClosing") & "")
                    ' Closes the registry handle after the last user value is read.
                    RegKey.Close()

                    objDocProps = Nothing

                    ' The Excel branch adds all eleven IDs, even empty ones, unlike the Word
                    ' branch, which skips empty values.
                    For lngField = 0 To UBound(strFields)

                        Dim objDocProps1 = objApp.ActiveWorkbook.CustomDocumentProperties

                        objDocProps1.Add(name:=strFields(lngField), LinkToContent:=False, _
                            Type:=MsoDocProperties.msoPropertyTypeString, _
                            Value:=pSourceMessage.UserProperties(strFields(lngField)).Value & "")

                        objDocProps1 = Nothing

                    Next

                    'TargetFolder
                    Dim objDocProps2 = objApp.ActiveWorkbook.CustomDocumentProperties

                    ' Same three fixed properties as in the Word branch: target folder path, host
                    ' name "Excel", and Posted set to False.
                    objDocProps2.Add(name:="TargetFolder", LinkToContent:=False, _
                        Type:=MsoDocProperties.msoPropertyTypeString, _
                        Value:=gTargetFolderPath)
                    objDocProps2 = Nothing

                    Dim objDocProps3 = objApp.ActiveWorkbook.CustomDocumentProperties

                    objDocProps3.Add(name:="DocumentType", LinkToContent:=False, _
                        Type:=MsoDocProperties.msoPropertyTypeString, _
                        Value:="Excel")

                    objDocProps3 = Nothing

                    Dim objDocProps4 = objApp.ActiveWorkbook.CustomDocumentProperties

                    objDocProps4.Add(name:="Posted", LinkToContent:=False, _
                        Type:=MsoDocProperties.msoPropertyTypeBoolean, _
                        Value:=False)

                    objDocProps4 = Nothing

            End Select

        Else

            ' Reached when no source item could be resolved; no Office instance is started on this
            ' path.
            MsgBox("Invalid Source Message Encountered!" & (Chr(13) & "Please verify your SalesOutlook Folder Settings under Tools|Options."), MsgBoxStyle.Critical, "SalesOutlook")

        End If

        ' Runs after either branch or the error message, once all reads from Outlook items are
        ' finished.
        oOutlook.Quit()
        ' The Office window stays open for the user with the filled document.
        objApp.Visible = True
        objApp.NormalTemplate.Saved = True
        objAtt = Nothing
        objMessageCol = Nothing
        objMessage = Nothing
        strFieldValue = ""
        oFolder = Nothing
        objFound = Nothing

        With objApp
            ' Turns off that instance's alert prompts before this form lets go of its reference.
            .DisplayAlerts = False
        End With

        ' ReleaseComObject drops this form's runtime wrapper for the Office application and
        ' GC.Collect clears other unreferenced wrappers; the Office process and its open document
        ' keep running.
        System.Runtime.InteropServices.Marshal.ReleaseComObject(objApp)
        System.GC.Collect()
        ' After this, TypeName(objApp) returns "Nothing", so the check below skips its release and
        ' the message box shows "Nothing".
        objApp = Nothing

        'dont forget this part 
        If TypeName(objApp) <> "Nothing" Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objApp)
            System.GC.Collect()
        End If

        MsgBox(TypeName(objApp))

    End Sub

    ''' <summary>
    ''' Rebuilds a fixed set of contact-related custom properties in objApp's active document from
    ''' MyItem's MAPI properties. Both arguments must be set, because either one being Nothing exits
    ''' at once. objApp must hold a Word application with an open document.
    ''' </summary>
    Public Sub CreateContactFields(ByVal Item, ByVal MyItem)

        On Error Resume Next

        If TypeName(Item) = "Nothing" Then Exit Sub
        If TypeName(MyItem) = "Nothing" Then Exit Sub

        Dim objSafeContactItem

        ' Each item is wrapped in an object created through a registered ProgID string; the
        ' wrapper for Item is the one used below to look up a named property ID.
        objSafeContactItem = CreateObject("SalesOutlookOMG.SafeContactItem")
        objSafeContactItem.Item = Item

        Dim objSafeContact

        objSafeContact = CreateObject("SalesOutlookOMG.SafeContactItem")
        objSafeContact.Item = MyItem

        Dim lngFieldCount As String = 30

        Dim oProps As DocumentProperties

        ' Every listed name is deleted first, and a Delete for an absent name fails and is
        ' skipped. Names such as Birthday, Anniversary, Car Phone, Middle Name and the Mailing
        ' Address parts are deleted but not added back, so they end up absent from the document.
        oProps = objApp.ActiveDocument.CustomDocumentProperties

        With oProps
            oProps("Email1Address").Delete()
            oProps("Email2Address").Delete()
            oProps("Email3Address").Delete()
            oProps("EMail1DisplayName").Delete()
            oProps("EMail2DisplayName").Delete()
            oProps("EMail3DisplayName").Delete()
            oProps("Anniversary").Delete()
            oProps("Assistant Name").Delete()
            oProps("Birthday").Delete()
            oProps("Business Telephone2").Delete()
            oProps("Business Address City").Delete()
            oProps("Business Address Country").Delete()
            oProps("Business Postal Code").Delete()
            oProps("Business PO Box").Delete()
            oProps("Business State").Delete()
            oProps("Business Street").Delete()
            oProps("Business Fax").Delete()
            oProps("Business Telephone").Delete()
            oProps("Car Phone").Delete()
            oProps("Company Name").Delete()
            oProps("Department").Delete()
            oProps("First Name").Delete()
            oProps("Home Address Street").Delete()
            oProps("Home Address City").Delete()
            oProps("Home Address State").Delete()
            oProps("Home Address Zip").Delete()
            oProps("Home Address Country").Delete()
            oProps("Home Address PO Box").Delete()
            oProps("Home Fax").Delete()
            oProps("Home Phone").Delete()
            oProps("Job Title").Delete()
            oProps("Last Name").Delete()
            oProps("Middle Name").Delete()
            oProps("Mobile Phone").Delete()
            oProps("Nick Name").Delete()
            oProps("Office Phone").Delete()
            oProps("Other Address Street").Delete()
            oProps("Other Address City").Delete()
            oProps("Other Address State").Delete()
            oProps("Other Address Zip").Delete()
            oProps("Other Address Country").Delete()
            oProps("Other Address PO Box").Delete()
            oProps("Mailing Address Street").Delete()
            oProps("Mailing Address City").Delete()
            oProps("Mailing Address State").Delete()
            oProps("Mailing Address Zip").Delete()
            oProps("Mailing Address Country").Delete()
            oProps("Mailing Address PO Box").Delete()
            oProps("Mailing Address").Delete()
            oProps("Other Fax").Delete()
            oProps("Other Phone").Delete()
            oProps("Spouse").Delete()
            oProps("Title").Delete()
            oProps("Web Page").Delete()
            oProps("FileAs").Delete()
        End With

        oProps = Nothing
        ' The collection is fetched again after the deletions, and the Add calls below use this
        ' fresh reference.
        oProps = objApp.ActiveDocument.CustomDocumentProperties

        Dim oPA As Outlook.PropertyAccessor
        Dim strGUID As String

        ' Values are read from MyItem through its PropertyAccessor. When GetProperty fails for a
        ' property the item lacks, Resume Next skips that whole Add statement, so the name is left
        ' absent rather than empty.
        oPA = MyItem.PropertyAccessor
        ' Namespace prefix for the named string properties Email1EmailAddress through
        ' Email3EmailAddress; the other properties use fixed proptag or id URLs.
        strGUID = "http://schemas.microsoft.com/mapi/string/{00062004-0000-0000-C000-000000000046}/"

        With oProps
            Dim strFileUnderTag As String = objSafeContactItem.GetIDsFromNames("{00062004-0000-0000-C000-000000000046}", &H8005) Or &H1E

            .Add(Name:="Email1Address", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty(strGUID & "Email1EmailAddress"))

            .Add(Name:="Email2Address", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty(strGUID & "Email2EmailAddress"))

            .Add(Name:="Email3Address", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty(strGUID & "Email3EmailAddress"))

            .Add(Name:="Assistant Name", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A30001F"))

            .Add(Name:="Business Telephone2", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A1B001F"))

            .Add(Name:="Business Address City", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8046001F"))

            .Add(Name:="Business Address Country", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8049001F"))

            .Add(Name:="Business Postal Code", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8048001F"))

            .Add(Name:="Business PO Box", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/804A001F"))

            .Add(Name:="Business State", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8047001F"))

            .Add(Name:="Business Street", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8045001F"))

            .Add(Name:="Business Fax", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A24001F"))

            .Add(Name:="Business Telephone", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A08001F"))

            .Add(Name:="Company Name", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A16001F"))

            .Add(Name:="Department", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A18001F"))

            .Add(Name:="First Name", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A06001F"))

            .Add(Name:="Home Address Street", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A5D001F"))

            .Add(Name:="Home Address City", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A59001F"))

            .Add(Name:="Home Address State", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A5C001F"))

            .Add(Name:="Home Address Zip", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A5B001F"))

            .Add(Name:="Home Address Country", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A5A001F"))

            .Add(Name:="Home Fax", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A25001F"))

            .Add(Name:="Home Phone", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A09001F"))

            .Add(Name:="Job Title", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A17001F"))

            .Add(Name:="Last Name", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A11001F"))

            .Add(Name:="Mobile Phone", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A1C001F"))

            .Add(Name:="Nick Name", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A4F001F"))

            .Add(Name:="Office Phone", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A1F001F"))

            .Add(Name:="Other Address Street", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A63001F"))

            .Add(Name:="Other Address City", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A5F001F"))

            .Add(Name:="Other Address State", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A62001F"))

            .Add(Name:="Other Address Zip", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A61001F"))

            .Add(Name:="Other Address Country", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A60001F"))

            .Add(Name:="Other Address PO Box", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A64001F"))

            .Add(Name:="Mailing Address", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A15001F"))

            .Add(Name:="Spouse", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A48001F"))

            .Add(Name:="Title", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x003D001F"))

            .Add(Name:="Web Page", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A51001F"))

            ' FileAs is read through a urn schema name rather than a MAPI proptag or id URL.
            .Add(Name:="FileAs", LinkToContent:=False, _
                Type:=MsoDocProperties.msoPropertyTypeString, _
                Value:=oPA.GetProperty("urn:schemas:contacts:fileas"))

        End With

        objSafeContactItem = Nothing
        objSafeContact = Nothing
        oProps = Nothing

    End Sub

    ''' <summary>
    ''' Fills the template picker before the form appears. gAttachItemDocument must already be set,
    ''' because its Subject goes into Text2 first; under Resume Next a Nothing there leaves Text2
    ''' unchanged.
    ''' </summary>
    Private Sub frmDocument_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        On Error Resume Next

        Dim RegKey As Microsoft.Win32.RegistryKey
        ' Same per-user registry key LoadFile reads; CreateSubKey creates it empty if absent, and
        ' missing values then read as empty strings.
        RegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0" & _
                "\Outlook\Options\SalesOutlook")

        Dim myMessageItem
        Dim myTemplateFolder
        Dim myTitle As String
        Dim myDescription As String
        Dim myQryFilter As String
        Dim myProps As Outlook.PropertyAccessor

        Text2.Text = gAttachItemDocument.Subject

        ' Folder and store IDs shared with the click handler and LoadFile.
        fid = Convert.ToString(RegKey.GetValue("AccountProfileFolderID"))
        sid = Convert.ToString(RegKey.GetValue("SalesOutlookStoreID"))

        gFolderPath = Convert.ToString(RegKey.GetValue("AccountProfileFolderName"))
        RegKey.Close()

        Dim myAcctFolder = oOutlook.Session.GetFolderFromID(fid, sid)

        Dim myItems

        ' Templates live in the parent of the account profile folder, so that parent's items are
        ' listed, not the profile folder's own.
        myTemplateFolder = myAcctFolder.Parent

        ' If the profile folder or its parent cannot be resolved, the lists stay empty and only
        ' the error message is shown.
        If Not myTemplateFolder Is Nothing Then

            ' Keeps subjects that contain ".xls" anywhere or end in ".doc". "Quote.xlsx" and
            ' "Letter.doc" pass, but "Letter.docx" does not, because the .doc pattern has no
            ' trailing %.
            myQryFilter = "@SQL=(""urn:schemas:httpmail:subject"" Like '%.xls%' Or ""urn:schemas:httpmail:subject"" Like '%.doc')"

            myItems = myTemplateFolder.Items.Restrict(myQryFilter)
            ' Sorting by subject puts the titles in alphabetical order, and the three lists
            ' receive entries in that same order.
            myItems.Sort("[Subject]")

            For Each myMessageItem In myItems

                myProps = myMessageItem.PropertyAccessor

                ' Reset each pass, so a failed read under Resume Next cannot show the previous
                ' template's description.
                myTitle = ""
                myDescription = ""

                myTitle = myMessageItem.Subject
                ' The description falls back through four sources: the Comments named property,
                ' then DocParts, then the Title user property, then a fixed text. & "" turns a
                ' missing value into "" so the next source is tried.
                myDescription = myProps.GetProperty("http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Comments/0x0000001F") & ""

                If myDescription = "" Then
                    myDescription = myProps.GetProperty("http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/DocParts/0x0000101F") & ""

                    If myDescription = "" Then
                        myDescription = myMessageItem.UserProperties("SalesOutlook Title").Value
                        If myDescription = "" Then
                            myDescription = "No Description Available"
                        End If
                    End If
                End If

                ' All three lists get an entry at the same index for every template, and the click
                ' handlers rely on that alignment.
                List1.Items.Add(myTitle & "")
                List2.Items.Add(myDescription & "")
                List3.Items.Add(myMessageItem.EntryID)

                ' olDiscard drops any changes, so listing never modifies a template item.
                myMessageItem.close(Outlook.OlInspectorClose.olDiscard)
                myMessageItem = Nothing
                myProps = Nothing

            Next
        Else
            MsgBox("SalesOutlook folder not available or not currently set!", MsgBoxStyle.Critical, "SalesOutlook")
        End If

        ' Preselecting the first entry fills Text1 and gives the load button a valid index; with
        ' no templates found, nothing is selected.
        If List1.Items.Count > 0 Then

            List1.SelectedIndex = 0
            Text1.Text = List2.Items(List1.SelectedIndex)

        End If

    End Sub

    ''' <summary>
    ''' Closes the picker without loading anything; unlike the load handler, it leaves
    ''' gAttachItemDocument as it was.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Hide()
        Me.Close()
        MyBase.Dispose()
    End Sub

End Class
