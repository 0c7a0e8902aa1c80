' Dispatches every button on the add-in's ribbon through one callback, in which the clicked
' control's Id selects a Select Case branch. Before branching, it reads two HKCU registry keys.
' From them it gets the account-profile folder (by stored entry ID and store ID), the user name
' and alignment, the per-button folder paths and the pop-out flag, and all branches share these
' locals. The branches log calls as notes and dial, convert items to custom message classes, move
' explorers to CRM folders, map selected addresses in a browser, find or create contacts and leads
' from mail or contact items, and open forms, reports and templates. From the first line on, On
' Error Resume Next swallows every failure.
Imports Microsoft.Office.Tools.Ribbon
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Runtime.InteropServices
Imports System.IO
Imports MadMilkman.Ini
Imports System.Data
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports Microsoft.Win32

Partial Public Class Ribbon2
    Implements Microsoft.Office.Core.IRibbonExtensibility


#Region "Calls"

    ''' <summary>
    ''' Ribbon callback for all buttons. No return value is ever assigned, so it always returns
    ''' Nothing. Exit Function ends a branch early once an existing item has been opened.
    ''' ribbonID.Context is the window whose ribbon was clicked, and CallContact and DialMenu use
    ''' it.
    ''' </summary>
    Public Function OnMyButtonClick(ByVal ribbonID As IRibbonControl)
        ' While this is in force, a failing statement is skipped and the next one runs. A missing
        ' selection, a CType to the wrong item type, an absent user property or a folder that
        ' cannot be found therefore never stops the handler. Later lines then work with whatever
        ' was left unassigned. Err is inspected only after the note save in the open-contact
        ' branches.
        On Error Resume Next
        ' Wait form used by the two open-contact branches, which label and show it while they
        ' search and hide and close it at their end. It is created on every click, whichever
        ' button was pressed.
        Dim x As New frmWait
        Dim regKey As Microsoft.Win32.RegistryKey
        ' CreateSubKey opens the key, or creates it if it is missing. On a fresh profile the key
        ' is therefore empty and GetValue returns Nothing, which Convert.ToString turns into an
        ' empty string. Every setting read below is "" when it has never been written.
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        Dim saprofilefolderid = Convert.ToString(regKey.GetValue("AccountProfileFolderID"))
        Dim saprofilefolderstore = Convert.ToString(regKey.GetValue("JalviLinStoreID"))
        Dim username = Convert.ToString(regKey.GetValue("UserName"))
        Dim userAlignment = Convert.ToString(regKey.GetValue("Alignment"))
        On Error Resume Next
        ' Resolves the account-profile folder from the stored entry ID and store ID. If either is
        ' empty or stale the call fails, Resume Next skips the assignment and saFolderApp stays
        ' Nothing. Every branch that works under that folder then quietly does nothing.
        Dim saFolderApp As MAPIFolder = Globals.JalviLin_AddIn.Application.Session.GetFolderFromID(saprofilefolderid, saprofilefolderstore)
        ' regKey is reused for the second key. The MapIt branch later reads Browser and
        ' MappingTool from this key, not from the first one.
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\SalesOutlook")
        ' BigButtonFolder1 to 6 hold optional folder paths for the navigation buttons, in this
        ' order: account profiles, contacts, opportunities, leads, notes, customer service. Each
        ' navigation branch reads "" as the default folder for that button and the literal
        ' "Account Profiles" as the profile folder itself. Any other text is a path handed to
        ' getfolder.
        Dim AccountProfilesFolderPath = Convert.ToString(regKey.GetValue("BigButtonFolder1"))
        Dim AccountContactsFolderPath = Convert.ToString(regKey.GetValue("BigButtonFolder2"))
        Dim OpportunitiesFolderPath = Convert.ToString(regKey.GetValue("BigButtonFolder3"))
        Dim LeadsFolderPath = Convert.ToString(regKey.GetValue("BigButtonFolder4"))
        Dim NotesFolderPath = Convert.ToString(regKey.GetValue("BigButtonFolder5"))
        Dim CustomerServiceFolderpath = Convert.ToString(regKey.GetValue("BigButtonFolder6"))
        ' A value of "1" makes the AccountProfiles, Opportunities and AccountContacts buttons open
        ' a second explorer window. Any other value, including the "" default, switches the
        ' current window in place.
        Dim PopOut = Convert.ToString(regKey.GetValue("BigButtonPopOut", ""))
        ' Set only when a contact is built from a mail in the open-contact branches; otherwise it
        ' stays Nothing. The Len(Trim()) test there counts Nothing as empty.
        Dim AccountID As String
        Select Case ribbonID.Id


            ' Runs the reminder check first, then the sales workflow check, on each click.
            Case "CRMReminder"
                CheckReminders()
                CheckforSalesWorkflow()

            Case "CallItemExplorer"
                ' Takes the first selected item in the explorer, since Selection is 1-based. If
                ' nothing is selected or the item is not a contact, the cast fails and the lines
                ' below run with currentContact left Nothing.
                Dim currentContact As ContactItem = CType(Globals.JalviLin_AddIn.Application.ActiveExplorer.Selection.Item(1), Microsoft.Office.Interop.Outlook.ContactItem)
                ' Notes is a child folder of the account-profile folder. The note is created with
                ' the custom IPM.Post.Note class, whose user properties are filled below.
                Dim noteFolder As Folder = saFolderApp.Folders("Notes")
                Dim newNote As PostItem = noteFolder.Items.Add("IPM.Post.Note")
                ' Copies the account and ownership keys (account name, AccountID, contact name,
                ' ContactID, Alignment, Account Manager, Team) onto the note, so the note carries
                ' the same identifiers as the contact it was made from.
                newNote.UserProperties.Item("Account Name").Value = currentContact.CompanyName
                newNote.UserProperties.Item("AccountID").Value = currentContact.UserProperties.Item("AccountID").Value
                newNote.UserProperties.Item("Contact Name").Value = currentContact.FirstName & " " & currentContact.LastName
                newNote.UserProperties.Item("ContactID").Value = currentContact.UserProperties.Item("ContactID").Value
                newNote.UserProperties.Item("Alignment").Value = currentContact.UserProperties.Item("Alignment").Value
                newNote.UserProperties.Item("Account Manager").Value = currentContact.UserProperties.Item("Account Manager").Value
                newNote.UserProperties.Item("Team").Value = currentContact.UserProperties.Item("Team").Value
                ' This Type value has two leading spaces and differs from the "Phone Call" set by
                ' the inspector button, so the two call buttons produce notes with different Type
                ' values.
                newNote.UserProperties.Item("Type").Value = "  Call"
                newNote.Subject = "Call to " & currentContact.FirstName & " " & currentContact.LastName
                ' The note is displayed before dialing, so it is already open for typing while
                ' Outlook's dial dialog for the contact runs.
                newNote.Display()
                Globals.JalviLin_AddIn.Application.Session.Dial(currentContact)
                noteFolder = Nothing
                newNote = Nothing
            Case "CallContact", "DialMenu"
                ' Uses the item of the window whose ribbon was clicked rather than the active
                ' inspector, so the button acts on the contact form it sits on.
                Dim currentContact As ContactItem = ribbonID.Context.currentitem
                Dim noteFolder As Folder = saFolderApp.Folders("Notes")
                Dim newNote As PostItem = noteFolder.Items.Add("IPM.Post.Note")
                newNote.UserProperties.Item("Account Name").Value = currentContact.CompanyName
                newNote.UserProperties.Item("AccountID").Value = currentContact.UserProperties.Item("AccountID").Value
                newNote.UserProperties.Item("Contact Name").Value = currentContact.FirstName & " " & currentContact.LastName
                newNote.UserProperties.Item("ContactID").Value = currentContact.UserProperties.Item("ContactID").Value
                newNote.UserProperties.Item("Alignment").Value = currentContact.UserProperties.Item("Alignment").Value
                newNote.UserProperties.Item("Account Manager").Value = currentContact.UserProperties.Item("Account Manager").Value
                newNote.UserProperties.Item("Team").Value = currentContact.UserProperties.Item("Team").Value
                newNote.UserProperties.Item("Type").Value = "Phone Call"
                newNote.Subject = "Call to " & currentContact.FirstName & " " & currentContact.LastName

                ' Unlike the explorer call button, this one also stamps Last Contact with the
                ' current time. It prepends "<now> Called" and a line break to the contact body,
                ' so the newest call is listed first.
                currentContact.UserProperties.Item("Last Contact").Value = Now()
                currentContact.Body = Now() & " Called " & vbCrLf & currentContact.Body
                newNote.Display()
                Globals.JalviLin_AddIn.Application.Session.Dial(currentContact)
                noteFolder = Nothing
                newNote = Nothing

            Case "ImportContacts"
                ' ImportContacts and SetFilter only show their modeless forms; all further work
                ' happens in those forms.
                Dim z As New ImportContacts
                z.Show()
            Case "SetFilter"
                Dim x1 = New SetFilter
                x1.Show()
            Case "ReadReceipt"
                ' Acts on the item open in the active inspector. If that item is not a mail, the
                ' cast fails and the read-receipt flag is not set.
                Dim currentMail As MailItem = CType(Globals.JalviLin_AddIn.Application.ActiveInspector.CurrentItem, Microsoft.Office.Interop.Outlook.MailItem)
                currentMail.ReadReceiptRequested = True

            Case "DoNotAutoFile"
                ' Same inspector item lookup as above; the open mail's sensitivity is set to
                ' Personal.
                Dim currentMail As MailItem = CType(Globals.JalviLin_AddIn.Application.ActiveInspector.CurrentItem, Microsoft.Office.Interop.Outlook.MailItem)
                currentMail.Sensitivity = Outlook.OlSensitivity.olPersonal

            Case "ConvertApptToJalviLin"
                Dim currentAppt As AppointmentItem = CType(Globals.JalviLin_AddIn.Application.ActiveInspector.CurrentItem, Microsoft.Office.Interop.Outlook.AppointmentItem)
                ' Pointing the message class at the custom appointment form takes several steps.
                ' The item is saved and its IDs captured, then the inspector is closed without
                ' saving again. Finally the item is fetched back from the store and displayed, so
                ' it reopens under the new class. The entry ID is read after Save, since the ID is
                ' taken from the saved item.
                currentAppt.MessageClass = "IPM.Appointment.JalviLinAppt"
                currentAppt.Save()
                Dim itemEntryID As String = currentAppt.EntryID
                ' Parent is the containing folder. Its StoreID, together with the entry ID, lets
                ' GetItemFromID find the item in whichever store holds it.
                Dim itemStoreID As String = currentAppt.Parent.storeid
                currentAppt.Close(OlInspectorClose.olDiscard)
                currentAppt = Globals.JalviLin_AddIn.Application.Session.GetItemFromID(itemEntryID, itemStoreID)
                currentAppt.Display()
            Case "ConvertTaskToJalviLin"
                Dim currentTask As TaskItem = CType(Globals.JalviLin_AddIn.Application.ActiveInspector.CurrentItem, Microsoft.Office.Interop.Outlook.TaskItem)
                ' Same save, capture, discard-close and reload sequence as the appointment case,
                ' using the custom task class.
                currentTask.MessageClass = "IPM.Task.JalviLinTask"
                currentTask.Save()
                Dim itemEntryID As String = currentTask.EntryID
                Dim itemStoreID As String = currentTask.Parent.storeid
                currentTask.Close(OlInspectorClose.olDiscard)
                currentTask = Globals.JalviLin_AddIn.Application.Session.GetItemFromID(itemEntryID, itemStoreID)
                currentTask.Display()


            Case "JalviLinSetup"
                ' Keeps the items of the profile folder's parent in a global before the setup post
                ' is located among those same items.
                Globals.JalviLin_AddIn.goSalesOutlookSetup = saFolderApp.Parent.Items
                ' The setup form is the post under the parent of Account Profiles whose message
                ' class is IPM.Post.JalviLinSetup. Find returns only the first such item.
                Dim strFilter As String = "@SQL=""http://schemas.microsoft.com/mapi/proptag/0x001a001e"" = 'IPM.Post.JalviLinSetup'"
                Dim myItem As PostItem = saFolderApp.Parent.Items.FInd(strFilter)
                myItem.Display()
                myItem = Nothing

            Case "MapIt"
                ' Directions base address. Each selected item adds one "/street+city+state"
                ' segment after it, so several selected items become stops on one route.
                Dim maptoolURL As String = "https://www.google.com/maps/dir"
                Dim browser As String = Convert.ToString(regKey.GetValue("Browser"))
                ' When MappingTool is unset it falls back to "Google Maps".
                Dim mappingtool As String = Convert.ToString(regKey.GetValue("MappingTool"))
                If mappingtool = "" Then
                    mappingtool = "Google Maps"
                Else
                End If
                If maptoolURL = "" Then
                    maptoolURL = "https://www.google.com/maps/dir"
                Else
                End If
                Dim selectedItems As Selection = Globals.JalviLin_AddIn.Application.ActiveExplorer.Selection
                Dim selectedaddress As String = ""
                ' The name of the folder shown in the active explorer decides which properties
                ' supply the address. In any other folder the branch opens nothing.
                Select Case Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder.Name
                    Case "Account Profiles"
                        If Not selectedItems Is Nothing Then

                            For i As Integer = 1 To selectedItems.Count
                                Dim pi As PostItem = CType(selectedItems.Item(i), Microsoft.Office.Interop.Outlook.PostItem)
                                ' Items with an empty AccountAddress1 are skipped and add no stop.
                                ' Example: a post with 12 Main St, Springfield and IL adds "/12
                                ' Main St+Springfield+IL".
                                If pi.UserProperties.Item("AccountAddress1").Value <> "" Then
                                    selectedaddress = selectedaddress + "/" & pi.UserProperties.Item("AccountAddress1").Value & "+" & pi.UserProperties.Item("AccountCity").Value & "+" & pi.UserProperties.Item("AccountState").Value
                                End If
                                pi = Nothing
                            Next
                            ' Spaces become "+" only after all segments are joined, which turns
                            ' the example into "/12+Main+St+Springfield+IL". That string is
                            ' appended directly to the base address.
                            selectedaddress = Replace(selectedaddress, " ", "+")
                            ' A Browser setting of "Internet Explorer" drives IE through COM and
                            ' makes it visible. Any other value, including "", tries the 32-bit
                            ' Chrome path, and if that file is absent it hands a microsoft-edge:
                            ' URI to the shell.
                            If browser = "Internet Explorer" Then
                                Dim ieBrowser = CreateObject("InternetExplorer.Application")
                                ieBrowser.navigate(maptoolURL & selectedaddress)
                                ieBrowser.Visible = True
                            Else
                                If System.IO.File.Exists("C:\Program Files (x86)\Google\Chrome\Application\chrome.exe") Then
                                    Shell("C:\Program Files (x86)\Google\Chrome\Application\chrome.exe " & maptoolURL & selectedaddress, vbMaximizedFocus)
                                Else
                                    System.Diagnostics.Process.Start("microsoft-edge:" & maptoolURL & selectedaddress, vbMaximizedFocus)
                                End If
                            End If
                        Else
                        End If

                    Case "Account Contacts", "Leads"
                        If Not selectedItems Is Nothing Then

                            For i As Integer = 1 To selectedItems.Count
                                Dim ci As ContactItem = CType(selectedItems.Item(i), Microsoft.Office.Interop.Outlook.ContactItem)
                                ' Contacts with no business address use their home street, city
                                ' and state. Otherwise the business street, city, state, postal
                                ' code and country are all joined with "+".
                                If ci.BusinessAddress = "" Then
                                    selectedaddress = selectedaddress + "/" & ci.HomeAddressStreet & "+" & ci.HomeAddressCity & "+" & ci.HomeAddressState
                                Else
                                    selectedaddress = selectedaddress + "/" & ci.BusinessAddressStreet & "+" & ci.BusinessAddressCity & "+" & ci.BusinessAddressState & "+" & ci.BusinessAddressPostalCode & "+" & ci.BusinessAddressCountry
                                End If
                                ci = Nothing
                            Next
                            selectedaddress = Replace(selectedaddress, " ", "+")
                            If browser = "Internet Explorer" Then
                                Dim ieBrowser = CreateObject("InternetExplorer.Application")
                                ieBrowser.navigate(maptoolURL & selectedaddress)
                                ieBrowser.Visible = True
                            Else
                                If System.IO.File.Exists("C:\Program Files (x86)\Google\Chrome\Application\chrome.exe") Then
                                    Shell("C:\Program Files (x86)\Google\Chrome\Application\chrome.exe " & maptoolURL & selectedaddress, vbMaximizedFocus)
                                Else
                                    System.Diagnostics.Process.Start("microsoft-edge:" & maptoolURL & selectedaddress, vbMaximizedFocus)
                                End If
                            End If
                        Else
                        End If
                    Case "Opportunities"
                        If Not selectedItems Is Nothing Then

                            For i As Integer = 1 To selectedItems.Count
                                Dim pi As PostItem = CType(selectedItems.Item(i), Microsoft.Office.Interop.Outlook.PostItem)
                                ' Opportunities keep their address in StreetAddressInfo,
                                ' CityAddressInfo and StateAddressInfo. Items with an empty street
                                ' add no stop.
                                If pi.UserProperties.Item("StreetAddressInfo").Value <> "" Then
                                    selectedaddress = selectedaddress + "/" & pi.UserProperties.Item("StreetAddressInfo").Value & "+" & pi.UserProperties.Item("CityAddressInfo").Value & "+" & pi.UserProperties.Item("StateAddressInfo").Value
                                End If
                                pi = Nothing
                            Next
                            selectedaddress = Replace(selectedaddress, " ", "+")
                            If browser = "Internet Explorer" Then
                                Dim ieBrowser = CreateObject("InternetExplorer.Application")
                                ieBrowser.navigate(maptoolURL & selectedaddress)
                                ieBrowser.Visible = True
                            Else
                                If System.IO.File.Exists("C:\Program Files (x86)\Google\Chrome\Application\chrome.exe") Then
                                    Shell("C:\Program Files (x86)\Google\Chrome\Application\chrome.exe " & maptoolURL & selectedaddress, vbMaximizedFocus)
                                Else
                                    System.Diagnostics.Process.Start("microsoft-edge:" & maptoolURL & selectedaddress, vbMaximizedFocus)
                                End If
                            End If
                        Else
                        End If

                End Select
            Case "web2lead"
                ' Converts the current mail to a lead through ConvertEmail2LeadButton; nothing
                ' else is done here.
                ConvertEmail2LeadButton()
            Case "AccountProfilesSelect"
                Dim JalviLinFolders As New SalesOutlookFolderSettings
                JalviLinFolders.Show()
            Case "UserSelect"
                ' Shows Outlook's standard select-names dialog. The chosen names are not read back
                ' in this branch.
                Dim JalviLinF As SelectNamesDialog = Globals.JalviLin_AddIn.Application.Session.GetSelectNamesDialog
                JalviLinF.Display()
            Case "ExcelDashBoard"
                Dim frmspread As New frmSpreadsheet
                frmspread.Show()
            Case "PowerBI"
                Dim frmpowerbiReports As New frmPowerBI
                frmpowerbiReports.Show()

            Case "Dashboard"
                Dim Os As String = My.Computer.Info.OSFullName
                ' The running-copy check is skipped on Server editions, so there every click
                ' starts a new JalviLinCRM process. Elsewhere an existing copy is brought to the
                ' front and the function returns.
                If InStr(Os, "Server") = 0 Then
                    ' ProcessName is the executable name without ".exe". The first running process
                    ' with that name is activated, and the handler ends without launching another
                    ' copy.
                    For Each pro As Process In Process.GetProcesses()
                        If pro.ProcessName = "JalviLinCRM" Then
                            AppActivate(pro.Id)
                            Exit Function
                        End If
                    Next
                End If

                ' ProgramFiles(x86) exists only on 64-bit Windows. On 32-bit systems it is empty
                ' and ProgramFiles is used instead, and the add-in's own folder is appended either
                ' way.
                Dim JalviLinAppPath As String = System.Environment.GetEnvironmentVariable("ProgramFiles(x86)")
                If JalviLinAppPath = "" Then
                    JalviLinAppPath = System.Environment.GetEnvironmentVariable("ProgramFiles")
                End If
                JalviLinAppPath += "\JalviLin\"
                Shell(JalviLinAppPath & "JalviLinCRM.exe", vbNormalFocus)

            Case "AccountProfiles"
                ' With PopOut on and fewer than two explorer windows open, a new explorer opens on
                ' the target folder. Once a second window exists, later clicks move the active
                ' window instead of opening more.
                Dim numexplorers = Globals.JalviLin_AddIn.Application.Explorers.Count
                If PopOut = "1" Then
                    If numexplorers < 2 Then
                        Dim saexplorer As Explorer
                        saexplorer = Globals.JalviLin_AddIn.Application.Explorers.Add(saFolderApp, Outlook.OlFolderDisplayMode.olFolderDisplayNormal)
                        saexplorer.Display()
                    Else
                        ' Configured path first: "Account Profiles" means the profile folder
                        ' itself, any other text is resolved by getfolder, and "" falls back to
                        ' the profile folder.
                        If AccountProfilesFolderPath <> "" Then
                            If AccountProfilesFolderPath = "Account Profiles" Then
                                Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp
                            Else
                                Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = getfolder(AccountProfilesFolderPath)
                            End If
                        Else
                            Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp
                        End If
                    End If
                Else
                    If AccountProfilesFolderPath <> "" Then
                        If AccountProfilesFolderPath = "Account Profiles" Then
                            Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp
                        Else
                            Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = getfolder(AccountProfilesFolderPath)
                        End If
                    Else
                        Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp
                    End If
                End If
                ' After the folder change, tab visibility is refreshed. This is the only branch
                ' that also reloads the ribbon through Ribbon_Load.
                MyTab_GetVisible("ribbon")
                Ribbon_Load("ribbon")
            Case "Opportunities"
                Dim numexplorers = Globals.JalviLin_AddIn.Application.Explorers.Count
                If PopOut = "1" Then
                    If numexplorers < 2 Then
                        Dim saexplorer As Explorer
                        ' The default target is the Opportunities child of the profile folder,
                        ' both for a new window and for in-place navigation.
                        saexplorer = Globals.JalviLin_AddIn.Application.Explorers.Add(saFolderApp.Folders("Opportunities"), Outlook.OlFolderDisplayMode.olFolderDisplayNormal)
                        saexplorer.Display()
                    Else
                        If OpportunitiesFolderPath <> "" Then
                            If OpportunitiesFolderPath = "Account Profiles" Then
                                Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp
                            Else
                                Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = getfolder(OpportunitiesFolderPath)
                            End If
                        Else
                            Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp.Folders("Opportunities")
                        End If
                    End If
                Else
                    If OpportunitiesFolderPath <> "" Then
                        If OpportunitiesFolderPath = "Account Profiles" Then
                            Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp
                        Else
                            Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = getfolder(OpportunitiesFolderPath)
                        End If
                    Else
                        Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp.Folders("Opportunities")
                    End If
                End If
                MyTab_GetVisible("ribbon")
            Case "AccountContacts"
                Dim numexplorers = Globals.JalviLin_AddIn.Application.Explorers.Count
                If PopOut = "1" Then
                    If numexplorers < 2 Then
                        Dim saexplorer As Explorer
                        ' The default target is the Account Contacts child of the profile folder;
                        ' path handling matches the other pop-out buttons.
                        saexplorer = Globals.JalviLin_AddIn.Application.Explorers.Add(saFolderApp.Folders("Account Contacts"), Outlook.OlFolderDisplayMode.olFolderDisplayNormal)
                        saexplorer.Display()
                    Else
                        If AccountContactsFolderPath <> "" Then
                            If AccountContactsFolderPath = "Account Profiles" Then
                                Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp
                            Else
                                Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = getfolder(AccountContactsFolderPath)
                            End If
                        Else
                            Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp.Folders("Account Contacts")
                        End If
                    End If
                Else
                    If AccountContactsFolderPath <> "" Then
                        If AccountContactsFolderPath = "Account Profiles" Then
                            Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp
                        Else
                            Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = getfolder(AccountContactsFolderPath)
                        End If
                    Else
                        Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp.Folders("Account Contacts")
                    End If
                End If
                MyTab_GetVisible("ribbon")
            Case "Leads"
                ' Leads has no pop-out handling. Its default folder sits beside the profile
                ' folder, under its parent, rather than inside it.
                If LeadsFolderPath <> "" Then
                    If LeadsFolderPath = "Account Profiles" Then
                        Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp
                    Else
                        Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = getfolder(LeadsFolderPath)
                    End If
                Else
                    Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp.Parent.Folders("Leads")
                End If
                MyTab_GetVisible("ribbon")
            Case "Notes"
                ' Notes and Customer Service default to children of the profile folder and always
                ' navigate the current window in place.
                If NotesFolderPath <> "" Then
                    If NotesFolderPath = "Account Profiles" Then
                        Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp
                    Else
                        Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = getfolder(NotesFolderPath)
                    End If
                Else
                    Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp.Folders("Notes")
                End If
                MyTab_GetVisible("ribbon")
            Case "CustomerService"
                If CustomerServiceFolderpath <> "" Then
                    If CustomerServiceFolderpath = "Account Profiles" Then
                        Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp
                    Else
                        Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = getfolder(CustomerServiceFolderpath)
                    End If
                Else
                    Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp.Folders("Customer Service")
                End If
                MyTab_GetVisible("ribbon")
            Case "DropDowns"
                ' Drop Downs has no configurable path and always opens that child of the profile
                ' folder.
                Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = saFolderApp.Folders("Drop Downs")
                MyTab_GetVisible("ribbon")
            Case "Inbox"

                ' Returns the current explorer to the session's default Inbox.
                Globals.JalviLin_AddIn.Application.ActiveExplorer.CurrentFolder = Globals.JalviLin_AddIn.Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox)
                MyTab_GetVisible("ribbon")
            Case "Cache"
                CacheUpdate()
            Case "CreateNote", "CreateNoteNew"
                ' dlgSend is constructed with True for CreateNote, CreateNoteNew and
                ' CreateNoteItemEx, and with False for CreateNoteItem and CreateNoteItemNew. The
                ' dialog decides what that flag changes.
                Dim x1 = New dlgSend(True)
                x1.Show()
            Case "CreateNoteItemEx"
                Dim x1 = New dlgSend(True)
                x1.Show()
            Case "CreateNoteItem", "CreateNoteItemNew"
                Dim x1 = New dlgSend(False)
                x1.Show()
            Case "OpenContact", "OpenContactNew"
                On Error Resume Next
                ' Opens the CRM record for the person on the other side of the open mail. A mail
                ' in the Inbox is matched on its sender and one in Sent Items on its first
                ' recipient. In any other folder the filter stays empty. The folder test compares
                ' display names only.
                Dim currentMail As MailItem = CType(Globals.JalviLin_AddIn.Application.ActiveInspector.CurrentItem, Microsoft.Office.Interop.Outlook.MailItem)
                Dim email As String = ""
                If currentMail.Parent.name = Globals.JalviLin_AddIn.Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox).Name Then
                    ' Single quotes are doubled so an address with an apostrophe, such as o'neil,
                    ' stays inside the quoted literal of the filter as o''neil.
                    Dim senderAddress As String = Replace(currentMail.SenderEmailAddress, "'", "''")
                    ' DASL filter that matches the address as a substring, through Like '%...%',
                    ' in any of three named contact properties. A contact matches whichever of the
                    ' three holds it.
                    email = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & senderAddress & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & senderAddress & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f"" Like '%" & senderAddress & "%'"
                    ' The wait form is labelled with the person's display name and shown before
                    ' the search. Refresh makes the label paint before the blocking Restrict call.
                    x.Label1.Text = "Searching for " & currentMail.SenderName
                    x.Label1.Refresh()
                    x.Show()
                Else
                    If currentMail.Parent.name = Globals.JalviLin_AddIn.Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail).Name Then
                        Dim recipientAddress As String = Replace(currentMail.Recipients(1).Address, "'", "''")
                        email = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & recipientAddress & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & recipientAddress & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f"" Like '%" & recipientAddress & "%'"
                        x.Label1.Text = "Searching for " & currentMail.Recipients(1).Name
                        x.Label1.Refresh()
                        x.Show()
                    End If
                End If

                ' Account Contacts is searched first. When several contacts match, only the first
                ' in collection order is opened.
                Dim foundContact As Outlook.Items = saFolderApp.Folders("Account Contacts").Items.Restrict(email)

                If foundContact.Count > 0 Then
                    Dim FoundItem As Outlook.ContactItem = CType(foundContact(1), Outlook.ContactItem)
                    FoundItem.Display()
                Else
                    ' With no contact match, the search falls back to the Leads folder beside the
                    ' profile folder. Find returns the first matching lead, or Nothing.
                    Dim oContact As Outlook.ContactItem = saFolderApp.Parent.Folders("Leads").Items.find(email)
                    oContact.Display()
                    ' When no lead matched, the Display call above fails and is skipped, and this
                    ' block offers to create an account contact from the mail.
                    If oContact Is Nothing Then
                        Dim mymail As MailItem = CType(Globals.JalviLin_AddIn.Application.ActiveInspector.CurrentItem, Microsoft.Office.Interop.Outlook.MailItem)
                        Dim sEmail As String = mymail.SenderEmailAddress
                        ' For sent mail, the address used is the first recipient's, the same one
                        ' the search used.
                        If mymail.Parent.name = Globals.JalviLin_AddIn.Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail).Name Then sEmail = mymail.Recipients(1).Address
                        Dim stitle As String = mymail.SenderName
                        Dim intResult As Integer = MsgBox("JalviLin Account/Contact " & sEmail & " NOT FOUND!" & Chr(13) & "Would you like to Create an Account/Contact", vbYesNo, "JalviLin")
                        If intResult = vbYes Then
                            Dim FirstName As String = Mid(sEmail, 1, (InStr(1, sEmail, "@") - 1))
                            Dim Website As String = Mid(sEmail, InStr(1, sEmail, "@") + 1, Len(sEmail))
                            Dim CompanyName As String
                            If InStr(1, Website, ".com") = 0 Then
                                CompanyName = Website
                            Else
                                CompanyName = Mid(Website, 1, (InStr(1, Website, ".com") - 1))
                            End If
                            Website = "www." & Mid(sEmail, InStr(1, sEmail, "@") + 1, Len(sEmail))
                            ' GenerateID supplies a fresh ContactID, which is also written to the
                            ' note below so the note and the new contact share it.
                            Dim contactID As String = GenerateID()

                            ' Created directly in Account Contacts with the custom contact class,
                            ' rather than copied from another item.
                            Dim Conf As Outlook.ContactItem = CType(saFolderApp.Folders("Account Contacts").Items.Add("IPM.Contact.Account Contact"), Outlook.ContactItem)

                            Conf.UserProperties.Item("ContactID").Value = contactID
                            ' Account Manager and Team default to GetUserName(). The block below
                            ' overwrites them, along with the address, phone, fax, AccountID,
                            ' Alignment and account name, from the mail's own user properties.
                            ' Where the mail lacks such a property, the read fails and Resume Next
                            ' leaves the earlier value.
                            Conf.UserProperties.Item("Account Manager").Value = GetUserName()
                            Conf.UserProperties.Item("Team").Value = GetUserName()
                            ' TypeName of an unset reference is "Nothing", so this block runs
                            ' whenever a mail item was obtained above.
                            If TypeName(mymail) <> "Nothing" Then
                                Conf.BusinessAddressStreet = mymail.UserProperties.Item("AccountAddress1").Value
                                Conf.BusinessAddressCity = mymail.UserProperties.Item("AccountCity").Value
                                Conf.BusinessAddressPostalCode = mymail.UserProperties.Item("Accountzip").Value
                                Conf.BusinessAddressState = mymail.UserProperties.Item("AccountState").Value
                                Conf.BusinessTelephoneNumber = mymail.UserProperties.Item("AccountPhone").Value
                                Conf.BusinessFaxNumber = mymail.UserProperties.Item("Account Fax").Value
                                Conf.UserProperties.Item("Account Manager").Value = mymail.UserProperties.Item("Account Manager").Value
                                Conf.UserProperties.Item("Team").Value = mymail.UserProperties.Item("Team").Value
                                Conf.UserProperties.Item("AccountID").Value = mymail.UserProperties.Item("AccountID").Value
                                AccountID = mymail.UserProperties.Item("AccountID").Value
                                Conf.UserProperties.Item("Alignment").Value = mymail.UserProperties.Item("Alignment").Value
                                ' When the mail carries an Account Name, it replaces the name
                                ' guessed from the domain.
                                CompanyName = mymail.UserProperties.Item("Account Name").Value
                            End If
                            Conf.UserProperties.Item("Account Name").Value = CompanyName
                            Conf.CompanyName = CompanyName
                            Conf.WebPage = Website
                            ' The local part of the address becomes both the full name and the
                            ' subject, for example "jsmith".
                            Conf.FullName = FirstName
                            Conf.Subject = FirstName
                            Conf.Email1Address = sEmail


                            ' Saved and displayed before the note is built. The note then copies
                            ' the contact's final Account Manager, Team and Alignment.
                            Conf.Save()
                            Conf.Display()


                            Dim noteFolder As Outlook.MAPIFolder = saFolderApp.Folders.Item("Notes")
                            Dim newNote As Outlook.PostItem = noteFolder.Items.Add("IPM.Post.Note")
                            newNote.UserProperties.Item("AccountID").Value = AccountID
                            newNote.UserProperties.Item("ContactID").Value = contactID
                            newNote.UserProperties.Item("Account Manager").Value = Conf.UserProperties.Item("Account Manager").Value
                            newNote.UserProperties.Item("Team").Value = Conf.UserProperties.Item("Team").Value
                            newNote.UserProperties.Item("Alignment").Value = Conf.UserProperties.Item("Alignment").Value
                            ' With no AccountID taken from the mail, the note's Account Name is
                            ' left blank rather than set to the guessed company. Otherwise the
                            ' contact's company name is used.
                            If Len(Trim(AccountID)) = 0 Then
                                newNote.UserProperties.Item("Account Name").Value = ""
                            Else
                                newNote.UserProperties.Item("Account Name").Value = Conf.CompanyName
                            End If
                            newNote.UserProperties.Item("Contact Name").Value = Conf.FullName
                            ' NoteID holds the source mail's entry ID, so the note points back to
                            ' that message.
                            newNote.UserProperties.Item("NoteID").Value = mymail.EntryID
                            newNote.UserProperties.Item("Type").Value = "Email (Received)"
                            newNote.Subject = mymail.Subject
                            newNote.UserProperties.Item("Original Sender").Value = mymail.SenderName
                            newNote.UserProperties.Item("Original Sent Time").Value = mymail.SentOn
                            newNote.UserProperties.Item("Activity Date").Value = mymail.SentOn
                            ' Two blank lines lead the body, above the copied mail text.
                            newNote.Body = vbCrLf & vbCrLf & mymail.Body

                            Dim olAttachments As Outlook.Attachments = newNote.Attachments

                            ' By value, so the note carries its own copy of
                            ' the mail.
                            olAttachments.Add(mymail, , OlAttachmentType.olByValue)
                            ' Err is cleared just before Save, so the check below reports only a
                            ' failure of Save itself and not an error swallowed earlier in this
                            ' branch.
                            Err.Clear()
                            newNote.Save()
                            If Err.Number > 0 Then
                                MsgBox("The note was not saved. " & Err.Description, vbCritical, "JalviLin Create Note")
                            End If

                        Else
                        End If


                    End If

                End If
                ' The wait form is hidden and closed on every path through this branch, including
                ' when it was never shown.
                x.Hide()
                x.Close()




            Case "OpencontactExplorerEx", "OpenContactExplorer"
                ' Explorer version of the open-contact flow: the mail is the first selected
                ' explorer item rather than the inspector item. The lookup and create steps
                ' otherwise match the inspector version.
                Dim currentMail As MailItem = CType(Globals.JalviLin_AddIn.Application.ActiveExplorer.Selection.Item(1), Microsoft.Office.Interop.Outlook.MailItem)
                Dim email As String = ""
                If currentMail.Parent.name = Globals.JalviLin_AddIn.Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderInbox).Name Then
                    Dim senderAddress As String = Replace(currentMail.SenderEmailAddress, "'", "''")
                    email = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & senderAddress & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & senderAddress & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f"" Like '%" & senderAddress & "%'"
                    x.Label1.Text = "Searching for " & currentMail.SenderName
                    x.Label1.Refresh()
                    x.Show()
                Else
                    If currentMail.Parent.name = Globals.JalviLin_AddIn.Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail).Name Then
                        Dim recipientAddress As String = Replace(currentMail.Recipients(1).Address, "'", "''")
                        email = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & recipientAddress & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & recipientAddress & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80a4001f"" Like '%" & recipientAddress & "%'"
                        x.Label1.Text = "Searching for " & currentMail.Recipients(1).Name
                        x.Label1.Refresh()
                        x.Show()
                    End If
                End If

                Dim foundContact As Outlook.Items = saFolderApp.Folders("Account Contacts").Items.Restrict(email)

                If foundContact.Count > 0 Then
                    Dim FoundItem As Outlook.ContactItem = CType(foundContact(1), Outlook.ContactItem)
                    FoundItem.Display()
                Else
                    ' Leads are searched with Restrict here, so a miss yields an empty collection
                    ' rather than Nothing. Item(1) then fails and is skipped, and Count = 0 leads
                    ' to the create prompt.
                    Dim oContact As Outlook.Items = saFolderApp.Parent.Folders("Leads").Items.restrict(email)
                    oContact.Item(1).Display()
                    If oContact.Count = 0 Then
                        ' The same first selected item is read again as the source for the new
                        ' contact and its note.
                        Dim mymail As MailItem = CType(Globals.JalviLin_AddIn.Application.ActiveExplorer.Selection.Item(1), Microsoft.Office.Interop.Outlook.MailItem)
                        Dim sEmail As String = mymail.SenderEmailAddress
                        If mymail.Parent.name = Globals.JalviLin_AddIn.Application.Session.GetDefaultFolder(OlDefaultFolders.olFolderSentMail).Name Then sEmail = mymail.Recipients(1).Address
                        Dim stitle As String = mymail.SenderName
                        Dim intResult As Integer = MsgBox("JalviLin Account/Contact " & sEmail & " NOT FOUND!" & Chr(13) & "Would you like to Create an Account/Contact", vbYesNo, "JalviLin")
                        If intResult = vbYes Then

                            Dim FirstName As String = Mid(sEmail, 1, (InStr(1, sEmail, "@") - 1))
                            Dim Website As String = Mid(sEmail, InStr(1, sEmail, "@") + 1, Len(sEmail))
                            Dim CompanyName As String
                            If InStr(1, Website, ".com") = 0 Then
                                CompanyName = Website
                            Else
                                CompanyName = Mid(Website, 1, (InStr(1, Website, ".com") - 1))
                            End If
                            Website = "www." & Mid(sEmail, InStr(1, sEmail, "@") + 1, Len(sEmail))
                            Dim contactID As String = GenerateID()

                            Dim Conf As Outlook.ContactItem = CType(saFolderApp.Folders("Account Contacts").Items.Add("IPM.Contact.Account Contact"), Outlook.ContactItem)

                            Conf.UserProperties.Item("ContactID").Value = contactID
                            Conf.UserProperties.Item("Account Manager").Value = GetUserName()
                            Conf.UserProperties.Item("Team").Value = GetUserName()
                            If TypeName(mymail) <> "Nothing" Then
                                Conf.BusinessAddressStreet = mymail.UserProperties.Item("AccountAddress1").Value
                                Conf.BusinessAddressCity = mymail.UserProperties.Item("AccountCity").Value
                                Conf.BusinessAddressPostalCode = mymail.UserProperties.Item("Accountzip").Value
                                Conf.BusinessAddressState = mymail.UserProperties.Item("AccountState").Value
                                Conf.BusinessTelephoneNumber = mymail.UserProperties.Item("AccountPhone").Value
                                Conf.BusinessFaxNumber = mymail.UserProperties.Item("Account Fax").Value
                                Conf.UserProperties.Item("Account Manager").Value = mymail.UserProperties.Item("Account Manager").Value
                                Conf.UserProperties.Item("Team").Value = mymail.UserProperties.Item("Team").Value
                                Conf.UserProperties.Item("AccountID").Value = mymail.UserProperties.Item("AccountID").Value
                                AccountID = mymail.UserProperties.Item("AccountID").Value
                                Conf.UserProperties.Item("Alignment").Value = mymail.UserProperties.Item("Alignment").Value
                                CompanyName = mymail.UserProperties.Item("Account Name").Value
                            End If
                            Conf.UserProperties.Item("Account Name").Value = CompanyName
                            Conf.CompanyName = CompanyName
                            Conf.WebPage = Website
                            Conf.FullName = FirstName
                            Conf.Subject = FirstName
                            Conf.Email1Address = sEmail


                            Conf.Save()
                            Conf.Display()

                            ' The note is built exactly as in the inspector version: shared
                            ' ContactID, owner fields copied from the saved contact, and the mail
                            ' attached by value.
                            Dim noteFolder As Outlook.MAPIFolder = saFolderApp.Folders.Item("Notes")
                            Dim newNote As Outlook.PostItem = noteFolder.Items.Add("IPM.Post.Note")
                            newNote.UserProperties.Item("AccountID").Value = AccountID
                            newNote.UserProperties.Item("ContactID").Value = contactID
                            newNote.UserProperties.Item("Account Manager").Value = Conf.UserProperties.Item("Account Manager").Value
                            newNote.UserProperties.Item("Team").Value = Conf.UserProperties.Item("Team").Value
                            newNote.UserProperties.Item("Alignment").Value = Conf.UserProperties.Item("Alignment").Value
                            If Len(Trim(AccountID)) = 0 Then
                                newNote.UserProperties.Item("Account Name").Value = ""
                            Else
                                newNote.UserProperties.Item("Account Name").Value = Conf.CompanyName
                            End If
                            newNote.UserProperties.Item("Contact Name").Value = Conf.FullName
                            newNote.UserProperties.Item("NoteID").Value = mymail.EntryID
                            newNote.UserProperties.Item("Type").Value = "Email (Received)"
                            newNote.Subject = mymail.Subject
                            newNote.UserProperties.Item("Original Sender").Value = mymail.SenderName
                            newNote.UserProperties.Item("Original Sent Time").Value = mymail.SentOn
                            newNote.UserProperties.Item("Activity Date").Value = mymail.SentOn
                            newNote.Body = vbCrLf & vbCrLf & mymail.Body

                            Dim olAttachments As Outlook.Attachments = newNote.Attachments

                            olAttachments.Add(mymail, , OlAttachmentType.olByValue)
                            Err.Clear()
                            newNote.Save()
                            If Err.Number > 0 Then
                                MsgBox("The note was not saved. " & Err.Description, vbCritical, "JalviLin Create Note")
                            End If

                        Else
                        End If


                    End If

                End If
                x.Hide()
                x.Close()
                x.Hide()
                x.Close()
            Case "ExceReports"

            Case "CrystalReports"
                ' Opens the report form modelessly; the form does the rest.
                Dim crystalReports As New frmReports
                crystalReports.Show()

            Case "AccessReports"
                ' UserControl = True keeps Access open for the user after this code drops its
                ' reference. The report database is expected at
                ' %APPDATA%\JalviLin\jalvilinreports.mdb.
                oAccess = New Microsoft.Office.Interop.Access.Application
                If oAccess Is Nothing Then
                    MsgBox("Microsoft Access is not installed", vbCritical, "JalviLin")
                End If
                Dim userpath As String = System.Environment.GetEnvironmentVariable("APPDATA") + "\JalviLin"
                On Error Resume Next
                ' Opens the report database in the new Access instance. Resume Next is set again
                ' just before this, so a missing file does not stop the handler.
                oAccess.OpenCurrentDatabase(userpath & "\jalvilinreports.mdb")
                oAccess.Application.UserControl = True
                oAccess.Application.Visible = True
                oAccess = Nothing

                If TypeName(oAccess) <> "Nothing" Then
                    Marshal.ReleaseComObject(oAccess)
                    GC.Collect()
                End If
            Case "CreateContact"
                ' TryCast yields Nothing when the open item is not a contact, and each member
                ' access below then fails silently.
                Dim selecteditem As ContactItem = TryCast(Globals.JalviLin_AddIn.Application.ActiveInspector.CurrentItem, Microsoft.Office.Interop.Outlook.ContactItem)
                Dim selecteditem1 As PostItem = Nothing
                ' CustomerID serves as a link to an existing CRM contact's ContactID. If it points
                ' to a contact in Account Contacts, that contact opens and nothing is created. If
                ' it points nowhere, the stale link is cleared so the item can be copied again.
                If selecteditem.CustomerID <> "" Then
                    ' Exact-match lookup of ContactID, read as a named string property on the
                    ' contacts in Account Contacts.
                    Dim existingContact As ContactItem = CType(saFolderApp.Folders("Account Contacts").Items.Find("@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ContactID"" = '" & selecteditem.CustomerID & "'"), Microsoft.Office.Interop.Outlook.ContactItem)
                    If existingContact Is Nothing Then
                        selecteditem.CustomerID = ""
                    Else
                        existingContact.Display()
                        Exit Function
                    End If
                End If
                ' Without an email address, the placeholder "NoEmail" is searched instead, so the
                ' duplicate check then matches mainly through the name clause.
                Dim strEmail = "NoEmail"
                If Not String.IsNullOrEmpty(selecteditem.Email1Address) Then
                    strEmail = selecteditem.Email1Address
                Else
                End If
                strEmail = Replace(strEmail, "'", "''")
                ' Duplicate test: the address as a substring of any of three named properties, or
                ' "First Last" as a substring of the contact's common name. Example: John O'Hara
                ' is searched as "%John O''Hara%".
                Dim strFilter As String = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & strEmail & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & strEmail & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f"" Like '%" & strEmail & "%' OR ""urn:schemas:contacts:cn"" Like '%" & Replace(selecteditem.FirstName & " " & selecteditem.LastName, "'", "''") & "%' "
                Dim myItem As ContactItem = saFolderApp.Folders("Account Contacts").Items.Find(strFilter)

                ' No duplicate was found, so the user may attach the new contact to an existing
                ' account before the copy is made.
                If myItem Is Nothing Then

                    Dim atpos As Integer = 0
                    Dim dotpos As Integer = 0
                    atpos = InStr(strEmail, "@")
                    dotpos = InStr(Mid(strEmail, atpos, (Len(strEmail) - atpos)), ".") + atpos - 1
                    strFilter = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & Mid(strEmail, atpos, (dotpos - atpos)) & "%'"
                    Dim ccl As Object
                    ' Late-bound COM list dialog, pointed at the profile folder's store and folder
                    ' and restricted to accounts whose Account Name equals the contact's company.
                    ccl = CreateObject("ContactList.List")
                    ccl.storeid = saprofilefolderstore
                    ccl.folderid = saprofilefolderid
                    Dim intResult2 As Integer = MsgBox("Would you like to Search For an Account? ", vbYesNo, "JalviLin")
                    If intResult2 = vbYes Then
                        ccl.restrictclause = "[Account Name] = '" & Replace(selecteditem.CompanyName, "'", "''") & "'"
                        ccl.searchany("Search Accounts", "Account List")
                        ' slist is read as a two-dimensional array. Row 0, column 0 must not be
                        ' blank, and row 0, column 7 is used as the entry ID of the chosen account
                        ' post in the profile folder's store.
                        Dim results(1, 1) As Object
                        ' Cancelling the dialog, or answering No above, leaves selecteditem1 as
                        ' Nothing, and the contact is created without an account link.
                        If Not ccl.DialogCancel Then
                            results = ccl.slist
                            If results(0, 0) = "" Then
                                MsgBox("Name cannot be blank, Please try again.", vbExclamation, "JalviLin")
                                Exit Function
                            Else
                                selecteditem1 = Globals.JalviLin_AddIn.Application.Session.GetItemFromID(results(0, 7), saFolderApp.StoreID)

                            End If
                        Else
                        End If
                    End If
                Else
                    ' A duplicate exists. Yes opens it and writes its ContactID into the source
                    ' item's CustomerID, so the next click opens it at once. No also ends the
                    ' handler without creating anything.
                    Dim intResult As Integer = MsgBox("JalviLin Contact  FOUND!" & Chr(13) & "Would you like to Open this Contact", vbYesNo, "JalviLin")
                    If intResult = vbYes Then
                        myItem.Display()
                        selecteditem.CustomerID = myItem.UserProperties.Item("ContactID").Value
                        myItem = Nothing
                        selecteditem = Nothing
                        Exit Function
                    Else
                        Exit Function
                    End If
                End If
                ' Copy makes a duplicate in the source folder. The duplicate gets the custom
                ' contact class, is saved, then is moved into Account Contacts. Move returns the
                ' moved item, and that is the one stamped below. The source item keeps its data,
                ' apart from any CustomerID change.
                Dim item As ContactItem = selecteditem.Copy
                item.MessageClass = "IPM.Contact.Account Contact"
                item.Save()
                Dim NewItem As ContactItem = item.Move(saFolderApp.Folders("Account Contacts"))
                ' Without a chosen account, owner, team and alignment come from the registry
                ' settings, Account Name from the contact's own company, and ContactID from
                ' GenerateID.
                If selecteditem1 Is Nothing Then
                    NewItem.UserProperties.Item("Account Manager").Value = username
                    NewItem.UserProperties.Item("Team").Value = username
                    NewItem.UserProperties.Item("Alignment").Value = userAlignment
                    NewItem.UserProperties.Item("Account Name").Value = NewItem.CompanyName
                    NewItem.UserProperties.Item("ContactID").Value = GenerateID()
                Else
                    ' With a chosen account, its name, IDs, inquiry fields, owner, team and
                    ' alignment are copied over. ContactID here comes from the account post rather
                    ' than from GenerateID.
                    NewItem.UserProperties.Find("Account Name").Value = selecteditem1.UserProperties.Item("Account Name").Value
                    NewItem.UserProperties.Find("AccountID").Value = selecteditem1.UserProperties.Item("AccountID").Value
                    NewItem.UserProperties.Find("Contact Name").Value = selecteditem1.UserProperties.Item("Contact Name").Value
                    NewItem.UserProperties.Find("ContactID").Value = selecteditem1.UserProperties.Item("ContactID").Value
                    NewItem.UserProperties.Find("Inquiry Name").Value = selecteditem1.Subject
                    NewItem.UserProperties.Find("Inquiry ID").Value = selecteditem1.UserProperties.Item("Inquiry ID").Value
                    NewItem.UserProperties.Find("Account Manager").Value = selecteditem1.UserProperties.Item("Account Manager").Value
                    NewItem.UserProperties.Find("Team").Value = selecteditem1.UserProperties.Item("Team").Value
                    NewItem.UserProperties.Find("Alignment").Value = selecteditem1.UserProperties.Item("Alignment").Value
                    NewItem.CompanyName = selecteditem1.UserProperties.Item("Account Name").Value
                    ' Account address and phone are filled in only where the copied contact has
                    ' none, so a contact's own details are kept.
                    If NewItem.BusinessAddressStreet = "" Then
                        NewItem.BusinessAddressStreet = selecteditem1.UserProperties.Item("AccountAddress1").Value
                        NewItem.BusinessAddressCity = selecteditem1.UserProperties.Item("AccountCity").Value
                        NewItem.BusinessAddressState = selecteditem1.UserProperties.Item("AccountState").Value
                        NewItem.BusinessAddressPostalCode = selecteditem1.UserProperties.Item("Accountzip").Value
                        NewItem.BusinessAddressCountry = selecteditem1.UserProperties.Item("AccountCountry").Value
                    End If
                    If NewItem.BusinessTelephoneNumber = "" Then
                        NewItem.BusinessTelephoneNumber = selecteditem1.UserProperties.Item("AccountPhone").Value
                    End If

                End If
                NewItem.Save()
                ' The message uses the source item's name. selecteditem is cleared only on paths
                ' that exit before this point.
                MsgBox("Contact " & selecteditem.FullName & " was created.")
            Case "CreateLead"
                ' Lead version of the contact flow: the link and duplicate checks look in the
                ' Leads folder beside the profile folder, and no account search follows.
                Dim selecteditem As ContactItem = TryCast(Globals.JalviLin_AddIn.Application.ActiveInspector.CurrentItem, Microsoft.Office.Interop.Outlook.ContactItem)

                If selecteditem.CustomerID <> "" Then
                    Dim existingLead As ContactItem = saFolderApp.Parent.Folders("Leads").Items.Find("@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ContactID"" = '" & selecteditem.CustomerID & "'")
                    If existingLead Is Nothing Then
                        selecteditem.CustomerID = ""
                    Else
                        existingLead.Display()
                        Exit Function
                    End If
                End If
                Dim strEmail = "NoEmail"
                If Not String.IsNullOrEmpty(selecteditem.Email1Address) Then
                    strEmail = selecteditem.Email1Address
                Else
                End If
                strEmail = Replace(strEmail, "'", "''")
                Dim strFilter As String = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & strEmail & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & strEmail & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f"" Like '%" & strEmail & "%' OR ""urn:schemas:contacts:cn"" Like '%" & Replace(selecteditem.FirstName & " " & selecteditem.LastName, "'", "''") & "%' "
                Dim myItem As ContactItem = saFolderApp.Parent.Folders("Leads").Items.Find(strFilter)

                ' Unlike CreateContact, answering No to the found prompt falls through, and a lead
                ' copy is still created.
                If myItem Is Nothing Then
                Else
                    Dim intResult As Integer = MsgBox("JalviLin Lead  FOUND!" & Chr(13) & "Would you like to Open this Contact", vbYesNo, "JalviLin")
                    If intResult = vbYes Then
                        myItem.Display()
                        selecteditem.CustomerID = myItem.UserProperties.Item("ContactID").Value
                        myItem = Nothing
                        selecteditem = Nothing
                        Exit Function
                    End If
                End If
                Dim item As ContactItem = selecteditem.Copy
                ' Copied with the custom lead class and moved into Leads. Owner and team come from
                ' the registry user name, and ContactID from GenerateID. Alignment and Account
                ' Name are not stamped in this branch.
                item.MessageClass = "IPM.Contact.Lead"
                item.Save()
                Dim NewItem As ContactItem = item.Move(saFolderApp.Parent.Folders("Leads"))
                NewItem.UserProperties.Item("Account Manager").Value = username
                NewItem.UserProperties.Item("Team").Value = username
                NewItem.UserProperties.Item("ContactID").Value = GenerateID()
                NewItem.Save()


                MsgBox("Lead " & selecteditem.FullName & " was created.")
            Case "ContactItemExplorer"
                ' Explorer version of CreateContact, acting on the first selected item; the steps
                ' match the inspector version except where noted below.
                Dim selecteditem As ContactItem = CType(Globals.JalviLin_AddIn.Application.ActiveExplorer.Selection.Item(1), Microsoft.Office.Interop.Outlook.ContactItem)
                Dim selecteditem1 As PostItem = Nothing
                If selecteditem.CustomerID <> "" Then
                    Dim existingContact As ContactItem = saFolderApp.Folders("Account Contacts").Items.Find("@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ContactID"" = '" & selecteditem.CustomerID & "'")
                    If existingContact Is Nothing Then
                        selecteditem.CustomerID = ""
                    Else
                        existingContact.Display()
                        Exit Function
                    End If
                End If
                Dim strEmail = "NoEmail"
                If Not String.IsNullOrEmpty(selecteditem.Email1Address) Then
                    strEmail = selecteditem.Email1Address
                Else
                End If
                strEmail = Replace(strEmail, "'", "''")
                Dim strFilter As String = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & strEmail & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & strEmail & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f"" Like '%" & strEmail & "%' OR ""urn:schemas:contacts:cn"" Like '%" & Replace(selecteditem.FirstName & " " & selecteditem.LastName, "'", "''") & "%' "
                Dim myItem As ContactItem = saFolderApp.Folders("Account Contacts").Items.Find(strFilter)
                If myItem Is Nothing Then

                    Dim atpos As Integer = 0
                    Dim dotpos As Integer = 0
                    atpos = InStr(strEmail, "@")
                    dotpos = InStr(Mid(strEmail, atpos, (Len(strEmail) - atpos)), ".") + atpos - 1
                    strFilter = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & Mid(strEmail, atpos, (dotpos - atpos)) & "%'"
                    Dim ccl As Object
                    ccl = CreateObject("ContactList.List")
                    ccl.storeid = saprofilefolderstore
                    ccl.folderid = saprofilefolderid
                    Dim intResult2 As Integer = MsgBox("Would you like to Search For an Account? ", vbYesNo, "JalviLin")
                    If intResult2 = vbYes Then
                        ccl.restrictclause = "[Account Name] = '" & Replace(selecteditem.CompanyName, "'", "''") & "'"
                        ccl.searchany("Search Accounts", "Account List")
                        Dim results(1, 1) As Object
                        If Not ccl.DialogCancel Then
                            results = ccl.slist
                            If results(0, 0) = "" Then
                                MsgBox("Name cannot be blank, Please try again.", vbExclamation, "JalviLin")
                                Exit Function
                            Else
                                selecteditem1 = Globals.JalviLin_AddIn.Application.Session.GetItemFromID(results(0, 7), saFolderApp.StoreID)
                            End If
                        Else
                        End If
                    End If
                Else
                    ' Answering No here falls through and creates the copy anyway, whereas the
                    ' inspector version exits.
                    Dim intResult As Integer = MsgBox("JalviLin Contact  FOUND!" & Chr(13) & "Would you like to Open this Contact", vbYesNo, "JalviLin")
                    If intResult = vbYes Then
                        myItem.Display()
                        selecteditem.CustomerID = myItem.UserProperties.Item("ContactID").Value
                        myItem = Nothing
                        selecteditem = Nothing
                        Exit Function
                    End If
                End If
                Dim item As ContactItem = selecteditem.Copy
                item.MessageClass = "IPM.Contact.Account Contact"
                item.Save()
                Dim NewItem As ContactItem = item.Move(saFolderApp.Folders("Account Contacts"))
                ' Fields are set through UserProperties.Find here. Without an account, Account
                ' Name is not stamped, unlike in the inspector version.
                If selecteditem1 Is Nothing Then
                    NewItem.UserProperties.Find("Account Manager").Value = username
                    NewItem.UserProperties.Find("Team").Value = username
                    NewItem.UserProperties.Find("Alignment").Value = userAlignment
                    NewItem.UserProperties.Find("ContactID").Value = GenerateID()
                Else
                    NewItem.UserProperties.Find("Account Name").Value = selecteditem1.UserProperties.Item("Account Name").Value
                    NewItem.UserProperties.Find("AccountID").Value = selecteditem1.UserProperties.Item("AccountID").Value
                    NewItem.UserProperties.Find("Contact Name").Value = selecteditem1.UserProperties.Item("Contact Name").Value
                    NewItem.UserProperties.Find("ContactID").Value = selecteditem1.UserProperties.Item("ContactID").Value

                    NewItem.UserProperties.Find("Inquiry Name").Value = selecteditem1.Subject
                    NewItem.UserProperties.Find("Inquiry ID").Value = selecteditem1.UserProperties.Item("Inquiry ID").Value
                    NewItem.UserProperties.Find("Account Manager").Value = selecteditem1.UserProperties.Item("Account Manager").Value
                    NewItem.UserProperties.Find("Team").Value = selecteditem1.UserProperties.Item("Team").Value
                    NewItem.UserProperties.Find("Alignment").Value = selecteditem1.UserProperties.Item("Alignment").Value
                    NewItem.CompanyName = selecteditem1.UserProperties.Item("Account Name").Value
                    If NewItem.BusinessAddressStreet = "" Then
                        NewItem.BusinessAddressStreet = selecteditem1.UserProperties.Item("AccountAddress1").Value
                        NewItem.BusinessAddressCity = selecteditem1.UserProperties.Item("AccountCity").Value
                        NewItem.BusinessAddressState = selecteditem1.UserProperties.Item("AccountState").Value
                        NewItem.BusinessAddressPostalCode = selecteditem1.UserProperties.Item("Accountzip").Value
                        NewItem.BusinessAddressCountry = selecteditem1.UserProperties.Item("AccountCountry").Value
                    End If
                    If NewItem.BusinessTelephoneNumber = "" Then
                        NewItem.BusinessTelephoneNumber = selecteditem1.UserProperties.Item("AccountPhone").Value
                    End If
                End If
                NewItem.Save()
                MsgBox("Contact " & selecteditem.FullName & " was created.")
            Case "LeadItemExplorer"
                ' Explorer version of CreateLead, acting on the first selected item. The same link
                ' check, duplicate search, copy and stamping follow.
                Dim selecteditem As ContactItem = CType(Globals.JalviLin_AddIn.Application.ActiveExplorer.Selection.Item(1), Microsoft.Office.Interop.Outlook.ContactItem)

                If selecteditem.CustomerID <> "" Then
                    Dim existingLead As ContactItem = saFolderApp.Parent.Folders("Leads").Items.Find("@SQL=""http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/ContactID"" = '" & selecteditem.CustomerID & "'")
                    If existingLead Is Nothing Then
                        selecteditem.CustomerID = ""
                    Else
                        existingLead.Display()
                        Exit Function
                    End If
                End If
                Dim strEmail = "NoEmail"
                If Not String.IsNullOrEmpty(selecteditem.Email1Address) Then
                    strEmail = selecteditem.Email1Address
                Else
                End If
                strEmail = Replace(strEmail, "'", "''")
                Dim strFilter As String = "@SQL=""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8084001f"" Like '%" & strEmail & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8094001f"" Like '%" & strEmail & "%' OR ""http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/80A4001f"" Like '%" & strEmail & "%' OR ""urn:schemas:contacts:cn"" Like '%" & Replace(selecteditem.FirstName & " " & selecteditem.LastName, "'", "''") & "%' "
                Dim result3 As ContactItem = saFolderApp.Parent.Folders("Leads").Items.Find(strFilter)

                If result3 Is Nothing Then
                Else
                    Dim intResult As Integer = MsgBox("JalviLin Lead  FOUND!" & Chr(13) & "Would you like to Open this Contact", vbYesNo, "JalviLin")
                    If intResult = vbYes Then
                        result3.Display()
                        selecteditem.CustomerID = result3.UserProperties.Item("ContactID").Value
                        result3 = Nothing
                        selecteditem = Nothing
                        Exit Function
                    End If
                End If
                Dim item As ContactItem = selecteditem.Copy
                item.MessageClass = "IPM.Contact.Lead"
                item.Save()
                Dim NewItem As ContactItem = item.Move(saFolderApp.Parent.Folders("Leads"))
                NewItem.UserProperties.Item("Account Manager").Value = username
                NewItem.UserProperties.Item("Team").Value = username
                NewItem.UserProperties.Item("ContactID").Value = GenerateID()
                NewItem.Save()
                MsgBox("Lead " & selecteditem.FullName & " was created.")
            Case "EmailTemplates", "EmailContactTemplates", "EmailPersonalContactTemplates", "EmailTemplatesNew"

                ' Inspector template buttons pass False to the form. The To box is pre-filled from
                ' the open mail when there is one and stays "" otherwise.
                Dim templates As New EmailTemplates(False)
                templates.toUser.Text = ""
                Dim currentMail As MailItem = CType(Globals.JalviLin_AddIn.Application.ActiveInspector.CurrentItem, Microsoft.Office.Interop.Outlook.MailItem)
                If TypeName(currentMail) <> "Nothing" Then
                    templates.toUser.Text = currentMail.To.ToString()
                End If
                templates.Show()

            Case "EmailCampaignTemplates"
                ' Opens the campaign template form modelessly, without reading the current item.
                Dim campaign As New EmailCampaign
                campaign.Show()

            Case "SaveEmailTemplate", "SaveEmailTemplateNew"
                ' The two save buttons differ only in the argument: "" from an inspector,
                ' "explorer" from the explorer ribbon.
                SaveAsTemplate("")
            Case "EmailTemplatesEx"
                ' The explorer template button passes True and leaves the To box as the form sets
                ' it.
                Dim templates As New EmailTemplates(True)
                templates.Show()
            Case "SaveEmailTemplateEx", "SaveEmailTemplateNewEx"
                SaveAsTemplate("explorer")
        End Select
    End Function

#End Region


End Class
