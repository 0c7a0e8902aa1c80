' Rebuilds one per-user INI cache file from items kept in shared Outlook folders. The folder and
' store IDs are read from the current user's registry, the account profile folder is resolved
' through the Outlook session, and any existing cache file is deleted before a branch is chosen by
' file name. The drop-down branch collects entries in an in-memory IniFile and saves it once at
' the end. The system folder and setup branches write each key straight to disk through
' WritePrivateProfileString. The views branch hands the parent folder to StuffArray. Progress text
' goes to MyWindow.Label1, and once On Error Resume Next is set, failures are absorbed and surface
' only through Err checks.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Toolbar
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports MadMilkman.Ini
Imports Microsoft.Win32
Imports MiveDex.Documents
Imports MiveDex.frmAttachPending
Imports MiveDex.ThisAddIn
Imports MiveDex.WorkingDates
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports Redemption

Partial Module Mapping

    ''' <summary>
    ''' Rebuilds one per-user cache file, named by pIniFile, under %APPDATA%\SalesOutlook from items
    ''' stored in the shared SalesOutlook folders. The recognised names are SalesOutlookViews.ini,
    ''' SOFolderDropDowns.ini, SOSystemFolder.ini and SOSetup.ini. Any other name only deletes the
    ''' matching file and writes nothing. The routine runs under On Error Resume Next, so errors
    ''' never reach the caller.
    ''' </summary>
    Sub LoadSOCacheMAPI(pIniFile As String)

        Dim SOAcctProFolderID As String
        Dim SalesOutlookStoreID As String
        Dim SystemFolderID As String
        Dim byAcctUsers As String
        Dim byAcctNoUsers As String
        Dim SOFolder As Outlook.Folder

        Dim itm As Object
        Dim SOItems As Outlook.Items

        Dim recType As String
        Dim key As String
        Dim keyvalue As String
        Dim Results As Long
        Dim IniLogFile As String
        Dim sCaption As String
        ' Profile starts as the cache directory path, but the SOSystemFolder and SOSetup branches
        ' reuse it as the INI section name. That is why the file path in those branches is rebuilt
        ' from APPDATA on every write instead of being taken from Profile.
        Dim Profile As String

        Dim AcctProFolder As Folder
        Dim SystemFolder As Folder

        ' In-memory INI document that only the SOFolderDropDowns.ini branch fills and saves; the
        ' other branches never touch it.
        Dim info As IniFile

        Dim recItems As Redemption.RDOItems
        Dim recFolder As Redemption.RDOFolder2
        Dim item As Redemption.RDOPostItem

        Profile = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        Dim SORootFolder As RegistryKey
        ' CreateSubKey opens the key and creates it when it is absent, so a first run gets an
        ' empty key rather than Nothing. These registry steps run before On Error Resume Next is
        ' set, so an exception raised here still propagates to the caller.
        SORootFolder = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\" _
                       & "9.0\\Outlook\\Options\\SalesOutlook")
        ' GetValue returns Nothing for a missing value, and Convert.ToString turns Nothing into an
        ' empty string. A missing SystemFolderID therefore arrives as "", which selects the
        ' sibling-folder path in the system folder branch.
        SOAcctProFolderID = Convert.ToString(SORootFolder.GetValue("AccountProfileFolderID"))
        SalesOutlookStoreID = Convert.ToString(SORootFolder.GetValue("SalesOutlookStoreID"))
        SystemFolderID = Convert.ToString(SORootFolder.GetValue("SystemFolderID"))
        ' The registry handle is released as soon as the three IDs are copied, because nothing
        ' below reads the registry again.
        SORootFolder.Close()
        info = New IniFile()
        ' The log name embeds the cache file name, so each cache keeps its own log. For example,
        ' SOFolderDropDowns.ini logs to SalesOutlook-SOFolderDropDowns.ini.log in the cache
        ' directory.
        IniLogFile = String.Format(Profile & "\SalesOutlook-" & pIniFile & ".log")

        ' From here on, every failing statement is skipped and execution continues with the next
        ' one. Err carries the last error until it is cleared, and the branches below rely on
        ' that.
        On Error Resume Next
        ' Both IDs are needed because GetFolderFromID resolves an entry ID within the given store.
        ' If the lookup fails, the assignment is skipped and SOFolder stays Nothing, which only
        ' the SOSystemFolder branch tests.
        SOFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(SOAcctProFolderID, SalesOutlookStoreID)

        On Error Resume Next
        ' The old cache is removed first because WritePrivateProfileString merges into an existing
        ' file, so sections from a previous run would survive. A missing file raises an error that
        ' is absorbed. For a name no case handles, this deletion is the only effect.
        Kill(Profile & "\" & pIniFile)
        ' The match is an exact, case-sensitive string comparison against the four recognised file
        ' names.
        Select Case pIniFile
            Case "SalesOutlookViews.ini"
                ' The views cache is produced entirely by StuffArray, which receives the parent of
                ' the account profile folder. This method writes nothing else for that file.
                StuffArray(SOFolder.Parent)
            Case "SOFolderDropDowns.ini"

                ' The same two IDs as before are resolved again, so this yields the same account
                ' profile folder as the first lookup. The drop-down items live in its child
                ' folder, which is looked up by the display name "Drop Downs".
                SOFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(SOAcctProFolderID, SalesOutlookStoreID)
                SOFolder = SOFolder.Folders("Drop Downs")
                SOItems = SOFolder.Items
                ' Ascending sort on the RecordType property keeps items of one record type
                ' together. Sections are therefore created in record-type order, and keys inside
                ' each section follow the folder's order within that type.
                SOItems.Sort("RecordType", False)
                ' Clearing here means the first error check inside the loop reports only errors
                ' raised while handling the first item, not leftovers from the folder lookups
                ' above.
                Err.Clear
                For Each itm In SOItems
                    ' The item's RecordType becomes the INI section name, so items that share a
                    ' record type land in one section.
                    recType = itm.UserProperties("RecordType").Value
                    Dim FolderName As String
                    Dim SearchFolder As String
                    FolderName = ""
                    SearchFolder = ""
                    ' Both the key and its value are the item subject. An item with subject
                    ' Accounts and RecordType Region produces the entry Accounts=Accounts under
                    ' section [Region].
                    FolderName = itm.Subject
                    SearchFolder = itm.Subject
                    ' A section is created only the first time its record type is seen; later
                    ' items of that type reuse it.
                    If info.Sections(recType) Is Nothing Then info.Sections.Add(recType)
                    info.Sections(recType).Keys.Add(FolderName, SearchFolder)
                    ' Any error raised while reading this item or adding its key is appended to
                    ' the log as one line: the error text, a dash and the item subject.
                    ' AppendAllText creates the log file if it does not exist yet.
                    If Err.Number > 0 Then
                        System.IO.File.AppendAllText(IniLogFile, Err.Description & " - " & itm.Subject & vbCrLf)
                    End If
                    ' Clearing after every item keeps one bad item from being logged again against
                    ' every item that follows.
                    Err.Clear()
                    itm = Nothing
                Next
                ' The whole drop-down cache reaches disk in this one call, so a run that fails
                ' before this point leaves no file behind, since the old one was already deleted.
                info.Save(Profile & "\" & pIniFile)
                Marshal.ReleaseComObject(itm)
                itm = Nothing
                recFolder = Nothing
                recItems = Nothing


            Case "SOSystemFolder.ini"
                ' SOFolder is Nothing only when the first lookup failed. The user is told, and no
                ' system folder cache is written, even though the previous file was already
                ' deleted.
                If SOFolder Is Nothing Then
                    MsgBox("SalesOutlook System Folder not present or invalid!" & vbCr & "Please verify that SalesOutlook is configured correctly or contact your administrator.", MsgBoxStyle.Information, "SalesOutlook")
                Else  'start If SOFolder Is Nothing Then
                    ' With no configured system folder ID, the items come from the sibling folder
                    ' named "System Folder" under the parent of the account profile folder.
                    ' Otherwise the configured ID is resolved in the same store.
                    If SystemFolderID = "" Then
                        Dim SORoot As Outlook.MAPIFolder
                        ' The parent of the account profile folder serves as the root that holds
                        ' the System Folder, the same root used by the views and setup branches.
                        SORoot = SOFolder.Parent
                        SOItems = SORoot.Folders("System Folder").Items
                        SORoot = Nothing
                    Else
                        Dim SysFolder As Folder
                        ' The configured system folder is resolved with the same store ID as the
                        ' account profile folder, so it must sit in that store.
                        SysFolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(SystemFolderID, SalesOutlookStoreID)
                        SOItems = SysFolder.Items
                        SysFolder = Nothing
                    End If
                    ' The status text always reads the name of the sibling System Folder under the
                    ' root, whichever branch above supplied the items.
                    MyWindow.Label1.Text = "Checking System Folder" & SOFolder.Parent.Folders("System Folder").Name
                    ' Refresh repaints the label immediately. The loop below runs on the calling
                    ' thread without yielding, so without it the text would not appear while
                    ' caching is in progress.
                    MyWindow.Label1.Refresh()
                    ' Sorting by subject sets the order in which sections are first written. New
                    ' sections are appended to the file, so the cache lists them alphabetically by
                    ' subject.
                    SOItems.Sort("[Subject]", False)
                    ' Each item writes one section named after its subject, plus, for the first
                    ' two record types, an index entry under a section named after the record
                    ' type.
                    For Each itm In SOItems
                        MyWindow.Label1.Text = "Caching SalesOutlook Items - " & itm.Subject
                        MyWindow.Label1.Refresh()
                        Dim FolderItemName As String
                        FolderItemName = itm.Subject
                        ' Only three record types produce output. Items of any other type, or
                        ' items without a readable RecordType, fall through the Select and are
                        ' still closed below.
                        Select Case itm.UserProperties.Item("RecordType").Value
                            Case "Folder Default"
                                ' For a Folder Default item, the subject becomes its own section,
                                ' and each of the following writes adds one key to it.
                                Profile = itm.Subject
                                key = "Name"
                                keyvalue = itm.Subject
                                ' WritePrivateProfileString creates the file, section and key on
                                ' demand and replaces an existing key's value. Its return value
                                ' lands in Results, and failures from this call do not set Err.
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                                Profile = itm.Subject
                                key = "Folder Name"
                                ' The stored property is named "Folder Name", the same as the key
                                ' written to the cache.
                                keyvalue = itm.UserProperties.Item("Folder Name").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                                Profile = itm.Subject
                                key = "Message Class"
                                ' The source property is MessageClass, with no space, but the
                                ' cache key is "Message Class" with a space. Readers of the cache
                                ' must use the spaced key.
                                keyvalue = itm.UserProperties.Item("MessageClass").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                                Profile = itm.Subject
                                key = "Display in"
                                ' The "Display in" and "Default view" properties are copied under
                                ' keys of the same names.
                                keyvalue = itm.UserProperties.Item("Display in").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                                Profile = itm.Subject
                                key = "Default view"
                                keyvalue = itm.UserProperties.Item("Default view").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)


                                ' Here the section switches to the record type itself, building an
                                ' index of every Folder Default subject. For example, an item with
                                ' subject Accounts adds Accounts=Accounts under [Folder Default],
                                ' next to its own [Accounts] section.
                                Profile = itm.UserProperties.Item("RecordType").Value
                                keyvalue = itm.Subject
                                key = itm.Subject
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                                ' olDiscard closes the item without saving anything
                                ' changed while it was read.
                                itm.Close(OlInspectorClose.olDiscard)
                            ' Folder Drop Down items write the same five keys as Folder Default,
                            ' plus FindDefinition, and index themselves under a [Folder Drop Down]
                            ' section.
                            Case "Folder Drop Down"
                                ' The label switches to the drop-down caption before this item's
                                ' keys are written, so the user sees which drop-down is being
                                ' cached.
                                MyWindow.Label1.Text = "Caching Folder Drop Downs - " & itm.Subject
                                MyWindow.Label1.Refresh()
                                Profile = itm.Subject
                                key = "Name"
                                keyvalue = itm.Subject
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                Profile = itm.Subject
                                key = "Folder Name"
                                ' Folder Name is read from the user property of the same name;
                                ' only Message Class renames its source, as in the Folder Default
                                ' case.
                                keyvalue = itm.UserProperties.Item("Folder Name").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)


                                Profile = itm.Subject
                                key = "Message Class"
                                keyvalue = itm.UserProperties.Item("MessageClass").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)


                                Profile = itm.Subject
                                key = "Display in"
                                keyvalue = itm.UserProperties.Item("Display in").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)


                                Profile = itm.Subject
                                key = "Default view"
                                keyvalue = itm.UserProperties.Item("Default view").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                Profile = itm.Subject
                                key = "FindDefinition"
                                ' FindDefinition is written only for Folder Drop Down items; the
                                ' other record types carry no such key.
                                keyvalue = itm.UserProperties.Item("FindDefinition").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                ' Adds this subject to the index section named after the record
                                ' type, so all drop-downs can be listed by reading the [Folder
                                ' Drop Down] section alone.
                                Profile = itm.UserProperties.Item("RecordType").Value
                                keyvalue = itm.Subject
                                key = itm.Subject
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                                itm.Close(OlInspectorClose.olDiscard)

                            ' List Definition items write one section holding six column names,
                            ' six field names, six field types, the key column and field, a folder
                            ' path and a restriction clause. Unlike the other two types, they add
                            ' no index entry under a record-type section.
                            Case "List Definition"
                                ' The label shows the list definition's subject while its keys are
                                ' written.
                                MyWindow.Label1.Text = "Caching List Definitions - " & itm.Subject
                                MyWindow.Label1.Refresh()

                                Profile = itm.Subject
                                key = "Name"
                                keyvalue = itm.Subject
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                Profile = itm.Subject
                                ' ColumnName1 through ColumnName6 are copied one to one from user
                                ' properties of the same names. Slot n of each of the three groups
                                ' belongs together.
                                key = "ColumnName1"
                                keyvalue = itm.UserProperties.Item("ColumnName1").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                Profile = itm.Subject
                                key = "ColumnName2"
                                keyvalue = itm.UserProperties.Item("ColumnName2").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                Profile = itm.Subject
                                key = "ColumnName3"
                                keyvalue = itm.UserProperties.Item("ColumnName3").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                Profile = itm.Subject
                                key = "ColumnName4"
                                keyvalue = itm.UserProperties.Item("ColumnName4").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                Profile = itm.Subject
                                key = "ColumnName5"
                                keyvalue = itm.UserProperties.Item("ColumnName5").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                Profile = itm.Subject
                                key = "ColumnName6"
                                keyvalue = itm.UserProperties.Item("ColumnName6").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                                Profile = itm.Subject
                                ' FieldName1 through FieldName6 pair with ColumnName1 through
                                ' ColumnName6 by their shared number, and each is copied from the
                                ' user property of the same name.
                                key = "FieldName1"
                                keyvalue = itm.UserProperties.Item("FieldName1").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                Profile = itm.Subject
                                key = "FieldName2"
                                keyvalue = itm.UserProperties.Item("FieldName2").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                Profile = itm.Subject
                                key = "FieldName3"
                                keyvalue = itm.UserProperties.Item("FieldName3").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                Profile = itm.Subject
                                key = "FieldName4"
                                keyvalue = itm.UserProperties.Item("FieldName4").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                Profile = itm.Subject
                                key = "FieldName5"
                                keyvalue = itm.UserProperties.Item("FieldName5").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                                Profile = itm.Subject
                                key = "FieldName6"
                                keyvalue = itm.UserProperties.Item("FieldName6").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                                Profile = itm.Subject
                                ' FieldType1 through FieldType6 complete the numbered triples. For
                                ' slot 3, for instance, the cache holds ColumnName3, FieldName3
                                ' and FieldType3 in the same section.
                                key = "FieldType1"
                                keyvalue = itm.UserProperties.Item("FieldType1").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                                Profile = itm.Subject
                                key = "FieldType2"
                                keyvalue = itm.UserProperties.Item("FieldType2").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                                Profile = itm.Subject
                                key = "FieldType3"
                                keyvalue = itm.UserProperties.Item("FieldType3").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                                Profile = itm.Subject
                                key = "FieldType4"
                                keyvalue = itm.UserProperties.Item("FieldType4").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                                Profile = itm.Subject
                                key = "FieldType5"
                                keyvalue = itm.UserProperties.Item("FieldType5").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                                Profile = itm.Subject
                                key = "FieldType6"
                                keyvalue = itm.UserProperties.Item("FieldType6").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                Profile = itm.Subject
                                ' KeyColumnName and KeyFieldName are copied from user properties
                                ' of the same names.
                                key = "KeyColumnName"
                                keyvalue = itm.UserProperties.Item("KeyColumnName").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                Profile = itm.Subject
                                key = "KeyFieldName"
                                keyvalue = itm.UserProperties.Item("KeyFieldName").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)


                                ' The cache key FolderPath is filled from the SearchFolder user
                                ' property, so the key name and the source property name differ.
                                Profile = itm.Subject
                                key = "FolderPath"
                                keyvalue = itm.UserProperties.Item("SearchFolder").Value
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                ' RestrictionClause is not a user property. The item's message
                                ' body supplies the value.
                                Profile = itm.Subject
                                key = "RestrictionClause"
                                keyvalue = itm.Body
                                Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)

                                ' Closing with olDiscard drops any in-memory change made while the
                                ' item was read.
                                itm.Close(OlInspectorClose.olDiscard)

                        End Select
                        ' This close runs for every item, including those whose record type
                        ' matched no case above, before the reference is cleared for the next
                        ' iteration.
                        itm.Close(OlInspectorClose.olDiscard)
                        itm = Nothing
                    Next
                    ' The collection reference is dropped once every item has been written; the
                    ' cache file itself needs no final save, because each key was written as it
                    ' was read.
                    SOItems = Nothing
                End If
                itm.Close(OlInspectorClose.olDiscard)
                itm = Nothing

            ' The setup cache holds one section, [SalesOutlookSetup Form], copied from a single
            ' setup item stored directly in the root folder.
            Case "SOSetup.ini"
                Dim strFind2 As String
                ' The DASL filter compares the item's message class property to
                ' IPM.Post.SalesOutlookSetup, so only posts of that exact class match.
                strFind2 = "@SQL=" & Chr(34) & "http://schemas.microsoft.com/mapi/proptag/0x001a001e" & Chr(34) & " = 'IPM.Post.SalesOutlookSetup'"
                Dim SORoot As Outlook.MAPIFolder
                ' The setup item is searched in the parent of the account profile folder, the same
                ' root the other branches use.
                SORoot = SOFolder.Parent
                SOItems = SORoot.Items.Restrict(strFind2)
                ' Items collections are 1-based, so this takes the first match. With no match,
                ' indexing raises an error that is absorbed, itm keeps its earlier value of
                ' Nothing, and the file is left unwritten.
                itm = SOItems(1)
                MyWindow.Label1.Text = "Caching SalesOutlook Setup"
                MyWindow.Label1.Refresh()
                ' The empty Then branch means a missing setup item produces no cache file and no
                ' message.
                If itm Is Nothing Then
                Else
                    ' Clearing here ensures the first error check below sees only the read and
                    ' write of "Allow all to reassign", not errors from the lookup or the label
                    ' update.
                    Err.Clear()
                    Profile = "SalesOutlookSetup Form"
                    key = "Allow all to reassign"
                    ' Each setup key follows one pattern: read the property and write it, and if
                    ' anything raised an error, write the key again with a default. A missing
                    ' property makes .Value fail; the first write is then skipped or wrong, and
                    ' the fallback overwrites it. Boolean-style keys default to "False", text keys
                    ' to "".
                    keyvalue = itm.UserProperties.Item("Allow all to reassign").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    ' Without this fallback, a setup item lacking a property would leave its key
                    ' absent from the file. With it, every listed key is always present after a
                    ' run that reaches this point.
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Allow all to reassign"
                        keyvalue = "False"
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    ' AcctDropDown1 through AcctDropDown4 are copied under the same names and
                    ' default to an empty string when unreadable.
                    Profile = "SalesOutlookSetup Form"
                    key = "AcctDropDown1"
                    keyvalue = itm.UserProperties.Item("AcctDropDown1").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "AcctDropDown1"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "AcctDropDown2"
                    keyvalue = itm.UserProperties.Item("AcctDropDown2").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "AcctDropDown2"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "AcctDropDown3"
                    keyvalue = itm.UserProperties.Item("AcctDropDown3").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "AcctDropDown3"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "AcctDropDown4"
                    keyvalue = itm.UserProperties.Item("AcctDropDown4").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "AcctDropDown4"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    ' Checkbox1 through Checkbox4 default to an empty string, not "False", even
                    ' though their names suggest flags.
                    Profile = "SalesOutlookSetup Form"
                    key = "Checkbox1"
                    keyvalue = itm.UserProperties.Item("Checkbox1").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Checkbox1"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Checkbox2"
                    keyvalue = itm.UserProperties.Item("Checkbox2").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Checkbox2"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Checkbox3"
                    keyvalue = itm.UserProperties.Item("Checkbox3").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Checkbox3"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Checkbox4"
                    keyvalue = itm.UserProperties.Item("Checkbox4").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Checkbox4"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    ' Custom1 through Custom9 follow the same read, write and empty-default
                    ' pattern, one key per property.
                    Profile = "SalesOutlookSetup Form"
                    key = "Custom1"
                    keyvalue = itm.UserProperties.Item("Custom1").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Custom1"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Custom2"
                    keyvalue = itm.UserProperties.Item("Custom2").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Custom2"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Custom3"
                    keyvalue = itm.UserProperties.Item("Custom3").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Custom3"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Custom4"
                    keyvalue = itm.UserProperties.Item("Custom4").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Custom4"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Custom5"
                    keyvalue = itm.UserProperties.Item("Custom5").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Custom5"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Custom6"
                    keyvalue = itm.UserProperties.Item("Custom6").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Custom6"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Custom7"
                    keyvalue = itm.UserProperties.Item("Custom7").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Custom7"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Custom8"
                    keyvalue = itm.UserProperties.Item("Custom8").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Custom8"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Custom9"
                    keyvalue = itm.UserProperties.Item("Custom9").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Custom9"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    ' "Do not cascade updates" and "Do not prompt to save" are treated as flags,
                    ' so an unreadable value becomes "False".
                    Profile = "SalesOutlookSetup Form"
                    key = "Do not cascade updates"
                    keyvalue = itm.UserProperties.Item("Do not cascade updates").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Do not cascade updates"
                        keyvalue = "False"
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Do not prompt to save"
                    keyvalue = itm.UserProperties.Item("Do not prompt to save").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Do not prompt to save"
                        keyvalue = "False"
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    ' Form Height and Form Width are copied as they are and default to an empty
                    ' string, so a reader must handle a blank size.
                    Profile = "SalesOutlookSetup Form"
                    key = "Form Height"
                    keyvalue = itm.UserProperties.Item("Form Height").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Form Height"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Form Width"
                    keyvalue = itm.UserProperties.Item("Form Width").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Form Width"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    ' The lbl keys from lblAccountInfo through lblZip are copied under the same
                    ' names and each defaults to an empty string.
                    Profile = "SalesOutlookSetup Form"
                    key = "lblAccountInfo"
                    keyvalue = itm.UserProperties.Item("lblAccountInfo").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "lblAccountInfo"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "lblAccountName"
                    keyvalue = itm.UserProperties.Item("lblAccountName").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "lblAccountName"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "lblAccountNumber"
                    keyvalue = itm.UserProperties.Item("lblAccountNumber").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "lblAccountNumber"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "lblAddress"
                    keyvalue = itm.UserProperties.Item("lblAddress").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "lblAddress"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "lblAssignment"
                    keyvalue = itm.UserProperties.Item("lblAssignment").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "lblAssignment"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "lblCity"
                    keyvalue = itm.UserProperties.Item("lblCity").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "lblCity"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "lblCustomFields"
                    keyvalue = itm.UserProperties.Item("lblCustomFields").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "lblCustomFields"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "lblFax"
                    keyvalue = itm.UserProperties.Item("lblFax").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "lblFax"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "lblFYE"
                    keyvalue = itm.UserProperties.Item("lblFYE").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "lblFYE"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "lblGenInfo"
                    keyvalue = itm.UserProperties.Item("lblGenInfo").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "lblGenInfo"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "lblLoadWeb"
                    keyvalue = itm.UserProperties.Item("lblLoadWeb").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "lblLoadWeb"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "lblParent"
                    keyvalue = itm.UserProperties.Item("lblParent").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "lblParent"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "lblPhone"
                    keyvalue = itm.UserProperties.Item("lblPhone").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "lblPhone"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "lblState"
                    keyvalue = itm.UserProperties.Item("lblState").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "lblState"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "lblUpdate"
                    keyvalue = itm.UserProperties.Item("lblUpdate").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "lblUpdate"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "lblZip"
                    keyvalue = itm.UserProperties.Item("lblZip").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "lblZip"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    ' Err was already cleared by every failing block above, so this clear changes
                    ' nothing when the previous key succeeded.
                    Err.Clear()
                    Profile = "SalesOutlookSetup Form"
                    key = "Only Account Manager"
                    ' "Only Account Manager" and the flags that follow it, through "Use Full Text
                    ' Index", default to "False" when unreadable.
                    keyvalue = itm.UserProperties.Item("Only Account Manager").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Only Account Manager"
                        keyvalue = "False"
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "OverideSecurity"
                    ' The key is spelled OverideSecurity here and must be read under that
                    ' spelling.
                    keyvalue = itm.UserProperties.Item("OverideSecurity").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "OverideSecurity"
                        keyvalue = "False"
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Prompt For Update"
                    keyvalue = itm.UserProperties.Item("Prompt For Update").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Prompt For Update"
                        keyvalue = "False"
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Set Team to Read Only"
                    keyvalue = itm.UserProperties.Item("Set Team to Read Only").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Set Team to Read Only"
                        keyvalue = "False"
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Show contacts"
                    keyvalue = itm.UserProperties.Item("Show contacts").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Show contacts"
                        keyvalue = "False"
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "Use Full Text Index"
                    keyvalue = itm.UserProperties.Item("Use Full Text Index").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Use Full Text Index"
                        keyvalue = "False"
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    ' Team, CurrentView, View, SelectAView and SelectAFolder are text values and
                    ' default to an empty string.
                    Profile = "SalesOutlookSetup Form"
                    key = "Team"
                    keyvalue = itm.UserProperties.Item("Team").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Team"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "CurrentView"
                    keyvalue = itm.UserProperties.Item("CurrentView").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "CurrentView"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "View"
                    keyvalue = itm.UserProperties.Item("View").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "View"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "SelectAView"
                    keyvalue = itm.UserProperties.Item("SelectAView").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "SelectAView"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    Profile = "SalesOutlookSetup Form"
                    key = "SelectAFolder"
                    keyvalue = itm.UserProperties.Item("SelectAFolder").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "SelectAFolder"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    ' LicenseKey joins two properties with a dash. If either property cannot be
                    ' read, the error triggers the fallback and the key is written empty, so it
                    ' never holds half a value.
                    Profile = "SalesOutlookSetup Form"
                    key = "LicenseKey"
                    keyvalue = itm.UserProperties.Item("License Key 1").Value & "-" & itm.UserProperties.Item("License Key 2").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "LicenseKey"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    ' The cache key is "Number Of Users", while the property read is "Number of
                    ' users"; the two differ only in capitalisation.
                    Profile = "SalesOutlookSetup Form"
                    key = "Number Of Users"
                    keyvalue = itm.UserProperties.Item("Number of users").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Number Of Users"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    ' "Account Name" is copied under the same name and defaults to an empty
                    ' string.
                    Profile = "SalesOutlookSetup Form"
                    key = "Account Name"
                    keyvalue = itm.UserProperties.Item("Account Name").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "Account Name"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    ' The key 64LicenseKey is filled from the "License Key Web1" property, so the
                    ' cache name differs from its source.
                    Profile = "SalesOutlookSetup Form"
                    key = "64LicenseKey"
                    keyvalue = itm.UserProperties.Item("License Key Web1").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "64LicenseKey"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If
                    ' LicenseKeyExpiration is filled from "License Key Web2". As with
                    ' 64LicenseKey, the cache key does not share its source property's name.
                    Profile = "SalesOutlookSetup Form"
                    key = "LicenseKeyExpiration"
                    keyvalue = itm.UserProperties.Item("License Key Web2").Value
                    Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    If Err.Number <> 0 Then
                        Err.Clear()
                        Profile = "SalesOutlookSetup Form"
                        key = "LicenseKeyExpiration"
                        keyvalue = ""
                        Results = WritePrivateProfileString(Profile, key, keyvalue, Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\" & pIniFile)
                    End If

                    ' The value 1 is OlInspectorClose.olDiscard, the same close mode the other
                    ' branches use by name.
                    itm.Close(1)
                    itm = Nothing
                End If
        End Select
        ' These references are dropped on every path out of the Select, including the views case
        ' and unrecognised file names.
        SOFolder = Nothing
        SOItems = Nothing
        itm = Nothing
    End Sub
End Module
