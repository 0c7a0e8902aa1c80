Imports Microsoft.Win32

Partial Module Module1

    ''''
    ''''prepare the criteria to search a field.
    ''''
    Private Function buildSearch(ByVal mString As String, ByVal myField As String) As Object
        ' An empty value makes the character steps fail. Those errors are skipped, so the filter
        ' becomes a match on an empty string.
        On Error Resume Next
        Dim mSearch As String = ""
        Dim myNum As String
        Dim temp As String
        If UCase(ChrW(AscW(Right$(mString, 1)))) = "Z" Then
            myNum = CStr(ChrW(AscW(Right$(mString, 1)))) & "a"
        Else
            myNum = CStr(ChrW(AscW(Right$(mString, 1)) + 1))
        End If

        temp = Left$(mString, Len(mString) - 1) & myNum

        ' A leading apostrophe is removed before the quotes are swapped.
        If InStr(mString, "'") = 1 Then mString = Mid$(mString, 2, Len(Trim(mString)))
        'search string contains an illegal char like ' which must be remove
        'before starting the query
        If InStr(mString, "'") = Len(Trim(mString)) Then _
           mString = Mid$(mString, 1, Len(Trim(mString)) - 1)

        mString = Replace(mString, "'", "~") 'handle special char problem
        temp = Replace(temp, "'", "~") 'handle special char problem

        mSearch = "[" & myField & "] = '" & mString & "'"
        ' Apostrophes inside the value were turned into ~ so this swap changes only the outer
        ' quotes. The next line restores them: O'Brien becomes [Name] = "O'Brien".
        mSearch = Replace(mSearch, "'", """") 'handle special char problem
        mSearch = Replace(mSearch, "~", "'") 'handle special char problem
        buildSearch = mSearch
    End Function

    Public Function GetUserName() As String
        Dim regKey As Microsoft.Win32.RegistryKey ' declare variable to store registry information
        ' CreateSubKey creates the key if it is missing. A missing value comes back as an empty
        ' string, not Nothing.
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim userName As String = Convert.ToString(regKey.GetValue("UserName"))
        regKey.Close()
        Return userName
    End Function

    Public Function GetFolderId(ByVal FolderOption As String) As String
        ' Registry errors are skipped, and the function returns Nothing.
        On Error Resume Next
        Dim regKey As Microsoft.Win32.RegistryKey ' declare variable to store registry information
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim AcctPrfFolderID As String
        AcctPrfFolderID = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        ' Any other option returns Nothing.
        Select Case FolderOption
            Case "Account Profiles"
                GetFolderId = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
                regKey.Close()
                Exit Function
            Case "System Folder"
                GetFolderId = Convert.ToString(regKey.GetValue("SystemFolderID"))
                regKey.Close()
                Exit Function
        End Select
        regKey.Close()
    End Function

    '''' the program can stored the accounts in any location in outlook
    '''' similar to IMAP that has subfolders.get StoreID from the registry.
    Public Function GetStoreID() As String
        Dim regKey As Microsoft.Win32.RegistryKey ' declare variable to store registry information
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        GetStoreID = Convert.ToString(regKey.GetValue("SalesOutlookStoreID"))
        regKey.Close()
    End Function

    ''''locate the special file ini etc
    Public Function GetSpecialFolderLocation() As String
        Dim pathString As String
        ' This is the roaming application data folder of the current user.
        pathString = Environment.GetEnvironmentVariable("APPDATA")
        pathString = pathString + "\SalesOutlook"
        GetSpecialFolderLocation = pathString
    End Function

End Module
