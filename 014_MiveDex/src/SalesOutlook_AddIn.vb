Imports System
Imports System.IO

Imports Microsoft.Win32
Imports Microsoft.Office.Tools.Common

Imports System.Configuration.ConfigurationSettings
Imports System.Net
Imports System.ComponentModel
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.VisualStudio.Tools.Applications


Partial Public NotInheritable Class SalesOutlook_AddIn
    Inherits OutlookAddInBase

#Region "Fields & Objects"

    ''' <summary>
    ''' Sync object held with WithEvents so its events can be handled by the class.
    ''' </summary>
    Private WithEvents mySync As Microsoft.Office.Interop.Outlook.SyncObject
    Private WithEvents inspectors As Microsoft.Office.Interop.Outlook.Inspectors
    ''' <summary>
    ''' Item collections are kept in class-level WithEvents fields so their events keep firing while
    ''' the add-in runs; goInbox's ItemChange is routed to checkInboxChange below.
    ''' </summary>
    Public WithEvents goInbox As Microsoft.Office.Interop.Outlook.Items
    Public WithEvents goAlternateInbox As Microsoft.Office.Interop.Outlook.Items
    Public WithEvents goCalendar As Microsoft.Office.Interop.Outlook.Items
    Public WithEvents goTasks As Microsoft.Office.Interop.Outlook.Items
    Public WithEvents goSentItems As Microsoft.Office.Interop.Outlook.Items
    Public WithEvents goPersonalContacts As Microsoft.Office.Interop.Outlook.Items
    Public WithEvents goAccountContacts As Microsoft.Office.Interop.Outlook.Items
    Public WithEvents goSalesOutlookSetup As Microsoft.Office.Interop.Outlook.Items


    Public WithEvents CurrentExplorer As Microsoft.Office.Interop.Outlook.Explorer
    Private WithEvents explorers As Microsoft.Office.Interop.Outlook.Explorers

    Public Hostfolder As Microsoft.Office.Interop.Outlook.Folder
    ''' <summary>
    ''' Entry ID of the last read inbox item that checkInboxChange acted on. A second ItemChange for
    ''' the same item clears it and returns, so the item is skipped once. For example, changes for
    ''' item A run, skip, run, skip in turn.
    ''' </summary>
    Public CurrentEmailID As String = ""
    Public ProgramFilesFolder As String
    Public SalesOutlookFolder As String
    Public MyRibbonReset As Ribbon2
    Private SplashScreen As SplashScreen1

