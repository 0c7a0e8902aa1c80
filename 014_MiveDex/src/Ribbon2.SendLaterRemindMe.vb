' Handles the ribbon's follow-up and send-later menu, plus two helpers for the same partial class.
' MenuSelected_onAction takes the mail open in the active inspector and gives it a default
' subject. It then branches on the clicked control's Id: ids starting with "a" push the message's
' deferred delivery time forward, while the others set flag, reminder or task fields, or pass the
' item and a due date to RegisterMailForFollowup. GetResourceText reads an embedded manifest
' resource of this assembly as text. FindFolder walks the MAPI stores and hands each store's
' subfolders to FindNextFolder until SetDatabase reads False.
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop.Outlook

Partial Public Class Ribbon2

    ''' <summary>
    ''' Ribbon callback shared by every menu button, where control.Id alone picks the action. An Id
    ''' that matches no Case leaves the item changed only by the subject default. All times are
    ''' counted from the moment of the click via Now, so a repeat click replaces the earlier time
    ''' rather than adding to it.
    ''' </summary>
    Public Sub MenuSelected_onAction(ByVal control As Microsoft.Office.Core.IRibbonControl)
        ' With Resume Next any failing statement is skipped silently. If no inspector is open or
        ' the open item is not a MailItem, ac_Selected stays Nothing, each later line fails and is
        ' passed over, and the click does nothing visible.
        On Error Resume Next
        Dim ac_Selected As MailItem = Globals.SalesOutlook_AddIn.Application.ActiveInspector.CurrentItem

        ' In VB, = Nothing on a String is also true for an empty string, so both a missing and a
        ' blank subject get the default. This runs before the Select, so every FlagRequest text
        ' below includes a subject.
        If ac_Selected.Subject = Nothing Then
            ac_Selected.Subject = "Follow Up"
        End If

        Select Case control.Id

            ' Send-later group: DeferredDeliveryTime holds the message back until that time. aDay7
            ' and aWeek1 give the same 7-day delay.
            Case "aDay1"
                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Day, 1, Now)

            Case "aDay2"
                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Day, 2, Now)

            Case "aDay3"
                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Day, 3, Now)

            Case "aDay4"
                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Day, 4, Now)

            Case "aDay5"
                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Day, 5, Now)

            Case "aDay6"
                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Day, 6, Now)

            Case "aDay7"
                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Day, 7, Now)
            Case "aWeek1"

                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Day, 7, Now)

            Case "aWeek2"

                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Day, 14, Now)

            Case "aWeek3"

                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Day, 21, Now)

            Case "aWeek4"

                ' This adds 28 days, four whole weeks.
                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Day, 28, Now)

            ' Month steps use calendar months, not fixed days, and keep the time of day. For
            ' example, a click on 31 January gives the last day of February.
            Case "aMonth1"

                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Month, 1, Now)

            Case "aMonth2"

                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Month, 2, Now)

            Case "aMonth3"

                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Month, 3, Now)

            Case "aMonth4"

                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Month, 4, Now)

            Case "aMonth5"

                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Month, 5, Now)

            Case "aMonth6"

                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Month, 6, Now)

            Case "aYear1"

                ' Year steps behave the same way, so one year on from 29 February lands on 28
                ' February.
                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Year, 1, Now)

            Case "aYear2"

                ac_Selected.DeferredDeliveryTime = DateAdd(DateInterval.Year, 2, Now)

            ' Day1 only sets the flag text and clears the status here. It hands the item and a
            ' date one day ahead to RegisterMailForFollowup, and nothing is saved in this case
            ' itself.
            Case "Day1"

                ac_Selected.FlagRequest = ("Follow Up on - " & ac_Selected.Subject)
                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                RegisterMailForFollowup(ac_Selected, DateAdd(DateInterval.Day, 1, Now))

            Case "Day2"

                ' Day2 clears the flag twice around the first due date. MarkAsTask below then
                ' applies its own this-week interval, and the With block writes the two-day due
                ' date and reminder afterwards so those values are the ones kept. FlagRequest is
                ' also replaced by a Call line naming the sender.
                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Day, 2, Now)

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset

                With ac_Selected
                    .MarkAsTask(OlMarkInterval.olMarkThisWeek)
                    .FlagDueBy = DateAdd(DateInterval.Day, 2, Now)
                    .FlagRequest = "Call " & ac_Selected.SenderName
                    .ReminderSet = True
                    .ReminderTime = DateAdd(DateInterval.Day, 2, Now)
                    .FlagStatus = OlFlagStatus.olFlagMarked
                    ' Save writes the flag and reminder to the item in its store; of all the cases
                    ' only Day2, Day3 and Day4 call it.
                    .Save()
                End With

            Case "Day3"

                ' Day3 sets the flag without first clearing it and puts the reminder at the same
                ' moment as the due date. For example, a click at 10:00 on a Monday gives both due
                ' date and reminder at 10:00 Thursday.
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Day, 3, Now)
                ac_Selected.ReminderSet = True
                ac_Selected.ReminderTime = DateAdd(DateInterval.Day, 3, Now)
                ac_Selected.FlagStatus = OlFlagStatus.olFlagMarked
                ac_Selected.Save()

            Case "Day4"

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Day, 4, Now)

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset

                With ac_Selected
                    ' Day4 marks the item as a task with no date, then fills in the due date,
                    ' reminder and task fields. ReminderOverrideDefault keeps the reminder time
                    ' set here.
                    .MarkAsTask(OlMarkInterval.olMarkNoDate)
                    .FlagStatus = OlFlagStatus.olFlagMarked
                    .FlagRequest = "Follow up"
                    .ReminderSet = True
                    .ReminderTime = DateAdd(DateInterval.Day, 4, Now)
                    .ReminderOverrideDefault = True
                    CObj(ac_Selected).ToDoTitle = "test"
                    .TaskSubject = "follow up Task Subject"
                    .ToDoTaskOrdinal = DateAdd(DateInterval.Day, 4, Now)
                    .TaskDueDate = DateAdd(DateInterval.Day, 4, Now)

                End With

                ac_Selected.Save()

            Case "Day5"

                ' Day5 through Year2 all follow one pattern: clear the flag, set the request text,
                ' set FlagDueBy and mark the flag. None of them sets a reminder or calls Save.
                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Day, 5, Now)
                ac_Selected.FlagStatus = OlFlagStatus.olFlagMarked

            Case "Day6"

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Day, 6, Now)
                ac_Selected.FlagStatus = OlFlagStatus.olFlagMarked

            Case "Day7"

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Day, 7, Now)
                ac_Selected.FlagStatus = OlFlagStatus.olFlagMarked

            Case "Week1"

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Day, 7, Now)
                ac_Selected.FlagStatus = OlFlagStatus.olFlagMarked

            Case "Week2"

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Day, 14, Now)
                ac_Selected.FlagStatus = OlFlagStatus.olFlagMarked

            Case "Week3"

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Day, 21, Now)
                ac_Selected.FlagStatus = OlFlagStatus.olFlagMarked

            Case "Week4"

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ' This is the same 28-day span as aWeek4.
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Day, 28, Now)
                ac_Selected.FlagStatus = OlFlagStatus.olFlagMarked

            Case "Month1"

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Month, 1, Now)
                ac_Selected.FlagStatus = OlFlagStatus.olFlagMarked

            Case "Month2"

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Month, 2, Now)
                ac_Selected.FlagStatus = OlFlagStatus.olFlagMarked

            Case "Month3"

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Month, 3, Now)
                ac_Selected.FlagStatus = OlFlagStatus.olFlagMarked

            Case "Month4"

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Month, 4, Now)
                ac_Selected.FlagStatus = OlFlagStatus.olFlagMarked

            Case "Month5"

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Month, 5, Now)
                ac_Selected.FlagStatus = OlFlagStatus.olFlagMarked

            Case "Month6"

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Month, 6, Now)
                ac_Selected.FlagStatus = OlFlagStatus.olFlagMarked

            Case "Year1"

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Year, 1, Now)
                ac_Selected.FlagStatus = OlFlagStatus.olFlagMarked

            Case "Year2"

                ac_Selected.FlagStatus = OlFlagStatus.olNoFlag 'reset
                ac_Selected.FlagRequest = "Follow Up on - " & ac_Selected.Subject
                ac_Selected.FlagDueBy = DateAdd(DateInterval.Year, 2, Now)
                ac_Selected.FlagStatus = OlFlagStatus.olFlagMarked

        End Select

    End Sub

    ''' <summary>
    ''' Finds an embedded resource by comparing its full manifest name with resourceName, ignoring
    ''' case, and returns the whole stream as text. The name must match completely, including any
    ''' namespace prefix the build gives it, since no suffix match is tried. The first match ends
    ''' the search, and if none matches the result is Nothing.
    ''' </summary>
    Private Shared Function GetResourceText(ByVal resourceName As String) As String

        Dim asm As System.Reflection.Assembly =
           System.Reflection.Assembly.GetExecutingAssembly()
        Dim resourceNames() As String = asm.GetManifestResourceNames()

        For i As Integer = 0 To resourceNames.Length - 1

            If String.Compare(resourceName, resourceNames(i),
               StringComparison.OrdinalIgnoreCase) = 0 Then

                ' Using disposes the reader, and with it the resource stream, once the text has
                ' been read and the Return leaves the block.
                Using resourceReader As IO.StreamReader =
                   New IO.StreamReader(asm.GetManifestResourceStream(
                      resourceNames(i)))

                    If resourceReader IsNot Nothing Then
                        Return resourceReader.ReadToEnd()
                    End If

                End Using

            End If

        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Scans the top-level MAPI folders, one per open store, under Resume Next, so any failing
    ''' property or call is skipped rather than raised. All folder variables are Object, so their
    ''' members are bound at run time.
    ''' </summary>
    Public Sub FindFolder()
        On Error Resume Next
        Dim Folders1 As Object
        Dim Folders As Object
        Dim SubFolder As Object
        Dim wsFolders As Object
        Folders1 = Globals.SalesOutlook_AddIn.Application.GetNamespace("MAPI").Folders
        ' TypeName returns "Nothing" when the first fetch failed and left Folders1 unset. The
        ' block then retries once through the same Application and gives up if the second try also
        ' yields nothing.
        If TypeName(Folders1) = "Nothing" Then
            wsFolders = Globals.SalesOutlook_AddIn.Application
            If TypeName(wsFolders) = "Nothing" Then wsFolders = Globals.SalesOutlook_AddIn.Application
            Folders1 = wsFolders.GetNamespace("MAPI").Folders
            If TypeName(Folders1) = "Nothing" Then
                Exit Sub
            End If
        End If
        For Each Folders In Folders1

            ' Stores whose name contains "online", as InStr finds it, are passed over.
            If InStr(Folders.name, "online") > 0 Then Continue For

            SubFolder = Folders.Folders

            ' Only stores with at least one subfolder are searched. After each search SetDatabase
            ' is checked, and once it reads False the loop stops, leaving any later stores
            ' unvisited.
            If SubFolder.Count > 0 Then
                FindNextFolder(SubFolder)
                If SetDatabase = False Then
                    Exit For
                End If
            End If
        Next

        ' References are cleared so the late-bound COM objects are no longer held by this method.
        Folders = Nothing
        SubFolder = Nothing
        Folders1 = Nothing
        wsFolders = Nothing

    End Sub

End Class
