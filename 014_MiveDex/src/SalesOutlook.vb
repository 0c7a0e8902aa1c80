' Defines a ribbon tab for the Outlook Explorer window, with one group holding a drop-down, a
' Search button and an edit box labelled "AP". The parameterless constructor gets the ribbon
' factory from the add-in, and InitializeComponent uses it to build each control and attach it to
' the group and tab. Clicking Search opens Outlook's MAPI folder picker.
Imports Microsoft.Office.Tools.Ribbon

Public Class SalesOutlook
    Inherits RibbonBase

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        ' Runs the parameterless constructor first, so every control exists before the container
        ' takes ownership of this ribbon.
        MyClass.New()

        '
        ' Required for Windows.Forms Class Composition Designer support
        '
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Base disposal sits in Finally so it still runs if disposing the component list
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim dialogLauncher1 As Microsoft.Office.Tools.Ribbon.RibbonDialogLauncher = Me.Factory.CreateRibbonDialogLauncher
        Me.Tab1 = Me.Factory.CreateRibbonTab
        Me.Group1 = Me.Factory.CreateRibbonGroup
        Me.DropDown1 = Me.Factory.CreateRibbonDropDown
        Me.Search = Me.Factory.CreateRibbonButton
        Me.EditBox1 = Me.Factory.CreateRibbonEditBox
        Me.Tab1.SuspendLayout()
        Me.Group1.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.Groups.Add(Me.Group1)
        Me.Tab1.Label = "SalesOutlook"
        Me.Tab1.Name = "Tab1"
        Me.Tab1.Position = Me.Factory.RibbonPosition.BeforeOfficeId("1")
        '
        'Group1
        '
        Me.Group1.DialogLauncher = dialogLauncher1
        Me.Group1.Items.Add(Me.DropDown1)
        Me.Group1.Items.Add(Me.Search)
        Me.Group1.Items.Add(Me.EditBox1)
        Me.Group1.Name = "Group1"
        '
        'DropDown1
        '
        Me.DropDown1.Label = "DropDown1"
        Me.DropDown1.Name = "DropDown1"
        '
        'Search
        '
        Me.Search.Label = "Search"
        Me.Search.Name = "Search"
        '
        'EditBox1
        '
        Me.EditBox1.Label = "AP"
        Me.EditBox1.Name = "EditBox1"
        Me.EditBox1.Text = Nothing
        '
        'SalesOutlook
        '
        Me.Name = "SalesOutlook"
        Me.RibbonType = "Microsoft.Outlook.Explorer"
        Me.Tabs.Add(Me.Tab1)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.Group1.ResumeLayout(False)
        Me.Group1.PerformLayout()

    End Sub

    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents Group1 As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents DropDown1 As Microsoft.Office.Tools.Ribbon.RibbonDropDown
    ''' <summary>
    ''' WithEvents on these fields lets the Handles clauses below bind Search.Click and
    ''' EditBox1.TextChanged.
    ''' </summary>
    Friend WithEvents Search As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents EditBox1 As Microsoft.Office.Tools.Ribbon.RibbonEditBox

    Private Sub Ribbon1_Load(ByVal sender As Object, ByVal e As RibbonUIEventArgs) Handles MyBase.Load

    End Sub

    Private Sub Search_Click(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles Search.Click
        Dim app As Microsoft.Office.Interop.Outlook.Application = Globals.SalesOutlook_AddIn.Application
        Dim ns As Microsoft.Office.Interop.Outlook.NameSpace = app.GetNamespace("MAPI")
        ' PickFolder returns Nothing when the user cancels, so folder can be Nothing here.
        Dim folder As Microsoft.Office.Interop.Outlook.Folder = CType(ns.PickFolder(), Microsoft.Office.Interop.Outlook.Folder)
    End Sub

    Private Sub EditBox1_TextChanged(ByVal sender As Object, ByVal e As RibbonControlEventArgs) Handles EditBox1.TextChanged

    End Sub
End Class
