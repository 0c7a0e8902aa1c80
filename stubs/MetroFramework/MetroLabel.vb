' Stand-in for MetroFramework's MetroLabel: a Windows Forms label.
Namespace MetroFramework.Controls
    Public Class MetroLabel
        Inherits System.Windows.Forms.Label

        Public Property FontSize As MetroLabelSize
        Public Property FontWeight As MetroLabelWeight
    End Class
End Namespace
