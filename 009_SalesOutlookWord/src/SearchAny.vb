' Implements a Windows Forms search dialog that looks up Outlook post items and either inserts
' their details into the active Word document or links them to it as custom document properties.
' The constructor reads sosystemfolder.ini from the user's application data folder and fills
' parallel per-search lists of column titles, MAPI field names, folder paths and restriction
' clauses, one entry per section whose "Display in" value mentions FIND. Choosing a search in the
' dropdown retitles the grid through SetColumns, and the search button turns the chosen clause
' into an Items.Restrict filter and fills the grid. A double-click on a row reopens that item by
' its entry ID and acts according to WhatButtonClicked, which the caller must set before the form
' loads.
Imports system
Imports system.io
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Data
Imports System.Collections.Specialized
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Word = Microsoft.Office.Interop.Word

Public Class SearchAny
    ''' <summary>
    ''' Column header titles, read from the ColumnName1 to ColumnName6 keys; entry i belongs to the
    ''' i-th entry of SearchDropDowns.
    ''' </summary>
    Public MyCol1Name As New ArrayList
    Public MyCol2Name As New ArrayList
    Public MyCol3Name As New ArrayList
    Public MyCol4Name As New ArrayList
    Public MyCol5Name As New ArrayList
    Public MyCol6Name As New ArrayList

    ''' <summary>
    ''' Property names for each grid column, read from FieldName1 to FieldName6; a value holding
    ''' "&amp;H" is treated as a property tag, one holding "schemas" as a full property URL, and
    ''' anything else as a named string property.
    ''' </summary>
    Public MyCol1Field As New ArrayList
    Public MyCol2Field As New ArrayList
    Public MyCol3Field As New ArrayList
    Public MyCol4Field As New ArrayList
    Public MyCol5Field As New ArrayList
    Public MyCol6Field As New ArrayList

    ''' <summary>
    ''' Values from FieldType1 to FieldType6, kept in step with the other per-search lists.
    ''' </summary>
    Public MyCol1Type As New ArrayList
    Public MyCol2Type As New ArrayList
    Public MyCol3Type As New ArrayList
    Public MyCol4Type As New ArrayList
    Public MyCol5Type As New ArrayList
    Public MyCol6Type As New ArrayList
    ''' <summary>
    ''' MyRestrictClause and MyFolderID hold each search's Items.Restrict template and its
    ''' backslash-separated folder path below the account profile folder, indexed like
    ''' SearchDropDowns.
    ''' </summary>
    Public MySearchString As New ArrayList
    Public MyRestrictClause As New ArrayList
    Public MyFolderID As New ArrayList
    ''' <summary>
    ''' Section names from the last ReadSections call, shared by every instance; the constructor and
    ''' SetColumns both loop over it.
    ''' </summary>
    Private Shared ListDropDown As String()
    ''' <summary>
    ''' Set by the Escape key and checked after each row of a running search, which yields to the
    ''' message loop so the key can be seen.
    ''' </summary>
    Public CancelLoop As Boolean
    ''' <summary>
    ''' Takes an unmanaged buffer so the null-separated list of section names survives marshalling;
    ''' a String buffer would stop at the first null.
    ''' </summary>
    <DllImport("kernel32.dll", EntryPoint:="GetPrivateProfileSectionNames")>
    Public Shared Function GetPrivateProfileSectionNames(ByVal lpszReturnBuffer As IntPtr, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    End Function

    ''' <summary>
    ''' The ANSI form fills a pre-sized String buffer in place and returns the number of characters
    ''' copied, so callers cut the result with Substring(0, returned count).
    ''' </summary>
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Private Declare Function GetPrivateProfileSection Lib "kernel32" Alias "GetPrivateProfileSectionA" (ByVal lpAppName As String, ByVal lpReturnedString As String, ByVal nSize As Long, ByVal lpName As String) As Long
    ''' <summary>
    ''' Names of the searches shown in the dropdown, in the order they were added; its position is
    ''' the index into every MyCol and My list.
    ''' </summary>
    Private Shared SearchDropDowns As New ArrayList
    ''' <summary>
    ''' Filled by LoadFindToolbarDropdown with one row per FIND section: section name,
    ''' FindDefinition value, Folder Name value.
    ''' </summary>
    Public gForms2(,) As Object
    ''' <summary>
    ''' Chosen by the caller: "Insert Account", "Insert Contact" or "Link"; it sets the dropdown
    ''' state on load and the action taken on double-click.
    ''' </summary>
    Public WhatButtonClicked As String
    Private Declare Ansi Function GetSections Lib "kernel32.dll" Alias "GetPrivateProfileSectionNamesA" (ByVal lpszReturnBuffer As System.Text.StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer


    ''' <summary>
    ''' Escape (character 27) asks a running search to stop at its next row and tells the user the
    ''' search was cancelled.
    ''' </summary>
    Private Sub SearchAny_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        If e.KeyChar = Chr(27) Then
            CancelLoop = True
            lblCancel.Text = "Cancel"

            MsgBox("Search Canceled", MsgBoxStyle.Exclamation, "SalesOutlook")
        End If
    End Sub

    ''' <summary>
    ''' Load only adjusts the dropdown for the requested action, because the constructor has already
    ''' filled it and selected "Account Profiles".
    ''' </summary>
    Private Sub SearchAny_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim mOutlook0 As Outlook.Application = CreateObject("Outlook.application")

        ' CreateSubKey opens the key, creating it when absent, so the reads below yield empty
        ' strings rather than failing on a first run.
        Dim mKey0 As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")

        Dim AccountProfileFolderID As String = Convert.ToString(mKey0.GetValue("AccountProfileFolderID"))
        Dim SalesOutlookStoreID As String = Convert.ToString(mKey0.GetValue("SalesOutlookStoreID"))
        mKey0.Close()
        On Error Resume Next
        ' The dropdown stays locked unless the action is "Link"; for "Insert Account" the
        ' constructor's "Account Profiles" choice is kept.
        SearchDropDown.Enabled = False
        lstItem.MultiSelect = False
        Dim xParentFolder As Outlook.Folder
        xParentFolder = mOutlook0.GetNamespace("MAPI").GetFolderFromID(AccountProfileFolderID, SalesOutlookStoreID)
        Select Case WhatButtonClicked
            Case "Insert Account"
            Case "Insert Contact"
                ' Setting the text does not raise SelectedIndexChanged, so SetColumns is called
                ' directly to retitle the grid for contacts.
                SearchDropDown.Text = "Contacts"
                SetColumns()
                Exit Sub 'passthrough for now'
            Case "Link"
                SearchDropDown.Enabled = True
        End Select

    End Sub
    Sub RefreshSearchList()


    End Sub

    ''' <summary>
    ''' Builds every per-search list from sosystemfolder.ini before the form is shown. Each FIND
    ''' section names, through its FindDefinition key, a second section that holds the six column
    ''' titles, fields and types, the folder path and the restriction clause.
    ''' </summary>
    Sub New()
        CancelLoop = False
        InitializeComponent()

        Dim strAppDataPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        Dim xResult As String
        Dim strValue As String
        Dim lngRet As Integer
        Dim strKey As String
        ' Create an instance of Microsoft Outlook
        Dim mOutlook1 As New Outlook.Application
        Dim intHowMany As Integer = 0
        Dim mKey0 As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")

        Dim AccountProfileFolderID As String = Convert.ToString(mKey0.GetValue("AccountProfileFolderID"))
        Dim SalesOutlookStoreID As String = Convert.ToString(mKey0.GetValue("SalesOutlookStoreID"))
        Dim xParentFolder As Outlook.Folder
        Try
            xParentFolder = mOutlook1.GetNamespace("MAPI").GetFolderFromID(AccountProfileFolderID, SalesOutlookStoreID)
        Catch ex As Exception
        End Try
        Dim SystemFolderID As String = Convert.ToString(mKey0.GetValue("SystemFolderID"))
        mKey0.Close()

        ' ReadSections stores the section names in the shared ListDropDown that the loop below
        ' walks.
        Call ReadSections(strAppDataPath & "\sosystemfolder.ini")

        Dim X As Integer
        ' The names are split on nulls from a buffer that ends with a null, so the last token is
        ' empty; stopping one short skips it, e.g. "A\0B\0" gives A, B and "", and X runs 0 to 1.
        For X = 0 To UBound(ListDropDown) - 1
            ' A fresh 4096-space buffer is handed to the ANSI call each time; only the first
            ' xResult characters are valid afterwards.
            strValue = Space(4096)
            lngRet = Len(strValue)

            xResult = GetPrivateProfileString(ListDropDown(X), "Display in", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
            ' Matching is case-insensitive and by substring, so "Find, Toolbar" or "find" both
            ' qualify a section.
            If InStr(1, UCase(strValue.Substring(0, xResult)), "FIND") > 0 Then

                SearchDropDown.Items.Add(ListDropDown(X)).ToString()
                ' The Account Profiles search becomes the initial dropdown choice that SetColumns
                ' and the search use.
                If ListDropDown(X) = "Account Profiles" Then
                    SearchDropDown.Text = "Account Profiles"
                    xResult = GetPrivateProfileString(ListDropDown(X), "FindDefinition", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))

                    strKey = strValue.Substring(0, xResult)
                    xResult = GetPrivateProfileString(strKey, "ColumnName1", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))

                End If
                ' FindDefinition holds the name of the section that describes this search; all
                ' reads below use that section.
                xResult = GetPrivateProfileString(ListDropDown(X), "FindDefinition", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))

                strKey = strValue.Substring(0, xResult)
                ' The name is added here and one value to every list below, in the same pass,
                ' which keeps all lists the same length and index i pointing to the same search;
                ' adding or skipping a read in only one list would misalign them.
                SearchDropDowns.Add(ListDropDown(X).ToString())

                xResult = GetPrivateProfileString(strKey, "ColumnName1", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol1Name.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "ColumnName2", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol2Name.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "ColumnName3", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol3Name.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "ColumnName4", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol4Name.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "ColumnName5", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol5Name.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "ColumnName6", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol6Name.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "FieldName1", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol1Field.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "FieldName2", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol2Field.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "FieldName3", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol3Field.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "FieldName4", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol4Field.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "FieldName5", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol5Field.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "FieldName6", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol6Field.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "FieldType1", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol1Type.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "FieldType2", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol2Type.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "FieldType3", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol3Type.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "FieldType4", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol4Type.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "FieldType5", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol5Type.Add(strValue.Substring(0, xResult).ToString())

                xResult = GetPrivateProfileString(strKey, "FieldType6", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyCol6Type.Add(strValue.Substring(0, xResult).ToString())

                ' Folderpath is walked segment by segment from the account profile folder when the
                ' search runs.
                xResult = GetPrivateProfileString(strKey, "Folderpath", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyFolderID.Add(strValue.Substring(0, xResult).ToString())

                ' The template may hold <<mString>> and <<UpperLimit>> placeholders filled in when
                ' the search runs.
                xResult = GetPrivateProfileString(strKey, "RestrictionClause", "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                MyRestrictClause.Add(strValue.Substring(0, xResult).ToString())


            End If
        Next X
        ' ---------END FOR LOOP--------------------'
        Try

        Catch ex As Exception

        End Try

        ' The lists are complete here, so the grid can be titled for the preselected search.
        SetColumns()


    End Sub


    ''' <summary>
    ''' Returns every value of the INI section FolderName as an object array in key order, or a
    ''' single "No Cache Values" element when the section is missing or empty.
    ''' </summary>
    Public Function GetViewDef(ByVal FolderName As String)
        Dim strAppDataPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        Dim strValue As String
        Dim strKey As String
        Dim xResult As String
        Dim arrValues() As Object
        On Error Resume Next
        strValue = Space(4096)
        Dim lngRet As Long

        Dim Result As Long
        lngRet = Len(strValue)

        ' A Nothing key name makes the API return all key names of the section, each ending in a
        ' null.
        Result = GetPrivateProfileString(FolderName, Nothing, "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))

        If Result > 0 Then
            ' Dropping the last character removes the final null so Split yields only real key
            ' names, e.g. "K1\0K2\0" becomes K1 and K2.
            strValue = strValue.Substring(0, Result - 1)
            Dim Ret() As String = Split(strValue, vbNullChar)
            ReDim arrValues(UBound(Ret))
            Dim lSections2 As Long
            Dim lSection2 As Long

            For lSection2 = 0 To UBound(Ret)
                ' Each value read gets a larger 8192-character buffer, and the result is cut to
                ' the length the API reports.
                strValue = Space(8192)
                lngRet = Len(strValue)
                xResult = GetPrivateProfileString(FolderName, Ret(lSection2), "", strValue, lngRet, (strAppDataPath & "\sosystemfolder.ini"))
                arrValues(lSection2) = strValue.Substring(0, xResult)
            Next
        Else
            strValue = "No Cache Values"
            ReDim arrValues(0)
            arrValues(0) = strValue
        End If
        GetViewDef = arrValues

    End Function


    ''' <summary>
    ''' Fills gForms2 with a row for each section whose "Display in" value contains FIND, holding
    ''' its name, FindDefinition and Folder Name, in INI order.
    ''' </summary>
    Friend Sub LoadFindToolbarDropdown()

        On Error Resume Next
        Dim strAppDataPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"        ' Load up dropdowns here----'
        Dim stRetval As Long
        Dim strProfiles As String
        ' This local ListDropDown hides the shared field, so this method leaves the list used by
        ' the constructor and SetColumns unchanged.
        Dim ListDropDown
        Dim strValue As String
        stRetval = 4096
        strProfiles = Space(stRetval)
        Dim xResult As String
        Dim returnbuffer As String = Space(4096)
        ' The space-filled string only sizes the unmanaged buffer; it is freed right after the
        ' names are copied out.
        Dim profilesPtr As IntPtr = Marshal.StringToHGlobalAnsi(strProfiles)
        stRetval = GetPrivateProfileSectionNames(profilesPtr, CInt(stRetval), strAppDataPath & "\sosystemfolder.ini")
        strProfiles = Marshal.PtrToStringAnsi(profilesPtr, CInt(stRetval))
        Marshal.FreeHGlobal(profilesPtr)
        ' Cutting the final character drops the trailing null, so Split gives exactly one token
        ' per section name.
        strProfiles = strProfiles.Substring(0, stRetval - 1)
        ListDropDown = Split(strProfiles, vbNullChar)
        Dim descriptions
        ' Sized for every section, since how many match is unknown until the loop ends; only the
        ' first intHowMany rows are filled.
        descriptions = New Object(UBound(ListDropDown), 2) {}
        Dim intHowMany As Long

        Dim X, X1 As Long
        intHowMany = 0
        For X = 0 To 0 + UBound(ListDropDown)
            Dim res As String = Space(512)
            Dim v As Integer = Len(res)
            Dim strKey As String = ListDropDown(X)

            xResult = GetPrivateProfileString(strKey, "Display in", "", res, v, (strAppDataPath & "\sosystemfolder.ini"))
            If InStr(1, UCase(res.Substring(0, xResult)), "FIND") > 0 Then
                strKey = ListDropDown(X)
                xResult = GetPrivateProfileString(strKey, "FindDefinition", "", res, v, (strAppDataPath & "\sosystemfolder.ini"))
                descriptions(intHowMany, 0) = ListDropDown(X)
                descriptions(intHowMany, 1) = res.Substring(0, xResult)
                strKey = ListDropDown(X)

                xResult = GetPrivateProfileString(strKey, "Folder Name", "", res, v, (strAppDataPath & "\sosystemfolder.ini"))
                descriptions(intHowMany, 2) = res.Substring(0, xResult)
                intHowMany = intHowMany + 1
            End If
        Next
        Dim descriptions2
        ' Copies the filled rows into an array of exactly intHowMany rows, e.g. 3 of 10 sections
        ' matching gives a 3-by-3 array.
        descriptions2 = New Object(intHowMany - 1, 2) {}
        For X = 0 To 0 + intHowMany - 1
            descriptions2(X, 0) = descriptions(X, 0)
            descriptions2(X, 1) = descriptions(X, 1)
            descriptions2(X, 2) = descriptions(X, 2)
        Next X

        If IsArray(descriptions2) Then
            gForms2 = descriptions2
        Else
            gForms2 = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Reads all section names of the INI file at inipath into the shared ListDropDown and returns
    ''' the token count, including the empty token left by the trailing null.
    ''' </summary>
    Public Function ReadSections(ByVal inipath As String) As String
        Dim sec As New StringCollection
        ' The buffer is 4096 characters; names beyond that are cut off by the API.
        Dim retPtr As IntPtr = Marshal.StringToHGlobalAnsi(New String(ChrW(0), 4096))
        Dim size As Integer = GetPrivateProfileSectionNames(retPtr, 4096, inipath)

        ' size excludes the list's final null but includes the null after the last name, so the
        ' string ends with a null and Split adds an empty last token.
        Dim res As String = Marshal.PtrToStringAnsi(retPtr, size)
        Marshal.FreeHGlobal(retPtr)

        Dim sb As New StringBuilder()

        Dim Tokens() As String
        Dim Delimiters() As String
        Dim n As Integer

        Tokens = Split(res, vbNullChar)
        ListDropDown = Tokens

        Return Tokens.Length

    End Function

    ''' <summary>
    ''' Runs the chosen search: finds its index, walks to its folder, builds the filter from the
    ''' template and the search text, then adds a grid row per matching item until done or
    ''' cancelled.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles SearchButton.Click
        Dim index As Integer = 0
        SearchButton.Text = "Searching..."
        SearchButton.Refresh()
        CancelLoop = False
        lstItem.Rows.Clear()
        ' The dropdown text is matched against the names in the order they were added; when
        ' nothing matches, index ends equal to SearchDropDowns.Count.
        For index = 0 To SearchDropDowns.Count - 1
            If SearchDropDown.Text = SearchDropDowns(index) Then
                Exit For
            End If
        Next

        If SearchString.Text = "" Then
        End If

        Dim mOutlook0 As New Outlook.Application

        ' The store ID and folder IDs locate the account profile folder; EnableDesktopSearch
        ' decides how Like clauses are rewritten.
        Dim mKey0 As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\\Outlook\\Options\\SalesOutlook")

        Dim AccountProfileFolderID As String = Convert.ToString(mKey0.GetValue("AccountProfileFolderID"))
        Dim SalesOutlookStoreID As String = Convert.ToString(mKey0.GetValue("SalesOutlookStoreID"))
        Dim EnableDesktopSearch As String = Convert.ToString(mKey0.GetValue("EnableDesktopSearch"))
        Dim SystemFolderID As String = Convert.ToString(mKey0.GetValue("SystemFolderID"))
        mKey0.Close()
        On Error Resume Next
        Dim xParentFolder As Outlook.Folder
        xParentFolder = mOutlook0.Session.GetFolderFromID(AccountProfileFolderID, SalesOutlookStoreID)
        Dim xSystemFolder As Outlook.Folder
        xSystemFolder = mOutlook0.Session.GetFolderFromID(SystemFolderID, SalesOutlookStoreID)
        Dim filter As String = "@SQL=""urn:schemas:httpmail:subject"" = 'IPM.Post.SalesOutlookSetup'"
        ' Example: a Folderpath of "Account Profiles\Contacts" steps over the first segment,
        ' because the walk already starts in the account profile folder, and descends into its
        ' Contacts subfolder.
        Dim mFolderpath = Split(MyFolderID(index), "\")
        Dim mFolderIndex As Integer = 0
        Dim xFolder As Outlook.MAPIFolder = xParentFolder
        For mFolderIndex = 0 To UBound(mFolderpath)
            If mFolderpath(mFolderIndex) = "Account Profiles" Then
                Continue For
            End If
            xFolder = xFolder.Folders(mFolderpath(mFolderIndex))
        Next mFolderIndex
        Dim outlookItemRestrict As Outlook.Items = Nothing

        Dim mRestrictClause As String
        Dim mFilter As String
        mRestrictClause = MyRestrictClause(index)
        mFilter = Replace(mRestrictClause, "'", "''")
        mFilter = Replace(SearchString.Text, "'", "''")
        mFilter = Trim(mFilter)
        ' With desktop search on, Like comparisons become ci_phrasematch and the % wildcards next
        ' to quotes are removed, e.g. "x like '%<<mString>>%'" becomes "x ci_phrasematch
        ' '<<mString>>'".
        If EnableDesktopSearch = "1" Then
            mRestrictClause = Replace(mRestrictClause, "Like", "ci_phrasematch")
            mRestrictClause = Replace(mRestrictClause, "like", "ci_phrasematch")
            mRestrictClause = Replace(mRestrictClause, "LIKE", "ci_phrasematch")
            mRestrictClause = Replace(mRestrictClause, "'%", "'")
            mRestrictClause = Replace(mRestrictClause, "%'", "'")

        End If
        ' A template containing "SQL" is filled in directly with the search text, its single
        ' quotes doubled so they stay inside the quoted literal.
        If InStr(mRestrictClause, "SQL") > 0 Then
            mRestrictClause = Replace(mRestrictClause, "<<mString>>", mFilter)

        End If
        ' Every other template goes through buildSearch, which also supplies the upper bound for
        ' range comparisons.
        If InStr(mRestrictClause, "SQL") = 0 Then
            mRestrictClause = buildSearch(mRestrictClause, "Search", Trim(SearchString.Text))
        End If

        ' Restrict returns only the items of the target folder that satisfy the finished clause.
        outlookItemRestrict = xFolder.Items.Restrict(mRestrictClause)

        Dim outlookPostItem As Outlook.PostItem = Nothing

        lstItem.ClearSelection()

        Dim MyDataSet As New DataSet()
        Dim currentRow As Integer = 0

        ' A named property written as "{guid},Name" becomes "{guid}/Name", the form expected after
        ' the mapi/string/ prefix.
        Dim mCol1Field As String = Replace(MyCol1Field(index), ",", "/")
        Dim mCol2Field As String = Replace(MyCol2Field(index), ",", "/")
        Dim mCol3Field As String = Replace(MyCol3Field(index), ",", "/")
        Dim mCol4Field As String = Replace(MyCol4Field(index), ",", "/")
        Dim mCol5Field As String = Replace(MyCol5Field(index), ",", "/")
        Dim mCol6Field As String = Replace(MyCol6Field(index), ",", "/")

        Dim mCol1Type As String
        Dim mCol2Type As String
        Dim mCol3Type As String
        Dim mCol4Type As String
        Dim mCol5Type As String
        Dim mCol6Type As String

        ' A field with "&H" is a property tag and uses the proptag namespace; all other fields are
        ' treated as named string properties.
        If InStr(MyCol1Field(index), "&H") > 0 Then
            mCol1Type = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            mCol1Type = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol2Field(index), "&H") > 0 Then
            mCol2Type = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            mCol2Type = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol3Field(index), "&H") > 0 Then
            mCol3Type = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            mCol3Type = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol4Field(index), "&H") > 0 Then
            mCol4Type = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            mCol4Type = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol5Field(index), "&H") > 0 Then
            mCol5Type = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            mCol5Type = "http://schemas.microsoft.com/mapi/string/"
        End If
        If InStr(MyCol6Field(index), "&H") > 0 Then
            mCol6Type = "http://schemas.microsoft.com/mapi/proptag/"
        Else
            mCol6Type = "http://schemas.microsoft.com/mapi/string/"
        End If

        ' "&H" is turned into "0x", so a tag such as "&H" followed by eight hex digits becomes
        ' "0x" plus the same digits after the proptag prefix.
        mCol1Field = Trim(Replace(mCol1Field, "&H", "0x"))
        mCol2Field = Trim(Replace(mCol2Field, "&H", "0x"))
        mCol3Field = Trim(Replace(mCol3Field, "&H", "0x"))
        mCol4Field = Trim(Replace(mCol4Field, "&H", "0x"))
        mCol5Field = Trim(Replace(mCol5Field, "&H", "0x"))
        mCol6Field = Trim(Replace(mCol6Field, "&H", "0x"))

        ' A field that already names a schema URL is used whole as the property name, and the
        ' field part is blanked so nothing is appended.
        If InStr(MyCol1Field(index), "schemas") > 0 Then
            mCol1Type = MyCol1Field(index)
            mCol1Field = ""
        End If
        If InStr(MyCol2Field(index), "schemas") > 0 Then
            mCol2Type = MyCol2Field(index)
            mCol2Field = ""
        End If
        If InStr(MyCol3Field(index), "schemas") > 0 Then
            mCol3Type = MyCol3Field(index)
            mCol3Field = ""
        End If
        If InStr(MyCol4Field(index), "schemas") > 0 Then
            mCol4Type = MyCol4Field(index)
            mCol4Field = ""
        End If
        If InStr(MyCol5Field(index), "schemas") > 0 Then
            mCol5Type = MyCol5Field(index)
            mCol5Field = ""
        End If
        If InStr(MyCol6Field(index), "schemas") > 0 Then
            mCol6Type = MyCol6Field(index)
            mCol6Field = ""
        End If

        ' Rows are added in the order Restrict returns the items; columns 0 to 5 show the six
        ' configured properties.
        For Each objD In outlookItemRestrict
            ' DoEvents lets the Escape key press be handled during the loop so CancelLoop can be
            ' set.
            System.Windows.Forms.Application.DoEvents()
            lstItem.Rows.Add()
            lstItem.Rows(currentRow).Cells(0).Value = objD.PropertyAccessor.GetProperty(mCol1Type & mCol1Field)
            lstItem.Rows(currentRow).Cells(1).Value = objD.PropertyAccessor.GetProperty(mCol2Type & mCol2Field)
            lstItem.Rows(currentRow).Cells(2).Value = objD.PropertyAccessor.GetProperty(mCol3Type & mCol3Field)
            lstItem.Rows(currentRow).Cells(3).Value = objD.PropertyAccessor.GetProperty(mCol4Type & mCol4Field)
            lstItem.Rows(currentRow).Cells(4).Value = objD.PropertyAccessor.GetProperty(mCol5Type & mCol5Field)
            lstItem.Rows(currentRow).Cells(5).Value = objD.PropertyAccessor.GetProperty(mCol6Type & mCol6Field)
            ' The hidden seventh cell keeps the entry ID, which the double-click handler uses to
            ' reopen the item.
            lstItem.Rows(currentRow).Cells(6).Value = objD.entryid
            lstItem.Refresh()
            Me.Activate()
            ' Checked after the row is filled, so a cancelled search keeps the row it was on when
            ' Escape was pressed.
            If CancelLoop = True Then
                Exit For
            End If
            currentRow = currentRow + 1
        Next
        SearchButton.Text = "Search"
        SearchButton.Refresh()
    End Sub

    Private Sub SearchDropDown_CausesValidationChanged(sender As Object, e As EventArgs) Handles SearchDropDown.CausesValidationChanged

    End Sub

    Private Sub SearchDropDown_Click(sender As Object, e As EventArgs) Handles SearchDropDown.Click

    End Sub

    Private Sub SearchDropDown_DisplayMemberChanged(sender As Object, e As EventArgs) Handles SearchDropDown.DisplayMemberChanged

    End Sub

    Private Sub SearchDropDown_FormatInfoChanged(sender As Object, e As EventArgs) Handles SearchDropDown.FormatInfoChanged

    End Sub

    Private Sub SearchDropDown_Leave(sender As Object, e As EventArgs) Handles SearchDropDown.Leave

    End Sub

    Private Sub SearchDropDown_MouseClick(sender As Object, e As MouseEventArgs) Handles SearchDropDown.MouseClick

    End Sub

    ''' <summary>
    ''' Retitles the six grid columns for the search selected in the dropdown and clears earlier
    ''' results.
    ''' </summary>
    Private Sub SetColumns()
        ' set columns on the datagrid'
        Dim index As Integer = 0
        Try
            ' The bound comes from ListDropDown, which can hold more names than SearchDropDowns;
            ' reading past the end throws, and the empty Catch then leaves the headers as they
            ' were.
            For index = 0 To UBound(ListDropDown)
                If SearchDropDown.Text = SearchDropDowns(index) Then
                    Exit For
                End If
            Next
            Dim Col As Integer = 0
            For Col = 1 To 6
            Next
            lstItem.Rows.Clear()
            lstItem.Columns(0).HeaderText = MyCol1Name(index).ToString
            lstItem.Columns(1).HeaderText = MyCol2Name(index).ToString
            lstItem.Columns(2).HeaderText = MyCol3Name(index).ToString
            lstItem.Columns(3).HeaderText = MyCol4Name(index).ToString
            lstItem.Columns(4).HeaderText = MyCol5Name(index).ToString
            lstItem.Columns(5).HeaderText = MyCol6Name(index).ToString

        Catch
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Each new dropdown choice clears the grid and shows that search's column titles.
    ''' </summary>
    Private Sub SearchDropDown_SelectedIndexChanged(sender As Object, e As EventArgs) Handles SearchDropDown.SelectedIndexChanged
        SetColumns()
    End Sub

    Private Sub SearchDropDown_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles SearchDropDown.SelectionChangeCommitted

    End Sub

    Private Sub SearchDropDown_ValueMemberChanged(sender As Object, e As EventArgs) Handles SearchDropDown.ValueMemberChanged

    End Sub

    ''' <summary>
    ''' Fills a restriction template with a search string and an exclusive upper bound one character
    ''' above it, so a range test such as "&gt;= mString And &lt; UpperLimit" matches values
    ''' starting with the text.
    ''' </summary>
    Private Function buildSearch(RestrictClause As String, pFunc As String, mString As String) As String
        Dim myLoc As Integer
        Dim myLoc2 As Integer
        Dim strOldType As String
        Dim strOldLength As String
        Dim strOldField As String
        Dim lenString As Integer
        Dim UpperLimit As String
        Dim returnValue As String = ""
        On Error Resume Next

        ' One leading and one trailing quote are stripped, e.g. "'abc'" becomes "abc'" and then
        ' "abc".
        If InStr(mString, "'") = 1 Then
            mString = Mid(mString, 2, Len(Trim(mString)))
        End If
        If InStr(mString, "'") = Len(Trim(mString)) Then
            mString = Mid(mString, 1, Len(Trim(mString)) - 1)
        End If
        ' The last character is raised by one code point for the bound, e.g. "Smi" gives "Smj"; a
        ' final z or Z instead gets a "z" added, e.g. "Liz" gives "Lizz".
        If UCase(ChrW(AscW(Mid(mString, Len(mString), 1)))) = "Z" Then

            UpperLimit = ChrW(AscW(Mid(mString, Len(mString), 1))) & "z"
        Else
            UpperLimit = ChrW(AscW(Mid(mString, Len(mString), 1)) + 1)
        End If
        ' The bound keeps every character before the last one unchanged.
        UpperLimit = Mid(mString, 1, Len(mString) - 1) & UpperLimit
        ' Quotes in the values are swapped for tildes before substitution and turned into doubled
        ' quotes afterwards, so only inserted text is escaped and the template's own quotes stay
        ' single; any tilde already in the template or text also becomes two quotes.
        mString = Replace(mString, "'", "~")
        UpperLimit = Replace(UpperLimit, "'", "~")
        returnValue = RestrictClause
        returnValue = Replace(returnValue, "<<mString>>", mString)
        returnValue = Replace(returnValue, "<<UpperLimit>>", UpperLimit)
        returnValue = Replace(returnValue, "~", "''")
        Return returnValue
    End Function

    ''' <summary>
    ''' Enter in the search box runs the same search as the button.
    ''' </summary>
    Private Sub SearchString_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SearchString.KeyDown
        If (e.KeyCode = Keys.Enter) Then
            Call Button2_Click(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Opens each selected row's item by the entry ID stored in the seventh cell.
    ''' </summary>
    Private Sub SelectButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim application As New Outlook.Application()
        Dim rowCount As Integer = lstItem.SelectedRows.Count()
        For Each row In lstItem.SelectedRows
            Dim item = application.Session.GetItemFromID(row.Cells(6).Value.ToString())
        Next
    End Sub

    ''' <summary>
    ''' Acts on the double-clicked row according to WhatButtonClicked: inserts an address block at
    ''' the Word selection for the insert actions, or copies the item's user properties into the
    ''' document for "Link".
    ''' </summary>
    Private Sub lstItem_CellContentDoubleClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstItem.CellDoubleClick
        On Error Resume Next
        Dim prps As Microsoft.Office.Core.DocumentProperties
        Dim application As Outlook.Application = New Outlook.Application

        Dim doc As Word.Document
        ' The active document at the moment of the double-click receives the text or properties.
        doc = Globals.ThisAddIn.Application.ActiveDocument
        Dim lstItem1 As Outlook.PostItem


        ' A negative row index is the header row, which is ignored.
        If e.RowIndex >= 0 Then
            Dim msg
            msg = application.Session.GetItemFromID(lstItem.Rows(e.RowIndex).Cells(6).Value.ToString())
            Dim insertText As String = ""
            ' QAccount is tried first and AccountNumbertxt second; an empty or numerically zero
            ' value counts as missing, e.g. "0" or "0.0" moves on to the next field, and if both
            ' are missing the line reads "Account Number: None".
            insertText = msg.UserProperties("QAccount").Value           ' See if this is an account or a contact-'
            If insertText = "" OrElse (IsNumeric(insertText) AndAlso CDbl(insertText) = 0) Then
                insertText = msg.userproperties("AccountNumbertxt").value           ' See if this is an account or a contact-'
                If insertText = "" OrElse (IsNumeric(insertText) AndAlso CDbl(insertText) = 0) Then
                    insertText = "Account Number: None"
                Else
                    insertText = "Account Number: " & msg.userproperties("AccountNumbertxt").value
                End If
            Else
                insertText = "Account Number: " & msg.UserProperties("QAccount").Value & ""
            End If

            Select Case WhatButtonClicked
                Case "Insert Account"
                    ' Chr(11) is a line break within a paragraph in Word, so the name, address,
                    ' phone and account number lines stay in one paragraph.
                    insertText = msg.Subject + Chr(11) + msg.UserProperties("AccountAddress1").Value + Chr(11) + msg.UserProperties("AccountCity").Value + ", " + msg.UserProperties("AccountState").Value + " " + msg.UserProperties("Accountzip").Value + Chr(11) + msg.UserProperties("AccountCountry").Value + Chr(11) + "Phone: " + msg.UserProperties("AccountPhone").Value + Chr(11) + insertText
                Case "Insert Contact"
                    ' The contact form uses the built-in business address and phone fields,
                    ' followed by the account number line built above.
                    insertText = msg.FullName + Chr(11) + msg.CompanyName + Chr(11) + msg.BusinessAddressStreet + Chr(11) + msg.BusinessAddressCity + ", " + msg.BusinessAddressState + " " + msg.BusinessAddressPostalCode + Chr(11) + msg.BusinessAddressCountry + Chr(11) + "Phone: " + msg.BusinessTelephoneNumber + Chr(11) + insertText
                Case "Link"

            End Select
            ' The insert actions add the text after the selection and move the cursor down; "Link"
            ' changes only the document properties, and both paths close the dialog.
            If WhatButtonClicked <> "Link" Then
                doc.Application.Selection.InsertAfter(insertText)
                doc.Application.Selection.MoveDown()
                doc.Activate()
                Me.Hide()
                Me.Close()
                MsgBox("Information Inserted into Document", vbInformation, "SalesOutlook Word")
            Else

                AddCustomProperties(doc.CustomDocumentProperties, msg)
                Me.Hide()
                Me.Close()
                MsgBox("Information Associated to Document", vbInformation, "SalesOutlook Word")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Closes the dialog without acting on a selection.
    ''' </summary>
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

    Private Sub SearchAny_TextChanged(sender As Object, e As EventArgs) Handles Me.TextChanged

    End Sub

    ''' <summary>
    ''' Replaces all custom properties of the active document with copies of the item's user
    ''' properties, then adds Posted set to False and DocumentType set to "Word".
    ''' </summary>
    Private Sub AddCustomProperties(ByVal prps As Microsoft.Office.Core.DocumentProperties, ByVal msg As Object)
        Dim doc As Word.Document
        doc = Globals.ThisAddIn.Application.ActiveDocument
        On Error Resume Next
        Dim docProp As Microsoft.Office.Core.DocumentProperty
        Dim myCustomProps As Microsoft.Office.Core.DocumentProperties
        myCustomProps = Globals.ThisAddIn.Application.ActiveDocument.CustomDocumentProperties

        ' Existing custom properties are removed first so fields from an earlier link do not
        ' remain next to the new item's fields.
        For Each docProp In Globals.ThisAddIn.Application.ActiveDocument.CustomDocumentProperties
            docProp.Delete() 'Deletes the current Custom Property
        Next docProp

        ' Outlook user properties are numbered from 1, so the loop runs 1 to Count.
        For curidx = 1 To msg.userproperties.count

            '-------------------------FLAG METHOD------------------------
            Select Case msg.userproperties(curidx).Type
                ' Currency and Number map to Float, Integer and Percent to Number, DateTime to
                ' Date, Text to String and YesNo to Boolean; properties of any other type are not
                ' copied.
                Case Outlook.OlUserPropertyType.olCurrency
                    myCustomProps.Add(msg.userproperties(curidx).name, False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeFloat, msg.userproperties(curidx).value)
                    'it is Currency- 
                Case Outlook.OlUserPropertyType.olInteger
                    myCustomProps.Add(msg.userproperties(curidx).name, False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeNumber, msg.userproperties(curidx).value)
                Case Outlook.OlUserPropertyType.olDateTime
                    myCustomProps.Add(msg.userproperties(curidx).name, False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeDate, msg.userproperties(curidx).value)
                Case Outlook.OlUserPropertyType.olNumber
                    myCustomProps.Add(msg.userproperties(curidx).name, False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeFloat, msg.userproperties(curidx).value)
                Case Outlook.OlUserPropertyType.olPercent
                    myCustomProps.Add(msg.userproperties(curidx).name, False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeNumber, msg.userproperties(curidx).value)
                Case Outlook.OlUserPropertyType.olText
                    myCustomProps.Add(msg.userproperties(curidx).name, False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, msg.userproperties(curidx).value)
                Case Outlook.OlUserPropertyType.olYesNo
                    myCustomProps.Add(msg.userproperties(curidx).name, False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeBoolean, msg.userproperties(curidx).value)
                Case Else
            End Select 'end case
        Next
        ' These two fixed properties are added after the copied ones, whatever the item held.
        myCustomProps.Add("Posted", False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeBoolean, False)
        myCustomProps.Add("DocumentType", False, Microsoft.Office.Core.MsoDocProperties.msoPropertyTypeString, "Word")
        msg = Nothing
        myCustomProps = Nothing
    End Sub
    Private Sub lstItem_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles lstItem.CellContentClick

    End Sub
End Class
