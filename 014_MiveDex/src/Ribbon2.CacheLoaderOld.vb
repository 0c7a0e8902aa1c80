' Rebuilds one local INI cache file under the user's roaming application data folder, using items
' stored in shared Outlook folders. The single method reads a folder entry ID, a store ID and an
' optional system folder ID from a per-user registry key, then resolves the profile folder. It
' deletes the requested INI file and writes it again, choosing the layout from the file name that
' was passed in. Drop-down items, system-folder definition items and the single setup item each
' become INI sections and keys through WritePrivateProfileString, while the folder-views file is
' handed to StuffArray. From the first folder lookup onward, runtime errors do not stop the
' method: they are passed over, or, in the setup branch, caught through Err so that a default
' value is written instead.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools.Ribbon
Imports MiveDex.WinAPI.INIFile
Imports MiveDex.Registry
Imports MIVEDEX.IniFile
Imports System.Text
Imports System.IO
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.ComponentModel
Imports MetroFramework.Components
Imports MadMilkman.Ini
Imports System.Security.Cryptography
Imports System.Security.Cryptography.Xml

Partial Public Class Ribbon2

#Region "Local Cache Functions"
    ''' <summary>
    ''' Takes the bare file name of the cache to rebuild, such as "SOSystemFolder.ini", and joins it
    ''' to the application data folder below. Four file names produce content in the Select Case
    ''' further down. Any other name only has its existing file deleted, so the caller ends up with
    ''' no file at all.
    ''' </summary>
    Public Sub LoadSOCacheOLD(ByVal pIniFile As String)
        ' The folder comes from the APPDATA environment variable plus a fixed subfolder. Every
        ' write below adds "\" and pIniFile to it, so all four cache files share this one
        ' directory.
        Dim strAppData As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        Dim regAcctProfile As Microsoft.Win32.RegistryKey
        Dim strProfileID As String
        Dim strComputerStoreID As String
        Dim strSystemFolderID As String
        ' Declared As Object, so Subject, UserProperties, Body and Close are resolved by late
        ' binding at run time. This lets one variable walk items of any Outlook item class in the
        ' folders below. A member missing at run time raises an error, which the Resume Next
        ' handler then passes over.
        Dim nugrplist As Object
        ' Kept in a variable because Outlook applies Sort to this particular Items object.
        ' Enumerating this same object returns the items in sorted order, while a fresh call to
        ' .Items would return an unsorted collection.
        Dim itmsFolderDropDowns As Outlook.Items
        ' Ensure the Registry Keys for SalesOutlook are present
        regAcctProfile = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        ' CreateSubKey on the line above opens the key, or creates it when absent, so these reads
        ' do not fail for a missing key. A missing value comes back as Nothing, and
        ' Convert.ToString turns that into an empty string.
        strProfileID = System.Convert.ToString(regAcctProfile.GetValue("AccountProfileFolderID"))
        ' The store ID is paired with each folder entry ID in GetFolderFromID, telling Outlook
        ' which message store holds the folder.
        strComputerStoreID = System.Convert.ToString(regAcctProfile.GetValue("SalesOutlookStoreID"))
        ' An empty value here matters: the SOSystemFolder.ini branch then uses a sibling folder
        ' named "System Folder" instead of looking up a folder by ID.
        strSystemFolderID = System.Convert.ToString(regAcctProfile.GetValue("SystemFolderID"))
        ' All three values are copied into strings before the key is closed, so nothing further
        ' down touches the registry.
        regAcctProfile.Close()
        ' From here to the end of the method, a runtime error moves execution to the next
        ' statement instead of raising. The statement that failed is abandoned, including its
        ' assignment or call. The setup branch combines this with Err.Number checks to detect
        ' setup properties it cannot read.
        On Error Resume Next
        ' If either ID is empty or does not resolve, the lookup raises and the error is passed
        ' over, leaving ndsFolder as Nothing. Only the SOSystemFolder.ini branch tests for that.
        ' In the other branches, each statement that dereferences the folder simply fails and is
        ' skipped.
        Dim ndsFolder As Outlook.Folder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(strProfileID, strComputerStoreID)
        On Error Resume Next
        ' The old cache file is deleted before it is rebuilt, so keys for items that no longer
        ' exist in Outlook do not survive. When the file does not exist yet, the error from Kill
        ' is passed over. The delete runs for every file name, including names that match no Case.
        Kill(strAppData & "\" & pIniFile)
        ' The file name alone decides which Outlook source is read and which INI layout is
        ' written.
        Select Case pIniFile
            Case "SOFolderViews.ini"
                ' The folder-views cache is built by StuffArray from the parent of the profile
                ' folder. That parent is the same root the other branches use to reach sibling
                ' folders such as "System Folder". This method writes nothing to that file itself.
                Call StuffArray(ndsFolder.Parent)
            Case "SOFolderDropDowns.ini"
                ' The drop-down values live in a subfolder named "Drop Downs" directly beneath the
                ' profile folder.
                itmsFolderDropDowns = ndsFolder.Folders("Drop Downs").Items
                ' Sorting by RecordType makes items that share a record type, and so share an INI
                ' section, arrive one after another. The keys written do not depend on this order.
                itmsFolderDropDowns.Sort("[RecordType]")
                ' Each item becomes one entry whose section is its RecordType and whose key and
                ' value are both its Subject. For example, an item with Subject "Hot" and
                ' RecordType "Status" produces [Status] Hot=Hot. Two items with the same Subject
                ' and RecordType leave a single key, with the later write replacing the earlier
                ' one.
                For Each nugrplist In itmsFolderDropDowns
                    Dim icode As Long
                    Dim strRecordType As String
                    Dim strAppName As String, strKeyName As String, strKeyValue As String
                    strAppName = ""
                    strKeyName = ""
                    ' Despite its name, strAppName is passed as the value in the call below, not
                    ' as the section. The section comes from strRecordType.
                    strAppName = nugrplist.Subject
                    strKeyName = nugrplist.Subject
                    'Collection Mapping Properties
                    strRecordType = nugrplist.UserProperties("RecordType").Value
                    ' The arguments are positional: section, key, value, then the full path of the
                    ' INI file.
                    icode = WritePrivateProfileString(strRecordType, strKeyName, strAppName, strAppData & "\" & pIniFile)
                    ' Each item is closed as soon as its entry is written, before the next one is
                    ' fetched.
                    nugrplist.Close(1)
                Next nugrplist
                nugrplist.Close(1)
            Case "SOSystemFolder.ini"
                ' Only this branch checks that the profile folder resolved. When it did not, the
                ' Else shows a message and nothing is written, so the file stays deleted.
                If Not ndsFolder Is Nothing Then
                    Dim strRecordType As String
                    Dim strDefault As String
                    Dim strAppName As String
                    Dim strKeyName As String
                    Dim strKeyValue As String
                    Dim itmsSOSystem As Outlook.Items
                    ' With no SystemFolderID in the registry, the system items come from the
                    ' "System Folder" sibling of the profile folder. Otherwise they come from the
                    ' folder with that entry ID.
                    If strSystemFolderID = "" Then
                        Dim fldrParentFolder As Outlook.MAPIFolder = ndsFolder.Parent
                        itmsSOSystem = fldrParentFolder.Folders("System Folder").Items
                        fldrParentFolder = Nothing
                    Else
                        ' The store ID read from the registry is reused here, so the folder named
                        ' by SystemFolderID is looked up in the same message store as the profile
                        ' folder.
                        Dim fldrSysFolderID As Outlook.MAPIFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(strSystemFolderID, strComputerStoreID)
                        ' Only the Items collection is kept. The folder reference is released on
                        ' the next line.
                        itmsSOSystem = fldrSysFolderID.Items
                        fldrSysFolderID = Nothing
                    End If
                    ' The label always names the sibling "System Folder", even when the items were
                    ' taken from the folder found by ID. If no such sibling exists, this statement
                    ' fails and the label keeps its previous text.
                    MyWindow.Label1.Text = "Checking System Folder" & ndsFolder.Parent.Folders("System Folder").Name
                    ' Refresh repaints the label at once. The loop below runs on the same thread
                    ' and would otherwise hold back painting until it finished.
                    MyWindow.Label1.Refresh()
                    ' Sorting by Subject sets the order in which progress text appears and
                    ' sections are written. Which keys end up in the file does not depend on it.
                    itmsSOSystem.Sort("[Subject]")
                    ' Each item is dispatched on its RecordType. "Folder Default", "Folder Drop
                    ' Down" and "List Definition" items each get a section named after their
                    ' Subject. Items of any other record type are only closed.
                    For Each nugrplist In itmsSOSystem
                        Dim icode As Long
                        'Cache the Drop Down items into the INI file
                        MyWindow.Label1.Text = "Caching SalesOutlook Items - " & nugrplist.Subject
                        MyWindow.Label1.Refresh()
                        'Collection Mapping Properties
                        strDefault = nugrplist.Subject
                        ' The user property value is compared with the three Case strings below,
                        ' and only an exact match selects a branch.
                        Select Case nugrplist.UserProperties("RecordType").Value
                            ' A "Folder Default" item with Subject "Accounts" produces a section
                            ' [Accounts]. It holds Name=Accounts, then Folder Name, Message Class,
                            ' Display in and Default view taken from the item's user properties.
                            ' It also adds an index entry Accounts=Accounts under [Folder
                            ' Default].
                            Case "Folder Default"
                                'Setup Default Folder Views
                                strAppName = nugrplist.Subject
                                strKeyName = "Name"
                                strKeyValue = nugrplist.Subject
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                strKeyValue = nugrplist.Subject
                                strKeyName = "Folder Name"
                                ' Here strAppName holds the value. It is the third argument, and
                                ' the Subject in strKeyValue is the section.
                                strAppName = nugrplist.UserProperties("Folder Name").Value
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                strAppName = nugrplist.Subject
                                strKeyName = "Message Class"
                                ' The INI key is written as "Message Class" with a space, while
                                ' the user property read is "MessageClass".
                                strKeyValue = nugrplist.UserProperties("MessageClass").Value
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                strKeyValue = nugrplist.Subject
                                strKeyName = "Display in"
                                strAppName = nugrplist.UserProperties("Display in").Value
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                strAppName = nugrplist.Subject
                                strKeyName = "Default view"
                                strKeyValue = nugrplist.UserProperties("Default view").Value
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                ' The last write builds an index: its section is the record type,
                                ' and its key and value are the Subject. Every folder default can
                                ' then be listed by reading the single [Folder Default] section.
                                strKeyValue = nugrplist.UserProperties("RecordType").Value
                                strKeyName = nugrplist.Subject
                                strAppName = nugrplist.Subject
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                nugrplist.Close(1)
                            ' "Folder Drop Down" items get the same five keys as folder defaults,
                            ' plus FindDefinition. They are indexed under a [Folder Drop Down]
                            ' section in the same way.
                            Case "Folder Drop Down"
                                'Setup Default Folder Dropdowns
                                MyWindow.Label1.Text = "Caching Folder Drop Downs - " & nugrplist.Subject
                                MyWindow.Label1.Refresh()
                                strAppName = nugrplist.Subject
                                strKeyName = "Name"
                                strKeyValue = nugrplist.Subject
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                strKeyValue = nugrplist.Subject
                                strKeyName = "Folder Name"
                                strAppName = nugrplist.UserProperties("Folder Name").Value
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                strAppName = nugrplist.Subject
                                strKeyName = "Message Class"
                                ' Late binding resolves the member names userproperties and value
                                ' regardless of their case.
                                strKeyValue = nugrplist.userproperties("messageClass").value
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                strKeyValue = nugrplist.Subject
                                strKeyName = "Display in"
                                strAppName = nugrplist.UserProperties("Display in").Value
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                strAppName = nugrplist.Subject
                                strKeyName = "Default view"
                                strKeyValue = nugrplist.UserProperties("Default view").Value
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                strKeyValue = nugrplist.Subject
                                strKeyName = "FindDefinition"
                                ' The FindDefinition property is written as the value of a single
                                ' INI key.
                                strAppName = nugrplist.UserProperties("FindDefinition").Value
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                ' This is the index entry for drop-downs. The variables are filled
                                ' in a different order from the folder-default case, but the
                                ' arguments still give section = RecordType and key = value =
                                ' Subject.
                                strAppName = nugrplist.UserProperties("RecordType").Value
                                strKeyName = nugrplist.Subject
                                strKeyValue = nugrplist.Subject
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                nugrplist.Close(1)
                            ' "List Definition" items describe up to six columns in a section
                            ' named by the Subject. For each n from 1 to 6 the section gets
                            ' ColumnNamen, FieldNamen and FieldTypen, followed by KeyColumnName,
                            ' KeyFieldName, FolderPath and RestrictionClause. Unlike the two cases
                            ' above, no index entry is written under [List Definition].
                            Case "List Definition"
                                MyWindow.Label1.Text = "Caching List Definitions - " & nugrplist.Subject
                                MyWindow.Label1.Refresh()
                                ' The Name key again repeats the Subject inside its own section,
                                ' as in the other two cases.
                                strKeyValue = nugrplist.Subject
                                strKeyName = "Name"
                                strAppName = nugrplist.Subject
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                strAppName = nugrplist.Subject
                                ' The six column names come first, each copied straight from the
                                ' user property of the same name. The field names and field types
                                ' follow in the same way.
                                strKeyName = "ColumnName1"
                                strKeyValue = nugrplist.UserProperties("ColumnName1").Value
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                strKeyValue = nugrplist.Subject
                                strKeyName = "ColumnName2"
                                strAppName = nugrplist.UserProperties("ColumnName2").Value
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                strAppName = nugrplist.Subject
                                strKeyName = "ColumnName3"
                                strKeyValue = nugrplist.UserProperties("ColumnName3").Value
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                strKeyValue = nugrplist.Subject
                                strKeyName = "ColumnName4"
                                strAppName = nugrplist.UserProperties("ColumnName4").Value
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                strAppName = nugrplist.Subject
                                strKeyName = "ColumnName5"
                                strKeyValue = nugrplist.UserProperties("ColumnName5").Value
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                strKeyValue = nugrplist.Subject
                                strKeyName = "ColumnName6"
                                strAppName = nugrplist.UserProperties("ColumnName6").Value
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                strAppName = nugrplist.Subject
                                ' FieldName1 to FieldName6 follow the column names in the same
                                ' section, each taken from the property of the same name.
                                strKeyName = "FieldName1"
                                strKeyValue = nugrplist.UserProperties("FieldName1").Value
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                strKeyValue = nugrplist.Subject
                                strKeyName = "FieldName2"
                                strAppName = nugrplist.UserProperties("FieldName2").Value
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                strAppName = nugrplist.Subject
                                strKeyName = "FieldName3"
                                strKeyValue = nugrplist.UserProperties("FieldName3").Value
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                strKeyValue = nugrplist.Subject
                                strKeyName = "FieldName4"
                                strAppName = nugrplist.UserProperties("FieldName4").Value
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                strAppName = nugrplist.Subject
                                strKeyName = "FieldName5"
                                strKeyValue = nugrplist.UserProperties("FieldName5").Value
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                strKeyValue = nugrplist.Subject
                                strKeyName = "FieldName6"
                                strAppName = nugrplist.UserProperties("FieldName6").Value
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                strAppName = nugrplist.Subject
                                ' FieldType1 to FieldType6 complete the per-column keys. Each is
                                ' stored as the text of the user property with that name.
                                strKeyName = "FieldType1"
                                strKeyValue = nugrplist.UserProperties("FieldType1").Value
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                strKeyValue = nugrplist.Subject
                                strKeyName = "FieldType2"
                                strAppName = nugrplist.UserProperties("FieldType2").Value
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                strAppName = nugrplist.Subject
                                strKeyName = "FieldType3"
                                strKeyValue = nugrplist.UserProperties("FieldType3").Value
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                strKeyValue = nugrplist.Subject
                                strKeyName = "FieldType4"
                                strAppName = nugrplist.UserProperties("FieldType4").Value
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                strAppName = nugrplist.Subject
                                strKeyName = "FieldType5"
                                strKeyValue = nugrplist.UserProperties("FieldType5").Value
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                strKeyValue = nugrplist.Subject
                                strKeyName = "FieldType6"
                                strAppName = nugrplist.UserProperties("FieldType6").Value
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                strAppName = nugrplist.Subject
                                ' KeyColumnName and KeyFieldName are copied from user properties
                                ' with the same names as the INI keys.
                                strKeyName = "KeyColumnName"
                                strKeyValue = nugrplist.UserProperties("KeyColumnName").Value
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                strKeyValue = nugrplist.Subject
                                strKeyName = "KeyFieldName"
                                strAppName = nugrplist.UserProperties("KeyFieldName").Value
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                strAppName = nugrplist.Subject
                                strKeyName = "FolderPath"
                                ' The INI key FolderPath is filled from the user property named
                                ' "SearchFolder". Code reading the cache therefore looks for
                                ' FolderPath, not SearchFolder.
                                strKeyValue = nugrplist.UserProperties("SearchFolder").Value
                                icode = WritePrivateProfileString(strAppName, strKeyName, strKeyValue, strAppData & "\" & pIniFile)
                                strKeyValue = nugrplist.Subject
                                strKeyName = "RestrictionClause"
                                ' The restriction clause comes from the item body, not from a user
                                ' property, so the whole body text becomes the value of one INI
                                ' key.
                                strAppName = nugrplist.Body
                                icode = WritePrivateProfileString(strKeyValue, strKeyName, strAppName, strAppData & "\" & pIniFile)
                                nugrplist.Close(1)
                        End Select
                        ' After the Select, every item is closed whatever its record type, so
                        ' items that matched no Case are closed as well.
                        nugrplist.Close(1)
                        ' Clearing the variable does not disturb the loop, because the enumerator,
                        ' not the variable, supplies the next item.
                        nugrplist = Nothing
                    Next nugrplist
                    ' Drops the reference to the sorted system items once every item has been
                    ' cached.
                    itmsSOSystem = Nothing
                Else
                    MsgBox("SalesOutlook System Folder not present or invalid!" & vbCr & "Please verify that SalesOutlook is configured correctly or contact your administrator.", vbOK + vbInformation, "SalesOutlook")
                End If
                ' These two statements run after both the cached path and the message-box path.
                ' Any error they raise is passed over.
                nugrplist.Close(1)
                nugrplist = Nothing
            Case "SOSetup.ini"
                ' An Outlook DASL query, marked by the "@SQL=" prefix, that keeps items whose MAPI
                ' property, given by the quoted schema name, equals the text in single quotes.
                ' Chr(34) supplies the double quotes that must wrap the property name.
                Dim strFilter As String = "@SQL=" & Chr(34) & _
"http://schemas.microsoft.com/mapi/proptag/0x001a001e" & Chr(34) & " = " & _
 "'IPM.Post.SalesOutlookSetup'"

                Dim fldrSharedFolder As Outlook.MAPIFolder
                fldrSharedFolder = ndsFolder.Parent
                Dim itmsSetup As Outlook.Items
                ' Restrict filters only the items directly in the profile folder's parent, not the
                ' items of its subfolders.
                itmsSetup = ndsFolder.Parent.Items.Restrict(strFilter)
                ' Outlook collections start at index 1, so this takes the first matching setup
                ' item. When nothing matches, the call raises and the error is passed over.
                ' nugrplist then stays Nothing, because nothing assigned it earlier on this path.
                nugrplist = itmsSetup.Item(1)
                Dim icode As Long
                Dim strSection As String
                Dim strKey As String
                Dim strValue As String

                ' The label is set before the check below, so it shows this text even when no
                ' setup item is found.
                MyWindow.Label1.Text = "Caching SalesOutlook Setup"
                MyWindow.Label1.Refresh()

                ' When no setup item was found, the Else below does nothing, so SOSetup.ini stays
                ' deleted.
                If Not nugrplist Is Nothing Then

                    ' Clears any error left from earlier steps, such as the Kill or the folder
                    ' lookups, so the first Err.Number test reflects only this block.
                    Err.Clear()
                    ' Every setup value goes into one section, "SalesOutlookSetup Form". The key
                    ' matches the user property name, except for the license and user-count keys
                    ' near the end.
                    strSection = "SalesOutlookSetup Form"
                    strKey = "Allow all to reassign"
                    strValue = nugrplist.UserProperties("Allow all to reassign").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    ' If reading the property or writing the key failed, the earlier write was
                    ' either skipped or used whatever strValue already held. The fallback then
                    ' writes the key again with a default, and that value is kept because it is
                    ' written last.
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        ' In the fallback, strValue carries the key name and strKey the default.
                        ' They are passed in the key and value positions, so the result is "Allow
                        ' all to reassign=False".
                        strValue = "Allow all to reassign"
                        strKey = "False"
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    ' Text-style settings fall back to an empty string when the property cannot be
                    ' read. For example, a missing AcctDropDown1 property leaves "AcctDropDown1="
                    ' with nothing after it.
                    strKey = "AcctDropDown1"
                    strValue = nugrplist.UserProperties("AcctDropDown1").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "AcctDropDown1"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If


                    strSection = "SalesOutlookSetup Form"
                    strKey = "AcctDropDown2"
                    strValue = nugrplist.UserProperties("AcctDropDown2").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "AcctDropDown2"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "AcctDropDown3"
                    strValue = nugrplist.UserProperties("AcctDropDown3").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "AcctDropDown3"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "AcctDropDown4"
                    strValue = nugrplist.UserProperties("AcctDropDown4").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "AcctDropDown4"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    ' The four Checkbox settings fall back to an empty string, not to "False".
                    strKey = "Checkbox1"
                    strValue = nugrplist.UserProperties("Checkbox1").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Checkbox1"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Checkbox2"
                    strValue = nugrplist.UserProperties("Checkbox2").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Checkbox2"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Checkbox3"
                    strValue = nugrplist.UserProperties("Checkbox3").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Checkbox3"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Checkbox4"
                    strValue = nugrplist.UserProperties("Checkbox4").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Checkbox4"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    ' Custom1 through Custom9 are copied one after another with the same
                    ' empty-string fallback.
                    strKey = "Custom1"
                    strValue = nugrplist.UserProperties("Custom1").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Custom1"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Custom2"
                    strValue = nugrplist.UserProperties("Custom2").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Custom2"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Custom3"
                    strValue = nugrplist.UserProperties("Custom3").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Custom3"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Custom4"
                    strValue = nugrplist.UserProperties("Custom4").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Custom4"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Custom5"
                    strValue = nugrplist.UserProperties("Custom5").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Custom5"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Custom6"
                    strValue = nugrplist.UserProperties("Custom6").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Custom6"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Custom7"
                    strValue = nugrplist.UserProperties("Custom7").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Custom7"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Custom8"
                    strValue = nugrplist.UserProperties("Custom8").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Custom8"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Custom9"
                    strValue = nugrplist.UserProperties("Custom9").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Custom9"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    ' "Do not cascade updates" and "Do not prompt to save" fall back to "False",
                    ' like the other yes/no style flags further down.
                    strKey = "Do not cascade updates"
                    strValue = nugrplist.UserProperties("Do not cascade updates").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Do not cascade updates"
                        strKey = "False"
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Do not prompt to save"
                    strValue = nugrplist.UserProperties("Do not prompt to save").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Do not prompt to save"
                        strKey = "False"
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    ' Form Height and Form Width are written as the text form of their property
                    ' values. If either property is missing, that key gets an empty value.
                    strKey = "Form Height"
                    strValue = nugrplist.UserProperties("Form Height").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Form Height"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Form Width"
                    strValue = nugrplist.UserProperties("Form Width").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Form Width"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    ' The keys from lblAccountInfo to lblZip are copied under their property names
                    ' in alphabetical order, each with an empty-string fallback.
                    strKey = "lblAccountInfo"
                    strValue = nugrplist.UserProperties("lblAccountInfo").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "lblAccountInfo"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "lblAccountName"
                    strValue = nugrplist.UserProperties("lblAccountName").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "lblAccountName"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "lblAccountNumber"
                    strValue = nugrplist.UserProperties("lblAccountNumber").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "lblAccountNumber"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "lblAddress"
                    strValue = nugrplist.UserProperties("lblAddress").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "lblAddress"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "lblAssignment"
                    strValue = nugrplist.UserProperties("lblAssignment").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "lblAssignment"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "lblCity"
                    strValue = nugrplist.UserProperties("lblCity").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "lblCity"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "lblCustomFields"
                    strValue = nugrplist.UserProperties("lblCustomFields").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "lblCustomFields"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "lblFax"
                    strValue = nugrplist.UserProperties("lblFax").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "lblFax"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "lblFYE"
                    strValue = nugrplist.UserProperties("lblFYE").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "lblFYE"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "lblGenInfo"
                    strValue = nugrplist.UserProperties("lblGenInfo").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "lblGenInfo"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "lblLoadWeb"
                    strValue = nugrplist.UserProperties("lblLoadWeb").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "lblLoadWeb"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "lblParent"
                    strValue = nugrplist.UserProperties("lblParent").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "lblParent"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "lblPhone"
                    strValue = nugrplist.UserProperties("lblPhone").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "lblPhone"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "lblState"
                    strValue = nugrplist.UserProperties("lblState").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "lblState"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "lblUpdate"
                    strValue = nugrplist.UserProperties("lblUpdate").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "lblUpdate"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "lblZip"
                    strValue = nugrplist.UserProperties("lblZip").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "lblZip"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    ' Err is reset before the next group, just as it was before the first block.
                    Err.Clear()
                    strSection = "SalesOutlookSetup Form"
                    ' "Only Account Manager", "OverideSecurity", "Prompt For Update", "Set Team to
                    ' Read Only", "Show contacts" and "Use Full Text Index" all fall back to
                    ' "False". The spelling OverideSecurity is used as it stands, for both the
                    ' property and the key.
                    strKey = "Only Account Manager"
                    strValue = nugrplist.UserProperties("Only Account Manager").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Only Account Manager"
                        strKey = "False"
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "OverideSecurity"
                    strValue = nugrplist.UserProperties("OverideSecurity").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "OverideSecurity"
                        strKey = "False"
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Prompt For Update"
                    strValue = nugrplist.UserProperties("Prompt For Update").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Prompt For Update"
                        strKey = "False"
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Set Team to Read Only"
                    strValue = nugrplist.UserProperties("Set Team to Read Only").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Set Team to Read Only"
                        strKey = "False"
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Show contacts"
                    strValue = nugrplist.UserProperties("Show contacts").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Show contacts"
                        strKey = "False"
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Use Full Text Index"
                    strValue = nugrplist.UserProperties("Use Full Text Index").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Use Full Text Index"
                        strKey = "False"
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    ' Team, CurrentView, View, SelectAView and SelectAFolder return to the
                    ' empty-string fallback.
                    strKey = "Team"
                    strValue = nugrplist.UserProperties("Team").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Team"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "CurrentView"
                    strValue = nugrplist.UserProperties("CurrentView").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "CurrentView"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "View"
                    strValue = nugrplist.UserProperties("View").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "View"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "SelectAView"
                    strValue = nugrplist.UserProperties("SelectAView").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "SelectAView"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "SelectAFolder"
                    strValue = nugrplist.UserProperties("SelectAFolder").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "SelectAFolder"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If


                    strSection = "SalesOutlookSetup Form"
                    strKey = "LicenseKey"
                    ' LicenseKey joins two properties with a hyphen; for example, "AB" and "CD"
                    ' give LicenseKey=AB-CD. If either property cannot be read, the whole
                    ' assignment fails and the fallback writes an empty LicenseKey.
                    strValue = nugrplist.UserProperties("License Key 1").Value & "-" & nugrplist.UserProperties("License Key 2").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "LicenseKey"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Number Of Users"
                    ' The INI key "Number Of Users" is capitalised differently from the property
                    ' "Number of users" that it reads.
                    strValue = nugrplist.UserProperties("Number of users").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Number Of Users"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "Account Name"
                    ' Account Name keeps its property name as the INI key and falls back to an
                    ' empty string.
                    strValue = nugrplist.UserProperties("Account Name").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "Account Name"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "64LicenseKey"
                    ' 64LicenseKey takes its value from the property "License Key Web1", and
                    ' LicenseKeyExpiration below takes its value from "License Key Web2". In both
                    ' cases the INI key differs from the property name.
                    strValue = nugrplist.UserProperties("License Key Web1").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "64LicenseKey"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    strSection = "SalesOutlookSetup Form"
                    strKey = "LicenseKeyExpiration"
                    strValue = nugrplist.UserProperties("License Key Web2").Value
                    icode = WritePrivateProfileString(strSection, strKey, strValue, strAppData & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        strSection = "SalesOutlookSetup Form"
                        strValue = "LicenseKeyExpiration"
                        strKey = ""
                        icode = WritePrivateProfileString(strSection, strValue, strKey, strAppData & "\" & pIniFile)
                    End If

                    ' Closes and releases the setup item once every key has been written.
                    nugrplist.Close(1)
                    nugrplist = Nothing
                Else

                End If

        End Select

        ' Releases the folder, the drop-down items and the current item whichever branch ran. With
        ' Resume Next still active, these statements run even if earlier statements in the branch
        ' failed.
        ndsFolder = Nothing
        itmsFolderDropDowns = Nothing
        nugrplist = Nothing

    End Sub
#End Region

End Class
