' Stand-in for MetroFramework's HtmlLabel (MetroFramework.Drawing.Html): a scrollable label that
' draws its text (plain, without HTML formatting).
Imports System.Windows.Forms

Namespace MetroFramework.Drawing.Html

    Public Class HtmlLabel
        Inherits Panel

        <System.ComponentModel.Browsable(True)>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, ForeColor, TextFormatFlags.WordBreak)
        End Sub
    End Class
End Namespace
