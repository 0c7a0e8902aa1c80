' Keeps a customer's Notes folder and a shared calendar folder in line with an appointment saved
' in the add-in's own calendar. Settings are read from the current user's registry first, and a
' run can stop early at several points. The routine then finds or creates the linked note and
' looks the appointment up in the shared calendar by its ApptID. If no copy is there, the routine
' copies the appointment across; if the copy differs, it deletes the copy and copies again. Extra
' copies with the same ApptID are then removed, and the ApptID is recorded so that the next call
' for it is skipped.
Imports System
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Data
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Security.Permissions
Imports System.Windows.Forms.Application
Imports System.Windows.Forms
Imports MetroFramework.Forms
Imports MetroFramework
Imports MadMilkman
Imports System.String
Imports System.Math
Imports System.Drawing.Color
Imports System.Text.RegularExpressions
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.Office.Tools
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Interop
Imports CDO
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports Exception = System.Exception
Imports System.Runtime.InteropServices
Imports System.Threading.ThreadState
Partial Public NotInheritable Class SalesOutlook_AddIn
    Inherits Global.Microsoft.Office.Tools.Outlook.OutlookAddInBase

    Public Sub checkCalendaritems(ByVal item)

        'This checks the global calendar to make sure each appt in SO is in the global calendar.
        'If not, it will add it.  If it is, it will then compare details to make sure the SO appt is the same as the global calendar version.  If it's not, it will update
        'the global version to match SO.

        On Error Resume Next
        ' Errors never stop the routine; each failing statement is skipped and execution goes on,
        ' so a failed lookup leaves its variable Nothing and the TypeName checks below catch it.
        On Error Resume Next


        Dim folderitems As Object = Nothing
        Dim folderfolderitems As Outlook.Items = Nothing
        Dim itemfolderitems As Object = Nothing
        Dim salesoutlookstore As String = Nothing
        Dim accountfolder As Object = Nothing
        Dim calendarfolder As Object = Nothing
        Dim salesoutlookappfolder As String = Environment.GetEnvironmentVariable("APPDATA") + "\SalesOutlook"
        Dim logFilePath = String.Format(salesoutlookappfolder + "\SalesOutlook-ItemChange.log")
        Dim accountFolderID As String = Nothing
        Dim allowBlankGC As String = Nothing
        Dim foundnote As Outlook.PostItem = Nothing

        File.AppendAllText(logFilePath, String.Format("Calendar Change Log Started-- {0}{1}", DateTime.Now, Environment.NewLine))
        File.AppendAllText(logFilePath, item.subject & $" -- {DateTime.Now}{Environment.NewLine}")

        ' The routine stops at once when the folder above goCalendar has no user-defined fields.
        If goCalendar.Parent.UserDefinedProperties.Count = 0 Then Exit Sub

        ' This routine only ever raises RunAwayAppts, so once more than 30 calls have run, every
        ' later call stops here.
        If RunAwayAppts > 30 Then
            Exit Sub
        End If

        RunAwayAppts = RunAwayAppts + 1

        ' The form is created here and only hidden further down, before the duplicate cleanup.
        Dim wait As New frmWait

        ' CreateSubKey opens the key or creates it, so a missing key gives empty values through
        ' Convert.ToString rather than an error.
        Dim regkey As RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim globalcalendarfolder As String = Convert.ToString(regkey.GetValue("GlobalCalendar"))
        accountFolderID = Convert.ToString(regkey.GetValue("AccountProfileFolderID"))
        salesoutlookstore = Convert.ToString(regkey.GetValue("SalesOutlookStoreID"))
        allowBlankGC = Convert.ToString(regkey.GetValue("AllowBlankGC"))
        regkey.Close()


        ' A GlobalCalendar value of "0" turns the sync off.
        If globalcalendarfolder = "0" Then
            Exit Sub
        End If
        ' The ApptID stored at the end of the last run skips one later call for the same
        ' appointment and clears the marker. For example, a run for ApptID A stores A, the next
        ' call for A exits and resets the marker to "", and the call after that is processed.
        If CurrentApptID = item.userproperties("ApptID").value Then
            CurrentApptID = ""
            Exit Sub
        End If


        'Open the global calendar
        ' Both IDs come from the registry. If either is missing or stale, accountfolder stays
        ' Nothing and the routine exits.
        accountfolder = Globals.SalesOutlook_AddIn.Application.Session.GetFolderFromID(accountFolderID, salesoutlookstore)

        ' A missing or stale folder or store ID leaves accountfolder Nothing, so the routine stops
        ' here.
        If accountfolder Is Nothing Then
            Exit Sub
        End If

        ' An empty registry value falls back to the folder name "Global Calendar".
        If globalcalendarfolder = "" Then
            globalcalendarfolder = "Global Calendar"
        End If


        ' Matching the first 15 characters accepts "IPM.Appointment" and any class derived from
        ' it, while meeting requests must match exactly. Items whose folder already has the global
        ' calendar's name are skipped, so copies placed there are never synced again.
        If (Mid(item.MessageClass, 1, 15) = "IPM.Appointment" Or item.MessageClass = "IPM.Schedule.Meeting.Request") And item.Parent.NAME <> globalcalendarfolder Then

            Dim acctID As String = ""
            Dim tempitemid As String = Nothing
            Dim i As Integer = 0

            ' The two IDs are joined, so one of them being set is enough. For example, "" & "C12"
            ' gives "C12", and the routine goes on.
            acctID = Strings.Trim(item.UserProperties("AccountID").Value & item.UserProperties("ContactID").Value)
            If acctID <> "" Then

