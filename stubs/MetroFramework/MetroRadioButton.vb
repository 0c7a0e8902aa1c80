' Stand-in for MetroFramework's MetroRadioButton: a Windows Forms radio button.
Namespace MetroFramework.Controls
    Public Class MetroRadioButton
        Inherits System.Windows.Forms.RadioButton

        Public Property UseSelectable As Boolean
    End Class
End Namespace
