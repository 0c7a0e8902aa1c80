' Stand-in for Outlook's master category list (Microsoft.Office.Interop.Outlook.Categories,
' Category): the categories added in this session, by name.
Namespace Microsoft.Office.Interop.Outlook
    Public Class Categories
        Implements IEnumerable
        Private ReadOnly _list As New List(Of Category)

        Public Function Add(Name As String, Optional Color As Object = Nothing, Optional ShortcutKey As Object = Nothing) As Category
            Dim c As New Category(Name)
            _list.Add(c)
            Return c
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Category
        Friend Sub New(name As String)
            Me.Name = name
        End Sub

        Public ReadOnly Property Name As String
    End Class
End Namespace
