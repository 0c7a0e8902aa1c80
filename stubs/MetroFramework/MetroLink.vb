' Stand-in for MetroFramework's MetroLink: a flat button that looks like a link.
Imports System.Windows.Forms

Namespace MetroFramework.Controls
    Public Class MetroLink
        Inherits Button

        Public Sub New()
            FlatStyle = FlatStyle.Flat
            FlatAppearance.BorderSize = 0
        End Sub

        Public Property UseSelectable As Boolean
    End Class
End Namespace