#End Region

    ''' <summary>
    ''' Stores the ribbon in MyRibbonReset as well as returning it to Office, so both fields point
    ''' at the same object. With On Error Resume Next, a failing assignment still lets the return
    ''' run.
    ''' </summary>
    Protected Overrides Function CreateRibbonExtensibilityObject() As Microsoft.Office.Core.IRibbonExtensibility
        On Error Resume Next

        Me.MyRibbonReset = Me.MyRibbon
        Return Me.MyRibbon
    End Function


#Region "Startup"
    ''' <summary>
    ''' Runs once when the add-in loads. It clears the local forms cache, hooks the default folders
    ''' and windows, and resolves the account folder and an alternate inbox from registry values. If
    ''' the registry allows it, it then looks for a newer version. Under On Error Resume Next a
    ''' failing step, such as a missing folder, is skipped and the next statement runs.
    ''' </summary>
    Private Sub ThisAddIn_Startup() Handles Me.Startup

        On Error Resume Next


        Dim i As Integer
        Dim NewDetected As Boolean
        NewDetected = False

        Dim LocalAppFolderPath As String
        ' Path of the per-user forms cache folder under LOCALAPPDATA, with a trailing backslash so
        ' file names can be appended directly.
        LocalAppFolderPath = System.Environment.GetEnvironmentVariable("LOCALAPPDATA") & "\Microsoft\FORMS\"

        If NewDetected = False Then
            MyRibbon.DeleteDirectory(LocalAppFolderPath)

            'wait for the folder delete to work
            For i = 1 To 30


                If System.IO.File.Exists(LocalAppFolderPath & "frmdata64.dat") Or System.IO.File.Exists(LocalAppFolderPath & "frmcache.dat") Then
                    'custom sub sleep
                    Ribbon2.Sleep(1000)
                Else
                    Exit For
                End If

            Next i
        End If

        'Hook the folders and windows the handlers listen to
        Dim ns As Outlook.NameSpace = Me.Application.Session
        ' Only the collections assigned here, plus the account and alternate folders below, are
        ' hooked at startup.
        goInbox = ns.GetDefaultFolder(OlDefaultFolders.olFolderInbox).Items
        goCalendar = ns.GetDefaultFolder(OlDefaultFolders.olFolderCalendar).Items
        goTasks = ns.GetDefaultFolder(OlDefaultFolders.olFolderTasks).Items
        goPersonalContacts = ns.GetDefaultFolder(OlDefaultFolders.olFolderContacts).Items
        inspectors = Me.Application.Inspectors
        explorers = Me.Application.Explorers
        CurrentExplorer = Me.Application.ActiveExplorer
        ' CreateSubKey opens the key or creates it, so a key that isn't there yet still returns an
        ' object. A missing value comes back as Nothing, which Convert.ToString turns into an
        ' empty string.
        Dim optionsKey As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Hostfolder = ns.GetFolderFromID(Convert.ToString(optionsKey.GetValue("AccountProfileFolderID")), Convert.ToString(optionsKey.GetValue("SalesOutlookStoreID")))
        ' The account contacts are the "Account Contacts" subfolder of the folder whose entry and
        ' store IDs are kept in the registry.
        goAccountContacts = Hostfolder.Folders.Item("Account Contacts").Items
        Dim inboxKey As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\JalviLin")
        ' The alternate inbox is found from entry and store IDs kept under the JalviLin registry
        ' key.
        goAlternateInbox = ns.GetFolderFromID(Convert.ToString(inboxKey.GetValue("DefaultInboxEntryID")), Convert.ToString(inboxKey.GetValue("DefaultInboxStoreID"))).Items
        SplashScreen = New SplashScreen1

        Dim sokey As Microsoft.Win32.RegistryKey
        sokey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        Dim LocalCheckForUpdates As String
        LocalCheckForUpdates = "0"
        LocalCheckForUpdates = Convert.ToString(sokey.GetValue("CheckForUpdates"))

        ' The version check runs only when CheckForUpdates is exactly "1". A missing value or any
        ' other value ends startup here.
        If LocalCheckForUpdates <> "1" Then
            Exit Sub
        End If


        'See if SalesOutlook has been updated
        If My.Computer.Network.IsAvailable = True Then
            'There may not be an internet connection!!! 
            Dim NewSalesOutlookFound As Boolean
            NewSalesOutlookFound = False
            Dim CurrentDir As String
            CurrentDir = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook\"
            Err.Clear()
            ' The old version file is deleted first, so a failed download leaves no stale file for
            ' the File.Exists check below. Kill raises an error if the file is absent, so Err is
            ' cleared before and after.
            Kill(CurrentDir & "SalesOutlookVersion.txt")
            Err.Clear()

            Dim sourceURL As String

            ' Sets TLS 1.2 for the whole process before the HTTPS download.
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

            sourceURL = "https://updates.vendor.example/files/version.txt"

            Dim oUri As Uri
            oUri = New Uri(sourceURL)

            Using wC1 As New System.Net.WebClient
                wC1.Headers.Add("User-Agent: SalesOutlook")
                Err.Clear()
                'Download to file seems to be more reliable then strings
                wC1.DownloadFile(sourceURL, CurrentDir & "SalesOutlookVersion.txt")
            End Using

            Dim AddInVersion As String

            ' The installed version is read from the same SalesOutlook registry key as
            ' CheckForUpdates.
            AddInVersion = Convert.ToString(sokey.GetValue("SalesOutlook Version"))


            If System.IO.File.Exists(CurrentDir & "SalesOutlookVersion.txt") = True Then
                Dim sr As System.IO.StreamReader
                sr = New System.IO.StreamReader(CurrentDir & "SalesOutlookVersion.txt")
                Dim ln As String
                ln = sr.ReadLine
                If ln <> AddInVersion Then
                    NewSalesOutlookFound = True
                End If
                ln = ""
                ln = sr.ReadLine
                ln = ""
                ln = sr.ReadLine
                Dim CompanyName As String
                ' A non-empty third line limits the offer: the update is shown only when the name
                ' returned by GetCompanyName appears somewhere in that line. An empty third line
                ' leaves the version result as it is.
                If ln <> "" And NewSalesOutlookFound = True Then
                    CompanyName = GetCompanyName()
                    'if the company name that is loaded in the update file is not the client's name then the update is not offered
                    If InStr(ln, CompanyName) > 0 Then
                        NewSalesOutlookFound = True
                    Else
                        NewSalesOutlookFound = False
                    End If
                End If


                sr.Close()
                sr = Nothing
            End If

            If NewSalesOutlookFound = True Then
                ' The update form is shown without blocking, so startup ends right after it
                ' appears.
                Dim frmNewVersion As JalviLinUpdate
                frmNewVersion = New JalviLinUpdate
                frmNewVersion.Show()

            End If

        End If
        'no internet connection

    End Sub
#End Region


#Region "One Drive Check"

    ''' <summary>
    ''' Sets OneDriveIsLoaded to True as soon as a process named exactly "OneDrive" is found. It
    ''' never sets the flag to False, so the flag keeps its earlier value when no such process is
    ''' running.
    ''' </summary>
    Private Sub CheckOneDriveIsLoaded()
        On Error Resume Next

        Dim currProc As Process

        For Each currProc In System.Diagnostics.Process.GetProcesses
            If currProc.ProcessName = "OneDrive" Then
                OneDriveIsLoaded = True
                Exit Sub
            End If
        Next

    End Sub