' Target of the single retry below, taken when no global calendar folder exists and blank global
' calendars are allowed.
CheckNote:
                'check to see if this folder has note folder.  If not, skip it.
                If TypeName(accountfolder.folders("Notes")) = "Nothing" Then
                    Exit Sub
                End If


                ' The note lookup below filters on the custom NoteID field, and a Notes folder
                ' with no user-defined fields makes the routine stop.
                If accountfolder.folders("Notes").UserDefinedProperties.Count = 0 Then
                    Exit Sub
                Else
                    ' Notes are keyed by the appointment's EntryID, held in NoteID, so each
                    ' appointment has at most one note that this lookup finds.
                    foundnote = accountfolder.folders("Notes").items.find("[NoteID] ='" & item.EntryID & "'")

                    If TypeName(foundnote) = "Nothing" Then
                        'create a new note in the customer's note folder
                        foundnote = accountfolder.folders("Notes").items.add("IPM.Post.Note")
                        foundnote.UserProperties("ContactID").Value = item.UserProperties("ContactID").Value
                        foundnote.UserProperties("OppID").Value = item.UserProperties("OppID").Value
                        foundnote.UserProperties("Opportunity Name").Value = item.UserProperties("Opportunity Name").Value
                        foundnote.UserProperties("AccountID").Value = item.UserProperties("AccountID").Value
                        foundnote.UserProperties("Contact Name").Value = item.UserProperties("Contact Name").Value
                        foundnote.UserProperties("Account Name").Value = item.UserProperties("Account Name").Value
                        foundnote.UserProperties("Alignment").Value = item.UserProperties("Alignment").Value
                        foundnote.UserProperties("Account Manager").Value = item.UserProperties("Account Manager").Value
                        foundnote.UserProperties("Team").Value = item.UserProperties("Team").Value
                        foundnote.UserProperties("NoteID").Value = item.EntryID
                        foundnote.UserProperties("Opportunity Name").Value = item.UserProperties("Opportunity Name").Value
                        foundnote.UserProperties("OppID").Value = item.UserProperties("OppID").Value
                        foundnote.UserProperties("NSAccountID").Value = item.UserProperties("NSAccountID").Value
                        foundnote.UserProperties("NSContactID").Value = item.UserProperties("NSContactID").Value
                        foundnote.UserProperties("Original Sender").Value = whoami

                        foundnote.Subject = item.Subject
                        foundnote.RTFBody = item.rtfbody
                        foundnote.UserProperties("Type").Value = "Appointment"
                        foundnote.UserProperties("Activity Date").Value = Now
                        foundnote.Save()
                    Else
                        ' An existing note gets the same linking fields and the body again, but
                        ' its NoteID, Type and Original Sender are left as they were.
                        foundnote.Subject = item.Subject
                        foundnote.UserProperties("Activity Date").Value = Now
                        foundnote.UserProperties("OppID").Value = item.UserProperties("OppID").Value
                        foundnote.UserProperties("Opportunity Name").Value = item.UserProperties("Opportunity Name").Value
                        foundnote.UserProperties("ContactID").Value = item.UserProperties("ContactID").Value
                        foundnote.UserProperties("AccountID").Value = item.UserProperties("AccountID").Value
                        foundnote.UserProperties("Contact Name").Value = item.UserProperties("Contact Name").Value
                        foundnote.UserProperties("Account Name").Value = item.UserProperties("Account Name").Value
                        foundnote.UserProperties("Alignment").Value = item.UserProperties("Alignment").Value
                        foundnote.UserProperties("Account Manager").Value = item.UserProperties("Account Manager").Value
                        foundnote.UserProperties("Team").Value = item.UserProperties("Team").Value
                        foundnote.UserProperties("NSAccountID").Value = item.UserProperties("NSAccountID").Value
                        foundnote.UserProperties("NSContactID").Value = item.UserProperties("NSContactID").Value
                        foundnote.RTFBody = item.RTFBody
                        foundnote.Save()
                    End If

                    ' The shared calendar is looked up by name among the folders that sit beside
                    ' the account folder, under the same parent.
                    calendarfolder = accountfolder.parent.folders(globalcalendarfolder)

                    If TypeName(calendarfolder) <> "Nothing" Then

                        tempitemid = ""
                        ' An item that has never been saved has an empty EntryID, and such an item
                        ' skips the calendar comparison.
                        tempitemid = item.ENTRYID

                        If tempitemid <> "" Then
                            Dim needstobeUpdated As Boolean = False
                            ' Copies in the shared calendar are matched by the custom ApptID
                            ' field, not by EntryID, because a copy gets a new EntryID.
                            folderfolderitems = calendarfolder.Items.Restrict("[ApptID] = '" & item.userproperties.Find("ApptID").Value & "'")

                            ' With no match, the appointment is copied through a Redemption RDO
                            ' session. The routine then jumps to EndSub, which skips the duplicate
                            ' cleanup and the GlobalCalendar reset.
                            If folderfolderitems.Count = 0 Then
                                'this means we couldn't find this appointment in the global calendar AND the note ctrl didn't pick it up
                                'For this one instance, copy the appt to the global calendar and we're ok.

                                Dim myrdo As Redemption.RDOSession = CreateObject("SalesOutlookOMG.RDOSession")
                                myrdo.Logon()
                                Dim selectedcopy As Redemption.RDOFolder2                               'Global Calendar
                                selectedcopy = myrdo.GetFolderFromID(calendarfolder.entryid, calendarfolder.storeid)
                                ' The source message is opened by its EntryID together with the
                                ' store ID of its own folder.
                                Dim item1 As Redemption.RDOAppointmentItem = myrdo.GetMessageFromID(item.EntryID, item.Parent.storeid)
                                item1.CopyTo(selectedcopy)
                                item1 = Nothing
                                selectedcopy = Nothing
                                myrdo.Logoff()
                                myrdo = Nothing
                                GoTo EndSub

                            End If

                            ' Each check below compares the appointment with the first match only,
                            ' and any one difference marks the copy for replacement.
                            If item.Recipients.Count <> folderfolderitems.Item(1).Recipients.Count Then
                                needstobeUpdated = True


                            End If

                            ' The copy's subject only has to contain the appointment's subject.
                            ' For example, a copy subject "Acme: Demo" contains "Demo", so it is
                            ' not marked.
                            If InStr(folderfolderitems.Item(1).subject, item.Subject) = 0 Then
                                needstobeUpdated = True
                            End If

                            ' Both RTF bodies are decoded with Windows code page 1252, and the
                            ' bodies are compared as strings.
                            If Text.Encoding.GetEncoding(1252).GetString(item.RTFBody) <> Text.Encoding.GetEncoding(1252).GetString(folderfolderitems.Item(1).RTFBody) Then
                                needstobeUpdated = True
                            End If

                            If item.Start <> folderfolderitems.Item(1).Start Then
                                needstobeUpdated = True
                            End If

                            If item.End <> folderfolderitems.Item(1).End Then
                                needstobeUpdated = True
                            End If

                            If item.Location <> folderfolderitems.Item(1).Location Then
                                needstobeUpdated = True
                            End If

                            ' The copy is never edited in place: every match is deleted and a
                            ' fresh copy is made. The deletion runs from the highest index down,
                            ' so the indexes still to be deleted do not shift.
                            If needstobeUpdated = True Then
                                If folderfolderitems.Count > 0 Then
                                    For i = folderfolderitems.Count To 0 Step -1
                                        folderfolderitems.Item(i).Delete()
                                    Next
                                End If

                                Dim myrdo As Redemption.RDOSession = CreateObject("SalesOutlookOMG.RDOSession")
                                myrdo.Logon()
                                Dim selectedcopy As Redemption.RDOFolder2                               'Global Calendar
                                selectedcopy = myrdo.GetFolderFromID(calendarfolder.entryid, calendarfolder.storeid)
                                Dim item1 As Redemption.RDOAppointmentItem = myrdo.GetMessageFromID(item.EntryID, item.Parent.storeid)
                                item1.CopyTo(selectedcopy)
                                item1 = Nothing
                                selectedcopy = Nothing
                                myrdo.Logoff()
                                myrdo = Nothing
                            End If
                        End If

                        wait.Hide()
                        ' Duplicates are trimmed only when the appointment has an ApptID, because
                        ' an empty ID would match unrelated items.
                        If item.UserProperties("ApptID").Value <> "" Then
                            'Find the original appointment in the SalesOutlook-Appts Folder.
                            'See how many items it finds.  If finds more than one, delete all but first one.
                            folderfolderitems = Nothing
                            folderfolderitems = item.Parent.Items.Restrict("[ApptID] = '" & item.userproperties.Find("ApptID").Value & "'")
                            If folderfolderitems.Count > 1 Then
                                ' Counting down to 2 keeps the first match. For example, with 3
                                ' matches, items 3 and then 2 are deleted.
                                For i = folderfolderitems.Count To 2 Step -1
                                    folderfolderitems(i).Delete()
                                Next
                            End If
                            'Now look for appt in the global calendar folder.
                            'See how many items it finds.  If finds more than one, delete all but the first one.
                            folderfolderitems = Nothing
                            ' The same trimming is applied to the shared calendar, so one copy of
                            ' each ApptID is left there as well.
                            folderfolderitems = calendarfolder.Items.Restrict("[ApptID] = '" & item.userproperties.Find("ApptID").Value & "'")
                            If folderfolderitems.Count > 1 Then
                                For i = folderfolderitems.Count To 2 Step -1
                                    folderfolderitems(i).Delete()
                                Next
                            End If

                        End If
                        folderfolderitems = Nothing
                    Else
                        ' When blank global calendars are allowed, the routine goes back once to
                        ' the note step. NoGCNeeded is set before the jump and is not cleared in
                        ' this routine, so a second miss ends the run.
                        If allowBlankGC = "1" Then
                            If NoGCNeeded <> 1 Then
                                NoGCNeeded = 1
                                GoTo CheckNote
                            End If
                        End If
                    End If
                End If

            End If

        End If
        ' This reset only happens when the routine gets here without a jump; the jump to EndSub
        ' passes over it.
        GlobalCalendar = False
EndSub:

        ' The ApptID and the current minute are stored here; the ApptID is the value the check
        ' near the top compares against.
        CurrentApptID = item.userproperties("ApptID").value
        CurrentApptMin = Minute(Now)

        ' ReleaseComObject is called only for references that are not Nothing, because passing
        ' Nothing would raise an error.
        If TypeName(folderitems) <> "Nothing" Then Marshal.ReleaseComObject(folderitems)
        If TypeName(folderfolderitems) <> "Nothing" Then Marshal.ReleaseComObject(folderfolderitems)
        If TypeName(itemfolderitems) <> "Nothing" Then Marshal.ReleaseComObject(itemfolderitems)

        folderitems = Nothing
        folderfolderitems = Nothing
        itemfolderitems = Nothing
        accountfolder = Nothing
        calendarfolder = Nothing
        foundnote = Nothing

    End Sub
End Class
