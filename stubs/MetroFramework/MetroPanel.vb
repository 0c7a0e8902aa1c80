' Stand-in for MetroFramework's MetroPanel: a Windows Forms panel; its scroll bar looks are kept, not drawn.
Namespace MetroFramework.Controls
    Public Class MetroPanel
        Inherits System.Windows.Forms.Panel

        Public Property HorizontalScrollbarBarColor As Boolean
        Public Property HorizontalScrollbarHighlightOnWheel As Boolean
        Public Property HorizontalScrollbarSize As Integer
        Public Property VerticalScrollbarBarColor As Boolean
        Public Property VerticalScrollbarHighlightOnWheel As Boolean
        Public Property VerticalScrollbarSize As Integer
    End Class
End Namespace
