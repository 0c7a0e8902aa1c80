' Stand-in for MetroFramework's MetroGrid: a Windows Forms DataGridView.
Namespace MetroFramework.Controls
    Public Class MetroGrid
        Inherits System.Windows.Forms.DataGridView
    End Class
End Namespace
