' Loads and saves sync preferences in QBSettings.ini under the user's APPDATA folder through the
' Windows profile-string functions. When the file exists, the constructor copies the stored values
' into the checkboxes and the opportunity-type choice. Button4 writes every setting back and
' closes, while Button1 closes without writing. Values round-trip as Boolean text, so a "True"
' written by ToString is read back by CBool.
Imports System.Text 'StringBuilder
Imports System.Runtime.InteropServices 'DllImport

Public Class Settings
    ''' <summary>
    ''' The trailing backslash lets the file name be appended directly.
    ''' </summary>
    Private SpecialFolderPath As String = Environment.GetEnvironmentVariable("APPDATA") & "\SalesOutlook\"
    Private QBSettings As String = SpecialFolderPath & "QBSettings.ini"
    Private SyncInvoice As String

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Shared Function GetPrivateProfileString(
                            ByVal lpAppName As String,
                            ByVal lpKeyName As String,
                            ByVal lpDefault As String,
                            ByVal lpReturnedString As StringBuilder,
                            ByVal nSize As Integer,
                            ByVal lpFileName As String) As Integer
    End Function

    <DllImport("kernel32.dll", SetLastError:=True)>
    Private Shared Function WritePrivateProfileString(
                            ByVal lpAppName As String,
                            ByVal lpKeyName As String,
                            ByVal lpString As String,
                            ByVal lpFileName As String) As Boolean
    End Function
    ''' <summary>
    ''' Shared, so it reads without a Settings instance, and each call opens the file by name.
    ''' </summary>
    Overloads Shared Function ReadINI(
                         ByVal File As String,
                         ByVal Section As String,
                         ByVal Key As String) As String

        ' The 500-character buffer limits the returned value, so longer stored values come back
        ' truncated.
        Dim sb As New StringBuilder(500)

        GetPrivateProfileString(Section, Key, "", sb, sb.Capacity, File)

        Return sb.ToString()

    End Function
    Overloads Shared Sub WriteINI(
                         ByVal File As String,
                         ByVal Section As String,
                         ByVal Key As String,
                         ByVal Value As String)

        WritePrivateProfileString(Section, Key, Value, File)

    End Sub
    Public Sub New()
        ' A missing key yields the empty default, which CBool cannot convert. Resume Next then
        ' skips that assignment, and the checkbox keeps its designer state.
        On Error Resume Next
        InitializeComponent()

        If IO.File.Exists(QBSettings) = True Then

            aSalesOrder.Checked = CBool(ReadINI(QBSettings, "SyncItems", "SalesOrder"))
            aInvoice.Checked = CBool(ReadINI(QBSettings, "SyncItems", "Invoice"))
            aEstimate.Checked = CBool(ReadINI(QBSettings, "SyncItems", "Estimate"))
            aSalesReceipt.Checked = CBool(ReadINI(QBSettings, "SyncItems", "SalesReceipt"))
            RemoveAddr1.Checked = CBool(ReadINI(QBSettings, "AddressLine1", "Remove"))

            ' With no Case Else, a missing or unrecognised type leaves the three choices as
            ' designed.
            Select Case ReadINI(QBSettings, "CreateOpp", "Type")
                Case "SalesOrder"
                    SalesOrder.Checked = True
                    Invoice.Checked = False
                    Estimate.Checked = False
                Case "Invoice"
                    SalesOrder.Checked = False
                    Invoice.Checked = True
                    Estimate.Checked = False
                Case "Estimate"
                    SalesOrder.Checked = False
                    Invoice.Checked = False
                    Estimate.Checked = True
            End Select

        End If
    End Sub
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        WriteINI(QBSettings, "SyncItems", "SalesOrder", aSalesOrder.Checked.ToString)
        WriteINI(QBSettings, "SyncItems", "Invoice", aInvoice.Checked.ToString)
        WriteINI(QBSettings, "SyncItems", "Estimate", aEstimate.Checked.ToString)
        WriteINI(QBSettings, "SyncItems", "SalesReceipt", aSalesReceipt.Checked.ToString)
        WriteINI(QBSettings, "AddressLine1", "Remove", RemoveAddr1.Checked.ToString)
        ' These checks are independent, so if several are ticked the last write wins, with
        ' Estimate over Invoice over SalesOrder. If none is ticked, the stored Type stays
        ' unchanged.
        If SalesOrder.Checked = True Then
            WriteINI(QBSettings, "CreateOpp", "Type", "SalesOrder")
        End If
        If Invoice.Checked = True Then
            WriteINI(QBSettings, "CreateOpp", "Type", "Invoice")

        End If
        If Estimate.Checked = True Then
            WriteINI(QBSettings, "CreateOpp", "Type", "Estimate")

        End If
        ' Closing ends the ShowDialog call in Form1, whose Using block then disposes this form.
        Me.Hide()
        Me.Close()

    End Sub
    ''' <summary>
    ''' Leaves the INI file untouched and discards any edits.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.Hide()
        Me.Close()

    End Sub
End Class
