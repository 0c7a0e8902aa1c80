' Stand-in for the NetSuite SuiteTalk records that the NSClient library hands back
' (NSClient.com.netsuite.webservices): each record carries its internalId and the row of the
' local NetSuite file it was read from.
Namespace NSClient.com.netsuite.webservices

    Public MustInherit Class Record
        Public Property internalId As String
        Friend Row As DataRow

        Friend Sub Load(r As DataRow)
            Row = r
            internalId = NSClient.NSData.Id(r)
        End Sub
    End Class

    Public Class RecordRef
        Public Property internalId As String
        Public Property name As String
    End Class

    Public Class Customer
        Inherits Record
    End Class

    Public Class Contact
        Inherits Record
    End Class

    Public Class Subsidiary
        Inherits Record
    End Class

    Public Class Task
        Inherits Record
    End Class

    Public Class CalendarEvent
        Inherits Record
    End Class

    Public Class Employee
        Inherits Record
        Public Property subsidiary As RecordRef
    End Class

    ' the transactions: date, total and status as NetSuite gives them
    Public MustInherit Class Transaction
        Inherits Record
        Public Property tranDate As Date
        Public Property total As Double
        Public Property status As String
    End Class

    Public Class SalesOrder
        Inherits Transaction
    End Class

    Public Class Invoice
        Inherits Transaction
    End Class

    Public Class CashSale
        Inherits Transaction
    End Class

    Public Class Estimate
        Inherits Transaction
    End Class

    Public Class SearchResult
        Public Property totalRecords As Integer
        Public Property recordList As Record()
    End Class

    Public Class ReadResponse
        Public Property record As Record
    End Class
End Namespace
