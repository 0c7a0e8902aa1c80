' Fills a Word or Excel template, taken from the first attachment of an Outlook item, with values
' pulled from an Outlook source item and from items it points to, then leaves the filled file open
' and visible. A restricted, Subject-sorted set of definition items drives the fill: each one
' names a target field, where its value comes from, and the custom document property that receives
' it. The source IDs, the user's details read from the registry, and a few bookkeeping properties
' are then added to the file. Every step is traced to a log file under APPDATA, and the COM
' objects are released at the end.
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Partial Public Class frmDocument
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' pFolderMessage holds the template as its first attachment, pSourceMessage supplies the
    ''' values, pApplication picks the "Word" or "Excel" branch, and pDropDowns must expose Items
    ''' that hold the field definitions. The method also depends on the shared objApp, oOutlook,
    ''' fid, sid and gTargetFolderPath.
    ''' </summary>
    Public Sub LoadFile(ByVal pFolderMessage As Object, ByVal pSourceMessage As Object, ByVal pApplication As String, ByVal pDropDowns As Object)
        ' Any failing statement is skipped and the run carries on. A failed assignment leaves its
        ' variable unchanged, which is why the per-item variables are reset at the top of each
        ' loop pass and why Err.Clear appears before later steps.
        On Error Resume Next

        Dim objSortMessages
        Dim objSortMessage

        Dim wrdDoc As Word.Document

        Dim strTargetfile As String
        Dim strOtherInfo As String
        Dim strMsg As String
        Dim strWordfield As String
        Dim strAssign As String
        Dim lngX As Long
        Dim strFieldTagName As String
        Dim strFieldValue As String
        Dim objFoundItem
        Dim objSubFolder
        Dim objAttachment
        Dim varSourceArray() As String
        Dim objProps, objProp
        Dim objFolder
        Dim objField
        ' The saved template copy and the log both go in this folder; if the folder is missing,
        ' the file writes fail and are skipped without notice.
        Dim strAppDataTemp As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        Dim sFilepath As String = String.Format(strAppDataTemp & "\SalesOutlook-Doc.log")

        ' The previous log is deleted so the file holds only this run; when no log exists, the
        ' error from Kill is simply skipped.
        Kill(sFilepath)

        System.IO.File.AppendAllText(sFilepath, "Start Doc load " & vbNewLine)

        ' These eleven source property names are copied onto the document as custom properties
        ' once the field definitions are processed.
        varSourceArray = Split("AccountID~ContactID~OppID~Alignment~Team~Account Manager~Inquiry ID~OpportunityProductID~NoteID~ApptID~TaskID", "~")

        ' objFolder is searched directly for "Account Profiles" lookups and is the parent of the
        ' subfolders searched for every other group.
        objFolder = oOutlook.Session.GetFolderFromID(fid, sid)

        ' The DASL filter keeps only the items whose RecordType named property equals 'Document
        ' Management Fields'; these are the field definitions.
        strAssign = "@SQL=(""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/RecordType"" = 'Document Management Fields')"
        objSortMessages = pDropDowns.Items.Restrict(strAssign)


        ' Sorting by Subject fixes the order in which fields are filled and properties are added,
        ' so runs over the same definitions behave the same way.
        objSortMessages.Sort("[Subject]")


        ' The template is the first attachment; Outlook attachment indexes start at 1.
        objAttachment = pFolderMessage.Attachments(1)

        strTargetfile = strAppDataTemp & "\" & objAttachment.FileName
        ' If the plain name is held open, a number from 0 to 99 is put in front of it. For
        ' example, a draw of 0.427 gives Int(42.7) = 42, so Quote.doc becomes 42Quote.doc.
        If FileInUse(strTargetfile) Then
            Dim lngZ As String
            lngZ = Int(Rnd(2) * 100)
            strTargetfile = strAppDataTemp & "\" & lngZ & objAttachment.FileName
        End If
        ' A stale copy at the target path is removed first so SaveAsFile writes the current
        ' attachment.
        Kill(strTargetfile)
        objAttachment.SaveAsFile(strTargetfile)
        System.IO.File.AppendAllText(sFilepath, strTargetfile & vbNewLine)
        System.IO.File.AppendAllText(sFilepath, pApplication & vbNewLine)

        wrdDoc = Nothing

        ' Determine what the source message is; Word or Excel
        If Not pSourceMessage Is Nothing Then
            ' Only "Word" and "Excel" do anything; for any other value the template is saved to
            ' disk but never opened.
            Select Case pApplication
                Case "Word"
                    objApp = Nothing
                    ' A new Word instance is started on every call and held in the shared objApp,
                    ' which the cleanup at the end releases.
                    objApp = New Word.Application
                    System.IO.File.AppendAllText(sFilepath, TypeName(objApp) & vbNewLine)
                    objApp.Activate()

                    objApp.Documents.Open(strTargetfile)
                    ' wrdDoc is taken as the active document right after Open, so it points at the
                    ' template just saved.
                    wrdDoc = objApp.ActiveDocument
                    System.IO.File.AppendAllText(sFilepath, "Open Document" & strTargetfile & vbNewLine)
                    System.IO.File.AppendAllText(sFilepath, "Active Document" & wrdDoc.Name & vbNewLine)


                    ' Each definition item maps one value onto the document. Its Subject names the
                    ' form field and bookmark, "Other" names the source user property and the
                    ' custom property to add, "FieldTag" holds an optional property tag, and
                    ' "Product Group" says where to look the value up.
                    For Each objSortMessage In objSortMessages
                        ' This adds the user properties defined by the item's form, so the
                        ' UserProperties reads below can resolve them.
                        objSortMessage.UserProperties.AddDefaultFormProperties()
                        strFieldValue = ""
                        strFieldTagName = ""
                        strOtherInfo = ""
                        strMsg = ""
                        ' Starting from an empty array makes UBound return -1 when the Product
                        ' Group read fails, which sends the item down the source-item branch.
                        objProps = New String() {}
                        ' The values read through fields are replaced by the UserProperties reads
                        ' below whenever those succeed.
                        strOtherInfo = objSortMessage.fields("Other")
                        strFieldTagName = objSortMessage.fields("FieldTag")
                        objProps = objSortMessage.fields("Product Group")

                        strOtherInfo = objSortMessage.UserProperties("Other").Value
                        strFieldTagName = objSortMessage.UserProperties("FieldTag").Value
                        objProps = objSortMessage.UserProperties("Product Group").Value

                        System.IO.File.AppendAllText(sFilepath, "tname " & strOtherInfo & vbNewLine)
                        System.IO.File.AppendAllText(sFilepath, "thex " & strFieldTagName & vbNewLine)
                        System.IO.File.AppendAllText(sFilepath, "tgroup " & objProps & vbNewLine)
                        ' Two or more elements mean a lookup elsewhere: element 0 is the folder
                        ' and element 1 is the key property. For example, {"Account
                        ' Profiles","AccountID"} finds the item in objFolder whose AccountID
                        ' matches the source's AccountID.
                        If UBound(objProps) > 0 Then
                            System.IO.File.AppendAllText(sFilepath, "tgroup > 0 " & vbNewLine)
                            If objProps(0) = "Account Profiles" Then
                                ' Single quotes in the key are doubled to fit the quoted Find
                                ' filter, so it's becomes it''s. The value is always taken from
                                ' the user property named by Other, whatever FieldTag holds.
                                objFoundItem = objFolder.Items.Find("[" & objProps(1) & "] = '" & Replace(pSourceMessage.UserProperties(objProps(1)).Value, "'", "''") & "'")
                                strFieldValue = objFoundItem.userproperties(strOtherInfo).Value
                                ' Closing with olDiscard drops changes, so the default form properties
                                ' added to the item are not saved.
                                objFoundItem.close(Outlook.OlInspectorClose.olDiscard)
                                objFoundItem = Nothing
                            Else
                                ' When no subfolder has the full group name, the name is retried
                                ' from its third character on, so "A-Contacts" is retried as
                                ' "Contacts".
                                objSubFolder = objFolder.Folders(objProps(0))
                                If objSubFolder Is Nothing Then
                                    Dim strName As String
                                    strName = ""
                                    strName = Mid(objProps(0), 3, 99)
                                    objSubFolder = objFolder.Folders(strName)
                                    System.IO.File.AppendAllText(sFilepath, "myfolder " & objSubFolder & vbNewLine)
                                End If
                                ' This clears any error left by the folder lookup so later checks
                                ' start fresh.
                                Err.Clear()
                                objFoundItem = objSubFolder.Items.Find("[" & objProps(1) & "] = '" & Replace(pSourceMessage.UserProperties(objProps(1)).Value, "'", "''") & "'")

                                ' In the Word branch a non-empty FieldTag takes priority: the
                                ' value comes from the property tag instead of the user property
                                ' named by Other.
                                If strFieldTagName = "" Then
                                    strFieldValue = objFoundItem.UserProperties(strOtherInfo).Value
                                End If

                                If strFieldTagName <> "" Then
                                    objProp = Nothing
                                    objProp = objFoundItem.PropertyAccessor
                                    ' GetProperty reads the item's property by the schema name
                                    ' held in FieldTag; if it fails, strFieldValue keeps its
                                    ' earlier value.
                                    strFieldValue = objProp.GetProperty(strFieldTagName)
                                    objProp = Nothing
                                End If

                                objFoundItem.close(Outlook.OlInspectorClose.olDiscard)
                                objFoundItem = Nothing
                                objSubFolder = Nothing

                            End If
                        Else
                            ' With fewer than two group elements, the value is read straight from
                            ' the source item, following the same FieldTag priority.
                            If strFieldTagName = "" Then
                                strFieldValue = pSourceMessage.UserProperties(strOtherInfo).Value
                            End If
                            System.IO.File.AppendAllText(sFilepath, "tmpFiled " & strFieldValue & vbNewLine)
                            If strFieldTagName <> "" Then

                                objProp = Nothing
                                objProp = pSourceMessage.PropertyAccessor
                                strFieldValue = objProp.GetProperty(strFieldTagName)

                                objProp = Nothing
                            End If


                        End If

                        ' Empty values leave the Word field and bookmark as they are, but the
                        ' custom property below is still added with an empty strMsg.
                        If strFieldValue <> "" Then
                            strMsg = ""
                            strMsg = strFieldValue
                            ' Line breaks are held as "~" while the fields are written, then
                            ' turned into paragraph marks across the whole document after every
                            ' value is in place.
                            strMsg = Replace(strMsg, vbNewLine, "~")

                            System.IO.File.AppendAllText(sFilepath, "thold " & strMsg & vbNewLine)
                            Err.Clear()

                            ' The form field's type number picks the write path. Text-like fields
                            ' get both Result and bookmark text, while check boxes and drop-downs
                            ' set their control value.
                            Select Case objApp.ActiveDocument.FormFields(objSortMessage.Subject).Type
                                Case "70"
                                    objApp.ActiveDocument.FormFields(objSortMessage.Subject).Result = strMsg
                                    objApp.ActiveDocument.Bookmarks(objSortMessage.Subject).Range.Text = strMsg
                                Case "71"
                                    ' CBool accepts text such as "True" or "False"; any other text
                                    ' raises an error, which is skipped, and the box keeps its
                                    ' state.
                                    objApp.ActiveDocument.FormFields(objSortMessage.Subject).CheckBox.Value = CBool(strMsg)
                                    ' The bookmark text is written only when the bookmark range
                                    ' holds no form field, so the check box itself is not replaced
                                    ' by plain text.
                                    If objApp.ActiveDocument.Bookmarks(objSortMessage.Subject).Range.FormFields.Count = 0 Then
                                        objApp.ActiveDocument.Bookmarks(objSortMessage.Subject).Range.Text = strMsg
                                    End If
                                Case "83"
                                    objApp.ActiveDocument.FormFields(objSortMessage.Subject).DropDown.Value = strMsg
                                    If objApp.ActiveDocument.Bookmarks(objSortMessage.Subject).Range.FormFields.Count = 0 Then
                                        objApp.ActiveDocument.Bookmarks(objSortMessage.Subject).Range.Text = strMsg
                                    End If
                                Case Else
                                    objApp.ActiveDocument.FormFields(objSortMessage.Subject).Result = strMsg
                                    objApp.ActiveDocument.Bookmarks(objSortMessage.Subject).Range.Text = strMsg

                            End Select

                        End If
                        Err.Clear()

                        ' The Other value also names the custom property, so two definitions that
                        ' share an Other name try to add the same property twice; the second Add
                        ' fails and is skipped.
                        strWordfield = objSortMessage.fields("Other")
                        strWordfield = objSortMessage.UserProperties("Other").Value
                        Err.Clear()

                        System.IO.File.AppendAllText(sFilepath, "Myfield " & strWordfield & vbNewLine)
                        System.IO.File.AppendAllText(sFilepath, "thold " & strMsg & vbNewLine)

                        objProps = wrdDoc.CustomDocumentProperties

                        ' Each definition adds one custom property that holds the same text
                        ' written to the field, with line breaks still shown as "~".
                        objProps.Add(Name:=strWordfield, LinkToContent:=False, Type:=4, Value:=strMsg)
                        objProps = Nothing
                        ' The definition item is closed without saving, which discards the default
                        ' form properties added above.
                        objSortMessage.close(Outlook.OlInspectorClose.olDiscard)
                        objSortMessage = Nothing
                    Next


                    ' Only the source IDs that have a value are copied, so a blank AccountID adds
                    ' no property in Word.
                    For lngX = 0 To UBound(varSourceArray)
                        If pSourceMessage.UserProperties(varSourceArray(lngX)).Value <> "" Then
                            objProps = wrdDoc.CustomDocumentProperties
                            objProps.Add(Name:=varSourceArray(lngX), LinkToContent:=False, Type:=4, Value:=pSourceMessage.UserProperties(varSourceArray(lngX)).Value & "")
                            objProps = Nothing
                        End If
                    Next

                    ' Just incase something went wrong with the Message Loop to release system
                    ' resources back to the os.
                    objSubFolder = Nothing
                    objFoundItem = Nothing


                    Dim oRoot As RegistryKey
                    ' CreateSubKey opens the key, or creates it when it is missing, under the
                    ' current user; a value that is not there reads as Nothing and ends up as an
                    ' empty string.
                    oRoot = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook")


                    Dim prpDoc
                    prpDoc = wrdDoc.CustomDocumentProperties

                    ' Each user detail is stored twice, once as a custom property and once as the
                    ' result of the form field with the same name; a missing form field only makes
                    ' that one write fail.
                    prpDoc.Add(Name:="UserName", LinkToContent:=False, Type:=4, Value:=Convert.ToString(oRoot.GetValue("UserName")))
                    objApp.ActiveDocument.FormFields("UserName").Result = Convert.ToString(oRoot.GetValue("UserName") & "")

                    prpDoc.Add(Name:="UserFirstName", LinkToContent:=False, Type:=4, Value:=Convert.ToString(oRoot.GetValue("UserFirstName")))
                    objApp.ActiveDocument.FormFields("UserFirstName").Result = Convert.ToString(oRoot.GetValue("UserFirstName") & "")

                    prpDoc.Add(Name:="UserLastName", LinkToContent:=False, Type:=4, Value:=Convert.ToString(oRoot.GetValue("UserLastName")))
                    objApp.ActiveDocument.FormFields("UserLastName").Result = Convert.ToString(oRoot.GetValue("UserLastName") & "")

                    prpDoc.Add(Name:="UserJobTitle", LinkToContent:=False, Type:=4, Value:=Convert.ToString(oRoot.GetValue("UserJobTitle")))
                    objApp.ActiveDocument.FormFields("UserJobTitle").Result = Convert.ToString(oRoot.GetValue("UserJobTitle") & "")

                    prpDoc.Add(Name:="UserDepartment", LinkToContent:=False, Type:=4, Value:=Convert.ToString(oRoot.GetValue("UserDepartment")))
                    objApp.ActiveDocument.FormFields("UserDepartment").Result = Convert.ToString(oRoot.GetValue("UserDepartment") & "")

                    prpDoc.Add(Name:="UserCompanyName", LinkToContent:=False, Type:=4, Value:=Convert.ToString(oRoot.GetValue("UserCompanyName") & ""))
                    objApp.ActiveDocument.FormFields("UserCompanyName").Result = Convert.ToString(oRoot.GetValue("UserCompanyName") & "")

                    prpDoc.Add(Name:="UserCompanyAddress", LinkToContent:=False, Type:=4, Value:=Convert.ToString(oRoot.GetValue("UserCompanyAddress")))
                    objApp.ActiveDocument.FormFields("UserCompanyAddress").Result = Convert.ToString(oRoot.GetValue("UserCompanyAddress") & "")

                    prpDoc.Add(Name:="UserCompanyAddress2", LinkToContent:=False, Type:=4, Value:=Convert.ToString(oRoot.GetValue("UserCompanyAddress2")))
                    objApp.ActiveDocument.FormFields("UserCompanyAddress2").Result = Convert.ToString(oRoot.GetValue("UserCompanyAddress2") & "")

                    prpDoc.Add(Name:="UserCompanyAddress3", LinkToContent:=False, Type:=4, Value:=Convert.ToString(oRoot.GetValue("UserCompanyAddress3")))
                    objApp.ActiveDocument.FormFields("UserCompanyAddress3").Result = Convert.ToString(oRoot.GetValue("UserCompanyAddress3") & "")

                    prpDoc.Add(Name:="UserPhoneOffice", LinkToContent:=False, Type:=4, Value:=Convert.ToString(oRoot.GetValue("UserPhoneOffice")))
                    objApp.ActiveDocument.FormFields("UserPhoneOffice").Result = Convert.ToString(oRoot.GetValue("UserPhoneOffice") & "")

                    prpDoc.Add(Name:="UserPhoneCell", LinkToContent:=False, Type:=4, Value:=Convert.ToString(oRoot.GetValue("UserPhoneCell")))
                    objApp.ActiveDocument.FormFields("UserPhoneCell").Result = Convert.ToString(oRoot.GetValue("UserPhoneCell") & "")

                    prpDoc.Add(Name:="UserFax", LinkToContent:=False, Type:=4, Value:=Convert.ToString(oRoot.GetValue("UserFax")))
                    objApp.ActiveDocument.FormFields("UserFax").Result = Convert.ToString(oRoot.GetValue("UserFax") & "")

                    prpDoc.Add(Name:="UserEmail1", LinkToContent:=False, Type:=4, Value:=Convert.ToString(oRoot.GetValue("UserEmail1")))
                    objApp.ActiveDocument.FormFields("UserEmail1").Result = Convert.ToString(oRoot.GetValue("UserEmail1") & "")

                    prpDoc.Add(Name:="UserEmail2", LinkToContent:=False, Type:=4, Value:=Convert.ToString(oRoot.GetValue("UserEmail2")))
                    objApp.ActiveDocument.FormFields("UserEmail2").Result = Convert.ToString(oRoot.GetValue("UserEmail2") & "")

                    prpDoc.Add(Name:="UserSalutation", LinkToContent:=False, Type:=4, Value:=Convert.ToString(oRoot.GetValue("UserSalutation")))
                    objApp.ActiveDocument.FormFields("UserSalutation").Result = Convert.ToString(oRoot.GetValue("UserSalutation") & "")

                    prpDoc.Add(Name:="UserClosing", LinkToContent:=False, Type:=4, Value:=Convert.ToString(oRoot.GetValue("UserClosing")))
                    objApp.ActiveDocument.FormFields("UserClosing").Result = Convert.ToString(oRoot.GetValue("UserClosing") & "")
                    ' The key is closed only after every user value has been read.
                    oRoot.Close()

                    prpDoc = Nothing

                    prpDoc = wrdDoc.CustomDocumentProperties
                    ' The target folder path, the document type and an unposted flag are stored so
                    ' later code can identify and track the file.
                    prpDoc.Add(Name:="TargetFolder", LinkToContent:=False, Type:=4, Value:=gTargetFolderPath)
                    prpDoc = Nothing

                    prpDoc = wrdDoc.CustomDocumentProperties
                    prpDoc.Add(Name:="DocumentType", LinkToContent:=False, Type:=4, Value:="Word")
                    prpDoc = Nothing

                    prpDoc = wrdDoc.CustomDocumentProperties
                    prpDoc.Add(Name:="Posted", LinkToContent:=False, Type:=2, Value:=False)
                    prpDoc = Nothing
                    ' This turns every "~" in the document into a paragraph mark, including any
                    ' "~" that was part of the original text.
                    objApp.ActiveDocument.Range.Find.Execute(FindText:="~", ReplaceWith:="^p", Replace:=2)
                    ' Fields are refreshed in two passes, type 85 first and type 3 second, after
                    ' all custom properties and form fields have been written, so they show
                    ' current values.
                    For Each objField In objApp.ActiveDocument.Fields
                        If objField.Type = 85 Then
                            objField.Update()
                        End If

                    Next

                    For Each objField In objApp.ActiveDocument.Fields
                        If objField.Type = 3 Then
                            objField.Update()
                        End If
                    Next

                    ' Marking the Normal template as saved keeps Word from asking to save it when
                    ' it quits.
                    objApp.NormalTemplate.Saved = True


                    objApp.Activate()
                    ' Word is shown and left running; nothing here closes the document or quits
                    ' the application.
                    objApp.Visible = True

                Case "Excel"
                    objApp = Nothing
                    ' A new Excel instance is started and held in the shared objApp, which the
                    ' cleanup at the end releases.
                    objApp = New Excel.Application
                    objApp.Activate()

                    ' Every range write below goes to whichever sheet is active once the workbook
                    ' opens.
                    objApp.Workbooks.Open(strTargetfile)

                    ' Unlike the Word loop, every definition writes its cell, even when the value
                    ' is empty.
                    For Each objSortMessage In objSortMessages
                        objSortMessage.UserProperties.AddDefaultFormProperties()
                        Err.Clear()
                        strFieldValue = ""
                        strFieldTagName = ""
                        strOtherInfo = ""
                        objProps = New String() {}

                        strOtherInfo = objSortMessage.fields("Other")
                        objProps = objSortMessage.fields("Product Group")
                        strFieldTagName = objSortMessage.fields("FieldTag")
                        objProps = objSortMessage.UserProperties("Product Group").Value

                        strOtherInfo = objSortMessage.UserProperties("Other").Value
                        strFieldTagName = objSortMessage.UserProperties("FieldTag").Value
                        ' The group and folder lookup works the same way as in Word, but the
                        ' fallback order differs.
                        If UBound(objProps) > 0 Then
                            If objProps(0) = "Account Profiles" Then
                                objFoundItem = objFolder.Items.Find("[" & objProps(1) & "] = '" & Replace(pSourceMessage.UserProperties(objProps(1)).Value, "'", "''") & "'")
                                strFieldValue = objFoundItem.userproperties(strOtherInfo).Value
                                objFoundItem.close(Outlook.OlInspectorClose.olDiscard)
                                objFoundItem = Nothing
                            Else
                                objSubFolder = objFolder.Folders(objProps(0))
                                If objSubFolder Is Nothing Then
                                    Dim strName As String
                                    strName = ""
                                    strName = Mid(objProps(0), 3, 99)
                                    objSubFolder = objFolder.Folders(strName)
                                End If
                                Err.Clear()
                                objFoundItem = objSubFolder.Items.Find("[" & objProps(1) & "] = '" & Replace(pSourceMessage.UserProperties(objProps(1)).Value, "'", "''") & "'")

                                Err.Clear()
                                ' Here the user property named by Other is tried first, and the
                                ' FieldTag property is read only when it gives nothing.
                                strFieldValue = objFoundItem.UserProperties(strOtherInfo).Value
                                If strFieldValue = "" Then
                                    Err.Clear()
                                    objProp = Nothing
                                    objProp = objFoundItem.PropertyAccessor
                                    strFieldValue = objProp.GetProperty(strFieldTagName)
                                End If
                                objFoundItem.close(Outlook.OlInspectorClose.olDiscard)
                                objFoundItem = Nothing
                                objSubFolder = Nothing
                            End If
                        Else
                            Err.Clear()
                            ' The same priority applies when the value comes from the source item
                            ' itself.
                            strFieldValue = pSourceMessage.UserProperties(strOtherInfo).Value
                            If strFieldValue = "" Then

                                objProp = Nothing
                                objProp = pSourceMessage.PropertyAccessor
                                strFieldValue = objProp.GetProperty(strFieldTagName)

                                objProp = Nothing
                            End If
                        End If

                        strMsg = ""
                        strMsg = strFieldValue
                        ' Line breaks become line feeds so the cell wraps: "A" CRLF "B" becomes
                        ' "A~B" and then "A" LF "B". A literal "~" in the value also becomes a
                        ' line feed.
                        strMsg = Replace(strMsg, vbNewLine, "~")
                        strMsg = Replace(strMsg, "~", vbLf)
                        ' The Subject must name a range on the active sheet, such as a defined
                        ' name or an address; if it doesn't, the write fails and is skipped.
                        objApp.ActiveSheet.Range(objSortMessage.Subject).value = strMsg

                        strWordfield = objSortMessage.fields("Other")
                        strWordfield = objSortMessage.UserProperties("Other").Value

                        objProps = objApp.ActiveWorkbook.CustomDocumentProperties

                        ' As in Word, the Other name becomes a custom property holding the value,
                        ' so duplicate names fail silently.
                        objProps.Add(name:=strWordfield, LinkToContent:=False, Type:=4, Value:=strMsg)
                        objProps = Nothing
                        ' The definition item is closed without saving.
                        objSortMessage.close(Outlook.OlInspectorClose.olDiscard)
                        objSortMessage = Nothing
                    Next

                    Dim objRoot As RegistryKey
                    ' The same per-user registry key as in the Word branch supplies the user
                    ' details.
                    objRoot = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0\Outlook\Options\SalesOutlook")


                    Dim prpDoc

                    prpDoc = objApp.ActiveWorkbook.CustomDocumentProperties
                    prpDoc.Add(Name:="UserName", LinkToContent:=False, Type:=4, Value:=Convert.ToString(objRoot.GetValue("UserName")))
                    ' Each user detail goes both to a custom property and to the sheet range with
                    ' the same name.
                    objApp.ActiveSheet.Range("UserName").value = Convert.ToString(objRoot.GetValue("UserName"))

                    prpDoc.Add(Name:="UserFirstName", LinkToContent:=False, Type:=4, Value:=Convert.ToString(objRoot.GetValue("UserFirstName")))
                    objApp.ActiveSheet.Range("UserFirstName").Value = Convert.ToString(objRoot.GetValue("UserFirstName") & "")

                    prpDoc.Add(Name:="UserLastName", LinkToContent:=False, Type:=4, Value:=Convert.ToString(objRoot.GetValue("UserLastName")))
                    objApp.ActiveSheet.Range("UserLastName").Value = Convert.ToString(objRoot.GetValue("UserLastName") & "")

                    prpDoc.Add(Name:="UserJobTitle", LinkToContent:=False, Type:=4, Value:=Convert.ToString(objRoot.GetValue("UserJobTitle")))
                    objApp.ActiveSheet.Range("UserJobTitle").Value = Convert.ToString(objRoot.GetValue("UserJobTitle") & "")

                    prpDoc.Add(Name:="UserDepartment", LinkToContent:=False, Type:=4, Value:=Convert.ToString(objRoot.GetValue("UserDepartment")))
                    objApp.ActiveSheet.Range("UserDepartment").Value = Convert.ToString(objRoot.GetValue("UserDepartment") & "")

                    prpDoc.Add(Name:="UserCompanyName", LinkToContent:=False, Type:=4, Value:=Convert.ToString(objRoot.GetValue("UserCompanyName") & ""))
                    objApp.ActiveSheet.Range("UserCompanyName").Value = Convert.ToString(objRoot.GetValue("UserCompanyName") & "")

                    prpDoc.Add(Name:="UserCompanyAddress", LinkToContent:=False, Type:=4, Value:=Convert.ToString(objRoot.GetValue("UserCompanyAddress")))
                    objApp.ActiveSheet.Range("UserCompanyAddress").Value = Convert.ToString(objRoot.GetValue("UserCompanyAddress") & "")

                    prpDoc.Add(Name:="UserCompanyAddress2", LinkToContent:=False, Type:=4, Value:=Convert.ToString(objRoot.GetValue("UserCompanyAddress2")))
                    objApp.ActiveSheet.Range("UserCompanyAddress2").Value = Convert.ToString(objRoot.GetValue("UserCompanyAddress2") & "")

                    prpDoc.Add(Name:="UserCompanyAddress3", LinkToContent:=False, Type:=4, Value:=Convert.ToString(objRoot.GetValue("UserCompanyAddress3")))
                    objApp.ActiveSheet.Range("UserCompanyAddress3").Value = Convert.ToString(objRoot.GetValue("UserCompanyAddress3") & "")

                    prpDoc.Add(Name:="UserPhoneOffice", LinkToContent:=False, Type:=4, Value:=Convert.ToString(objRoot.GetValue("UserPhoneOffice")))
                    objApp.ActiveSheet.Range("UserPhoneOffice").Value = Convert.ToString(objRoot.GetValue("UserPhoneOffice") & "")

                    prpDoc.Add(Name:="UserPhoneCell", LinkToContent:=False, Type:=4, Value:=Convert.ToString(objRoot.GetValue("UserPhoneCell")))
                    objApp.ActiveSheet.Range("UserPhoneCell").Value = Convert.ToString(objRoot.GetValue("UserPhoneCell") & "")

                    prpDoc.Add(Name:="UserFax", LinkToContent:=False, Type:=4, Value:=Convert.ToString(objRoot.GetValue("UserFax")))
                    objApp.ActiveSheet.Range("UserFax").Value = Convert.ToString(objRoot.GetValue("UserFax") & "")

                    prpDoc.Add(Name:="UserEmail1", LinkToContent:=False, Type:=4, Value:=Convert.ToString(objRoot.GetValue("UserEmail1")))
                    objApp.ActiveSheet.Range("UserEmail1").Value = Convert.ToString(objRoot.GetValue("UserEmail1") & "")

                    prpDoc.Add(Name:="UserEmail2", LinkToContent:=False, Type:=4, Value:=Convert.ToString(objRoot.GetValue("UserEmail2")))
                    objApp.ActiveSheet.Range("UserEmail2").Value = Convert.ToString(objRoot.GetValue("UserEmail2") & "")

                    prpDoc.Add(Name:="UserSalutation", LinkToContent:=False, Type:=4, Value:=Convert.ToString(objRoot.GetValue("UserSalutation")))
                    objApp.ActiveSheet.Range("UserSalutation").Value = Convert.ToString(objRoot.GetValue("UserSalutation") & "")

                    prpDoc.Add(Name:="UserClosing", LinkToContent:=False, Type:=4, Value:=Convert.ToString(objRoot.GetValue("UserClosing")))
                    objApp.ActiveSheet.Range("UserClosing").Value = Convert.ToString(objRoot.GetValue("UserClosing") & "")
                    ' The key is closed only after all the reads.
                    objRoot.Close()

                    prpDoc = Nothing


                    ' Unlike Word, all eleven source IDs are added, even the empty ones, and "&
                    ' """ turns a missing value into an empty string.
                    For lngX = 0 To UBound(varSourceArray)
                        prpDoc = objApp.ActiveWorkbook.CustomDocumentProperties

                        prpDoc.Add(name:=varSourceArray(lngX), LinkToContent:=False, Type:=4, Value:=pSourceMessage.UserProperties(varSourceArray(lngX)).Value & "")
                        prpDoc = Nothing
                    Next


                    prpDoc = objApp.activeworkbook.CustomDocumentProperties
                    ' The same bookkeeping properties as in Word are added, with DocumentType set
                    ' to "Excel".
                    prpDoc.Add(name:="TargetFolder", LinkToContent:=False, Type:=4, Value:=gTargetFolderPath)
                    prpDoc = Nothing

                    prpDoc = objApp.activeworkbook.CustomDocumentProperties
                    prpDoc.Add(name:="DocumentType", LinkToContent:=False, Type:=4, Value:="Excel")
                    prpDoc = Nothing

                    prpDoc = objApp.activeworkbook.CustomDocumentProperties
                    prpDoc.Add(name:="Posted", LinkToContent:=False, Type:=2, Value:=False)
                    prpDoc = Nothing

                    objApp.Activate()
                    ' Excel is shown and left running with the workbook open.
                    objApp.Visible = True

            End Select
        Else
            ' This runs only when no source item was passed; the template has already been saved
            ' to disk by this point.
            MsgBox("Invalid Source Message Encountered!" & vbCr & "Please verify your SalesOutlook Folder Settings under Tools|Options.", MsgBoxStyle.Critical, "SalesOutlook")
        End If
        objAttachment = Nothing
        ' Only the runtime wrapper is released; the Word or Excel instance stays open for the user
        ' because it was never quit.
        If TypeName(objApp) <> "Nothing" Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objApp)
        End If
        objApp = Nothing

        ' The second collect-and-wait pass frees the wrappers whose finalizers ran during the
        ' first pass, so the COM references are really dropped.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()

        objFoundItem = Nothing
        objSortMessages = Nothing
        objSortMessage = Nothing
        strFieldValue = ""
        objFolder = Nothing

        ' Closing with olDiscard drops changes made to the source message during the lookups.
        pSourceMessage.close(Outlook.OlInspectorClose.olDiscard)
        pSourceMessage = Nothing
        ' The folder item that carried the template is closed last, after its attachment has been
        ' saved and used.
        pFolderMessage.close()
        pFolderMessage = Nothing
        Exit Sub
    End Sub
End Class
