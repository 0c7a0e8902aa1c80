' Word add-in that, when a document is closed, asks whether to file it in Outlook. It then
' attaches the document to the open Outlook item, saves it to a shared folder recorded on that
' item, or posts it as a new item into a mail folder. DocumentBeforeClose sets flags, Word's
' DocumentBeforeSave then raises the class's own BeforeSave event, and that handler picks the
' route from the document's "TargetFolder" custom property and calls ReturnFolderFromPath and
' Post. Folder IDs, store IDs, user name and save locations all come from one HKEY_CURRENT_USER
' registry key. Post also copies document properties onto the new item through a late-bound COM
' session object.
Imports Microsoft.Office.Tools.Word
Imports System.IO
Imports System.Text
Imports Office = Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Word = Microsoft.Office.Interop.Word

''' <summary>
''' Holds the Outlook objects and flags that the Word event handlers pass to each other. Fields such
''' as TargetFolder, m_msg and PostDoc only hold meaningful values while a save or post is in
''' progress.
''' </summary>
Public NotInheritable Class ThisAddIn
    Private oApp As Outlook.Application
    Dim alreadyprompted As Boolean = False
    ''' <summary>
    ''' Declares the key name as IntPtr so that Nothing reaches the API as a null pointer. With a
    ''' null key, the API fills the buffer with every key name in the section, each followed by a
    ''' null character, and returns the number of characters written. GetDropDownsCache relies on
    ''' this.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As IntPtr, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Long, ByVal lpFileName As String) As Long
    ''' <summary>
    ''' Same API with a string key and a StringBuilder buffer, for reading one value instead of
    ''' listing key names.
    ''' </summary>
    Private Declare Function GetPrivateProfileStringBuilder Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Raised from Application_DocumentBeforeSave only after a close has started. Its handler does
    ''' the actual posting.
    ''' </summary>
    Public Event BeforeSave As SaveEventHandler
    ''' <summary>
    ''' Set True by DocumentBeforeClose. The BeforeSave handler posts only when this flag is True
    ''' and the document's "Posted" property is False.
    ''' </summary>
    Public gCloseAndPost As Boolean
    Public isClosed As Boolean
    Public gAttachItem As Object
    ''' <summary>
    ''' Chosen destination folder for Post. It is set by the BeforeSave handler, read by Post, and
    ''' reset to Nothing at the end of each route.
    ''' </summary>
    Public TargetFolder As Outlook.MAPIFolder
    Public oOutlook As Outlook.Application
    Public olItem As Object
    Public olOutlookAttach As Outlook.Attachment
    Public olInspector As Outlook.Inspector
    Public olExplorer As Outlook.Explorer
    Public olNameSpace As Outlook.NameSpace
    Public gErrMsg As String
    Public gSaveInterval As Long
    Dim success As Long
    Dim xx As Long
    Private filetemplate As String = ""
    ''' <summary>
    ''' Set by DocumentBeforeClose. Application_DocumentBeforeSave raises BeforeSave only when it is
    ''' True, so ordinary saves during editing do not post.
    ''' </summary>
    Dim DocumentClosing As Boolean = False
    ''' <summary>
    ''' The Outlook item Post creates. It stays set until Post's cleanup and is also written by
    ''' AddProperty.
    ''' </summary>
    Public m_msg As Object
    ''' <summary>
    ''' The document being posted. It is assigned at the start of Post and cleared at its end, so
    ''' AddProperty only has a document during a post.
    ''' </summary>
    Public PostDoc As Word.Document

    ''' <summary>
    ''' Runs when Word saves a document that is closing. Posting happens only if "Posted" is False
    ''' and gCloseAndPost is True. "Posted" is flipped to True before any routing, so a later save
    ''' of the same document exits at the first check. The sender argument carries Word's SaveAsUI
    ''' flag, and no event-args object is passed.
    ''' </summary>
    Private Sub ThisAddIn_BeforeSave(ByVal sender As Object, ByVal e As Microsoft.Office.Tools.Word.SaveEventArgs) Handles Me.BeforeSave
        Dim oDoc As Word.Document
        Dim sFile As String
        Dim f As String
        Dim olFolder As Outlook.MAPIFolder
        Dim xx As Long
        Dim yy As Long
        Dim oNewAttach As Outlook.Attachment
        Dim RegKeyValue As String
        Dim oMsg As Object
        Dim sName As String

        ' Errors are ignored from here on, so a document without the "Posted" or "TargetFolder"
        ' custom property does not stop the save. Each failing statement is simply skipped.
        On Error Resume Next
        oDoc = Globals.ThisAddIn.Application.ActiveDocument

        If oDoc.CustomDocumentProperties("Posted").Value = True Then
            Exit Sub
        End If

        ' Answering No marks the save as cancelled and leaves the document unposted.
        If MessageBox.Show("Do you want to save the document to SalesOutlook?", "BeforeSave", MessageBoxButtons.YesNo) = DialogResult.No Then
            e.Cancel = True
            Exit Sub
        End If

        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")

        On Error Resume Next
        ' Marks the Normal template as saved so Word does not prompt to save it as a side effect
        ' of this save.
        oDoc.Application.NormalTemplate.Saved = True

        If oDoc.CustomDocumentProperties("Posted").Value = False And gCloseAndPost = True Then
            ' Err is still clear only if reading the "Posted" property above did not fail.
            If Err.Number = 0 Then

                ' Set before posting so that the saves made below do not enter this handler again.
                oDoc.CustomDocumentProperties("Posted").Value = True

                If oDoc.CustomDocumentProperties("TargetFolder").Value > "" Then

                    ' "ATTACH" and "SHARED" are fixed routes that finish inside the Select. Any
                    ' other value is treated as a folder path, resolved to a folder, and handed to
                    ' Post.
                    Select Case oDoc.CustomDocumentProperties("TargetFolder").Value
                        Case "ATTACH"
                            Dim x As New frmDocInfo

                            x.Text1.Text = oDoc.Name
                            ' The dialog's file name is read back from gFileName after it closes.
                            ' An empty name means the current document name is kept.
                            x.ShowDialog()

                            oDoc.Application.NormalTemplate.Saved = True
                            If gFileName <> "" Then
                                oDoc.SaveAs(oDoc.Path & "\" & gFileName & ".doc")
                            Else
                                gFileName = oDoc.Name
                                oDoc.Save()
                            End If

                            oDoc.Application.NormalTemplate.Saved = True

                            oDoc.Save()

                            ' Appends .doc so the name matches the file written by SaveAs in the
                            ' branch above.
                            If gFileName > "" Then
                                gFileName = gFileName & ".doc"
                            End If

                            olInspector = New Outlook.Application().ActiveInspector
                            olItem = olInspector.CurrentItem
                            ' Position Count + 1 places the new attachment after the existing
                            ' ones. For example, an item with 2 attachments gets this one at
                            ' position 3.
                            xx = olItem.Attachments.Count + 1
                            olOutlookAttach = olItem.Attachments.Add(oDoc.Path & "\" & gFileName, Outlook.OlAttachmentType.olByValue, xx)
                            olOutlookAttach = Nothing
                            olItem = Nothing
                            olInspector = Nothing
                            oOutlook = Nothing
                            TargetFolder = Nothing
                            Exit Sub
                        Case "SHARED"
                            ' The shared folder comes from the registry value
                            ' SharedDocumentsLocation. The document is saved there, and its full
                            ' path is written to the current Outlook item's "Document" user
                            ' property instead of being attached.
                            Dim oDocPath As String = Convert.ToString(regKey.GetValue("SharedDocumentsLocation"))

                            Dim x As New frmDocInfo
                            x.ShowDialog()

                            If gFileName > "" Then
                                oDoc.SaveAs(oDocPath & "\" & gFileName & ".doc")
                            Else
                                oDoc.Save()
                            End If

                            oOutlook = New Outlook.Application
                            olInspector = oOutlook.ActiveInspector
                            olItem = olInspector.CurrentItem
                            olItem.UserProperties("Document").Value = oDocPath & "\" & gFileName & ".doc"
                            olOutlookAttach = Nothing
                            olItem = Nothing
                            olInspector = Nothing
                            oOutlook = Nothing
                            TargetFolder = Nothing
                            Exit Sub
                        Case Else
                            ' Any other value is a backslash-separated folder path.
                            ' ReturnFolderFromPath resolves it relative to the parent of the
                            ' configured account folder.
                            TargetFolder = ReturnFolderFromPath(oDoc.CustomDocumentProperties("TargetFolder").Value)
                    End Select
                End If

                CObj(oApp).NormalTemplate.Saved = True

                oDoc.Save()

                ' Post returns 0 on success. Otherwise it returns Err.Number and leaves the
                ' description in gErrMsg, and both are shown to the user.
                xx = Post(oDoc)
                If xx <> 0 Then
                    MsgBox("Document Post Failed (Error: " & xx & " " & gErrMsg & ")", vbCritical)
                End If
            End If
        End If

        TargetFolder = Nothing
    End Sub

    Private Sub ThisAddIn_Startup() Handles Me.Startup
    End Sub


    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown

    End Sub

    ''' <summary>
    ''' Prepares the close-then-save sequence. For a document not yet posted, setting Saved = False
    ''' makes Word treat it as changed, so a save happens and the BeforeSave event fires. Already
    ''' posted documents are left as they are.
    ''' </summary>
    Private Sub Application_DocumentBeforeClose(ByVal Doc As Word.Document, ByRef Cancel As Boolean) Handles Application.DocumentBeforeClose
        On Error Resume Next

        DocumentClosing = True
        isClosed = False
        gCloseAndPost = True
        If Doc.CustomDocumentProperties("Posted").value = False Then
            Doc.Saved = False
            Application.NormalTemplate.Saved = True
        Else
            Dim savepath As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook\"
        End If
    End Sub
    ''' <summary>
    ''' Word's own save event. It forwards to the class's BeforeSave event only while a close is
    ''' underway, then again marks the Normal template as saved.
    ''' </summary>
    Private Sub Application_DocumentBeforeSave(ByVal Doc As Word.Document, ByRef SaveAsUI As Boolean, ByRef Cancel As Boolean) Handles Application.DocumentBeforeSave
        Dim regKey As Microsoft.Win32.RegistryKey

        If DocumentClosing = True Then
            RaiseEvent BeforeSave(SaveAsUI, Nothing)
        End If

        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")

        On Error Resume Next
        Doc.Application.NormalTemplate.Saved = True

    End Sub
    ''' <summary>
    ''' Resolves a folder path such as "Clients\Acme" to a folder object. It starts at the parent of
    ''' the account folder identified by the registry values AccountProfileFolderID and
    ''' SalesOutlookStoreID. That parent is fetched again by EntryID and StoreID through the new
    ''' session before the path is walked.
    ''' </summary>
    Public Function ReturnFolderFromPath(ByVal RootPath As String) As Outlook.MAPIFolder
        Dim olFolder As Outlook.MAPIFolder
        Dim olTmpFolder As Outlook.MAPIFolder
        Dim v As Object
        Dim x As Long
        On Error Resume Next
        oOutlook = CreateObject("Outlook.Application")

        Dim saveFolderKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")
        Dim AccountProfileFolderID As String
        Dim StoreID As String

        AccountProfileFolderID = Convert.ToString(saveFolderKey.GetValue("AccountProfileFolderID"))
        StoreID = Convert.ToString(saveFolderKey.GetValue("SalesOutlookStoreID"))

        Dim olAccount As Outlook.MAPIFolder
        olAccount = oOutlook.Session.GetFolderFromID(AccountProfileFolderID, StoreID)

        Dim olStore As Outlook.MAPIFolder
        olStore = olAccount.Parent

        olTmpFolder = oOutlook.Session.GetFolderFromID(olStore.EntryID, olStore.StoreID)

        ' Each segment is looked up in the previous folder's Folders collection. For example,
        ' "Clients\Acme" becomes root.Folders("Clients").Folders("Acme"). A path without a
        ' backslash is a single lookup.
        If InStr(1, RootPath, "\") > 0 Then
            v = Split(RootPath, "\")

            For x = 0 To UBound(v)
                olTmpFolder = olTmpFolder.Folders(v(x))
            Next
        Else
            olTmpFolder = olTmpFolder.Folders(RootPath)
        End If

        olFolder = olTmpFolder
        olTmpFolder = Nothing

        Return olFolder

    End Function
    ''' <summary>
    ''' Builds a folder's full path by prefixing each ancestor's name, walking up through Parent
    ''' until reading or assigning Parent raises an error. For example, Acme under Clients under
    ''' Mailbox gives "\Mailbox\Clients\Acme".
    ''' </summary>
    Public Function ReturnFolderPath(ByVal objFolder As Object) As String
        Dim strPath As String
        On Error Resume Next
        Dim varFolder As Outlook.MAPIFolder
        Dim varParent As Outlook.MAPIFolder

        strPath = "\" & objFolder.Name
        varFolder = objFolder
        ' The loop has no other exit condition, so termination depends on the Parent chain
        ' eventually raising an error.
        Do While Err.Number = 0
            varParent = varFolder.Parent
            If Err.Number <> 0 Then
                Exit Do
            End If
            strPath = "\" & varParent.Name & strPath
            varFolder = varParent
        Loop
        ReturnFolderPath = strPath

        varFolder = Nothing
        varParent = Nothing
        Exit Function

    End Function
    ''' <summary>
    ''' Returns the key names of one section of SOFolderDropDowns.ini under %APPDATA%, sorted
    ''' ascending. When the section is empty or missing, it returns a one-element array holding "No
    ''' Cache Values".
    ''' </summary>
    Public Function GetDropDownsCache(ByVal DropDownName As String) As Object
        Dim lpFileName As String
        Dim Buffer As String
        Dim resultlen As Long
        Dim BufLen As Long
        Dim result As Long
        Dim retval() As Object
        Dim x As Long
        Dim varRetVal As Object

        Dim savepath As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"

        On Error Resume Next
        Buffer = Space(16384)
        BufLen = Len(Buffer) ' bufferlenght
        ' The return value excludes the final terminator. For keys B and A, the buffer starts "B",
        ' null, "A", null, null and result is 4. Left(Buffer, 3) keeps "B", null, "A", which
        ' splits into B and A and sorts to A, B.
        result = GetPrivateProfileString(DropDownName, Nothing, "", Buffer, BufLen, savepath & "\SOFolderDropDowns.ini")
        If result > 0 Then
            Buffer = Left(Buffer, result - 1)
            varRetVal = Split(Buffer, Chr(0))
            varRetVal = SortArray(varRetVal)
            ReDim retval(UBound(varRetVal))
            For x = 0 To UBound(varRetVal)
                retval(x) = varRetVal(x)
            Next
        Else
            Buffer = "No Cache Values"
            ReDim retval(0)
            retval(0) = Buffer
        End If

        Return retval
    End Function

    ''' <summary>
    ''' Bubble sort. It repeats full passes, swapping neighbours that are out of order, until a pass
    ''' makes no swap. For example, C, A, B becomes A, B, C after one pass, and a second pass
    ''' confirms the order. Comparison is by the elements' own values, and the array is sorted in
    ''' place and also returned.
    ''' </summary>
    Private Function SortArray(ByRef TheArray As Object)
        Dim Index As Long
        Dim lTemp As String
        Dim Complete As Boolean
        Complete = False
        On Error Resume Next
        While Not Complete
            Complete = True
            For Index = 0 To UBound(TheArray) - 1
                If TheArray(Index) > TheArray(Index + 1) Then
                    lTemp = TheArray(Index + 1)
                    TheArray(Index + 1) = TheArray(Index)
                    TheArray(Index) = lTemp
                    Complete = False
                End If
            Next Index
        End While
        SortArray = TheArray
    End Function
    ''' <summary>
    ''' Creates an Outlook item in the target folder and attaches the document to it. When a
    ''' document path is configured, Post first copies the document into a per-account folder.
    ''' Afterwards it saves the item and copies all custom and built-in document properties onto it
    ''' as fields. Returns 0 on success.
    ''' </summary>
    Public Function Post(ByVal Doc As Word.Document) As Long

        Dim olFolder As Outlook.MAPIFolder
        Dim Subject As String
        Dim f As String
        Dim h As Object
        Dim FirstAttach As Outlook.Attachment
        Dim NextAttach As Outlook.Attachment

        Dim CurrName As String = ""
        Dim NewFileName As String = ""
        Dim yy As Double = 0
        Dim changed As Boolean
        Dim trimext As String
        Dim ext As String = ""

        On Error Resume Next
        ' AddProperty reads PostDoc, so it must be set before any field is added.
        PostDoc = Doc

        oOutlook = CreateObject("Outlook.Application")

        Dim saveFolderKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")
        Dim AccountProfileFolderID As String
        Dim StoreID As String
        Dim DocumentPath As String
        Dim UserName As String

        AccountProfileFolderID = Convert.ToString(saveFolderKey.GetValue("AccountProfileFolderID"))
        StoreID = Convert.ToString(saveFolderKey.GetValue("SalesOutlookStoreID"))
        DocumentPath = Convert.ToString(saveFolderKey.GetValue("OneDrivePath"))
        UserName = Convert.ToString(saveFolderKey.GetValue("UserName"))

        ' A TargetFolder chosen by the BeforeSave handler wins. Otherwise the item goes into the
        ' "Documents" subfolder of the configured account folder.
        If TargetFolder IsNot Nothing Then
            olFolder = oOutlook.Session.GetFolderFromID(TargetFolder.EntryID, TargetFolder.StoreID)
        Else
            Dim olAccount As Outlook.MAPIFolder
            olAccount = oOutlook.Session.GetFolderFromID(AccountProfileFolderID, StoreID)

            olFolder = olAccount
            olFolder = olFolder.Folders("Documents")
        End If

        ' The registry value OneDrivePath chooses the item class. With a path, a post item is
        ' created and the document is also copied to disk below that path. Without one, a document
        ' item with an explicit message class is created.
        If DocumentPath <> "" Then
            m_msg = olFolder.Items.Add("IPM.Post.Document")
        Else
            m_msg = olFolder.Items.Add("IPM.Document.WordDocument.8")

            m_msg.MessageClass = "IPM.Document.WordDocument.8"
        End If

        Dim om As Object = m_msg

        Dim oDocProp As Office.DocumentProperty

        Dim x As New frmDocInfo

        x.Text1.Text = Doc.Name
        ' The dialog sets gFileName, which becomes the item subject and the saved file's name.
        x.ShowDialog()

        ' TrimExtension keeps the text before the first dot, so "Quote.v2.docx" gives the subject
        ' "Quote".
        Doc.BuiltInDocumentProperties("Subject") = TrimExtension(Doc.Name)
        Doc.BuiltInDocumentProperties("Author") = UserName

        om.Subject = gFileName

        ' Builds the account subfolder name from "Account Name", or from "Contact Name" when that
        ' is blank. Listed characters become spaces and dots become underscores. For example,
        ' "Smith & Co." becomes "Smith   Co_", and the copy goes to base\Smith   Co_\Documents\.
        If DocumentPath <> "" Then
            CurrName = ""
            CurrName = Trim(Doc.CustomDocumentProperties("Account Name").value)
            If CurrName = "" Then CurrName = Trim(Doc.CustomDocumentProperties("Contact Name").value)
            ' remove single quotes
            CurrName = Replace(CurrName, "'", " ")
            ' remove colons, if any
            CurrName = Replace(CurrName, ":", " ")
            ' remove backslashes, if any
            CurrName = Replace(CurrName, "\", " ")
            ' and forward slashes
            CurrName = Replace(CurrName, "/", " ")
            ' remove commas
            CurrName = Replace(CurrName, "'", " ")
            CurrName = Replace(CurrName, ",", " ")
            ' remove double spaces
            CurrName = Replace(CurrName, "  ", " ")
            ' remove Reserved Characters
            '^: * ? " < > | ' . / ,
            CurrName = Replace(CurrName, "?", " ")
            CurrName = Replace(CurrName, "&", " ")
            CurrName = Replace(CurrName, "*", " ")
            CurrName = Replace(CurrName, vbCrLf, " ")
            CurrName = Replace(CurrName, Chr(9), " ")
            CurrName = Replace(CurrName, "#", " ")
            CurrName = Replace(CurrName, "!", " ")
            CurrName = Replace(CurrName, "+", " ")
            CurrName = Replace(CurrName, "|", " ")
            CurrName = Replace(CurrName, "=", " ")
            CurrName = Replace(CurrName, "$", " ")
            CurrName = Replace(CurrName, "@", " ")
            CurrName = Replace(CurrName, ">", " ")
            CurrName = Replace(CurrName, "<", " ")
            CurrName = Replace(CurrName, "`", " ")
            CurrName = Replace(CurrName, Chr(34), " ")
            CurrName = Replace(CurrName, "%", " ")
            CurrName = Replace(CurrName, "~", " ")
            CurrName = Replace(CurrName, "(", " ")
            CurrName = Replace(CurrName, ")", " ")
            CurrName = Replace(CurrName, ".", "_")
            CurrName = Trim(CurrName)

            ' Wrapping the name in backslashes lets it be appended straight to the base path here.
            ' The same wrapped name is later stored in the item's path field.
            CurrName = "\" & CurrName & "\"

            If DocumentPath <> "" Then
                DocumentPath = DocumentPath & CurrName
            End If

            ' Both the account folder and its Documents subfolder are created when missing, so
            ' SaveAs2 below has a target directory.
            If Not Directory.Exists(DocumentPath) Then
                Directory.CreateDirectory(DocumentPath)
            End If

            If DocumentPath <> "" Then
                DocumentPath = DocumentPath & "Documents\"
            End If

            If Not Directory.Exists(DocumentPath) Then
                Directory.CreateDirectory(DocumentPath)
            End If

            NewFileName = gFileName

            ' remove colons, if any
            NewFileName = Replace(NewFileName, ":", " ")
            ' remove backslashes, if any
            NewFileName = Replace(NewFileName, "\", " ")
            ' and forward slashes
            NewFileName = Replace(NewFileName, "/", " ")
            ' remove commas
            NewFileName = Replace(NewFileName, "'", " ")
            NewFileName = Replace(NewFileName, ",", " ")
            ' remove Reserved Characters
            '^: * ? " < > | ' . / ,
            NewFileName = Replace(NewFileName, "?", " ")
            NewFileName = Replace(NewFileName, "&", " ")
            NewFileName = Replace(NewFileName, "*", " ")
            NewFileName = Replace(NewFileName, vbCrLf, " ")
            NewFileName = Replace(NewFileName, Chr(9), " ")
            NewFileName = Replace(NewFileName, "#", " ")
            NewFileName = Replace(NewFileName, "!", " ")
            NewFileName = Replace(NewFileName, "+", " ")
            NewFileName = Replace(NewFileName, "|", " ")
            NewFileName = Replace(NewFileName, "=", " ")
            NewFileName = Replace(NewFileName, "$", " ")
            NewFileName = Replace(NewFileName, "@", " ")
            NewFileName = Replace(NewFileName, "`", " ")
            NewFileName = Replace(NewFileName, "~", " ")
            NewFileName = Replace(NewFileName, "'", " ")
            NewFileName = Replace(NewFileName, "%", " ")
            NewFileName = Replace(NewFileName, ">", " ")
            NewFileName = Replace(NewFileName, "<", " ")
            NewFileName = Trim(NewFileName)

            ' The extension follows the document's current file: .docx if its full name contains
            ' ".docx", otherwise .doc.
            If InStr(Doc.FullName, ".docx") > 0 Then
                ext = ".docx"
            Else
                ext = ".doc"
            End If

            ' If the cleaned name already contains ".docx" or ".doc", the folder path and
            ' gFileName are joined as they are. Otherwise the extension chosen above is appended.
            ' In every case the joined name is gFileName itself, not the cleaned copy.
            If InStr(NewFileName, ".docx") > 0 Then
                NewFileName = DocumentPath & gFileName
            ElseIf InStr(NewFileName, ".doc") > 0 Then
                NewFileName = DocumentPath & gFileName
            Else
                NewFileName = DocumentPath & gFileName & ext
            End If

            ' NewFileName already includes DocumentPath, so the tested length counts the folder
            ' twice. For example, a 60-character folder and a 200-character full name sum to 260,
            ' giving shortname 10, and the full name is cut to 190 characters.
            If Len(DocumentPath & NewFileName) >= 250 Then
                Dim shortname As Int16

                shortname = Len(DocumentPath & NewFileName) - 250

                NewFileName = Mid(NewFileName, 1, Len(NewFileName) - shortname)

            End If

            ' After SaveAs2, Doc.FullName points to the new copy, so the attachment below uses
            ' that copy.
            Doc.SaveAs2(NewFileName)

        End If

        ' Position 0 and the item subject as display name are passed for the attachment.
        om.Attachments.Add(Doc.FullName, Outlook.OlAttachmentType.olByValue, 0, om.Subject)

        Err.Clear()
        om.Save()

        ' A COM session object is created by its ProgID and logged on. It opens the saved Outlook
        ' item so that each document property can be written as a named field.
        Dim sdkODispOMG As Object = CreateObject("SalesOutlookOMG.RDOSession")
        sdkODispOMG.logon()

        Dim mapiOMG As Object = sdkODispOMG.GetRDOObjectFromOutlookObject(m_msg)
        ' Every custom property of the active document is copied into a field of the same name,
        ' then every built-in property. For a name present in both sets, the built-in value is
        ' written last.
        For Each oDocProp In Application.ActiveDocument.CustomDocumentProperties
            mapiOMG.Fields(oDocProp.Name) = oDocProp.Value
        Next

        If DocumentPath <> "" Then
            ' Stores the copy's location relative to the base folder, for example "\Smith
            ' Co_\Documents\Quote.docx".
            mapiOMG.fields("OneDrivePath") = CurrName & "Documents\" & gFileName & ext
        End If

        For Each e As Object In Application.ActiveDocument.BuiltInDocumentProperties
            mapiOMG.Fields(e.Name) = e.Value
        Next
        mapiOMG.Save()
        mapiOMG.close(1)
        mapiOMG = Nothing
        sdkODispOMG.logoff()
        sdkODispOMG = Nothing

        om = Nothing
        Post = 0

CleanUp:
        ' olDiscard closes without saving; the item was already saved above.
        m_msg.close(Outlook.OlInspectorClose.olDiscard)
        m_msg = Nothing
        olFolder = Nothing
        PostDoc = Nothing
        Exit Function

' Copies Err's description and number into gErrMsg and the return value, which the BeforeSave
' handler reports when the value is nonzero, then finishes through CleanUp.
NoErrorHandler:
        gErrMsg = Err.Description
        Post = Err.Number
        Resume CleanUp

    End Function

    ''' <summary>
    ''' Copies each custom document property of a boolean, date, float, number or string type into
    ''' the message's user property of the same name. Properties of any other type are skipped.
    ''' </summary>
    Private Sub AddCustom(ByVal prps As Office.DocumentProperties, ByVal msg As Object)
        On Error Resume Next
        Dim oProp As Office.DocumentProperty

        For Each oProp In prps
            Select Case oProp.Type
                Case Office.MsoDocProperties.msoPropertyTypeBoolean
                    msg.UserProperties(oProp.Name).Value = oProp.Value

                Case Office.MsoDocProperties.msoPropertyTypeDate
                    msg.UserProperties(oProp.Name).Value = oProp.Value

                Case Office.MsoDocProperties.msoPropertyTypeFloat
                    msg.UserProperties(oProp.Name).Value = oProp.Value

                Case Office.MsoDocProperties.msoPropertyTypeNumber
                    msg.UserProperties(oProp.Name).Value = oProp.Value

                Case Office.MsoDocProperties.msoPropertyTypeString
                    msg.UserProperties(oProp.Name).Value = oProp.Value
            End Select

        Next
    End Sub
    ''' <summary>
    ''' Returns everything before the first dot. For example, "Report.final.doc" gives "Report".
    ''' </summary>
    Private Function TrimExtension(ByVal szName As String) As String
        Dim x As Integer = InStr(szName, ".")

        Return Mid(szName, 1, x - 1)
    End Function
    ''' <summary>
    ''' Lists the built-in properties to copy, in AddProperty's argument order: source name, VB type
    ''' constant, optional field name and optional suffix text. For example, "Total editing time"
    ''' becomes field EditTime with " Minutes" appended to its value.
    ''' </summary>
    Private Sub AddBuiltin(ByVal prps As Object)
        On Error Resume Next
        CObj(Application.ActiveDocument).AddProperty("Title", vbString)
        CObj(Application.ActiveDocument).AddProperty("Subject", vbString)
        CObj(Application.ActiveDocument).AddProperty("Author", vbString)
        CObj(Application.ActiveDocument).AddProperty("Comments", vbString)
        CObj(Application.ActiveDocument).AddProperty("Template", vbString)
        CObj(Application.ActiveDocument).AddProperty("Last Author", vbString, "LastAuthor")
        CObj(Application.ActiveDocument).AddProperty("Revision Number", vbString, "RevNumber")
        CObj(Application.ActiveDocument).AddProperty("Application Name", vbString, "AppName")
        CObj(Application.ActiveDocument).AddProperty("Last print date", vbDate, "LastPrinted")
        CObj(Application.ActiveDocument).AddProperty("Creation Date", vbDate, "CreateDtmRo")
        CObj(Application.ActiveDocument).AddProperty("Last save time", vbDate, "LastSaveDtm")
        CObj(Application.ActiveDocument).AddProperty("Total editing time", vbString, "EditTime", "Minutes")
        CObj(Application.ActiveDocument).AddProperty("Number of pages", vbLong, "PageCount")
        CObj(Application.ActiveDocument).AddProperty("Number of words", vbLong, "WordCount")
        CObj(Application.ActiveDocument).AddProperty("Number of characters", vbLong, "CharCount")
        CObj(Application.ActiveDocument).AddProperty("Security", vbLong)
        CObj(Application.ActiveDocument).AddProperty("Category", vbString)
        CObj(Application.ActiveDocument).AddProperty("Format", vbString, "PresFormat")
        CObj(Application.ActiveDocument).AddProperty("Manager", vbString)
        CObj(Application.ActiveDocument).AddProperty("Company", vbString)
        CObj(Application.ActiveDocument).AddProperty("Number of bytes", vbLong, "ByteCount")
        CObj(Application.ActiveDocument).AddProperty("Number of lines", vbLong, "LineCount")
        CObj(Application.ActiveDocument).AddProperty("Number of paragraphs", vbLong, "ParCount")
        CObj(Application.ActiveDocument).AddProperty("Number of slides", vbLong, "SlideCount")
        CObj(Application.ActiveDocument).AddProperty("Number of notes", vbLong, "NoteCount")
        CObj(Application.ActiveDocument).AddProperty("Number of hidden Slides", vbLong, "HiddenCount")
        CObj(Application.ActiveDocument).AddProperty("Number of multimedia clips", vbLong, "MMClipCount")

    End Sub
    ''' <summary>
    ''' Adds one field to m_msg from a built-in property of PostDoc. The field name defaults to the
    ''' source name, and a non-empty suffix is appended after a space, so 42 with "Minutes" is
    ''' stored as "42 Minutes". Both PostDoc and m_msg are set only while Post runs.
    ''' </summary>
    Private Sub AddProperty(ByVal szSource As String, ByVal iType As Integer, _
                        Optional ByVal szName As String = "", _
                Optional ByVal szText As String = "")
        Dim pProp As Object

        If szName = "" Then szName = szSource
        On Error Resume Next

        pProp = PostDoc.BuiltInDocumentProperties(szSource)

        If szText <> "" Then
            m_msg.Fields.Add(szName, iType, pProp.Value & " " & szText)

        Else
            m_msg.Fields.Add(szName, iType, pProp.Value)

        End If

    End Sub
    ''' <summary>
    ''' Reads one built-in property of the active document through late-bound reflection calls. It
    ''' gets BuiltInDocumentProperties, then Item with FName as the single argument, then Value. The
    ''' value is shown in a message box and returned as a string.
    ''' </summary>
    Public Function GetBuiltinProps(ByVal FName As String) As String
        Dim docPost As Word.Document = Me.Application.ActiveDocument

        Dim objDoc As Object = docPost
        Dim oDocProps As Object
        Dim oDocProp As Object
        Dim Result As Object

        Dim args() As String = {"AccountID"}
        ' Only names(0), a one-element array holding FName, is used. It serves as the argument
        ' list for the Item call.
        Dim names() As System.Array = {New String() {FName}, New String() {"ContactID"}}


        oDocProps = docPost.GetType().InvokeMember("BuiltInDocumentProperties", _
                                         System.Reflection.BindingFlags.GetProperty, _
                                         Nothing, _
                                         objDoc, _
                                         Nothing)
        oDocProp = oDocProps.GetType().InvokeMember("Item", _
                                                     System.Reflection.BindingFlags.GetProperty, _
                                                     Nothing, _
                                                     oDocProps, _
                                                     names(0))
        Result = oDocProp.GetType().InvokeMember("Value", _
                                                    System.Reflection.BindingFlags.GetProperty, _
                                                    Nothing, _
                                                    oDocProp, _
                                                    Nothing)

        MessageBox.Show(Result)

        Return CStr(Result)
    End Function
    ''' <summary>
    ''' Same reflection chain as GetBuiltinProps, applied to CustomDocumentProperties. Errors are
    ''' ignored and no message box is shown.
    ''' </summary>
    Public Function GetCustomProps(ByVal FName As String) As String
        Dim docPost As Word.Document = Me.Application.ActiveDocument
        Dim objDoc As Object = docPost
        Dim oDocProps As Object
        Dim oDocProp As Object
        Dim Result As Object
        On Error Resume Next

        Dim names(1) As System.Array
        names(0) = New String() {FName}

        oDocProps = docPost.GetType().InvokeMember("CustomDocumentProperties", _
                                                         System.Reflection.BindingFlags.GetProperty, _
                                                         Nothing, _
                                                         objDoc, _
                                                         Nothing)
        oDocProp = oDocProps.GetType().InvokeMember("Item", _
                                                    System.Reflection.BindingFlags.GetProperty, _
                                                    Nothing, _
                                                    oDocProps, _
                                                    names(0))
        Result = oDocProp.GetType().InvokeMember("Value", _
                                                 System.Reflection.BindingFlags.GetProperty, _
                                                 Nothing, _
                                                 oDocProp, _
                                                 Nothing)
        Return CStr(Result)
    End Function


    Private Sub ThisAddIn_BindingContextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BindingContextChanged

    End Sub
    Private Sub Application_WindowActivate(Doc As Word.Document, _
    Wn As Word.Window) Handles Application.WindowActivate
        On Error Resume Next
        ' Records the name of the document that becomes active. DocumentOpen records the same
        ' value when a document is opened.
        filetemplate = Application.ActiveDocument.Name
    End Sub
    Private Sub Application_WindowDeactivate(Doc As Word.Document, _
    Wn As Word.Window) Handles Application.WindowDeactivate

    End Sub
    Private Sub Application_DocumentOpen(ByVal Doc As Microsoft.Office.Interop.Word.Document) Handles Application.DocumentOpen
        On Error Resume Next
        filetemplate = Application.ActiveDocument.Name
    End Sub
End Class
