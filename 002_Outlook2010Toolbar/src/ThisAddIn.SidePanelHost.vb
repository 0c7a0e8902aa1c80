' Hosts an Outlook add-in that wraps each Outlook explorer window and creates one custom task pane
' holding a MyUserControl. The tools runtime calls Initialize, which gets the Outlook Application,
' creates the CustomTaskPanes collection and sets the Globals references. FinishInitialization
' then raises Startup. Startup wraps the explorers that already exist and picks the pane's dock
' position and size from a location string, while NewExplorer events add later windows to the same
' dictionary. MAPILogonComplete writes keys under the current user's registry hive, and OnShutdown
' disposes the pane collection before the base shutdown runs.
Imports System.ComponentModel
Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Office.Tools.Outlook
Imports Microsoft.Win32
Imports Outlook = Microsoft.Office.Interop.Outlook

<Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObject(0)>
<System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")>
Partial Public NotInheritable Class ThisAddIn
    Inherits Microsoft.Office.Tools.Outlook.OutlookAddInBase

    ''' <summary>
    ''' Declared WithEvents so that Explorers_Newexplorer receives NewExplorer once Startup assigns
    ''' this field.
    ''' </summary>
    Private WithEvents explorers As Outlook.Explorers
    ''' <summary>
    ''' Shared and Friend, so other code in the assembly can reach the pane created in Startup
    ''' without an add-in instance.
    ''' </summary>
    Friend Shared myCustomTaskPane As Microsoft.Office.Tools.CustomTaskPane
    Private myUserControl1 As MyUserControl
    Private myUserControl2 As MyUserControl
    ''' <summary>
    ''' Maps each explorer to its wrapper. Dictionary.Add throws if the same explorer is added a
    ''' second time.
    ''' </summary>
    Friend explorerWrappersValue As New Dictionary(Of Outlook.Explorer, ExplorerWrapper)

    ''' <summary>
    ''' Created by InitializeControls, so it exists before Startup calls Add on it.
    ''' </summary>
    Friend WithEvents CustomTaskPanes As Microsoft.Office.Tools.CustomTaskPaneCollection
    Friend WithEvents Application As Microsoft.Office.Interop.Outlook.Application


    Private Sub ThisAddIn_Startup() Handles Me.Startup

        Dim regKey As RegistryKey
        Dim ToolBarLocation As String
        ' CreateSubKey opens the key, or creates it when absent, so regKey is not Nothing here. A
        ' missing ToolBarLocation value converts to an empty string.
        regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        ToolBarLocation = Convert.ToString(regKey.GetValue("ToolBarLocation"))
        regKey.Close()
        'Initial docking location values can be: "Left,Top,Right,Bottom,Floating"

        'Main loop for existing explorers
        On Error Resume Next
        ' With On Error Resume Next active, any failure from here to the end of the sub moves on
        ' to the next statement, including a duplicate-key error from Explorers_Newexplorer.
        explorers = Application.Explorers
        Dim E As Explorer
        ' Wraps the windows that were already open before the NewExplorer handler could see them.
        For Each E In explorers
            Explorers_Newexplorer(E)
        Next

        ' The Select below tests this fixed string, so the "2 - Right" case is the one taken.
        ToolBarLocation = "2 - Right"

        Select Case ToolBarLocation
            Case "0 - Left"
                myUserControl2 = New MyUserControl()
                myCustomTaskPane = CustomTaskPanes.Add(myUserControl2, "JalviLin")
                myCustomTaskPane.Visible = True
                myCustomTaskPane.DockPosition = Microsoft.Office.Core.MsoCTPDockPosition.msoCTPDockPositionLeft
                myCustomTaskPane.Width = 100

            Case "1 - Top"
                myUserControl1 = New MyUserControl()
                myCustomTaskPane = CustomTaskPanes.Add(myUserControl1, "JalviLin")
                myCustomTaskPane.Visible = True
                myCustomTaskPane.DockPosition = Microsoft.Office.Core.MsoCTPDockPosition.msoCTPDockPositionTop
                myCustomTaskPane.Height = 80

            ' This case leaves the pane hidden and does not set DockPosition, so the collection's
            ' default placement applies. Only the width is set.
            Case "2 - Right"
                myUserControl2 = New MyUserControl()
                myCustomTaskPane = CustomTaskPanes.Add(myUserControl2, "JalviLin")
                myCustomTaskPane.Visible = False

                'Retrieve all the different values from the register
                Dim panelHeight, panelWidth As String
                regKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\JalviLin")
                panelHeight = Convert.ToDouble(regKey.GetValue("SidePanelHeight"))
                panelWidth = Convert.ToDouble(regKey.GetValue("SidePanelWidth"))
                regKey.Close()

                ' For example, with no SidePanelWidth stored, the converted value is 0, the test
                ' fails and the width falls back to 335.
                If panelWidth > 0 Then
                    myCustomTaskPane.Width = panelWidth
                Else
                    myCustomTaskPane.Width = 335
                End If


            Case "3 - Bottom"
                myUserControl1 = New MyUserControl()
                myCustomTaskPane = CustomTaskPanes.Add(myUserControl1, "JalviLin")
                myCustomTaskPane.Visible = True
                myCustomTaskPane.DockPosition = Microsoft.Office.Core.MsoCTPDockPosition.msoCTPDockPositionBottom
                myCustomTaskPane.Height = 80

            Case "4 - Floating"
                myUserControl1 = New MyUserControl()
                myCustomTaskPane = CustomTaskPanes.Add(myUserControl1, "JalviLin")
                myCustomTaskPane.Visible = True
                myCustomTaskPane.DockPosition = Microsoft.Office.Core.MsoCTPDockPosition.msoCTPDockPositionFloating
                ' A floating pane gets only a height here. Its width is left at the default.
                myCustomTaskPane.Height = 80

            Case "5 - Remove"
                ' Returns without creating a pane, so myCustomTaskPane stays Nothing.
                Return

            Case Else
                ' Any unrecognised string, including an empty one from the registry, gets the same
                ' top-docked pane as "1 - Top".
                myUserControl1 = New MyUserControl()
                myCustomTaskPane = CustomTaskPanes.Add(myUserControl1, "JalviLin")
                myCustomTaskPane.Visible = True
                myCustomTaskPane.DockPosition = Microsoft.Office.Core.MsoCTPDockPosition.msoCTPDockPositionTop
                myCustomTaskPane.Height = 80

        End Select
    End Sub

    ''' <summary>
    ''' Clears the references to the controls and the pane. Disposing the pane collection happens in
    ''' OnShutdown.
    ''' </summary>
    Private Sub ThisAddIn_Shutdown() Handles Me.Shutdown
        ' Note: Outlook no longer raises this event. If you have code that
        ' must run when Outlook shuts down, see http://go.microsoft.com/fwlink/?LinkId=506785
        myUserControl1 = Nothing
        myUserControl2 = Nothing
        myCustomTaskPane = Nothing
    End Sub

    Public Sub Explorers_Newexplorer(Explorer As Explorer) Handles explorers.NewExplorer
        ' Each wrapper is keyed by its Explorer object, so an explorer can be found again through
        ' the dictionary.
        explorerWrappersValue.Add(Explorer, New ExplorerWrapper(Explorer))
    End Sub

    Private Sub Application_MAPILogonComplete() Handles Application.MAPILogonComplete

        ' Errors are skipped, so a registry failure does not stop the keys that follow from being
        ' written.
        On Error Resume Next
        'Added on Aug 21th 2014 to avoid double jalvilin ribbon
        Dim SKey As RegistryKey
        ' CreateSubKey creates this key if it is absent. The returned handle is closed without
        ' being used.
        SKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\9.0\\Outlook\\Options\\JalviLin")
        SKey.Close()

        SKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\16.0\\Outlook\\AddIns\\JalviLin SidePanel")
        ' Writes a value named "1" holding a 24-element byte array under the add-in's key, which
        ' CreateSubKey creates if needed.
        SKey.SetValue("1", New Byte(23) {})
        SKey.Close()

        ' Repeats the same write under the 15.0 path, so both Office paths receive the same value.
        SKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\\Microsoft\\Office\\15.0\\Outlook\\AddIns\\JalviLin SidePanel")
        SKey.SetValue("1", New Byte(23) {})
        SKey.Close()

    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub New(ByVal factory As Microsoft.Office.Tools.Outlook.Factory, ByVal serviceProvider As System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "AddIn", "ThisAddIn")
        ' Stores the factory globally before Initialize runs, because InitializeControls uses
        ' Globals.Factory to build the pane collection.
        Globals.Factory = factory
    End Sub

    <DebuggerNonUserCode(), System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), EditorBrowsable(EditorBrowsableState.Never)>
    Protected Overrides Sub Initialize()
        MyBase.Initialize()
        ' Fetches the host's Application object. Its WithEvents binding makes MAPILogonComplete
        ' start firing from this point.
        Me.Application = Me.GetHostItem(Of Microsoft.Office.Interop.Outlook.Application)(GetType(Microsoft.Office.Interop.Outlook.Application), "Application")
        Globals.ThisAddIn = Me
        System.Windows.Forms.Application.EnableVisualStyles()
        ' The order matters: cached data is filled first, then controls, so CustomTaskPanes exists
        ' before any code that uses it.
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    <DebuggerNonUserCode(), System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), EditorBrowsable(EditorBrowsableState.Never)>
    Protected Overrides Sub FinishInitialization()
        ' OnStartup raises the Startup event that ThisAddIn_Startup handles, so the pane setup
        ' runs only after Initialize has finished.
        Me.OnStartup()
    End Sub

    <DebuggerNonUserCode(), System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), EditorBrowsable(EditorBrowsableState.Never)>
    Protected Overrides Sub InitializeDataBindings()
        ' BindToData is bracketed by BeginInit and EndInit on both the add-in and the pane
        ' collection.
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <DebuggerNonUserCode(), System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), EditorBrowsable(EditorBrowsableState.Never)>
    Private Sub InitializeCachedData()
        ' Fills cached members only when a data host exists and its cache is already initialised.
        ' Otherwise nothing happens.
        If (Not (Me.DataHost) Is Nothing) AndAlso Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <DebuggerNonUserCode(), System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), EditorBrowsable(EditorBrowsableState.Never)>
    Private Sub InitializeData()
    End Sub

    <DebuggerNonUserCode(), System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), EditorBrowsable(EditorBrowsableState.Never)>
    Private Sub BindToData()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Advanced)>
    Private Sub StartCaching(ByVal MemberName As String)
        ' These helpers pass the member name and this instance to DataHost, and they assume
        ' DataHost is not Nothing.
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Advanced)>
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Advanced)>
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <DebuggerNonUserCode(), System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), EditorBrowsable(EditorBrowsableState.Never)>
    Private Sub BeginInitialization()
        Me.BeginInit()
        ' Needs CustomTaskPanes to be assigned already, which InitializeControls does during
        ' Initialize.
        Me.CustomTaskPanes.BeginInit()
    End Sub

    <DebuggerNonUserCode(), System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), EditorBrowsable(EditorBrowsableState.Never)>
    Private Sub EndInitialization()
        ' Ends initialisation in reverse order, the collection first and then the add-in.
        Me.CustomTaskPanes.EndInit()
        Me.EndInit()
    End Sub

    <DebuggerNonUserCode(), System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), EditorBrowsable(EditorBrowsableState.Never)>
    Private Sub InitializeControls()
        ' Passes this add-in as the owner of the collection that Startup later calls Add on.
        Me.CustomTaskPanes = Globals.Factory.CreateCustomTaskPaneCollection(Nothing, Nothing, "CustomTaskPanes", "CustomTaskPanes", Me)
    End Sub

    <DebuggerNonUserCode(), System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), EditorBrowsable(EditorBrowsableState.Never)>
    Private Sub InitializeComponents()
    End Sub

    <DebuggerNonUserCode(), EditorBrowsable(EditorBrowsableState.Advanced)>
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    <DebuggerNonUserCode(), System.CodeDom.Compiler.GeneratedCode("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0"), EditorBrowsable(EditorBrowsableState.Never)>
    Protected Overrides Sub OnShutdown()
        ' Disposes the task panes before the base shutdown runs.
        Me.CustomTaskPanes.Dispose()
        MyBase.OnShutdown()
    End Sub

End Class
