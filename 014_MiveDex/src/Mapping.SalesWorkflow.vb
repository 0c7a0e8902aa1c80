' Turns workflow entries kept in a shared Global Tasks folder into the current user's own Outlook
' items. CheckforSalesWorkflow reads folder and store IDs from the registry, then filters Global
' Tasks by the user as Account Manager and by the workflow kind held in the billing information
' field. Email Blast entries are listed in the WorkFlowReminder grid, while Task and Appointment
' entries are handed to CreateTask and CreateAppt. Those two find the contact by ContactID in
' Account Contacts or Leads, stamp a note on it, and create a task or appointment carrying the
' contact's account and opportunity properties. An entry is marked complete only when its create
' call returns True.
Imports Microsoft.Office.Tools.Ribbon
Imports System.Runtime.InteropServices
Imports System.Resources
Imports System.Threading
Imports MadMilkman.Ini

Imports System
Imports System.Net.Mail
Imports System.Reflection
Imports Microsoft.Win32
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop
Imports System.Net.Dns
Imports Microsoft.Office.Interop.Word
Imports System.Data.SqlClient

Partial Module Mapping
    
    ''' <summary>
    ''' One reminder window shared across calls; CheckforSalesWorkflow reuses it while it is visible
    ''' and builds a new one otherwise.
    ''' </summary>
    Private myWorkflowwindow As WorkFlowReminder

    ''' <summary>
    ''' The result stays False only when the campaign is empty or no item with the ContactID is
    ''' found in Account Contacts or Leads. Because of On Error Resume Next, any other failing step
    ''' is skipped, and the task is still saved or shown with whatever fields were set.
    ''' </summary>
    Public Function CreateTask(ByVal mycampaign As String, ByVal contactid As String, ByVal Readrec As String, ByVal DeliveryRec As String, ByVal openme As Boolean, ByVal Mydate As Date) As Boolean
        On Error Resume Next
        Dim myBadFilePath As String = ""
        Dim myPostItem As Outlook.PostItem

        Dim Rec As Object
        Dim myOuterFolder As Outlook.Folder
        Dim myOuterItem As Object
        Dim myContact As Outlook.ContactItem
        Dim mycolitems As Object
        Dim x As Object
        Dim myoitem As Outlook.PostItem
        Dim a As Object
        Dim regAccount As RegistryKey
        ' CreateSubKey opens the key and creates it if absent, so a missing key gives empty values
        ' rather than an error. Convert.ToString turns a missing value into an empty string.
        regAccount = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim AccountFolderID As String = Convert.ToString(regAccount.GetValue("AccountProfileFolderID"))
        Dim StoreID As String = Convert.ToString(regAccount.GetValue("SalesOutlookStoreID"))
        Dim UserName As String = Convert.ToString(regAccount.GetValue("UserName"))
        Dim AppPath As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        regAccount.Close()
        ' The campaign is used as given, so a campaign of O'Neil stays O'Neil in the
        ' contact note and the task subject.
        Dim MyCnt As Integer
        ' An empty campaign ends the call before any lookup, leaving the result False, so the
        ' caller leaves the global entry open.
        If mycampaign = "" Then
            Exit Function
        End If
        myOuterFolder = CType(CType(Globals.SalesOutlook_AddIn.Application.Session, Outlook._NameSpace).GetFolderFromID(AccountFolderID, StoreID), Outlook.Folder)
        myContact = myOuterFolder.Folders("Account Contacts").Items.Find("[ContactID] ='" & contactid & "'")
        ' TypeName gives "Nothing" when Find matched no item. The search then moves to the Leads
        ' folder one level up, beside the account folder, and a miss there too ends the call with
        ' False.
        If TypeName(myContact) = "Nothing" Then
            myContact = myOuterFolder.Parent.Folders("Leads").Items.Find("[ContactID] ='" & contactid & "'")
            If TypeName(myContact) = "Nothing" Then
                Exit Function
            End If
        End If
        ' Find can return any item type in the folder, so the note is written only to items whose
        ' message class contains IPM.Contact.
        If InStr(myContact.MessageClass, "IPM.Contact") > 0 Then
            ' The note goes in front of the existing body, so the newest is first. For campaign
            ' Renewal and user sales1 it reads "<time> Sales Workflow  'Renewal' Task Created.
            ' <time>-sales1" followed by a carriage return.
            myContact.Body = Now & " Sales Workflow  " & "'" & mycampaign & "'" & " Task Created. " & Now & "-" & UserName & vbCr & myContact.Body
            myContact.Save()
        End If

        'Lets Create a Task
        MyCnt = 0

        Dim mypostTaskitem As Outlook.TaskItem
        mypostTaskitem = Globals.SalesOutlook_AddIn.Application.CreateItem(Outlook.OlItemType.olTaskItem)
        ' For campaign X, contact Y, company Z, phone P and city C the subject is "X Y - Z P C";
        ' an empty field leaves a double space.
        mypostTaskitem.Subject = mycampaign & " " & myContact.FullName & " - " & myContact.CompanyName & " " & _
        myContact.Business2TelephoneNumber & " " & myContact.BusinessAddressCity
        ' Each user property is added before it is set, because UserProperties(name) only finds
        ' properties already on the item. A value the contact lacks raises an error that Resume
        ' Next skips, leaving that field empty on the task.
        mypostTaskitem.UserProperties.Add("Account Name", OlUserPropertyType.olText)
        mypostTaskitem.UserProperties("Account Name").Value = myContact.CompanyName
        mypostTaskitem.UserProperties.Add("AccountID", OlUserPropertyType.olText)
        mypostTaskitem.UserProperties("AccountID").Value = myContact.UserProperties("AccountID").Value
        mypostTaskitem.UserProperties.Add("Contact Name", OlUserPropertyType.olText)
        mypostTaskitem.UserProperties("Contact Name").Value = myContact.FullName
        mypostTaskitem.UserProperties.Add("ContactID", OlUserPropertyType.olText)
        mypostTaskitem.UserProperties("ContactID").Value = myContact.UserProperties("ContactID").Value
        mypostTaskitem.UserProperties.Add("Alignment", OlUserPropertyType.olText)
        mypostTaskitem.UserProperties("Alignment").Value = myContact.UserProperties("Alignment").Value
        mypostTaskitem.UserProperties.Add("Account Manager", OlUserPropertyType.olText)
        mypostTaskitem.UserProperties("Account Manager").Value = myContact.UserProperties("Account Manager").Value
        mypostTaskitem.UserProperties.Add("Team", OlUserPropertyType.olText)
        mypostTaskitem.UserProperties("Team").Value = myContact.UserProperties("Team").Value
        mypostTaskitem.UserProperties.Add("Opportunity Name", OlUserPropertyType.olText)
        mypostTaskitem.UserProperties("Opportunity Name").Value = myContact.UserProperties("Opportunity Name").Value
        mypostTaskitem.UserProperties.Add("OppID", OlUserPropertyType.olText)
        mypostTaskitem.UserProperties("OppID").Value = myContact.UserProperties("OppID").Value
        ' The global entry's due date, passed in by CheckforSalesWorkflow, becomes the task's due
        ' date.
        mypostTaskitem.DueDate = Mydate
        mypostTaskitem.Body = mypostTaskitem.Body & vbCrLf & "Created from Workflow"
        ' With openme True the task opens unsaved in an inspector for the user to finish.
        ' Otherwise it is saved and the inspector closed with save, so nothing appears on screen.
        ' Either way the function reports True.
        If openme = True Then
            mypostTaskitem.Display()
        Else
            mypostTaskitem.Save()
            mypostTaskitem.Close(Outlook.OlInspectorClose.olSave)
        End If
        mypostTaskitem = Nothing
        mycolitems = Nothing
        myPostItem = Nothing
        Rec = Nothing
        myOuterFolder = Nothing
        myOuterItem = Nothing
        myContact = Nothing
        x = Nothing
        myoitem = Nothing
        a = Nothing
        CreateTask = True
    End Function

    ''' <summary>
    ''' Works like CreateTask, with the same lookup, contact note, property copy and False cases. It
    ''' builds an appointment instead, writes "Appointment Created" into the note and adds no body
    ''' text.
    ''' </summary>
    Public Function CreateAppt(ByVal mycampaign As String, ByVal contactid As String, ByVal Readrec As String, ByVal DeliveryRec As String, ByVal openme As Boolean, ByVal MyDATE As Date) As Boolean
        Dim myBadFilePath As String = ""
        Dim myPostItem As Outlook.PostItem

        Dim Rec As Object
        Dim myOuterFolder As Outlook.Folder
        Dim myOuterItem As Object
        Dim myContact As Outlook.ContactItem
        Dim mycolitems As Object
        Dim x As Object
        Dim myoitem As Outlook.PostItem
        On Error Resume Next
        Dim a As Object
        Dim regAccount As RegistryKey
        regAccount = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim AccountFolderID As String = Convert.ToString(regAccount.GetValue("AccountProfileFolderID"))
        Dim StoreID As String = Convert.ToString(regAccount.GetValue("SalesOutlookStoreID"))
        Dim UserName As String = Convert.ToString(regAccount.GetValue("UserName"))
        Dim AppPath As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        regAccount.Close()
        ' The campaign is used as given, as in CreateTask, so a campaign of O'Neil stays O'Neil in
        ' the note and the subject.
        Dim MyCnt As Integer
        If mycampaign = "" Then
            Exit Function
        End If
        myOuterFolder = CType(CType(Globals.SalesOutlook_AddIn.Application.Session, Outlook._NameSpace).GetFolderFromID(AccountFolderID, StoreID), Outlook.Folder)
        myContact = myOuterFolder.Folders("Account Contacts").Items.Find("[ContactID] ='" & contactid & "'")
        If TypeName(myContact) = "Nothing" Then
            myContact = myOuterFolder.Parent.Folders("Leads").Items.Find("[ContactID] ='" & contactid & "'")
            If TypeName(myContact) = "Nothing" Then
                Exit Function
            End If
        End If
        If InStr(myContact.MessageClass, "IPM.Contact") > 0 Then
            myContact.Body = Now & " Sales Workflow  " & "'" & mycampaign & "'" & " Appointment Created. " & Now & "-" & UserName & vbCr & myContact.Body
            myContact.Save()
        End If

        MyCnt = 0

        Dim myappt As Outlook.AppointmentItem
        myappt = Globals.SalesOutlook_AddIn.Application.CreateItem(Outlook.OlItemType.olAppointmentItem)
        myappt.Subject = mycampaign & " " & myContact.FullName & " - " & myContact.CompanyName & " " & _
        myContact.Business2TelephoneNumber & " " & myContact.BusinessAddressCity
        myappt.UserProperties.Add("Account Name", OlUserPropertyType.olText)
        myappt.UserProperties("Account Name").Value = myContact.CompanyName
        myappt.UserProperties.Add("AccountID", OlUserPropertyType.olText)
        myappt.UserProperties("AccountID").Value = myContact.UserProperties("AccountID").Value
        myappt.UserProperties.Add("Contact Name", OlUserPropertyType.olText)
        myappt.UserProperties("Contact Name").Value = myContact.FullName
        myappt.UserProperties.Add("ContactID", OlUserPropertyType.olText)
        myappt.UserProperties("ContactID").Value = myContact.UserProperties("ContactID").Value
        myappt.UserProperties.Add("Alignment", OlUserPropertyType.olText)
        myappt.UserProperties("Alignment").Value = myContact.UserProperties("Alignment").Value
        myappt.UserProperties.Add("Account Manager", OlUserPropertyType.olText)
        myappt.UserProperties("Account Manager").Value = myContact.UserProperties("Account Manager").Value
        myappt.UserProperties.Add("Team", OlUserPropertyType.olText)
        myappt.UserProperties("Team").Value = myContact.UserProperties("Team").Value
        myappt.UserProperties.Add("Opportunity Name", OlUserPropertyType.olText)
        myappt.UserProperties("Opportunity Name").Value = myContact.UserProperties("Opportunity Name").Value
        myappt.UserProperties.Add("OppID", OlUserPropertyType.olText)
        myappt.UserProperties("OppID").Value = myContact.UserProperties("OppID").Value


        ' The date passed in, the global entry's due date, becomes the appointment start.
        myappt.Start = MyDATE
        If openme = True Then
            myappt.Display()
        Else
            myappt.Save()
            myappt.Close(Outlook.OlInspectorClose.olSave)
        End If
        myappt = Nothing

        mycolitems = Nothing
        myPostItem = Nothing
        Rec = Nothing
        myOuterFolder = Nothing
        myOuterItem = Nothing
        myContact = Nothing
        x = Nothing
        myoitem = Nothing
        a = Nothing
        CreateAppt = True
    End Function

    ''' <summary>
    ''' Runs three passes over Global Tasks, each restricted to entries whose Account Manager is
    ''' this user and whose billing information names the workflow kind. Labels send an empty Email
    ''' Blast result to the Task pass, send an empty Task result to the Appointment pass, and send a
    ''' disabled workflow or a missing folder to cleanup.
    ''' </summary>
    Public Sub CheckforSalesWorkflow()
        On Error Resume Next
        Dim daywk As Integer
        Dim myTaskitem As Outlook.TaskItem
        Dim myfilterstring As String
        Dim myqueryitems As Outlook.Items
        Dim regAccount As RegistryKey
        regAccount = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim AccountFolderID As String = Convert.ToString(regAccount.GetValue("AccountProfileFolderID"))
        Dim StoreID As String = Convert.ToString(regAccount.GetValue("SalesOutlookStoreID"))
        Dim myUserName As String = Convert.ToString(regAccount.GetValue("UserName"))
        ' Apostrophes are doubled so the name stays inside the quoted DASL literal; for example,
        ' D'Arcy becomes D''Arcy.
        myUserName = Replace(myUserName, "'", "''")

        Dim AppPath As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        regAccount.Close()
        ' regAccount now points at a second key. DisableWorkFlow set to "1" there skips every
        ' pass, and closeit closes this key.
        regAccount = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        Dim DisableWorkFlow As String = Convert.ToString(regAccount.GetValue("DisableWorkFlow", ""))
        If DisableWorkFlow = "1" Then
            GoTo closeit
        End If

        Dim myInnerfolder As Outlook.Folder
        Dim myOuterFolder As Outlook.Folder
        Dim daycntr As Integer
        myOuterFolder = CType(CType(Globals.SalesOutlook_AddIn.Application.Session, _NameSpace).GetFolderFromID(AccountFolderID, StoreID), Outlook.Folder)
        myInnerfolder = myOuterFolder.Parent
        Dim mybodyTxt As String
        Dim myrecID As String
        Dim myemail As String
        Dim myhasAttach As Boolean
        Dim CheckforMessages As Boolean = False
        ' A window the user still has open is reused; a hidden one is replaced by a new
        ' WorkFlowReminder before its grid is filled.
        If Not (myWorkflowwindow.Visible) Then
            myWorkflowwindow = Nothing
            myWorkflowwindow = New WorkFlowReminder
        End If

        ' Clearing the rows first keeps the grid row indexes aligned with the 1-based item loop
        ' below.
        myWorkflowwindow.ContactReminders.Rows.Clear()
        myWorkflowwindow.ContactReminders.ClearSelection()
        myInnerfolder = myInnerfolder.Folders("Global Tasks")
        ' If Folders("Global Tasks") fails, Resume Next skips the assignment and myInnerfolder
        ' stays the parent folder. The name check, not only the Nothing test, is therefore what
        ' catches a missing folder.
        If TypeName(myInnerfolder) = "Nothing" OrElse StrComp(myInnerfolder.Name, "Global Tasks", CompareMethod.Text) <> 0 Then
            GoTo closeit
        End If

        Dim lookcount As Integer
        Dim myitem As Outlook.TaskItem
        Dim cnt As Integer
        ' DASL filter: Account%20Manager is the Account Manager named property with its space
        ' URL-encoded, matched to the escaped user name. The next clause keeps entries whose date
        ' property is at or before Now, and the last keeps Email Blast entries whose flag property
        ' is 0.
        myfilterstring = "@SQL=" & """" & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager" & """" & " = '" & myUserName & "'"
        myfilterstring = myfilterstring & " AND " & """" & "http://schemas.microsoft.com/mapi/id/{00062003-0000-0000-C000-000000000046}/81050040" & """" & " <= '" & Now & "'"
        myfilterstring = myfilterstring & " AND " & """" & "urn:schemas:contacts:billinginformation" & """" & " = 'Email Blast' AND " & _
        """" & "http://schemas.microsoft.com/mapi/id/{00062003-0000-0000-C000-000000000046}/811c000b" & """" & " = 0 "
        ' Restrict returns only the matching items, and the zero-count case goes straight to the
        ' Task pass.
        myqueryitems = myInnerfolder.Items.Restrict(myfilterstring)
        If myqueryitems.Count = 0 Then
            GoTo checktasks
        Else


            If TypeName(myqueryitems) <> "Nothing" Then


                lookcount = 1
                If TypeName(myqueryitems) <> "Nothing" Then
                    If myqueryitems.Count > 0 Then
                        Dim facnt As Integer
                        Dim facnt2 As Integer
                        facnt = 0
                        facnt2 = myqueryitems.Count

                        For facnt = 1 To facnt2 Step 1
                            ' Items is 1-based and grid rows are 0-based, so item facnt fills row
                            ' facnt - 1; for example, item 1 goes to row 0. Column 5 keeps the
                            ' item's EntryID.
                            myitem = myqueryitems.Item(facnt)
                            myWorkflowwindow.ContactReminders.Rows.Add()
                            myWorkflowwindow.ContactReminders.Rows(facnt - 1).Cells(0).Value = myitem.UserProperties("Contact Name").Value 'Contact Name
                            myWorkflowwindow.ContactReminders.Rows(facnt - 1).Cells(1).Value = myitem.UserProperties("Account Name").Value 'Account Name
                            myWorkflowwindow.ContactReminders.Rows(facnt - 1).Cells(2).Value = myitem.Subject 'Reminder
                            myWorkflowwindow.ContactReminders.Rows(facnt - 1).Cells(3).Value = myitem.DueDate 'due Date
                            myWorkflowwindow.ContactReminders.Rows(facnt - 1).Cells(4).Value = "Email"
                            myWorkflowwindow.ContactReminders.Rows(facnt - 1).Cells(5).Value = myitem.EntryID 'Entry ID


                        Next
                        ' The window is refreshed, shown and brought to the front only when at
                        ' least one Email Blast entry was listed.
                        myWorkflowwindow.Refresh()

                        myWorkflowwindow.Show()

                        myWorkflowwindow.Activate()

                    End If

                End If
            Else
                GoTo closeit
            End If
        End If
