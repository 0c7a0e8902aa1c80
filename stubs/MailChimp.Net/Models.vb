' Stand-in for MailChimp.Net (the MailChimp v3 API client): the request, model and exception types
' the code uses.
Namespace MailChimp.Net.Core
    Public Class ListRequest
        Public Property Limit As Integer
    End Class

    ' an error answer of the service (unknown API key, unknown audience, missing field)
    Public Class MailChimpException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace

Namespace MailChimp.Net.Models
    ' an audience
    Public Class List
        Public Property Id As String
        Public Property Name As String
        Public Property Contact As Contact
        Public Property PermissionReminder As String
        Public Property CampaignDefaults As CampaignDefaults
        Public Property EmailTypeOption As Boolean
    End Class

    Public Class Contact
        Public Property Company As String
        Public Property Address1 As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
        Public Property Country As String
    End Class

    Public Class CampaignDefaults
        Public Property FromEmail As String
        Public Property FromName As String
        Public Property Subject As String
        Public Property Language As String
    End Class

    Public Enum Status
        Undefined
        Subscribed
        Pending
    End Enum

    ' a member of an audience, keyed by its e-mail address
    Public Class Member
        Public Property EmailAddress As String
        Public Property EmailType As String
        Public Property Status As Status
        Public Property StatusIfNew As Status
        Public Property MergeFields As New Dictionary(Of String, Object)
    End Class
End Namespace
