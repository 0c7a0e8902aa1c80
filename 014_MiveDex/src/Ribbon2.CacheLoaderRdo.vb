' Rebuilds one of three INI cache files in the add-in's folder under the roaming APPDATA path,
' using folders and items kept in the user's Outlook mail store. The only routine here reads three
' folder IDs from a per-user registry key, opens an RDO session, deletes the old cache file and
' then runs one branch chosen by the file name. The drop-down branch lists item subjects grouped
' by record type. The system-folder branch writes one section per configuration item and also
' indexes folder records by type. The setup branch flattens a single setup item into one section,
' writing a default value for any field that cannot be read. Every call through these COM objects
' is late-bound, and errors are absorbed rather than thrown, so callers see their effect only as
' keys that are missing, empty or defaulted.
Imports System.Data.OleDb
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools.Ribbon
Imports System.Runtime.InteropServices
Imports MetroFramework
Imports MetroFramework.Forms
Imports MadMilkman.Ini
Imports Microsoft.VisualBasic.FileIO

Imports System.Net.Mail

Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Interop.Outlook
Imports OutlookApp = Microsoft.Office.Interop.Outlook.Application
Imports Excel = Microsoft.Office.Interop.Excel
Imports Outlook = Microsoft.Office.Interop.Outlook

Imports Redemption
Imports System.Speech.Synthesis
Imports Microsoft.Win32
Partial Public Class Ribbon2

    ''' <summary>
    ''' Rebuilds the cache file named by pIniFile from nothing. The folder IDs are read from the
    ''' registry first, then the RDO session is opened and the old file is deleted, and only then
    ''' does the Select Case branch read Outlook data and write it with WritePrivateProfileString.
    ''' pIniFile must match one of the three file names tested below; any other name still deletes
    ''' that file but writes nothing back. No error leaves this method, so a failed lookup or read
    ''' never stops the caller; it only changes what ends up in the file.
    ''' </summary>
    Public Sub LoadSOCacheRDO(ByVal pIniFile As String)
        Dim retvalue As Long
        Dim tmpSection As String
        Dim tmpKey As String
        Dim tmpEntry As String
        ' All three cache files live in this one folder, and each write below builds its full path
        ' from it and pIniFile.
        Dim SalesOutlookDir As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        ' CreateSubKey opens the key and creates it if it is absent, so the reads below never fail
        ' on a missing key. A missing value comes back as Nothing, and Convert.ToString turns that
        ' into an empty string. The variable is typed Object, so GetValue and Close are late-bound
        ' calls.
        Dim SOinfo As Object = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        ' Every folder lookup below passes them as (folder entry ID, store ID), the order
        ' GetFolderFromID takes.
        Dim accountFolderID As String = Convert.ToString(SOinfo.GetValue("AccountProfileFolderID"))
        ' The same store ID is used with both the account folder ID and the system folder ID in
        ' every branch.
        Dim storeID As String = Convert.ToString(SOinfo.GetValue("SalesOutlookStoreID"))
        ' This value is optional. When it is empty, the system folder is found by name beside the
        ' account folder instead of by ID; see the SOSystemFolder.ini branch.
        Dim MySystemFolderID As String = Convert.ToString(SOinfo.GetValue("SystemFolderID"))
        ' The key is closed as soon as the three values are read, and nothing later goes back to
        ' the registry.
        SOinfo.Close()
        ' These three stay Object because they hold objects from two models: folders and items
        ' from the RDO session, and folders and items from the Outlook Session (two branches start
        ' from Outlook's GetFolderFromID). Every member call on them is late-bound.
        Dim bFolder As Object
        Dim bItems As Object
        Dim bItem As Object

        ' This always holds SalesOutlookDir, a backslash and pIniFile. It is reassigned before
        ' each write but never changes within one call.
        Dim strIniFilePath As String
        Dim rdoSession As Object
        ' From here to the end, any runtime error skips to the next statement and leaves Err set;
        ' nothing is thrown out of this method. The Err.Number checks in the SOSetup.ini branch
        ' depend on this handler being active.
        On Error Resume Next
        ' The session is created by ProgID through late binding. If creation fails, rdoSession
        ' stays Nothing and every later call through it fails without notice, so the branches that
        ' look folders up through it get no folder.
        rdoSession = CreateObject("SalesOutlookOMG.RDOSession")
        ' Logon is called with no arguments, before any folder is looked up through the session.
        rdoSession.Logon()

        On Error Resume Next
        ' Deleting the file first makes every run a full rebuild. WritePrivateProfileString only
        ' adds or replaces keys, so without this step keys for items that were removed from the
        ' folders would stay in the file. When the file does not exist yet, Kill raises and the
        ' error handler skips it.
        Kill(SalesOutlookDir & "\" & pIniFile)
        ' Each Case rebuilds one file, and pIniFile has to match one of the three literals. The
        ' variables declared above are shared by all branches, and the cleanup after End Select
        ' runs whichever branch ran.
        Select Case pIniFile


            ' Drop-down values: each item in the "Drop Downs" subfolder of the account folder
            ' becomes one key, placed in a section named after the item's RecordType.
            Case "SOFolderDropDowns.ini"
                ' This branch uses the RDO session's GetFolder, whereas the other two branches
                ' start from the Outlook Session.
                bFolder = rdoSession.GetFolder(accountFolderID, storeID)
                ' The subfolder is found by its display name, so renaming it in the store leaves
                ' this branch with no items to write.
                bItems = bFolder.Folders("Drop Downs").Items
                ' Sorting by RecordType brings items of the same type together.
                ' WritePrivateProfileString appends a new section at the end of the file and a new
                ' key at the end of its section, so this sort sets the order in which sections and
                ' keys appear.
                bItems.Sort("RecordType")
                For Each bItem In bItems
                    ' Both are reset for each item, so a failed Subject read leaves them empty
                    ' instead of carrying over the previous item's subject.
                    tmpSection = ""
                    tmpEntry = ""
                    tmpSection = bItem.Subject
                    tmpEntry = bItem.Subject
                    ' RecordType becomes the section name, and the Subject is both the key and the
                    ' value. For example, an item with Subject "Retail" and RecordType "Industry"
                    ' gives the line Retail=Retail under [Industry]. A second item with the same
                    ' Subject and type rewrites that same line, so duplicates collapse into one.
                    tmpKey = bItem.Fields("RecordType")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    ' The Win32 argument order is (section, key, value, file), so in this branch
                    ' tmpKey carries the section and tmpSection carries the value. Go by position,
                    ' not by the variable names.
                    retvalue = WritePrivateProfileString(tmpKey, tmpEntry, tmpSection, strIniFilePath)
                    ' DoEvents is called late-bound through CObj on the host application object
                    ' after each item. If the call fails, the error handler skips it and the loop
                    ' continues.
                    CObj(Globals.SalesOutlook_AddIn.Application.Application).DoEvents()

                    ' Close(1) closes the item with the discard option, so reading its fields
                    ' leaves nothing changed in the store.
                    bItem.close(1)

                Next

            ' Configuration records: each item in the system folder is written as its own section
            ' named by its Subject. Folder Default and Folder Drop Down items are also listed
            ' under a section named after their RecordType.
            Case "SOSystemFolder.ini"
                ' This starts from the Outlook Session rather than RDO. The folder it returns is
                ' used further only when no system folder ID is stored.
                bFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(accountFolderID, storeID)
                ' An empty ID means the registry value was missing or blank when it was read
                ' above.
                If MySystemFolderID = "" Then
                    ' In that case the system folder is the sibling subfolder named "System
                    ' Folder", found under the account folder's parent.
                    bFolder = bFolder.Parent.Folders("System Folder")
                Else
                    ' With a stored ID, the lookup goes through RDO instead and replaces the
                    ' Outlook folder held in bFolder. From here on, bFolder and its items are RDO
                    ' objects.
                    bFolder = rdoSession.GetFolderFromID(MySystemFolderID, storeID)
                    ' TypeName returns "Nothing" for a null reference, so this catches a lookup
                    ' that returned no folder. Exit Select then jumps straight to the cleanup
                    ' after the Select block, and nothing is written.
                    If TypeName(bFolder) = "Nothing" Then
                        MsgBox("SalesOutlook System Folder not present or invalid!" & Chr(13) & "Please verify that SalesOutlook is configured correctly or contact your administrator.", MsgBoxStyle.Information, "SalesOutlook")
                        Exit Select
                    End If
                End If


                ' This guards the item loop for both ways of finding the folder.
                If Not bFolder Is Nothing Then
                    bItems = bFolder.Items
                    ' Items are sorted by Subject, so the per-item sections appear in Subject
                    ' order, and each RecordType index section lists its subjects in the same
                    ' order.
                    bItems.Sort("Subject")

                    For Each bItem In bItems
                        ' Only three RecordType values produce output. Items of any other type
                        ' write nothing, but they still pass through the DoEvents call and Close
                        ' at the bottom of the loop.
                        Select Case bItem.Fields("RecordType")
                            ' Example: an item with Subject "Accounts" fills section [Accounts]
                            ' with Name, Folder Name, Message Class, Display in and Default view,
                            ' and adds the line Accounts=Accounts to section [Folder Default].
                            Case "Folder Default"
                                tmpSection = bItem.Subject
                                tmpKey = "Name"
                                tmpEntry = bItem.Subject
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                ' The writes in these blocks alternate between the argument orders
                                ' (tmpSection, tmpKey, tmpEntry) and (tmpEntry, tmpKey,
                                ' tmpSection). Each time, the Subject is loaded into whichever
                                ' variable goes first, so every key lands in the section named by
                                ' the Subject.
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                tmpEntry = bItem.Subject
                                tmpKey = "Folder Name"
                                ' Here tmpSection carries the Folder Name value, not a section
                                ' name.
                                tmpSection = bItem.Fields("Folder Name")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                                ' tmpSection has to be reloaded with the Subject because the step
                                ' before used it to carry the Folder Name value. Without the
                                ' reload, the key would go into a section named after that value.
                                tmpSection = bItem.Subject
                                tmpKey = "Message Class"
                                ' The message class is read through its full MAPI property schema
                                ' name, while the other keys are read by their short field names.
                                tmpEntry = bItem.Fields("http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/MessageClass")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                ' tmpEntry is reloaded for the same reason: the Message Class step
                                ' left the class string in it.
                                tmpEntry = bItem.Subject
                                tmpKey = "Display in"
                                tmpSection = bItem.Fields("Display in")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                                tmpSection = bItem.Subject
                                tmpKey = "Default view"
                                tmpEntry = bItem.Fields("Default view")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                ' This is the index entry. The section is the RecordType itself,
                                ' which equals "Folder Default" in this Case, and the Subject is
                                ' both key and value, giving one line per folder-default item.
                                ' Only here and in the matching drop-down line is the field read
                                ' through .Value explicitly.
                                tmpEntry = bItem.Fields("RecordType").Value
                                tmpKey = bItem.Subject
                                tmpSection = bItem.Subject
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)


                            ' A Folder Drop Down item gets the same keys as Folder Default plus
                            ' FindDefinition, and its index line goes into section [Folder Drop
                            ' Down].
                            Case "Folder Drop Down"
                                tmpSection = bItem.Subject
                                tmpKey = "Name"
                                tmpEntry = bItem.Subject
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                ' The same reload rule applies in this block: each variable that
                                ' goes first in a write is set back to the Subject, because the
                                ' previous step used the other variable to carry a field value.
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                tmpEntry = bItem.Subject
                                tmpKey = "Folder Name"
                                tmpSection = bItem.Fields("Folder Name")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                                tmpSection = bItem.Subject
                                tmpKey = "Message Class"
                                tmpEntry = bItem.Fields("http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/MessageClass")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                tmpEntry = bItem.Subject
                                tmpKey = "Display in"
                                tmpSection = bItem.Fields("Display in")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                                tmpSection = bItem.Subject
                                tmpKey = "Default view"
                                tmpEntry = bItem.Fields("Default view")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                tmpEntry = bItem.Subject
                                tmpKey = "FindDefinition"
                                ' FindDefinition is the only key this record type adds over Folder
                                ' Default. As in the other even-position writes, tmpSection
                                ' carries the value.
                                tmpSection = bItem.Fields("FindDefinition")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                                ' This is the index entry under [Folder Drop Down]. tmpSection is
                                ' assigned before tmpKey here, but both hold the Subject, so the
                                ' line has the same shape as the Folder Default index line.
                                tmpEntry = bItem.Fields("RecordType").Value
                                tmpSection = bItem.Subject
                                tmpKey = bItem.Subject
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                            ' A list definition gets only its own section, with no index section
                            ' by RecordType. The section holds six numbered column names, field
                            ' names and field types, then the key column, the key field, a folder
                            ' path and a restriction clause.
                            Case "List Definition"

                                tmpEntry = bItem.Subject
                                tmpKey = "Name"
                                tmpSection = bItem.Subject
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                ' Example: Subject "Contacts" produces [Contacts] with
                                ' Name=Contacts, ColumnName1 through ColumnName6, FieldName1
                                ' through FieldName6, FieldType1 through FieldType6,
                                ' KeyColumnName, KeyFieldName, FolderPath and RestrictionClause,
                                ' written in that order.
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                                tmpSection = bItem.Subject
                                tmpKey = "ColumnName1"
                                ' Under the error handler, a failed read leaves the target
                                ' variable unchanged, so the write that follows stores whatever
                                ' value the variable held before. This branch has no Err.Number
                                ' checks.
                                tmpEntry = bItem.Fields("ColumnName1")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                tmpEntry = bItem.Subject
                                tmpKey = "ColumnName2"
                                ' As in the folder blocks, the first argument alternates between
                                ' the two variables. That is why tmpEntry and tmpSection are each
                                ' set back to the Subject just before the write that puts them
                                ' first.
                                tmpSection = bItem.Fields("ColumnName2")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                                tmpSection = bItem.Subject
                                tmpKey = "ColumnName3"
                                tmpEntry = bItem.Fields("ColumnName3")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                tmpEntry = bItem.Subject
                                tmpKey = "ColumnName4"
                                tmpSection = bItem.Fields("ColumnName4")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                                tmpSection = bItem.Subject
                                tmpKey = "ColumnName5"
                                tmpEntry = bItem.Fields("ColumnName5")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                tmpEntry = bItem.Subject
                                tmpKey = "ColumnName6"
                                tmpSection = bItem.Fields("ColumnName6")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                                tmpSection = bItem.Subject
                                tmpKey = "FieldName1"
                                ' The FieldName keys start here, in the same alternating pattern;
                                ' the position of each value matches its ColumnName entry with the
                                ' same number.
                                tmpEntry = bItem.Fields("FieldName1")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                tmpEntry = bItem.Subject
                                tmpKey = "FieldName2"
                                tmpSection = bItem.Fields("FieldName2")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                                tmpSection = bItem.Subject
                                tmpKey = "FieldName3"
                                tmpEntry = bItem.Fields("FieldName3")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                tmpEntry = bItem.Subject
                                tmpKey = "FieldName4"
                                tmpSection = bItem.Fields("FieldName4")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                                tmpSection = bItem.Subject
                                tmpKey = "FieldName5"
                                tmpEntry = bItem.Fields("FieldName5")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                tmpEntry = bItem.Subject
                                tmpKey = "FieldName6"
                                tmpSection = bItem.Fields("FieldName6")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                                tmpSection = bItem.Subject
                                tmpKey = "FieldType1"
                                ' FieldType values are written exactly as the item fields return
                                ' them, converted to strings for the INI file.
                                tmpEntry = bItem.Fields("FieldType1")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                tmpEntry = bItem.Subject
                                tmpKey = "FieldType2"
                                tmpSection = bItem.Fields("FieldType2")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                                tmpSection = bItem.Subject
                                tmpKey = "FieldType3"
                                tmpEntry = bItem.Fields("FieldType3")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                tmpEntry = bItem.Subject
                                tmpKey = "FieldType4"
                                tmpSection = bItem.Fields("FieldType4")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                                tmpSection = bItem.Subject
                                tmpKey = "FieldType5"
                                tmpEntry = bItem.Fields("FieldType5")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                tmpEntry = bItem.Subject
                                tmpKey = "FieldType6"
                                tmpSection = bItem.Fields("FieldType6")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                                tmpSection = bItem.Subject
                                tmpKey = "KeyColumnName"
                                ' The key column and key field are written as a pair, like the
                                ' numbered columns, with the section always named by the Subject.
                                tmpEntry = bItem.Fields("KeyColumnName")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                tmpEntry = bItem.Subject
                                tmpKey = "KeyFieldName"
                                tmpSection = bItem.Fields("KeyFieldName")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                                tmpSection = bItem.Subject
                                tmpKey = "FolderPath"
                                ' The key in the file is FolderPath, but its value comes from the
                                ' item's SearchFolder field.
                                tmpEntry = bItem.Fields("SearchFolder")
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)

                                tmpEntry = bItem.Subject
                                tmpKey = "RestrictionClause"
                                ' The restriction clause comes from the item body instead of a
                                ' named field, and the whole body text is passed as one value.
                                tmpSection = bItem.body
                                strIniFilePath = SalesOutlookDir & "\" & pIniFile
                                retvalue = WritePrivateProfileString(tmpEntry, tmpKey, tmpSection, strIniFilePath)

                        End Select
                        ' This runs for every item in the loop, including items whose RecordType
                        ' matched no Case.
                        CObj(Globals.SalesOutlook_AddIn.Application.Application).DoEvents()
                        ' The item is closed without saving, as in the drop-down branch.
                        bItem.Close(1)

                    Next

                Else
                    ' This is reached when the folder lookup left bFolder as Nothing. The user
                    ' sees the same message as for the failed RDO lookup above, and the deleted
                    ' file is not recreated.
                    MsgBox("SalesOutlook System Folder not present or invalid!" & Chr(13) & "Please verify that SalesOutlook is configured correctly or contact your administrator.", MsgBoxStyle.Information, "SalesOutlook")
                End If

            ' Setup values: the one setup item, found by its message class in the account folder's
            ' parent, is flattened into the single section [SalesOutlookSetup Form] with one key
            ' per field.
            Case "SOSetup.ini"
                bFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(accountFolderID, storeID)
                ' The setup item sits in the parent of the account folder, not in the account
                ' folder itself.
                bFolder = bFolder.Parent
                ' Find returns the first item whose MessageClass equals the given class, or
                ' Nothing if no item matches. Only that one item is read, even if several items
                ' match.
                bItem = bFolder.Items.Find("[MessageClass] = 'IPM.Post.SalesOutlookSetup'")

                ' With no setup item, nothing is written and the file stays absent after the Kill
                ' above.
                If Not bItem Is Nothing Then

                    ' This clears any error left by the lookups above, so the first Err.Number
                    ' check reflects only this field's read and write.
                    Err.Clear()
                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Allow all to reassign"
                    tmpEntry = bItem.Fields("Allow all to reassign")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    ' Every key below follows this pattern: read the field and write it, and if
                    ' Err.Number is nonzero, clear it and write the same key again with a default.
                    ' The default is "False" for flag keys, an empty string for text keys and "0"
                    ' for NumberOfUsers. The second write replaces the first, so a missing field
                    ' never keeps the value tmpEntry was holding from the previous key.
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        ' In the fallback writes the variables swap roles: tmpEntry carries the
                        ' section, tmpSection the key and tmpKey the value, which matches the
                        ' (section, key, value) argument order.
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Allow all to reassign"
                        tmpKey = "False"
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "AcctDropDown1"
                    ' This one value is read through userproperties instead of Fields. A failure
                    ' either way is handled by the same fallback.
                    tmpEntry = bItem.userproperties("AcctDropDown1")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "AcctDropDown1"
                        ' An empty string is passed rather than Nothing, so the key is written
                        ' with an empty value instead of being removed.
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "AcctDropDown2"
                    ' AcctDropDown2 through AcctDropDown4 follow the same pattern as AcctDropDown1
                    ' but are read through Fields, and each defaults to an empty value.
                    tmpEntry = bItem.Fields("AcctDropDown2")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "AcctDropDown2"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "AcctDropDown3"
                    tmpEntry = bItem.Fields("AcctDropDown3")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "AcctDropDown3"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "AcctDropDown4"
                    tmpEntry = bItem.Fields("AcctDropDown4")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "AcctDropDown4"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    ' The four checkbox keys default to an empty string on failure, not to "False"
                    ' like the flags further down.
                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Checkbox1"
                    tmpEntry = bItem.Fields("Checkbox1")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Checkbox1"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Checkbox2"
                    tmpEntry = bItem.Fields("Checkbox2")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Checkbox2"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Checkbox3"
                    tmpEntry = bItem.Fields("Checkbox3")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Checkbox3"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Checkbox4"
                    tmpEntry = bItem.Fields("Checkbox4")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Checkbox4"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    ' Custom1 through Custom9 each default to an empty value when their field
                    ' cannot be read.
                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Custom1"
                    tmpEntry = bItem.Fields("Custom1")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Custom1"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Custom2"
                    tmpEntry = bItem.Fields("Custom2")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Custom2"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Custom3"
                    tmpEntry = bItem.Fields("Custom3")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Custom3"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Custom4"
                    tmpEntry = bItem.Fields("Custom4")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Custom4"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Custom5"
                    tmpEntry = bItem.Fields("Custom5")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Custom5"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Custom6"
                    tmpEntry = bItem.Fields("Custom6")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Custom6"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Custom7"
                    tmpEntry = bItem.Fields("Custom7")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Custom7"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Custom8"
                    tmpEntry = bItem.Fields("Custom8")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Custom8"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Custom9"
                    tmpEntry = bItem.Fields("Custom9")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Custom9"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    ' Both keys in this pair default to "False" when the field is missing.
                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Do not cascade updates"
                    tmpEntry = bItem.Fields("Do not cascade updates")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Do not cascade updates"
                        tmpKey = "False"
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Do not prompt to save"
                    tmpEntry = bItem.Fields("Do not prompt to save")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Do not prompt to save"
                        tmpKey = "False"
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    ' Form Height and Form Width are stored as the field text and default to
                    ' empty, so code that reads them has to handle an empty size.
                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Form Height"
                    tmpEntry = bItem.Fields("Form Height")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Form Height"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Form Width"
                    tmpEntry = bItem.Fields("Form Width")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Form Width"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    ' The label keys from lblAccountInfo to lblZip each carry text read from the
                    ' setup item and default to empty.
                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "lblAccountInfo"
                    tmpEntry = bItem.Fields("lblAccountInfo")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "lblAccountInfo"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "lblAccountName"
                    tmpEntry = bItem.Fields("lblAccountName")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "lblAccountName"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "lblAccountNumber"
                    tmpEntry = bItem.Fields("lblAccountNumber")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "lblAccountNumber"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "lblAddress"
                    tmpEntry = bItem.Fields("lblAddress")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "lblAddress"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "lblAssignment"
                    tmpEntry = bItem.Fields("lblAssignment")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "lblAssignment"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "lblCity"
                    tmpEntry = bItem.Fields("lblCity")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "lblCity"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "lblCustomFields"
                    tmpEntry = bItem.Fields("lblCustomFields")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "lblCustomFields"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "lblFax"
                    tmpEntry = bItem.Fields("lblFax")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "lblFax"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "lblFYE"
                    tmpEntry = bItem.Fields("lblFYE")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "lblFYE"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "lblGenInfo"
                    tmpEntry = bItem.Fields("lblGenInfo")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "lblGenInfo"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "lblLoadWeb"
                    tmpEntry = bItem.Fields("lblLoadWeb")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "lblLoadWeb"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "lblParent"
                    tmpEntry = bItem.Fields("lblParent")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "lblParent"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "lblPhone"
                    tmpEntry = bItem.Fields("lblPhone")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "lblPhone"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "lblState"
                    tmpEntry = bItem.Fields("lblState")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "lblState"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "lblUpdate"
                    tmpEntry = bItem.Fields("lblUpdate")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "lblUpdate"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "lblZip"
                    tmpEntry = bItem.Fields("lblZip")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "lblZip"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    ' Clearing Err here discards any error raised by the lblZip fallback write
                    ' itself, so it cannot trigger the next fallback.
                    Err.Clear()
                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Only Account Manager"
                    tmpEntry = bItem.Fields("Only Account Manager")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Only Account Manager"
                        tmpKey = "False"
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    ' The field name and the key name are both spelled "OverideSecurity", so any
                    ' code that reads this key has to use that exact spelling.
                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "OverideSecurity"
                    tmpEntry = bItem.Fields("OverideSecurity")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "OverideSecurity"
                        tmpKey = "False"
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    ' Like the neighbouring flags, Prompt For Update, Set Team to Read Only, Show
                    ' contacts and Use Full Text Index default to "False".
                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Prompt For Update"
                    tmpEntry = bItem.Fields("Prompt For Update")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Prompt For Update"
                        tmpKey = "False"
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Set Team to Read Only"
                    tmpEntry = bItem.Fields("Set Team to Read Only")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Set Team to Read Only"
                        tmpKey = "False"
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Show contacts"
                    tmpEntry = bItem.Fields("Show contacts")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Show contacts"
                        tmpKey = "False"
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Use Full Text Index"
                    tmpEntry = bItem.Fields("Use Full Text Index")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Use Full Text Index"
                        tmpKey = "False"
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    ' Team is a text value and defaults to empty, not "False".
                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "Team"
                    tmpEntry = bItem.Fields("Team")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "Team"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    ' The three view settings and SelectAFolder default to empty.
                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "CurrentView"
                    tmpEntry = bItem.Fields("CurrentView")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "CurrentView"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "View"
                    tmpEntry = bItem.Fields("View")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "View"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "SelectAView"
                    tmpEntry = bItem.Fields("SelectAView")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "SelectAView"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "SelectAFolder"
                    tmpEntry = bItem.Fields("SelectAFolder")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "SelectAFolder"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "LicenseKey"
                    ' LicenseKey joins two fields with a hyphen. For example, "License Key 1" =
                    ' "AB12" and "License Key 2" = "CD34" give AB12-CD34. If either read raises,
                    ' the whole assignment is skipped and the fallback writes an empty LicenseKey.
                    tmpEntry = bItem.Fields("License Key 1") & "-" & bItem.Fields("License Key 2")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "LicenseKey"
                        tmpKey = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If

                    tmpSection = "SalesOutlookSetup Form"
                    tmpKey = "NumberOfUsers"
                    ' NumberOfUsers is the only key whose default is "0".
                    tmpEntry = bItem.Fields("NumberOfUsers")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpEntry = "SalesOutlookSetup Form"
                        tmpSection = "NumberOfUsers"
                        tmpKey = "0"
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    End If
                    ' At this point Err has already been cleared on the fallback path, so this
                    ' check is nonzero only if the NumberOfUsers fallback write itself raised. In
                    ' that case LicenseKey is rewritten as empty.
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpSection = "SalesOutlookSetup Form"
                        tmpKey = "LicenseKey"
                        tmpEntry = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    End If
                    'Code to Load web lic key
                    tmpEntry = "SalesOutlookSetup Form"
                    ' Here tmpEntry carries the section, tmpSection the key and tmpKey the value,
                    ' giving 64LicenseKey with the "Web License Key1" field alone as its value
                    ' under [SalesOutlookSetup Form].
                    tmpSection = "64LicenseKey"
                    tmpKey = bItem.Fields("Web License Key1")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        ' On failure this writes 64LicenseKey as empty. In this fallback and the
                        ' next one, the variable roles switch back to (tmpSection, tmpKey,
                        ' tmpEntry).
                        tmpSection = "SalesOutlookSetup Form"
                        tmpKey = "64LicenseKey"
                        tmpEntry = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    End If

                    'Code to Load web lic key
                    tmpEntry = "SalesOutlookSetup Form"
                    ' LicenseKeyExpiration joins "Web License Key1" and "Web License Key2" with a
                    ' hyphen, the same way LicenseKey joins its two fields. For example, "WX" and
                    ' "YZ" give WX-YZ.
                    tmpSection = "LicenseKeyExpiration"
                    tmpKey = bItem.Fields("Web License Key1") & "-" & bItem.Fields("Web License Key2")
                    strIniFilePath = SalesOutlookDir & "\" & pIniFile
                    retvalue = WritePrivateProfileString(tmpEntry, tmpSection, tmpKey, strIniFilePath)
                    If Err.Number Then
                        'Hack to get around error if field does not exist
                        Err.Clear()
                        tmpSection = "SalesOutlookSetup Form"
                        tmpKey = "LicenseKeyExpiration"
                        tmpEntry = ""
                        strIniFilePath = SalesOutlookDir & "\" & pIniFile
                        retvalue = WritePrivateProfileString(tmpSection, tmpKey, tmpEntry, strIniFilePath)
                    End If
                End If

        End Select

        ' This runs after every branch. For SOSetup.ini it closes the setup item without saving.
        ' When bItem holds no object, the call fails and the error handler skips it.
        bItem.close(1)
        ' Setting these to Nothing ends the method's hold on the folder, the item collection and
        ' the item.
        bFolder = Nothing
        bItems = Nothing
        bItem = Nothing

    End Sub


End Class
