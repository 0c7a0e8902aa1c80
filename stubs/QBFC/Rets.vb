' Stand-in for the typed QBFC records of an invoice query's response (IInvoiceRet and its line
' list), read from the returned qbXML records.
Imports System.Globalization
Imports System.Xml.Linq

Public Class IInvoiceRetList
    Private ReadOnly items As List(Of XElement)

    Friend Sub New(records As List(Of XElement))
        items = records
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return items.Count
        End Get
    End Property

    Public Function GetAt(index As Integer) As IInvoiceRet
        Return New IInvoiceRet(items(index))
    End Function
End Class

Public Class IInvoiceRet
    Public ReadOnly Property ORInvoiceLineRetList As IORInvoiceLineRetList

    Friend Sub New(record As XElement)
        ORInvoiceLineRetList = New IORInvoiceLineRetList(record.Elements().Where(Function(e) e.Name.LocalName = "InvoiceLineRet" OrElse e.Name.LocalName = "InvoiceLineGroupRet").ToList())
    End Sub

    Friend Shared Function Str(record As XElement, name As String) As QBValue(Of String)
        Dim e = record.Element(name)
        Return If(e Is Nothing, Nothing, New QBValue(Of String) With {.Value = e.Value, .IsSet = True})
    End Function

    Friend Shared Function Num(record As XElement, name As String) As QBValue(Of Double)
        Dim e = record.Element(name)
        Return If(e Is Nothing, Nothing, New QBValue(Of Double) With {.Value = Double.Parse(e.Value, CultureInfo.InvariantCulture), .IsSet = True})
    End Function

    Friend Shared Function Ref(record As XElement, name As String) As IQBBaseRef
        Dim e = record.Element(name)
        Return If(e Is Nothing, Nothing, New IQBBaseRef(e))
    End Function
End Class

Public Class IORInvoiceLineRetList
    Private ReadOnly items As List(Of XElement)

    Friend Sub New(lines As List(Of XElement))
        items = lines
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return items.Count
        End Get
    End Property

    Public Function GetAt(index As Integer) As IORInvoiceLineRet
        Return New IORInvoiceLineRet(items(index))
    End Function
End Class

Public Class IORInvoiceLineRet
    Public ReadOnly Property ortype As ENORInvoiceLineRet
    Public ReadOnly Property InvoiceLineRet As IInvoiceLineRet
    Public ReadOnly Property InvoiceLineGroupRet As IInvoiceLineGroupRet

    Friend Sub New(line As XElement)
        If line.Name.LocalName = "InvoiceLineGroupRet" Then
            ortype = ENORInvoiceLineRet.orilrInvoiceLineGroupRet
            InvoiceLineGroupRet = New IInvoiceLineGroupRet(line)
        Else
            InvoiceLineRet = New IInvoiceLineRet(line)
        End If
    End Sub
End Class

Public Class IInvoiceLineRet
    Public ReadOnly Property TxnLineID As QBValue(Of String)
    Public ReadOnly Property ItemRef As IQBBaseRef
    Public ReadOnly Property Desc As QBValue(Of String)
    Public ReadOnly Property Quantity As QBValue(Of Double)
    Public ReadOnly Property ORRate As IORRate
    Public ReadOnly Property Amount As QBValue(Of Double)
    Public ReadOnly Property SalesTaxCodeRef As IQBBaseRef

    Friend Sub New(line As XElement)
        TxnLineID = IInvoiceRet.Str(line, "TxnLineID")
        ItemRef = IInvoiceRet.Ref(line, "ItemRef")
        Desc = IInvoiceRet.Str(line, "Desc")
        Quantity = IInvoiceRet.Num(line, "Quantity")
        If line.Element("Rate") IsNot Nothing Then ORRate = New IORRate(line)
        Amount = IInvoiceRet.Num(line, "Amount")
        SalesTaxCodeRef = IInvoiceRet.Ref(line, "SalesTaxCodeRef")
    End Sub
End Class

Public Class IInvoiceLineGroupRet
    Public ReadOnly Property TxnLineID As QBValue(Of String)
    Public ReadOnly Property ItemGroupRef As IQBBaseRef
    Public ReadOnly Property InvoiceLineRetList As IInvoiceLineRetList

    Friend Sub New(group As XElement)
        TxnLineID = IInvoiceRet.Str(group, "TxnLineID")
        ItemGroupRef = IInvoiceRet.Ref(group, "ItemGroupRef")
        InvoiceLineRetList = New IInvoiceLineRetList(group.Elements("InvoiceLineRet").Select(Function(e) New IInvoiceLineRet(e)).ToList())
    End Sub
End Class

Public Class IInvoiceLineRetList
    Private ReadOnly items As List(Of IInvoiceLineRet)

    Friend Sub New(lines As List(Of IInvoiceLineRet))
        items = lines
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return items.Count
        End Get
    End Property

    Public Function GetAt(index As Integer) As IInvoiceLineRet
        Return items(index)
    End Function
End Class

Public Class IQBBaseRef
    Public ReadOnly Property ListID As QBValue(Of String)
    Public ReadOnly Property FullName As QBValue(Of String)

    Friend Sub New(ref As XElement)
        ListID = IInvoiceRet.Str(ref, "ListID")
        FullName = IInvoiceRet.Str(ref, "FullName")
    End Sub
End Class

Public Class IORRate
    Public ReadOnly Property Rate As QBValue(Of Double)

    Friend Sub New(line As XElement)
        Rate = IInvoiceRet.Num(line, "Rate")
    End Sub
End Class
