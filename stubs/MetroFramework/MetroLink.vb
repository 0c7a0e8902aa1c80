' Stand-in for MetroFramework's MetroLink: a Windows Forms button shown as a link.
Namespace MetroFramework.Controls
    Public Class MetroLink
        Inherits System.Windows.Forms.Button

        Public Property FontSize As MetroLinkSize
        Public Property UseSelectable As Boolean
        Public Property FontWeight As MetroLinkWeight
        Public Property ImageSize As Integer
        Public Property Theme As MetroThemeStyle
    End Class
End Namespace
