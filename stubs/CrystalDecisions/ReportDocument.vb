' Stand-in for the Crystal Reports engine (CrystalDecisions.CrystalReports.Engine.ReportDocument and
' CrystalDecisions.Shared export options): a report is the .rpt file it was loaded from with the
' parameter values it was given; exporting writes a small text file that names the report, the
' format and the parameters, not a rendered document.
Imports System.IO

Namespace CrystalDecisions.Shared

    Public Enum ExportFormatType
        NoFormat = 0
        CrystalReport = 1
        RichText = 2
        WordForWindows = 3
        Excel = 4
        PortableDocFormat = 5
        HTML32 = 6
        HTML40 = 7
        ExcelRecord = 8
        Text = 9
        CharacterSeparatedValues = 10
        TabSeperatedText = 11
        EditableRTF = 12
    End Enum

    Public Enum ExportDestinationType
        NoDestination = 0
        DiskFile = 1
        ExchangeFolder = 2
        MicrosoftMail = 3
    End Enum

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String
    End Class

    Public Class EditableRTFExportFormatOptions
    End Class

    Public Class PdfRtfWordFormatOptions
    End Class

    ' the parameter fields a report is given before it is run
    Public Class ParameterFields
        Inherits System.Collections.ArrayList
    End Class

    Public Class ExportOptions
        Public Property ExportDestinationType As ExportDestinationType
        Public Property ExportFormatType As ExportFormatType
        Public Property FormatOptions As Object
        Public Property DestinationOptions As Object
    End Class
End Namespace

Namespace CrystalDecisions.CrystalReports.Engine

    Public Class SummaryInfo
        Public Property ReportSubject As String = ""
    End Class

    Public Class ReportDocument
        Private ReadOnly _parameters As New Dictionary(Of String, Object)

        Public ReadOnly Property FileName As String = ""
        Public ReadOnly Property ExportOptions As New CrystalDecisions.Shared.ExportOptions()
        Public ReadOnly Property SummaryInfo As New SummaryInfo()
        Public ReadOnly Property ParameterFields As New CrystalDecisions.Shared.ParameterFields()

        Public ReadOnly Property Name As String
            Get
                Return Path.GetFileNameWithoutExtension(FileName)
            End Get
        End Property

        Public Sub Load(filename As String)
            If Not File.Exists(filename) Then Throw New FileNotFoundException("Load report failed.", filename)
            _FileName = filename
        End Sub

        Public Sub SetParameterValue(name As String, val As Object)
            _parameters(name) = val
        End Sub

        ' to the disk file named in ExportOptions.DestinationOptions
        Public Sub Export()
            ExportToDisk(ExportOptions.ExportFormatType, CType(ExportOptions.DestinationOptions, CrystalDecisions.Shared.DiskFileDestinationOptions).DiskFileName)
        End Sub

        Public Sub ExportToDisk(formatType As CrystalDecisions.Shared.ExportFormatType, diskFileName As String)
            If FileName = "" Then Throw New InvalidOperationException("The report has not been loaded.")
            Using w As New StreamWriter(diskFileName)
                w.WriteLine("Report: " & Me.FileName)
                w.WriteLine("Format: " & formatType.ToString())
                For Each p In _parameters
                    w.WriteLine(p.Key & " = " & Convert.ToString(p.Value))
                Next
            End Using
        End Sub

        Public Overrides Function ToString() As String
            Return FileName
        End Function
    End Class
End Namespace
