' Stand-in for MetroFramework's MetroLabel: a plain Label.
Imports System.Windows.Forms

Namespace MetroFramework.Controls
    Public Class MetroLabel
        Inherits Label
    End Class
End Namespace
