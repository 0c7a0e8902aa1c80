' Runs a configurable search over Outlook folders and puts the chosen result into the active Word
' document, either as inserted text or as custom document properties. The constructor reads every
' section of sosystemfolder.ini under the user's application data folder and keeps those whose
' Display in value mentions Find. For each one it fills parallel lists of column names, field
' names, folder paths and restriction clauses, where the same position in every list describes one
' search. Choosing an entry in the drop-down relabels the grid. The search button resolves the
' folder and filter for that position and fills one grid row per matching item, with the item's
' EntryID in the last cell, while a double-click reopens that item by EntryID and acts on it
' according to WhatButtonClicked.
Imports System.Text
Imports System.Collections.Specialized
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Office = Microsoft.Office.Core

Public Class SearchAnyForm

    ''' <summary>
    ''' Header texts for grid columns 0 to 5, one entry per search definition. The entry at index i
    ''' belongs to the drop-down name at index i of SearchDropDowns, and the constructor fills all
    ''' these lists together so their counts stay equal.
    ''' </summary>
    Public MyCol1Name As New ArrayList
    Public MyCol2Name As New ArrayList
    Public MyCol3Name As New ArrayList
    Public MyCol4Name As New ArrayList
    Public MyCol5Name As New ArrayList
    Public MyCol6Name As New ArrayList
    ''' <summary>
    ''' Property identifiers for the same six columns. A value containing &amp;H is read through the
    ''' MAPI proptag namespace, a value containing schemas is used as the whole property path, and
    ''' any other value is read through the string namespace.
    ''' </summary>
    Public MyCol1Field As New ArrayList
    Public MyCol2Field As New ArrayList
    Public MyCol3Field As New ArrayList
    Public MyCol4Field As New ArrayList
    Public MyCol5Field As New ArrayList
    Public MyCol6Field As New ArrayList
    ''' <summary>
    ''' Values of FieldType1 to FieldType6, one per search definition, kept in the same order as the
    ''' name lists.
    ''' </summary>
    Public MyCol1Type As New ArrayList
    Public MyCol2Type As New ArrayList
    Public MyCol3Type As New ArrayList
    Public MyCol4Type As New ArrayList
    Public MyCol5Type As New ArrayList
    Public MyCol6Type As New ArrayList
    Public MySearchString As New ArrayList
    ''' <summary>
    ''' RestrictionClause per definition. It is either a query containing SQL with a
    ''' &lt;&lt;mString&gt;&gt; placeholder, or a filter with &lt;&lt;mString&gt;&gt; and
    ''' &lt;&lt;UpperLimit&gt;&gt; placeholders that buildSearch fills.
    ''' </summary>
    Public MyRestrictClause As New ArrayList
    ''' <summary>
    ''' Folderpath per definition: backslash-separated folder names below the account profiles
    ''' folder, walked one level at a time when searching.
    ''' </summary>
    Public MyFolderID As New ArrayList
    ''' <summary>
    ''' All section names of the ini file as split by ReadSections, ending with an empty element
    ''' left by the list's closing null. It is Shared, so every instance of the form sees the last
    ''' list read.
    ''' </summary>
    Private Shared ListDropDown() As String
    ''' <summary>
    ''' Display names of the searchable sections, in the order they were added to the drop-down. It
    ''' is Shared, so it outlives a single form, and each constructor run appends to it.
    ''' </summary>
    Private Shared SearchDropDowns As New ArrayList
    ''' <summary>
    ''' Set by the Escape key handler and checked once per row in the search loop; the search button
    ''' resets it before each run.
    ''' </summary>
    Public CancelLoop As Boolean = False
    ''' <summary>
    ''' Returns the section names separated by null characters, with an extra null after the last
    ''' one; the count it returns excludes the final terminator.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="GetPrivateProfileSectionNames")> _
    Public Shared Function GetPrivateProfileSectionNames(ByVal lpszReturnBuffer As IntPtr, ByVal nSize As Int32, ByVal lpFileName As String) As Int32
    End Function
    ''' <summary>
    ''' Copies the value into the caller's preallocated string and returns the number of characters
    ''' copied, so every caller cuts off the padding with Substring(0, count).
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" (ByVal lpAppName As String, ByVal lpReturnedString As String, ByVal nSize As Long, ByVal lpName As String) As Long
    Private Declare Function GetSections Lib "kernel32.dll" Alias "GetPrivateProfileSectionNamesA" (ByVal lpszReturnBuffer As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Rows of three values per searchable section: the section name, its FindDefinition and its
    ''' Folder Name, as filled by LoadFindToolbarDropdown.
    ''' </summary>
    Public gForms2(,) As Object
    ''' <summary>
    ''' Mode chosen by the caller: Insert Account, Insert Contact or Link. Load and the double-click
    ''' handler both branch on this value.
    ''' </summary>
    Public WhatButtonClicked As String
    ''' <summary>
    ''' Builds the search definitions before the form is shown, so the drop-down and the column
    ''' headers are ready by Load.
    ''' </summary>
    Public Sub New()

        InitializeComponent()
        ' Lets the form see key presses before the focused control, which is how Escape reaches
        ' the cancel handler even while the grid or the text box has focus.
        KeyPreview = True
        ' Every ini read in this form uses this folder under the roaming application data path.
        Dim IniPath As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        Dim Lenstring As Integer = 0
        Dim st As String
        Dim posn As Integer
        Dim tString As String

        ' Length of the buffer handed to GetPrivateProfileString; a longer value is cut to fit the
        ' buffer.
        Const nSize As Integer = 4096

        Dim outApp As New Outlook.Application()
        Dim regKey As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the key and creates it when absent. A missing value then comes back
        ' as Nothing, which Convert.ToString turns into an empty string.
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\" & _
            "\Outlook\\Options\\SalesOutlook")

        Dim AccountProfileFolderID As String = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        Dim SalesOutlookStoreID As String = Convert.ToString(regKey.GetValue("SalesOutlookStoreID"))
        Dim myOlFolder As Outlook.Folder = Nothing
        Try
            ' If the lookup fails, the empty Catch leaves myOlFolder as Nothing and construction
            ' carries on.
            myOlFolder = DirectCast(outApp.GetNamespace("MAPI").GetFolderFromID(AccountProfileFolderID, SalesOutlookStoreID), Outlook.Folder)
        Catch ex As Exception
        End Try
        Dim SystemFolderID As String = Convert.ToString(regKey.GetValue("SystemFolderID"))
        regKey.Close()


        ' Must run before the loop below, because it fills the shared ListDropDown that the loop
        ' walks.
        ReadSections(IniPath & "\sosystemfolder.ini")

        Dim MyString As String

        ' Stops one short of the last element, because the split list ends with an empty string
        ' produced by the closing nulls.
        For j = 0 To UBound(ListDropDown) - 1

            ' Space(nSize) makes a 4096-character buffer for the API to write into, and posn
            ' passes its length.
            st = Space(nSize)
            posn = Len(st)


            tString = GetPrivateProfileString(ListDropDown(j), "Display in", "", st, posn, IniPath & "\sosystemfolder.ini")
            ' Keeps only sections whose Display in value contains FIND in any letter case. For
            ' example, Display in=Find,Menu passes, while Display in=Menu does not.
            If InStr(1, UCase(st.Substring(0, tString)), "FIND") > 0 Then
                SearchDropDown.Items.Add(ListDropDown(j)).ToString()
                ' Makes Account Profiles the default selection when it is among the searchable
                ' sections; SetColumns at the end of the constructor then labels the grid for it.
                If ListDropDown(j) = "Account Profiles" Then
                    SearchDropDown.Text = "Account Profiles"
                    tString = GetPrivateProfileString(ListDropDown(j), "FindDefinition", "", st, posn, IniPath & "\sosystemfolder.ini")
                    MyString = st.Substring(0, tString)
                    tString = GetPrivateProfileString(MyString, "ColumnName1", "", st, posn, IniPath & "\sosystemfolder.ini")

                End If

                ' FindDefinition names another section that holds the column layout and the filter
                ' for this search, and all the following reads come from that section.
                tString = GetPrivateProfileString(ListDropDown(j), "FindDefinition", "", st, posn, IniPath & "\sosystemfolder.ini")

                MyString = st.Substring(0, tString)
                ' From here, every list gets exactly one Add per section, which keeps the indexes
                ' of SearchDropDowns aligned with the column, folder and clause lists.
                SearchDropDowns.Add(ListDropDown(j).ToString())
                tString = GetPrivateProfileString(MyString, "ColumnName1", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol1Name.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "ColumnName2", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol2Name.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "ColumnName3", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol3Name.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "ColumnName4", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol4Name.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "ColumnName5", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol5Name.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "ColumnName6", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol6Name.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "FieldName1", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol1Field.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "FieldName2", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol2Field.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "FieldName3", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol3Field.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "FieldName4", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol4Field.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "FieldName5", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol5Field.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "FieldName6", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol6Field.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "FieldType1", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol1Type.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "FieldType2", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol2Type.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "FieldType3", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol3Type.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "FieldType4", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol4Type.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "FieldType5", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol5Type.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "FieldType6", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyCol6Type.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "Folderpath", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyFolderID.Add(st.Substring(0, tString).ToString())
                tString = GetPrivateProfileString(MyString, "RestrictionClause", "", st, posn, IniPath & "\sosystemfolder.ini")
                MyRestrictClause.Add(st.Substring(0, tString).ToString())

            End If
        Next
        Try

        Catch ex As Exception
        End Try
        ' Labels the grid for whichever entry is now in the drop-down text.
        SetColumns()

    End Sub
    ''' <summary>
    ''' Runs when the form is first shown, so WhatButtonClicked must already be set by then.
    ''' </summary>
    Private Sub SearchAnyForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim oApp As Outlook.Application
        oApp = CreateObject("Outlook.application")
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\" & _
            "\Outlook\\Options\\SalesOutlook")

        Dim AccountProfileFolderID As String = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        Dim SalesOutlookStoreID As String = Convert.ToString(regKey.GetValue("SalesOutlookStoreID"))
        regKey.Close()
        ' From here on, any failing statement, including the folder lookup below, is skipped and
        ' the handler carries on.
        On Error Resume Next

        KeyPreview = True
        ' The search type stays fixed unless the mode is Link. Insert Account keeps the Account
        ' Profiles default from the constructor, and Insert Contact switches to Contacts.
        Me.SearchDropDown.Enabled = False
        Me.lstItem.MultiSelect = False
        Dim myOlFolder As Outlook.Folder = DirectCast(oApp.GetNamespace("MAPI").GetFolderFromID(AccountProfileFolderID, SalesOutlookStoreID), Outlook.Folder)

        Select Case WhatButtonClicked
            Case "Insert Account"
            Case "Insert Contact"
                SearchDropDown.Text = "Contacts"
                ' Relabels the grid headers for the Contacts definition.
                SetColumns()
            Case "Link"
                SearchDropDown.Enabled = True
        End Select


    End Sub

    ''' <summary>
    ''' Returns the values of every key in a section, in file order, as an object array. A missing
    ''' or empty section yields a single element reading No Cache Values.
    ''' </summary>
    Public Function GetViewDef(ByVal FolderName As String)

        Dim RetStr As String, st As String
        Dim posn As Integer
        Dim tString As String
        Dim Temp
        Const nSize As Integer = 4096
        Dim ListValue() As Object
        Dim IniPath As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"

        On Error Resume Next
        RetStr = Space(nSize)
        posn = Len(RetStr)
        ' Passing vbNullString as the key makes the API return all key names of the section, each
        ' followed by a null, with a count that excludes the final terminator.
        tString = GetPrivateProfileString(FolderName, vbNullString, "", RetStr, posn, IniPath & "\sosystemfolder.ini")

        If tString > 0 Then
            ' Dropping the last character removes the null after the last key, so Split gives no
            ' trailing empty name. For keys A and B the buffer holds A, null, B, null, null with a
            ' count of 4, which leaves A, null, B.
            RetStr = RetStr.Substring(0, tString - 1)
            'pull clean string... split by null
            'First, find size of array and resize the array for the number of entries
            ' we get from the ini file
            Temp = Split(RetStr, vbNullChar)
            ReDim ListValue(UBound(Temp))

            For i = 0 To UBound(Temp)
                ' Values get a larger 8192-character buffer than the key list does.
                st = Space(8192)
                posn = Len(st)
                tString = GetPrivateProfileString(FolderName, Temp(i), "", st, posn, IniPath & "\sosystemfolder.ini")

                ListValue(i) = st.Substring(0, tString)
            Next i

        Else
            RetStr = "No Cache Values"
            ReDim ListValue(0)
            ListValue(0) = RetStr
        End If
        Return ListValue

    End Function
    ''' <summary>
    ''' Builds gForms2 from the ini file, with one row per section whose Display in value mentions
    ''' Find.
    ''' </summary>
    Friend Sub LoadFindToolbarDropdown()
        On Error Resume Next
        Dim IniPath As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"

        Dim namesLen As Long
        Dim sectionNames As String
        Dim ListValue
        Dim TempListDropdown
        Dim FormattedListDropDown
        Dim lenstring As Long
        Dim Lenstring2 As Integer
        Dim ListSection2 As String
        Dim Temp As Long

        namesLen = 4096
        sectionNames = Space$(CInt(namesLen))
        ListSection2 = Space(4096)
        ' The API writes into unmanaged memory, so the padded string is copied to an ANSI block,
        ' read back for the returned length and then freed.
        Dim namesPtr As IntPtr = Marshal.StringToHGlobalAnsi(sectionNames)
        namesLen = GetPrivateProfileSectionNames(namesPtr, CInt(namesLen), IniPath & "\sosystemfolder.ini")
        sectionNames = Marshal.PtrToStringAnsi(namesPtr, CInt(namesLen))
        Marshal.FreeHGlobal(namesPtr)

        ' Strip out the extra
        sectionNames = sectionNames.Substring(0, namesLen - 1)

        ' Assign it to the array controls.
        ListValue = Split(sectionNames, vbNullChar)
        Dim SearchSections As String
        ' The scratch array gets one row per section, which is always enough because at most one
        ' row is written per section; Temp counts the rows used.
        ReDim TempListDropdown(UBound(ListValue), 2)
        Temp = 0
        lenstring = UBound(ListValue)
        For i = 0 To lenstring
            SearchSections = Space(512)
            Lenstring2 = Len(SearchSections)
            Dim Display As String = ListValue(i)

            ListSection2 = GetPrivateProfileString(Display, "Display in", "", SearchSections, Lenstring2, IniPath & "\sosystemfolder.ini")


            ' Same case-insensitive FIND test that the constructor applies.
            If InStr(1, UCase(SearchSections.Substring(0, ListSection2)), "FIND") > 0 Then

                ListSection2 = GetPrivateProfileString(ListValue(i), "FindDefinition", "", SearchSections, Lenstring2, IniPath & "\sosystemfolder.ini")

                ' Column 0 holds the section name, column 1 its FindDefinition section and column
                ' 2 its Folder Name value.
                TempListDropdown(Temp, 0) = ListValue(i)
                TempListDropdown(Temp, 1) = SearchSections.Substring(0, ListSection2)
                ListSection2 = GetPrivateProfileString(ListValue(i), "Folder Name", "", SearchSections, Lenstring2, IniPath & "\sosystemfolder.ini")
                TempListDropdown(Temp, 2) = SearchSections.Substring(0, ListSection2)
                Temp = Temp + 1
            End If
        Next i
        ' Copies only the Temp filled rows into an array of exactly that size, so gForms2 has no
        ' blank rows. For 5 sections of which 2 match, the result is 2 rows by 3 columns.
        ReDim FormattedListDropDown(Temp - 1, 2)
        For i = 0 To Temp - 1
            FormattedListDropDown(i, 0) = TempListDropdown(i, 0)
            FormattedListDropDown(i, 1) = TempListDropdown(i, 1)
            FormattedListDropDown(i, 2) = TempListDropdown(i, 2)
        Next i
        If IsArray(FormattedListDropDown) Then
            gForms2 = FormattedListDropDown
        Else
            gForms2 = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Splits the section list of the given ini file into the shared ListDropDown and returns the
    ''' element count as a string. The count includes the trailing empty element, so 3 sections give
    ''' 4.
    ''' </summary>
    Function ReadSections(ByVal inipath As String) As String
        Dim SectNames As StringCollection = New StringCollection()
        ' The buffer starts as 4096 null characters copied to unmanaged memory, and it is freed as
        ' soon as the names have been copied back.
        Dim sr As IntPtr = Marshal.StringToHGlobalAnsi(New String(vbNullChar, 4096))
        Dim len As Integer = GetPrivateProfileSectionNames(sr, 4096, inipath)
        Dim ret As String = Marshal.PtrToStringAnsi(sr, len)
        Marshal.FreeHGlobal(sr)
        Dim sb As StringBuilder = New StringBuilder()
        Dim arr() As String
        arr = Split(ret, vbNullChar)
        ListDropDown = arr
        Return arr.Length.ToString
    End Function

    ''' <summary>
    ''' Runs the selected search: it finds the definition index, resolves the folder and the filter,
    ''' then streams each match into the grid.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchButton.Click


        Dim i As Integer = 0
        ' Refresh repaints the button at once, because the loop below holds the UI thread except
        ' at DoEvents.
        SearchButton.Text = "Searching..."
        SearchButton.Refresh()
        CancelLoop = False
        lstItem.Rows.Clear()


        ' Finds the position of the selected name; the same i then indexes every per-definition
        ' list below.
        For i = 0 To SearchDropDowns.Count - 1
            If SearchDropDown.Text = SearchDropDowns.Item(i) Then Exit For
        Next i

        Dim outApp As New Outlook.Application()


        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\" & _
            "\Outlook\\Options\\SalesOutlook")

        Dim AccountProfileFolderID As String = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        Dim SalesOutlookStoreID As String = Convert.ToString(regKey.GetValue("SalesOutlookStoreID"))
        Dim EnableDesktopSearch As String = Convert.ToString(regKey.GetValue("EnableDesktopSearch"))
        Dim SystemFolderID As String = Convert.ToString(regKey.GetValue("SystemFolderID"))
        regKey.Close()
        ' From here, any failing statement is skipped rather than ending the search. For example,
        ' if an item lacks a property, that cell assignment is skipped and the cell stays empty.
        On Error Resume Next
        Dim myOlFolder As Outlook.Folder = DirectCast(outApp.Session.GetFolderFromID(AccountProfileFolderID, SalesOutlookStoreID), Outlook.Folder)
        Dim mySystemFolder As Outlook.Folder = DirectCast(outApp.Session.GetFolderFromID(SystemFolderID, SalesOutlookStoreID), Outlook.Folder)

        Dim FindString As String = "@SQL=" & Chr(34)
        FindString = FindString & "urn:schemas:httpmail:subject" & Chr(34)
        FindString = FindString & " = 'IPM.Post.SalesOutlookSetup'"
        Dim searchFolder As Outlook.MAPIFolder
        Dim myArray() As String
        ' Walks the configured path starting from the account profiles folder. For Account
        ' Profiles\Contacts\Archive it skips the first name, then descends into Contacts and then
        ' into Archive.
        myArray = Split(MyFolderID(i), "\")
        Dim K As Integer = 0
        searchFolder = myOlFolder
        For K = 0 To UBound(myArray)
            If myArray(K) = "Account Profiles" Then
            Else
                searchFolder = searchFolder.Folders.Item(myArray(K))
            End If
        Next


        Dim MyItems As Outlook.Items = Nothing
        Dim FirstEntry As Outlook.PostItem = Nothing
        Dim RestrictClause As String = MyRestrictClause(i)
        Dim TempValue As String = Replace(RestrictClause, Chr(39), Chr(39) + Chr(39))

        ' Apostrophes are doubled so the text can sit inside a quoted literal in the SQL form of
        ' the clause.
        Dim mString As String = Replace(SearchString.Text, Chr(39), Chr(39) + Chr(39))
        mString = Trim(mString)
        ' With desktop search enabled, LIKE tests become ci_phrasematch and the % wildcards next
        ' to quotes are removed. For example, Subject LIKE '%<<mString>>%' becomes Subject
        ' ci_phrasematch '<<mString>>'.
        If EnableDesktopSearch = "1" Then
            RestrictClause = Replace(RestrictClause, "Like", "ci_phrasematch")
            RestrictClause = Replace(RestrictClause, "like", "ci_phrasematch")
            RestrictClause = Replace(RestrictClause, "LIKE", "ci_phrasematch")
            RestrictClause = Replace(RestrictClause, "'%", "'")
            RestrictClause = Replace(RestrictClause, "%'", "'")
        End If
        ' Clauses containing SQL take the escaped text directly, while any other clause goes
        ' through buildSearch, which fills both placeholders.
        If InStr(RestrictClause, "SQL") > 0 Then
            RestrictClause = Replace(RestrictClause, "<<mString>>", mString)
        End If


        If InStr(RestrictClause, "SQL") = 0 Then
            RestrictClause = buildSearch(RestrictClause, "Search", Trim(SearchString.Text))
        End If
        ' Restrict returns only the items that match the filter, and the result is enumerated once
        ' below.
        MyItems = searchFolder.Items.Restrict(RestrictClause)
        FirstEntry = Nothing
        lstItem.ClearSelection()
        Dim dt As New DataSet
        Dim RowIndex As Integer = 0
        Dim Col1 As String = Replace(MyCol1Field(i), ",", "/") 'col headers have 2 different separators
        Dim Col2 As String = Replace(MyCol2Field(i), ",", "/")
        Dim Col3 As String = Replace(MyCol3Field(i), ",", "/")
        Dim Col4 As String = Replace(MyCol4Field(i), ",", "/")
        Dim Col5 As String = Replace(MyCol5Field(i), ",", "/")
        Dim Col6 As String = Replace(MyCol6Field(i), ",", "/")

        ' Each column path starts from a namespace chosen by its field value: proptag for
        ' hexadecimal tags written with &H, and string for named properties.
        Dim cPath1 As String
        Dim cPath2 As String
        Dim cPath3 As String
        Dim cPath4 As String
        Dim cPath5 As String
        Dim cPath6 As String
        If InStr(MyCol1Field(i), "&H") > 0 Then
            cPath1 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            cPath1 = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol2Field(i), "&H") > 0 Then
            cPath2 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            cPath2 = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol3Field(i), "&H") > 0 Then
            cPath3 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            cPath3 = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol4Field(i), "&H") > 0 Then
            cPath4 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            cPath4 = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol5Field(i), "&H") > 0 Then
            cPath5 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            cPath5 = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol6Field(i), "&H") > 0 Then
            cPath6 = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            cPath6 = "http://schemas.microsoft.com/mapi/string/"
        End If
        ' The VB hexadecimal prefix &H is rewritten as 0x, the form the proptag path expects; the
        ' hex digits after it are kept as they are.
        Col1 = Trim(Replace(Col1, "&H", "0x"))
        Col2 = Trim(Replace(Col2, "&H", "0x"))
        Col3 = Trim(Replace(Col3, "&H", "0x"))
        Col4 = Trim(Replace(Col4, "&H", "0x"))
        Col5 = Trim(Replace(Col5, "&H", "0x"))
        Col6 = Trim(Replace(Col6, "&H", "0x"))
        ' A field that already contains schemas is a complete property path, so it replaces the
        ' namespace and the column suffix is emptied.
        If InStr(MyCol1Field(i), "schemas") > 0 Then
            cPath1 = MyCol1Field(i)
            Col1 = ""
        End If

        If InStr(MyCol2Field(i), "schemas") > 0 Then
            cPath2 = MyCol2Field(i)
            Col2 = ""
        End If

        If InStr(MyCol3Field(i), "schemas") > 0 Then
            cPath3 = MyCol3Field(i)
            Col3 = ""
        End If
        If InStr(MyCol4Field(i), "schemas") > 0 Then
            cPath4 = MyCol4Field(i)
            Col4 = ""
        End If
        If InStr(MyCol5Field(i), "schemas") > 0 Then
            cPath5 = MyCol5Field(i)
            Col5 = ""
        End If
        If InStr(MyCol6Field(i), "schemas") > 0 Then
            cPath6 = MyCol6Field(i)
            Col6 = ""
        End If

        ' RowIndex follows the calls to Rows.Add because the grid was cleared first, so row n
        ' holds the nth item.
        For Each foundItem In MyItems
            ' DoEvents lets an Escape key press run the KeyPress handler in the middle of the
            ' loop, which is the only way CancelLoop becomes True while a search is running.
            System.Windows.Forms.Application.DoEvents()
            lstItem.Rows.Add()
            lstItem.Rows.Item(RowIndex).Cells(0).Value = foundItem.PropertyAccessor.GetProperty(cPath1 & Col1)
            lstItem.Rows.Item(RowIndex).Cells(1).Value = foundItem.PropertyAccessor.GetProperty(cPath2 & Col2)
            lstItem.Rows.Item(RowIndex).Cells(2).Value = foundItem.PropertyAccessor.GetProperty(cPath3 & Col3)
            lstItem.Rows.Item(RowIndex).Cells(3).Value = foundItem.PropertyAccessor.GetProperty(cPath4 & Col4)
            lstItem.Rows.Item(RowIndex).Cells(4).Value = foundItem.PropertyAccessor.GetProperty(cPath5 & Col5)
            lstItem.Rows.Item(RowIndex).Cells(5).Value = foundItem.PropertyAccessor.GetProperty(cPath6 & Col6)
            ' The double-click handler uses the EntryID in column 6 to reopen the item.
            lstItem.Rows.Item(RowIndex).Cells(6).Value = foundItem.entryid

            lstItem.Refresh()
            Me.Activate()
            ' The check comes after the row is filled, so the item being shown when Escape was
            ' pressed stays in the grid.
            If CancelLoop = True Then Exit For
            RowIndex = RowIndex + 1
        Next

        SearchButton.Text = "Search"
        SearchButton.Refresh()

    End Sub
    Private Sub SearchDropDown_CausesValidationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.CausesValidationChanged

    End Sub

    Private Sub SearchDropDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.Click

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
    ''' Empties the grid and relabels its six headers from the definition that matches the drop-down
    ''' text.
    ''' </summary>
    Private Sub SetColumns()
        Dim i As New Integer
        Try
            ' The loop runs up to the size of ListDropDown, which can be larger than
            ' SearchDropDowns. If no name matches, reading past the end throws, and the empty
            ' Catch leaves the headers as they were.
            For i = 0 To UBound(ListDropDown)
                If SearchDropDown.Text = SearchDropDowns.Item(i) Then Exit For
            Next i

            lstItem.Rows.Clear()
            lstItem.Columns.Item(0).HeaderText = MyCol1Name.Item(i).ToString
            lstItem.Columns.Item(1).HeaderText = MyCol2Name.Item(i).ToString
            lstItem.Columns.Item(2).HeaderText = MyCol3Name.Item(i).ToString
            lstItem.Columns.Item(3).HeaderText = MyCol4Name.Item(i).ToString
            lstItem.Columns.Item(4).HeaderText = MyCol5Name.Item(i).ToString
            lstItem.Columns.Item(5).HeaderText = MyCol6Name.Item(i).ToString
        Catch
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Changing the search type relabels the columns and clears any earlier results.
    ''' </summary>
    Private Sub SearchDropDown_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.SelectedIndexChanged
        SetColumns()
    End Sub

    Private Sub SearchDropDown_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.SelectionChangeCommitted

    End Sub


    Private Sub SearchDropDown_ValueMemberChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.ValueMemberChanged

    End Sub
    ''' <summary>
    ''' Fills the &lt;&lt;mString&gt;&gt; and &lt;&lt;UpperLimit&gt;&gt; placeholders of a clause
    ''' without SQL. The upper limit is the search text with its last character raised by one, which
    ''' gives a range such as &gt;= 'Smith' and &lt; 'Smiti' that catches every value starting with
    ''' the text.
    ''' </summary>
    Private Function buildSearch(ByVal RestrictClause As String, ByVal pFunc As String, ByVal mString As String) As String
        On Error Resume Next
        Dim l As String = ""
        Dim sString As String
        Dim uString As String

        ' A single leading or trailing apostrophe is removed, so the user may type a quoted term.
        If InStr(mString, "'") = 1 Then
            mString = Mid(mString, 2, Len(Trim(mString)))
        End If
        If InStr(mString, "'") = Len(Trim(mString)) Then
            mString = Mid(mString, 1, Len(Trim(mString)) - 1)
        End If
        ' A last character of z or Z gets a z appended instead of being incremented, so Jaz gives
        ' the upper limit Jazz.
        If UCase(ChrW(AscW(Mid(mString, Len(mString), 1)))) = "Z" Then
            sString = ChrW(AscW(Mid(mString, Len(mString), 1))) & "z"
        Else
            ' Otherwise the code of the last character goes up by one, so Smith gives Smiti.
            If UCase(ChrW(AscW(Mid(mString, Len(mString) - 1, 1)))) = "9" Then
                sString = ChrW(AscW(Mid(mString, Len(mString), 1)) + 1)
            Else
                sString = ChrW(AscW(Mid(mString, Len(mString), 1)) + 1)
            End If
        End If
        uString = Mid(mString, 1, Len(mString) - 1) & sString
        ' Apostrophes are parked as ~ while the placeholders are filled, then turned into doubled
        ' apostrophes so quotes in the text cannot end the literal. A ~ already present in the
        ' clause also becomes ''.
        mString = Replace(mString, "'", "~")
        uString = Replace(uString, "'", "~")
        l = RestrictClause
        l = Replace(l, "<<mString>>", mString)
        l = Replace(l, "<<UpperLimit>>", uString)
        l = Replace(l, "~", "''")
        Return l
    End Function


    Private Sub SearchString_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SearchString.KeyDown
        ' Enter runs the same search as the button does.
        If e.KeyCode = Keys.Enter Then
            Button2_Click(sender, e)
        End If

    End Sub

    ''' <summary>
    ''' Reopens the item of each selected row by the EntryID in column 6.
    ''' </summary>
    Private Sub SelectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim outApp As New Outlook.Application()
        Dim item As Object
        Dim n As Integer
        n = lstItem.SelectedRows.Count
        For Each row In lstItem.SelectedRows
            item = outApp.Session.GetItemFromID(row.Cells(6).Value.ToString)
        Next
    End Sub


    ''' <summary>
    ''' Acts on the double-clicked result. It reopens the item by its EntryID, then either inserts a
    ''' text block at the Word selection or links the item to the document, depending on
    ''' WhatButtonClicked.
    ''' </summary>
    Private Sub lstItem_CellContentDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstItem.CellDoubleClick
        ' Any failing statement is skipped. For example, if a user property is missing while the
        ' block is being built, cString keeps its previous value.
        On Error Resume Next
        Dim outApp As New Outlook.Application()
        Dim wrdApp As Word.Application = Globals.ThisAddIn.Application
        Dim wrdDoc As Word.Document = wrdApp.ActiveDocument

        ' Row index -1 is the header row, which has no item behind it.
        If e.RowIndex >= 0 Then
            Dim myItem As Object = outApp.Session.GetItemFromID(lstItem.Rows.Item(e.RowIndex).Cells(6).Value.ToString)
            Dim cString As String = ""
            cString = myItem.UserProperties("QAccount").Value
            ' A blank value or a numeric zero counts as no number. QAccount of 0 falls back to
            ' AccountNumbertxt, and if that is also blank or 0 the line reads Account Number:
            ' None.
            If cString = "" OrElse (IsNumeric(cString) AndAlso CDbl(cString) = 0) Then
                cString = myItem.userproperties("AccountNumbertxt").value
                If cString = "" OrElse (IsNumeric(cString) AndAlso CDbl(cString) = 0) Then
                    cString = "Account Number: None"
                Else
                    cString = "Account Number: " & myItem.userproperties("AccountNumbertxt").value
                End If
            Else
                cString = "Account Number: " & myItem.UserProperties("QAccount").Value & ""
            End If
            Select Case WhatButtonClicked
                Case "Insert Account"

                    ' Chr(11) is a manual line break in Word, so the address lines stay in one
                    ' paragraph; the account number line built above closes the block.
                    cString = myItem.Subject + Chr(11) + myItem.UserProperties("AccountAddress1").Value + Chr(11) + _
                     myItem.UserProperties("AccountCity").Value + ", " + myItem.UserProperties("AccountState").Value + " " + _
                        myItem.UserProperties("Accountzip").Value + Chr(11) + myItem.UserProperties("AccountCountry").Value + _
                          Chr(11) + "Phone: " + myItem.UserProperties("AccountPhone").Value + Chr(11) + cString
                Case "Insert Contact"
                    ' Contact mode reads the built-in contact fields, so it expects a contact
                    ' item.
                    cString = myItem.FullName + Chr(11) + myItem.CompanyName + Chr(11) + myItem.BusinessAddressStreet + _
                     Chr(11) + myItem.BusinessAddressCity + ", " + myItem.BusinessAddressState + " " + myItem.BusinessAddressPostalCode + _
                      Chr(11) + myItem.BusinessAddressCountry + Chr(11) + "Phone: " + myItem.BusinessTelephoneNumber + Chr(11) + cString
                Case "Link"

            End Select

            If WhatButtonClicked <> "Link" Then

                ' The text goes after the current selection; then the cursor moves down and the
                ' document regains focus before the form closes.
                wrdDoc.Application.Selection.InsertAfter(cString)
                wrdDoc.Application.Selection.MoveDown()
                wrdDoc.Activate()
                Me.Hide()
                Me.Close()
                MsgBox("Information Inserted into Document", MsgBoxStyle.Information, "SalesOutlook Word")

            Else
                ' Link mode replaces the document's custom properties with the item's user
                ' properties.
                AddCustomProperties(wrdDoc.CustomDocumentProperties, myItem)
                Me.Hide()
                Me.Close()
                MsgBox("Information Associated to Document", MsgBoxStyle.Information, "SalesOutlook Word")

            End If
        End If

    End Sub
    Private Sub Label2_Click(sender As Object, e As EventArgs)
        Me.Close()
        Me.Hide()
    End Sub
    Private Sub Label4_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub Label5_Click(sender As Object, e As EventArgs)

    End Sub
    Private Sub SearchString_TextChanged(sender As Object, e As EventArgs) Handles SearchString.TextChanged

    End Sub
    Private Sub SearchAny_TextChanged(sender As Object, e As EventArgs) Handles MyBase.TextChanged
    End Sub

    ''' <summary>
    ''' Replaces every custom property of the active document with the item's user properties, then
    ''' adds Posted and DocumentType markers.
    ''' </summary>
    Private Sub AddCustomProperties(ByVal prps As Office.DocumentProperties, ByVal msg As Object)
        Dim wrdDoc As Word.Document = Globals.ThisAddIn.Application.ActiveDocument()
        Dim objMsg As Object = msg

        On Error Resume Next
        Dim objAny As Object
        Dim objCustDocuProps As Office.DocumentProperties
        Dim objDocPropItem As Office.DocumentProperty

        objCustDocuProps = wrdDoc.CustomDocumentProperties
        ' Deleting from the last index down keeps the remaining indexes valid while the collection
        ' shrinks.
        For idx As Integer = objCustDocuProps.Count To 1 Step -1
            objCustDocuProps.Item(idx).Delete()
        Next

        ' Maps each Outlook user property type to a document property type. Currency and number
        ' become float, integer and percent become number, date-time becomes date, text becomes
        ' string and yes/no becomes boolean; any other type is not copied.
        For objAny = 1 To objMsg.userproperties.count
            Select Case objMsg.userproperties(objAny).Type

                Case Outlook.OlUserPropertyType.olCurrency
                    objCustDocuProps.Add((objMsg.userproperties(objAny).Name), False, _
                    Office.MsoDocProperties.msoPropertyTypeFloat, _
                    objMsg.userproperties(objAny).Value)

                Case Outlook.OlUserPropertyType.olInteger
                    objCustDocuProps.Add((objMsg.userproperties(objAny).Name), False, _
                    Office.MsoDocProperties.msoPropertyTypeNumber, _
                    objMsg.userproperties(objAny).Value)
                Case Outlook.OlUserPropertyType.olDateTime
                    objCustDocuProps.Add((objMsg.userproperties(objAny).Name), False, _
                   Office.MsoDocProperties.msoPropertyTypeDate, _
                   objMsg.userproperties(objAny).Value)
                Case Outlook.OlUserPropertyType.olNumber
                    objCustDocuProps.Add((objMsg.userproperties(objAny).Name), False, _
                   Office.MsoDocProperties.msoPropertyTypeFloat, _
                   objMsg.userproperties(objAny).Value)
                Case Outlook.OlUserPropertyType.olPercent
                    objCustDocuProps.Add((objMsg.userproperties(objAny).Name), False, _
                   Office.MsoDocProperties.msoPropertyTypeNumber, _
                   objMsg.userproperties(objAny).Value)
                Case Outlook.OlUserPropertyType.olText
                    objCustDocuProps.Add((objMsg.userproperties(objAny).Name), False, _
                   Office.MsoDocProperties.msoPropertyTypeString, _
                   objMsg.userproperties(objAny).Value)
                Case Outlook.OlUserPropertyType.olYesNo
                    objCustDocuProps.Add((objMsg.userproperties(objAny).Name), False, _
                   Office.MsoDocProperties.msoPropertyTypeBoolean, _
                   objMsg.userproperties(objAny).Value)
            End Select
        Next

        ' Markers added after the copied properties: Posted set to False and DocumentType set to
        ' Word.
        objCustDocuProps.Add("Posted", False, Office.MsoDocProperties.msoPropertyTypeBoolean, _
        False)
        objCustDocuProps.Add("DocumentType", False, _
            Office.MsoDocProperties.msoPropertyTypeString, "Word")
        objMsg = Nothing
        objCustDocuProps = Nothing
    End Sub

    Private Sub lstItem_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles lstItem.CellContentClick

    End Sub
    ''' <summary>
    ''' Escape is character 27. Setting CancelLoop makes the search loop stop after the row it is
    ''' filling.
    ''' </summary>
    Private Sub SearchAnyForm_KeyPress(sender As Object, e As KeyPressEventArgs) Handles MyBase.KeyPress
        On Error Resume Next
        If e.KeyChar = Chr(27) Then
            CancelLoop = True
            lblCancel.Text = "Cancel"
            MsgBox("Search Canceled", MsgBoxStyle.Exclamation, "SalesOutlook")
        End If
    End Sub


End Class
