' Stand-in for QuickBooks Desktop as the QBFC SDK reaches it: QBSessionManager, message sets and
' responses. QuickBooks is the host program; its company file is a small XML file of qbXML records
' (CustomerRet, InvoiceRet with InvoiceLineRet/InvoiceLineGroupRet, SalesReceiptRet,
' SalesOrderRet), written as QuickBooks returns them. BeginSession opens the file it is given, or
' with "" the one QuickBooks has open: the file named by the environment variable QBFC_COMPANY_FILE.
' Every query is answered from that file. The same source builds the QBFC14Lib and Interop.QBFC15
' assemblies (QBFC14/, QBFC15/).
Imports System.Runtime.InteropServices
Imports System.Xml.Linq

Public Enum ENConnectionType
    ctUnknown = 0
    ctLocalQBD = 1
    ctRemoteQBD = 2
    ctLocalQBDLaunchUI = 3
    ctRemoteQBOE = 4
End Enum

Public Enum ENOpenMode
    omSingleUser = 0
    omMultiUser = 1
    omDontCare = 2
End Enum

Public Enum ENActiveStatus
    asActiveOnly = 0
    asInactiveOnly = 1
    asAll = 2
End Enum

Public Enum ENMatchCriterion
    mcStartsWith = 0
    mcContains = 1
    mcEndsWith = 2
End Enum

Public Enum ENORInvoiceLineRet
    orilrInvoiceLineRet = 0
    orilrInvoiceLineGroupRet = 1
End Enum

Public Class QBSessionManager
    Private connected As Boolean
    Private company As XElement

    Public Sub OpenConnection2(appID As String, appName As String, connType As ENConnectionType)
        connected = True
    End Sub

    Public Sub BeginSession(qbFile As String, openMode As ENOpenMode)
        If Not connected Then Throw New COMException("The connection to QuickBooks has not been opened.", &H80040409)
        Dim file = If(qbFile <> "", qbFile, Environment.GetEnvironmentVariable("QBFC_COMPANY_FILE"))
        If String.IsNullOrEmpty(file) OrElse Not IO.File.Exists(file) Then Throw New COMException("Could not start QuickBooks.", &H80040408)
        company = XElement.Load(file)
    End Sub

    Public Function CreateMsgSetRequest(Country As String, qbXMLMajorVersion As Short, qbXMLMinorVersion As Short) As IMsgSetRequest
        Return New IMsgSetRequest
    End Function

    Public Function DoRequests(request As IMsgSetRequest) As IMsgSetResponse
        If company Is Nothing Then Throw New COMException("A QuickBooks session has not begun.", &H80040402)
        Return New IMsgSetResponse(request.Requests.Select(Function(q, i) New IResponse(q, q.Answer(company), i)).ToList())
    End Function

    Public Sub EndSession()
        company = Nothing
    End Sub

    Public Sub CloseConnection()
        connected = False
    End Sub
End Class

Public Class IMsgSetRequest
    Friend ReadOnly Requests As New List(Of QueryBase)

    Public Function AppendCustomerQueryRq() As ICustomerQuery
        Return Append(New ICustomerQuery)
    End Function

    Public Function AppendInvoiceQueryRq() As IInvoiceQuery
        Return Append(New IInvoiceQuery)
    End Function

    Public Function AppendSalesReceiptQueryRq() As ISalesReceiptQuery
        Return Append(New ISalesReceiptQuery)
    End Function

    Public Function AppendSalesOrderQueryRq() As ISalesOrderQuery
        Return Append(New ISalesOrderQuery)
    End Function

    Public Sub ClearRequests()
        Requests.Clear()
    End Sub

    Private Function Append(Of T As QueryBase)(query As T) As T
        Requests.Add(query)
        Return query
    End Function
End Class

Public Class IMsgSetResponse
    Public ReadOnly Property ResponseList As IResponseList

    Friend Sub New(responses As List(Of IResponse))
        ResponseList = New IResponseList(responses)
    End Sub

    Public Function ToXMLString() As String
        Return "<?xml version=""1.0"" ?>" & vbCrLf & New XElement("QBXML", New XElement("QBXMLMsgsRs", ResponseList.Items.Select(Function(r) r.ToXml()))).ToString()
    End Function
End Class

Public Class IResponseList
    Friend ReadOnly Items As List(Of IResponse)

    Friend Sub New(responses As List(Of IResponse))
        Items = responses
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property

    Public Function GetAt(index As Integer) As IResponse
        Return Items(index)
    End Function
End Class

Public Class IResponse
    Private ReadOnly query As QueryBase
    Private ReadOnly rets As List(Of XElement)
    Private ReadOnly requestID As Integer

    Friend Sub New(q As QueryBase, found As List(Of XElement), id As Integer)
        query = q : rets = found : requestID = id
    End Sub

    ' 0 = OK, 1 = the query found nothing (no Detail then)
    Public ReadOnly Property StatusCode As Integer
        Get
            Return If(rets.Count = 0, 1, 0)
        End Get
    End Property

    Public ReadOnly Property Detail As Object
        Get
            Return If(rets.Count = 0, Nothing, query.Detail(rets))
        End Get
    End Property

    Friend Function ToXml() As XElement
        Return New XElement(query.RetName.Substring(0, query.RetName.Length - 3) & "QueryRs",
            New XAttribute("requestID", requestID), New XAttribute("statusCode", StatusCode),
            New XAttribute("statusSeverity", If(StatusCode = 0, "Info", "Warn")),
            New XAttribute("statusMessage", If(StatusCode = 0, "Status OK", "A query request did not find a matching object in QuickBooks")),
            rets)
    End Function
End Class
