' Declares the controls and fields of a MetroFramework form that keeps references to an Outlook
' application, folder and items, and disposes the form's component container when the form is
' released. Marking each control field WithEvents lets methods of this class handle that control's
' events through Handles clauses. The login, password and role strings are private, so only this
' class can read them.
Imports MetroFramework.Forms
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class Main
    Inherits MetroForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MyID As MetroFramework.Controls.MetroLabel
    Friend WithEvents NSID As MetroFramework.Controls.MetroLabel
    Friend WithEvents AccountID As MetroFramework.Controls.MetroLabel
    Friend WithEvents ItemType As MetroFramework.Controls.MetroLabel
    Friend WithEvents SubSidiary As MetroFramework.Controls.MetroLabel
    Friend WithEvents MetroPanel1 As MetroFramework.Controls.MetroPanel
    Friend WithEvents SalesOutlookNetSuiteTaskBar As NotifyIcon
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread, so its handlers can update these
    ''' controls directly without marshalling.
    ''' </summary>
    Friend WithEvents CheckNewItemsTimer As System.Windows.Forms.Timer
    Friend WithEvents Addme As MetroFramework.Controls.MetroLink
    Friend WithEvents CheckChangedItemsTimer As System.Windows.Forms.Timer
    Friend WithEvents MetroLabel3 As MetroFramework.Controls.MetroLabel
    Friend WithEvents NSPassword As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MetroLabel2 As MetroFramework.Controls.MetroLabel
    Friend WithEvents NSLogin As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MetroLabel1 As MetroFramework.Controls.MetroLabel
    Friend WithEvents NSCompany As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MetroButton1 As MetroFramework.Controls.MetroButton
    Friend WithEvents MainOffice As MetroFramework.Controls.MetroLabel
    Friend WithEvents MetroLabel4 As MetroFramework.Controls.MetroLabel
    Friend WithEvents MetroLabel5 As MetroFramework.Controls.MetroLabel
    Friend WithEvents RoleID As MetroFramework.Controls.MetroTextBox
    Friend WithEvents MetroLabel6 As MetroFramework.Controls.MetroLabel
    Friend WithEvents ApplicationID As MetroFramework.Controls.MetroTextBox
    Friend WithEvents SynNow As MetroFramework.Controls.MetroLink
    Friend WithEvents ProcessText As MetroFramework.Controls.MetroLabel
    Friend WithEvents MetroButton2 As MetroFramework.Controls.MetroButton

    Public myParam() As Object
    ''' <summary>
    ''' Outlook.Application is a COM object, and this field keeps it referenced for as long as the
    ''' form holds it.
    ''' </summary>
    Public Olapp As Outlook.Application
    Public folderID As String
    Public StoreID As String
    Public Hostfolder As Outlook.Folder
    Public MyItem As Outlook.PostItem
    Public myContact As Outlook.ContactItem
    ''' <summary>
    ''' A RegistryKey keeps an open registry handle until it is closed or disposed.
    ''' </summary>
    Dim Masterkey As RegistryKey
    Private WhoAmI As String
    Private MyNSCompany As String
    Private MyNSLogin As String
    Private MyNSPassword As String
    Private MyNSOffice As String
    Private NSRoleID As String
    ' set while a sync runs, so that a timer tick or Sync Now meanwhile does not start another
    Private Syncing As Boolean

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure MyBase.Dispose still runs when disposing the container
        ' throws, so the form's own resources are released either way.
        Try
            ' components stays Nothing when no designer component needed it. The disposing flag is
            ' False when the call comes from a finalizer, and in that case managed objects must
            ' not be touched.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
