' Stand-in for the Visual Studio Tools for Office runtime (Microsoft.Office.Tools): the add-in base
' class the generated add-in halves override, the factory the host hands the add-in, and custom
' task panes. The host that loads add-ins is stubs/OfficeHost; what it alone calls is Friend.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools.Ribbon

<Assembly: InternalsVisibleTo("Outlook")>

Namespace Microsoft.Office.Tools

    Public Interface Factory
        Function GetRibbonFactory() As RibbonFactory
        Function CreateCustomTaskPaneCollection(hostItemProvider As Object, serviceProvider As Object, primaryCookie As String, identifier As String, containerComponent As Object) As CustomTaskPaneCollection
        Function CreateSmartTagCollection(hostItemProvider As Object, serviceProvider As Object, primaryCookie As String, identifier As String, containerComponent As Object) As SmartTagCollection
    End Interface

    Public MustInherit Class AddInBase
        Implements IDisposable

        Private ReadOnly _serviceProvider As IServiceProvider
        Friend ReadOnly HostFactory As HostFactory

        Protected Sub New(factory As Factory, serviceProvider As IServiceProvider, primaryCookie As String, identifier As String)
            HostFactory = TryCast(factory, HostFactory)
            _serviceProvider = serviceProvider
        End Sub

        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler
        ' the add-in has no data-bound controls: never raised
        Public Event BindingContextChanged As EventHandler

        ' no document-level data cache in an application add-in
        Protected ReadOnly Property DataHost As Microsoft.VisualStudio.Tools.Applications.Runtime.ICachedDataProvider
            Get
                Return Nothing
            End Get
        End Property

        Protected Function GetHostItem(Of T)(type As Type, primaryCookie As String) As T
            Return CType(_serviceProvider.GetService(type), T)
        End Function

        Protected Overridable Sub Initialize()
        End Sub

        Protected Overridable Sub InitializeDataBindings()
        End Sub

        Protected Overridable Sub FinishInitialization()
        End Sub

        Protected Overridable Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Protected Sub BeginInitialization()
        End Sub

        Protected Sub EndInitialization()
        End Sub

        ' Nothing: the host then loads the designer ribbons (CreateRibbonObjects)
        Protected Overridable Function CreateRibbonExtensibilityObject() As IRibbonExtensibility
            Return Nothing
        End Function

        ' every ribbon class the add-in's designer made
        Protected Overridable Function CreateRibbonObjects() As IRibbonExtension()
            Return (From t In [GetType]().Assembly.GetTypes()
                    Where GetType(RibbonBase).IsAssignableFrom(t) AndAlso Not t.IsAbstract AndAlso t.GetConstructor(Type.EmptyTypes) IsNot Nothing
                    Select CType(Activator.CreateInstance(t), IRibbonExtension)).ToArray()
        End Function

        ' how the host starts and stops an add-in, in the order VSTO does (the ribbon is asked for
        ' between the two halves of the start)
        Friend Sub HostInitialize()
            Initialize()
        End Sub

        Friend Sub HostFinishInitialization()
            InitializeDataBindings()
            FinishInitialization()
        End Sub

        Friend Sub HostStop()
            OnShutdown()
        End Sub

        Friend Function HostRibbonExtensibility() As IRibbonExtensibility
            Return CreateRibbonExtensibilityObject()
        End Function

        Friend Function HostRibbonObjects() As IRibbonExtension()
            Return CreateRibbonObjects()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class CustomTaskPaneCollection
        Implements IDisposable, IEnumerable

        Private ReadOnly _host As HostFactory
        Private ReadOnly _panes As New List(Of CustomTaskPane)

        Friend Sub New(host As HostFactory)
            _host = host
        End Sub

        Public Function Add(control As UserControl, title As String) As CustomTaskPane
            Return Add(control, title, Nothing)
        End Function

        Public Function Add(control As UserControl, title As String, window As Object) As CustomTaskPane
            Dim pane As New CustomTaskPane(_host, control, title, window)
            _panes.Add(pane)
            Return pane
        End Function

        Public Function Remove(customTaskPane As CustomTaskPane) As Boolean
            customTaskPane.Close()
            Return _panes.Remove(customTaskPane)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return _panes.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As CustomTaskPane
            Get
                Return _panes(index)
            End Get
        End Property

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _panes.ToList().GetEnumerator()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each p In _panes
                p.Close()
            Next
            _panes.Clear()
        End Sub
    End Class

    ' A task pane is a panel docked in the host's window (or a small window of its own when floating).
    Public Class CustomTaskPane
        Private ReadOnly _panel As New Panel With {.Dock = DockStyle.Right, .Width = 270, .Visible = False}
        Private ReadOnly _host As HostFactory
        Private _floating As Form
        Private _dock As MsoCTPDockPosition = MsoCTPDockPosition.msoCTPDockPositionRight

        Friend Sub New(host As HostFactory, control As UserControl, title As String, window As Object)
            _host = host
            Me.Control = control
            Me.Title = title
            Me.Window = window
            control.Dock = DockStyle.Fill
            If host IsNot Nothing AndAlso host.TaskPaneHost IsNot Nothing Then host.TaskPaneHost.Controls.Add(_panel)
            ' a control whose window the add-in already made (CreateGraphics in its constructor) goes
            ' into the pane's window only if that and the windows around it exist (Mono leaves it
            ' outside otherwise): they are made from the host's window down
            If control.IsHandleCreated Then
                Dim around As New Stack(Of Control)
                Dim c As Control = _panel
                While c IsNot Nothing
                    around.Push(c)
                    c = c.Parent
                End While
                For Each c In around
                    c.Handle.ToString()
                Next
            End If
            _panel.Controls.Add(control)
            _panel.Controls.Add(New Label With {.Text = title, .Dock = DockStyle.Top, .Height = 18})
        End Sub

        Public ReadOnly Property Control As UserControl
        Public ReadOnly Property Title As String
        Public ReadOnly Property Window As Object

        Public Event VisibleChanged As EventHandler
        Public Event DockPositionChanged As EventHandler

        Public Property Visible As Boolean
            Get
                Return If(_floating IsNot Nothing, _floating.Visible, _panel.Visible)
            End Get
            Set(value As Boolean)
                If value = Visible Then Return
                If _floating IsNot Nothing Then _floating.Visible = value Else _panel.Visible = value
                RaiseEvent VisibleChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property DockPosition As MsoCTPDockPosition
            Get
                Return _dock
            End Get
            Set(value As MsoCTPDockPosition)
                _dock = value
                If value = MsoCTPDockPosition.msoCTPDockPositionFloating Then
                    If _floating Is Nothing Then
                        Dim shown = _panel.Visible
                        _floating = New Form With {.Text = Title, .Size = _panel.Size, .ShowInTaskbar = False}
                        _panel.Parent?.Controls.Remove(_panel)
                        _panel.Dock = DockStyle.Fill
                        _panel.Visible = True
                        _floating.Controls.Add(_panel)
                        If shown Then _floating.Show()
                    End If
                Else
                    _panel.Dock = {DockStyle.Left, DockStyle.Top, DockStyle.Right, DockStyle.Bottom}(value)
                End If
                RaiseEvent DockPositionChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return _panel.Width
            End Get
            Set(value As Integer)
                _panel.Width = value
            End Set
        End Property

        Public Property Height As Integer
            Get
                Return _panel.Height
            End Get
            Set(value As Integer)
                _panel.Height = value
            End Set
        End Property

        Friend Sub Close()
            _panel.Parent?.Controls.Remove(_panel)
            _floating?.Close()
        End Sub
    End Class

    ' smart tags are not recognised by the host: the collection stays empty
    Public Class SmartTagCollection
        Implements IDisposable

        Friend Sub New()
        End Sub

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ' The factory the host hands each add-in (Outlook, Word or Excel): it makes the VSTO objects and
    ' knows the host's window, where task panes dock, and the ribbons made for the add-in.
    Friend Class HostFactory
        Implements Outlook.Factory, Word.ApplicationFactory, Excel.ApplicationFactory

        Friend TaskPaneHost As Control
        Friend ReadOnly Ribbons As New List(Of RibbonBase)
        Private ReadOnly _ribbonFactory As New RibbonFactory(Me)

        Public Function GetRibbonFactory() As RibbonFactory Implements Factory.GetRibbonFactory
            Return _ribbonFactory
        End Function

        Public Function CreateCustomTaskPaneCollection(hostItemProvider As Object, serviceProvider As Object, primaryCookie As String, identifier As String, containerComponent As Object) As CustomTaskPaneCollection Implements Factory.CreateCustomTaskPaneCollection
            Return New CustomTaskPaneCollection(Me)
        End Function

        Public Function CreateSmartTagCollection(hostItemProvider As Object, serviceProvider As Object, primaryCookie As String, identifier As String, containerComponent As Object) As SmartTagCollection Implements Factory.CreateSmartTagCollection
            Return New SmartTagCollection()
        End Function

        Public Function CreateFormRegionManifest() As Outlook.FormRegionManifest Implements Outlook.Factory.CreateFormRegionManifest
            Return New Outlook.FormRegionManifest()
        End Function

        Public Function CreateFormRegionInitializingEventArgs(outlookItem As Object, formRegionMode As Microsoft.Office.Interop.Outlook.OlFormRegionMode, formRegionSize As Microsoft.Office.Interop.Outlook.OlFormRegionSize, cancel As Boolean) As Outlook.FormRegionInitializingEventArgs Implements Outlook.Factory.CreateFormRegionInitializingEventArgs
            Return New Outlook.FormRegionInitializingEventArgs(outlookItem, formRegionMode, formRegionSize, cancel)
        End Function
    End Class
End Namespace

Namespace Microsoft.Office.Tools.Word
    Public Interface ApplicationFactory
        Inherits Microsoft.Office.Tools.Factory
    End Interface
End Namespace

Namespace Microsoft.Office.Tools.Excel
    Public Interface ApplicationFactory
        Inherits Microsoft.Office.Tools.Factory
    End Interface
End Namespace

Namespace Microsoft.VisualStudio.Tools.Applications.Runtime

    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute

        Public Sub New(number As Integer)
            Me.Number = number
        End Sub

        Public ReadOnly Property Number As Integer
    End Class

    Public Interface ICachedDataProvider
        ReadOnly Property IsCacheInitialized As Boolean
        Sub FillCachedData(hostObject As Object)
        Sub StartCaching(hostObject As Object, memberName As String)
        Sub StopCaching(hostObject As Object, memberName As String)
        Function IsCached(hostObject As Object, memberName As String) As Boolean
        Function NeedsFill(hostObject As Object, memberName As String) As Boolean
    End Interface
End Namespace
