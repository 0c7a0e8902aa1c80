' Shows a search dialog that lists Outlook items in a grid, driven by the sosystemfolder.ini file
' in the user's application data folder and by folder and store IDs kept in the registry. The
' constructor loads the INI section named by the caller into parallel per-list ArrayLists: column
' headings, property specs, types, a folder path and a restriction template. It then optionally
' runs an initial restricted search. The Search button, Enter and AutoSearch each walk that folder
' path, restrict its items and fill six property columns plus the entry ID. Picking rows through
' getList either hands them to List through its shared fields or links them to the account item
' List has open, then closes with OK, while Esc sets CancelLoop to stop a running fill.
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient

''' <summary>
''' Each search routine reads the per-list ArrayLists by index, so the constructor must finish
''' loading them before any search runs.
''' </summary>
Public Class SearchAny
    ''' <summary>
    ''' Column headings for the grid, one entry per loaded list; SetColumns reads entry 0 of each
    ''' for the six header texts.
    ''' </summary>
    Public MyCol1Name As New ArrayList
    Public MyCol2Name As New ArrayList
    Public MyCol3Name As New ArrayList
    Public MyCol4Name As New ArrayList
    Public MyCol5Name As New ArrayList
    Public MyCol6Name As New ArrayList
    ''' <summary>
    ''' Property spec per column. A value containing &amp;H is a property tag read through the
    ''' proptag namespace, and one containing schemas is a complete path. Anything else is a named
    ''' property whose commas become slashes under the string namespace.
    ''' </summary>
    Public MyCol1Field As New ArrayList
    Public MyCol2Field As New ArrayList
    Public MyCol3Field As New ArrayList
    Public MyCol4Field As New ArrayList
    Public MyCol5Field As New ArrayList
    Public MyCol6Field As New ArrayList
    ''' <summary>
    ''' Field types per column, read from FieldType1 to FieldType6 together with the names and
    ''' fields so each list keeps the same index in all of them.
    ''' </summary>
    Public MyCol1Type As New ArrayList
    Public MyCol2Type As New ArrayList
    Public MyCol3Type As New ArrayList
    Public MyCol4Type As New ArrayList
    Public MyCol5Type As New ArrayList
    Public MyCol6Type As New ArrayList
    Public MySearchString As New ArrayList
    ''' <summary>
    ''' Restriction template per list from the RestrictionClause key; its &lt;&lt;mString&gt;&gt;
    ''' and &lt;&lt;UpperLimit&gt;&gt; placeholders are filled at search time.
    ''' </summary>
    Public MyRestrictClause As New ArrayList
    Public myresize As Boolean
    ''' <summary>
    ''' Holds each list's Folderpath setting, a backslash-separated path of subfolder names walked
    ''' down from the account profile folder, not an entry ID.
    ''' </summary>
    Public MyFolderID As New ArrayList
    ''' <summary>
    ''' Folder entry ID passed to the constructor; when it is not empty, the Search button searches
    ''' this folder instead of the one reached by Folderpath.
    ''' </summary>
    Public MyNewSearchFolderID As String = ""
    ''' <summary>
    ''' Section names of the INI file as split by ReadSections; it is Shared, so each new dialog
    ''' overwrites it for every instance.
    ''' </summary>
    Shared ListDropDown() As String
    ''' <summary>
    ''' Set by Esc and checked after each grid row is filled; every search routine resets it to
    ''' False before it starts.
    ''' </summary>
    Public CancelLoop As Boolean = False
    ''' <summary>
    ''' Table built by LoadFindToolbarDropdown with one row per list shown in Find, holding the list
    ''' name, its find definition and its folder name.
    ''' </summary>
    Public gForms2(,) As Object

    ''' <summary>
    ''' Takes a raw buffer so the null-separated list of names survives marshalling; callers
    ''' allocate it, read back the returned character count and free it themselves.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="GetPrivateProfileSectionNames")> _
    Public Shared Function GetPrivateProfileSectionNames(ByVal lpszReturnBuffer As IntPtr, ByVal nSize As Integer, _
       ByVal lpFileName As String) As Integer
    End Function

    ''' <summary>
    ''' ANSI call that writes into a string buffer pre-filled with spaces; the result is the count
    ''' of characters copied, which callers use to cut off the padding.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, _
    ByVal lpKeyName As String, _
    ByVal lpDefault As String, _
    ByVal lpReturnedString As String, _
    ByVal nSize As Integer, _
    ByVal lpFileName As String) As Integer


    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, _
    ByVal lpKeyName As String, _
    ByVal lpString As String, _
    ByVal lpFileName As String) As Integer

    Private Declare Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" (ByVal lpAppName As String, _
    ByVal lpReturnedString As String, _
    ByVal nSize As Long, _
    ByVal lpName As String) As Long

    Private Declare Function GetSections Lib "kernel32.dll" Alias "GetPrivateProfileSectionNamesA" _
    (ByVal lpszReturnBuffer As System.Text.StringBuilder, ByVal nSize As Integer, _
    ByVal lpFileName As String) As Integer


    ''' <summary>
    ''' The names of the lists this window loaded, at the same index as the per-list settings.
    ''' GetRestricted and AutoSearch take a list's index from it.
    ''' </summary>
    Private SearchDropDowns As New ArrayList

    Private Sub SearchAny_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Closing the form counts as a cancel for the caller; a pick (DialogResult OK) does not.
        If Me.DialogResult <> DialogResult.OK Then List.DialogCancel1 = True
    End Sub

    ''' <summary>
    ''' Handles KeyPress despite its name. Esc (character 27) stops a running fill loop. Any key
    ''' that reaches this handler, Esc or not, also sets DialogCancel1, which only getList clears
    ''' again.
    ''' </summary>
    Private Sub SearchAny_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        If e.KeyChar = Chr(27) Then
            CancelLoop = True
            MsgBox("Search Canceled", vbOKOnly, "SalesOutlook")
        End If
        List.DialogCancel1 = True

    End Sub


    ''' <summary>
    ''' Attaches to Outlook and resolves the account profile folder from the IDs stored in the
    ''' registry; errors are resumed, so a missing folder does not interrupt loading.
    ''' </summary>
    Private Sub SearchAny_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim oApp As Outlook.Application
        oApp = CreateObject("Outlook.application", "")
        Dim soRegistry As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the key or creates it if absent, so the reads below never fail on a
        ' missing key. Absent values come back as Nothing, and Convert.ToString turns them into
        ' empty strings.
        soRegistry = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")

        Dim MyNewFolderID = Convert.ToString(soRegistry.GetValue("AccountProfileFolderID"))
        Dim MyStoreID = Convert.ToString(soRegistry.GetValue("SalesOutlookStoreID"))
        soRegistry.Close()

        Dim MyFolder As Outlook.Folder


        On Error Resume Next
        MyFolder = oApp.Session.GetFolderFromID(MyNewFolderID, MyStoreID)

    End Sub

    Public Sub RefreshSearchList()

    End Sub

    ''' <summary>
    ''' MyNewFolderID and MyStoreID name the folder to check, and myrestrictionclause is an optional
    ''' restriction to run at once. SearchName becomes the window title, and SearchList is the INI
    ''' section whose settings this dialog uses. The steps run in a fixed order: section names, then
    ''' the matching section's settings, then the folder check and initial search, because
    ''' GetRestricted reads the lists filled before it.
    ''' </summary>
    Public Sub New(Optional ByVal MyNewFolderID As String = "", Optional ByVal MyStoreID As String = "", Optional ByVal myrestrictionclause As String = "", Optional ByVal SearchName As String = "", Optional ByVal SearchList As String = "", Optional ByVal myresize As Boolean = False)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Dim AppDataPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        MyNewSearchFolderID = MyNewFolderID

        Dim oApp As Outlook.Application
        oApp = New Outlook.Application

        Dim soRegistry As Microsoft.Win32.RegistryKey
        soRegistry = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")

        Dim Retval As String
        Dim buff As String
        Dim sSize1 As Integer
        Dim findString As String

        Dim MyNewFolderIDACCT = Convert.ToString(soRegistry.GetValue("AccountProfileFolderID"))
        Dim MyStoreIDACCT = Convert.ToString(soRegistry.GetValue("SalesOutlookStoreID"))

        Dim MyFolderAcct As Outlook.Folder

        Try
            MyFolderAcct = oApp.GetNamespace("MAPI").GetFolderFromID(MyNewFolderIDACCT, MyStoreIDACCT)
        Catch ex As Exception
        End Try

        Dim MySystemFolderID = Convert.ToString(soRegistry.GetValue("SystemFolderID"))
        soRegistry.Close()

        ' Fills ListDropDown, which must be done before the loop below scans it.
        ReadSections(AppDataPath & "\sosystemfolder.ini")

        ' The split section list ends with an empty entry after the final null: sections A and B
        ' give A, B and an empty string, so the loop stops one short of UBound. Only the section
        ' equal to SearchList is loaded, so each per-list ArrayList normally gets a single entry
        ' at index 0.
        For i = 0 To UBound(ListDropDown) - 1
            If ListDropDown(i) = SearchList Then
                ' The 4096 spaces give the API room to write; a value longer than the buffer comes
                ' back cut off.
                buff = Space(4096)
                sSize1 = Len(buff)
                Dim itemIndex As Integer
                ' Adds only the matching list to the dropdown, so its dropdown position matches
                ' its index in the per-list ArrayLists.
                itemIndex = SearchDropDown.Items.Add(ListDropDown(i))
                itemIndex.ToString()
                Retval = GetPrivateProfileString(ListDropDown(i), "FindDefinition", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                findString = buff.Substring(0, Retval)
                ' The settings below are read from the section named SearchList, whatever value
                ' FindDefinition holds.
                findString = SearchList
                ' SearchDropDowns gets the same name, so its index lines up with the per-list
                ' ArrayLists filled next; GetRestricted relies on this.
                SearchDropDowns.Add(ListDropDown(i).ToString())

                ' A key missing from the section reads as an empty string with Retval 0, so every
                ' list still adds one entry to each ArrayList and the indexes stay aligned.
                Retval = GetPrivateProfileString(findString, "ColumnName1", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol1Name.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(findString, "ColumnName2", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol2Name.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(findString, "ColumnName3", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol3Name.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(findString, "ColumnName4", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol4Name.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(findString, "ColumnName5", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol5Name.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(findString, "ColumnName6", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol6Name.Add(buff.Substring(0, Retval).ToString)

                Retval = GetPrivateProfileString(findString, "FieldName1", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol1Field.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(findString, "FieldName2", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol2Field.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(findString, "FieldName3", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol3Field.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(findString, "FieldName4", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol4Field.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(findString, "FieldName5", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol5Field.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(findString, "FieldName6", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol6Field.Add(buff.Substring(0, Retval).ToString)

                Retval = GetPrivateProfileString(findString, "FieldType1", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol1Type.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(findString, "FieldType2", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol2Type.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(findString, "FieldType3", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol3Type.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(findString, "FieldType4", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol4Type.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(findString, "FieldType5", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol5Type.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(findString, "FieldType6", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyCol6Type.Add(buff.Substring(0, Retval).ToString)


                ' Folderpath and RestrictionClause complete this list's entry; the search routines
                ' read both at the same index as the column settings.
                Retval = GetPrivateProfileString(findString, "Folderpath", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyFolderID.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(findString, "RestrictionClause", "", buff, sSize1, AppDataPath & "\sosystemfolder.ini")
                MyRestrictClause.Add(buff.Substring(0, Retval).ToString)

                ' This is the constructor parameter myresize, not the field of the same name; when
                ' it is True, columns size to their cell contents, ignoring headers.
                If myresize = True Then lstItem.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCellsExceptHeader

            End If
        Next i

        Try

            Dim MyFolder As Outlook.Folder
            ' If this lookup throws, the title, list selection and initial search below are all
            ' skipped and the message box is shown instead.
            MyFolder = oApp.Session.GetFolderFromID(MyNewFolderID, MyStoreID)
            Me.Text = SearchName
            SearchDropDown.Text = SearchList

            ' SearchDropDown.Text is set first because GetRestricted finds the list's index by
            ' matching that text against SearchDropDowns.
            If myrestrictionclause <> "" Then GetRestricted(myrestrictionclause)

        Catch ex As Exception
            MsgBox("Could not find the folder or list", vbOKOnly, "SalesOutlook")
        End Try

    End Sub
    ''' <summary>
    ''' Returns the values of every key in the section FolderName, in file order. Passing Nothing as
    ''' the key name returns all key names of the section, each ended by a null, and Retval - 1 drops
    ''' the last null before splitting. A missing or empty section gives the single value "No Cache
    ''' Values".
    ''' </summary>
    Public Function GetViewDef(ByVal FolderName As String)

        Dim AppDataPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        Dim keyList As String
        Dim sSize As Long
        On Error Resume Next
        keyList = Space(4096)
        sSize = Len(keyList)

        ' The key names are written into keyList; Retval counts the characters, including the null
        ' after each name.
        Dim Retval As Long = GetPrivateProfileString(FolderName, Nothing, "", keyList, sSize, AppDataPath & "\sosystemfolder.ini")

        Dim strfield As Long
        Dim fields() As String
        Dim newarr() As Object
        Dim nfield As String
        Dim nsize As Integer
        If Retval > 0 Then
            keyList = keyList.Substring(0, Retval - 1)
            fields = Split(keyList, vbNullChar)
            ' newarr gets one slot per key, so the result keeps the key list's order and length.
            ReDim newarr(UBound(fields))
            For strfield = 0 To UBound(fields)
                ' Each value gets its own 8192-character buffer, so a value longer than that comes
                ' back cut off.
                nfield = Space(8192)
                nsize = Len(nfield)
                ' keyList is reused here to hold the returned count, which Substring turns back
                ' into a number to trim the value.
                keyList = GetPrivateProfileString(FolderName, fields(strfield), "", nfield, nsize, AppDataPath & "\sosystemfolder.ini")

                newarr(strfield) = nfield.Substring(0, keyList)
            Next
        Else
            keyList = "No Cache Values"
            ReDim newarr(0)
            newarr(0) = keyList
        End If
        Return newarr
    End Function

    ''' <summary>
    ''' Builds gForms2 from every INI section whose Display in value contains FIND in any letter
    ''' case, such as Find or find,menu. Errors are resumed, so none reach the caller.
    ''' </summary>
    Friend Sub LoadFindToolbarDropdown()
        On Error Resume Next

        Dim n As Long
        Dim AppDataPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        Dim Sections As String
        Dim Items As Object
        Dim Items2 As Object
        Dim Items3 As Object
        Dim textout As String

        n = 4096
        Sections = Space(n)
        textout = Space(4096)


        ' The buffer is n nulls in unmanaged memory. After the call, n holds the count written,
        ' excluding the final terminator, and only that many characters are copied back before the
        ' memory is freed.
        Dim ptr As IntPtr = Marshal.StringToHGlobalAnsi(New String(vbNullChar, CInt(n)))
        n = GetPrivateProfileSectionNames(ptr, CInt(n), AppDataPath & "\sosystemfolder.ini")
        Sections = Marshal.PtrToStringAnsi(ptr, CInt(n))
        Marshal.FreeHGlobal(ptr)

        ' Drops the null after the last name, so A, null, B, null becomes A, null, B and the split
        ' yields no trailing empty entry.
        Sections = Sections.Substring(0, n - 1)
        Items = Split(Sections, vbNullChar)

        ' Sized for every section because the number of matches is unknown until the loop ends;
        ' only the first nLoop rows get filled.
        ReDim Items2(UBound(Items), 2)

        Dim nLoop As Long
        Dim i As Long
        Dim rtn As String
        Dim rtnsize As Integer

        nLoop = 0
        For i = 0 To UBound(Items)
            rtn = Space(512)
            rtnsize = Len(rtn)

            textout = GetPrivateProfileString(Items(i), "Display in", "", rtn, rtnsize, AppDataPath & "\sosystemfolder.ini")
            ' rtn is cut to the returned count before the FIND test, so the padding spaces are not
            ' searched.
            If InStr(1, UCase(rtn.Substring(0, textout)), "FIND") > 0 Then
                'This items appears in the Find dropdown list Load it.
                textout = GetPrivateProfileString(Items(i), "FindDefinition", "", rtn, rtnsize, AppDataPath & "\sosystemfolder.ini")

                Items2(nLoop, 0) = Items(i)
                ' Each row stores the section name, its FindDefinition and its Folder Name, in
                ' that column order.
                Items2(nLoop, 1) = rtn.Substring(0, textout)  'This value is used in the restriction
                textout = GetPrivateProfileString(Items(i), "Folder Name", "", rtn, rtnsize, AppDataPath & "\sosystemfolder.ini")
                Items2(nLoop, 2) = rtn.Substring(0, textout)
                nLoop = nLoop + 1 'This loops counts the # of items.

            End If
        Next i

        ' Items3 is the exactly sized copy: with three sections of which two match, Items2 has
        ' three rows and Items3 has two.
        ReDim Items3(nLoop - 1, 2)

        For i = 0 To nLoop - 1
            Items3(i, 0) = Items2(i, 0) 'listname
            Items3(i, 1) = Items2(i, 1) 'Find Definition
            Items3(i, 2) = Items2(i, 2) 'Foldername
        Next i

        If IsArray(Items3) = True Then
            gForms2 = Items3
        Else
            gForms2 = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Fills the shared ListDropDown with the section names of inipath and returns how many entries
    ''' the split produced, including the empty one after the final null. The function is typed
    ''' String, so the count comes back as text.
    ''' </summary>
    Function ReadSections(ByVal inipath As String) As String

        Dim s As New System.Collections.Specialized.StringCollection
        Dim ptr As IntPtr = Marshal.StringToHGlobalAnsi(New String(vbNullChar, 4096))
        ' Names beyond the 4096-character buffer in total are not returned.
        Dim length As Integer = GetPrivateProfileSectionNames(ptr, 4096, inipath)
        Dim SectionNames As String = Marshal.PtrToStringAnsi(ptr, length)
        Marshal.FreeHGlobal(ptr)

        Dim sb As New Text.StringBuilder
        ListDropDown = Split(SectionNames, vbNullChar)
        Return ListDropDown.Length
    End Function



    ''' <summary>
    ''' Runs a search with the first loaded list's settings at index 0 and the text in SearchString,
    ''' filling the grid row by row.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchButton.Click

        Dim i As Integer = 0

        SearchButton.Text = "Searching..."
        SearchButton.Refresh()
        ' Reset here so an Esc from an earlier search does not stop this one.
        CancelLoop = False

        lstItem.Rows.Clear()

        Dim oApp As Outlook.Application
        oApp = New Outlook.Application

        Dim oFolder As Outlook.MAPIFolder
        Dim soOOMFolder As Outlook.MAPIFolder

        Dim soRegistry As Microsoft.Win32.RegistryKey
        soRegistry = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")

        Dim MyNewFolderID = Convert.ToString(soRegistry.GetValue("AccountProfileFolderID"))
        Dim MyStoreID = Convert.ToString(soRegistry.GetValue("SalesOutlookStoreID"))
        Dim DesktopSearch = Convert.ToString(soRegistry.GetValue("EnableDesktopSearch"))
        Dim MySystemFolderID = Convert.ToString(soRegistry.GetValue("SystemFolderID"))

        On Error Resume Next
        Dim MyFolder As Outlook.Folder
        MyFolder = oApp.Session.GetFolderFromID(MyNewFolderID, MyStoreID)

        Dim SosystemstoreOOM As Outlook.Folder
        SosystemstoreOOM = oApp.Session.GetFolderFromID(MySystemFolderID, MyStoreID)
        soRegistry.Close()

        i = 0

        ' Walks Folderpath below the account profile folder one name at a time, skipping the
        ' Account Profiles segment because MyFolder already is that folder. For example, Account
        ' Profiles\Account Contacts ends at MyFolder.Folders(Account Contacts).
        Dim MyPath() As String = Split(MyFolderID(i), "\")
        Dim indx As Integer = 0
        oFolder = MyFolder
        For indx = 0 To UBound(MyPath)
            If MyPath(indx) = "Account Profiles" Then

            Else
                oFolder = oFolder.Folders(MyPath(indx))
            End If

        Next


        ' A folder ID passed to the constructor replaces the walked folder; it is looked up
        ' without a store ID.
        If MyNewSearchFolderID <> "" Then
            oFolder = oApp.Session.GetFolderFromID(MyNewSearchFolderID)


        End If

        Dim oContacts As Outlook.Items
        oContacts = Nothing

        Dim tString As String = MyRestrictClause(i)
        Dim rString As String = Replace(tString, "'", "''")

        ' Single quotes in the typed text are doubled before it is inserted into a SQL-style
        ' clause below.
        Dim sString As String = Replace(SearchString.Text, "'", "''")
        sString = Trim(sString)
        ' With EnableDesktopSearch set to 1, Like in any of three spellings becomes
        ' ci_phrasematch, and % wildcards next to quotes are removed. For example, like
        ' '%<<mString>>%' becomes ci_phrasematch '<<mString>>'. This rewrite runs before the
        ' search text is inserted.
        If DesktopSearch = "1" Then
            tString = Replace(tString, "Like", "ci_phrasematch")
            tString = Replace(tString, "like", "ci_phrasematch")
            tString = Replace(tString, "LIKE", "ci_phrasematch")
            tString = Replace(tString, "'%", "'")
            tString = Replace(tString, "%'", "'")
        End If
        ' A clause containing SQL gets the quote-doubled text put straight into <<mString>>. Any
        ' other clause goes through buildSearch with the raw trimmed text, and buildSearch handles
        ' quotes and <<UpperLimit>> itself.
        If InStr(tString, "SQL") > 0 Then
            tString = Replace(tString, "<<mString>>", sString)
        End If
        If InStr(tString, "SQL") = 0 Then
            tString = buildSearch(tString, "Search", Trim(SearchString.Text))
        End If

        ' Empty search text lists every item in the folder without a restriction.
        If SearchString.Text = "" Then
            oContacts = oFolder.Items
        Else
            oContacts = oFolder.Items.Restrict(tString)
        End If

        lstItem.ClearSelection()

        Dim curr As Object
        Dim mydataset As New DataSet
        Dim rws As Integer = 0


        Dim strColumn1 As String
        Dim strColumn2 As String
        Dim strColumn3 As String
        Dim strColumn4 As String
        Dim strColumn5 As String

        Dim strColumn6 As String
        ' Commas in a named-property spec become slashes to form the path under the string
        ' namespace.
        strColumn1 = Replace(MyCol1Field(i), ",", "/")
        strColumn2 = Replace(MyCol2Field(i), ",", "/")
        strColumn3 = Replace(MyCol3Field(i), ",", "/")
        strColumn4 = Replace(MyCol4Field(i), ",", "/")
        strColumn5 = Replace(MyCol5Field(i), ",", "/")
        strColumn6 = Replace(MyCol6Field(i), ",", "/")


        Dim strfield1 As String
        Dim strfield2 As String
        Dim strfield3 As String
        Dim strfield4 As String
        Dim strfield5 As String
        Dim strfield6 As String
        ' &H marks a property tag, read through the proptag namespace; any other spec is taken as
        ' a named property under the string namespace.
        If InStr(MyCol1Field(i), "&H") > 0 Then

            strfield1 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield1 = "http://schemas.microsoft.com/mapi/string/"

        End If

        If InStr(MyCol2Field(i), "&H") > 0 Then

            strfield2 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield2 = "http://schemas.microsoft.com/mapi/string/"

        End If

        If InStr(MyCol3Field(i), "&H") > 0 Then

            strfield3 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield3 = "http://schemas.microsoft.com/mapi/string/"

        End If

        If InStr(MyCol4Field(i), "&H") > 0 Then

            strfield4 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield4 = "http://schemas.microsoft.com/mapi/string/"

        End If

        If InStr(MyCol5Field(i), "&H") > 0 Then

            strfield5 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield5 = "http://schemas.microsoft.com/mapi/string/"

        End If
        If InStr(MyCol6Field(i), "&H") > 0 Then

            strfield6 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield6 = "http://schemas.microsoft.com/mapi/string/"

        End If


        ' Tags need the 0x form in the property path, so &H1234 becomes 0x1234 and is appended to
        ' the proptag prefix.
        strColumn1 = Trim(Replace(strColumn1, "&H", "0x"))
        strColumn2 = Trim(Replace(strColumn2, "&H", "0x"))
        strColumn3 = Trim(Replace(strColumn3, "&H", "0x"))
        strColumn4 = Trim(Replace(strColumn4, "&H", "0x"))
        strColumn5 = Trim(Replace(strColumn5, "&H", "0x"))
        strColumn6 = Trim(Replace(strColumn6, "&H", "0x"))

        ' A spec that already holds a full schema path is used as it is, and the column part is
        ' cleared so nothing is appended to it.
        If InStr(MyCol1Field(i), "schemas") > 0 Then
            strfield1 = MyCol1Field(i)
            strColumn1 = ""
        End If
        If InStr(MyCol2Field(i), "schemas") > 0 Then
            strfield2 = MyCol2Field(i)
            strColumn2 = ""
        End If

        If InStr(MyCol3Field(i), "schemas") > 0 Then
            strfield3 = MyCol3Field(i)
            strColumn3 = ""
        End If

        If InStr(MyCol4Field(i), "schemas") > 0 Then
            strfield4 = MyCol4Field(i)
            strColumn4 = ""
        End If

        If InStr(MyCol5Field(i), "schemas") > 0 Then
            strfield5 = MyCol5Field(i)
            strColumn5 = ""
        End If

        If InStr(MyCol6Field(i), "schemas") > 0 Then
            strfield6 = MyCol6Field(i)
            strColumn6 = ""
        End If

        'For the account contacts folder the Leads folder is searched as well
        Dim accountsearch As Boolean = False
        ' The loop runs a second time only when the searched folder is named Account Contacts. The
        ' same restriction is then applied to the Leads folder under MyFolder's parent, and those
        ' rows are appended after the first set. accountsearch prevents a third pass, and the
        ' Leads pass always restricts, even when the search text is empty.
        Do
            For Each curr In oContacts
                ' Lets pending input such as Esc be handled while rows are added; the fill loops
                ' in AutoSearch and GetRestricted do not do this.
                Application.DoEvents()

                ' The grid was cleared first, so the new row's index equals rws.
                lstItem.Rows.Add()

                ' Cells 0 to 5 take the six configured properties, and cell 6 keeps the item's
                ' entry ID, which getList passes on so the item can be fetched again.
                lstItem.Rows(rws).Cells(0).Value = (curr.PropertyAccessor.GetProperty(strfield1 & strColumn1))
                lstItem.Rows(rws).Cells(1).Value = (curr.PropertyAccessor.GetProperty(strfield2 & strColumn2))
                lstItem.Rows(rws).Cells(2).Value = (curr.PropertyAccessor.GetProperty(strfield3 & strColumn3))
                lstItem.Rows(rws).Cells(3).Value = (curr.PropertyAccessor.GetProperty(strfield4 & strColumn4))
                lstItem.Rows(rws).Cells(4).Value = (curr.PropertyAccessor.GetProperty(strfield5 & strColumn5))
                lstItem.Rows(rws).Cells(5).Value = (curr.PropertyAccessor.GetProperty(strfield6 & strColumn6))
                lstItem.Rows(rws).Cells(6).Value = curr.entryid
                lstItem.Refresh()

                Activate()
                ' A cancel leaves this item's row, already filled, in the grid.
                If CancelLoop = True Then Exit For
                rws = rws + 1
            Next
            If oFolder.Name = "Account Contacts" And Not accountsearch Then
                oContacts = MyFolder.Parent.folders("Leads").Items.Restrict(tString)
                accountsearch = True
            Else
                Exit Do
            End If


        Loop

        SearchButton.Text = "Search"
        SearchButton.Refresh()

    End Sub

    Private Sub SearchDropDown_CausesValidationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.CausesValidationChanged

    End Sub

    Private Sub SearchDropDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.Click


    End Sub

    Private Sub lstItem_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstItem.CellContentClick

    End Sub

    Private Sub SearchDropDown_DisplayMemberChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.DisplayMemberChanged

    End Sub

    Private Sub SearchDropDown_FormatInfoChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.FormatInfoChanged

    End Sub

    Private Sub SearchDropDown_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.Leave

    End Sub

    Private Sub SearchDropDown_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SearchDropDown.MouseClick

    End Sub
    ''' <summary>
    ''' Sets the six header texts from the first loaded list. If a list is empty, for example when
    ''' no section matched, the exception is caught and the headers stay as they were.
    ''' </summary>
    Private Sub SetColumns()

        Try
            lstItem.Rows.Clear()

            lstItem.Columns(0).HeaderText = MyCol1Name(0).ToString()
            lstItem.Columns(1).HeaderText = MyCol2Name(0).ToString()
            lstItem.Columns(2).HeaderText = MyCol3Name(0).ToString()
            lstItem.Columns(3).HeaderText = MyCol4Name(0).ToString()
            lstItem.Columns(4).HeaderText = MyCol5Name(0).ToString()
            lstItem.Columns(5).HeaderText = MyCol6Name(0).ToString()

        Catch

        End Try

    End Sub
    ''' <summary>
    ''' Changing the selection clears the rows and resets the headers; the per-list settings stay as
    ''' loaded.
    ''' </summary>
    Private Sub SearchDropDown_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.SelectedIndexChanged

        SetColumns()

    End Sub

    Private Sub SearchDropDown_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.SelectionChangeCommitted


    End Sub

    Private Sub SearchDropDown_ValueMemberChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.ValueMemberChanged

    End Sub
    ''' <summary>
    ''' Fills a restriction template. &lt;&lt;mString&gt;&gt; gets the search text, and
    ''' &lt;&lt;UpperLimit&gt;&gt; gets the text with its last character advanced by one code point,
    ''' so Smith gives Smiti. A last character of z or Z instead has z appended, so Liz gives Lizz.
    ''' </summary>
    Private Function buildSearch(ByVal RestrictClause As String, ByVal pFunc As String, ByVal mString As String) As String
        On Error Resume Next
        Dim ResultRestrict As String = ""
        Dim ul As String
        Dim whereCondition As String
        ' A quote at the very start is removed, and a quote is removed from the end only if it is
        ' the first one found. So 'abc' becomes abc, but a'b' keeps both quotes because its first
        ' quote is not its last character.
        If InStr(mString, "'") = 1 Then
            mString = Mid$(mString, 2, Len(Trim(mString)))
        End If
        If InStr(mString, "'") = Len(Trim(mString)) Then
            mString = Mid$(mString, 1, Len(Trim(mString)) - 1)
        End If
        If UCase(ChrW(AscW(Mid$(mString, Len(mString), 1)))) = "Z" Then
            ul = ChrW(AscW(Mid$(mString, Len(mString), 1))) + "z"
        Else
            ul = ChrW(AscW(Mid$(mString, Len(mString), 1)) + 1)
        End If
        whereCondition = Mid$(mString, 1, Len(mString) - 1) + ul

        ' Quotes are parked as ~ before the placeholders are filled, then every ~ becomes two
        ' quotes, so O'Neil becomes O''Neil. A ~ already in the template also becomes two quotes.
        mString = Replace(mString, "'", "~")
        whereCondition = Replace(whereCondition, "'", "~")

        ResultRestrict = RestrictClause
        ResultRestrict = Replace(ResultRestrict, "<<mString>>", mString)
        ResultRestrict = Replace(ResultRestrict, "<<UpperLimit>>", whereCondition)

        ResultRestrict = Replace(ResultRestrict, "~", "''")
        Return ResultRestrict
    End Function

    ''' <summary>
    ''' Enter in the search box runs the same search as the Search button.
    ''' </summary>
    Private Sub SearchString_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SearchString.KeyDown
        If e.KeyCode = Keys.Enter Then
            Button2_Click(sender, e)
        End If
    End Sub


    Private Sub SelectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        getList()


    End Sub


    ''' <summary>
    ''' Double-clicking any cell returns the current selection through getList.
    ''' </summary>
    Private Sub lstItem_CellContentDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstItem.CellDoubleClick
        getList()

    End Sub
    ''' <summary>
    ''' Packs the selected rows into an eight-column array and either hands it to List or applies it
    ''' to the open account item, then ends the dialog with OK.
    ''' </summary>
    Public Sub getList()
        On Error Resume Next

        ' Cleared first so a pick counts as a choice even if an earlier key press set it.
        List.DialogCancel1 = False

        Dim nCount As Long

        ' Array columns 0 and 1 both get grid cell 0, columns 2 to 4 get cells 1 to 3, and column
        ' 6 gets cell 5. Columns 5 and 7 both get the entry ID from cell 6, and cell 4 is not
        ' passed. With no selection the upper bound is -1, so the array has no rows and the
        ' refresh loops do nothing.
        Dim Items(lstItem.SelectedRows.Count - 1, 7) As Object

        ' List.slist1 refers to this same array, so the values filled below are visible through it
        ' even before the Case Else assignment.
        List.slist1 = Items
        For nCount = 0 To lstItem.SelectedRows.Count - 1
            Items(nCount, 0) = lstItem.SelectedRows(nCount).Cells(0).Value.ToString
            Items(nCount, 1) = lstItem.SelectedRows(nCount).Cells(0).Value.ToString ' In case this is a proposal it will have an ID of Name
            Items(nCount, 2) = lstItem.SelectedRows(nCount).Cells(1).Value.ToString
            Items(nCount, 3) = lstItem.SelectedRows(nCount).Cells(2).Value.ToString
            Items(nCount, 4) = lstItem.SelectedRows(nCount).Cells(3).Value.ToString
            Items(nCount, 5) = lstItem.SelectedRows(nCount).Cells(6).Value.ToString
            Items(nCount, 6) = lstItem.SelectedRows(nCount).Cells(5).Value.ToString
            Items(nCount, 7) = lstItem.SelectedRows(nCount).Cells(6).Value.ToString
        Next

        ' RefreshMyList chooses the action: RefreshList links the picked contacts to the open
        ' account, RefreshAccounts links the picked accounts to it, and anything else just returns
        ' the rows.
        Select Case List.RefreshMyList
            Case "RefreshList"
                refreshList(Items)
            Case "RefreshAccounts"
                refreshAccounts(Items)
            Case Else
                List.slist1 = Items
        End Select
        ' OK ends the modal loop (under Mono a Hide leaves the caller's windows disabled) and
        ' the FormClosed it raises leaves DialogCancel1 False for the caller.
        Me.DialogResult = DialogResult.OK

    End Sub
    ''' <summary>
    ''' Searches the list named SearchName with Restriction exactly as given, without inserting
    ''' search text, filling placeholders or applying the desktop search rewrite. The list's index
    ''' is its position in the dropdown, which matches its index in the per-list ArrayLists only
    ''' because both are filled in the same loop.
    ''' </summary>
    Private Sub AutoSearch(ByVal SearchName As String, ByVal SearchList As String, ByVal Restriction As String)

        Dim i As Integer = 0
        Dim itemIndex As Integer
        SearchButton.Text = "Searching..."
        SearchButton.Refresh()
        CancelLoop = False
        lstItem.Rows.Clear()
        ' If no name matches, the search stops with the grid left empty.
        For i = 0 To SearchDropDown.Items.Count - 1
            If SearchName = SearchDropDown.Items(i).ToString() Then
                Exit For
            End If
        Next
        ' When the loop ends without Exit For, i equals the item count, one past the last index,
        ' and the search stops with the grid left empty.
        If i > SearchDropDown.Items.Count - 1 Then
            SearchButton.Text = "Search"
            SearchButton.Refresh()
            Exit Sub
        End If
        Dim oApp As Outlook.Application
        oApp = New Outlook.Application

        Dim oFolder As Outlook.MAPIFolder
        Dim oSystemFolder As Outlook.MAPIFolder

        Dim soRegistry As Microsoft.Win32.RegistryKey
        soRegistry = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")

        Dim MyNewFolderID = Convert.ToString(soRegistry.GetValue("AccountProfileFolderID"))
        Dim MyStoreID = Convert.ToString(soRegistry.GetValue("SalesOutlookStoreID"))
        Dim DesktopSearch = Convert.ToString(soRegistry.GetValue("EnableDesktopSearch"))
        Dim MySystemFolderID = Convert.ToString(soRegistry.GetValue("SystemFolderID"))

        On Error Resume Next
        Dim MyFolder As Outlook.Folder
        MyFolder = oApp.Session.GetFolderFromID(MyNewFolderID, MyStoreID)

        Dim MySystemFolder As Outlook.Folder
        MySystemFolder = oApp.Session.GetFolderFromID(MySystemFolderID, MyStoreID)


        ' Walks Folderpath below the account profile folder in the same way as the Search button,
        ' skipping the Account Profiles segment.
        Dim MyPath() As String = Split(MyFolderID(i), "\")
        Dim indx As Integer = 0
        oFolder = MyFolder
        For indx = 0 To UBound(MyPath)
            If MyPath(indx) = "Account Profiles" Then

            Else
                oFolder = oFolder.Folders(MyPath(indx))
            End If

        Next


        Dim oContacts As Outlook.Items
        oContacts = Nothing

        ' The restriction is applied even when it is empty text.
        oContacts = oFolder.Items.Restrict(Restriction)

        lstItem.ClearSelection()

        Dim curr As Object
        Dim mydataset As New DataSet
        Dim rws As Integer = 0
        Dim strColumn1 As String
        Dim strColumn2 As String
        Dim strColumn3 As String
        Dim strColumn4 As String
        Dim strColumn5 As String
        Dim strColumn6 As String

        strColumn1 = Replace(MyCol1Field(i), ",", "/")
        strColumn2 = Replace(MyCol2Field(i), ",", "/")
        strColumn3 = Replace(MyCol3Field(i), ",", "/")
        strColumn4 = Replace(MyCol4Field(i), ",", "/")
        strColumn5 = Replace(MyCol5Field(i), ",", "/")
        strColumn6 = Replace(MyCol6Field(i), ",", "/")


        Dim strfield1 As String
        Dim strfield2 As String
        Dim strfield3 As String
        Dim strfield4 As String
        Dim strfield5 As String
        Dim strfield6 As String
        If InStr(MyCol1Field(i), "&H") > 0 Then

            strfield1 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield1 = "http://schemas.microsoft.com/mapi/string/"

        End If

        If InStr(MyCol2Field(i), "&H") > 0 Then

            strfield2 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield2 = "http://schemas.microsoft.com/mapi/string/"

        End If

        If InStr(MyCol3Field(i), "&H") > 0 Then

            strfield3 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield3 = "http://schemas.microsoft.com/mapi/string/"

        End If

        If InStr(MyCol4Field(i), "&H") > 0 Then

            strfield4 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield4 = "http://schemas.microsoft.com/mapi/string/"

        End If

        If InStr(MyCol5Field(i), "&H") > 0 Then

            strfield5 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield5 = "http://schemas.microsoft.com/mapi/string/"

        End If
        If InStr(MyCol6Field(i), "&H") > 0 Then

            strfield6 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield6 = "http://schemas.microsoft.com/mapi/string/"

        End If


        ' Here every spec gets a namespace prefix, with no check for a spec that already holds a
        ' full schema path.
        strColumn1 = Trim(Replace(strColumn1, "&H", "0x"))
        strColumn2 = Trim(Replace(strColumn2, "&H", "0x"))
        strColumn3 = Trim(Replace(strColumn3, "&H", "0x"))
        strColumn4 = Trim(Replace(strColumn4, "&H", "0x"))
        strColumn5 = Trim(Replace(strColumn5, "&H", "0x"))
        strColumn6 = Trim(Replace(strColumn6, "&H", "0x"))

        For Each curr In oContacts

            lstItem.Rows.Add()

            lstItem.Rows(rws).Cells(0).Value = (curr.PropertyAccessor.GetProperty(strfield1 & strColumn1))
            lstItem.Rows(rws).Cells(1).Value = (curr.PropertyAccessor.GetProperty(strfield2 & strColumn2))
            lstItem.Rows(rws).Cells(2).Value = (curr.PropertyAccessor.GetProperty(strfield3 & strColumn3))
            lstItem.Rows(rws).Cells(3).Value = (curr.PropertyAccessor.GetProperty(strfield4 & strColumn4))
            lstItem.Rows(rws).Cells(4).Value = (curr.PropertyAccessor.GetProperty(strfield5 & strColumn5))
            lstItem.Rows(rws).Cells(5).Value = (curr.PropertyAccessor.GetProperty(strfield6 & strColumn6))
            lstItem.Rows(rws).Cells(6).Value = curr.entryid
            lstItem.Refresh()

            Activate()
            If CancelLoop = True Then Exit For
            rws = rws + 1
        Next
        SearchButton.Text = "Search"
        SearchButton.Refresh()
    End Sub
    ''' <summary>
    ''' Runs the constructor's initial restriction for the list currently shown in SearchDropDown,
    ''' using the typed search text for the placeholders.
    ''' </summary>
    Private Sub GetRestricted(ByVal restrictions As String)

        Dim i As Integer = 0

        SearchButton.Text = "Searching..."
        SearchButton.Refresh()
        CancelLoop = False

        lstItem.Rows.Clear()

        ' The constructor sets SearchDropDown.Text to the loaded list just before calling, so the
        ' match is normally found at index 0.
        For i = 0 To UBound(ListDropDown)

            If SearchDropDown.Text = SearchDropDowns(i) Then
                Exit For
            End If
        Next
        Dim oApp As Outlook.Application
        oApp = New Outlook.Application

        Dim oFolder As Outlook.MAPIFolder
        Dim oSystemFolder As Outlook.MAPIFolder

        Dim soRegistry As Microsoft.Win32.RegistryKey
        soRegistry = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")

        Dim MyNewFolderID = Convert.ToString(soRegistry.GetValue("AccountProfileFolderID"))
        Dim MyStoreID = Convert.ToString(soRegistry.GetValue("SalesOutlookStoreID"))
        Dim DesktopSearch = Convert.ToString(soRegistry.GetValue("EnableDesktopSearch"))
        Dim MySystemFolderID = Convert.ToString(soRegistry.GetValue("SystemFolderID"))
        soRegistry.Close()

        On Error Resume Next
        Dim MyFolder As Outlook.Folder
        MyFolder = oApp.Session.GetFolderFromID(MyNewFolderID, MyStoreID)

        Dim MySystemFolder As Outlook.Folder
        MySystemFolder = oApp.Session.GetFolderFromID(MySystemFolderID, MyStoreID)

        Dim MyPath() As String = Split(MyFolderID(i), "\")
        Dim indx As Integer = 0
        oFolder = MyFolder
        For indx = 0 To UBound(MyPath)
            If MyPath(indx) = "Account Profiles" Then

            Else
                oFolder = oFolder.Folders(MyPath(indx))
            End If

        Next


        Dim oContacts As Outlook.Items
        oContacts = Nothing

        Dim tString As String = restrictions
        Dim rString As String = Replace(tString, "'", "''")

        Dim sString As String = Replace(SearchString.Text, "'", "''")
        sString = Trim(sString)
        ' Here the text is inserted before the desktop search rewrite, so that rewrite also
        ' applies to the inserted text. buildSearch receives the text with its quotes already
        ' doubled.
        If InStr(tString, "SQL") > 0 Then
            tString = Replace(tString, "<<mString>>", sString)
        End If
        If DesktopSearch = "1" Then
            tString = Replace(tString, "Like", "ci_phrasematch")
            tString = Replace(tString, "like", "ci_phrasematch")
            tString = Replace(tString, "LIKE", "ci_phrasematch")
            tString = Replace(tString, "'%", "'")
            tString = Replace(tString, "%'", "'")
        End If
        If InStr(tString, "SQL") = 0 Then
            tString = buildSearch(tString, "Search", sString)
        End If
        ' Unlike the Search button, this restricts even when the search text is empty.
        oContacts = oFolder.Items.Restrict(tString)

        lstItem.ClearSelection()

        Dim curr As Object
        Dim mydataset As New DataSet
        Dim rws As Integer = 0
        Dim strColumn1 As String
        Dim strColumn2 As String
        Dim strColumn3 As String
        Dim strColumn4 As String
        Dim strColumn5 As String
        Dim strColumn6 As String

        strColumn1 = Replace(MyCol1Field(i), ",", "/")
        strColumn2 = Replace(MyCol2Field(i), ",", "/")
        strColumn3 = Replace(MyCol3Field(i), ",", "/")
        strColumn4 = Replace(MyCol4Field(i), ",", "/")
        strColumn5 = Replace(MyCol5Field(i), ",", "/")
        strColumn6 = Replace(MyCol6Field(i), ",", "/")


        Dim strfield1 As String
        Dim strfield2 As String
        Dim strfield3 As String
        Dim strfield4 As String
        Dim strfield5 As String
        Dim strfield6 As String
        If InStr(MyCol1Field(i), "&H") > 0 Then

            strfield1 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield1 = "http://schemas.microsoft.com/mapi/string/"

        End If

        If InStr(MyCol2Field(i), "&H") > 0 Then

            strfield2 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield2 = "http://schemas.microsoft.com/mapi/string/"

        End If

        If InStr(MyCol3Field(i), "&H") > 0 Then

            strfield3 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield3 = "http://schemas.microsoft.com/mapi/string/"

        End If

        If InStr(MyCol4Field(i), "&H") > 0 Then

            strfield4 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield4 = "http://schemas.microsoft.com/mapi/string/"

        End If

        If InStr(MyCol5Field(i), "&H") > 0 Then

            strfield5 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield5 = "http://schemas.microsoft.com/mapi/string/"

        End If
        If InStr(MyCol6Field(i), "&H") > 0 Then

            strfield6 = "http://schemas.microsoft.com/mapi/proptag/"

        Else
            strfield6 = "http://schemas.microsoft.com/mapi/string/"

        End If


        strColumn1 = Trim(Replace(strColumn1, "&H", "0x"))
        strColumn2 = Trim(Replace(strColumn2, "&H", "0x"))
        strColumn3 = Trim(Replace(strColumn3, "&H", "0x"))
        strColumn4 = Trim(Replace(strColumn4, "&H", "0x"))
        strColumn5 = Trim(Replace(strColumn5, "&H", "0x"))
        strColumn6 = Trim(Replace(strColumn6, "&H", "0x"))

        If InStr(MyCol1Field(i), "schemas") > 0 Then
            strfield1 = MyCol1Field(i)
            strColumn1 = ""
        End If
        If InStr(MyCol2Field(i), "schemas") > 0 Then
            strfield2 = MyCol2Field(i)
            strColumn2 = ""
        End If
        If InStr(MyCol3Field(i), "schemas") > 0 Then
            strfield3 = MyCol3Field(i)
            strColumn3 = ""
        End If
        If InStr(MyCol4Field(i), "schemas") > 0 Then
            strfield4 = MyCol4Field(i)
            strColumn4 = ""
        End If
        If InStr(MyCol5Field(i), "schemas") > 0 Then
            strfield5 = MyCol5Field(i)
            strColumn5 = ""
        End If
        If InStr(MyCol6Field(i), "schemas") > 0 Then
            strfield6 = MyCol6Field(i)
            strColumn6 = ""
        End If

        For Each curr In oContacts

            lstItem.Rows.Add()

            lstItem.Rows(rws).Cells(0).Value = (curr.PropertyAccessor.GetProperty(strfield1 & strColumn1))
            lstItem.Rows(rws).Cells(1).Value = (curr.PropertyAccessor.GetProperty(strfield2 & strColumn2))
            lstItem.Rows(rws).Cells(2).Value = (curr.PropertyAccessor.GetProperty(strfield3 & strColumn3))
            lstItem.Rows(rws).Cells(3).Value = (curr.PropertyAccessor.GetProperty(strfield4 & strColumn4))
            lstItem.Rows(rws).Cells(4).Value = (curr.PropertyAccessor.GetProperty(strfield5 & strColumn5))
            lstItem.Rows(rws).Cells(5).Value = (curr.PropertyAccessor.GetProperty(strfield6 & strColumn6))
            lstItem.Rows(rws).Cells(6).Value = curr.entryid
            lstItem.Refresh()

            Activate()
            If CancelLoop = True Then Exit For
            rws = rws + 1
        Next
        SearchButton.Text = "Search"
        SearchButton.Refresh()

    End Sub

    ''' <summary>
    ''' Sets each picked item's Account LocationID and Account Parent from the AccountID and Account
    ''' Name of the item that List.messageidShared names, saving each one. Entry IDs come from
    ''' column 7 of the array built by getList, and errors on any item are resumed.
    ''' </summary>
    Public Function refreshAccounts(ByVal parray)

        Dim i As Integer

        Dim oApp As Outlook.Application
        oApp = New Outlook.Application

        Dim soRegistry As Microsoft.Win32.RegistryKey
        soRegistry = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")

        Dim MyNewFolderID = Convert.ToString(soRegistry.GetValue("AccountProfileFolderID"))
        Dim MyStoreID = Convert.ToString(soRegistry.GetValue("SalesOutlookStoreID"))
        Dim DesktopSearch = Convert.ToString(soRegistry.GetValue("EnableDesktopSearch"))
        Dim MySystemFolderID = Convert.ToString(soRegistry.GetValue("SystemFolderID"))
        soRegistry.Close()
        On Error Resume Next
        Dim MyFolder As Outlook.Folder
        MyFolder = oApp.Session.GetFolderFromID(MyNewFolderID, MyStoreID)

        i = 0

        Dim openAccount As Outlook.PostItem

        Dim MoveToFolder As Outlook.MAPIFolder
        ' The open account item is fetched once and read for every picked row.
        openAccount = oApp.Session.GetItemFromID(List.messageidShared, MyStoreID)

        For i = 0 To UBound(parray)


            Dim oContact As Outlook.PostItem


            'get the account record
            oContact = oApp.Session.GetItemFromID(parray(i, 7), MyStoreID)
            oContact.UserProperties("Account LocationID").Value = openAccount.UserProperties("AccountID").Value
            oContact.UserProperties("Account Parent").Value = openAccount.UserProperties("Account Name").Value
            oContact.Save()


        Next


    End Function
    ''' <summary>
    ''' Attaches picked contacts to the open account item. A contact that is already an Account
    ''' Contact is updated in place. Any other contact is copied, and the copy is given that message
    ''' class, moved into Account Contacts under the account profile folder, and stamped with the
    ''' account fields and a new ContactID; the original stays where it was.
    ''' </summary>
    Public Function refreshList(ByVal parray)
        Dim i As Integer

        Dim oApp As Outlook.Application
        oApp = New Outlook.Application

        Dim soRegistry As Microsoft.Win32.RegistryKey
        soRegistry = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")

        Dim MyNewFolderID = Convert.ToString(soRegistry.GetValue("AccountProfileFolderID"))
        Dim MyStoreID = Convert.ToString(soRegistry.GetValue("SalesOutlookStoreID"))
        Dim DesktopSearch = Convert.ToString(soRegistry.GetValue("EnableDesktopSearch"))
        Dim MySystemFolderID = Convert.ToString(soRegistry.GetValue("SystemFolderID"))
        soRegistry.Close()
        On Error Resume Next
        Dim MyFolder As Outlook.Folder
        Dim MyContactsFolder As Outlook.Folder
        MyFolder = oApp.Session.GetFolderFromID(MyNewFolderID, MyStoreID)
        ' Account Contacts is looked up once, before the loop, as the target folder for every
        ' converted copy.
        MyContactsFolder = DirectCast(MyFolder.Folders("Account Contacts"), Outlook.Folder)
        i = 0

        Dim openAccount As Outlook.PostItem

        Dim MoveToFolder As Outlook.MAPIFolder
        openAccount = oApp.Session.GetItemFromID(List.messageidShared, MyStoreID)

        For i = 0 To UBound(parray)

            Dim oContact As Outlook.ContactItem


            'get the contact record
            oContact = oApp.Session.GetItemFromID(parray(i, 7), List.my_FolderID)
            If oContact.MessageClass = "IPM.Contact.Account Contact" Then
                oContact.UserProperties("AccountID").Value = openAccount.UserProperties("AccountID").Value
                oContact.UserProperties("Account Name").Value = openAccount.UserProperties("Account Name").Value
                oContact.CompanyName = openAccount.UserProperties("Account Name").Value
                oContact.Save()
            Else

                Dim copyOContact As Outlook.ContactItem = oContact.Copy

                ' The message class is set and saved on the copy only, so the original contact
                ' keeps its own class.
                copyOContact.MessageClass = "IPM.Contact.Account Contact"
                copyOContact.Save()

                Dim MoveContact As Outlook.ContactItem = Nothing
                ' Move returns the item now in the target folder; the fields below are set on that
                ' returned item, not on the copy.
                MoveContact = copyOContact.Move(MyContactsFolder)



                If MoveContact Is Nothing Then copyOContact.Delete()

                MoveContact.UserProperties("Account Name").Value = openAccount.UserProperties("Account Name").Value
                MoveContact.UserProperties("AccountID").Value = openAccount.UserProperties("AccountID").Value
                MoveContact.CompanyName = openAccount.UserProperties("Account Name").Value

                ' Each moved contact gets a fresh GUID as its ContactID, while contacts updated in
                ' place keep theirs.
                MoveContact.UserProperties("ContactID").Value = Guid.NewGuid()
                MoveContact.Save()
            End If
        Next


    End Function

    ''' <summary>
    ''' Button1 returns the selection the same way a double-click does.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        getList()


    End Sub

End Class
