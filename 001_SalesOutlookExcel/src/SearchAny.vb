' Builds a search dialog for an Excel add-in that finds Outlook items using definitions stored in
' sosystemfolder.ini, which sits in the SalesOutlook folder under the user's application data. The
' constructor reads every ini section whose "Display in" value contains FIND. For each, it stores
' the column headers, property names, folder path and restriction clause in parallel lists whose
' indexes match the order of the drop-down entries. The search button walks from the registry's
' account profile folder to the chosen entry's subfolder, filters its items with the entry's
' clause, and fills the grid with six properties plus the EntryID. Clicking a result links the
' item into the active cell or copies its user properties into workbook properties;
' double-clicking or the select button opens it in Outlook.
Imports Microsoft.Office.Interop
Imports Microsoft
Imports Microsoft.Win32
Imports Microsoft.Office.Core
Imports System.Text
Imports System.Runtime.InteropServices

Public Class SearchAny

    ''' <summary>
    ''' The eighteen column lists, MyRestrictClause and MyFolderID are parallel. The constructor
    ''' adds one element to each for every FIND section, in the same order it adds names to
    ''' SearchDropDowns, so one index selects a complete search definition.
    ''' </summary>
    Public MyCol1Name As New ArrayList
    Public MyCol2Name As New ArrayList
    Public MyCol3Name As New ArrayList
    Public MyCol4Name As New ArrayList
    Public MyCol5Name As New ArrayList
    Public MyCol6Name As New ArrayList
    ''' <summary>
    ''' Field entries are property names. When the search builds a property path from one, commas
    ''' become slashes, and an &amp;H prefix picks the proptag namespace instead of the string
    ''' namespace.
    ''' </summary>
    Public MyCol1Field As New ArrayList
    Public MyCol2Field As New ArrayList
    Public MyCol3Field As New ArrayList
    Public MyCol4Field As New ArrayList
    Public MyCol5Field As New ArrayList
    Public MyCol6Field As New ArrayList
    Public MyCol1Type As New ArrayList
    Public MyCol2Type As New ArrayList
    Public MyCol3Type As New ArrayList
    Public MyCol4Type As New ArrayList
    Public MyCol5Type As New ArrayList
    Public MyCol6Type As New ArrayList
    Public MySearchString As New ArrayList
    Public MyRestrictClause As New ArrayList
    Public MyFolderID As New ArrayList
    ''' <summary>
    ''' Holds the section names split by ReadSections. The last element is the empty string that
    ''' follows the final null separator.
    ''' </summary>
    Private Shared ListDropDown() As String
    ''' <summary>
    ''' Set by the Escape key and read after each row the search loop adds; Button2_Click resets it
    ''' to False before each search.
    ''' </summary>
    Public CancelLoop As Boolean = False
    ''' <summary>
    ''' Takes an unmanaged buffer, so the caller must allocate it, read the null-separated section
    ''' names back with Marshal.PtrToStringAnsi and free it afterwards.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="GetPrivateProfileSectionNames")> _
    Public Shared Function GetPrivateProfileSectionNames(ByVal lpszReturnBuffer As IntPtr, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    End Function
    ''' <summary>
    ''' The ByVal String buffer of this ANSI declaration is filled in place. The return value counts
    ''' the characters copied without the terminating null, which is why every caller cuts the
    ''' buffer with Substring(0, Retval). Passing a null key name returns every key of the section,
    ''' each followed by a null.
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" _
            Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, _
                                              ByVal lpKeyName As String, ByVal lpDefault As String, _
                                              ByVal lpReturnedString As String, ByVal nSize As Integer, _
                                              ByVal lpFileName As String) As Integer

    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" _
            Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, _
                                                ByVal lpKeyName As String, ByVal lpString As String, _
                                                ByVal lpFileName As String) As Integer

    Private Declare Function GetPrivateProfileSection Lib "kernel32" _
                         Alias "GetPrivateProfileSectionA" _
                         (ByVal lpAppName As String, _
                         ByVal lpReturnedString As String, _
                         ByVal nSize As Long, ByVal lpName As String) As Long

    Private Declare Function GetSections _
    Lib "kernel32.dll" Alias "GetPrivateProfileSectionNamesA" _
    (ByVal lpszReturnBuffer As System.Text.StringBuilder, _
    ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' Rows of section name, FindDefinition and Folder Name, one row for each FIND section, filled
    ''' by LoadFindToolbarDropdown.
    ''' </summary>
    Public gForms2(,) As Object
    ''' <summary>
    ''' Shared, so it keeps the names added by every instance built in the process. Button2_Click
    ''' and SetColumns find the selected entry's index by comparing the drop-down text against it.
    ''' </summary>
    Private Shared SearchDropDowns As New ArrayList


    ''' <summary>
    ''' Escape only raises a flag. The running search sees it at its next check, because its
    ''' DoEvents call lets this handler run while items are still being read.
    ''' </summary>
    Private Sub SearchAny_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = ChrW(Keys.Escape) Then
            CancelLoop = True
            lblCancel.Text = "Cancel"
            MsgBox("Search Canceled", , "SalesOutlook")

        End If
    End Sub

    ''' <summary>
    ''' Looks up the account profile folder from the registry values. On Error Resume Next keeps a
    ''' missing or stale folder ID from failing the form load.
    ''' </summary>
    Private Sub SearchAny_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim objApp As Outlook.Application = CreateObject("Outlook.application")
        Dim SalesOutlookKey As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")
        Dim PathFolderID As String = Convert.ToString(SalesOutlookKey.GetValue("AccountProfileFolderID"))
        Dim StoreID As String = Convert.ToString(SalesOutlookKey.GetValue("SalesOutlookStoreID"))
        SalesOutlookKey.Close()
        On Error Resume Next
        Dim mapifolder As Outlook.Folder = objApp.GetNamespace("MAPI").GetFolderFromID(PathFolderID, StoreID)

    End Sub

    Public Sub RefreshSearchList()

    End Sub

    ''' <summary>
    ''' Fills the drop-down and the parallel definition lists from the ini file, then sets the grid
    ''' headers for the initial selection.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' Chr(92) is a backslash, so every ini read in the constructor uses the sosystemfolder.ini
        ' file inside this SalesOutlook folder.
        Dim mPath As String = Environment.GetEnvironmentVariable("APPDATA") & Chr(92) & "SalesOutlook"

        InitializeComponent()
        Dim appOutlook As New Outlook.Application
        Dim s As String
        Dim Retval As String
        Dim buff As String
        Dim Bufflen As Integer
        Dim MySection As String
        Dim nxtSection As Integer = 0
        Dim ii2 As Integer
        Dim MsgStr As String
        Dim SubkeyGroup As RegistryKey
        SubkeyGroup = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")

        Dim PathFolderID As String = Convert.ToString(SubkeyGroup.GetValue("AccountProfileFolderID"))
        Dim StoreID As String = Convert.ToString(SubkeyGroup.GetValue("SalesOutlookStoreID"))
        Dim Mymapifolder As Outlook.Folder
        ' A failed folder lookup is caught and ignored, so the dialog still opens when the
        ' registry holds no usable folder ID.
        Try
            Mymapifolder = appOutlook.GetNamespace("MAPI").GetFolderFromID(PathFolderID, StoreID)
        Catch ex As Exception
        End Try
        Dim SystemfolderID As String = Convert.ToString(SubkeyGroup.GetValue("SystemFolderID"))
        SubkeyGroup.Close()

        ' Called for its side effect of filling ListDropDown with the section names, which the
        ' loop below walks.
        MsgStr = ReadSections(mPath & Chr(92) & "sosystemfolder.ini")


        ' Stops one short of UBound because the last split element is empty. Example: sections
        ' Accounts and Contacts come back as Accounts, null, Contacts, null, which splits into
        ' three elements, the third one empty.
        For i2 = 0 To UBound(ListDropDown) - 1
            ' The same buffer serves every read in the loop. Each result is cut to Retval
            ' characters, so leftover text from a longer earlier value is never picked up.
            buff = Space(4096)
            Bufflen = Len(buff)
            Retval = GetPrivateProfileString(ListDropDown(i2), "Display in", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
            ' Only sections whose Display in value contains FIND, in any letter case, become
            ' search entries.
            If InStr(1, UCase(buff.Substring(0, Retval)), "FIND") > 0 Then

                ' The drop-down item, the SearchDropDowns name and one element of every definition
                ' list are added in the same pass, which keeps their indexes aligned.
                SearchDropDown.Items.Add(ListDropDown(i2)).ToString
                ' Account Profiles becomes the initial selection when present, so SetColumns at
                ' the end of the constructor shows its headers.
                If ListDropDown(i2) = "Account Profiles" Then
                    SearchDropDown.Text = "Account Profiles"
                    Retval = GetPrivateProfileString(ListDropDown(i2), "FindDefinition", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                    MySection = buff.Substring(0, Retval)
                    Retval = GetPrivateProfileString(MySection, "ColumnName1", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                End If
                ' FindDefinition names another section of the same file, which holds the column
                ' names, field names, types, folder path and filter for this entry.
                Retval = GetPrivateProfileString(ListDropDown(i2), "FindDefinition", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MySection = buff.Substring(0, Retval)
                SearchDropDowns.Add(ListDropDown(i2).ToString)
                Retval = GetPrivateProfileString(MySection, "ColumnName1", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                ' An absent key reads as an empty string, so every list still gets an element and
                ' the alignment holds.
                MyCol1Name.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(MySection, "ColumnName2", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol2Name.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(MySection, "ColumnName3", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol3Name.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(MySection, "ColumnName4", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol4Name.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(MySection, "ColumnName5", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol5Name.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(MySection, "ColumnName6", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol6Name.Add(buff.Substring(0, Retval).ToString)

                Retval = GetPrivateProfileString(MySection, "FieldName1", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol1Field.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(MySection, "FieldName2", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol2Field.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(MySection, "FieldName3", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol3Field.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(MySection, "FieldName4", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol4Field.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(MySection, "FieldName5", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol5Field.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(MySection, "FieldName6", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol6Field.Add(buff.Substring(0, Retval).ToString)

                Retval = GetPrivateProfileString(MySection, "FieldType1", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol1Type.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(MySection, "FieldType2", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol2Type.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(MySection, "FieldType3", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol3Type.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(MySection, "FieldType4", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol4Type.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(MySection, "FieldType5", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol5Type.Add(buff.Substring(0, Retval).ToString)
                Retval = GetPrivateProfileString(MySection, "FieldType6", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyCol6Type.Add(buff.Substring(0, Retval).ToString)
                ' Folderpath is a backslash-separated chain of subfolder names, which
                ' Button2_Click walks down from the account profile folder.
                Retval = GetPrivateProfileString(MySection, "Folderpath", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyFolderID.Add(buff.Substring(0, Retval).ToString)
                ' RestrictionClause is an Outlook Restrict filter. It may hold the <<mString>> and
                ' <<UpperLimit>> placeholders, which are filled at search time.
                Retval = GetPrivateProfileString(MySection, "RestrictionClause", "", buff, Bufflen, mpath & Chr(92) & "sosystemfolder.ini")
                MyRestrictClause.Add(buff.Substring(0, Retval).ToString)

            End If
        Next

        Try

        Catch objException As System.Exception

        End Try
        ' Must run after the lists are filled, because it reads them at the index of the selected
        ' entry.
        SetColumns()


    End Sub
    ''' <summary>
    ''' Returns the value of every key in the named section, in key order. When the section has no
    ''' keys or does not exist, it returns a one-element array holding No Cache Values.
    ''' </summary>
    Public Function GetViewDef(ByVal FolderName As String)
        Dim mpath As String = Environment.GetEnvironmentVariable("APPDATA") & Chr(92) & "SalesOutlook"
        Dim buff As String
        Dim Bufflen As Long
        Dim bufflen2 As Integer
        Dim rc As Long
        Dim MyRet() As Object
        Dim MyArray() As String
        Dim ctr As Long

        On Error Resume Next

        buff = Space(4096)
        bufflen = Len(buff)
        ' With a null key name the call returns all key names of the section, each followed by a
        ' null.
        rc = GetPrivateProfileString(FolderName, vbNullString, "", buff, bufflen, mpath & Chr(92) & "sosystemfolder.ini")
        If rc > 0 Then
            ' rc counts the separator after the last key but not the final terminator, so dropping
            ' one character leaves no empty element after the split. Example: keys A and B give A,
            ' null, B, null with rc 4; the first three characters split into A and B.
            buff = buff.Substring(0, rc - 1)
            MyArray = Split(buff, vbNullChar)
            ReDim MyRet(UBound(MyArray))

            For ctr = 0 To UBound(MyArray)
                'Get Each Section
                buff = Space(4096 * 2)
                bufflen2 = Len(buff)
                rc = GetPrivateProfileString(FolderName, MyArray(ctr), "", buff, bufflen2, mpath & Chr(92) & "sosystemfolder.ini")
                MyRet(ctr) = buff.Substring(0, rc)
            Next
        Else
            buff = "No Cache Values"
            ReDim MyRet(0)
            MyRet(0) = buff
        End If
        Return MyRet

    End Function
    ''' <summary>
    ''' Collects the name, FindDefinition and Folder Name of each FIND section into gForms2.
    ''' colForms is sized for all sections and filled from the top. The j filled rows are then
    ''' copied into an array of exactly j rows.
    ''' </summary>
    Friend Sub LoadFindToolbarDropdown()
        On Error Resume Next
        Dim mpath As String = Environment.GetEnvironmentVariable("APPDATA") & Chr(92) & "SalesOutlook"
        Dim bufflen As Long
        bufflen = 4096
        Dim buff As String, AllBuff, TempStr
        Dim oNewWindow As Outlook.Explorer
        Dim colForms As Object, gforms As Object, j As Long

        Dim i As Long, X As Long
        Dim MyVals As String, Retval As String
        Dim Bufflen2 As Integer
        buff = Space(bufflen)
        Retval = Space(4096)

        ' An unmanaged ANSI copy of a string of spaces serves as the output buffer. It is read
        ' back with the returned length and freed right away.
        Dim buffPtr As IntPtr = Marshal.StringToHGlobalAnsi(buff)
        Bufflen = GetPrivateProfileSectionNames(buffPtr, CInt(bufflen), mpath & Chr(92) & "sosystemfolder.ini")
        buff = Marshal.PtrToStringAnsi(buffPtr, CInt(Bufflen))
        Marshal.FreeHGlobal(buffPtr)

        ' Dropping the separator after the last name keeps an empty entry out of AllBuff.
        buff = buff.Substring(0, Bufflen - 1)

        AllBuff = Split(buff, vbNullChar)
        ReDim colForms(UBound(AllBuff), 2)
        j = 0

        For i = 0 To UBound(AllBuff)
            'Read in only if its Display in Toolbar is there 
            MyVals = Space(512)
            Bufflen2 = Len(MyVals)

            Retval = GetPrivateProfileString(AllBuff(i), "Display in", "", MyVals, Bufflen2, mpath & Chr(92) & "sosystemfolder.ini")
            If InStr(1, UCase(MyVals.Substring(0, Retval)), "FIND") > 0 Then
                'Read the rest of the files
                Retval = GetPrivateProfileString(AllBuff(i), "FindDefinition", "", MyVals, Bufflen2, mpath & Chr(92) & "sosystemfolder.ini")
                colForms(j, 0) = AllBuff(i)
                colForms(j, 1) = MyVals.Substring(0, Retval)
                Retval = GetPrivateProfileString(AllBuff(i), "Folder Name", "", MyVals, Bufflen2, mpath & Chr(92) & "sosystemfolder.ini")
                colForms(j, 2) = MyVals.Substring(0, Retval)
                j = j + 1
            End If

        Next

        ' Example: ten sections with three marked FIND leave j at 3, giving a three-by-three
        ' result.
        ReDim gforms(j - 1, 2)

        For i = 0 To j - 1
            gforms(i, 0) = colForms(i, 0)
            gforms(i, 1) = colForms(i, 1)
            gforms(i, 2) = colForms(i, 2)
        Next
        If IsArray(gforms) Then
            gForms2 = gforms
        Else
            gForms2 = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Reads all section names into ListDropDown and returns how many elements the split produced,
    ''' including the trailing empty one. The count is converted to the String return type.
    ''' </summary>
    Function ReadSections(ByVal inipath As String) As String

        Dim sections As New System.Collections.Specialized.StringCollection
        ' The list of names is limited to what fits in this 4096-character buffer of nulls.
        Dim ptr As IntPtr = Marshal.StringToHGlobalAnsi(New [String](Chr(0), 4096))
        Dim ret As Integer = GetPrivateProfileSectionNames(ptr, 4096, inipath)

        Dim strResult As String = Marshal.PtrToStringAnsi(ptr, ret)
        Marshal.FreeHGlobal(ptr)
        Dim sb As New StringBuilder

        Dim sArray As String()
        sArray = Split(strResult, vbNullChar)
        ListDropDown = sArray
        Return sArray.Length

    End Function
    ''' <summary>
    ''' Runs a search for the selected entry. It resolves the entry's folder, builds the filter,
    ''' then adds one grid row per matching item until the items run out or Escape is pressed.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SearchButton.Click
        Dim pos As Integer = 0
        SearchButton.Text = "Searching..."
        SearchButton.Refresh()
        CancelLoop = False
        lstItem.Rows.Clear()
        'The position of the chosen search entry in the list of filters displayed should be the same as the collection index created when initializing the form
        For pos = 0 To SearchDropDowns.Count - 1

            If SearchDropDown.Text = SearchDropDowns.Item(pos) Then
                Exit For
            End If
        Next
        If SearchString.Text = "" Then

        End If
        Dim objApp As New Outlook.Application
        Dim objSearchFolder As Outlook.Folder
        Dim objectfolder As Outlook.MAPIFolder
        Dim SalesOutlookKey As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")
        Dim PathFolderID As String = Convert.ToString(SalesOutlookKey.GetValue("AccountProfileFolderID"))
        Dim StoreID As String = Convert.ToString(SalesOutlookKey.GetValue("SalesOutlookStoreID"))
        Dim DesktopSearch As String = Convert.ToString(SalesOutlookKey.GetValue("EnableDesktopSearch"))
        Dim SystemfolderID As String = Convert.ToString(SalesOutlookKey.GetValue("SystemFolderID"))
        SalesOutlookKey.Close()
        Dim SystemFolder As Outlook.Folder

        ' From here on, errors skip to the next statement. A failed folder, filter or property
        ' read therefore leaves the affected values unset instead of stopping the search.
        On Error Resume Next
        objSearchFolder = objApp.Session.GetFolderFromID(PathFolderID, StoreID)
        SystemFolder = objApp.Session.GetFolderFromID(SystemfolderID, StoreID)
        Dim myfullpath() As String
        'Here the values will be what the user selected manually, Accounts, Team, Documents, Contacts, etc
        'from the selected search folder in the form
        Dim jj1 As Integer
        ' Example: Account Profiles\Documents splits into two parts. The first is skipped because
        ' the walk already starts at the account profile folder; the second descends into that
        ' folder's Documents subfolder.
        myfullpath = Split(MyFolderID(pos), "\")
        'Needs to translate the name to the actual folderID
        Dim XfolderID As String 'translate Folder Name
        jj1 = 0
        objectfolder = objSearchFolder
        'it could have multiple parts
        For jj1 = 0 To UBound(myfullpath)

            If myfullpath(jj1) = "Account Profiles" Then
            Else
                objectfolder = objectfolder.Folders(myfullpath(jj1))
            End If
        Next

        Dim objItemsFiltered As Outlook.Items
        objItemsFiltered = Nothing

        Dim RestrictClause As String

        RestrictClause = MyRestrictClause(pos)
        'Replace the ' with ''
        Dim mString As String
        mString = Replace(RestrictClause, "'", "''")
        'Need to replace the mstring with the actual value in the Search Box where MSTRING is in RestrictClause, , '
        mString = Replace(SearchString.Text, "'", "''")
        ' After trimming, mString is the search text with each single quote doubled, as needed
        ' inside a quoted filter value.
        mString = Trim(mString)
        ' With desktop search enabled, LIKE filters become ci_phrasematch and the % wildcards next
        ' to the quotes are removed. Example: Name like '%<<mString>>%' becomes Name
        ' ci_phrasematch '<<mString>>'.
        If DesktopSearch = "1" Then

            RestrictClause = Replace(RestrictClause, "Like", "ci_phrasematch")
            RestrictClause = Replace(RestrictClause, "like", "ci_phrasematch")
            RestrictClause = Replace(RestrictClause, "LIKE", "ci_phrasematch")
            RestrictClause = Replace(RestrictClause, "'%", "'")
            RestrictClause = Replace(RestrictClause, "%'", "'")
        End If
        ' A clause containing SQL gets the escaped text inserted directly. Any other clause goes
        ' through buildSearch, which receives the text with quotes undoubled because it does its
        ' own quoting and also fills <<UpperLimit>>.
        If InStr(RestrictClause, "SQL") > 0 Then

            RestrictClause = Replace(RestrictClause, "<<mString>>", mString)
        End If
        'insert the search clause into the restrict clause
        If InStr(RestrictClause, "SQL") = 0 Then
            RestrictClause = buildSearch(RestrictClause, "Search", Replace(mString, "''", "'"))
        End If


        ' Filters only the folder reached by the path walk above, not its subfolders.
        objItemsFiltered = objectfolder.Items.Restrict(RestrictClause)
        Dim myitem As Outlook.PostItem
        myitem = Nothing
        lstItem.ClearSelection()
        Dim dtreader As New Data.DataSet
        Dim k As Integer = 0
        Dim c1str, c2str, c3str, c4str, c5str, c6str, url1, url2, url3, url4, url5, url6 As String


        ' Comma-separated parts of a field name become slash-separated segments of the property
        ' path.
        c1str = Replace(MyCol1Field.Item(pos), ",", "/")
        c2str = Replace(MyCol2Field.Item(pos), ",", "/")
        c3str = Replace(MyCol3Field.Item(pos), ",", "/")
        c4str = Replace(MyCol4Field.Item(pos), ",", "/")
        c5str = Replace(MyCol5Field.Item(pos), ",", "/")
        c6str = Replace(MyCol6Field.Item(pos), ",", "/")

        ' A field containing &H is a property tag and is read from the proptag namespace; any
        ' other field is a named property under the string namespace.
        If InStr(MyCol1Field.Item(pos), "&H") > 0 Then
            url1 = "http://schemas.microsoft.com/mapi/proptag/"
        Else : url1 = "http://schemas.microsoft.com/mapi/string/"
        End If

        If InStr(MyCol2Field.Item(pos), "&H") > 0 Then
            url2 = "http://schemas.microsoft.com/mapi/proptag/"
        Else : url2 = "http://schemas.microsoft.com/mapi/string/"
        End If

        If InStr(MyCol3Field.Item(pos), "&H") > 0 Then
            url3 = "http://schemas.microsoft.com/mapi/proptag/"
        Else : url3 = "http://schemas.microsoft.com/mapi/string/"
        End If

        If InStr(MyCol4Field.Item(pos), "&H") > 0 Then
            url4 = "http://schemas.microsoft.com/mapi/proptag/"
        Else : url4 = "http://schemas.microsoft.com/mapi/string/"
        End If

        If InStr(MyCol5Field.Item(pos), "&H") > 0 Then
            url5 = "http://schemas.microsoft.com/mapi/proptag/"
        Else : url5 = "http://schemas.microsoft.com/mapi/string/"
        End If

        If InStr(MyCol6Field.Item(pos), "&H") > 0 Then
            url6 = "http://schemas.microsoft.com/mapi/proptag/"
        Else : url6 = "http://schemas.microsoft.com/mapi/string/"
        End If
        ' &H is replaced by 0x only after the namespace tests above, which need to see the
        ' original &H.
        c1str = Trim(Replace(c1str, "&H", "0x"))
        c2str = Trim(Replace(c2str, "&H", "0x"))
        c3str = Trim(Replace(c3str, "&H", "0x"))
        c4str = Trim(Replace(c4str, "&H", "0x"))
        c5str = Trim(Replace(c5str, "&H", "0x"))
        c6str = Trim(Replace(c6str, "&H", "0x"))
        For Each objItem2 In objItemsFiltered

            ' DoEvents lets the Escape handler run and the grid repaint while items are still
            ' being read.
            System.Windows.Forms.Application.DoEvents()
            lstItem.Rows.Add()
            lstItem.Rows.Item(k).Cells(0).Value = objItem2.PropertyAccessor.GetProperty(url1 & c1str)
            lstItem.Rows.Item(k).Cells(1).Value = objItem2.PropertyAccessor.GetProperty(url2 & c2str)
            lstItem.Rows.Item(k).Cells(2).Value = objItem2.PropertyAccessor.GetProperty(url3 & c3str)
            lstItem.Rows.Item(k).Cells(3).Value = objItem2.PropertyAccessor.GetProperty(url4 & c4str)
            lstItem.Rows.Item(k).Cells(4).Value = objItem2.PropertyAccessor.GetProperty(url5 & c5str)
            lstItem.Rows.Item(k).Cells(5).Value = objItem2.PropertyAccessor.GetProperty(url6 & c6str)
            ' Column 6 keeps the EntryID, which the click and select handlers use to find the item
            ' again.
            lstItem.Rows.Item(k).Cells(6).Value = objItem2.entryid
            lstItem.Refresh()

            Activate()

            ' Checked after the row is filled, so a cancelled search keeps every row already
            ' shown.
            If CancelLoop = True Then
                Exit For
            End If
            ' Rows are added to a grid cleared at the start, so k always points at the row just
            ' added.
            k += 1
        Next
        SearchButton.Text = "Search"
        SearchButton.Refresh()

    End Sub

    Private Sub SearchDropDown_CausesValidationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.CausesValidationChanged

    End Sub

    Private Sub SearchDropDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.Click

    End Sub
    ''' <summary>
    ''' Acts on the clicked row's item, then hides, closes and disposes the form, so one click ends
    ''' the dialog whichever branch runs.
    ''' </summary>
    Private Sub lstItem_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstItem.CellContentClick

        ' Errors are skipped, so deleting a workbook property that does not exist yet does not
        ' stop the rest.
        On Error Resume Next
        Dim PathApplication As New Outlook.Application


        If e.RowIndex >= 0 Then
            Dim myitem As Object
            myitem = PathApplication.Session.GetItemFromID(lstItem.Rows(e.RowIndex).Cells(6).Value.ToString)
            Dim Answer2 As Integer

            Dim i As Integer

            MsgBox(MySelectedButton)
            ' In Link mode, after confirmation, a hyperlink is added to the active cell. Its
            ' target is outlook: followed by the item's EntryID, and its display text is the
            ' item's subject.
            If MySelectedButton = "Link" Then
                Answer2 = MsgBox("Would you like to enter a Link to this item in the current cell?", vbYesNo, "SalesOutlook")
                If Answer2 = vbYes Then
                    Dim MyCell As Excel.Range = Globals.ExcelAddin.Application.ActiveCell
                    MyCell.Hyperlinks.Add(MyCell, "outlook:" & myitem.entryid.ToString, , , myitem.subject)
                End If
                myitem = Nothing
            Else
                'Return the object to SalesOutlook, to let SalesOutlook choose which property to create a Link
                Dim Doc As Object = Globals.ExcelAddin.Application.ActiveWorkbook.CustomDocumentProperties
                ' Deleting these twelve properties first lets each Add below create the property
                ' afresh with the new item's value.
                For Each PropName As String In New String() {"DocumentType", "AccountID", "ContactID", "OppID", "Account Name", "Account Manager", "Team", "Alignment", "Contact Name", "Opportunity Name", "TargetFolder", "Posted"}
                    Doc.Item(PropName).Delete()
                Next
                With Doc
                    ' DocumentType, TargetFolder and Posted get fixed values; every other property
                    ' is copied from the item's user property of the same name.
                    .Add(Name:="DocumentType", LinkToContent:=False, Type:=MsoDocProperties.msoPropertyTypeString, Value:="Excel")
                    .Add(Name:="AccountID", LinkToContent:=False, Type:=MsoDocProperties.msoPropertyTypeString, Value:=myitem.UserProperties("AccountID").Value)
                    .Add(Name:="ContactID", LinkToContent:=False, Type:=MsoDocProperties.msoPropertyTypeString, Value:=myitem.UserProperties("ContactID").Value)
                    .Add(Name:="OppID", LinkToContent:=False, Type:=MsoDocProperties.msoPropertyTypeString, Value:=myitem.UserProperties("OppID").Value)
                    .Add(Name:="Account Name", LinkToContent:=False, Type:=MsoDocProperties.msoPropertyTypeString, Value:=myitem.UserProperties("Account Name").Value)
                    .Add(Name:="Account Manager", LinkToContent:=False, Type:=MsoDocProperties.msoPropertyTypeString, Value:=myitem.UserProperties("Account Manager").Value)
                    .Add(Name:="Team", LinkToContent:=False, Type:=MsoDocProperties.msoPropertyTypeString, Value:=myitem.UserProperties("Team").Value)
                    .Add(Name:="Alignment", LinkToContent:=False, Type:=MsoDocProperties.msoPropertyTypeString, Value:=myitem.UserProperties("Alignment").Value)
                    .Add(Name:="Contact Name", LinkToContent:=False, Type:=MsoDocProperties.msoPropertyTypeString, Value:=myitem.UserProperties("Contact Name").Value)
                    .Add(Name:="Opportunity Name", LinkToContent:=False, Type:=MsoDocProperties.msoPropertyTypeString, Value:=myitem.UserProperties("Opportunity Name").Value)
                    .Add(name:="TargetFolder", LinkToContent:=False, Type:=MsoDocProperties.msoPropertyTypeString, Value:="Account Profiles\Documents")
                    .Add(Name:="Posted", LinkToContent:=False, Type:=MsoDocProperties.msoPropertyTypeBoolean, Value:=False)
                    If myitem.messageclass = "IPM.Contact.Account Contact" Then
                        .Add(Name:="Contact Name", LinkToContent:=False, Type:=MsoDocProperties.msoPropertyTypeString, Value:=myitem.Fullname)
                    End If
                End With
            End If
        End If
        ' Clearing MySelectedButton means the next use of the dialog does not inherit this mode.
        MySelectedButton = ""
        Me.Hide()
        Me.Close()
        MyBase.Dispose()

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
    ''' Finds the selected entry's index in SearchDropDowns and copies its six column names into the
    ''' grid headers. Old rows are cleared first because they belong to the previous definition. Any
    ''' error is swallowed, leaving the remaining headers as they were.
    ''' </summary>
    Private Sub SetColumns()
        Dim MyPos As Integer = 0

        Dim j As Integer = 0

        Try
            For MyPos = 0 To UBound(ListDropDown)
                'first loop thru to get position

                If SearchDropDown.Text = SearchDropDowns.Item(MyPos) Then
                    Exit For
                End If
            Next

            For j = 1 To 6
            Next
            lstItem.Rows.Clear()
            lstItem.Columns(0).HeaderText = MyCol1Name(MyPos).ToString
            lstItem.Columns(1).HeaderText = MyCol2Name(MyPos).ToString
            lstItem.Columns(2).HeaderText = MyCol3Name(MyPos).ToString
            lstItem.Columns(3).HeaderText = MyCol4Name(MyPos).ToString
            lstItem.Columns(4).HeaderText = MyCol5Name(MyPos).ToString
            lstItem.Columns(5).HeaderText = MyCol6Name(MyPos).ToString

        Catch
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the grid headers in step with the chosen entry.
    ''' </summary>
    Private Sub SearchDropDown_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.SelectedIndexChanged

        SetColumns()
    End Sub

    Private Sub SearchDropDown_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.SelectionChangeCommitted


    End Sub

    Private Sub SearchDropDown_ValueMemberChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchDropDown.ValueMemberChanged

    End Sub

    ''' <summary>
    ''' Fills a clause's placeholders. &lt;&lt;mString&gt;&gt; gets the search text, and
    ''' &lt;&lt;UpperLimit&gt;&gt; gets the text with its last character raised by one code point. A
    ''' clause can use the two as the bounds of a range holding every value that starts with the
    ''' text.
    ''' </summary>
    Private Function buildSearch(ByVal RestrictClause As String, ByVal pFunc As String, ByVal mString As String) As String
        On Error Resume Next
        Dim newString As String = ""
        Dim UL_mString As String
        Dim mystringlen As String
        Dim iTmp As Integer
        Dim i As Long
        Dim sstring2 As String
        Dim Mystring As String
        Dim bufflen As Long
        Dim stringnewLen As Integer
        Dim sC As Integer
        Dim [cChar] As String

        ' One leading and one trailing quote are removed.
        If InStr(mString, "'") = 1 Then
            mString = Mid(mString, 2, Len(Trim(mString)))

        End If
        If InStr(mString, "'") = Len(Trim(mString)) Then
            mString = Mid(mString, 1, Len(Trim(mString)) - 1)
        End If
        ' Example: Smith gives the upper limit Smiti. When the last letter is z or Z, a z is
        ' appended instead of incrementing, so Diaz gives Diazz.
        If UCase(ChrW(AscW(Mid$(mString, Len(mString), 1)))) = "Z" Then
            UL_mString = ChrW(AscW(Mid$(mString, Len(mString), 1))) & "z"
        Else
            UL_mString = ChrW(AscW(Mid$(mString, Len(mString), 1)) + 1)
        End If
        UL_mString = Mid(mString, 1, Len(mString) - 1) & UL_mString

        ' Remaining quotes pass through a ~ placeholder and come back as '', so any ~ in the
        ' configured clause also ends up as ''.
        mString = Replace(mString, "'", "~")
        UL_mString = Replace(UL_mString, "'", "~")
        newString = RestrictClause
        newString = Replace(newString, "<<mString>>", mString)
        newString = Replace(newString, "<<UpperLimit>>", UL_mString)

        newString = Replace(newString, "~", "''")
        buildSearch = newString
    End Function

    ''' <summary>
    ''' Enter in the search box runs the same search as the button.
    ''' </summary>
    Private Sub SearchString_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SearchString.KeyDown
        If e.KeyCode = Keys.Enter Then
            Button2_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Opens each selected row's item in its own Outlook window, finding it by the EntryID stored
    ''' in column 6.
    ''' </summary>
    Private Sub SelectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectButton.Click
        'Here we will create/open a new explorer to that folder
        Dim PathApplication As Outlook.Application = CreateObject("Outlook.Application")

        Dim selindex As Integer = lstItem.SelectedRows.Count
        For Each row In lstItem.SelectedRows

            Dim myitem As Object = PathApplication.Session.GetItemFromID(row.Cells.Item(6).Value.ToString(), System.Reflection.Missing.Value)
            myitem.display()

        Next
    End Sub


    ''' <summary>
    ''' Outlook runs as a single instance, so CreateObject reaches the running one.
    ''' </summary>
    Private Sub lstItem_CellContentDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstItem.CellDoubleClick
        Dim PathApplication As Outlook.Application = CreateObject("Outlook.Application")
        ' A double-click on a header has a RowIndex of -1 and is ignored.
        If e.RowIndex >= 0 Then
            Dim myitem As Object = PathApplication.Session.GetItemFromID(lstItem.Rows(e.RowIndex).Cells(6).Value.ToString(), System.Reflection.Missing.Value)
            myitem.display()
        End If
    End Sub

    ''' <summary>
    ''' Closes the dialog.
    ''' </summary>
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
End Class
