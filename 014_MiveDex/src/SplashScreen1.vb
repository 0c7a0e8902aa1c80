' A splash form that carries the add-in's startup work and its recurring background work on two
' timers. On its first tick, the startup timer reads option flags from the registry, ends any
' running helper processes, starts the helpers that are enabled, deletes the contact sync log, and
' hands the Sent Items collection to the add-in. The second timer reads the stored profile folder
' on each tick and turns filtered items in "Global Tasks" into tasks and appointments through
' Mapping. It then walks the post folders beside that folder. Every routine runs under On Error
' Resume Next, so a failing statement is skipped rather than stopping the routine.
Imports Outlook = Microsoft.Office.Interop.Outlook

Public NotInheritable Class SplashScreen1
    Dim myreminderswindow As New ContactReminder 'to remind for appointments and tasks
    Public Sub New()

        On Error Resume Next
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Hide()

    End Sub

    Private Sub SplashScreen1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        'Set up the dialog based on the assembly title
        If My.Application.Info.Title <> "" Then
        Else
        End If
        'initialize the product and copyright information
        Copyright.Text = Copyright.Text & (" ") & CStr(Year(Now))
    End Sub

    Private Sub ApplicationTitle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplicationTitle.Click

    End Sub

    ''' <summary>
    ''' Runs once, because it disables its own timer at the end. Even a failing step cannot stop
    ''' that, since errors are skipped.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StartUpTimer.Tick
        'Subroutine run on the timer to let the JalviLin system run before 
        'Getting called by the addin.
        On Error Resume Next

        Dim mykey, mykey2 As Microsoft.Win32.RegistryKey
        Dim AutoFileFolder As String
        Dim ProgramsFolder As String
        Dim AutoFileSent As String
        Dim AutoFileIn As String
        Dim WebmailFileInbox As String
        Dim AutoArchive As String
        Dim MyProfileID As String
        Dim PDAContactSync As String
        Dim Version As String
        Dim NetSuiteUser As String
        Dim LOADCRM As String

        AutoFileFolder = Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin\"
        'Directory
        ProgramsFolder = Environment.GetEnvironmentVariable("ProgramFiles(x86)")
        ' On 64-bit Windows, ProgramFiles(x86) points at the 32-bit folder. Where that variable is
        ' absent it comes back empty, and the plain ProgramFiles folder is used instead.
        If ProgramsFolder = "" Then
            ProgramsFolder = Environment.GetEnvironmentVariable("ProgramFiles")
        End If
        ProgramsFolder = ProgramsFolder & "\JalviLin\"
        'JalviLin
        mykey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        AutoFileSent = (mykey.GetValue("AutoFileSentEmails"))
        AutoFileIn = mykey.GetValue("AutoFileEmails")
        WebmailFileInbox = Convert.ToString(mykey.GetValue("AutoFileAtStartup"))
        AutoArchive = Convert.ToString(Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook").GetValue("AutoNotesArchive"))
        MyProfileID = Convert.ToString(mykey.GetValue("AccountProfileFolderID"))
        mykey2 = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\JalviLin")
        'Sync contacts - PDA
        PDAContactSync = Convert.ToString(mykey.GetValue("PDAContactSync"))

        'Version
        Version = Convert.ToString(mykey2.GetValue("JalviLin Version"))
        'Load the CRM at startup
        LOADCRM = Convert.ToString(mykey.GetValue("LoadCRMAtStartup"))
        Dim MarkSentItems As String = Convert.ToString(mykey.GetValue("MarkSentItems"))

        'NetSuite User Name
        mykey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\JalviLin\\NetSuite")
        NetSuiteUser = Convert.ToString(mykey.GetValue("NetSuiteCompanyID", ""))

        ' Me.Version is the form's label; the local string Version holds the value read from the
        ' registry.
        Me.Version.Text = "Version " & Version

        ' Repaints now so the version text shows before the slow process and registry work that
        ' follows.
        Me.Refresh()
        Dim p As Process
        Dim closed As Boolean = False
        closed = False
        ' Ends every running copy of the four helper processes, so the launches below start single
        ' fresh copies.
        For Each p In System.Diagnostics.Process.GetProcesses
            If p.ProcessName = "JalviLinUtility" Or p.ProcessName = "JalviLinCRM" Or p.ProcessName = "sarchive" Or p.ProcessName = "JalviLin" Then
                p.Kill()
            End If
        Next

        'Set up Auto Archive of Outlook Notes.
        If AutoArchive = "1" Then
            ' Shell with Wait set to False returns at once; each helper starts minimized without
            ' taking focus.
            Shell(ProgramsFolder & "Sarchive.exe", vbMinimizedNoFocus, False)
        End If

        'Auto File Inbox for Old Inbox Setup
        If WebmailFileInbox = "1" Then
            Shell(ProgramsFolder & "JalviLinUtility.exe" & " FileInbox", vbMinimizedNoFocus, False)
        End If

        'Start Up CRM If Set in the Options
        If LOADCRM = "1" And MyProfileID <> "" Then
            ' The CRM helper starts only when its startup flag is "1" and an account profile
            ' folder ID is stored.
            Shell(ProgramsFolder & "JalviLinCRM.exe NoSplash", vbMinimizedNoFocus, False)
        End If

        'Auto start NetSuite connection
        If NetSuiteUser <> "" Then
            'Launch NetSuite
            Shell(ProgramsFolder & "JalviLin NetSuite\JalviLin.exe", vbMinimizedNoFocus, False)
        End If


        'Stay in Lockstep with Contact Sync.
        Dim folder As String = Environment.GetEnvironmentVariable("APPDATA") + "\JalviLin"
        Dim filename As String = String.Format(folder + "\JalviLin-ContactSync.log")
        ' If the log file does not exist, Kill raises an error that is skipped, and startup
        ' carries on.
        Kill(filename)

        Me.Hide()
        ' TypeName returns "Nothing" for an unset reference, so the Outlook wiring below runs only
        ' once the add-in has a Hostfolder.
        If TypeName(Globals.JalviLin_AddIn.Hostfolder) = "Nothing" Then
        Else
            'Options set up as autofiles in Option - Advanced - Automation
            If AutoFileIn = "1" Then
            End If

            'If the "Mark Sent Items" option is selected then we
            'need to check for a Bcc or Cc recipient and must
            'process the contacts.
            If AutoFileSent = "1" Then
                Dim accts As Outlook.Accounts = Globals.JalviLin_AddIn.Application.Session.Accounts
                ' Only the first account in the session decides whether sent items are tracked.
                Dim acct As Outlook.Account = accts.Item(1)
                If acct.AccountType = Outlook.OlAccountType.olImap Then
                    'dont track sent items for IMAP accounts
                Else
                    If MarkSentItems = "1" Then
                        ' Both AutoFileSentEmails and MarkSentItems must be "1" before the add-in
                        ' is handed the Sent Items collection.
                        Globals.JalviLin_AddIn.goSentItems = Globals.JalviLin_AddIn.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderSentMail).Items
                    End If
                End If
            End If
        End If
        StartUpTimer.Enabled = False

    End Sub

    ''' <summary>
    ''' Each tick reads the profile folder's entry ID, store ID and user name from the registry.
    ''' Unless DisableWorkFlow is "1", it turns tasks and then appointments into Mapping calls and
    ''' runs Mapping.CheckReminders. It ends by calling updaterecurse on the profile folder's
    ''' parent.
    ''' </summary>
    Private Sub CheckforEmailsToSendTimer_Tick(sender As System.Object, e As System.EventArgs) Handles CheckforEmailsToSendTimer.Tick
        On Error Resume Next

        Dim ResultFolder As Outlook.Folder
        Dim myResults As Outlook.Items
        Dim strFilter As String
        Dim numresult As Integer
        Dim Counter As Integer
        Dim ii As Integer
        Dim mycheck As Boolean
        Dim mykey As Microsoft.Win32.RegistryKey
        Dim MyFOlder As Outlook.Folder
        Dim MyFolderID, MyStoreID, MyCurrentUser, FileDirectorySalesWorkflow As String


        ' These Mapping counters are set back to zero on every tick, before any Mapping routine
        ' runs.
        Mapping.RunAwayContacts = 0
        Mapping.RunAwayTasks = 0
        Mapping.RunAwayAppts = 0
        Mapping.RunAwayInbox = 0

        mykey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")

        MyFolderID = Convert.ToString(mykey.GetValue("AccountProfileFolderID"))
        MyStoreID = Convert.ToString(mykey.GetValue("JalviLinStoreID"))
        MyCurrentUser = Convert.ToString(mykey.GetValue("UserName"))
        FileDirectorySalesWorkflow = System.Environment.GetEnvironmentVariable("APPDATA") & "\JalviLin"

        mykey.Close()
        mykey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\\JalviLin")
        ' Resolves the stored entry ID and store ID. The folder's Parent is both where "Global
        ' Tasks" is looked up and the root for updaterecurse.
        MyFOlder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(MyFolderID, MyStoreID)

        Dim DisableWorkFlow As String = Convert.ToString(mykey.GetValue("DisableWorkFlow"))
        ' With workflow disabled, the task, appointment and reminder steps are all skipped, but
        ' the folder update still runs.
        If DisableWorkFlow = "1" Then
            GoTo updatefolders
        End If

        ResultFolder = MyFOlder.Parent.Folders("Global Tasks")
        If TypeName(ResultFolder) = "" Then
            GoTo emailsetups
        End If
        If ResultFolder.Name <> "Global Tasks" Then
            GoTo emailsetups
        End If

        strFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager"" = '" & MyCurrentUser.Replace("'", "''") & "'"
        strFilter = strFilter & " AND ""http://schemas.microsoft.com/mapi/id/{00062003-0000-0000-C000-000000000046}/81050040"" <= '" & Now & "'"
        strFilter += " AND ""urn:schemas:contacts:billinginformation"" = 'Email Blast' AND ""http://schemas.microsoft.com/mapi/id/{00062003-0000-0000-C000-000000000046}/811c000b"" = 0 "

        Counter = 1
        mycheck = False

        Mapping.CheckforSalesWorkflow()

        'find all reminders to set for tasks
        strFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager"" = '" & MyCurrentUser.Replace("'", "''") & "'"
        ' The Account Manager clause doubles single quotes, so a user name such as O'Neil stays
        ' one DASL string literal. This clause keeps only items marked 'Task' whose 811c000b
        ' property is 0.
        strFilter += " AND ""urn:schemas:contacts:billinginformation"" = 'Task' AND ""http://schemas.microsoft.com/mapi/id/{00062003-0000-0000-C000-000000000046}/811c000b"" = 0"
        myResults = ResultFolder.Items.Restrict(strFilter)
        If TypeName(myResults) = "Nothing" Then GoTo emailsetups
        ' With no matching tasks, the appointment section still runs.
        If myResults.Count = 0 Then GoTo emailsetups

        Counter = 1
        mycheck = False
        numresult = myResults.Count
        'write reminders for tasks
        For ii = numresult To 1 Step -1
            ' The source item is marked complete only when CreateTask returns True. If the call
            ' fails, the assignment is skipped and mycheck keeps the False set on the line after
            ' the If, so a failure never reuses the previous item's result.
            mycheck = Mapping.CreateTask(myResults(ii).subject, myResults(ii).userproperties("ContactID").value, myResults(ii).userproperties("Inquiry ID").value, myResults(ii).userproperties("Inquiry Name").value, myResults(ii).ReminderPlaySound, myResults(ii).DueDate)
            If mycheck Then myResults(ii).MarkComplete()
            mycheck = False
        Next
emailsetups:
        'find all reminders to set for appointments
        strFilter = "@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager"" = '" & MyCurrentUser.Replace("'", "''") & "'"
        strFilter += " AND ""urn:schemas:contacts:billinginformation"" = 'Appointment' AND ""http://schemas.microsoft.com/mapi/id/{00062003-0000-0000-C000-000000000046}/811c000b"" = 0"
        myResults = ResultFolder.Items.Restrict(strFilter)
        ' If Restrict fails, control jumps to cleanup, which skips CheckReminders and the folder
        ' update for this tick.
        If TypeName(myResults) = "Nothing" Then GoTo reminders

        Counter = 1
        mycheck = False
        numresult = myResults.Count
        'write reminders for appointments
        For ii = numresult To 1 Step -1
            ' The same rule as for tasks applies: a False result or a failed call leaves the item
            ' unmarked.
            mycheck = Mapping.CreateAppt(myResults(ii).subject, myResults(ii).userproperties("ContactID").value, myResults(ii).userproperties("Inquiry ID").value, myResults(ii).userproperties("Inquiry Name").value, myResults(ii).ReminderPlaySound, myResults(ii).DueDate)
            If mycheck Then myResults(ii).MarkComplete()
            mycheck = False
        Next


        Mapping.CheckReminders()

updatefolders:
        ' Reached both after reminders and straight from the DisableWorkFlow check.
        updaterecurse(MyFOlder.Parent)
reminders:
        ResultFolder = Nothing
        MyFOlder = Nothing
        myResults = Nothing
        mykey.Close()
        mykey = Nothing
    End Sub
    ''' <summary>
    ''' Returns at once for any non-post folder or any folder on the reserved name list. An excluded
    ''' folder therefore keeps its whole subtree from being visited, because the recursion at the
    ''' end is never reached.
    ''' </summary>
    Private Sub updaterecurse(ByVal MyFOlder As Outlook.Folder)
        'recursively read and update folders.
        'speeds up finds
        On Error Resume Next
        Dim strFilter As String
        Dim numresult As Integer
        Dim myResults As Outlook.Items
        Dim rdoSession, rdoObject
        Dim myPostitem As Outlook.PostItem

        If MyFOlder.DefaultMessageClass <> "IPM.Post" Then Exit Sub
        Select Case MyFOlder.Name
            Case "Notes", "Global Calendar", "Global Tasks", "Account Contacts", "Leads", "Sticky Notes", "Mailings", "Inbox", "Sent Items", "Calendar", "Tasks", "Deleted Items", "Drafts", "Email"
                Exit Sub
        End Select
        If MyFOlder.Name = "Notes" Then Exit Sub
        ' Matches items whose received date is before 1/1/4501, the same date this routine writes
        ' below.
        strFilter = "@SQL=""urn:schemas:httpmail:datereceived"" < '1/1/4501 12:00 AM'"
        myResults = MyFOlder.Items.Restrict(strFilter)
        If myResults.Count = 0 Then GoTo carryon
        numresult = myResults.Count
        ' Large folders are only sampled. With 25 items, numresult becomes 3 and only items 3, 2
        ' and 1 are stamped; with 7 items, all 7 are.
        If numresult > 10 Then numresult = 3

        rdoSession = CreateObject("JalviLinOMG.RDOSession")
        rdoSession.Logon(, , , , , True)
        Dim Counter As Integer = 1
        ' Lets the Outlook UI process pending messages before the per-item loop.
        Application.DoEvents()
        For Counter = numresult To 1 Step -1
            myPostitem = myResults(Counter)
            rdoObject = rdoSession.GetRDOObjectFromOutlookObject(myPostitem)
            If TypeName(rdoObject) = "Nothing" Then
                ' If converting the typed PostItem gives Nothing, it retries with the item taken
                ' straight from the collection.
                rdoObject = rdoSession.GetRDOObjectFromOutlookObject(myResults(Counter))
            End If

            ' Resets Err before each write, so an error left from the conversion does not remain
            ' in Err.
            Err.Clear()
            rdoObject.Fields("http://schemas.microsoft.com/mapi/proptag/0x0E060040") = #1/1/4501#
            Err.Clear()
            rdoObject.Save()
            rdoObject = Nothing
        Next
        myPostitem = Nothing
        myResults = Nothing
        rdoSession = Nothing
carryon:
        ' Subfolders are visited even when this folder had no matching items, because the empty
        ' case jumps here rather than exiting.
        For Each mysubfolder In MyFOlder.Folders
            updaterecurse(mysubfolder)
        Next


    End Sub

    Private Sub Copyright_Click(sender As Object, e As EventArgs) Handles Copyright.Click

    End Sub
End Class
