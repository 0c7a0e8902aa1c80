' Stand-in for Outlook's Select Names dialog (Microsoft.Office.Interop.Outlook.SelectNamesDialog):
' plain. Display shows an empty modal window titled Select Names; closing it cancels.
Imports System.Windows.Forms

Namespace Microsoft.Office.Interop.Outlook
    Public Class SelectNamesDialog
        Public Function Display() As Boolean
            Using f As New Form With {.Text = "Select Names"}
                Return f.ShowDialog() = DialogResult.OK
            End Using
        End Function
    End Class
End Namespace
