' Stand-in for MetroFramework's MetroTabControl: a plain TabControl.
Imports System.Windows.Forms

Namespace MetroFramework.Controls
    Public Class MetroTabControl
        Inherits TabControl
    End Class
End Namespace
