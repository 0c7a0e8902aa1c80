' Stand-in for the QBFC query requests (customer, invoice, sales receipt and sales order queries
' with the filters the parts set). Each picks its records from the company file of the session.
Imports System.Xml.Linq

' a value set on a request, or read from a returned record (IQBStringType, IQBIDType,
' IQBAmountType, IQBQuanType, IQBPriceType, IQBBoolType and the IQBEN…Type enumerations)
Public Class QBValue(Of T)
    Friend Value As T
    Friend IsSet As Boolean

    Public Sub SetValue(val As T)
        Value = val
        IsSet = True
    End Sub

    Public Function GetValue() As T
        Return Value
    End Function
End Class

Public Class IQBDateTimeType
    Friend Value As Date
    Friend IsSet As Boolean

    Public Sub SetValue(val As Date, asDateOnly As Boolean)
        Value = If(asDateOnly, val.Date, val)
        IsSet = True
    End Sub
End Class

Public Class IBSTRList
    Friend ReadOnly Items As New List(Of String)

    Public Sub Add(val As String)
        Items.Add(val)
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return Items.Count
        End Get
    End Property
End Class

Public MustInherit Class QueryBase
    Friend MustOverride ReadOnly Property RetName As String
    Friend MustOverride Function Keep(record As XElement) As Boolean
    Friend MustOverride Function Shape(record As XElement) As XElement

    ' the typed IResponse.Detail; the parts read it of invoice queries only
    Friend Overridable Function Detail(records As List(Of XElement)) As Object
        Return Nothing
    End Function

    Friend Function Answer(company As XElement) As List(Of XElement)
        Return company.Elements(RetName).Where(Function(r) Keep(r)).Select(Function(r) Shape(r)).ToList()
    End Function

    Friend Shared Function Text(record As XElement, name As String) As String
        Return If(record?.Element(name)?.Value, "")
    End Function

    ' QuickBooks compares names and numbers without regard to case
    Friend Shared Function Matches(value As String, pattern As String, criterion As ENMatchCriterion) As Boolean
        Dim v = value.ToLowerInvariant(), p = pattern.ToLowerInvariant()
        Select Case criterion
            Case ENMatchCriterion.mcStartsWith : Return v.StartsWith(p)
            Case ENMatchCriterion.mcEndsWith : Return v.EndsWith(p)
            Case Else : Return v.Contains(p)
        End Select
    End Function
End Class

Public Class ICustomerQuery
    Inherits QueryBase
    Public ReadOnly Property ORCustomerListQuery As New IORCustomerListQuery
    Public ReadOnly Property IncludeRetElementList As New IBSTRList

    Friend Overrides ReadOnly Property RetName As String
        Get
            Return "CustomerRet"
        End Get
    End Property

    Friend Overrides Function Keep(record As XElement) As Boolean
        Dim f = ORCustomerListQuery.CustomerListFilter
        Dim active = Not String.Equals(Text(record, "IsActive"), "false", StringComparison.OrdinalIgnoreCase)
        If f.ActiveStatus.Value = ENActiveStatus.asActiveOnly AndAlso Not active Then Return False
        If f.ActiveStatus.Value = ENActiveStatus.asInactiveOnly AndAlso active Then Return False
        Dim name = f.ORNameFilter.NameFilter
        Return Not name.Name.IsSet OrElse Matches(Text(record, "FullName"), name.Name.Value, name.MatchCriterion.Value)
    End Function

    ' only the elements asked for, when a list is given
    Friend Overrides Function Shape(record As XElement) As XElement
        Dim wanted = IncludeRetElementList.Items
        Return New XElement(record.Name, record.Elements().Where(Function(e) wanted.Count = 0 OrElse wanted.Contains(e.Name.LocalName)))
    End Function
End Class

Public Class IORCustomerListQuery
    Public ReadOnly Property CustomerListFilter As New ICustomerListFilter
End Class

Public Class ICustomerListFilter
    Public ReadOnly Property ActiveStatus As New QBValue(Of ENActiveStatus)
    Public ReadOnly Property ORNameFilter As New IORNameFilter
End Class

Public Class IORNameFilter
    Public ReadOnly Property NameFilter As New INameFilter
End Class

Public Class INameFilter
    Public ReadOnly Property Name As New QBValue(Of String)
    Public ReadOnly Property MatchCriterion As New QBValue(Of ENMatchCriterion)
End Class

' a transaction query: records of one kind picked by its filter, lines only when asked for
Public MustInherit Class TxnQueryBase
    Inherits QueryBase
    Public ReadOnly Property IncludeLineItems As New QBValue(Of Boolean)
    Friend MustOverride ReadOnly Property Filter As ITxnFilter

    Friend Overrides Function Keep(record As XElement) As Boolean
        Return Filter.Keeps(record)
    End Function

    Friend Overrides Function Shape(record As XElement) As XElement
        Return New XElement(record.Name, record.Elements().Where(Function(e) IncludeLineItems.Value OrElse Not (e.Name.LocalName.EndsWith("LineRet") OrElse e.Name.LocalName.EndsWith("LineGroupRet"))))
    End Function
