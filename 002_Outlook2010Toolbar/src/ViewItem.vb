''' <summary>
''' Form whose Button1_Click hides it instead of closing, keeping the instance.
''' </summary>
Public Class ViewItem

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Me.Hide()

    End Sub

End Class
