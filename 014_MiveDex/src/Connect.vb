' Connect keeps the Outlook application, folder and inspector references and builds DASL filter
' strings for a list control. BuildDASL reads the add-in's settings from the current user's
' registry, escapes the ID and company, and picks a phrase-match or Like condition. It then writes
' that filter into the list's filter or filterappend property and returns it. The inspector
' handlers are empty.
Imports System.Windows.Forms
Imports Outlook = Microsoft.Office.Interop.Outlook
Public Class Connect

    Public WithEvents olapp As Outlook.Application = Globals.SalesOutlook_AddIn.Application
    Public myfolder As Outlook.MAPIFolder
    Public SystemItem As Outlook.Items
    Public Hostfolder As Outlook.Folder
    Public SearchFolder As Outlook.Folder
    ' The following object is used to handle open inspectors and explorers
    Public WithEvents inpector As Outlook.Inspector
    Public WithEvents inpectors As Outlook.Inspectors
    Public WithEvents explorers As Outlook.ExplorerEvents

    'in order to override the outlook default display folder such as search result
    Public Function BuildDASL(fieldName, MyID, MyCompany, ByRef MyInspector, ByRef MyList, ByVal MyViewName, ByRef myFolder)
        Dim daslFilter As String
        Dim desktopSearchEnabled As Boolean

        Dim T_regkey As Microsoft.Win32.RegistryKey
        Dim accountFolderID As String
        Dim storeID As String
        Dim MFolder As Outlook.MAPIFolder

        ' CreateSubKey opens the key and creates it if absent, so later GetValue calls give
        ' Nothing for missing values, which Convert.ToString turns into an empty string.
        T_regkey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        accountFolderID = Convert.ToString(T_regkey.GetValue("AccountProfileFolderID")) 'on stock MAPI folder SearchFolders\Quick Views\To Me
        storeID = Convert.ToString(T_regkey.GetValue("SalesOutlookStoreID"))

        ' From here until the list is set up, any failing statement, such as GetFolderFromID with
        ' empty IDs, is skipped silently and the next line runs.
        On Error Resume Next

        MFolder = olapp.Session.GetFolderFromID(accountFolderID, storeID)

        desktopSearchEnabled = False

        Dim T_STRINGFILTER As String

        T_STRINGFILTER = ""

        T_STRINGFILTER = Convert.ToString(T_regkey.GetValue("EnableDesktopSearch"))
        T_regkey.Close()
        ' Only the exact string "1" enables desktop search; any other or missing value keeps the
        ' Like filter.
        If T_STRINGFILTER = "1" Then
            desktopSearchEnabled = True

        End If

        ' Doubling single quotes keeps an ID such as O'Neil inside the quoted DASL literal as
        ' 'O''Neil'.
        MyID = Replace(MyID, "'", "''")

        ' An ID starting with "{" is phrase-matched alone; any other ID must also match the
        ' company on Account Name.
        If desktopSearchEnabled = True And MyCompany <> "" Then
            MyCompany = Replace(MyCompany, "'", "''")
            If Left(MyID, 1) = "{" Then
                daslFilter = """http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/" & fieldName & """ ci_phrasematch '" & MyID & "'"
            Else
                daslFilter = """http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/" & fieldName & """ ci_phrasematch '" & MyID & "'" & " AND ""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Name"" ci_phrasematch '" & MyCompany & "'"
            End If
        Else
            ' Without desktop search or a company, the ID is compared with Like and the company is
            ' ignored.
            daslFilter = """http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/" & fieldName & """ Like '" & MyID & "'"
        End If

        ' Error trapping is restored here, so failures on the list properties below raise
        ' normally.
        On Error GoTo 0
        MyList.filter = ""

        MyList.filterappend = ""
        MyList.Folder = (myFolder)
        MyList.View = (MyViewName)

        Dim ff As String

        ff = MyList.filter

        ' A non-empty existing filter is joined with AND and stored in filterappend; otherwise the
        ' new condition becomes the list's filter.
        If ff <> "" Then

            daslFilter = daslFilter & " AND " & ff

            MyList.filterappend = (daslFilter)

        Else

            MyList.filter = (daslFilter)

        End If

        ' The returned string includes the joined existing filter when there was one.
        BuildDASL = daslFilter

        MFolder = Nothing

    End Function

    Private Sub inpector_Activate()

    End Sub

    Private Sub inpector_Close()

    End Sub

    Private Sub inpectors_NewInspector(ByVal Inspector As Microsoft.Office.Interop.Outlook.Inspector)
    End Sub
End Class
