' Stand-in for the Crystal Reports viewer (CrystalDecisions.Windows.Forms.CrystalReportViewer), a
' renderer: plain. It shows which report it holds (a .rpt path or a loaded ReportDocument) and
' renders nothing of it.
Namespace CrystalDecisions.Windows.Forms

    Public Enum ToolPanelViewType
        None = 0
        GroupTree = 1
        ParameterPanel = 2
    End Enum

    Public Class CrystalReportViewer
        Inherits System.Windows.Forms.Label

        Private _source As Object

        Public Property ActiveViewIndex As Integer
        Public Property ShowLogo As Boolean = True
        Public Property ToolPanelView As ToolPanelViewType

        ' a report file path, or a CrystalReports.Engine.ReportDocument
        Public Property ReportSource As Object
            Get
                Return _source
            End Get
            Set(value As Object)
                _source = value
                Text = "Report: " & Convert.ToString(value)
            End Set
        End Property
    End Class
End Namespace