' The Task filter has no date clause, so open Task entries are handled whatever their due date,
' and that date is passed on as the new task's due date.
checktasks:
        'Lets Check the Events.

        myfilterstring = "@SQL=" & """" & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager" & """" & " = '" & myUserName & "'"
        myfilterstring = myfilterstring & " AND " & """" & "urn:schemas:contacts:billinginformation" & """" & " = 'Task' AND " & _
         """" & "http://schemas.microsoft.com/mapi/id/{00062003-0000-0000-C000-000000000046}/811c000b" & """" & " = 0"
        myqueryitems = myInnerfolder.Items.Restrict(myfilterstring)
        ' Both an unavailable result and an empty result skip to the Appointment pass rather than
        ' to cleanup.
        If TypeName(myqueryitems) = "Nothing" Then
            GoTo exitout
        End If
        If myqueryitems.Count = 0 Then
            GoTo exitout
        End If
        lookcount = 1
        CheckforMessages = False
        Dim cnt2 As Integer
        Dim facnt1 As Integer
        cnt2 = myqueryitems.Count
        ' Counting down from Count means that if a completed entry leaves the restricted
        ' collection, the indexes still to visit are unchanged.
        For facnt1 = cnt2 To 1 Step -1
            ' Subject becomes the campaign and ContactID the lookup key, while Inquiry ID and
            ' Inquiry Name go to Readrec and DeliveryRec. ReminderPlaySound goes to openme, so
            ' that flag decides whether the new task opens on screen.
            CheckforMessages = CreateTask(myqueryitems.Item(facnt1).subject, myqueryitems.Item(facnt1).userproperties("ContactID").value, myqueryitems.Item(facnt1).userproperties("Inquiry ID").value, myqueryitems.Item(facnt1).userproperties("Inquiry Name").value, myqueryitems.Item(facnt1).ReminderPlaySound, myqueryitems.Item(facnt1).DueDate)
            ' Only a True result marks the entry complete, so an entry with an empty subject or an
            ' unknown contact stays open and is tried again on the next call.
            If CheckforMessages = True Then
                myqueryitems.Item(facnt1).MarkComplete()
            End If
            CheckforMessages = False
        Next

