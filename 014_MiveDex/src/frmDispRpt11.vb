Imports Microsoft.Office.Interop

Public Class frmDispRpt11
    ''' <summary>
    ''' No Handles clause, so it runs only when called or wired.
    ''' </summary>
    Public Sub frmDispRpt11_Load(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

End Class
