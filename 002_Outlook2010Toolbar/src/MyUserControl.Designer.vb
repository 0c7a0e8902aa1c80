Imports System.Windows.Forms

Partial Class MyUserControl
    Inherits System.Windows.Forms.UserControl

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ' Control declarations    
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PipelineView As System.Windows.Forms.ListView
    Friend WithEvents acctTypeImage As System.Windows.Forms.ColumnHeader
    Friend WithEvents noteTypeImage As System.Windows.Forms.ColumnHeader
    Friend WithEvents name As System.Windows.Forms.ColumnHeader
    Friend WithEvents activityDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents PanelImage As System.Windows.Forms.ImageList
    Friend WithEvents ToolBarButton1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ToolBarButton3 As System.Windows.Forms.ToolBarButton

End Class
