' Stand-in for the Visual Studio Tools for Office Word types (Microsoft.Office.Tools.Word) an
' add-in uses: the save event signature.
Namespace Microsoft.Office.Tools.Word

    Public Delegate Sub SaveEventHandler(sender As Object, e As SaveEventArgs)

    Public Class SaveEventArgs
        Inherits System.ComponentModel.CancelEventArgs

        Public Sub New(showSaveAsDialog As Boolean, cancel As Boolean)
            MyBase.New(cancel)
            Me.ShowSaveAsDialog = showSaveAsDialog
        End Sub

        Public Property ShowSaveAsDialog As Boolean
    End Class
End Namespace
