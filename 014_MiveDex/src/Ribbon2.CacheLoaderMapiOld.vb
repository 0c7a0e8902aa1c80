' Rebuilds one local INI cache file, chosen by its file name, from configuration items stored in
' Outlook folders. LoadSOCacheMAPI first reads folder and store IDs from the current user's
' registry and resolves the account profile folder. It then deletes the old cache file and
' branches on the requested file name. The drop-down branch builds an IniFile object in memory and
' saves it once, while the system-folder and setup branches write key by key through
' WritePrivateProfileString. On Error Resume Next stays active for the whole procedure, so a
' failing statement is skipped and its error is checked through Err afterwards; status text goes
' to MyWindow.Label1 as items are processed.
Imports MiveDex.MyWindow
Imports System.IO
Imports Microsoft.Win32
Imports System.Media
Imports MadMilkman.Ini
Imports Outlook = Microsoft.Office.Interop.Outlook

Partial Public Class Ribbon2
    Implements Microsoft.Office.Core.IRibbonExtensibility


    ''' <summary>
    ''' Takes the bare cache file name, such as "SOSetup.ini", and uses it to pick the Select Case
    ''' branch and to build both the output path and the log file name. A name that matches no Case
    ''' still deletes any existing file of that name and then writes nothing.
    ''' </summary>
    Public Sub LoadSOCacheMAPI(ByVal pIniFile As String)

        Dim objTarget As Object, objItems As Outlook.Items, oPost As Redemption.RDOPostItem
        Dim objSummary As IniFile = New IniFile()

        Dim lgReturn As Long, strItemType As String, strKey As String, strKeyValue As String
        ' Root of all output: every cache file and log file is placed directly in this folder
        ' under the roaming AppData path. The folder itself is not created here, so all later
        ' writes assume it already exists.
        Dim strSOFolderPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        ' CreateSubKey opens the key if it exists and creates it otherwise, so the reads below
        ' never fail on a missing key; a missing value just comes back as Nothing.
        Dim objSettings As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")

        ' Convert.ToString turns a missing registry value (Nothing) into an empty string, so all
        ' three IDs are strings even on a fresh profile. An empty system folder ID is what later
        ' selects the by-name lookup in the system-folder branch.
        Dim strAccountProfileFolderID As String = Convert.ToString(objSettings.GetValue("AccountProfileFolderID"))
        Dim strSalesOutlookStoreID As String = Convert.ToString(objSettings.GetValue("SalesOutlookStoreID"))
        Dim strSystemFolderID As String = Convert.ToString(objSettings.GetValue("SystemFolderID"))
        ' The key is closed right after the three reads because nothing later in the procedure
        ' touches the registry.
        objSettings.Close()

        Dim recItems As Redemption.RDOItems
        Dim recFolder As Redemption.RDOFolder2

        ' In-memory INI document used only by the drop-down branch; it is filled item by item and
        ' written to disk in one Save call after the loop.
        Dim objIniFile As IniFile = New IniFile()
        ' Log path is the cache folder plus a fixed prefix, the requested file name and ".log", so
        ' each cache file gets its own log; for example "SOFolderDropDowns.ini" logs to a file
        ' ending in "-SOFolderDropDowns.ini.log". Only the drop-down branch writes to it.
        Dim strLogFile As String = String.Format(String.Concat(strSOFolderPath, "\SalesOutlook-", pIniFile, ".log"))

        ' From here to the end of the procedure any runtime error skips to the next statement
        ' instead of throwing. If the IDs are empty or stale, GetFolderFromID fails and objFolder
        ' stays Nothing, which only the system-folder branch checks for.
        On Error Resume Next
        Dim objFolder As Outlook.Folder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(strAccountProfileFolderID, strSalesOutlookStoreID)

        On Error Resume Next
        ' Deleting the previous cache first means the key-by-key writers below start from an empty
        ' file, so keys from items since removed in Outlook do not survive. If the file does not
        ' exist, the error is swallowed.
        Kill(String.Concat(strSOFolderPath, "\", pIniFile))

        ' The file name alone decides which Outlook source is read and which of the three writing
        ' styles builds the INI file.
        Select Case pIniFile
            Case "SOFolderViews.ini"
                ' The view cache is handed entirely to StuffArray, which receives the parent of
                ' the account profile folder; this procedure writes nothing to disk for this case.
                StuffArray(objFolder.Parent)


            Case "SOFolderDropDowns.ini"
                ' The folder is fetched again with the same store and entry IDs before descending
                ' to its child folder named "Drop Downs", whose items each hold one drop-down
                ' value.
                objFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(strAccountProfileFolderID, strSalesOutlookStoreID)
                objFolder = objFolder.Folders("Drop Downs")

                objItems = objFolder.Items
                ' Sorting ascending on the RecordType property groups items of the same type
                ' together, so each INI section is created the first time its type appears and
                ' then filled in order.
                objItems.Sort("RecordType", False)
                ' Clears any error left from the earlier folder lookup or file deletion so it is
                ' not logged against the first item.
                Err.Clear()

                ' For Each walks the sorted collection. Properties are read late-bound through
                ' Object, so a misspelled or missing property fails only at run time and is
                ' swallowed by the error mode.
                For Each objTarget In objItems
                    ' Only items of this message class are cached; anything else stored in the
                    ' folder is skipped without logging.
                    If objTarget.messageclass = "IPM.Post.Drop Down" Then

                        strItemType = objTarget.userproperties("RecordType").value

                        Dim strType As String = ""
                        Dim strKeyName As String = ""
                        Dim bTarget As Object, bItems As Object, bSections As Object

                        ' The subject serves as both key name and value, so a drop-down entry
                        ' "Retail" is written as Retail=Retail.
                        strType = objTarget.Subject
                        strKeyName = objTarget.Subject

                        ' Sections are keyed by the item's RecordType text. The first item with
                        ' type "Industry" adds an [Industry] section, and later items of that type
                        ' reuse it instead of adding a second one.
                        If objIniFile.Sections.Contains(CStr(objTarget.userproperties("RecordType").value)) Then
                            bSections = objIniFile.Sections(CStr(objTarget.userproperties("RecordType").value))
                        Else
                            bSections = objIniFile.Sections.Add(objTarget.userproperties("RecordType").value)
                        End If
                        ' AddKey creates the key named by the subject inside the chosen section,
                        ' and its value is set on the returned key object right after.
                        bTarget = bSections.AddKey(strKeyName)
                        bTarget.Value = strType

                        ' Any failure in the lookups or key creation for this item, such as a
                        ' missing RecordType property, is appended to the log with the item
                        ' subject, and processing continues with the next item. AppendAllText
                        ' creates the log file on first use.
                        If Err.Number > 0 Then
                            System.IO.File.AppendAllText(strLogFile, Err.Description & " - " & objTarget.Subject & vbCrLf)
                        End If
                        ' Clearing per item keeps one bad item from being logged again for every
                        ' item after it.
                        Err.Clear()

                        objTarget = Nothing
                    End If
                Next

                ' The whole file is written once after the loop; if the loop produced no sections,
                ' the saved file holds no sections.
                objIniFile.Save(String.Concat(strSOFolderPath, "\", pIniFile))

                Runtime.InteropServices.Marshal.ReleaseComObject(objTarget)
                objTarget = Nothing
                recFolder = Nothing
                recItems = Nothing




            Case "SOSystemFolder.ini"

                ' objFolder is Nothing when the registry IDs did not resolve; in that case the
                ' user sees a message box instead of a cache being built.
                If Not objFolder Is Nothing Then

                    ' With no stored system folder ID, the folder is found by name as a sibling of
                    ' the account profile folder; with an ID, it is opened directly. For example,
                    ' an empty registry value leads to Parent.Folders("System Folder").
                    If strSystemFolderID = "" Then
                        Dim objSystemParent As Outlook.MAPIFolder = objFolder.Parent
                        objItems = objSystemParent.Folders("System Folder").Items
                        objSystemParent = Nothing
                    Else
                        Dim objSystemFolder As Outlook.MAPIFolder
                        ' Opening by entry ID reuses the profile folder's store ID, so the system
                        ' folder is expected in that same store.
                        objSystemFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(strSystemFolderID, strSalesOutlookStoreID)
                        objItems = objSystemFolder.Items
                        objSystemFolder = Nothing
                    End If

                    ' The label always shows the name of the sibling "System Folder", even when
                    ' the items came from the folder opened by ID.
                    MyWindow.Label1.Text = "Checking System Folder" & objFolder.Parent.Folders("System Folder").Name
                    MyWindow.Label1.Refresh()

                    ' Items are processed in ascending subject order, which sets the order in
                    ' which sections are first appended to the file.
                    objItems.Sort("[Subject]", False)

                    ' Each item becomes one INI section named after its subject and filled
                    ' according to its RecordType; items with any other RecordType are only
                    ' closed.
                    For Each objTarget In objItems
                        ' Refreshing the label after each change repaints it at once, so the text
                        ' keeps up while the loop is still running.
                        MyWindow.Label1.Text = "Caching SalesOutlook Items - " & objTarget.Subject
                        MyWindow.Label1.Refresh()
                        strKey = objTarget.Subject
                        ' A missing RecordType property raises an error that is skipped, so no
                        ' Case matches and the item is ignored.
                        Select Case objTarget.UserProperties("RecordType").Value
                            Case "Folder Default"
                                ' Every write targets the same file path. A user property that is
                                ' missing makes only that one write fail and be skipped, leaving
                                ' the key absent rather than empty.
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "Name", objTarget.Subject, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "Folder Name", objTarget.UserProperties("Folder Name").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "Message Class", objTarget.UserProperties("MessageClass").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "Display in", objTarget.UserProperties("Display in").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "Default view", objTarget.UserProperties("Default view").Value, String.Concat(strSOFolderPath, "\", pIniFile))

                                ' Besides the item's own section, the subject is also listed under
                                ' a section named by its record type, giving an index. For
                                ' example, subject "Accounts" of type "Folder Default" yields
                                ' [Accounts] with its settings plus the line Accounts=Accounts
                                ' under [Folder Default].
                                lgReturn = WritePrivateProfileString(objTarget.UserProperties("RecordType").Value, objTarget.Subject, objTarget.Subject, String.Concat(strSOFolderPath, "\", pIniFile))
                                ' Close(1) closes the item discarding changes, so reading
                                ' properties here never saves anything back to the store.
                                objTarget.Close(1)

                            ' Drop-down folder items carry the same five settings as folder
                            ' defaults plus a FindDefinition key, and are indexed the same way
                            ' under their record type.
                            Case "Folder Drop Down"
                                MyWindow.Label1.Text = "Caching Folder Drop Downs - " & objTarget.Subject
                                MyWindow.Label1.Refresh()
                                ' The label is set a second time for this type, replacing the
                                ' generic caching text with a type-specific one.
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "Name", objTarget.Subject, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "Folder Name", objTarget.UserProperties("Folder Name").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "Message Class", objTarget.UserProperties("MessageClass").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "Display in", objTarget.UserProperties("Display in").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "Default view", objTarget.UserProperties("Default view").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "FindDefinition", objTarget.UserProperties("FindDefinition").Value, String.Concat(strSOFolderPath, "\", pIniFile))

                                lgReturn = WritePrivateProfileString(objTarget.UserProperties("RecordType").Value, objTarget.Subject, objTarget.Subject, String.Concat(strSOFolderPath, "\", pIniFile))
                                objTarget.Close(1)

                            ' List definitions describe up to six columns, with each numbered
                            ' setting written as its own key. Unlike the two folder types, no
                            ' index entry under the record type is written.
                            Case "List Definition"
                                MyWindow.Label1.Text = "Caching List Definitions - " & objTarget.Subject
                                MyWindow.Label1.Refresh()
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "Name", objTarget.Subject, String.Concat(strSOFolderPath, "\", pIniFile))
                                ' ColumnName, FieldName and FieldType keys 1 to 6 are written in
                                ' three runs. A definition whose item lacks the later numbered
                                ' properties simply gets no key for them, since those writes fail
                                ' and are skipped.
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "ColumnName1", objTarget.UserProperties("ColumnName1").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "ColumnName2", objTarget.UserProperties("ColumnName2").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "ColumnName3", objTarget.UserProperties("ColumnName3").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "ColumnName4", objTarget.UserProperties("ColumnName4").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "ColumnName5", objTarget.UserProperties("ColumnName5").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "ColumnName6", objTarget.UserProperties("ColumnName6").Value, String.Concat(strSOFolderPath, "\", pIniFile))

                                lgReturn = WritePrivateProfileString(objTarget.Subject, "FieldName1", objTarget.UserProperties("FieldName1").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "FieldName2", objTarget.UserProperties("FieldName2").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "FieldName3", objTarget.UserProperties("FieldName3").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "FieldName4", objTarget.UserProperties("FieldName4").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "FieldName5", objTarget.UserProperties("FieldName5").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "FieldName6", objTarget.UserProperties("FieldName6").Value, String.Concat(strSOFolderPath, "\", pIniFile))

                                lgReturn = WritePrivateProfileString(objTarget.Subject, "FieldType1", objTarget.UserProperties("FieldType1").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "FieldType2", objTarget.UserProperties("FieldType2").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "FieldType3", objTarget.UserProperties("FieldType3").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "FieldType4", objTarget.UserProperties("FieldType4").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "FieldType5", objTarget.UserProperties("FieldType5").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "FieldType6", objTarget.UserProperties("FieldType6").Value, String.Concat(strSOFolderPath, "\", pIniFile))

                                ' The key column and key field are stored beside the numbered ones
                                ' under their own key names.
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "KeyColumnName", objTarget.UserProperties("KeyColumnName").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "KeyFieldName", objTarget.UserProperties("KeyFieldName").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                ' The INI key is named FolderPath, but its value comes from the
                                ' item's SearchFolder property; readers of the cache see only the
                                ' INI name.
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "FolderPath", objTarget.UserProperties("SearchFolder").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                                ' The restriction text is taken from the item body rather than
                                ' from a user property.
                                lgReturn = WritePrivateProfileString(objTarget.Subject, "RestrictionClause", objTarget.Body, String.Concat(strSOFolderPath, "\", pIniFile))
                                objTarget.Close(1)
                        End Select
                        ' This close runs for every item whatever its record type, including types
                        ' the Select ignored.
                        objTarget.Close(1)
                        objTarget = Nothing
                    Next
                    ' Dropping the collection reference ends this branch's hold on the folder's
                    ' items.
                    objItems = Nothing
                Else
                    ' Shown when the account profile folder could not be resolved. No file is
                    ' written in that case, and the old one has already been deleted above.
                    MsgBox("SalesOutlook System Folder not present or invalid!" & vbCr &
                           "Please verify that SalesOutlook is configured correctly or contact your administrator.",
                           MsgBoxStyle.Information, "SalesOutlook")
                End If
                objTarget.Close(1)

                objTarget = Nothing

            Case "SOSetup.ini"
                ' A DASL filter: the "@SQL=" prefix makes Restrict treat the rest as a query
                ' comparing one MAPI property, given by its schema name, with the setup message
                ' class string.
                Dim strFilter As String = "@SQL=""http://schemas.microsoft.com/mapi/proptag/0x001a001e"" = 'IPM.Post.SalesOutlookSetup'"
                ' The setup item is looked up among the items of the account profile folder's
                ' parent, not the profile folder itself.
                Dim objSetupParent As Outlook.MAPIFolder = objFolder.Parent
                objItems = objSetupParent.Items.Restrict(strFilter)
                ' Items collections are 1-based, so this takes the first match. With no match the
                ' assignment fails and is skipped, leaving objTarget as Nothing, which sends
                ' control to the empty Else and leaves no setup file.
                objTarget = objItems(1)

                MyWindow.Label1.Text = "Caching SalesOutlook Setup"
                MyWindow.Label1.Refresh()

                ' All setup values go into one fixed section name, so the file ends up as a single
                ' section of form settings.
                If Not objTarget Is Nothing Then
                    ' Clears errors from the lookup so the first fallback check reacts only to its
                    ' own write.
                    Err.Clear()
                    ' Each key follows the same two-step pattern: write the item's user property,
                    ' and if reading it raised an error, such as a property missing on the item,
                    ' write a default instead. Yes/no settings default to "False" and text
                    ' settings to an empty string, so every key exists in the file even when the
                    ' item lacks it.
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Allow all to reassign", objTarget.UserProperties("Allow all to reassign").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Allow all to reassign", "False", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    ' Example of the text default: an item without an AcctDropDown1 property still
                    ' produces AcctDropDown1= with an empty value.
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "AcctDropDown1", objTarget.UserProperties("AcctDropDown1").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "AcctDropDown1", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "AcctDropDown2", objTarget.UserProperties("AcctDropDown2").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "AcctDropDown2", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "AcctDropDown3", objTarget.UserProperties("AcctDropDown3").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "AcctDropDown3", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "AcctDropDown4", objTarget.UserProperties("AcctDropDown4").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "AcctDropDown4", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    ' The four checkbox keys are treated as text here and default to empty, not to
                    ' "False".
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Checkbox1", objTarget.UserProperties("Checkbox1").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Checkbox1", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Checkbox2", objTarget.UserProperties("Checkbox2").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Checkbox2", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Checkbox3", objTarget.UserProperties("Checkbox3").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Checkbox3", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Checkbox4", objTarget.UserProperties("Checkbox4").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Checkbox4", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    ' Nine custom field keys follow the same text pattern, one write and one
                    ' fallback per key.
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom1", objTarget.UserProperties("Custom1").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom1", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom2", objTarget.UserProperties("Custom2").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom2", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom3", objTarget.UserProperties("Custom3").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom3", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom4", objTarget.UserProperties("Custom4").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom4", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom5", objTarget.UserProperties("Custom5").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom5", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom6", objTarget.UserProperties("Custom6").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom6", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom7", objTarget.UserProperties("Custom7").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom7", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom8", objTarget.UserProperties("Custom8").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom8", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom9", objTarget.UserProperties("Custom9").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Custom9", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    ' The cascade setting is a flag and falls back to "False" when its property is
                    ' missing.
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Do not cascade updates", objTarget.UserProperties("Do not cascade updates").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Do not cascade updates", "False", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    ' Like the cascade setting, a missing prompt setting is cached as "False", so
                    ' readers can rely on the key being present.
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Do not prompt to save", objTarget.UserProperties("Do not prompt to save").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Do not prompt to save", "False", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    ' Form size values are copied as stored; a missing one leaves the key empty,
                    ' and any numeric parsing is left to whatever reads the file.
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Form Height", objTarget.UserProperties("Form Height").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Form Height", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Form Width", objTarget.UserProperties("Form Width").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Form Width", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    ' The label keys from here to lblZip all use the text pattern and default to
                    ' empty.
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblAccountInfo", objTarget.UserProperties("lblAccountInfo").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblAccountInfo", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblAccountName", objTarget.UserProperties("lblAccountName").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblAccountName", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblAccountNumber", objTarget.UserProperties("lblAccountNumber").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblAccountNumber", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblAddress", objTarget.UserProperties("lblAddress").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblAddress", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblAssignment", objTarget.UserProperties("lblAssignment").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblAssignment", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblCity", objTarget.UserProperties("lblCity").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblCity", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblCustomFields", objTarget.UserProperties("lblCustomFields").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblCustomFields", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblFax", objTarget.UserProperties("lblFax").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblFax", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblFYE", objTarget.UserProperties("lblFYE").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblFYE", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblGenInfo", objTarget.UserProperties("lblGenInfo").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblGenInfo", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblLoadWeb", objTarget.UserProperties("lblLoadWeb").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblLoadWeb", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblParent", objTarget.UserProperties("lblParent").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblParent", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblPhone", objTarget.UserProperties("lblPhone").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblPhone", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblState", objTarget.UserProperties("lblState").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblState", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblUpdate", objTarget.UserProperties("lblUpdate").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblUpdate", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblZip", objTarget.UserProperties("lblZip").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "lblZip", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If

                    ' Clearing again means an error left by a failed fallback write above cannot
                    ' trigger the fallback for the next key.
                    Err.Clear()
                    ' These six flags all fall back to "False" when their property is missing.
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Only Account Manager", objTarget.UserProperties("Only Account Manager").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Only Account Manager", "False", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "OverideSecurity", objTarget.UserProperties("OverideSecurity").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "OverideSecurity", "False", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Prompt For Update", objTarget.UserProperties("Prompt For Update").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Prompt For Update", "False", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Set Team to Read Only", objTarget.UserProperties("Set Team to Read Only").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Set Team to Read Only", "False", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Show contacts", objTarget.UserProperties("Show contacts").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Show contacts", "False", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Use Full Text Index", objTarget.UserProperties("Use Full Text Index").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Use Full Text Index", "False", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If

                    ' Team and the view and folder selections below default to empty text.
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Team", objTarget.UserProperties("Team").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Team", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If

                    ' CurrentView, View, SelectAView and SelectAFolder are copied as text and
                    ' cached empty when missing.
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "CurrentView", objTarget.UserProperties("CurrentView").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "CurrentView", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If

                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "View", objTarget.UserProperties("View").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "View", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If

                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "SelectAView", objTarget.UserProperties("SelectAView").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "SelectAView", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If

                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "SelectAFolder", objTarget.UserProperties("SelectAFolder").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "SelectAFolder", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If

                    ' The cached license key joins two properties with a hyphen, so "ABC" and
                    ' "123" give "ABC-123". If either property is missing, the whole expression
                    ' fails and the key is written empty rather than half-filled.
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "LicenseKey", objTarget.UserProperties("License Key 1").Value & "-" & objTarget.UserProperties("License Key 2").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "LicenseKey", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If

                    ' The INI key capitalizes "Of" while the property is read as "Number of
                    ' users"; the INI spelling is what readers of the file see.
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Number Of Users", objTarget.UserProperties("Number of users").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Number Of Users", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If

                    ' Account Name follows the text pattern and is cached empty when missing.
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Account Name", objTarget.UserProperties("Account Name").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "Account Name", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If

                    ' The two web license properties are stored under INI names that differ from
                    ' their property names: Web1 becomes 64LicenseKey and Web2 becomes
                    ' LicenseKeyExpiration.
                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "64LicenseKey", objTarget.UserProperties("License Key Web1").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "64LicenseKey", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If

                    lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "LicenseKeyExpiration", objTarget.UserProperties("License Key Web2").Value, String.Concat(strSOFolderPath, "\", pIniFile))
                    If Err.Number() <> 0 Then
                        Err.Clear()
                        lgReturn = WritePrivateProfileString("SalesOutlookSetup Form", "LicenseKeyExpiration", "", String.Concat(strSOFolderPath, "\", pIniFile))
                    End If

                    ' The setup item is closed discarding changes, as in the other branches.
                    objTarget.Close(1)
                    objTarget = Nothing
                Else

                End If
        End Select
        ' References are dropped at the end of every branch so the COM objects can be released
        ' once the procedure returns.
        objFolder = Nothing
        objItems = Nothing
        objTarget = Nothing
    End Sub
End Class
