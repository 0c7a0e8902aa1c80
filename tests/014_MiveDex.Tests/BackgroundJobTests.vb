Imports System.IO
Imports System.Reflection
Imports Microsoft.Win32
Imports Xunit
Imports Outlook = Microsoft.Office.Interop.Outlook

' The background jobs (issue 19): each test adds or changes an item in the add-in's mailbox and
' reads what the handler the add-in hooked at start-up made of it. Same add-in as AddInTests.
Partial Public Class AddInTests
    Private Const OptionsSO As String = "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\SalesOutlook"
    Private Const OptionsJL As String = "SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin"

    Private ReadOnly Property Session As Outlook.NameSpace
        Get
            Return F.Host.Application.Session
        End Get
    End Property

    Private Function CrmFolder(id As String) As Outlook.Folder
        Return Session.GetFolderFromID(id)
    End Function

    ' the options the folder finder and the settings window write under both product keys
    Private Shared Sub Options(ParamArray pairs As String())
        For i = 0 To pairs.Length - 1 Step 2
            AddInFixture.Key(OptionsSO).SetValue(pairs(i), pairs(i + 1))
            AddInFixture.Key(OptionsJL).SetValue(pairs(i), pairs(i + 1))
        Next
    End Sub

    Private Shared Sub CrmDatabaseChosen()
        Options("AccountProfileFolderID", "FACCOUNTPROFILES000000000000000000000000")
        AddInFixture.Key(OptionsJL).SetValue("JalviLinStoreID", "CRMSTORE0000000000000000000000000001")
    End Sub

    Private Function AccountContact(name As String, email As String, contactId As String) As Outlook.ContactItem
        Dim c As Outlook.ContactItem = CrmFolder("FACCACCOUNTCONTACTS000000000000000000000").Items.Add("IPM.Contact.Account Contact")
        c.FullName = name
        c.Email1Address = email
        c.CompanyName = "Acme"
        c.UserProperties("ContactID").Value = contactId
        c.UserProperties("AccountID").Value = "A-" & contactId
        c.Save()
        Return c
    End Function

    Private Function NotesWithNoteID(folderId As String, entryId As String) As Outlook.PostItem()
        Return CrmFolder(folderId).Items.Cast(Of Object)().OfType(Of Outlook.PostItem)().
            Where(Function(p) Convert.ToString(p.UserProperties("NoteID")?.Value) = entryId).ToArray()
    End Function

    Private Function InboxMail(subject As String, from As String, body As String) As Outlook.MailItem
        Dim mail As Outlook.MailItem = Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderInbox).Items.Add("IPM.Note")
        mail.Subject = subject
        mail.Body = body
        mail.SenderEmailAddress = from
        mail.SenderEmailType = "SMTP"
        mail.SenderName = from
        mail.To = "me@example.com"
        mail.UnRead = True
        mail.Save()
        Return mail
    End Function

    ' Jobs 3 and 4: a mail from an account contact, once read, is filed as an "Email (Received)"
    ' note in Email with the contact's fields and the mail's EntryID; read again, it is not filed
    ' twice; mail from an unknown sender is not filed.
    <Fact>
    Public Sub ReadMailFromAContactIsFiledOnce()
        CrmDatabaseChosen()
        Options("AutoFileEmails", "1")
        AccountContact("Rita Read", "rita@acme.example", "C-RITA")
        Dim mail = InboxMail("Order 42", "rita@acme.example", "Please ship.")
        Dim stranger = InboxMail("Hello", "nobody@else.example", "Hi.")
        Assert.Empty(NotesWithNoteID("FACCEMAIL0000000000000000000000000000000", mail.EntryID))
        mail.UnRead = False
        mail.Save()
        Dim notes = NotesWithNoteID("FACCEMAIL0000000000000000000000000000000", mail.EntryID)
        Assert.Single(notes)
        Assert.Equal("Email (Received)", notes(0).UserProperties("Type").Value)
        Assert.Equal("C-RITA", notes(0).UserProperties("ContactID").Value)
        Assert.Equal("Rita Read", notes(0).UserProperties("Contact Name").Value)
        Assert.Equal("SO Auto Filed", mail.BillingInformation)
        mail.UnRead = True
        mail.Save()
        mail.UnRead = False
        mail.Save()
        Assert.Single(NotesWithNoteID("FACCEMAIL0000000000000000000000000000000", mail.EntryID))
        stranger.UnRead = False
        stranger.Save()
        Assert.Empty(NotesWithNoteID("FACCEMAIL0000000000000000000000000000000", stranger.EntryID))
    End Sub
End Class
