' Stand-in for MetroFramework's MetroButton: a Windows Forms button.
Namespace MetroFramework.Controls
    Public Class MetroButton
        Inherits System.Windows.Forms.Button

        Public Property UseSelectable As Boolean
    End Class
End Namespace