' The Appointment filter differs from the Task filter only in the billing information value.
exitout:
        myfilterstring = "@SQL=" & """" & "http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Account%20Manager" & """" & " = '" & myUserName & "'"
        myfilterstring = myfilterstring & " AND " & """" & "urn:schemas:contacts:billinginformation" & """" & " = 'Appointment' AND " & _
         """" & "http://schemas.microsoft.com/mapi/id/{00062003-0000-0000-C000-000000000046}/811c000b" & """" & " = 0"
        myqueryitems = myInnerfolder.Items.Restrict(myfilterstring)
        If TypeName(myqueryitems) = "Nothing" Then
            GoTo closeit
        End If
        lookcount = 1
        CheckforMessages = False
        Dim cnt3 As Integer
        Dim facnt3 As Integer
        ' There is no zero-count check here; with no matches, the loop below simply does not run.
        cnt3 = myqueryitems.Count
        For facnt3 = cnt3 To 1 Step -1
            ' Uses the same argument mapping as the Task pass, with DueDate becoming the
            ' appointment start.
            CheckforMessages = CreateAppt(myqueryitems.Item(facnt3).subject, myqueryitems.Item(facnt3).userproperties("ContactID").value, myqueryitems.Item(facnt3).userproperties("Inquiry ID").value, myqueryitems.Item(facnt3).userproperties("Inquiry Name").value, myqueryitems.Item(facnt3).ReminderPlaySound, myqueryitems.Item(facnt3).DueDate)
            If CheckforMessages = True Then
                myqueryitems.Item(facnt3).MarkComplete()
            End If
            CheckforMessages = False
        Next
' All jumps and the end of the Appointment pass land here, where the COM references are dropped
' and the second registry key is closed.
closeit:
        myInnerfolder = Nothing
        myOuterFolder = Nothing
        myqueryitems = Nothing
        regAccount.Close()
        regAccount = Nothing
    End Sub

End Module