End Class

Public Class IInvoiceQuery
    Inherits TxnQueryBase
    Public ReadOnly Property ORInvoiceQuery As New IORInvoiceQuery
    Public ReadOnly Property OwnerIDList As New IBSTRList

    Friend Overrides ReadOnly Property RetName As String
        Get
            Return "InvoiceRet"
        End Get
    End Property

    Friend Overrides ReadOnly Property Filter As ITxnFilter
        Get
            Return ORInvoiceQuery.InvoiceFilter
        End Get
    End Property

    ' a TxnID list, when given, picks the invoices in place of the filter
    Friend Overrides Function Keep(record As XElement) As Boolean
        Dim ids = ORInvoiceQuery.TxnIDList.Items
        If ids.Count > 0 Then Return ids.Contains(Text(record, "TxnID"))
        Return MyBase.Keep(record)
    End Function

    Friend Overrides Function Detail(records As List(Of XElement)) As Object
        Return New IInvoiceRetList(records)
    End Function
End Class

Public Class IORInvoiceQuery
    Public ReadOnly Property TxnIDList As New IBSTRList
    Public ReadOnly Property InvoiceFilter As New ITxnFilter
End Class

Public Class ISalesReceiptQuery
    Inherits TxnQueryBase
    Public ReadOnly Property ORTxnQuery As New IORTxnQuery

    Friend Overrides ReadOnly Property RetName As String
        Get
            Return "SalesReceiptRet"
        End Get
    End Property

    Friend Overrides ReadOnly Property Filter As ITxnFilter
        Get
            Return ORTxnQuery.TxnFilter
        End Get
    End Property
End Class

Public Class IORTxnQuery
    Public ReadOnly Property TxnFilter As New ITxnFilter
End Class

Public Class ISalesOrderQuery
    Inherits TxnQueryBase
    Public ReadOnly Property ORTxnNoAccountQuery As New IORTxnNoAccountQuery

    Friend Overrides ReadOnly Property RetName As String
        Get
            Return "SalesOrderRet"
        End Get
    End Property

    Friend Overrides ReadOnly Property Filter As ITxnFilter
        Get
            Return ORTxnNoAccountQuery.TxnFilterNoAccount
        End Get
    End Property
End Class

Public Class IORTxnNoAccountQuery
    Public ReadOnly Property TxnFilterNoAccount As New ITxnFilter
End Class

' stands for IInvoiceFilter, ITxnFilter and ITxnFilterNoAccount, which share these filters
Public Class ITxnFilter
    Public ReadOnly Property EntityFilter As New IEntityFilter
    Public ReadOnly Property ORRefNumberFilter As New IORRefNumberFilter
    Public ReadOnly Property ORDateRangeFilter As New IORDateRangeFilter

    Friend Function Keeps(record As XElement) As Boolean
        Dim names = EntityFilter.OREntityFilter.FullNameList.Items
        If names.Count > 0 AndAlso Not names.Contains(QueryBase.Text(record.Element("CustomerRef"), "FullName"), StringComparer.OrdinalIgnoreCase) Then Return False
        Dim ref = ORRefNumberFilter.RefNumberFilter
        If ref.RefNumber.IsSet AndAlso Not QueryBase.Matches(QueryBase.Text(record, "RefNumber"), ref.RefNumber.Value, ref.MatchCriterion.Value) Then Return False
        Dim from = ORDateRangeFilter.ModifiedDateRangeFilter.FromModifiedDate
        Dim modified As Date
        If from.IsSet AndAlso Not (Date.TryParse(QueryBase.Text(record, "TimeModified"), modified) AndAlso modified >= from.Value) Then Return False
        Return True
    End Function
End Class

Public Class IEntityFilter
    Public ReadOnly Property OREntityFilter As New IOREntityFilter
End Class

Public Class IOREntityFilter
    Public ReadOnly Property FullNameList As New IBSTRList
End Class

Public Class IORRefNumberFilter
    Public ReadOnly Property RefNumberFilter As New IRefNumberFilter
End Class

Public Class IRefNumberFilter
    Public ReadOnly Property RefNumber As New QBValue(Of String)
    Public ReadOnly Property MatchCriterion As New QBValue(Of ENMatchCriterion)
End Class

Public Class IORDateRangeFilter
    Public ReadOnly Property ModifiedDateRangeFilter As New IModifiedDateRangeFilter
End Class

Public Class IModifiedDateRangeFilter
    Public ReadOnly Property FromModifiedDate As New IQBDateTimeType
End Class