#End Region


#Region "Shutdown"

    ''' <summary>
    ''' On shutdown, every running process whose name exactly matches one of the four listed names
    ''' is killed. Process names carry no ".exe" suffix.
    ''' </summary>
    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown
        On Error Resume Next

        Dim currProc As Process


        For Each currProc In System.Diagnostics.Process.GetProcesses
            If currProc.ProcessName = "JalviLinCRM" Or currProc.ProcessName = "JalviLin" Or currProc.ProcessName = "JalviLinUtility" Or currProc.ProcessName = "sarchive" Then
                currProc.Kill()
            End If
        Next
        currProc = Nothing

    End Sub

#End Region

    ''' <summary>
    ''' Errors that reach this handler are appended to a log under APPDATA\SalesOutlook: first the
    ''' error description, then the item's subject.
    ''' </summary>
    Private Sub goInbox_ItemChange(ByVal Item As Object) Handles goInbox.ItemChange
        Try
            checkInboxChange(Item)
        Catch ex As System.Exception
            Dim LogFile As String
            LogFile = String.Format(Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook" & "\SalesOutlook-Inbox-ItemChange.log")
            System.IO.File.AppendAllText(LogFile, Err.Description & vbNewLine)
            System.IO.File.AppendAllText(LogFile, Item.subject & vbNewLine)
        End Try

    End Sub

    ''' <summary>
    ''' Acts on inbox items that have just been marked read. It creates an automatic note when none
    ''' exists for the email yet. When the subject marks the email as a license message, it also
    ''' copies the license fields into the setup item and mails a confirmation. Under On Error
    ''' Resume Next a failing step is skipped rather than raised.
    ''' </summary>
    Public Sub checkInboxChange(item As Object)
        On Error Resume Next
        Dim t As Object
        Dim pmTemp As Object
        Dim mailitemTemp As Object
        ' Unread items are ignored, so the work happens once the user has read the email.
        If item.UnRead = False Then
            If CurrentEmailID = item.entryid.ToString Then
                CurrentEmailID = ""
                Exit Sub
            Else
                CurrentEmailID = item.entryid
                ' Items whose flag text contains "SO Auto" are skipped.
                If InStr(item.FlagRequest, "SO Auto") > 0 Then
                    Exit Sub
                End If
                Dim LocalNumber As Integer
                ' RunAwayInbox goes up by one for every item that gets past the checks above.
                LocalNumber = RunAwayInbox
                RunAwayInbox = RunAwayInbox + 1

                Dim SalesOutlookKey As Microsoft.Win32.RegistryKey
                SalesOutlookKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
                Dim LocalAccountProfileFolderID As String
                LocalAccountProfileFolderID = Convert.ToString(SalesOutlookKey.GetValue("AccountProfileFolderID"))
                Dim LocalSalesOutlookStoreID As String
                LocalSalesOutlookStoreID = Convert.ToString(SalesOutlookKey.GetValue("SalesOutlookStoreID"))
                ' Without a stored SalesOutlook store ID the account folder can't be resolved, so
                ' processing stops here.
                If LocalSalesOutlookStoreID = "" Then
                    Exit Sub
                End If
                ' Hostfolder is resolved again from the registry on each call rather than reusing
                ' the value set at startup.
                Hostfolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(LocalAccountProfileFolderID, LocalSalesOutlookStoreID)

                Dim UseImportance As String
                UseImportance = ""
                UseImportance = Convert.ToString(SalesOutlookKey.GetValue("UseImportance"))

                Dim PASubfolder As Outlook.Folder
                Dim TempItemsA As Outlook.Items
                TempItemsA = Nothing
                PASubfolder = Hostfolder.Folders.Item("Notes")
                ' Looks in the "Notes" subfolder for items whose NoteID property equals this
                ' email's EntryID. A count of zero means no note exists for this email yet.
                TempItemsA = PASubfolder.Items.Restrict("@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/NoteID"" = '" & item.EntryID & "'")
                ' An OneDrivePath that no longer exists on disk is reset to an empty string.
                If System.IO.Directory.Exists(OneDrivePath) = False Then
                    OneDrivePath = ""
                End If
                If TempItemsA.Count = 0 Then

                    ' When UseImportance is "1", only emails with normal sensitivity and normal
                    ' importance get a note; otherwise only normal sensitivity is required. For
                    ' example, a high-importance email with normal sensitivity gets a note when
                    ' UseImportance is "0" but not when it is "1".
                    If UseImportance <> "1" Then
                        If item.Sensitivity = Outlook.OlSensitivity.olNormal Then
                            MyRibbon.AutomaticCreateNote(item)
                        End If

                    Else

                        If item.Sensitivity = Outlook.OlSensitivity.olNormal And item.Importance = Outlook.OlImportance.olImportanceNormal Then
                            MyRibbon.AutomaticCreateNote(item)
                        End If
                    End If
                End If

                ' The first 21 characters of the subject must match exactly, including case.
                If Mid(item.Subject, 1, 21) = "LICENSE: SalesOutlook" Then

                    goSalesOutlookSetup = Hostfolder.Parent.Items
                    Dim LocalBody As String
                    Dim s1 As Integer
                    Dim e2 As Integer
                    Dim s3 As Integer
                    Dim e4 As Integer
                    Dim s5 As Integer
                    Dim e5 As Integer
                    Dim s6 As Integer
                    Dim e6 As Integer

                    Dim PA1 As String
                    Dim PA2 As String
                    Dim PA3 As String
                    Dim NU1 As String

                    Dim WebKey1 As String
                    Dim WebKey2 As String

                    'License: SalesOutlook - Smart- 2012 - You are 212 of total of 999999 seats.

                    LocalBody = item.Body
                    ' Each field is parsed the same way: find its label, then the first colon
                    ' after it, then the next carriage return after that colon. The value is the
                    ' text between the colon and the carriage return. For example, "Customer Name:
                    ' Abc" followed by vbCr gives " Abc", which is trimmed later.
                    s1 = InStr(1, LocalBody, "Customer Name")
                    s1 = InStr(s1, LocalBody, ":")
                    e2 = InStr(s1 + 1, LocalBody, vbCr)
                    s3 = InStr(1, LocalBody, "License Key")
                    s3 = InStr(s3, LocalBody, ":")
                    ' The license key is split at the first hyphen after its colon. The text
                    ' before the hyphen becomes PA2 and the text after it, up to the carriage
                    ' return, becomes PA3. For example, ": AB-CD" followed by vbCr gives " AB" and
                    ' "CD".
                    e4 = InStr(s3 + 1, LocalBody, "-")
                    s5 = e4
                    e5 = InStr(s5 + 1, LocalBody, vbCr)
                    s6 = InStr(1, LocalBody, "Number of users")
                    s6 = InStr(s6, LocalBody, ":")
                    e6 = InStr(s6 + 1, LocalBody, vbCr)

                    Dim s7 As Integer
                    Dim e7 As Integer
                    Dim s8 As Integer
                    Dim e8 As Integer
                    ' The "64 License Key" value goes to WebKey1 and the "Expiration Date" value
                    ' goes to WebKey2.
                    s7 = InStr(1, LocalBody, "64 License Key")
                    s7 = InStr(s7, LocalBody, ":")
                    e7 = InStr(s7 + 1, LocalBody, vbCr)
                    s8 = InStr(1, LocalBody, "Expiration Date")
                    s8 = InStr(s8, LocalBody, ":")
                    e8 = InStr(s8 + 1, LocalBody, vbCr)

                    PA1 = Mid(LocalBody, s1 + 1, e2 - s1 - 1)
                    PA2 = Mid(LocalBody, s3 + 1, e4 - s3 - 1)
                    PA3 = Mid(LocalBody, s5 + 1, e5 - s5 - 1)
                    NU1 = Mid(LocalBody, s6 + 1, e6 - s6 - 1)
                    WebKey1 = Mid(LocalBody, s7 + 1, e7 - s7 - 1)
                    WebKey2 = Mid(LocalBody, s8 + 1, e8 - s8 - 1)

                    t = Hostfolder.Parent
                    Dim strRestrict As String
                    strRestrict = "@SQL=""http://schemas.microsoft.com/mapi/proptag/0x001a001e"" = 'IPM.Post.SalesOutlookSetup'"

                    ' Keeps only items in the parent folder whose property in the restriction
                    ' equals 'IPM.Post.SalesOutlookSetup'. Only the first match is updated below.
                    mailitemTemp = t.Items.Restrict(strRestrict)

                    If TypeName(mailitemTemp) = "Nothing" Then
                        Exit Sub
                    End If
                    ' The setup item is overwritten only when its trimmed account name already
                    ' equals the parsed customer name, or when it is still "SalesOutlook Demo". A
                    ' license for a different account therefore leaves an existing setup item
                    ' unchanged.
                    If mailitemTemp.Count > 0 And PA1 <> "" Then
                        pmTemp = mailitemTemp(1)
                        If Trim(pmTemp.UserProperties("Account Name").Value) = Trim(PA1) Then
                            pmTemp.UserProperties("Account Name").Value = Trim(PA1)
                            pmTemp.UserProperties("License Key 1").Value = Trim(PA2)
                            pmTemp.UserProperties("License Key 2").Value = Trim(PA3)
                            pmTemp.UserProperties("Number of users").Value = Trim(NU1)


                            pmTemp.UserProperties("License Key Web1").Value = Trim(WebKey1)
                            pmTemp.UserProperties("License Key Web2").Value = Trim(WebKey2)

                            pmTemp.Save()
                        End If
                        If Trim(pmTemp.UserProperties("Account Name").Value) = "SalesOutlook Demo" Then
                            pmTemp.UserProperties("Account Name").Value = Trim(PA1)
                            pmTemp.UserProperties("License Key 1").Value = Trim(PA2)
                            pmTemp.UserProperties("License Key 2").Value = Trim(PA3)
                            pmTemp.UserProperties("Number of users").Value = Trim(NU1)

                            pmTemp.UserProperties("License Key Web1").Value = Trim(WebKey1)
                            pmTemp.UserProperties("License Key Web2").Value = Trim(WebKey2)

                            pmTemp.Save()
                            pmTemp.close()
                        End If

                    End If

                    Dim objEmail As Outlook.MailItem
                    ' Sends a confirmation email with the customer name, user count, both key
                    ' parts and the setup item's Team property, one per line.
                    objEmail = Globals.SalesOutlook_AddIn.Application.CreateItem(Outlook.OlItemType.olMailItem)
                    objEmail.To = "license@vendor.example"
                    objEmail.Subject = "License key updated for " & PA1
                    objEmail.Body = PA1 & vbCrLf & NU1 & vbCrLf & PA2 & vbCrLf & PA3 & vbCrLf & pmTemp.userproperties("Team").Value ' String for the message body
                    objEmail.Send()
                    objEmail = Nothing

                End If

                TempItemsA = Nothing
                PASubfolder = Nothing
                t = Nothing
                mailitemTemp = Nothing
                pmTemp = Nothing
                If TypeName(pmTemp) <> "Nothing" Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(pmTemp)
                End If
                If TypeName(mailitemTemp) <> "Nothing" Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(mailitemTemp)
                End If
                If TypeName(PASubfolder) <> "Nothing" Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(PASubfolder)
                End If
                If TypeName(t) <> "Nothing" Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(t)
                End If

            End If

        End If
    End Sub


End Class
