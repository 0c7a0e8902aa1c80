' Stand-in for the Chart control of System.Windows.Forms.DataVisualization.Charting (Mono ships
' that library without its collections): titles, chart areas and series are kept; DataBind reads
' each series' points from the data source's rows; the chart is drawn plainly, as its title and
' one line per point.
Imports System.Collections.ObjectModel
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms

Namespace System.Windows.Forms.DataVisualization.Charting
    Public Class Chart
        Inherits Control

        Public ReadOnly Property Titles As New Collection(Of Title)
        Public ReadOnly Property ChartAreas As New Collection(Of ChartArea)
        Public ReadOnly Property Series As New Collection(Of Series)
        Public ReadOnly Property BorderSkin As New BorderSkin()
        Public Property DataSource As Object

        ' the rows of the data source (a DataTable, DataView or DataSet's first table) as points
        Public Sub DataBind()
            Dim table As DataTable = TryCast(DataSource, DataTable)
            If TypeOf DataSource Is DataView Then table = CType(DataSource, DataView).Table
            If TypeOf DataSource Is DataSet Then table = CType(DataSource, DataSet).Tables(0)
            For Each s In Series
                s.Points.Clear()
                If table Is Nothing Then Continue For
                For Each row As DataRow In table.Rows
                    s.Points.Add(New DataPoint(If(s.XValueMember = "", Nothing, row(s.XValueMember)), Convert.ToDouble(row(s.YValueMembers))))
                Next
            Next
            Invalidate()
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.Clear(BorderSkin.PageColor)
            Dim lines As New List(Of String)
            lines.AddRange(Titles.Select(Function(t) t.Text))
            For Each s In Series
                lines.AddRange(s.Points.Select(Function(p) Convert.ToString(p.XValue) & ": " & p.YValues(0).ToString()))
            Next
            e.Graphics.DrawString(String.Join(Environment.NewLine, lines), Font, Brushes.Gray, 4, 4)
        End Sub
    End Class

    Public Class Title
        Public Sub New(text As String)
            Me.Text = text
        End Sub

        Public Property Text As String
    End Class

    Public Class ChartArea
        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public Property Name As String
    End Class

    Public Class BorderSkin
        Public Property PageColor As Color = Color.White
    End Class

    Public Class Series
        Public Sub New(name As String)
            Me.Name = name
        End Sub

        Public Property Name As String
        Public Property ChartArea As String
        Public Property ChartType As SeriesChartType = SeriesChartType.Column
        Public Property Palette As ChartColorPalette
        Public Property XValueMember As String = ""
        Public Property YValueMembers As String = ""
        Public ReadOnly Property Points As New List(Of DataPoint)
    End Class

    Public Class DataPoint
        Public Sub New(xValue As Object, yValue As Double)
            Me.XValue = xValue
            YValues = {yValue}
        End Sub

        Public ReadOnly Property XValue As Object
        Public ReadOnly Property YValues As Double()
    End Class
End Namespace
