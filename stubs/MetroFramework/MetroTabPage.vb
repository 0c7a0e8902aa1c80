' Stand-in for MetroFramework's MetroTabPage: a plain TabPage.
Imports System.Windows.Forms

Namespace MetroFramework.Controls
    Public Class MetroTabPage
        Inherits TabPage
    End Class
End Namespace
