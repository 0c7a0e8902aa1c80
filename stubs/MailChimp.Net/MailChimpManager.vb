' Stand-in for MailChimp.Net (the MailChimp v3 API client): MailChimpManager and its list and member
' logic. The service's data is a local XML file ($MAILCHIMP_DATA, else $APPDATA/MailChimp/mailchimp.xml)
' of accounts, each with its API key, audiences and their members:
'   <mailchimp><account apikey="…"><list id="…" name="…" company="…" …><member email="…" status="subscribed" …>
'     <merge name="FNAME" value="…"/></member></list></account></mailchimp>
' A request with a key no account holds fails as the service does (API Key Invalid).
Imports System.Threading.Tasks
Imports System.Xml.Linq
Imports MailChimp.Net.Core
Imports MailChimp.Net.Models

Namespace MailChimp.Net.Interfaces
    Public Interface IMailChimpManager
        ReadOnly Property Lists As IListLogic
        ReadOnly Property Members As IMemberLogic
    End Interface

    Public Interface IListLogic
        Function GetAllAsync(Optional request As ListRequest = Nothing) As Task(Of IEnumerable(Of List))
        Function AddOrUpdateAsync(list As List) As Task(Of List)
    End Interface

    Public Interface IMemberLogic
        Function AddOrUpdateAsync(listId As String, member As Member, Optional marketingPermissions As Object = Nothing) As Task(Of Member)
    End Interface
End Namespace

