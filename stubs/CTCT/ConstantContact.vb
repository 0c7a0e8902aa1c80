' Stand-in for the Constant Contact v2 .NET SDK (CTCT): the service keeps its contacts, campaigns
' and each contact's campaign activity (sends, opens, clicks, forwards, unsubscribes, bounces) in a
' local XML file ($CTCT_DATA, else %APPDATA%/CTCT/ctct.xml) and answers from it:
'   <ctct><campaign id="1" name="Spring" lastRun="2026-03-01"/>
'         <contact id="7" email="a@b.com"><activity campaign="1" type="open"/>…</contact></ctct>
' The sign-in (access token) is not checked.
Imports System.Xml.Linq
Imports CTCT.Components
Imports CTCT.Components.Contacts
Imports CTCT.Components.EmailCampaigns
Imports CTCT.Components.Tracking

Namespace CTCT

    Public Class ConstantContact
        Private ReadOnly _data As XElement

        Public Sub New(apiKey As String, accessToken As String)
            Dim file = Environment.GetEnvironmentVariable("CTCT_DATA")
            If String.IsNullOrEmpty(file) Then file = IO.Path.Combine(If(Environment.GetEnvironmentVariable("APPDATA"), Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)), "CTCT", "ctct.xml")
            _data = If(IO.File.Exists(file), XElement.Load(file), New XElement("ctct"))
        End Sub

        ' the contacts with this e-mail address (at most limit of them)
        Public Function GetContacts(email As String, limit As Integer?, modifiedSince As DateTime?, status As Object) As ResultSet(Of Contact)
            Dim found = From c In _data.Elements("contact")
                        Where String.Equals(CStr(c.Attribute("email")), email, StringComparison.OrdinalIgnoreCase)
                        Select New Contact With {.Id = CStr(c.Attribute("id")), .EmailAddress = CStr(c.Attribute("email"))}
            Return New ResultSet(Of Contact)(found.Take(If(limit, Integer.MaxValue)).ToList())
        End Function

        ' the contact's activity counted per campaign
        Public Function GetContactSummaryReportGroupedByCampaign(contactId As String) As IList(Of TrackingSummary)
            Dim contact = _data.Elements("contact").FirstOrDefault(Function(c) CStr(c.Attribute("id")) = contactId)
            If contact Is Nothing Then Throw New Exceptions.CtctException("Contact " & contactId & " not found")
            Return (From a In contact.Elements("activity")
                    Group a By id = CStr(a.Attribute("campaign")) Into g = Group
                    Let n = Function(kind As String) g.Count(Function(x) CStr(x.Attribute("type")) = kind)
                    Select New TrackingSummary With {.CampaignId = id, .Sends = n("send"), .Opens = n("open"), .Clicks = n("click"),
                                                     .Forwards = n("forward"), .Unsubscribes = n("unsubscribe"), .Bounces = n("bounce")}).ToList()
        End Function

        Public Function GetCampaign(campaignId As String) As EmailCampaign
            Dim c = _data.Elements("campaign").FirstOrDefault(Function(x) CStr(x.Attribute("id")) = campaignId)
            If c Is Nothing Then Throw New Exceptions.CtctException("Campaign " & campaignId & " not found")
            Return New EmailCampaign With {.Id = campaignId, .Name = CStr(c.Attribute("name")), .LastRunDate = CType(c.Attribute("lastRun"), DateTime?)}
        End Function
    End Class
End Namespace

Namespace CTCT.Components
    Public Class ResultSet(Of T)
        Friend Sub New(results As IList(Of T))
            Me.Results = results
        End Sub

        Public ReadOnly Property Results As IList(Of T)
    End Class
End Namespace

Namespace CTCT.Components.Contacts
    Public Class Contact
        Public Property Id As String
        Public Property EmailAddress As String
    End Class
End Namespace

Namespace CTCT.Components.EmailCampaigns
    Public Class EmailCampaign
        Public Property Id As String
        Public Property Name As String
        Public Property LastRunDate As DateTime?
    End Class
End Namespace

Namespace CTCT.Components.Tracking
    Public Class TrackingSummary
        Public Property CampaignId As String
        Public Property Sends As Integer
        Public Property Opens As Integer
        Public Property Clicks As Integer
        Public Property Forwards As Integer
        Public Property Unsubscribes As Integer
        Public Property Bounces As Integer
    End Class
End Namespace

Namespace CTCT.Exceptions
    Public Class CtctException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
