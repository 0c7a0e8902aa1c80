' A Windows Forms search dialog reads find definitions from sosystemfolder.ini in the user's
' APPDATA\SalesOutlook folder and runs an Outlook Items.Restrict search in a folder under the
' Account Profiles folder. The constructor calls ReadSections to get every section name. For each
' section whose "Display in" value contains FIND, it appends one entry at the same index to
' SearchDropDowns and to the parallel column, folder and restriction lists, so a single index ix
' selects a whole definition later. The search handler finds ix from the dropdown text, walks the
' folder path, builds the restriction and fills the grid with six configured properties plus the
' EntryID in column 6. The click, double-click and Select handlers read that EntryID back to
' reopen the item, or to write a hyperlink or custom document properties into the active Excel
' workbook.
Option Strict Off
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports Microsoft.Win32
Public Class SearchAnyForm
    ''' <summary>
    ''' Takes an unmanaged buffer that the API fills with section names separated by null
    ''' characters, followed by one extra null; the return value counts the characters copied, not
    ''' counting the final null.
    ''' </summary>
    <DllImport("kernel32.dll")> _
    Public Shared Function GetPrivateProfileSectionNames(ByVal lpszReturnBuffer As IntPtr, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    End Function
    ''' <summary>
    ''' ANSI import that writes into a String buffer pre-filled with spaces; the returned count is
    ''' used everywhere as the Substring length, so the unused padding is dropped.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" (ByVal lpAppName As String, ByVal lpReturnedString As String, ByVal nSize As Long, ByVal lpName As String) As Long
    Private Declare Function GetSections Lib "kernel32.dll" Alias "GetPrivateProfileSectionNamesA" (ByVal lpszReturnBuffer As System.Text.StringBuilder, ByVal nSize As Int32, ByVal lpFileName As String) As Int32
    ''' <summary>
    ''' Dropdown entry names, in the same order as the MyCol, MyFolderID and MyRestrictClause lists.
    ''' Being Shared, it persists across form instances, while those lists belong to each instance.
    ''' </summary>
    Private Shared SearchDropDowns As New ArrayList
    ''' <summary>
    ''' Every section name from ReadSections, including the empty string that the split leaves after
    ''' the terminating null.
    ''' </summary>
    Private Shared ListDropDown() As String
    ''' <summary>
    ''' Header text for grid columns 1 to 6, one element per dropdown entry, read from ColumnName1
    ''' to ColumnName6 of the entry's FindDefinition section.
    ''' </summary>
    Public MyCol1Name As New ArrayList
    Public MyCol2Name As New ArrayList
    Public MyCol3Name As New ArrayList
    Public MyCol4Name As New ArrayList
    Public MyCol5Name As New ArrayList
    Public MyCol6Name As New ArrayList
    ''' <summary>
    ''' Property identifiers for the six columns, from FieldName1 to FieldName6; a value containing
    ''' "&amp;H" is treated as a hex property tag by the search handler.
    ''' </summary>
    Public MyCol1Field As New ArrayList
    Public MyCol2Field As New ArrayList
    Public MyCol3Field As New ArrayList
    Public MyCol4Field As New ArrayList
    Public MyCol5Field As New ArrayList
    Public MyCol6Field As New ArrayList
    ''' <summary>
    ''' Values of FieldType1 to FieldType6 from the definition section, kept per entry at the same
    ''' index as the names and fields.
    ''' </summary>
    Public MyCol1Type As New ArrayList
    Public MyCol2Type As New ArrayList
    Public MyCol3Type As New ArrayList
    Public MyCol4Type As New ArrayList
    Public MyCol5Type As New ArrayList
    Public MyCol6Type As New ArrayList
    Public MySearchString As New ArrayList
    ''' <summary>
    ''' Restriction templates from RestrictionClause; they may hold the placeholders
    ''' &lt;&lt;mString&gt;&gt; and &lt;&lt;UpperLimit&gt;&gt; that the search handler fills in.
    ''' </summary>
    Public MyRestrictClause As New ArrayList
    ''' <summary>
    ''' Folderpath values: backslash-separated folder names that the search walks down from the
    ''' Account Profiles folder.
    ''' </summary>
    Public MyFolderID As New ArrayList
    ''' <summary>
    ''' Set by the Escape key in the KeyPress handler, cleared at the start of each search and
    ''' checked after each grid row is filled.
    ''' </summary>
    Public CancelLoop As Boolean = False
    ''' <summary>
    ''' Filled by LoadFindToolbarDropdown with one row per FIND section and three columns: section
    ''' name, FindDefinition and Folder Name.
    ''' </summary>
    Public gForms2(,) As Object
    Public Sub New()
        InitializeComponent()

        Dim myoutlook As Outlook.Application
        Dim myfolder As Outlook.MAPIFolder
        ' All ini reads in this class use sosystemfolder.ini inside this folder.
        Dim sPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        myoutlook = New Outlook.Application
        Dim returnvalue, mySection, myfieldname, fieldvalue As String, nSize As Integer
        Dim sSearchStringMessage As String
        Dim lCount As Integer = 0
        Dim i As Integer
        'In this procedure we will loop through the DropDowns arrary in the ini file and load the Search dropdowns with the active ones

        'New Code to make it easier to add more columns to a dropdown
        Dim mykey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        ' CreateSubKey opens the key, or creates it when absent; a missing value comes back as
        ' Nothing and Convert.ToString turns it into an empty string.
        Dim AccountProfilesFolderID As String = Convert.ToString(mykey.GetValue("AccountProfileFolderID"))
        Dim SalesOutlookStoreID As String = Convert.ToString(mykey.GetValue("SalesOutlookStoreID"))
        Dim AcctProfilesFolder As Outlook.Folder = Nothing
        ' A failed folder lookup is swallowed and AcctProfilesFolder stays Nothing; nothing later
        ' in the constructor reads it.
        Try
            AcctProfilesFolder = myoutlook.GetNamespace("MAPI").GetFolderFromID(AccountProfilesFolderID, SalesOutlookStoreID)
        Catch ex As Exception
        End Try
        Dim SystemFolderID As String = Convert.ToString(mykey.GetValue("SystemFolderID"))
        mykey.Close()
        ' Must run before the loop, because ReadSections is what fills ListDropDown.
        ReadSections(sPath & "\sosystemfolder.ini")
        ' The bound stops one short of UBound so the empty last element is skipped. For a file
        ' with sections A and B, the split gives A, B and "", and i runs 0 to 1.
        For i = 0 To UBound(ListDropDown) - 1
            ' One 4096-character buffer is reused for every read below; each result is cut to the
            ' returned length, so leftover characters from an earlier, longer value are never
            ' kept.
            fieldvalue = Space(4096)
            nSize = Len(fieldvalue)
            returnvalue = GetPrivateProfileString(ListDropDown(i), "Display in", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
            ' Upper-cased substring test, so a value such as "Toolbar, Find" qualifies; an absent
            ' key returns 0 and yields an empty string, which fails the test.
            If InStr(1, UCase(fieldvalue.Substring(0, returnvalue)), "FIND") > 0 Then
                SearchDropDown.Items.Add(ListDropDown(i)).ToString()
                ' Preselects the Account Profiles entry so that the SetColumns call at the end
                ' labels the grid for it.
                If ListDropDown(i) = "Account Profiles" Then
                    SearchDropDown.Text = "Account Profiles"
                    returnvalue = GetPrivateProfileString(ListDropDown(i), "FindDefinition", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                    mySection = fieldvalue.Substring(0, returnvalue)
                    returnvalue = GetPrivateProfileString(mySection, "ColumnName1", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                End If
                ' FindDefinition names a second section, which holds the column names, fields,
                ' folder path and restriction for this entry.
                returnvalue = GetPrivateProfileString(ListDropDown(i), "FindDefinition", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                mySection = fieldvalue.Substring(0, returnvalue)
                ' Added in the same pass as the list entries below, so its index matches theirs.
                SearchDropDowns.Add(ListDropDown(i).ToString())
                returnvalue = GetPrivateProfileString(mySection, "ColumnName1", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                ' A missing key returns 0, so an empty string is still added and the lists stay
                ' the same length.
                Me.MyCol1Name.Add(fieldvalue.Substring(0, returnvalue).ToString)
                returnvalue = GetPrivateProfileString(mySection, "ColumnName2", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol2Name.Add(fieldvalue.Substring(0, returnvalue).ToString)
                returnvalue = GetPrivateProfileString(mySection, "ColumnName3", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol3Name.Add(fieldvalue.Substring(0, returnvalue).ToString)
                returnvalue = GetPrivateProfileString(mySection, "ColumnName4", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol4Name.Add(fieldvalue.Substring(0, returnvalue).ToString)
                returnvalue = GetPrivateProfileString(mySection, "ColumnName5", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol5Name.Add(fieldvalue.Substring(0, returnvalue).ToString)
                returnvalue = GetPrivateProfileString(mySection, "ColumnName6", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol6Name.Add(fieldvalue.Substring(0, returnvalue).ToString)

                returnvalue = GetPrivateProfileString(mySection, "FieldName1", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol1Field.Add(fieldvalue.Substring(0, returnvalue).ToString)
                returnvalue = GetPrivateProfileString(mySection, "FieldName2", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol2Field.Add(fieldvalue.Substring(0, returnvalue).ToString)
                returnvalue = GetPrivateProfileString(mySection, "FieldName3", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol3Field.Add(fieldvalue.Substring(0, returnvalue).ToString)
                returnvalue = GetPrivateProfileString(mySection, "FieldName4", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol4Field.Add(fieldvalue.Substring(0, returnvalue).ToString)
                returnvalue = GetPrivateProfileString(mySection, "FieldName5", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol5Field.Add(fieldvalue.Substring(0, returnvalue).ToString)
                returnvalue = GetPrivateProfileString(mySection, "FieldName6", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol6Field.Add(fieldvalue.Substring(0, returnvalue).ToString)

                returnvalue = GetPrivateProfileString(mySection, "FieldType1", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol1Type.Add(fieldvalue.Substring(0, returnvalue).ToString)
                returnvalue = GetPrivateProfileString(mySection, "FieldType2", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol2Type.Add(fieldvalue.Substring(0, returnvalue).ToString)
                returnvalue = GetPrivateProfileString(mySection, "FieldType3", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol3Type.Add(fieldvalue.Substring(0, returnvalue).ToString)
                returnvalue = GetPrivateProfileString(mySection, "FieldType4", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol4Type.Add(fieldvalue.Substring(0, returnvalue).ToString)
                returnvalue = GetPrivateProfileString(mySection, "FieldType5", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol5Type.Add(fieldvalue.Substring(0, returnvalue).ToString)
                returnvalue = GetPrivateProfileString(mySection, "FieldType6", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyCol6Type.Add(fieldvalue.Substring(0, returnvalue).ToString)

                returnvalue = GetPrivateProfileString(mySection, "Folderpath", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyFolderID.Add(fieldvalue.Substring(0, returnvalue).ToString)
                returnvalue = GetPrivateProfileString(mySection, "RestrictionClause", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                Me.MyRestrictClause.Add(fieldvalue.Substring(0, returnvalue).ToString)
            End If
        Next
        Try
        Catch ex As Exception
        End Try
        ' Runs after the lists and the dropdown text are set, because it indexes the lists by the
        ' selected entry.
        SetColumns()
    End Sub
    Private Sub SearchAnyForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim myoutlook As Outlook.Application = CreateObject("Outlook.application")
        Dim mykey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim AccountProfilesFolderID As String = Convert.ToString(mykey.GetValue("AccountProfileFolderID"))
        Dim SalesOutlookStoreID As String = Convert.ToString(mykey.GetValue("SalesOutlookStoreID"))
        mykey.Close()
        ' KeyPreview lets the form's KeyPress handler see Escape even while focus is in the search
        ' box or grid.
        Me.KeyPreview = True

        ' From here, a failing statement is skipped rather than raised, so an unreachable folder
        ' leaves the form open.
        On Error Resume Next

        Dim myfolder As Outlook.Folder = myoutlook.GetNamespace("MAPI").GetFolderFromID(AccountProfilesFolderID, SalesOutlookStoreID)

    End Sub
    ''' <summary>
    ''' Returns an Object array holding the values of every key in section FolderName, in key order,
    ''' or the single element "No Cache Values" when the section is absent or has no keys.
    ''' </summary>
    Public Function GetViewDef(ByVal FolderName As String)
        Dim fieldvalue As String, nSize As Long, returnvalue As Long
        Dim sSection() As Object, sAllSections() As String, mSection As Long
        Dim sPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        On Error Resume Next
        fieldvalue = Space(4096)
        nSize = Len(fieldvalue)
        ' Passing vbNullString as the key name makes the API return all key names in the section,
        ' separated by null characters and followed by an extra null.
        returnvalue = GetPrivateProfileString(FolderName, vbNullString, "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
        If returnvalue > 0 Then
            ' Dropping the last character removes the trailing separator. For keys A and B the
            ' buffer reads "A\0B\0" with a count of 4; cutting it to "A\0B" splits cleanly into A
            ' and B.
            fieldvalue = fieldvalue.Substring(0, returnvalue - 1)
            sAllSections = Split(fieldvalue, vbNullChar)
            ReDim sSection(UBound(sAllSections))
            For mSection = 0 To UBound(sAllSections)
                ' Values get a larger 8192-character buffer than the key list; a longer value is
                ' cut off by the API at the buffer size.
                nSize = 8192
                fieldvalue = Space(nSize)
                nSize = Len(fieldvalue)
                returnvalue = GetPrivateProfileString(FolderName, sAllSections(mSection), "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                sSection(mSection) = fieldvalue.Substring(0, returnvalue)
            Next
        Else
            fieldvalue = "No Cache Values"
            ReDim sSection(0)
            sSection(0) = fieldvalue
        End If

        Return sSection
    End Function

    ''' <summary>
    ''' Scans every ini section and stores those whose "Display in" contains FIND, together with
    ''' their FindDefinition and Folder Name, into gForms2. Errors are skipped by On Error Resume
    ''' Next.
    ''' </summary>
    Friend Sub LoadFindToolbarDropdown()

        Dim sectionNamesLength As Long
        Dim sectionNames As String
        Dim Result, aHoldSections, TotalHoldSections As Object, thisSection, i As Long
        Dim fieldvalue As String, nSize As Integer, returnvalue As String
        Dim sPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        On Error Resume Next
        sectionNamesLength = 4096
        sectionNames = Space(sectionNamesLength)
        fieldvalue = Space(4096)
        ' The unmanaged buffer is freed right after its contents are copied into sectionNames, so
        ' the pointer is not used afterwards.
        Dim bufferP As IntPtr = Marshal.AllocHGlobal(CInt(sectionNamesLength))
        sectionNamesLength = GetPrivateProfileSectionNames(bufferP, sectionNamesLength, sPath & "\sosystemfolder.ini")
        sectionNames = Marshal.PtrToStringAnsi(bufferP, CInt(sectionNamesLength))
        Marshal.FreeHGlobal(bufferP)
        ' Removes the final separator, so that "A\0B\0" (count 4) becomes "A\0B" and splits into
        ' exactly A and B.
        sectionNames = sectionNames.Substring(0, sectionNamesLength - 1)
        Result = Split(sectionNames, vbNullChar)
        ' Sized for every section, but rows are filled from 0 upward only for matches; thisSection
        ' counts the filled rows.
        ReDim aHoldSections(UBound(Result), 2)
        thisSection = 0
        For i = 0 To UBound(Result)
            ' A 512-character buffer here, so values longer than that come back truncated.
            fieldvalue = Space(512)
            nSize = Len(fieldvalue)
            returnvalue = GetPrivateProfileString(CStr(Result(i)), "Display in", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
            If InStr(1, UCase(fieldvalue.Substring(0, returnvalue)), "FIND") > 0 Then

                returnvalue = GetPrivateProfileString(Result(i), "FindDefinition", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                aHoldSections(thisSection, 0) = Result(i)
                aHoldSections(thisSection, 1) = fieldvalue.Substring(0, returnvalue)
                returnvalue = GetPrivateProfileString(Result(i), "Folder Name", "", fieldvalue, nSize, sPath & "\sosystemfolder.ini")
                aHoldSections(thisSection, 2) = fieldvalue.Substring(0, returnvalue)
                thisSection = thisSection + 1
            End If
        Next i
        ' Copies the filled rows into an array of exactly thisSection rows, so gForms2 carries no
        ' empty trailing rows.
        ReDim TotalHoldSections(thisSection - 1, 2)
        For i = 0 To thisSection - 1
            TotalHoldSections(i, 0) = aHoldSections(i, 0)
            TotalHoldSections(i, 1) = aHoldSections(i, 1)
            TotalHoldSections(i, 2) = aHoldSections(i, 2)
        Next i

        If IsArray(TotalHoldSections) Then
            gForms2 = TotalHoldSections
        Else
            gForms2 = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Reads all section names of the ini file into the Shared ListDropDown and returns the element
    ''' count, converted to String because the return type is String.
    ''' </summary>
    Public Function ReadSections(ByVal inipath As String) As String
        Dim sections As New Specialized.StringCollection
        ' The buffer starts as 4096 null characters, and the API is told the same size, so a
        ' longer name list is truncated to fit.
        Dim bufferP As IntPtr = Runtime.InteropServices.Marshal.StringToHGlobalAnsi(New String(Chr(0), 4096))
        Dim bufferL As Integer = GetPrivateProfileSectionNames(bufferP, 4096, inipath)
        ' Copying with an explicit length keeps the embedded nulls that PtrToStringAnsi would
        ' otherwise stop at.
        Dim buffer As String = Runtime.InteropServices.Marshal.PtrToStringAnsi(bufferP, bufferL)
        Runtime.InteropServices.Marshal.FreeHGlobal(bufferP)
        Dim retStr As New System.Text.StringBuilder()
        ' "A\0B\0" gives A, B and "", three elements. A missing file returns 0 characters, giving
        ' a single empty element, so the constructor's loop runs zero times.
        Dim sAllSections() As String = Split(buffer, vbNullChar)
        ListDropDown = sAllSections
        Return sAllSections.Length
    End Function

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchButton.Click
        'Main rotine to retrieve data based on search criteria and search data
        'add the results to the grid.

        Dim ix As Integer = 0
        ' Refresh repaints the button at once, since the search below blocks the UI thread apart
        ' from its DoEvents calls.
        SearchButton.Text = "Searching..."
        SearchButton.Refresh()
        CancelLoop = False

        lstItem.Rows.Clear()

        ' If the text matches no entry, the For loop ends with ix equal to Count; for example,
        ' three entries and no match leave ix at 3, which the next test catches.
        For ix = 0 To SearchDropDowns.Count - 1
            If SearchDropDown.Text = SearchDropDowns(ix) Then
                Exit For
            End If
        Next
        If ix = SearchDropDowns.Count Then
            SearchButton.Text = "Search"
            Exit Sub
        End If

        If SearchString.Text = "" Then
        End If

        Dim myoutlook As New Outlook.Application()

        'Get the Account Profile folder so we can search the folder.
        'Use the Profile Folder as the root for all the other searches.

        Dim mykey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim AccountProfilesFolderID As String = Convert.ToString(mykey.GetValue("AccountProfileFolderID"))
        Dim SalesOutlookStoreID As String = Convert.ToString(mykey.GetValue("SalesOutlookStoreID"))
        Dim DesktopSearch As String = Convert.ToString(mykey.GetValue("EnableDesktopSearch"))
        Dim systemFolderID As String = Convert.ToString(mykey.GetValue("SystemFolderID"))
        mykey.Close()
        ' From here on, a failing folder lookup, Restrict call or property read skips to the next
        ' statement instead of aborting the search.
        On Error Resume Next
        Dim AcctProfilesFolder As Outlook.Folder = myoutlook.Session.GetFolderFromID(AccountProfilesFolderID, SalesOutlookStoreID)
        Dim SystemFolder As Outlook.Folder = myoutlook.Session.GetFolderFromID(systemFolderID, SalesOutlookStoreID)

        ' A path such as "Account Profiles\Contacts" splits into two names; the first is skipped
        ' because the walk already starts at the Account Profiles folder, leaving
        ' Folders("Contacts").
        Dim MyFolderArray As String = Me.MyFolderID(ix)
        Dim MyFolderArray2 As String() = Split(MyFolderArray, "\")
        Dim fCount As Integer = 0
        Dim myFolder As Outlook.MAPIFolder

        myFolder = AcctProfilesFolder
        For fCount = 0 To UBound(MyFolderArray2)
            If MyFolderArray2(fCount) = "Account Profiles" Then Continue For
            myFolder = myFolder.Folders(MyFolderArray2(fCount))
        Next

        Dim MyItems As Outlook.Items = Nothing
        Dim MyRestrictClause As String = Me.MyRestrictClause(ix)
        Dim MyHoldString As String = Replace(MyRestrictClause, "'", "''")
        ' Single quotes in the search text are doubled so the text can sit inside a quoted
        ' literal, so O'Neil becomes O''Neil, and the result is then trimmed.
        MyHoldString = Replace(SearchString.Text, "'", "''")
        MyHoldString = Trim(MyHoldString)
        If DesktopSearch = "1" Then
            ' The three casings of LIKE become ci_phrasematch and the % wildcards next to quotes
            ' are removed; for example, like '%<<mString>>%' becomes ci_phrasematch '<<mString>>'.
            MyRestrictClause = Replace(MyRestrictClause, "Like", "ci_phrasematch")
            MyRestrictClause = Replace(MyRestrictClause, "like", "ci_phrasematch")
            MyRestrictClause = Replace(MyRestrictClause, "LIKE", "ci_phrasematch")
            MyRestrictClause = Replace(MyRestrictClause, "'%", "'")
            MyRestrictClause = Replace(MyRestrictClause, "%'", "'")
        End If
        ' A clause containing "SQL" has its placeholder replaced directly with the escaped search
        ' text.
        If InStr(MyRestrictClause, "SQL") > 0 Then
            MyRestrictClause = Replace(MyRestrictClause, "<<mString>>", MyHoldString)
        End If

        ' Any other clause goes through buildSearch, which also fills <<UpperLimit>> and escapes
        ' quotes itself.
        If InStr(MyRestrictClause, "SQL") = 0 Then
            'Actually this means we have a custom TTS restriction.
            MyRestrictClause = buildSearch(MyRestrictClause, "Search", Trim(SearchString.Text))
        End If


        MyItems = myFolder.Items.Restrict(MyRestrictClause)

        Dim myItem As Outlook.PostItem = Nothing
        lstItem.ClearSelection()
        Dim foundItemarray As New DataSet
        Dim Rowcount As Integer = 0

        'Load the datagrid
        Dim Col0Field As String = Replace(MyCol1Field(ix), ",", "/")
        Dim Col1Field As String = Replace(MyCol2Field(ix), ",", "/")
        Dim Col2Field As String = Replace(MyCol3Field(ix), ",", "/")
        Dim Col3Field As String = Replace(MyCol4Field(ix), ",", "/")
        Dim Col4Field As String = Replace(MyCol5Field(ix), ",", "/")
        Dim Col5Field As String = Replace(MyCol6Field(ix), ",", "/")

        Dim Field0Type As String
        Dim Field1Type As String
        Dim Field2Type As String
        Dim Field3Type As String
        Dim Field4Type As String
        Dim Field5Type As String

        ' A field containing "&H" is addressed through the MAPI proptag schema and any other
        ' through the named string-property schema; the "&H" is then rewritten to "0x", so
        ' "&HABCD" becomes "0xABCD".
        If InStr(MyCol1Field(ix), "&H") > 0 Then
            Field0Type = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            Field0Type = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol2Field(ix), "&H") > 0 Then
            Field1Type = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            Field1Type = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol3Field(ix), "&H") > 0 Then
            Field2Type = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            Field2Type = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol4Field(ix), "&H") > 0 Then
            Field3Type = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            Field3Type = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol5Field(ix), "&H") > 0 Then
            Field4Type = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            Field4Type = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol6Field(ix), "&H") > 0 Then
            Field5Type = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            Field5Type = "http://schemas.microsoft.com/mapi/string/"
        End If

        Col0Field = Trim(Replace(Col0Field, "&H", "0x"))
        Col1Field = Trim(Replace(Col1Field, "&H", "0x"))
        Col2Field = Trim(Replace(Col2Field, "&H", "0x"))
        Col3Field = Trim(Replace(Col3Field, "&H", "0x"))
        Col4Field = Trim(Replace(Col4Field, "&H", "0x"))
        Col5Field = Trim(Replace(Col5Field, "&H", "0x"))
        ' DoEvents lets the Escape key press reach the KeyPress handler between rows. Rowcount
        ' matches the new row's index because the grid was cleared before the search.
        For Each foundItem As Object In MyItems
            System.Windows.Forms.Application.DoEvents()

            lstItem.Rows.Add()
            lstItem.Rows(Rowcount).Cells(0).Value = foundItem.PropertyAccessor.GetProperty(Field0Type & Col0Field)
            lstItem.Rows(Rowcount).Cells(1).Value = foundItem.PropertyAccessor.GetProperty(Field1Type & Col1Field)
            lstItem.Rows(Rowcount).Cells(2).Value = foundItem.PropertyAccessor.GetProperty(Field2Type & Col2Field)
            lstItem.Rows(Rowcount).Cells(3).Value = foundItem.PropertyAccessor.GetProperty(Field3Type & Col3Field)
            lstItem.Rows(Rowcount).Cells(4).Value = foundItem.PropertyAccessor.GetProperty(Field4Type & Col4Field)
            lstItem.Rows(Rowcount).Cells(5).Value = foundItem.PropertyAccessor.GetProperty(Field5Type & Col5Field)
            ' The EntryID in hidden column 6 is what the click, double-click and Select handlers
            ' use to fetch the item again.
            lstItem.Rows(Rowcount).Cells(6).Value = foundItem.entryid
            Me.lstItem.Refresh()
            Me.Activate()
            ' The check comes after the row is filled, so the row being processed when Escape
            ' arrives stays in the grid.
            If CancelLoop = True Then Exit For
            Rowcount = Rowcount + 1
        Next
        SearchButton.Text = "Search"
        SearchButton.Refresh()
    End Sub

    Private Sub SearchDropDown_CausesValidationChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDropDown.CausesValidationChanged

    End Sub

    Private Sub SearchDropDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDropDown.Click

    End Sub

    Private Sub lstItem_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstItem.CellContentClick
        ' In Outlook (014's Search) no workbook is open to link or tag; a double-click opens the item.
        If Globals.ExcelAddin Is Nothing Then Exit Sub
        ' Errors are skipped from here, so deleting document properties that do not exist, or
        ' reading absent user properties, does not stop the handler.
        On Error Resume Next
        Dim myoutlook As New Outlook.Application
        Dim WhichOne As Integer
        ' Header clicks report row index -1 and skip the item work, but the form still closes
        ' below.
        If Not e.RowIndex < 0 Then
            Dim clickedItem As Object = myoutlook.Session.GetItemFromID(lstItem.Rows(e.RowIndex).Cells(6).Value.ToString)
            MsgBox(Module1.MySelectedButton)
            If Module1.MySelectedButton = "Link" Then
                WhichOne = MsgBox("Would you like to enter a Link to this item in the current cell?", vbYesNo, "SalesOutlook")
                If WhichOne = vbYes Then
                    Dim clicked As Excel.Range
                    clicked = Globals.ExcelAddin.Application.ActiveCell
                    ' The hyperlink address is "outlook:" followed by the EntryID, and the item's
                    ' subject is the display text.
                    clicked.Hyperlinks.Add(clicked, "outlook:" & clickedItem.entryid.ToString, , , clickedItem.subject)
                End If
                clickedItem = Nothing
            Else
                ' Each listed property is deleted before it is re-added, since Add fails when a
                ' property with the same name already exists.
                Dim UProp As Object = Globals.ExcelAddin.Application.ActiveWorkbook.CustomDocumentProperties
                For Each PropName As String In New String() {"DocumentType", "AccountID", "ContactID", "OppID", "Account Name", "Account Manager", "Team", "Alignment", "Contact Name", "Opportunity Name", "TargetFolder", "Posted"}
                    UProp.Item(PropName).Delete()
                Next
                ' Values are copied from the clicked item's user properties; TargetFolder and
                ' Posted are fixed values.
                UProp.Add(Name:="DocumentType", LinkToContent:=False, Type:=Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, Value:="Excel")
                UProp.Add(Name:="AccountID", LinkToContent:=False, Type:=Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, Value:=clickedItem.UserProperties("AccountID").Value)
                UProp.Add(Name:="ContactID", LinkToContent:=False, Type:=Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, Value:=clickedItem.UserProperties("ContactID").Value)
                UProp.Add(Name:="OppID", LinkToContent:=False, Type:=Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, Value:=clickedItem.UserProperties("OppID").Value)

                UProp.Add(Name:="Account Name", LinkToContent:=False, Type:=Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, Value:=clickedItem.UserProperties("Account Name").Value)
                UProp.Add(Name:="Account Manager", LinkToContent:=False, Type:=Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, Value:=clickedItem.UserProperties("Account Manager").Value)
                UProp.Add(Name:="Team", LinkToContent:=False, Type:=Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, Value:=clickedItem.UserProperties("Team").Value)
                UProp.Add(Name:="Alignment", LinkToContent:=False, Type:=Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, Value:=clickedItem.UserProperties("Alignment").Value)

                UProp.Add(Name:="Contact Name", LinkToContent:=False, Type:=Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, Value:=clickedItem.UserProperties("Contact Name").Value)
                UProp.Add(Name:="Opportunity Name", LinkToContent:=False, Type:=Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, Value:=clickedItem.UserProperties("Opportunity Name").Value)
                UProp.Add(name:="TargetFolder", LinkToContent:=False, Type:=Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, Value:="Account Profiles\Documents")
                UProp.Add(Name:="Posted", LinkToContent:=False, Type:=Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeBoolean, Value:=False)
                If clickedItem.messageclass = "IPM.Contact.Account Contact" Then
                    UProp.Add(Name:="Contact Name", LinkToContent:=False, Type:=Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, Value:=clickedItem.Fullname)
                End If
            End If
        End If
        ' Clears the shared button mode so the next opening of the form does not reuse it, then
        ' closes and disposes the form.
        Module1.MySelectedButton = ""
        Me.Hide()
        Me.Close()
        Me.Dispose()
    End Sub

    Private Sub SearchDropDown_DisplayMemberChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDropDown.DisplayMemberChanged

    End Sub

    Private Sub SearchDropDown_FormatInfoChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDropDown.FormatInfoChanged

    End Sub

    Private Sub SearchDropDown_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDropDown.Leave
    End Sub

    Private Sub SearchDropDown_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SearchDropDown.MouseClick

    End Sub

    ''' <summary>
    ''' Finds the index of the selected entry and relabels the six grid headers from the per-entry
    ''' name lists. Any exception, such as an index past the list ends, is absorbed by the empty
    ''' Catch and leaves the headers unchanged.
    ''' </summary>
    Private Sub SetColumns()
        Dim ix As Integer = 0
        Try
            For ix = 0 To UBound(ListDropDown)
                If SearchDropDown.Text = SearchDropDowns(ix) Then
                    Exit For
                End If
            Next
            Dim mix As Integer = 0
            mix = 1
            Do
                mix = mix + 1
            Loop While mix <= 6
            ' Old rows are cleared because they were filled using the previous entry's fields.
            lstItem.Rows.Clear()
            lstItem.Columns(0).HeaderText = MyCol1Name(ix).ToString()
            lstItem.Columns(1).HeaderText = MyCol2Name(ix).ToString()
            lstItem.Columns(2).HeaderText = MyCol3Name(ix).ToString()
            lstItem.Columns(3).HeaderText = MyCol4Name(ix).ToString()
            lstItem.Columns(4).HeaderText = MyCol5Name(ix).ToString()
            lstItem.Columns(5).HeaderText = MyCol6Name(ix).ToString()
        Catch ex As Exception
        Finally
        End Try
    End Sub
    Private Sub SearchDropDown_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDropDown.SelectedIndexChanged

        ' Keeps the headers in step with the chosen definition before any search runs.
        SetColumns()

    End Sub

    Private Sub SearchDropDown_SelectionChangeCommitted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDropDown.SelectionChangeCommitted

    End Sub

    Private Sub SearchDropDown_ValueMemberChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchDropDown.ValueMemberChanged

    End Sub

    ''' <summary>
    ''' Fills &lt;&lt;mString&gt;&gt; and &lt;&lt;UpperLimit&gt;&gt; in a restriction template.
    ''' UpperLimit is the search text with its last character raised by one code point, so "Smith"
    ''' gives "Smiti" and the pair bounds the strings that start with Smith.
    ''' </summary>
    Private Function buildSearch(ByVal RestrictClause As String, ByVal pFunc As String, ByVal mString As String) As String

        On Error Resume Next
        Dim RC As String = ""
        Dim mSearch As String
        Dim UpperLimit As String

        ' A leading quote is dropped, so "'abc" becomes "abc".
        If InStr(mString, "'") = 1 Then
            mString = Mid(mString, 2, Len(Trim(mString))) 'remove the starting single quote
        End If
        ' InStr reports the first quote, so the trailing quote is removed when no earlier quote
        ' exists: "abc'" loses it, "a'bc'" keeps it.
        If InStr(mString, "'") = Len(Trim(mString)) Then
            mString = Mid(mString, 1, Len(Trim(mString)) - 1)
        End If
        ' When the last character is z or Z, a "z" is appended instead of incrementing, so "abz"
        ' gives "abzz".
        If UCase(ChrW(AscW(Mid$(mString, Len(mString), 1)))) = "Z" Then
            mSearch = ChrW(AscW(Mid$(mString, Len(mString), 1))) & "z"
        Else
            ' Adds one to the character code of the last character, for example c to d.
            mSearch = ChrW(AscW(Mid$(mString, Len(mString), 1)) + 1)
        End If

        UpperLimit = Mid(mString, 1, Len(mString) - 1) & mSearch

        ' Quotes are parked as "~" during substitution and then turned into doubled quotes, so
        ' "O'Neil" ends up as O''Neil in the clause; any "~" already in the template is doubled
        ' too.
        mString = Replace(mString, "'", "~")
        UpperLimit = Replace(UpperLimit, "'", "~")
        RC = RestrictClause
        RC = Replace(RC, "<<mString>>", mString)
        RC = Replace(RC, "<<UpperLimit>>", UpperLimit)
        RC = Replace(RC, "~", "''")

        buildSearch = RC


    End Function

    Private Sub SearchString_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SearchString.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter
                ' Enter in the search box runs the same search as the button.
                Button2_Click(sender, e)
        End Select
    End Sub

    Private Sub SelectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectButton.Click
        Dim SelectedRows As Integer
        Dim SROWS
        Dim myoutlook As Outlook.Application
        myoutlook = CType(CreateObject("Outlook.Application"), Outlook.Application)

        SelectedRows = lstItem.SelectedRows.Count
        ' Opens every selected row's item in its own Outlook window, looked up by the EntryID in
        ' column 6.
        For Each SROWS In lstItem.SelectedRows
            myoutlook.Session.GetItemFromID(SROWS.Cells.Item(6).Value.ToString).display()
        Next

    End Sub

    ''' <summary>
    ''' Outlook runs as a single instance, so CreateObject reaches the running one.
    ''' </summary>
    Private Sub lstItem_CellContentDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstItem.CellDoubleClick
        Dim myoutlook As Outlook.Application
        myoutlook = CreateObject("Outlook.Application")
        ' A double-click on the header row reports index -1 and is ignored.
        If e.RowIndex < 0 Then
            Exit Sub
        End If
        Dim objItem As Object = myoutlook.Session.GetItemFromID(lstItem.Rows(e.RowIndex).Cells(6).Value.ToString)
        objItem.display()

    End Sub


    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Close()
        Me.Hide()
    End Sub

    Private Sub Label4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub Label5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub SearchString_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchString.TextChanged

    End Sub

    Private Sub SearchAnyForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Character 27 is Escape. The search loop notices the flag after its current row, because
        ' DoEvents lets this handler run mid-search.
        If AscW(e.KeyChar) = 27 Then
            CancelLoop = True
            lblCancel.Text = "Cancel"
            MsgBox("Search Canceled", , "SalesOutlook")
        End If
    End Sub


End Class
