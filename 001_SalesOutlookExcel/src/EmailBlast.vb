' Loads Outlook-stored email templates into a picker, then sends one personalized, scheduled
' message per row of the active Excel worksheet. Load reads folder and store IDs from the
' registry, opens the account's "Drop Downs" folder and fills ComboBox1 with the distinct subjects
' of items whose RecordType is 'Email Blast'. Button1_Click reads the same registry values, finds
' the chosen template by subject and turns it into an .oft file under APPDATA\SalesOutlook. Each
' row's message is then built from that file, with placeholder tokens filled from worksheet
' columns picked in the column combo boxes and from sender details in the registry. Delivery times
' start at the picked date and time and step forward three seconds per message.
Imports Microsoft.Win32
Imports Microsoft.Office.Interop
Public Class EmailBlast

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub

    Private Sub CBLN_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBLN.SelectedIndexChanged

    End Sub

    Private Sub cbFN_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbFN.SelectedIndexChanged

    End Sub

    Private Sub EmailBlast_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Any runtime error, such as a missing registry value or Outlook being unavailable, skips
        ' the failing statement and carries on, so the picker may simply stay empty.
        On Error Resume Next
        Dim objMyAccount, myOL, objCustomFields

        Dim myRegKey As RegistryKey
        ' CreateSubKey opens the key and creates it if it is absent, so a key object is returned
        ' even on a machine that has never stored these settings.
        myRegKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim AccountProfileFolderID As String

        AccountProfileFolderID = CStr(myRegKey.GetValue("AccountProfileFolderID"))
        Dim SalesOutlookStoreID As String
        SalesOutlookStoreID = CStr(myRegKey.GetValue("SalesOutlookStoreID"))
        Dim MyUserName As String
        MyUserName = CStr(myRegKey.GetValue("UserName"))

        myOL = CreateObject("Outlook.Application")
        ' The folder is located by its entry ID within the store given by the second ID, so both
        ' registry values must belong together.
        objMyAccount = myOL.Session.GetFolderFromID(AccountProfileFolderID, SalesOutlookStoreID)
        ComboBox1.Text = ""
        ' Restrict keeps only items whose custom RecordType property equals 'Email Blast'; other
        ' drop-down records in the folder are ignored.
        Dim emailTemplates = objMyAccount.Folders("Drop Downs").Items.Restrict("[RecordType] = 'Email Blast'")
        ' Sorting by Subject puts equal subjects next to each other, so comparing each one with
        ' the previous (OldName) adds every distinct subject once; subjects B, A, A sort to A, A,
        ' B and add A, then B.
        emailTemplates.sort("Subject")
        Dim OldName As String
        OldName = ""
        emailTemplates.MoveFirst()
        For Each SOData In emailTemplates
            If OldName <> SOData.subject Then
                ComboBox1.Items.Add(SOData.subject)
            End If
            OldName = SOData.subject
        Next SOData
        Me.Refresh()


        ' Drops the COM references taken above before the handler returns.
        objMyAccount = Nothing
        myOL = Nothing
    End Sub

    ''' <summary>
    ''' Closes the form without sending anything.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Me.Hide()
        Me.Close()
    End Sub


    ''' <summary>
    ''' Builds and sends one email per row, stopping at the first row without an email address.
    ''' Every exit path ends at CleanUp.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' Errors resume at the next statement, so failed COM or Excel calls do not stop the run;
        ' the early exits happen only through the explicit GoTo CleanUp branches.
        On Error Resume Next
        Dim objMyAccount, myOL, objCustomFields, MyNewTemplate, MultiEmail, objFolder3, objMail As Object, MyTemplate As Redemption.SafeMailItem, Rs As Object, myRegKey As RegistryKey
        Dim SQLTemplate As String
        myRegKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook")
        Dim AccountProfileFolderID As String
        AccountProfileFolderID = CStr(myRegKey.GetValue("AccountProfileFolderID"))
        Dim SalesOutlookStoreID As String
        SalesOutlookStoreID = CStr(myRegKey.GetValue("SalesOutlookStoreID"))
        Dim MyUsername As String
        MyUsername = CStr(myRegKey.GetValue("UserName"))
        Dim AFSE As String
        ' This value is written back unchanged at CleanUp, so the setting ends as it was when the
        ' click started.
        AFSE = CStr(myRegKey.GetValue("AutoFileSentEmails"))
        Dim AppF As String
        ' Folder that receives the temporary MyEmailTemplate.oft; every click writes to the same
        ' file name and replaces the previous one.
        AppF = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
        Me.Hide()
        Dim objOutlook
        objOutlook = CreateObject("Outlook.application")
        ' Joins the calendar date from MyDate with the time of day from MyTIme; a time of 09:30:00
        ' gives 09:30:00 on the picked day.
        Dim MyStartDateTime As New DateTime(MyDate.Value.Year, MyDate.Value.Month, MyDate.Value.Day, MyTIme.Value.Hour, MyTIme.Value.Minute, MyTIme.Value.Second)
        myOL = objOutlook

        objMyAccount = myOL.Session.GetFolderFromID(AccountProfileFolderID, SalesOutlookStoreID)
        objFolder3 = objMyAccount.Folders("Drop Downs")
        ' Guards against starting with no template chosen.
        If ComboBox1.SelectedItem = "" Then
            MsgBox("An invalid template was selected.  Please select a valid template and try again.", MsgBoxStyle.Information, "SalesOutlook")
            GoTo CleanUp
        End If
        Dim SelFix As String
        ' Doubling single quotes keeps the Find filter well formed; O'Neil becomes O''Neil, so the
        ' filter reads [Subject] = 'O''Neil'.
        SelFix = Replace(ComboBox1.SelectedItem, "'", "''")
        ' Find returns the first item with that exact subject, or Nothing, which is checked below.
        objCustomFields = objFolder3.Items.Find("[Subject] = '" & SelFix & "'")
        Dim MEssageForm As New frmWait
        If objCustomFields Is Nothing Then
            MsgBox("The selected template appears to be invalid.  Please check the drop downs folder and make your selection again.", MsgBoxStyle.Critical, "SalesOutlook")
            GoTo CleanUp
        End If
        Dim safeItm, objCustomFields2, objMail2, NewAppointment3, myItem3, Item3
        ' The template is copied through a wrapper into a new post item, which is saved so it gets
        ' an EntryID and is then reopened by that ID as Item3.
        safeItm = CreateObject("SalesOutlookOMG.SafePostItem")
        safeItm.Item = objCustomFields
        objMail2 = myOL.CreateItem(Outlook.OlItemType.olPostItem)
        safeItm.CopyTo(objMail2)
        objMail2.Save()
        Item3 = myOL.Session.GetItemFromID(objMail2.EntryID)

        MyTemplate = CreateObject("SalesOutlookOMG.SafeMailItem")
        MyTemplate.Item = Item3
        ' Changing the message class to IPM.Note makes the copy a mail message before it is
        ' written out as an Outlook template file.
        MyTemplate.MessageClass = "IPM.Note"
        MyTemplate.Save()
        MyTemplate.SaveAs(AppF + "\MyEmailTemplate" + ".oft", Outlook.OlSaveAsType.olTemplate)
        ' The temporary post item is deleted once the .oft exists, leaving only the file on disk.
        Item3.delete()
        Item3 = Nothing


        Me.Hide()
        Dim Resp As Integer
        ' Answering No goes straight to CleanUp without sending; the .oft written above stays on
        ' disk.
        Resp = MsgBox("Do you want to continue?" & vbCr & "Please Note that this may take a while." & vbCr & "Check with your Email provider for Blacklist rules.", MsgBoxStyle.YesNo, "SalesOutlook")
        If Resp = MsgBoxResult.Yes Then
            MEssageForm.Label1.Text = "Loading email template " & ComboBox1.SelectedItem
            MEssageForm.Show()
            MEssageForm.Refresh()
            Dim CountEmails As Integer = 0
            Dim Counter As Integer = 1
            On Error Resume Next
            ' Every outgoing message is built from this one template loaded from the .oft file.
            MyNewTemplate = myOL.CreateItemFromTemplate(AppF + "\MyEmailTemplate" + ".oft")
            Dim rdoSession As Redemption.RDOSession
            rdoSession = CreateObject("SalesOutlookOMG.RDOSession")
            rdoSession.Logon()

            Dim InboxFolder As Redemption.RDOFolder
            Dim Items2 As Redemption.RDOItems, MyMesg

            InboxFolder = rdoSession.GetDefaultFolder(Redemption.rdoDefaultFolders.olFolderInbox)
            Items2 = InboxFolder.Items

            Dim xlApp As Microsoft.Office.Interop.Excel.Application
            Dim xlWorkBook As Microsoft.Office.Interop.Excel.Workbook
            Dim xlWorkSheet As Microsoft.Office.Interop.Excel.Worksheet

            ' Rows are read from whatever sheet is active in the host Excel application when the
            ' button is clicked.
            xlWorkSheet = Globals.ExcelAddin.Application.ActiveSheet
            ' Each combo's text is joined with 1 to form a cell address, and Column gives its
            ' index; text C gives C1 and so column 3.
            Dim iEmail As Integer = xlWorkSheet.Range("" & CBEMAIL.Text & CStr(1) & "").Column
            Dim ifname As Integer = xlWorkSheet.Range("" & cbFN.Text & CStr(1) & "").Column
            Dim ilname As Integer = xlWorkSheet.Range("" & CBLN.Text & CStr(1) & "").Column
            Dim iCompany As Integer = xlWorkSheet.Range("" & CBCOMPANY.Text & CStr(1) & "").Column
            ' Rows are read at lCount + 1, so with lCount starting at 1 row 1 is treated as
            ' headers and data starts at row 2.
            Dim lCount As Integer = 1
            Do
                ' A fresh copy for each row keeps one recipient's substitutions from carrying into
                ' the next message.
                MultiEmail = MyNewTemplate.Copy
                MultiEmail.HTMLBody = MyNewTemplate.HTMLBody
                ' Lets the UI repaint and the wait form update while the loop runs.
                Application.DoEvents()
                If xlWorkSheet.Cells(lCount + 1, iEmail).Value & xlWorkSheet.Cells(lCount + 1, iEmail).Value & xlWorkSheet.Cells(lCount + 1, iEmail).Value = "" Then
                    Exit Do
                End If
                Dim tEmail As String
                tEmail = xlWorkSheet.Cells(lCount + 1, iEmail).Value
                If tEmail = "" Then GoTo NextRow
                ' Progress text shown on the wait form for the current recipient.
                MEssageForm.Label1.Text = Counter & " of  Creating email for " & xlWorkSheet.Cells(lCount + 1, iEmail).Value
                MEssageForm.Show()
                MEssageForm.Refresh()
                Application.DoEvents()
                MEssageForm.TopMost = False
                Counter = Counter + 1
                ' Each row token is replaced by the cell in its mapped column for this row; with
                ' Ann in the first-name column, "Hi %FIRSTNAME%" becomes "Hi Ann".
                If InStr(MultiEmail.HTMLBody, "%FIRSTNAME%") > 0 Then
                    Dim newBody As String
                    newBody = Replace(MultiEmail.HTMLBody, "%FIRSTNAME%", xlWorkSheet.Cells(lCount + 1, ifname).Value)
                    MultiEmail.HTMLBody = newBody
                End If
                If InStr(MultiEmail.HTMLBody, "%EMAIL%") > 0 Then
                    Dim newBody As String
                    newBody = Replace(MultiEmail.HTMLBody, "%EMAIL%", xlWorkSheet.Cells(lCount + 1, iEmail).Value)
                    MultiEmail.HTMLBody = newBody
                End If
                If InStr(MultiEmail.HTMLBody, "%LASTNAME%") > 0 Then
                    Dim newBody As String
                    newBody = Replace(MultiEmail.HTMLBody, "%LASTNAME%", xlWorkSheet.Cells(lCount + 1, ilname).Value)
                    MultiEmail.HTMLBody = newBody
                End If
                ' %ACCOUNTNAME% and %COMPANY% both take their value from the company column.
                If InStr(MultiEmail.HTMLBody, "%ACCOUNTNAME%") > 0 Then
                    Dim newBody As String
                    newBody = Replace(MultiEmail.HTMLBody, "%ACCOUNTNAME%", xlWorkSheet.Cells(lCount + 1, iCompany).Value)
                    MultiEmail.HTMLBody = newBody
                End If
                If InStr(MultiEmail.HTMLBody, "%COMPANY%") > 0 Then
                    Dim newBody As String
                    newBody = Replace(MultiEmail.HTMLBody, "%COMPANY%", xlWorkSheet.Cells(lCount + 1, iCompany).Value)
                    MultiEmail.HTMLBody = newBody
                End If
                ' Sender tokens come from registry values, so they are the same in every message.
                If InStr(MultiEmail.HTMLBody, "%MYPHONE%") > 0 Then
                    Dim newBody As String
                    newBody = Replace(MultiEmail.HTMLBody, "%MYPHONE%", CStr(myRegKey.GetValue("UserPhoneOffice")))
                    MultiEmail.HTMLBody = newBody
                End If
                If InStr(MultiEmail.HTMLBody, "%MYMOBILE%") > 0 Then
                    Dim newBody As String
                    newBody = Replace(MultiEmail.HTMLBody, "%MYMOBILE%", CStr(myRegKey.GetValue("UserPhoneCell")))
                    MultiEmail.HTMLBody = newBody
                End If
                If InStr(MultiEmail.HTMLBody, "%MYEMAIL%") > 0 Then
                    Dim newBody As String
                    newBody = Replace(MultiEmail.HTMLBody, "%MYEMAIL%", CStr(myRegKey.GetValue("UserEmail1")))
                    MultiEmail.HTMLBody = newBody
                End If
                If InStr(MultiEmail.HTMLBody, "%MYSALUTATION%") > 0 Then
                    Dim newBody As String
                    newBody = Replace(MultiEmail.HTMLBody, "%MYSALUTATION%", CStr(myRegKey.GetValue("UserSalutation")))
                    MultiEmail.HTMLBody = newBody
                End If
                If InStr(MultiEmail.HTMLBody, "%MYCLOSING%") > 0 Then
                    Dim newBody As String
                    newBody = Replace(MultiEmail.HTMLBody, "%MYCLOSING%", CStr(myRegKey.GetValue("UserClosing")))
                    MultiEmail.HTMLBody = newBody
                End If
                If InStr(MultiEmail.HTMLBody, "%MYCOMPANY%") > 0 Then
                    Dim newBody As String
                    newBody = Replace(MultiEmail.HTMLBody, "%MYCOMPANY%", CStr(myRegKey.GetValue("UserCompanyName")))
                    MultiEmail.HTMLBody = newBody
                End If
                ' The subject takes only the row-based tokens; sender tokens are replaced in the
                ' body alone.
                If InStr(MultiEmail.Subject, "%FIRSTNAME%") > 0 Then
                    Dim newSubject As String
                    newSubject = Replace(MultiEmail.Subject, "%FIRSTNAME%", xlWorkSheet.Cells(lCount + 1, ifname).Value)
                    MultiEmail.Subject = newSubject
                End If
                If InStr(MultiEmail.Subject, "%EMAIL%") > 0 Then
                    Dim newSubject As String
                    newSubject = Replace(MultiEmail.Subject, "%EMAIL%", xlWorkSheet.Cells(lCount + 1, iEmail).Value)
                    MultiEmail.Subject = newSubject
                End If
                If InStr(MultiEmail.Subject, "%LASTNAME%") > 0 Then
                    Dim newSubject As String
                    newSubject = Replace(MultiEmail.Subject, "%LASTNAME%", xlWorkSheet.Cells(lCount + 1, ilname).Value)
                    MultiEmail.Subject = newSubject
                End If
                If InStr(MultiEmail.Subject, "%ACCOUNTNAME%") > 0 Then
                    Dim newSubject As String
                    newSubject = Replace(MultiEmail.Subject, "%ACCOUNTNAME%", xlWorkSheet.Cells(lCount + 1, iCompany).Value)
                    MultiEmail.Subject = newSubject
                End If
                If InStr(MultiEmail.Subject, "%COMPANY%") > 0 Then
                    Dim newSubject As String
                    newSubject = Replace(MultiEmail.Subject, "%COMPANY%", xlWorkSheet.Cells(lCount + 1, iCompany).Value)
                    MultiEmail.Subject = newSubject
                End If

                ' %ME% expands to a signature block: closing, name, three address lines, office
                ' phone, mobile and email. Each part is followed by <br> only when it is
                ' non-empty, so blank fields leave no empty lines. A name and email alone give
                ' name<br>email<br>. The closing is followed by Chr(11) rather than <br>.
                If InStr(MultiEmail.HTMLBody, "%ME%") > 0 Then
                    Dim myName As String
                    myName = CStr(myRegKey.GetValue("UserClosing"))
                    If myName <> "" Then myName = myName & Chr(11)
                    myName = myName & CStr(myRegKey.GetValue("UserName"))
                    If CStr(myRegKey.GetValue("UserName")) <> "" Then myName = myName & "<br>"
                    myName = myName & CStr(myRegKey.GetValue("UserCompanyAddress"))
                    If CStr(myRegKey.GetValue("UserCompanyAddress")) <> "" Then myName = myName & "<br>"
                    myName = myName & CStr(myRegKey.GetValue("UserCompanyAddress2"))
                    If CStr(myRegKey.GetValue("UserCompanyAddress2")) <> "" Then myName = myName & "<br>"
                    myName = myName & CStr(myRegKey.GetValue("UserCompanyAddress3"))
                    If CStr(myRegKey.GetValue("UserCompanyAddress3")) <> "" Then myName = myName & "<br>"
                    myName = myName & CStr(myRegKey.GetValue("UserPhoneOffice"))
                    If CStr(myRegKey.GetValue("UserPhoneOffice")) <> "" Then myName = myName & "<br>"
                    myName = myName & CStr(myRegKey.GetValue("UserPhoneCell"))
                    If CStr(myRegKey.GetValue("UserPhoneCell")) <> "" Then myName = myName & "<br>"
                    myName = myName & CStr(myRegKey.GetValue("UserEmail1"))
                    If CStr(myRegKey.GetValue("UserEmail1")) <> "" Then myName = myName & "<br>"
                    Dim newBody As String
                    newBody = Replace(MultiEmail.HTMLBody, "%ME%", myName)
                    MultiEmail.HTMLBody = newBody
                End If
                ' Each message is held until its own time, three seconds after the previous one; a
                ' start of 09:00:00 gives 09:00:00, 09:00:03 and 09:00:06 for the first three
                ' rows. Skipped rows do not advance the time.
                MultiEmail.DeferredDeliveryTime = MyStartDateTime
                MyStartDateTime = DateAdd("s", 3, MyStartDateTime)
                ' The row's address is the only recipient added to the copy.
                MultiEmail.Recipients.Add(tEmail)
                MultiEmail.Save()
                Err.Clear()
                MultiEmail.Send()
                CountEmails = CountEmails + 1
                MultiEmail = Nothing
' Rows with an empty address jump here, so they only advance the row counter.
NextRow:
                lCount = lCount + 1
            Loop Until lCount > 32768

            Me.Hide()
            MsgBox(CStr(CountEmails) & " Emails Sent out of " & CStr(CountEmails) & "." & vbCr & " Please Note: Contacts with no email address were skipped.", , "SalesOutlook")
            GoTo CleanUp
        Else
            GoTo CleanUp
        End If
' Every path through the handler, including both early validation exits and the No answer, ends
' here.
CleanUp:
        myRegKey.SetValue("AutoFileSentEmails", AFSE)
        ' A jump from the first validation check skips the statement that creates the wait form,
        ' leaving it Nothing; TypeName returns "Nothing" in that case, so the form is only hidden
        ' and closed when it exists.
        If TypeName(MEssageForm) <> "Nothing" Then MEssageForm.Hide()
        If TypeName(MEssageForm) <> "Nothing" Then MEssageForm.Close()


        ' Releases the COM references, then hides and closes the form.
        objOutlook = Nothing
        MyTemplate = Nothing
        objCustomFields2 = Nothing
        Item3 = Nothing
        objFolder3 = Nothing
        myRegKey = Nothing
        SQLTemplate = Nothing
        MyNewTemplate = Nothing
        Me.Hide()
        Me.Close()
    End Sub


End Class