Namespace MailChimp.Net
    Public Class MailChimpManager
        Implements Interfaces.IMailChimpManager

        Private ReadOnly _service As Service

        Public Sub New(apiKey As String)
            _service = New Service(apiKey)
        End Sub

        Public ReadOnly Property Lists As Interfaces.IListLogic Implements Interfaces.IMailChimpManager.Lists
            Get
                Return _service
            End Get
        End Property

        Public ReadOnly Property Members As Interfaces.IMemberLogic Implements Interfaces.IMailChimpManager.Members
            Get
                Return _service
            End Get
        End Property

        ' one request: the data file read, the account of the key found, the answer as a finished task
        Private Class Service
            Implements Interfaces.IListLogic, Interfaces.IMemberLogic

            Private ReadOnly _apiKey As String

            Public Sub New(apiKey As String)
                _apiKey = apiKey
            End Sub

            Private Shared ReadOnly Property DataFile As String
                Get
                    Dim file = Environment.GetEnvironmentVariable("MAILCHIMP_DATA")
                    If String.IsNullOrEmpty(file) Then file = IO.Path.Combine(If(Environment.GetEnvironmentVariable("APPDATA"), ""), "MailChimp", "mailchimp.xml")
                    Return file
                End Get
            End Property

            Private Function Request(Of T)(work As Func(Of XDocument, XElement, T), save As Boolean) As Task(Of T)
                Try
                    Dim doc = If(IO.File.Exists(DataFile), XDocument.Load(DataFile), New XDocument(New XElement("mailchimp")))
                    Dim account = doc.Root.Elements("account").FirstOrDefault(Function(a) CStr(a.Attribute("apikey")) = _apiKey AndAlso Not String.IsNullOrEmpty(_apiKey))
                    If account Is Nothing Then Throw New MailChimpException("API Key Invalid: Your API key may be invalid, or you've attempted to access the wrong datacenter.")
                    Dim result = work(doc, account)
                    If save Then
                        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(DataFile)))
                        doc.Save(DataFile)
                    End If
                    Return Task.FromResult(result)
                Catch ex As MailChimpException
                    Return Task.FromException(Of T)(ex)
                End Try
            End Function

            Public Function GetAllAsync(Optional request As ListRequest = Nothing) As Task(Of IEnumerable(Of List)) Implements Interfaces.IListLogic.GetAllAsync
                Dim limit = If(request Is Nothing OrElse request.Limit <= 0, 10, request.Limit)
                Return Me.Request(Function(doc, account) account.Elements("list").Take(limit).Select(AddressOf ToList).ToList().AsEnumerable(), False)
            End Function

            Public Function AddOrUpdateAsync(list As List) As Task(Of List) Implements Interfaces.IListLogic.AddOrUpdateAsync
                Return Me.Request(Function(doc, account)
                                      If String.IsNullOrEmpty(list.Name) Then Throw New MailChimpException("Invalid Resource: name must be provided")
                                      Dim el = account.Elements("list").FirstOrDefault(Function(l) CStr(l.Attribute("id")) = list.Id AndAlso Not String.IsNullOrEmpty(list.Id))
                                      If el Is Nothing Then
                                          el = New XElement("list", New XAttribute("id", Guid.NewGuid().ToString("N").Substring(0, 10)))
                                          account.Add(el)
                                      End If
                                      el.SetAttributeValue("name", list.Name)
                                      el.SetAttributeValue("permissionReminder", list.PermissionReminder)
                                      el.SetAttributeValue("emailTypeOption", list.EmailTypeOption)
                                      If list.Contact IsNot Nothing Then
                                          For Each p In {"Company", "Address1", "City", "State", "Zip", "Country"}
                                              el.SetAttributeValue(p.ToLowerInvariant(), CallByName(list.Contact, p, CallType.Get))
                                          Next
                                      End If
                                      If list.CampaignDefaults IsNot Nothing Then
                                          For Each p In {"FromEmail", "FromName", "Subject", "Language"}
                                              el.SetAttributeValue(p.Substring(0, 1).ToLowerInvariant() & p.Substring(1), CallByName(list.CampaignDefaults, p, CallType.Get))
                                          Next
                                      End If
                                      Return ToList(el)
                                  End Function, True)
            End Function

            Public Function AddOrUpdateMemberAsync(listId As String, member As Member, Optional marketingPermissions As Object = Nothing) As Task(Of Member) Implements Interfaces.IMemberLogic.AddOrUpdateAsync
                Return Me.Request(Function(doc, account)
                                      Dim list = account.Elements("list").FirstOrDefault(Function(l) CStr(l.Attribute("id")) = listId)
                                      If list Is Nothing Then Throw New MailChimpException("Resource Not Found: The requested resource could not be found.")
                                      If String.IsNullOrEmpty(member.EmailAddress) OrElse Not member.EmailAddress.Contains("@") Then Throw New MailChimpException("Invalid Resource: Please provide a valid email address.")
                                      Dim email = member.EmailAddress.ToLowerInvariant()
                                      Dim el = list.Elements("member").FirstOrDefault(Function(m) CStr(m.Attribute("email")).ToLowerInvariant() = email)
                                      ' a new member takes StatusIfNew, an existing one Status
                                      Dim newStatus = member.Status
                                      If el Is Nothing Then
                                          el = New XElement("member", New XAttribute("email", member.EmailAddress))
                                          list.Add(el)
                                          newStatus = member.StatusIfNew
                                      End If
                                      If newStatus <> Status.Undefined Then el.SetAttributeValue("status", newStatus.ToString().ToLowerInvariant())
                                      If member.EmailType IsNot Nothing Then el.SetAttributeValue("emailType", member.EmailType)
                                      For Each field In member.MergeFields
                                          el.Elements("merge").Where(Function(m) CStr(m.Attribute("name")) = field.Key).Remove()
                                          el.Add(New XElement("merge", New XAttribute("name", field.Key), New XAttribute("value", If(field.Value, ""))))
                                      Next
                                      Return New Member With {.EmailAddress = CStr(el.Attribute("email")), .EmailType = CStr(el.Attribute("emailType")),
                                                              .Status = CType([Enum].Parse(GetType(Status), CStr(el.Attribute("status")), True), Status),
                                                              .MergeFields = el.Elements("merge").ToDictionary(Function(m) CStr(m.Attribute("name")), Function(m) CObj(CStr(m.Attribute("value"))))}
                                  End Function, True)
            End Function

            Private Shared Function ToList(el As XElement) As List
                Return New List With {.Id = CStr(el.Attribute("id")), .Name = CStr(el.Attribute("name")), .PermissionReminder = CStr(el.Attribute("permissionReminder")),
                                      .EmailTypeOption = CBool(If(CStr(el.Attribute("emailTypeOption")), "False")),
                                      .Contact = New Contact With {.Company = CStr(el.Attribute("company")), .Address1 = CStr(el.Attribute("address1")), .City = CStr(el.Attribute("city")),
                                                                   .State = CStr(el.Attribute("state")), .Zip = CStr(el.Attribute("zip")), .Country = CStr(el.Attribute("country"))},
                                      .CampaignDefaults = New CampaignDefaults With {.FromEmail = CStr(el.Attribute("fromEmail")), .FromName = CStr(el.Attribute("fromName")),
                                                                                     .Subject = CStr(el.Attribute("subject")), .Language = CStr(el.Attribute("language"))}}
            End Function
        End Class
    End Class
End Namespace
