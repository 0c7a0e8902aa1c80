' Stand-in for Redemption's MAPITable over a folder's items (ExecSQL comes with ADODB).
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Outlook

Namespace Redemption

    <ComVisible(True), ProgId("Redemption.MAPITable")>
    Public Class MAPITable
        Private _items As _Items

        ' the rows: an Outlook or RDO Items collection, or a folder's items
        Public Property Item As Object
            Get
                Return _items
            End Get
            Set(value As Object)
                Dim v = MessageItem.Unwrap(value)
                _items = If(TypeOf v Is MAPIFolder, CType(v, MAPIFolder).Items, CType(v, _Items))
            End Set
        End Property

        Public ReadOnly Property RowCount As Integer
            Get
                Return If(_items Is Nothing, 0, _items.Count)
            End Get
        End Property
    End Class
End Namespace
