' Stand-in for MetroFramework's MetroComboBox: a plain ComboBox.
Imports System.Windows.Forms

Namespace MetroFramework.Controls
    Public Class MetroComboBox
        Inherits ComboBox

        Public Property UseSelectable As Boolean
    End Class
End Namespace
