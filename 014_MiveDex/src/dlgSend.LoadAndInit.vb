' Builds a send dialog for an Outlook add-in around one mail item. The constructor chooses the
' item from the open inspector, an inline reply or the first selected item. It lists the sender
' and every recipient as SMTP addresses, and loads find definitions from sosystemfolder.ini under
' APPDATA\SalesOutlook. ReadSections must run first because it fills the shared ListDropDown array
' the constructor loops over. Each find-enabled section adds one dropdown entry plus one element,
' at the same index, to every MyCol*, MyFolderID and MyRestrictClause list, so these lists stay
' parallel. GetViewDef and LoadFindToolbarDropdown read the same file name from APPDATA\JalviLin
' instead, and the latter publishes its results through gForms2.
Imports System.Text
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports System.Net.Mail
Imports MadMilkman.Ini
Imports System.Linq
Imports MetroFramework
Imports MetroFramework.Forms
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class dlgSend
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' One entry per find-enabled INI section, in the order the constructor meets them; the other
    ''' MyCol*Name, MyCol*Field and MyCol*Type lists hold ColumnName2-6, FieldName1-6 and
    ''' FieldType1-6 for that same section at the same index.
    ''' </summary>
    Public MyCol1Name As ArrayList = New ArrayList()
    Public MyCol2Name As ArrayList = New ArrayList()
    Public MyCol3Name As ArrayList = New ArrayList()
    Public MyCol4Name As ArrayList = New ArrayList()
    Public MyCol5Name As ArrayList = New ArrayList()
    Public MyCol6Name As ArrayList = New ArrayList()
    Public MyCol1Field As ArrayList = New ArrayList()
    Public MyCol2Field As ArrayList = New ArrayList()
    Public MyCol3Field As ArrayList = New ArrayList()
    Public MyCol4Field As ArrayList = New ArrayList()
    Public MyCol5Field As ArrayList = New ArrayList()
    Public MyCol6Field As ArrayList = New ArrayList()
    Public MyCol1Type As ArrayList = New ArrayList()
    Public MyCol2Type As ArrayList = New ArrayList()
    Public MyCol3Type As ArrayList = New ArrayList()
    Public MyCol4Type As ArrayList = New ArrayList()
    Public MyCol5Type As ArrayList = New ArrayList()
    Public MyCol6Type As ArrayList = New ArrayList()
    Public MySearchString As ArrayList = New ArrayList()
    ''' <summary>
    ''' RestrictionClause and Folderpath of each find definition, aligned by index with the column
    ''' lists and SearchDropDowns.
    ''' </summary>
    Public MyRestrictClause As ArrayList = New ArrayList()
    Public MyFolderID As ArrayList = New ArrayList()
    Public CancelLoop As Boolean = False
    Dim SearchClicked As Boolean = False


    ''' <summary>
    ''' CreateSubKey opens the add-in's registry key, or creates it empty, and Convert.ToString
    ''' turns a missing value into an empty string rather than Nothing.
    ''' </summary>
    Private Sub SearchAny_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim oApp As Outlook.Application
        oApp = Globals.JalviLin_AddIn.Application
        Dim iPersonalRegKey As Microsoft.Win32.RegistryKey
        iPersonalRegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        Dim mAccountFolderID As String = Convert.ToString(iPersonalRegKey.GetValue("AccountProfileFolderID"))
        Dim mJalviLinStoreID As String = Convert.ToString(iPersonalRegKey.GetValue("JalviLinStoreID"))
        iPersonalRegKey.Close()
        '------------------------------------------------------------------
        'Get the hotlink for user defined folder
        '------------------------------------------------------------------
        On Error Resume Next
        ' Because On Error Resume Next is active, an empty or stale ID makes GetFolderFromID fail
        ' silently and leaves oFollowupFolder as Nothing.
        Dim oFollowupFolder As Outlook.Folder
        oFollowupFolder = oApp.GetNamespace("MAPI").GetFolderFromID(mAccountFolderID, mJalviLinStoreID)

    End Sub
    Public Sub RefreshSearchList()

    End Sub


    ''' <summary>
    ''' MyRightCLick picks the source of the mail: False means the active inspector or an inline
    ''' reply, and True means the explorer's inline reply or, failing that, its first selected item.
    ''' Errors are ignored from just after InitializeComponent, so a failing step leaves later
    ''' controls partly filled instead of aborting the dialog.
    ''' </summary>
    Public Sub New(ByVal MyRightCLick As Boolean)

        ' This call is required by the designer.
        InitializeComponent()
        On Error Resume Next

        Dim FINIPath As String
        ' This path sits under SalesOutlook, unlike the JalviLin folder that GetViewDef and
        ' LoadFindToolbarDropdown read the same file name from.
        FINIPath = System.Environment.GetEnvironmentVariable("APPDATA") + "\SalesOutlook"
        Dim oApp As Outlook.Application
        oApp = Globals.JalviLin_AddIn.Application
        Dim iPersonalRegKey As Microsoft.Win32.RegistryKey
        iPersonalRegKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        Dim mAccountFolderID As String = Convert.ToString(iPersonalRegKey.GetValue("AccountProfileFolderID"))
        Dim mJalviLinStoreID As String = Convert.ToString(iPersonalRegKey.GetValue("JalviLinStoreID"))
        '------------------------------------------------------------------
        'Get the hotlink for user defined folder
        '------------------------------------------------------------------
        Dim oFollowupFolder As Outlook.Folder
        oFollowupFolder = oApp.GetNamespace("MAPI").GetFolderFromID(mAccountFolderID, mJalviLinStoreID)
        Dim aKeys1 As String
        Dim lLen As Integer
        Dim Str As String
        Dim ii As Integer = 0
        Dim lRet As String
        Dim hold As String
        Dim smtpAddress As String
        '--------------------------------------------------------------
        'Get the System Folder ID from the registry
        '--------------------------------------------------------------        
        Dim sSystemFolderID As String
        ' SystemFolderID is read before Close because the key must still be open.
        sSystemFolderID = Convert.ToString(iPersonalRegKey.GetValue("SystemFolderID"))
        iPersonalRegKey.Close()

        ' RightClick becomes True for an unsent draft or an inline reply; together with the Sent
        ' Mail check below, it decides whether the item is tagged as sent and saved.
        Dim RightClick As Boolean = False
        If MyRightCLick = False Then
            Dim oInsp As Outlook.Inspector
            ' With no inspector open, this line fails silently and the inline-response fallback is
            ' tried if oSafeCurMail is still Nothing.
            oInsp = oApp.ActiveInspector()
            oSafeCurMail = CType(oInsp.CurrentItem, Outlook.MailItem)
            If oSafeCurMail Is Nothing Then
                oSafeCurMail = CType(oApp.ActiveExplorer.ActiveInlineResponse, Outlook.MailItem)
            End If

            If oSafeCurMail IsNot Nothing AndAlso oSafeCurMail.Sent = False Then
                RightClick = True
            End If
        Else
            If oApp.ActiveExplorer.ActiveInlineResponse Is Nothing Then
                ' Selection.Item is 1-based, so this takes the first selected item; RightClick
                ' stays False, so it is tagged as sent only when the current folder is Sent Mail.
                oSafeCurMail = oApp.ActiveExplorer.Selection.Item(1)
            Else
                oSafeCurMail = oApp.ActiveExplorer.ActiveInlineResponse()
                RightClick = True
            End If
        End If
        ' Folder names are compared rather than folder identities, so any folder sharing the Sent
        ' Mail name matches. Saving also gives a new item an EntryID, which the rows built below
        ' store in column 6.
        If oApp.ActiveExplorer.CurrentFolder.Name = oApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Name Or RightClick = True Then
            cbEmailType.Text = "E-mail (Sent)"
            oSafeCurMail.Save
        End If

        ' The section list ends with an empty entry left by the trailing null, so the loop stops
        ' at UBound - 1. For example, sections Default and Contacts give three entries, and ii
        ' runs 0 to 1.
        ReadSections(FINIPath + "\sosystemfolder.ini")
        For ii = 0 To UBound(ListDropDown) - 1
            ' The same buffer serves every key read in this section. Each read is trimmed to the
            ' returned length, so leftovers from a longer earlier value are ignored.
            aKeys1 = Space(4096)
            lLen = Len(aKeys1)
            Str = GetPrivateProfileString(ListDropDown(ii), "Display in", "", aKeys1, lLen, FINIPath + "\sosystemfolder.ini")
            ' The test is case-insensitive, so a value like "Find,Toolbar" matches; a section
            ' without the key yields an empty string and is skipped.
            If InStr(1, UCase(aKeys1.Substring(0, Str)), "FIND") > 0 Then
                SearchDropDown.Items.Add(ListDropDown(ii)).ToString
                If ListDropDown(ii) = "Default" Then
                    lRet = GetPrivateProfileString(ListDropDown(ii), "FindDefinition", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                    hold = aKeys1.Substring(0, lRet)
                    lRet = GetPrivateProfileString(hold, "ColumnName1", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                ElseIf ListDropDown(ii) = "Contacts" Then
                    lRet = GetPrivateProfileString(ListDropDown(ii), "FindDefinition", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                    hold = aKeys1.Substring(0, lRet)
                    lRet = GetPrivateProfileString(hold, "ColumnName1", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")

                End If

                ' FindDefinition names another section that holds the column layout. If it is
                ' missing, hold is empty and every read below returns "", but an entry is still
                ' added so the lists stay aligned.
                lRet = GetPrivateProfileString(ListDropDown(ii), "FindDefinition", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                hold = aKeys1.Substring(0, lRet)
                SearchDropDowns.Add(ListDropDown(ii).ToString)

                ' Each key read adds exactly one entry whether or not the key exists, keeping
                ' every list the same length as SearchDropDowns.
                lRet = GetPrivateProfileString(hold, "ColumnName1", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol1Name.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "ColumnName2", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol2Name.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "ColumnName3", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol3Name.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "ColumnName4", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol4Name.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "ColumnName5", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol5Name.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "ColumnName6", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol6Name.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "FieldName1", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol1Field.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "FieldName2", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol2Field.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "FieldName3", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol3Field.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "FieldName4", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol4Field.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "FieldName5", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol5Field.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "FieldName6", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol6Field.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "FieldType1", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol1Type.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "FieldType2", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol2Type.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "FieldType3", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol3Type.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "FieldType4", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol4Type.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "FieldType5", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol5Type.Add(aKeys1.Substring(0, lRet).ToString)
                lRet = GetPrivateProfileString(hold, "FieldType6", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyCol6Type.Add(aKeys1.Substring(0, lRet).ToString)

                lRet = GetPrivateProfileString(hold, "Folderpath", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyFolderID.Add(aKeys1.Substring(0, lRet).ToString)
                ' RestrictionClause is read twice with the same result; only the second read's
                ' length is used.
                lRet = GetPrivateProfileString(hold, "RestrictionClause", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                lRet = GetPrivateProfileString(hold, "RestrictionClause", "", aKeys1, lLen, FINIPath & "\sosystemfolder.ini")
                MyRestrictClause.Add(aKeys1.Substring(0, lRet).ToString)
            End If
        Next

        txtSubject.Text = oSafeCurMail.Subject.ToString
        ' Rows are rebuilt with the SMTP address in column 0 and the mail's EntryID in column 6
        ' for every row. index tracks the next row number because rows are only ever appended.
        lstItem.Rows.Clear()
        lstItem.Columns(0).HeaderText = "Email"
        lstItem.Columns(1).HeaderText = ""
        lstItem.Columns(2).HeaderText = ""
        lstItem.Columns(3).HeaderText = ""
        lstItem.Columns(4).HeaderText = ""
        lstItem.Columns(5).HeaderText = ""
        Dim index As Short = 0
        smtpAddress = ""

        ' This MAPI property tag for the SMTP address is read through PropertyAccessor by its
        ' schema name.
        Const PR_SMTP_ADDRESS As String = "http://schemas.microsoft.com/mapi/proptag/0x39FE001E"


        ' For Exchange senders ("EX"), SenderEmailAddress holds an Exchange-internal address, so
        ' the primary SMTP address is taken from the ExchangeUser; other senders already carry an
        ' SMTP address.
        If oSafeCurMail.SenderEmailType = "EX" Then
            smtpAddress = oSafeCurMail.Sender.GetExchangeUser().PrimarySmtpAddress()
        Else
            smtpAddress = oSafeCurMail.SenderEmailAddress()

        End If

        ' TypeName of a Nothing string returns "Nothing", so a row is added only when an address
        ' was obtained; an empty string still adds a row.
        If TypeName(smtpAddress) <> "Nothing" Then
            lstItem.Rows.Add()
            lstItem.Rows.Item(index).Cells(0).Value = smtpAddress
            lstItem.Rows.Item(index).Cells(6).Value = oSafeCurMail.EntryID
            index = index + 1
        End If

        Dim oRecipient As Object
        Dim oPA As Outlook.PropertyAccessor
        For Each oRecipient In oSafeCurMail.Recipients()
            oPA = oRecipient.PropertyAccessor
            ' smtpAddress is reset first so that if GetProperty fails and the error is skipped, it
            ' stays Nothing, and the check below skips this recipient instead of repeating the
            ' previous address.
            smtpAddress = Nothing
            smtpAddress = oPA.GetProperty(PR_SMTP_ADDRESS).ToString
            If TypeName(smtpAddress) = "Nothing" Then Continue For
            lstItem.Rows.Add()
            lstItem.Rows.Item(index).Cells(0).Value = smtpAddress
            lstItem.Rows.Item(index).Cells(6).Value = oSafeCurMail.EntryID
            index = index + 1
        Next


        ' The email-type list is replaced with the cached "Note Type" values, indexed from 0 to
        ' UBound.
        Dim CacheValues As Object = GetDropDownsCache("Note Type")
        Dim i As Integer = 0
        cbEmailType.Items.Clear()
        For i = 0 To UBound(CacheValues)
            cbEmailType.Items.Add(CacheValues(i).ToString)
        Next


    End Sub
    ''' <summary>
    ''' Returns the values of every key in the section, in file order, as an Object array, or a
    ''' one-element array holding "No Cache Values" when the section is missing or empty. Example:
    ''' A=x and B=y give "A\0B\0\0", a count of 4, the trimmed "A\0B", and then {"x","y"}.
    ''' </summary>
    Function GetViewDef(ByVal FolderName As String)
        Dim FINIPath, lRets As String
        FINIPath = System.Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin"
        Dim lLen As Long
        Dim lFolderRet As Long
        Dim iKey As Long
        On Error Resume Next
        lRets = Space(4096)
        lLen = Len(lRets)
        ' A null key name makes the API return all key names in the section, null-separated and
        ' double-null terminated, with a count that excludes the final null.
        lFolderRet = GetPrivateProfileString(FolderName, vbNullString, "", lRets, lLen, FINIPath + "\sosystemfolder.ini")
        If lFolderRet > 0 Then
            ' Dropping the last character removes the trailing separator, so Split produces no
            ' empty key name.
            lRets = lRets.Substring(0, (lFolderRet - 1))
            Dim TempArray() As String = Split(lRets, Chr(0))
            Dim TempArr(UBound(TempArray)) As Object
            For iKey = 0 To UBound(TempArray)
                Dim aKeyVal As String
                Dim lTemp1 As Integer
                aKeyVal = Space(8192)
                lTemp1 = Len(aKeyVal)
                lFolderRet = GetPrivateProfileString(FolderName, TempArray(iKey), "", aKeyVal, lTemp1, FINIPath + "\sosystemfolder.ini")
                TempArr(iKey) = aKeyVal.Substring(0, lFolderRet)
            Next iKey
            GetViewDef = TempArr
        Else
            lRets = "No Cache Values"
            Dim TempArr(0) As Object
            TempArr(0) = lRets
            GetViewDef = TempArr
        End If


    End Function


    Friend Sub LoadFindToolbarDropdown()
        '-----------------------------------------------------------------
        'This code gets the sections from the user's ini file whose
        'Display in key contains Find, together with their FindDefinition
        'and Folder Name values, and stores them in gForms2
        '-----------------------------------------------------------------
        On Error Resume Next
        Dim FINIPath As String
        FINIPath = System.Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin"
        Dim lSize, lRet As Long
        Dim sTemp As String
        Dim iKey As Object
        Dim ExceptKey As Object
        Dim ReturnArray As Object
        Dim aKeys1 As String
        Dim aKeys2 As String
        Dim lFields As Integer
        Dim lExcept As Long
        'First determine which sections exist in our defaults file 


        lSize = 4096
        sTemp = Space(lSize)
        aKeys2 = Space(4096)
        ' The API writes raw ANSI bytes with embedded nulls, so the buffer is copied to unmanaged
        ' memory, read back for exactly lSize characters, and freed straight away.
        Dim pvBuffer As IntPtr = Marshal.StringToHGlobalAnsi(sTemp)
        lSize = GetPrivateProfileSectionNames(pvBuffer, lSize, FINIPath & "\sosystemfolder.ini")
        sTemp = Marshal.PtrToStringAnsi(pvBuffer, CInt(lSize))
        Marshal.FreeHGlobal(pvBuffer)

        ' Removing the trailing null turns "Default\0Contacts\0" into "Default\0Contacts", which
        ' splits cleanly into two names.
        sTemp = sTemp.Substring(0, lSize - 1)
        iKey = Split(sTemp, Chr(0))
        ' ExceptKey has a row for every section, but only the first lExcept rows get filled, in
        ' file order.
        ReDim ExceptKey(UBound(iKey), 2)
        lExcept = 0
        Dim iKey2 As Long

        For iKey2 = 0 To UBound(iKey)
            aKeys1 = Space(512)
            lFields = Len(aKeys1)
            ' aKeys2 holds the returned length here and is converted implicitly when passed to
            ' Substring.
            aKeys2 = GetPrivateProfileString(CStr(iKey(iKey2)), "Display in", "", aKeys1, lFields, FINIPath & "\sosystemfolder.ini")
            If InStr(1, UCase(aKeys1.Substring(0, aKeys2)), "FIND") > 0 Then
                lRet = GetPrivateProfileString(CStr(iKey(iKey2)), "FindDefinition", "", aKeys1, lFields, FINIPath & "\sosystemfolder.ini")
                ExceptKey(lExcept, 0) = iKey(iKey2)
                ExceptKey(lExcept, 1) = aKeys1.Substring(0, lRet)
                aKeys2 = GetPrivateProfileString(CStr(iKey(iKey2)), "Folder Name", "", aKeys1, lFields, FINIPath & "\sosystemfolder.ini")
                ExceptKey(lExcept, 2) = aKeys1.Substring(0, aKeys2)
                lExcept = lExcept + 1
            End If


        Next

        ' Only the filled rows are copied, so gForms2 gets exactly one row per find section, with
        ' columns for section name, FindDefinition and Folder Name.
        ReDim ReturnArray(lExcept - 1, 2)
        For iKey2 = 0 To lExcept - 1
            ReturnArray(iKey2, 0) = ExceptKey(iKey2, 0)
            ReturnArray(iKey2, 1) = ExceptKey(iKey2, 1)
            ReturnArray(iKey2, 2) = ExceptKey(iKey2, 2)
        Next iKey2
        If IsArray(ReturnArray) Then

            gForms2 = ReturnArray
        Else
            gForms2 = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Stores every section name, plus the empty last entry from the trailing null, in
    ''' ListDropDown. It returns the entry count as a string, so Default and Contacts give "3".
    ''' </summary>
    Function ReadSections(ByVal inipath As String) As String
        Dim coll As New System.Collections.Specialized.StringCollection()
        ' The buffer is null-filled and limited to 4096 characters; a longer section list comes
        ' back truncated by the API.
        Dim pvBuffer As IntPtr = Marshal.StringToHGlobalAnsi(New String(vbNullChar, 4096))
        Dim CountChars As Integer = GetPrivateProfileSectionNames(pvBuffer, 4096, inipath)
        Dim strSections As String = Marshal.PtrToStringAnsi(pvBuffer, CountChars)
        Marshal.FreeHGlobal(pvBuffer)

        Dim builder As Text.StringBuilder = New Text.StringBuilder

        Dim HoldString() As String = Split(strSections, vbNullChar)
        ListDropDown = HoldString
        Return CStr(HoldString.Length)


    End Function

End Class
