' Declares part of a Windows Forms settings form. It holds the form's controls, public fields for
' ADOX, ADODB and DAO database objects, and a Windows API import that writes values into INI-style
' profile files.
Imports ADOX
Imports ADODB
Imports Microsoft.Office.Tools.Ribbon
Imports System.Security
Imports Microsoft.Win32
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Data.OleDb
Imports MetroFramework
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient
Imports MadMilkman.Ini
Imports Microsoft.Office.Tools
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft
Imports Microsoft.VisualStudio.Tools.Applications
Imports VB = Microsoft.VisualBasic
Imports Access = Microsoft.Office.Interop.Access
Imports Microsoft.Office.Interop.Access.Dao
Imports System.Runtime.CompilerServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class SalesOutlookFolderSettings
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods with Handles clauses receive these controls' events.
    ''' </summary>
    Friend WithEvents SetDates As Button
    Friend WithEvents LoadCRM As CheckBox
    Friend WithEvents NetSuite As Button
    Friend WithEvents Label42 As Label
    Friend WithEvents Button6 As Button
    Friend WithEvents OneDrivePath As TextBox
    Friend WithEvents ProcessNotes As Button
    Friend WithEvents NetSuiteSetup As Button
    Friend WithEvents DisableWorkFlow As CheckBox
    Friend WithEvents PopOut As CheckBox
    Friend WithEvents Button1 As Button
    Friend WithEvents FIleAll As CheckBox
    Friend WithEvents PlannerTask As CheckBox

    Public ado_tbl As ADOX.Table
    ''' <summary>
    ''' Shared, so one DAO database reference is common to every instance of the form.
    ''' </summary>
    Public Shared db As Access.Dao.Database

    '''''''ADO OBJECT VARIABLE'''''''''
    Public tblLink As ADOX.Table
    Public prop As ADOX.Property
    Public col As ADOX.Column
    Public ado_rs As ADODB.Recordset
    Public ado_cnn As ADODB.Connection
    Public ado_rst As ADODB.Recordset
    Public folderchange As Boolean
    ''' <summary>
    ''' Shared like db, so the value is the same across all instances.
    ''' </summary>
    Public Shared whoami As String

    ''' <summary>
    ''' The Ansi modifier and the A alias pass each string as ANSI. It writes lpString under section
    ''' lpApplicationName and key lpKeyName in file lpFileName, returning nonzero on success.
    ''' </summary>
    Private Declare Ansi Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
End Class
