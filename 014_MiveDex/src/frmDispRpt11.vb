Imports Microsoft.Office.Interop

Public Class frmDispRpt11
    ''' <summary>
    ''' Runs when the form's Load event fires, and takes no action there.
    ''' </summary>
    Public Sub frmDispRpt11_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

End Class
