Imports CTCT
Imports CTCT.Components.Contacts
Imports CTCT.Components.Tracking

''' <summary>
''' The project's wrapper over the Constant Contact service, for the contact history region.
''' </summary>
Friend Module Utils

    ' The API key is the application's client id, the same placeholder the token login uses.
    Private Const ApiKey As String = "YOUR_CLIENT_ID"

    ''' <summary>
    ''' Finds the contact by e-mail and returns one row per campaign sent to it, in the grid's column
    ''' order: Date, Campaign, Email, Opens, Clicks, Forwards, Sends, UnSubscribes. An unknown
    ''' contact gives no rows.
    ''' </summary>
    Public Function GetHistory(ByVal accessToken As String, ByVal email As String) As List(Of IList(Of String))
        Dim rows As New List(Of IList(Of String))
        Dim cc As New ConstantContact(ApiKey, accessToken)
        Dim contacts = cc.GetContacts(email, 1, Nothing, Nothing)
        If contacts.Results.Count = 0 Then Return rows
        Dim contact As Contact = contacts.Results(0)
        For Each summary As TrackingSummary In cc.GetContactSummaryReportGroupedByCampaign(contact.Id)
            Dim campaign = cc.GetCampaign(summary.CampaignId)
            rows.Add(New List(Of String) From {
                If(campaign.LastRunDate.HasValue, campaign.LastRunDate.Value.ToShortDateString(), ""),
                campaign.Name, email,
                CStr(summary.Opens), CStr(summary.Clicks), CStr(summary.Forwards), CStr(summary.Sends), CStr(summary.Unsubscribes)})
        Next
        Return rows
    End Function
End Module
