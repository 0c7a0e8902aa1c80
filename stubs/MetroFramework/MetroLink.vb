' Stand-in for MetroFramework's MetroLink: a Windows Forms button shown as a link.
Namespace MetroFramework.Controls
    Public Class MetroLink
        Inherits System.Windows.Forms.Button

        Public Property FontSize As MetroLinkSize
        Public Property UseSelectable As Boolean
    End Class
End Namespace
