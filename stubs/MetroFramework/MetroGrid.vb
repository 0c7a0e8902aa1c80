' Stand-in for MetroFramework's MetroGrid: a plain DataGridView.
Imports System.Windows.Forms

Namespace MetroFramework.Controls
    Public Class MetroGrid
        Inherits DataGridView
    End Class
End Namespace
