' Fills an Office template with values taken from Outlook items. The first attachment of one
' message is saved into the application folder and opened in a new Word or Excel instance, then
' custom document properties and same-named fields are written. In the Word path, each mapping
' item from a dropdown folder names a form field by its Subject and a source property by its Other
' and FieldTag properties. Its Product Group decides whether the value comes from the source
' message itself or from a record found in the main folder or one of its subfolders. Details of
' the current user are read from a registry key under the current user hive and go into both
' properties and fields, or into named ranges in Excel. Both paths end by adding fixed properties,
' showing the application, releasing the COM reference and closing both Outlook items without
' saving, all under suppressed errors.
Imports System.IO
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop

Partial Public Class frmDocument
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Saves the first attachment of pFolderMessage, opens it in a new instance of the application
    ''' named by pApplication ("Word" or "Excel"; any other value opens nothing) and fills it from
    ''' pSourceMessage. pDropDowns must expose an Items collection holding the mapping items. Both
    ''' message items are closed with changes discarded at the end, so callers must not use them
    ''' afterwards.
    ''' </summary>
    Sub LoadFileOLD(ByVal pFolderMessage As Object, ByVal pSourceMessage As Object, ByVal pApplication As String, ByVal pDropDowns As Object) 'pSourceMessage can be an EMAIL or an inquiry (FILE)

        ' Every failing statement is skipped and execution goes on with the next one. A variable
        ' assigned in a failing statement keeps its previous value, which is why the loop below
        ' resets its working variables on each pass and clears Err before the checks that matter.
        On Error Resume Next

        Dim oItm
        Dim oMsg

        Dim aUserProperties() As String

        ' Eleven source property names (indexes 0 to 10) are copied as custom document properties
        ' after the field filling: in Word only when the value is not empty, in Excel always.
        aUserProperties = Split("AccountID~ContactID~OppID~Alignment~Team~Account Manager~Inquiry ID~OpportunityProductID~NoteID~ApptID~TaskID", "~")

        Dim lngProperty As Long
        Dim strUserPropertyValue As String
        Dim strFieldTagName As String
        Dim strDocPropName As String
        Dim strDocPropValue As String
        Dim aProductGroup
        Dim folder
        Dim fldrMsgs 'items of folder
        Dim strFolder As String
        Dim oFilter
        Dim filteredItems
        Dim oFolder
        Dim oPropertyAccessor
        Dim strValue As String
        Dim objReg As Microsoft.Win32.RegistryKey
        Dim oDocProp

        ' DASL filter that keeps only the items whose named MAPI property RecordType equals
        ' 'Document Management Fields'; the quotes around the schema name are doubled for the VB
        ' literal.
        Dim strRestriction = "@SQL=(""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/RecordType"" = 'Document Management Fields')"


        Dim oDoc As Word.Document


        ' Main folder, resolved from the entry and store IDs held in fid and sid. The Account
        ' Profiles lookup searches its items, and the other lookups search its subfolders.
        folder = oOutlook.Session.GetFolderFromID(fid, sid) 'GET CORRECT FOLDER ITEMS


        ' Only the mapping items pass the restriction. Sorting by Subject fixes the order in which
        ' fields are filled and properties are added.
        oFilter = pDropDowns.Items.Restrict(strRestriction)
        oFilter.Sort("[Subject]")
        'PREPARE TEMPLATE FOR INSERTING CUSTOM VB PROPERTIES AND TEXT

        Dim pAttachment = pFolderMessage.Attachments(1)


        'Default to Sales Outlook Folder for the transfer of the attached file to disk and then modify

        pAttachment.SaveAsFile(gAppPath & "\" & pAttachment.FileName)

        ' Set from ActiveDocument once the Word template is open; the Excel path never sets it and
        ' uses ActiveWorkbook instead.
        oDoc = Nothing

        ' A missing source message skips both application paths and only shows the warning in the
        ' Else branch.
        If Not pSourceMessage Is Nothing Then 'SEELCT FOLDER BASED ON FIRST LETER OF FIELD TAG

            Select Case pApplication
                Case "Word"
                    objApp = New Word.Application
                    objApp.Activate()

                    'OPEN DOC TEMPLATE BASED ON FILE ATTACHMENT NAME
                    objApp.Documents.Open(gAppPath & "\" & pAttachment.FileName)
                    ' Right after Open, the opened file is the active document, so oDoc and
                    ' objApp.ActiveDocument refer to the same document for the rest of the Word
                    ' path.
                    oDoc = objApp.ActiveDocument 'GET NEW TEMPLATE REFERENCE

                    'NOW FILL PROPERTIES AND EXLUDE OTHER RECORD LOOKUPS

                    For Each oItm In oFilter

                        ' Cleared on each pass so that a failed read in this iteration cannot
                        ' carry over a value from the previous mapping item.
                        strDocPropValue = ""
                        strFieldTagName = ""
                        strUserPropertyValue = ""
                        strDocPropName = ""
                        strUserPropertyValue = oItm.UserProperties("Other").Value 'GET VALUE OF SUBJECT ITEM FIELD
                        strFieldTagName = oItm.UserProperties("FieldTag").Value 'GET VALUE OF SUBJECT ITEM FIELD
                        ' Starting from an empty array means a failed read of Product Group leaves
                        ' UBound at -1. That sends the item to the Else branch, which reads
                        ' straight from the source message.
                        aProductGroup = New String() {}
                        aProductGroup = oItm.UserProperties("Product Group").Value 'CONTAINS SELECTION
                        '#Forgen value in dropdown
                        If UBound(aProductGroup) > 0 Then
                            If aProductGroup(0) = "Account Profiles" Then
                                'USING GLOBAL VARIABLES LOOK UP THE APPROPRIATE SUB FOLDER OF FOLDER MESSAGE
                                oMsg = folder.Items.Find("[" & aProductGroup(1) & "] = '" & Replace(pSourceMessage.UserProperties(aProductGroup(1)).Value & "", "'", "''") & "'")
                                strDocPropValue = oMsg.UserProperties(strUserPropertyValue).Value
                                ' olDiscard closes the found record without saving anything to it.
                                oMsg.close(olDiscard)
                                oMsg = Nothing
                            Else 'GET THE VALUE FROM THE SUBJECT ITEMS OR PARENT

                                'USING SALESOUTLOOK FOLDER LOCATED ON OUTLOOK FOLDER LIST
                                'NOT FOLDER MESSAGE IN ORDER TO FIND SUBFOLDER
                                oFolder = folder.Folders(aProductGroup(0))
                                ' A failed Folders lookup leaves oFolder as Nothing, so the name
                                ' is retried without its first two characters. Mid starting at
                                ' position 3 takes up to 99 characters, so "xyFolder" becomes
                                ' "Folder".
                                If oFolder Is Nothing Then
                                    strFolder = ""
                                    strFolder = Mid(aProductGroup(0), 3, 99)
                                    oFolder = folder.Folders(strFolder)
                                End If
                                ' Clears the error from a failed first folder lookup so that the
                                ' check after the property Add does not report it.
                                Err.Clear()
                                'SET SUBFOLDER
                                oMsg = oFolder.Items.Find("[" & aProductGroup(1) & "] = '" & Replace(pSourceMessage.UserProperties(aProductGroup(1)).Value & "", "'", "''") & "'")

                                ' Without a FieldTag, the value is read from the user property
                                ' named in Other. With a FieldTag, that tag is passed as a
                                ' property name to PropertyAccessor.GetProperty instead. The two
                                ' tests are exclusive, so exactly one source is read.
                                If strFieldTagName = "" Then
                                    strDocPropValue = oMsg.UserProperties(strUserPropertyValue).Value
                                End If
                                If strFieldTagName <> "" Then
                                    oPropertyAccessor = Nothing
                                    oPropertyAccessor = oMsg.PropertyAccessor
                                    strDocPropValue = oPropertyAccessor.GetProperty(strFieldTagName) 'GET DOC PROPERTY VALUE
                                    oPropertyAccessor = Nothing
                                End If
                                oMsg.close(olDiscard)
                                oMsg = Nothing
                                ' Reset so that the Is Nothing test starts fresh for the next
                                ' mapping item.
                                oFolder = Nothing
                            End If
                        Else
                            ' A single-entry or empty Product Group takes the value from the
                            ' source message itself, using the same Other/FieldTag rule as the
                            ' subfolder branch.
                            If strFieldTagName = "" Then
                                strDocPropValue = pSourceMessage.UserProperties(strUserPropertyValue).Value
                            End If
                            'GET THE VALUE FROM THE SUBJECT ITEMS OR PARENT
                            If strFieldTagName <> "" Then
                                oPropertyAccessor = Nothing
                                oPropertyAccessor = pSourceMessage.PropertyAccessor
                                strDocPropValue = oPropertyAccessor.GetProperty(strFieldTagName) 'GET DOC PROPERTY VALUE
                                oPropertyAccessor = Nothing
                            End If
                        End If
                        strValue = ""
                        ' An empty value writes nothing into the document, but the custom property
                        ' below is still added with an empty string because strValue was reset
                        ' above.
                        If strDocPropValue <> "" Then
                            strValue = ""
                            strValue = strDocPropValue
                            ' Line breaks become "~" while the value sits in the form field. The
                            ' document-wide replace after the loop turns every "~" back into a
                            ' paragraph mark, including any tilde already present in the data or
                            ' the template.
                            strValue = Replace(strValue, vbNewLine, "~")

                            Err.Clear()
                            ' Text, check box and dropdown fields are each set through their own
                            ' member. The bookmark of the same name also gets the raw text, except
                            ' where it holds the check box or dropdown just set.
                            Select Case objApp.ActiveDocument.FormFields(oItm.Subject).Type
                            Case "70" 'Text Field
                                objApp.ActiveDocument.FormFields(oItm.Subject).Result = strValue
                                objApp.ActiveDocument.Bookmarks(oItm.Subject).Range.Text = strValue

                            Case "71" 'Check Box Field
                                ' CBool accepts text such as "True" or "False" or a number, where
                                ' non-zero means True. Any other text fails and leaves the box
                                ' unchanged.
                                objApp.ActiveDocument.FormFields(oItm.Subject).CheckBox.Value = CBool(strValue)
                                If objApp.ActiveDocument.Bookmarks(oItm.Subject).Range.FormFields.Count = 0 Then
                                    objApp.ActiveDocument.Bookmarks(oItm.Subject).Range.Text = strValue
                                End If

                            ' DropDown.Value is an index into the entry list, so strValue must be
                            ' numeric text; other text fails and is skipped.
                            Case "83" 'Dropdown Field
                                objApp.ActiveDocument.FormFields(oItm.Subject).DropDown.Value = strValue
                                If objApp.ActiveDocument.Bookmarks(oItm.Subject).Range.FormFields.Count = 0 Then
                                    objApp.ActiveDocument.Bookmarks(oItm.Subject).Range.Text = strValue
                                End If

                            Case Else

                                ' Any other field type is written the same way as a text field.
                                objApp.ActiveDocument.FormFields(oItm.Subject).Result = strValue
                                objApp.ActiveDocument.Bookmarks(oItm.Subject).Range.Text = strValue
                            End Select

                        End If
                        ' Drops any error from the field writes so that the message after the Add
                        ' reports only property failures.
                        Err.Clear()

                        strDocPropName = oItm.UserProperties("Other").Value

                        Err.Clear()

                        'SET DOCUMENT PROPERTY
                        oDocProp = oDoc.CustomDocumentProperties
                        ' LinkToContent False stores the value itself rather than linking the
                        ' property to document content.
                        oDocProp.Add(Name:=strDocPropName, LinkToContent:=False, Type:=msoPropertyTypeString, Value:=strValue)
                        oDocProp = Nothing

                        ' Any error raised since the Clear above, whether from reading the
                        ' properties collection or from Add, is shown with the property name, and
                        ' the loop goes on.
                        If Err.Number <> 0 Then
                            MsgBox(Err.Description & " Field " & strDocPropName)
                        End If


                        ' Mapping items are closed with olDiscard, so the dropdown folder is left
                        ' unchanged.
                        oItm.close(olDiscard)
                        oItm = Nothing
                    Next 'Next oItm

                    ' Runs after the mapping loop, so these names are added after any mapped
                    ' property of the same name; empty source values are skipped.
                    For lngProperty = 0 To UBound(aUserProperties) 'REPLACE ANY MISSING DOC PROPERTIES

                        If pSourceMessage.UserProperties(aUserProperties(lngProperty)).Value <> "" Then
                            oDocProp = oDoc.CustomDocumentProperties
                            oDocProp.Add(Name:=aUserProperties(lngProperty), LinkToContent:=False, Type:=msoPropertyTypeString, Value:=pSourceMessage.UserProperties(aUserProperties(lngProperty)).Value & "")
                            oDocProp = Nothing
                        End If

                    Next

                    oMsg = Nothing : oItm = Nothing
                    'Add User info to register
                    objReg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")
                    oDocProp = oDoc.CustomDocumentProperties
                    ' Each registry value goes both into a custom property and into the form field
                    ' of the same name. A template lacking that field only loses the field write.
                    oDocProp.Add(Name:="UserName", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserName")))
                    objApp.ActiveDocument.FormFields("UserName").Result = Convert.ToString(objReg.GetValue("UserName") & "")
                    oDocProp = oDoc.CustomDocumentProperties
                    oDocProp.Add(Name:="UserFirstName", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserFirstName")))
                    objApp.ActiveDocument.FormFields("UserFirstName").Result = Convert.ToString(objReg.GetValue("UserFirstName") & "")
                    oDocProp = oDoc.CustomDocumentProperties
                    oDocProp.Add(Name:="UserLastName", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserLastName")))
                    objApp.ActiveDocument.FormFields("UserLastName").Result = Convert.ToString(objReg.GetValue("UserLastName") & "")
                    oDocProp = oDoc.CustomDocumentProperties
                    oDocProp.Add(Name:="UserJobTitle", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserJobTitle")))
                    objApp.ActiveDocument.FormFields("UserJobTitle").Result = Convert.ToString(objReg.GetValue("UserJobTitle") & "")
                    oDocProp = oDoc.CustomDocumentProperties
                    oDocProp.Add(Name:="UserDepartment", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserDepartment")))
                    objApp.ActiveDocument.FormFields("UserDepartment").Result = Convert.ToString(objReg.GetValue("UserDepartment") & "")
                    oDocProp = oDoc.CustomDocumentProperties
                    ' Positional arguments follow the same order as the named ones used elsewhere:
                    ' name, link flag, type, value.
                    oDocProp.Add("UserCompanyName", False, MsoDocProperties.msoPropertyTypeString, Convert.ToString(objReg.GetValue("UserCompanyName") & ""))
                    objApp.ActiveDocument.FormFields("UserCompanyName").Result = Convert.ToString(objReg.GetValue("UserCompanyName") & "")
                    oDocProp = oDoc.CustomDocumentProperties
                    oDocProp.Add(Name:="UserCompanyAddress", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserCompanyAddress")))
                    objApp.ActiveDocument.FormFields("UserCompanyAddress").Result = Convert.ToString(objReg.GetValue("UserCompanyAddress") & "")
                    oDocProp = oDoc.CustomDocumentProperties
                    oDocProp.Add(Name:="UserCompanyAddress2", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserCompanyAddress2")))
                    objApp.ActiveDocument.FormFields("UserCompanyAddress2").Result = Convert.ToString(objReg.GetValue("UserCompanyAddress2") & "")
                    oDocProp = oDoc.CustomDocumentProperties
                    oDocProp.Add(Name:="UserCompanyAddress3", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserCompanyAddress3")))
                    objApp.ActiveDocument.FormFields("UserCompanyAddress3").Result = Convert.ToString(objReg.GetValue("UserCompanyAddress3") & "")
                    oDocProp = oDoc.CustomDocumentProperties
                    oDocProp.Add(Name:="UserPhoneOffice", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserPhoneOffice")))
                    objApp.ActiveDocument.FormFields("UserPhoneOffice").Result = Convert.ToString(objReg.GetValue("UserPhoneOffice") & "")
                    oDocProp = oDoc.CustomDocumentProperties
                    oDocProp.Add(Name:="UserPhoneCell", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserPhoneCell")))
                    objApp.ActiveDocument.FormFields("UserPhoneCell").Result = Convert.ToString(objReg.GetValue("UserPhoneCell") & "")
                    oDocProp = oDoc.CustomDocumentProperties
                    oDocProp.Add(Name:="UserFax", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserFax")))
                    objApp.ActiveDocument.FormFields("UserFax").Result = Convert.ToString(objReg.GetValue("UserFax") & "")
                    oDocProp = oDoc.CustomDocumentProperties
                    oDocProp.Add(Name:="UserEmail1", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserEmail1")))
                    objApp.ActiveDocument.FormFields("UserEmail1").Result = Convert.ToString(objReg.GetValue("UserEmail1") & "")
                    oDocProp = oDoc.CustomDocumentProperties
                    oDocProp.Add(Name:="UserEmail2", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserEmail2")))
                    objApp.ActiveDocument.FormFields("UserEmail2").Result = Convert.ToString(objReg.GetValue("UserEmail2") & "")
                    oDocProp = oDoc.CustomDocumentProperties
                    oDocProp.Add(Name:="UserSalutation", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserSalutation")))
                    objApp.ActiveDocument.FormFields("UserSalutation").Result = Convert.ToString(objReg.GetValue("UserSalutation") & "")
                    oDocProp = oDoc.CustomDocumentProperties
                    oDocProp.Add(Name:="UserClosing", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserClosing")))
                    objApp.ActiveDocument.FormFields("UserClosing").Result = Convert.ToString(objReg.GetValue("UserClosing") & "")
                    oDocProp = Nothing


                    oDocProp = oDoc.CustomDocumentProperties
                    ' TargetFolder comes from the global gTargetFolderPath, DocumentType records
                    ' which application opened the file, and Posted starts as False.
                    oDocProp.Add(Name:="TargetFolder", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=gTargetFolderPath)
                    oDocProp = Nothing

                    oDocProp = oDoc.CustomDocumentProperties
                    oDocProp.Add("DocumentType", False, MsoDocProperties.msoPropertyTypeString, "Word")
                    oDocProp = Nothing

                    oDocProp = oDoc.CustomDocumentProperties
                    oDocProp.Add("Posted", False, MsoDocProperties.msoPropertyTypeBoolean, False)
                    oDocProp = Nothing

                    ' Replace:=2 replaces every match across the whole document range, restoring
                    ' the line breaks that were encoded as "~" during filling.
                    objApp.ActiveDocument.Range.Find.Execute(FindText:="~", ReplaceWith:="^p", Replace:=2)

                    ' Two passes: all fields of type 85 are updated before any field of type 3.
                    ' Keep this order when changing either loop.
                    For Each fld In objApp.ActiveDocument.Fields

                        If fld.Type = 85 Then
                            fld.Update()
                        End If
                    Next
                    For Each fld In objApp.ActiveDocument.Fields

                        If fld.Type = 3 Then
                            fld.Update()
                        End If
                    Next

                    objApp.Activate()
                    objApp.Visible = True
                    ' Marks the normal template as unchanged so Word does not offer to save it
                    ' when closed.
                    objApp.NormalTemplate.Saved = True

                Case "Excel"

                    ' The Excel path has no mapping loop. Only registry values, the eleven source
                    ' properties and the fixed properties are written.
                    objApp = New Excel.Application
                    objApp.Activate()

                    'OPEN DOC TEMPLATE BASED ON FILE ATTACHMENT NAME
                    objApp.Workbooks.Open(gAppPath & "\" & pAttachment.FileName)

                    'Add User info to register
                    objReg = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")

                    objApp.ActiveWorkbook.CustomDocumentProperties.Add(Name:="UserName", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserName")))
                    ' Each value also goes into the named range of the same name on the active
                    ' sheet; a missing name skips just that write.
                    objApp.ActiveSheet.Range("UserName").value = Convert.ToString(objReg.GetValue("UserName"))

                    objApp.ActiveWorkbook.CustomDocumentProperties.Add(Name:="UserFirstName", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserFirstName")))
                    objApp.ActiveSheet.Range("UserFirstName").Value = Convert.ToString(objReg.GetValue("UserFirstName") & "")

                    objApp.ActiveWorkbook.CustomDocumentProperties.Add(Name:="UserLastName", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserLastName")))
                    objApp.ActiveSheet.Range("UserLastName").Value = Convert.ToString(objReg.GetValue("UserLastName") & "")

                    objApp.ActiveWorkbook.CustomDocumentProperties.Add(Name:="UserJobTitle", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserJobTitle")))
                    objApp.ActiveSheet.Range("UserJobTitle").Value = Convert.ToString(objReg.GetValue("UserJobTitle") & "")

                    objApp.ActiveWorkbook.CustomDocumentProperties.Add(Name:="UserDepartment", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserDepartment")))
                    objApp.ActiveSheet.Range("UserDepartment").Value = Convert.ToString(objReg.GetValue("UserDepartment") & "")


                    objApp.ActiveWorkbook.CustomDocumentProperties.Add("UserCompanyName", False, MsoDocProperties.msoPropertyTypeString, Convert.ToString(objReg.GetValue("UserCompanyName") & ""))
                    objApp.ActiveSheet.Range("UserCompanyName").Value = Convert.ToString(objReg.GetValue("UserCompanyName") & "")

                    objApp.ActiveWorkbook.CustomDocumentProperties.Add(Name:="UserCompanyAddress", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserCompanyAddress")))
                    objApp.ActiveSheet.Range("UserCompanyAddress").Value = Convert.ToString(objReg.GetValue("UserCompanyAddress") & "")

                    objApp.ActiveWorkbook.CustomDocumentProperties.Add(Name:="UserCompanyAddress2", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserCompanyAddress2")))
                    objApp.ActiveSheet.Range("UserCompanyAddress2").Value = Convert.ToString(objReg.GetValue("UserCompanyAddress2") & "")

                    objApp.ActiveWorkbook.CustomDocumentProperties.Add(Name:="UserCompanyAddress3", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserCompanyAddress3")))
                    objApp.ActiveSheet.Range("UserCompanyAddress3").Value = Convert.ToString(objReg.GetValue("UserCompanyAddress3") & "")

                    objApp.ActiveWorkbook.CustomDocumentProperties.Add(Name:="UserPhoneOffice", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserPhoneOffice")))
                    objApp.ActiveSheet.Range("UserPhoneOffice").Value = Convert.ToString(objReg.GetValue("UserPhoneOffice") & "")

                    objApp.ActiveWorkbook.CustomDocumentProperties.Add(Name:="UserPhoneCell", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserPhoneCell")))
                    objApp.ActiveSheet.Range("UserPhoneCell").Value = Convert.ToString(objReg.GetValue("UserPhoneCell") & "")

                    objApp.ActiveWorkbook.CustomDocumentProperties.Add(Name:="UserFax", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserFax")))
                    objApp.ActiveSheet.Range("UserFax").Value = Convert.ToString(objReg.GetValue("UserFax") & "")

                    objApp.ActiveWorkbook.CustomDocumentProperties.Add(Name:="UserEmail1", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserEmail1")))
                    objApp.ActiveSheet.Range("UserEmail1").Value = Convert.ToString(objReg.GetValue("UserEmail1") & "")

                    objApp.ActiveWorkbook.CustomDocumentProperties.Add(Name:="UserEmail2", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserEmail2")))
                    objApp.ActiveSheet.Range("UserEmail2").Value = Convert.ToString(objReg.GetValue("UserEmail2") & "")

                    objApp.ActiveWorkbook.CustomDocumentProperties.Add(Name:="UserSalutation", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserSalutation")))
                    objApp.ActiveSheet.Range("UserSalutation").Value = Convert.ToString(objReg.GetValue("UserSalutation") & "")

                    objApp.ActiveWorkbook.CustomDocumentProperties.Add(Name:="UserClosing", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=Convert.ToString(objReg.GetValue("UserClosing")))
                    objApp.ActiveSheet.Range("UserClosing").Value = Convert.ToString(objReg.GetValue("UserClosing") & "")


                    'INSERT REMAING DOCUMENT PROPERTIES
                    For lngProperty = 0 To UBound(aUserProperties)
                        ' Unlike the Word path, every name is added, including those whose source
                        ' value is empty.
                        oDocProp = objApp.ActiveWorkbook.CustomDocumentProperties
                        oDocProp.Add(Name:=aUserProperties(lngProperty), LinkToContent:=False, Type:=msoPropertyTypeString, Value:=pSourceMessage.UserProperties(aUserProperties(lngProperty)).Value & "")
                        oDocProp = Nothing

                    Next

                    oDocProp = objApp.ActiveWorkbook.CustomDocumentProperties
                    oDocProp.Add(Name:="TargetFolder", LinkToContent:=False, Type:=msoPropertyTypeString, Value:=gTargetFolderPath)
                    oDocProp = Nothing

                    oDocProp = objApp.ActiveWorkbook.CustomDocumentProperties
                    oDocProp.Add("DocumentType", False, MsoDocProperties.msoPropertyTypeString, "Excel")
                    oDocProp = Nothing

                    oDocProp = objApp.ActiveWorkbook.CustomDocumentProperties
                    oDocProp.Add("Posted", False, MsoDocProperties.msoPropertyTypeBoolean, False)
                    oDocProp = Nothing

            End Select

        Else

            ' Shown when pSourceMessage is Nothing; execution then continues with the cleanup
            ' below.
            MsgBox("Invalid Source Message Encountered!" & vbCr & _
            "Please verify your SalesOutlook Folder Settings under Tools|Options.", MsgBoxStyle.Critical, "SalesOutlook")
        End If

        objApp.Activate()
        objApp.Visible = True
        objApp.NormalTemplate.Saved = True


        pAttachment = Nothing
        If Not objReg Is Nothing Then objReg.Close()

        ' Releases this code's reference to the application object; the application itself is not
        ' quit and stays open for the user. The doubled collect-and-wait lets the finalizers of
        ' other COM wrappers run and then collects what they released.
        System.Runtime.InteropServices.Marshal.ReleaseComObject(objApp)
        GC.Collect()
        GC.WaitForPendingFinalizers()
        GC.Collect()
        GC.WaitForPendingFinalizers()

        objApp = Nothing
        oMsg = Nothing : oItm = Nothing : oFolder = Nothing
        strValue = ""
        folder = Nothing
        ' Both caller-supplied items are closed without saving. Setting the ByVal parameters to
        ' Nothing affects only this method's copies.
        pSourceMessage.close(olDiscard)
        pSourceMessage = Nothing
        pFolderMessage.close(olDiscard)
        pFolderMessage = Nothing

    End Sub

End Class
