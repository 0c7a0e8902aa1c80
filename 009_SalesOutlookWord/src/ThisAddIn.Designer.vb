Option Strict On
Option Explicit On


<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0), _
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")> _
Partial Public NotInheritable Class ThisAddIn
    Inherits Global.Microsoft.Office.Tools.AddInBase

    Friend WithEvents CustomTaskPanes As Global.Microsoft.Office.Tools.CustomTaskPaneCollection

    Friend WithEvents VstoSmartTags As Global.Microsoft.Office.Tools.SmartTagCollection

    Friend WithEvents Application As Global.Microsoft.Office.Interop.Word.Application

    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)> _
    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Word.ApplicationFactory, ByVal serviceProvider As Global.System.IServiceProvider)
        MyBase.New(CType(factory, Global.Microsoft.Office.Tools.Factory), serviceProvider, "AddIn", "ThisAddIn")
        Globals.Factory = factory
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        Me.Application = MyBase.GetHostItem(Of Global.Microsoft.Office.Interop.Word.Application)(GetType(Global.Microsoft.Office.Interop.Word.Application), "Application")
        Globals.ThisAddIn = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    ''' <summary>
    ''' Completes the initialization and raises the startup event.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub FinishInitialization()
        Me.OnStartup()
    End Sub

    ''' <summary>
    ''' Performs visual databinding.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub InitializeDataBindings()
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    ''' <summary>
    ''' Fills the content of DataSource controls with cached data.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub InitializeCachedData()
        If Me.DataHost Is Nothing Then
            Return
        End If

        If Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    ''' <summary>
    ''' Initializes VBA Class members.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub InitializeData()
    End Sub

    ''' <summary>
    ''' Performs visual databinding.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub BindToData()
        'no controls present that require databinding.
    End Sub

    ''' <summary>
    ''' Starts caching.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StartCaching(ByVal MemberName As String)
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    ''' <summary>
    ''' Stops caching.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    ''' <summary>
    ''' Determines whether data caching has started or not.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    ''' <summary>
    ''' Begins the runtime initialization of controls and components.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub BeginInitialization()
        Me.BeginInit()
        Me.CustomTaskPanes.BeginInit()
        Me.VstoSmartTags.BeginInit()
    End Sub

    ''' <summary>
    ''' Completes the runtime initialization of controls and components.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub EndInitialization()
        Me.VstoSmartTags.EndInit()
        Me.CustomTaskPanes.EndInit()
        Me.EndInit()
    End Sub

    ''' <summary>
    ''' Initializes the controls.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub InitializeControls()
        Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
        Me.VstoSmartTags = Globals.Factory.CreateSmartTagCollection(Nothing, Nothing, "VstoSmartTags", "VstoSmartTags", Me)
    End Sub

    ''' <summary>
    ''' Initializes the components.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Private Sub InitializeComponents()
    End Sub

    ''' <summary>
    ''' Determines whether runtime data has been filled or not.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode(), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)> _
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    ''' <summary>
    ''' Shuts down the Visual Studio Tools Office runtime.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub OnShutdown()
        DirectCast(Me.VstoSmartTags, IDisposable).Dispose()
        DirectCast(Me.CustomTaskPanes, IDisposable).Dispose()
        MyBase.OnShutdown()
    End Sub

End Class
