' Supplies the add-in's Office ribbon definition. Office calls GetCustomUI through
' IRibbonExtensibility, which returns the text of the embedded resource MiveDex.Ribbon.xml.
' Ribbon_Load then keeps the ribbon object in currentRibbon.
Imports ADODB
Imports System.Reflection
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports ADOX

''' <summary>
''' COM visibility lets Office call the IRibbonExtensibility members on this .NET class.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Class Ribbon
    Implements Microsoft.Office.Core.IRibbonExtensibility
    Public Shared db As Microsoft.Office.Interop.Access.Dao.Database
    Public ado_tbl As ADOX.Table
    Public tblLink As ADOX.Table
    Public prop As ADOX.Property
    Public col As ADOX.Column
    Public Shared cat As ADOX.Catalog = New ADOX.Catalog
    Public ado_rs As ADODB.Recordset
    Public ado_cnn As ADODB.Connection
    Public ado_rst As ADODB.Recordset
    Private currentRibbon As Microsoft.Office.Core.IRibbonUI

    Public Sub New()
    End Sub


    ''' <summary>
    ''' The ribbonID is ignored, so every ribbon requested gets the same XML.
    ''' </summary>
    Public Function GetCustomUI(ByVal ribbonID As String) As String Implements Microsoft.Office.Core.IRibbonExtensibility.GetCustomUI
        Return GetResourceText("MiveDex.Ribbon.xml")
    End Function

    Public Sub Ribbon_Load(ByVal ribbonUI As Microsoft.Office.Core.IRibbonUI)
        Me.currentRibbon = ribbonUI
    End Sub

    ''' <summary>
    ''' Compares manifest resource names ignoring case and returns the full text of the first match,
    ''' or Nothing when none matches.
    ''' </summary>
    Private Shared Function GetResourceText(ByVal resourceName As String) As String
        Dim asm As Assembly = Assembly.GetExecutingAssembly()
        Dim resourceNames() As String = asm.GetManifestResourceNames()
        For i As Integer = 0 To resourceNames.Length - 1
            If String.Compare(resourceName, resourceNames(i), StringComparison.OrdinalIgnoreCase) = 0 Then
                Using resourceReader As IO.StreamReader = New IO.StreamReader(asm.GetManifestResourceStream(resourceNames(i)))
                    If resourceReader IsNot Nothing Then
                        Return resourceReader.ReadToEnd()
                    End If
                End Using
            End If
        Next
        Return Nothing
    End Function


End Class
