' Stand-in for ADO's Recordset (continued): the cursor settings a caller sets before Open, and
' paging over the rows read.
Partial Public Class Recordset
    Public Property CursorLocation As Integer = 2
    Public Property CursorType As CursorTypeEnum = CursorTypeEnum.adOpenForwardOnly
    Public Property LockType As LockTypeEnum = LockTypeEnum.adLockReadOnly
    Public Property CacheSize As Integer = 1
    Public Property Source As String = ""
    Public Property ActiveConnection As Object
    Public Property Index As String = ""
    Public Property PageSize As Integer = 10

    Public ReadOnly Property PageCount As Integer
        Get
            Return CInt(Math.Ceiling(Rows.Count / PageSize))
        End Get
    End Property

    Public Sub MoveLast()
        Save()
        If Rows.Count = 0 Then Throw New Runtime.InteropServices.COMException("Either BOF or EOF is True, or the current record has been deleted.", &H800A0BCD)
        pos = Rows.Count - 1 : afterDelete = False
    End Sub
End Class
