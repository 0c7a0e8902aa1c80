Partial Class Ribbon1
    Inherits Microsoft.Office.Tools.Ribbon.RibbonBase

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        If (container IsNot Nothing) Then
            container.Add(Me)
        End If

    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Public Sub New()
        MyBase.New(Globals.Factory.GetRibbonFactory())

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso (components IsNot Nothing) Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Tab1 = Me.Factory.CreateRibbonTab
        Me.SalesOutlook = Me.Factory.CreateRibbonGroup
        Me.QuickInfo = Me.Factory.CreateRibbonButton
        Me.Button1 = Me.Factory.CreateRibbonButton
        Me.Button2 = Me.Factory.CreateRibbonButton
        Me.Tab1.SuspendLayout()
        Me.SalesOutlook.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.ControlId.ControlIdType = Microsoft.Office.Tools.Ribbon.RibbonControlIdType.Office
        Me.Tab1.Groups.Add(Me.SalesOutlook)
        Me.Tab1.Label = "SalesOutlook"
        Me.Tab1.Name = "Tab1"
        '
        'SalesOutlook
        '
        Me.SalesOutlook.Items.Add(Me.QuickInfo)
        Me.SalesOutlook.Items.Add(Me.Button1)
        Me.SalesOutlook.Items.Add(Me.Button2)
        Me.SalesOutlook.Label = "SalesOutlook Utilities"
        Me.SalesOutlook.Name = "SalesOutlook"
        '
        'QuickInfo
        '
        Me.QuickInfo.Image = My.Resources.Resources.alert_info
        Me.QuickInfo.Label = "Add Document to SalesOutlook"
        Me.QuickInfo.Name = "QuickInfo"
        Me.QuickInfo.ShowImage = True
        '
        'Button1
        '
        Me.Button1.Image = My.Resources.Resources.MySite
        Me.Button1.Label = "SalesOutlook Insert Account"
        Me.Button1.Name = "Button1"
        Me.Button1.ShowImage = True
        '
        'Button2
        '
        Me.Button2.Image = My.Resources.Resources.Role
        Me.Button2.Label = "SalesOutlook Insert Contact"
        Me.Button2.Name = "Button2"
        Me.Button2.ShowImage = True
        '
        'Ribbon1
        '
        Me.Name = "Ribbon1"
        Me.RibbonType = "Microsoft.Word.Document"
        Me.Tabs.Add(Me.Tab1)
        Me.Tab1.ResumeLayout(False)
        Me.Tab1.PerformLayout()
        Me.SalesOutlook.ResumeLayout(False)
        Me.SalesOutlook.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Tab1 As Microsoft.Office.Tools.Ribbon.RibbonTab
    Friend WithEvents SalesOutlook As Microsoft.Office.Tools.Ribbon.RibbonGroup
    Friend WithEvents QuickInfo As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button1 As Microsoft.Office.Tools.Ribbon.RibbonButton
    Friend WithEvents Button2 As Microsoft.Office.Tools.Ribbon.RibbonButton

End Class

Partial Class ThisRibbonCollection

    <System.Diagnostics.DebuggerNonUserCode()> _
    Friend ReadOnly Property Ribbon1() As Ribbon1
        Get
            Return Me.GetRibbon(Of Ribbon1)()
        End Get
    End Property
End Class
