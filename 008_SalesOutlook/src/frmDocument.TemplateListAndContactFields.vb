' Builds a document-picker form for Outlook and fills Word document properties from a contact. On
' load it reads folder and store IDs from the registry into the shared values fid, sid and
' gFolderPath, opens the parent of that folder, and fills three index-parallel lists with items
' whose subject ends in .doc or .xls. CreateContactFields clears a fixed set of custom properties
' on the active Word document of objApp, then re-adds them from a contact's MAPI properties.
' getdetails looks up one item in a folder by a field value and returns one of its user
' properties. Errors throughout are swallowed by On Error Resume Next, so a failing step is
' skipped rather than stopping the routine.
Imports System.IO
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32
Imports microsoft.office.Core
Imports Microsoft.Office.Interop.Word
Imports Microsoft.Office.Interop

Partial Public Class frmDocument
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Built once per form instance from the APPDATA variable with no trailing separator, so a file
    ''' name needs its own leading backslash when appended.
    ''' </summary>
    Dim gAppPath As String = System.Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook"
    ''' <summary>
    ''' As New starts or attaches to Outlook when the form is constructed, so Load can use its
    ''' Session without further setup.
    ''' </summary>
    Public oOutlook As New Outlook.Application

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Values are read from MyItem's PropertyAccessor; Item only feeds the SafeContactItem wrapper.
    ''' Deleting before adding lets the same names be written again, because adding a custom
    ''' property under an existing name fails. Under On Error Resume Next, deleting a property the
    ''' document lacks is silently skipped, so the first block works whether or not the names exist
    ''' yet.
    ''' </summary>
    Public Sub CreateContactFields(ByVal Item As Object, ByVal MyItem As Object)
        On Error Resume Next
        Dim objFieldSalesOutlookTEMP As Object
        Dim objFieldOutlook As Object
        Dim ItemTypeSalesOutlook As String
        Dim PropTagId As String
        Dim objDocProps As DocumentProperties
        Dim myPA As Outlook.PropertyAccessor
        Dim mySchemaUrn As String

        ' TypeName returns the text "Nothing" for an unset reference, so either missing argument
        ' ends the call before any document property is touched.
        If TypeName(Item) = "Nothing" Then Exit Sub
        If TypeName(MyItem) = "Nothing" Then Exit Sub

        ' CreateObject needs this ProgID registered; if creation fails the error is skipped and
        ' later calls on the object fail silently too.
        objFieldSalesOutlookTEMP = CreateObject("SalesOutlookOMG.SafeContactItem")
        objFieldSalesOutlookTEMP.Item = Item
        objFieldOutlook = CreateObject("SalesOutlookOMG.SafeContactItem")
        objFieldOutlook.Item = MyItem
        ItemTypeSalesOutlook = CStr(30)
        Const PropTagGuid As String = "{00062004-0000-0000-C000-000000000046}"
        ' Needs a document open in objApp; without one this assignment fails, and every Delete and
        ' Add in the With blocks then fails and is skipped.
        objDocProps = objApp.ActiveDocument.CustomDocumentProperties
        With objDocProps
            .Item("Email1Address").Delete()
            .Item("Email2Address").Delete()
            .Item("Email3Address").Delete()
            .Item("EMail1DisplayName").Delete()
            .Item("EMail2DisplayName").Delete()
            .Item("EMail3DisplayName").Delete()
            ' Several names deleted here (the display names, Anniversary, Birthday, Car Phone,
            ' Middle Name, Other Fax, Other Phone, Home Address PO Box and the split Mailing
            ' Address fields) have no matching Add below, so after a call they are absent from the
            ' document.
            .Item("Anniversary").Delete()
            .Item("Assistant Name").Delete()
            .Item("Birthday").Delete()

            .Item("Business Telephone2").Delete()
            .Item("Business Address City").Delete()
            .Item("Business Address Country").Delete()
            .Item("Business Postal Code").Delete()
            .Item("Business PO Box").Delete()
            .Item("Business State").Delete()
            .Item("Business Street").Delete()
            .Item("Business Fax").Delete()
            .Item("Business Telephone").Delete()
            .Item("Car Phone").Delete()
            .Item("Company Name").Delete()
            .Item("Department").Delete()
            .Item("First Name").Delete()
            .Item("Home Address Street").Delete()
            .Item("Home Address City").Delete()
            .Item("Home Address State").Delete()
            .Item("Home Address Zip").Delete()
            .Item("Home Address Country").Delete()
            .Item("Home Address PO Box").Delete()
            .Item("Home Fax").Delete()
            .Item("Home Phone").Delete()
            .Item("Job Title").Delete()
            .Item("Last Name").Delete()
            .Item("Middle Name").Delete()
            .Item("Mobile Phone").Delete()
            .Item("Nick Name").Delete()
            .Item("Office Phone").Delete()
            .Item("Other Address Street").Delete()
            .Item("Other Address City").Delete()
            .Item("Other Address State").Delete()
            .Item("Other Address Zip").Delete()
            .Item("Other Address Country").Delete()
            .Item("Other Address PO Box").Delete()
            .Item("Mailing Address").Delete()
            .Item("Mailing Address Street").Delete()
            .Item("Mailing Address City").Delete()
            .Item("Mailing Address State").Delete()
            .Item("Mailing Address Zip").Delete()
            .Item("Mailing Address Country").Delete()
            .Item("Mailing Address PO Box").Delete()
            .Item("Other Fax").Delete()
            .Item("Other Phone").Delete()
            .Item("Spouse").Delete()
            .Item("Title").Delete()
            .Item("Web Page").Delete()
            .Item("FileAs").Delete()
        End With
        objDocProps = Nothing

        objDocProps = objApp.ActiveDocument.CustomDocumentProperties
        myPA = MyItem.PropertyAccessor
        ' Prefix for string-named properties in the contact property set; appending
        ' "Email1EmailAddress" gives the full name read on the next lines.
        mySchemaUrn = "http://schemas.microsoft.com/mapi/string/{00062004-0000-0000-C000-000000000046}/"
        With objDocProps
            PropTagId = CStr(objFieldSalesOutlookTEMP.GetIDsFromNames(PropTagGuid, &H8005) Or 30)
            ' Each Add creates an unlinked string property. If GetProperty raises because the
            ' contact has no such property, Resume Next skips the whole Add statement. The
            ' document then lacks that name instead of holding an empty value.
            .Add("Email1Address", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty(mySchemaUrn & "Email1EmailAddress"))
            .Add("Email2Address", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty(mySchemaUrn & "Email2EmailAddress"))
            .Add("Email3Address", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty(mySchemaUrn & "Email3EmailAddress"))
            .Add("Assistant Name", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A30001F"))
            .Add("Business Telephone2", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A1B001F"))
            ' The mapi/id form names a property by set GUID plus a numeric id, unlike the
            ' mapi/proptag form used for most other fields.
            .Add("Business Address City", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8046001F"))
            .Add("Business Address Country", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8049001F"))
            .Add("Business Postal Code", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8048001F"))
            .Add("Business PO Box", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/804A001F"))
            .Add("Business State", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8047001F"))
            .Add("Business Street", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/id/{00062004-0000-0000-C000-000000000046}/8045001F"))
            .Add("Business Fax", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A24001F"))
            .Add("Business Telephone", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A08001F"))
            .Add("Company Name", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A16001F"))
            .Add("Department", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A18001F"))
            .Add("First Name", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A06001F"))
            .Add("Home Address Street", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A5D001F"))
            .Add("Home Address City", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A59001F"))
            .Add("Home Address State", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A5C001F"))
            .Add("Home Address Zip", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A5B001F"))
            .Add("Home Address Country", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A5A001F"))
            .Add("Home Fax", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A25001F"))
            .Add("Home Phone", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A09001F"))

            .Add("Job Title", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A17001F"))
            .Add("Last Name", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A11001F"))
            .Add("Mobile Phone", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A1C001F"))
            .Add("Nick Name", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A4F001F"))
            .Add("Office Phone", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A1F001F"))
            .Add("Other Address Street", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A63001F"))
            .Add("Other Address City", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A5F001F"))
            .Add("Other Address State", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A62001F"))
            .Add("Other Address Zip", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A61001F"))
            .Add("Other Address Country", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A60001F"))
            .Add("Other Address PO Box", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A64001F"))
            .Add("Mailing Address", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A15001F"))
            .Add("Spouse", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A48001F"))
            .Add("Title", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x003D001F"))
            .Add("Web Page", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x3A51001F"))

            ' FileAs is read through its urn:schemas:contacts name instead of a MAPI path.
            .Add("FileAs", False, MsoDocProperties.msoPropertyTypeString, myPA.GetProperty("urn:schemas:contacts:fileas"))

        End With
        ' Releases the COM references so the wrapper objects and the properties collection are not
        ' held after the call.
        objFieldSalesOutlookTEMP = Nothing
        objFieldOutlook = Nothing
        objDocProps = Nothing
    End Sub

    ''' <summary>
    ''' If the registry values are absent, Convert.ToString(Nothing) yields "", GetFolderFromID
    ''' fails and is skipped, oFolder stays Nothing, reading Parent fails too, and the Nothing check
    ''' below shows the error box.
    ''' </summary>
    Private Sub frmDocument_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next
        Dim strName, strCode, strFilter As String
        Dim attachItemDocument As DocumentItem
        Dim myAttachments, myAttachments1, oFolder As Object
        Dim sKeyTemp As RegistryKey
        ' CreateSubKey opens the key or creates it empty, so the GetValue calls below return
        ' Nothing instead of raising when nothing was stored.
        sKeyTemp = Registry.CurrentUser.CreateSubKey("SOFTWARE\Microsoft\Office\9.0" & "\Outlook\Options\SalesOutlook")

        Text2.Text = gAttachItemDocument.Subject

        fid = Convert.ToString(sKeyTemp.GetValue("AccountProfileFolderID"))
        sid = Convert.ToString(sKeyTemp.GetValue("SalesOutlookStoreID"))
        gFolderPath = Convert.ToString(sKeyTemp.GetValue("AccountProfileFolderName"))
        sKeyTemp.Close()


        ' Items are listed from the parent of the stored folder, not from the stored folder
        ' itself.
        oFolder = oOutlook.Session.GetFolderFromID(fid, sid)
        myAttachments = oFolder.Parent

        If myAttachments Is Nothing Then
            MsgBox("SalesOutlook folder not available or not currently set!", MsgBoxStyle.Critical, "SalesOutlook")
        Else
            ' DASL filter with % as the wildcard, so only subjects that end exactly in .doc or
            ' .xls match. "Quote.doc" passes, but "Quote.docx" and "Quote.doc.txt" do not.
            strFilter = "@SQL=(""urn:schemas:httpmail:subject"" Like '%.doc' Or ""urn:schemas:httpmail:subject"" Like '%.xls')"
            myAttachments1 = myAttachments.Items.Restrict(strFilter)
            With myAttachments1
                ' Sorting the restricted collection before enumerating it makes the lists appear
                ' in ascending subject order.
                .Sort("[Subject]")
            End With
            For Each attachItemDocument In myAttachments1
                strCode = ""
                ' The description comes from the first non-empty of: the Comments property, the
                ' DocParts property, the "SalesOutlook Title" user property, then a fixed fallback
                ' text. Appending "" turns a Nothing result into an empty string so the = "" tests
                ' work.
                Dim oPA As Outlook.PropertyAccessor = attachItemDocument.PropertyAccessor
                strName = ""
                strName = attachItemDocument.Subject
                'First check if the file has a code, use that if one exists
                strCode = oPA.GetProperty("http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/Comments/0x0000001F") & ""
                If strCode = "" Then
                    strCode = oPA.GetProperty("http://schemas.microsoft.com/mapi/string/{00020329-0000-0000-C000-000000000046}/DocParts/0x0000101F") & ""
                    ' If the item has no "SalesOutlook Title" user property, reading .Value fails
                    ' and the assignment is skipped. strCode stays "" and the fallback text is
                    ' used.
                    If strCode = "" Then
                        'We will put the title as a property that we set after creating and emailing the document
                        strCode = attachItemDocument.UserProperties("SalesOutlook Title").Value
                        If strCode = "" Then strCode = "No Description Available"
                    End If
                End If
                ' List1, List2 and List3 stay parallel: index i in each refers to the same item
                ' (subject, description, EntryID). All three must be added together for every item
                ' or the lookups by SelectedIndex go wrong.
                List1.Items.Add(strName & "")
                List2.Items.Add(strCode & "")
                List3.Items.Add(attachItemDocument.EntryID)
                ' olDiscard closes the item without saving anything touched while reading it.
                attachItemDocument.Close(OlInspectorClose.olDiscard)
                attachItemDocument = Nothing
                oPA = Nothing
            Next attachItemDocument
        End If
        ' Selects the first entry and shows its description from List2 at the same index; with an
        ' empty result both boxes keep their previous text.
        If List1.Items.Count > 0 Then
            List1.SelectedIndex = 0
            Text1.Text = List2.Items(List1.SelectedIndex)
        End If


        myAttachments1 = Nothing
    End Sub

    ''' <summary>
    ''' Hides, closes and disposes the form in that order, so it cannot be shown again afterwards.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.Hide()
        Me.Close()
        Me.Dispose()
    End Sub

    ''' <summary>
    ''' Builds a Find filter such as "[CustomerID] = 'A12'" from MyID and myValue, so myValue must
    ''' not contain a single quote. If no item matches, the read of tname is skipped and the
    ''' function returns Nothing. Errors from the Find and the read are cleared, so the message box
    ''' reports only an error raised from closing onward; when nothing was found, calling close on
    ''' Nothing raises one.
    ''' </summary>
    Private Function getdetails(ByVal Hostfolder As Object, ByVal MyID As String, ByVal myValue As String, ByVal tname As String) As String
        On Error Resume Next
        Dim mycontact As Object
        Err.Clear()
        mycontact = Hostfolder.Items.Find("[" & MyID & "] = '" & myValue & "'")
        Err.Clear()
        getdetails = CStr(mycontact.UserProperties(tname).Value)
        Err.Clear()
        ' With olDiscard the found contact is closed without saving.
        mycontact.close(OlInspectorClose.olDiscard)
        mycontact = Nothing
        If Err.Number > 0 Then
            MsgBox(Err.Description)
        End If

        Return getdetails
    End Function

    Private Structure RECT
        Private Left As Long
        Private Top As Long
        Private Right As Long
        Private Bottom As Long
    End Structure
    Private Structure POINTAPI
        Private X As Long
        Private Y As Long
    End Structure


    Private Sub frmDocument_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click

    End Sub
End Class
