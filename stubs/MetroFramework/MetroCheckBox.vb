' Stand-in for MetroFramework's MetroCheckBox: a plain CheckBox.
Imports System.Windows.Forms

Namespace MetroFramework.Controls
    Public Class MetroCheckBox
        Inherits CheckBox

        Public Property UseSelectable As Boolean
    End Class
End Namespace
