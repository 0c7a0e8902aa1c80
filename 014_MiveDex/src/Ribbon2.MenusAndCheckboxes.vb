' Supplies the ribbon callbacks for an Outlook add-in: dynamic menu markup, checkbox handlers that
' change the open mail, and menu handlers. GetMenuContent returns fixed SendLater and RemindMe
' menus. GetNoteType finds a folder whose IDs are stored in the registry and turns its "Note Type"
' items into buttons whose tags reach NoteType_onAction. That handler stores the chosen tag in
' Mapping.MyNoteType. Office calls Ribbon_Load first, and it shares the IRibbonUI through the
' ribbon field and Mapping.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Win32
Imports Microsoft.Office.Interop

Partial Public Class Ribbon2
    Implements IRibbonExtensibility

    ''' <summary>
    ''' For "SendLater" and "RemindMe" this nests four submenus offering 1–7 days, 1–4 weeks, 1–6
    ''' months and 1–2 years, which is 19 buttons. Every button names MenuSelected_onAction, so the
    ''' id prefix is the only thing that separates the two menus: "aDay3" comes from SendLater and
    ''' "Day3" from RemindMe. Any other control id returns an empty root menu element.
    ''' </summary>
    Public Function GetMenuContent(ByVal control As IRibbonControl) As String
        ' Office only accepts dynamic menu content whose root element carries the customui
        ' namespace. The closing tag is added at the return.
        Dim sMenu As String = "<menu xmlns=""http://schemas.microsoft.com/office/2006/01/customui"">"

        Select Case control.Id
            Case "SendLater"
                ' The submenu ids Days, Weeks, Months and Years repeat across the two cases. Only
                ' one case runs per call, so the ids stay unique within one returned document.
                sMenu += "<menu id=""Days"" label=""Days"" > " & _
                "<button id=""aDay1"" label=""1 Day"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""aDay2"" label=""2 Days"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""aDay3"" label=""3 Days"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""aDay4"" label=""4 Days"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""aDay5"" label=""5 Days"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""aDay6"" label=""6 Days"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""aDay7"" label=""7 Days"" onAction=""MenuSelected_onAction""/> " & _
                "</menu>"
                sMenu += "<menu id=""Weeks"" label=""Weeks"" > " & _
                "<button id=""aWeek1"" label=""1 Week"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""aWeek2"" label=""2 Weeks"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""aWeek3"" label=""3 Weeks"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""aWeek4"" label=""4 Weeks"" onAction=""MenuSelected_onAction""/> " & _
                "</menu>"
                sMenu += "<menu id=""Months"" label=""Months"" > " & _
                "<button id=""aMonth1"" label=""1 Month"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""aMonth2"" label=""2 Months"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""aMonth3"" label=""3 Months"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""aMonth4"" label=""4 Months"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""aMonth5"" label=""5 Months"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""aMonth6"" label=""6 Months"" onAction=""MenuSelected_onAction""/> " & _
                "</menu>"
                sMenu += "<menu id=""Years"" label=""Years"" > " & _
                "<button id=""aYear1"" label=""1 Year"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""aYear2"" label=""2 Years"" onAction=""MenuSelected_onAction""/> " & _
                "</menu>"
            ' Same layout as SendLater, but the button ids have no "a" prefix.
            Case "RemindMe"
                sMenu += "<menu id=""Days"" label=""Days"" > " & _
                "<button id=""Day1"" label=""1 Day"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""Day2"" label=""2 Days"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""Day3"" label=""3 Days"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""Day4"" label=""4 Days"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""Day5"" label=""5 Days"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""Day6"" label=""6 Days"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""Day7"" label=""7 Days"" onAction=""MenuSelected_onAction""/> " & _
                "</menu>"
                sMenu += "<menu id=""Weeks"" label=""Weeks"" > " & _
                "<button id=""Week1"" label=""1 Week"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""Week2"" label=""2 Weeks"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""Week3"" label=""3 Weeks"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""Week4"" label=""4 Weeks"" onAction=""MenuSelected_onAction""/> " & _
                "</menu>"
                sMenu += "<menu id=""Months"" label=""Months"" > " & _
                "<button id=""Month1"" label=""1 Month"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""Month2"" label=""2 Months"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""Month3"" label=""3 Months"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""Month4"" label=""4 Months"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""Month5"" label=""5 Months"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""Month6"" label=""6 Months"" onAction=""MenuSelected_onAction""/> " & _
                "</menu>"
                sMenu += "<menu id=""Years"" label=""Years"" > " & _
                "<button id=""Year1"" label=""1 Year"" onAction=""MenuSelected_onAction""/> " & _
                "<button id=""Year2"" label=""2 Years"" onAction=""MenuSelected_onAction""/> " & _
                "</menu>"
        End Select
        Return sMenu & "</menu>"
    End Function

    ''' <summary>
    ''' Builds the note type menu from items in a "Drop Downs" subfolder. On Error Resume Next skips
    ''' any failing statement, such as a missing folder, and execution continues with the next line.
    ''' </summary>
    Public Function GetNoteType(ByVal control As IRibbonControl) As String
        On Error Resume Next
        Dim objReg As RegistryKey
        ' CreateSubKey opens the key, or creates it empty if it is absent. A missing value then
        ' comes back as Nothing, and Convert.ToString turns that into an empty string.
        objReg = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim currentID As String = Convert.ToString(objReg.GetValue("AccountProfileFolderID"))
        Dim currentStoreID As String = Convert.ToString(objReg.GetValue("SalesOutlookStoreID"))

        Dim objNS As Outlook.NameSpace = Globals.SalesOutlook_AddIn.Application.Session
        Dim objFolder As Outlook.MAPIFolder
        Dim objItems As Outlook.Items
        Dim sMenu As String
        On Error Resume Next
        ' GetFolderFromID needs both the folder entry ID and its store ID, and the named subfolder
        ' is then looked up beneath that folder.
        objFolder = objNS.GetFolderFromID(currentID, currentStoreID)
        objFolder = objFolder.Folders.Item("Drop Downs")

        ' Only items whose RecordType property equals 'Note Type' are kept. Sorting by Subject
        ' before the indexed loop makes the buttons appear alphabetically.
        objItems = objFolder.Items.Restrict("[RecordType] = 'Note Type'")
        objItems.Sort("Subject")
        sMenu = "<menu xmlns=""http://schemas.microsoft.com/office/2006/01/customui"">"
        Dim i As Integer
        ' Outlook Items collections are 1-based. The ids Type1 to TypeN follow the sort order,
        ' and the subject, escaped for the markup, goes into the tag that NoteType_onAction reads.
        For i = 1 To objItems.Count
            ' With subjects "Call" and "Q&A", this gives ids Type1 and Type2, and the second label
            ' is written as Q&amp;A. The XML parser decodes the entity, so control.Tag later holds
            ' the plain subject.
            sMenu &= "<button id=""Type" & i & """ label=""" & System.Security.SecurityElement.Escape(objItems.Item(i).subject) & """ tag=""" & System.Security.SecurityElement.Escape(objItems.Item(i).subject) & """ onAction=""NoteType_onAction""/> "
        Next

        objItems = Nothing
        objFolder = Nothing
        Return sMenu & "</menu>"
    End Function

    ''' <summary>
    ''' Office calls this once with the ribbon object. Keeping it in Mapping lets code outside this
    ''' class reach the same ribbon.
    ''' </summary>
    Public Sub Ribbon_Load(ByVal ribbonUI As IRibbonUI)
        ribbon = ribbonUI
        Mapping.MyContactUI = ribbonUI
    End Sub

    ''' <summary>
    ''' pressed is the checkbox's new state. The mail comes from the open inspector first and falls
    ''' back to the explorer's inline reply.
    ''' </summary>
    Public Sub Checkbox_onAction(ByVal control As IRibbonControl, ByVal pressed As Boolean)
        On Error Resume Next

        ' When no inspector is open, or its item is not a MailItem, the error is skipped and
        ' myMail stays Nothing, which triggers the fallback.
        Dim myMail As Outlook.MailItem = Globals.SalesOutlook_AddIn.Application.ActiveInspector.CurrentItem()   'Usually Card Dialog
        If myMail Is Nothing Then
            myMail = Globals.SalesOutlook_AddIn.Application.ActiveExplorer.ActiveInlineResponse                  'and sometimes Inline Response
        End If
        Select Case control.Id
            ' Read receipt and delivery report are always switched together.
            Case "ReadReceipt"
                If pressed = True Then
                    myMail.ReadReceiptRequested = True
                    myMail.OriginatorDeliveryReportRequested = True
                Else
                    myMail.ReadReceiptRequested = False
                    myMail.OriginatorDeliveryReportRequested = False
                End If
            ' Checking sets olPersonal. Unchecking always sets olNormal, whatever the sensitivity
            ' was before.
            Case "DoNotAutoFile"
                If pressed = True Then
                    myMail.Sensitivity = Outlook.OlSensitivity.olPersonal
                Else
                    myMail.Sensitivity = Outlook.OlSensitivity.olNormal
                End If
            ' Only when checked and no mail is open does this search Drafts for an item whose
            ' subject contains the selected item's conversation topic. Single quotes are doubled
            ' for the DASL literal, so a topic of "Q1's plan" becomes Like '%Q1''s plan%'. Find
            ' returns the first match.
            Case "ReadReceiptEX"
                If pressed = True Then
                    If myMail Is Nothing Then                           ' No email open, so try a Reply
                        Dim sFilter As String
                        Dim olSentfolder As Outlook.Folder = Globals.SalesOutlook_AddIn.Application.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderDrafts)
                        Dim myActive As Outlook.MailItem = Globals.SalesOutlook_AddIn.Application.ActiveExplorer.Selection(1)
                        sFilter = "@SQL=""urn:schemas:httpmail:subject"" Like '%" & Replace(myActive.ConversationTopic, "'", "''") & "%'"
                        myMail = olSentfolder.Items.Find(sFilter)
                    End If
                    myMail.ReadReceiptRequested = True
                    myMail.OriginatorDeliveryReportRequested = True
                Else
                    myMail.ReadReceiptRequested = False
                    myMail.OriginatorDeliveryReportRequested = False
                End If
            ' Unlike ReadReceiptEX, this case has no Drafts search.
            Case "DoNotAutoFileEX"
                If pressed = True Then
                    myMail.Sensitivity = Outlook.OlSensitivity.olPersonal
                Else
                    myMail.Sensitivity = Outlook.OlSensitivity.olNormal
                End If
        End Select
    End Sub

    Public Sub Menu_onAction(ByVal control As IRibbonControl)
        On Error Resume Next
        ' The trailing space means the message box shows the id even when the id is empty.
        MsgBox(control.Id & " ")
    End Sub

    ''' <summary>
    ''' Stores FollowUpDate as a date-typed user property, with the third Add argument set to False
    ''' so the field is not added to the folder. The date is then read back to flag the mail and set
    ''' its reminder. For a FollowUpDate of 9:00 AM, the task is due that day and the reminder fires
    ''' at 9:00.
    ''' </summary>
    Public Sub RegisterMailForFollowup(ByRef mail As Outlook.MailItem, ByVal FollowUpDate As Date)
        On Error Resume Next
        mail.UserProperties.Add(USERPROP_FOLLOWUP_DATE,
                                Outlook.OlUserPropertyType.olDateTime,
                                False)
        ' Any error from Add is skipped, and this line sets the value through the collection by
        ' name.
        mail.UserProperties(USERPROP_FOLLOWUP_DATE).Value = FollowUpDate

        Dim objUserPropFollowUpDate As Outlook.UserProperty

        With mail
            ' If the property cannot be found, the mail is neither flagged nor saved.
            objUserPropFollowUpDate = .UserProperties.Find(USERPROP_FOLLOWUP_DATE)

            If Not objUserPropFollowUpDate Is Nothing Then

                ' The mail is flagged with no date first; the due date and reminder are then taken
                ' from the stored property, and Save persists all of it.
                .MarkAsTask(Outlook.OlMarkInterval.olMarkNoDate)
                .TaskDueDate = objUserPropFollowUpDate.Value
                .ReminderSet = True
                .ReminderTime = objUserPropFollowUpDate.Value
                .Save()

            End If
        End With
    End Sub


    Public Sub NoteType_onAction(ByVal control As IRibbonControl)
        On Error Resume Next
        ' The tag is the note subject set in GetNoteType.
        Mapping.MyNoteType = control.Tag

        ' The frmWait form gives brief confirmation. DoEvents lets the label paint before
        ' Sleep(1200) blocks the thread, and then the form is hidden and closed.
        With New frmWait
            .Label1.Text = "Selected '" & control.Tag & "' as the Note Type"
            .Refresh()
            .Show()
            Application.DoEvents()
            Sleep(1200)
            .Hide()
            .Close()
        End With
    End Sub

End Class
