' Stand-in for Outlook, Word or Excel as the program that loads Office add-ins: it makes the host
' Application, constructs each add-in as the VSTO runtime does, registers its form-region factories,
' asks for its ribbon and shows a plain window with one button per ribbon control; task panes dock
' in that window, and closing it shuts the add-ins down.
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Microsoft.Office.Core
Imports Microsoft.Office.Tools
Imports Microsoft.Office.Tools.Ribbon
Imports OutlookTools = Microsoft.Office.Tools.Outlook
Imports OutlookInterop = Microsoft.Office.Interop.Outlook

Partial Public Class Host
    Implements IServiceProvider

    Public ReadOnly Window As New Form With {.Text = "Outlook", .Width = 1000, .Height = 700}
    Private ReadOnly _ribbon As New FlowLayoutPanel With {.Dock = DockStyle.Top, .AutoSize = True}
    Private ReadOnly _content As New Panel With {.Dock = DockStyle.Fill}
    Public ReadOnly AddIns As New List(Of AddInBase)
    Private ReadOnly _actions As New Dictionary(Of String, Action)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _regionFactories As New List(Of RegionFactory)
    Private _excel As Microsoft.Office.Interop.Excel.Application
    Private _word As Microsoft.Office.Interop.Word.Application
    ' Word's window: the active document's text, shown again after each ribbon click
    Private ReadOnly _document As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both}
    ' the application the host plays: Outlook, or Excel/Word for their add-ins
    Private _kind As String = "Outlook"
    Private _shutDown As Boolean

    Private Class RegionFactory
        Public Factory As OutlookTools.IFormRegionFactory
        Public MessageClasses As String()
        Public AddIn As OutlookTools.OutlookAddInBase
    End Class

    Public Sub New()
        Application = New OutlookInterop.Application()
        ' Outlook starts with its main window, an explorer on the Inbox
        Application.ActiveExplorer()
        Window.Controls.Add(_content)
        Window.Controls.Add(_ribbon)
        AddHandler Window.FormClosed, Sub() Shutdown()
        ' an item's window (inspector) gets the regions of the loaded add-ins
        OutlookInterop.InspectorClass.FormRegions = AddressOf CreateRegions
    End Sub

    ' the Outlook stand-in's Application (Outlook is always there, as for a Word or Excel add-in
    ' that starts Outlook)
    Public ReadOnly Property Application As OutlookInterop.Application

    ' GetHostItem: the host's Application object of the type the add-in asks for
    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        For Each app In {CObj(Application), _excel, _word}
            If app IsNot Nothing AndAlso serviceType.IsInstanceOfType(app) Then Return app
        Next
        Return Nothing
    End Function

    ' Loads an add-in assembly: construct the add-in class with a factory and this host, Initialize,
    ' ribbon, FinishInitialization (Startup), then its form-region factories.
    Public Function Load(path As String) As AddInBase
        Dim asm = Assembly.LoadFrom(IO.Path.GetFullPath(path))
        ' as VSTO runs an add-in from its own folder: the assemblies it names are found there
        Dim folder = IO.Path.GetDirectoryName(asm.Location)
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, Function(s, e)
                                                                Dim file = IO.Path.Combine(folder, New AssemblyName(e.Name).Name & ".dll")
                                                                Return If(IO.File.Exists(file), Assembly.LoadFrom(file), Nothing)
                                                            End Function
        Dim addInType = asm.GetTypes().First(Function(t) GetType(AddInBase).IsAssignableFrom(t) AndAlso Not t.IsAbstract)
        Dim ctor = addInType.GetConstructors().First(Function(c) c.GetParameters().Length = 2)
        Dim kind = ctor.GetParameters()(0).ParameterType
        If kind Is GetType(Microsoft.Office.Tools.Excel.ApplicationFactory) Then
            If _excel Is Nothing Then _excel = New Microsoft.Office.Interop.Excel.Application()
            _kind = "Excel"
        ElseIf kind Is GetType(Microsoft.Office.Tools.Word.ApplicationFactory) Then
            If _word Is Nothing Then _word = New Microsoft.Office.Interop.Word.Application()
            _kind = "Word"
        End If
        Dim factory As New HostFactory With {.TaskPaneHost = _content}
        Dim addIn = CType(ctor.Invoke({factory, Me}), AddInBase)
        AddIns.Add(addIn)
        addIn.HostInitialize()
        LoadRibbon(addIn, If(_kind = "Outlook", "Microsoft.Outlook.Explorer", If(_kind = "Excel", "Microsoft.Excel.Workbook", "Microsoft.Word.Document")))
        addIn.HostFinishInitialization()
        If TypeOf addIn Is OutlookTools.OutlookAddInBase Then
            For Each t In asm.GetTypes().Where(Function(x) GetType(OutlookTools.IFormRegionFactory).IsAssignableFrom(x) AndAlso Not x.IsAbstract)
                Dim classes = t.GetCustomAttributes(Of OutlookTools.FormRegionMessageClassAttribute)().Select(Function(a) a.MessageClass).ToArray()
                If classes.Length = 0 Then Continue For
                _regionFactories.Add(New RegionFactory With {.Factory = CType(Activator.CreateInstance(t), OutlookTools.IFormRegionFactory), .MessageClasses = classes, .AddIn = CType(addIn, OutlookTools.OutlookAddInBase)})
            Next
        End If
        Return addIn
    End Function

    ' Ribbon XML from IRibbonExtensibility (one button per control with onAction), else the
    ' designer ribbons (one button per button or dialog launcher, a text box per edit box).
    Private Sub LoadRibbon(addIn As AddInBase, ribbonId As String)
        Dim ui As New HostRibbonUI()
        Dim ext = addIn.HostRibbonExtensibility()
        If ext IsNot Nothing Then
            Dim xml = ext.GetCustomUI(ribbonId)
            If String.IsNullOrEmpty(xml) Then Return
            Dim doc = XDocument.Parse(xml)
            If doc.Root.Attribute("onLoad") IsNot Nothing Then Callback(ext, CStr(doc.Root.Attribute("onLoad")), ui, False)
            For Each el In doc.Descendants().Where(Function(x) x.Attribute("onAction") IsNot Nothing AndAlso x.Attribute("id") IsNot Nothing)
                Dim control As New HostRibbonControl(CStr(el.Attribute("id")), CStr(el.Attribute("tag")), Me)
                Dim label = CStr(el.Attribute("label"))
                If label Is Nothing AndAlso el.Attribute("getLabel") IsNot Nothing Then label = CStr(Callback(ext, CStr(el.Attribute("getLabel")), control, False))
                Dim action = CStr(el.Attribute("onAction"))
                Dim pressed As Boolean
                AddButton(control.Id, If(label, control.Id), Sub()
                                                                 pressed = Not pressed
                                                                 Callback(ext, action, control, pressed)
                                                             End Sub)
            Next
            AddXmlControls(ext, doc)
            Return
        End If
        For Each designed In addIn.HostRibbonObjects().OfType(Of RibbonBase)()
            designed.HostLoad(ui)
            For Each ribbonTab In designed.Tabs
                For Each group In ribbonTab.Groups
                    For Each c In group.Items
                        Dim item = c
                        If TypeOf item Is RibbonEditBox Then
                            Dim box As New TextBox With {.Name = item.Name, .Width = 120}
                            AddHandler box.TextChanged, Sub() CType(item, RibbonEditBox).Text = box.Text
                            _ribbon.Controls.Add(New Label With {.Text = item.Label, .AutoSize = True})
                            _ribbon.Controls.Add(box)
                        ElseIf TypeOf item Is RibbonButton Then
                            AddButton(item.Name, If(item.Label, item.Name), Sub() item.HostClick())
                        End If
                    Next
                    Dim launcher = group.DialogLauncher
                    If launcher IsNot Nothing Then AddButton(If(launcher.Name, group.Name & ".DialogLauncher"), If(group.Label, group.Name) & " ...", Sub() launcher.HostClick())
                Next
            Next
        Next
    End Sub

    Private Sub AddButton(id As String, label As String, action As Action)
        _actions(id) = action
        Dim button As New Button With {.Name = id, .Text = label, .AutoSize = True}
        AddHandler button.Click, Sub() Click(id)
        _ribbon.Controls.Add(button)
    End Sub

    ' Presses a ribbon control by its id (XML) or name (designer). An add-in's error in the
    ' handler is reported on stderr, as Office shows add-in errors without stopping.
    Public Sub Click(id As String)
        Dim action As Action = Nothing
        If Not _actions.TryGetValue(id, action) Then Throw New ArgumentException("No ribbon control " & id)
        Try
            action()
        Catch ex As Exception
            Console.Error.WriteLine("Add-in error in " & id & ": " & If(ex.InnerException, ex).ToString())
        End Try
        ShowDocument()
    End Sub

    ' a ribbon callback by name, its extra parameters filled: pressed state for Boolean, else defaults
    Private Shared Function Callback(target As Object, name As String, first As Object, pressed As Boolean) As Object
        Dim m = target.GetType().GetMethod(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
        If m Is Nothing Then Throw New MissingMethodException(target.GetType().FullName, name)
        Dim args = m.GetParameters().Select(Function(p, i) If(i = 0, first, If(p.ParameterType Is GetType(Boolean), pressed, If(p.ParameterType.IsValueType, Activator.CreateInstance(p.ParameterType), Nothing)))).ToArray()
        Try
            Return m.Invoke(target, args)
        Catch ex As TargetInvocationException
            Throw ex.InnerException
        End Try
    End Function

    ' Form regions: for an item displayed in an inspector, every registered factory whose message
    ' class is the item's (or its base) and that does not cancel in FormRegionInitializing creates
    ' its region; the inspector places it below the item, which raises FormRegionShowing; closing
    ' the inspector raises FormRegionClosed.
    Private Function CreateRegions(inspector As OutlookInterop.Inspector) As IEnumerable(Of Control)
        Dim shown As New List(Of Control)
        Dim item = inspector.CurrentItem
        Dim messageClass = CStr(item.MessageClass)
        For Each f In _regionFactories
            If Not f.MessageClasses.Any(Function(mc) messageClass.Equals(mc, StringComparison.OrdinalIgnoreCase) OrElse messageClass.StartsWith(mc & ".", StringComparison.OrdinalIgnoreCase)) Then Continue For
            If Not f.Factory.IsDisplayedForItem(item, OutlookInterop.OlFormRegionMode.olFormRegionRead, OutlookInterop.OlFormRegionSize.olFormRegionTypeAdjoining) Then Continue For
            Dim region = CType(f.Factory.CreateFormRegion(New OutlookInterop.FormRegion(inspector)), OutlookTools.FormRegionBase)
            Dim addIn = f.AddIn
            region.Window = inspector
            addIn.OpenRegions.Add(region)
            shown.Add(region)
            Dim showing = False
            AddHandler region.ParentChanged, Sub()
                                                 If region.Parent Is Nothing OrElse showing Then Return
                                                 showing = True
                                                 region.HostShowing()
                                             End Sub
            AddHandler CType(inspector, OutlookInterop.InspectorEvents_10_Event).Close, Sub()
                                                                                          addIn.OpenRegions.Remove(region)
                                                                                          region.HostClosed()
                                                                                      End Sub
        Next
        Return shown
    End Function

    ' After the add-ins are loaded: Outlook's Startup and MAPILogonComplete, and its main window,
    ' which plays the active explorer: its folder tree switches the explorer's folder, its item list
    ' is the explorer's selection, and double-clicking an item displays it (the item's window, with
    ' the add-ins' form regions).
    Public Sub Start()
        CType(Application, OutlookInterop.ApplicationClass).OnStartup()
        HookVisibility()
        Window.Text = _kind
        If _kind = "Word" Then
            _content.Controls.Add(_document)
            ShowDocument()
        End If
        If _kind = "Excel" Then
            ' Excel's window (the active sheet's cells, the workbooks' links and properties) in the host's
            Dim book = CType(Control.FromHandle(New IntPtr(_excel.Hwnd)), Form)
            book.TopLevel = False
            book.FormBorderStyle = FormBorderStyle.None
            book.Dock = DockStyle.Fill
            _content.Controls.Add(book)
            _excel.Visible = True
        End If
        If _kind <> "Outlook" Then Return
        OutlookInterop.RunningOutlook.Serve()
        Dim explorer = Application.ActiveExplorer()
        Dim folders As New TreeView With {.Dock = DockStyle.Left, .Width = 250}
        Dim items As New ListBox With {.Dock = DockStyle.Fill}
        _content.Controls.Add(items)
        _content.Controls.Add(folders)
        _content.Controls.SetChildIndex(items, 0)
        _content.Controls.SetChildIndex(folders, 1)
        Dim addFolders As Action(Of TreeNodeCollection, Object) = Sub(nodes, parent)
                                                                     For Each f In parent.Folders
                                                                         Dim node = nodes.Add(CStr(f.Name))
                                                                         node.Tag = f
                                                                         addFolders(node.Nodes, f)
                                                                     Next
                                                                 End Sub
        addFolders(folders.Nodes, Application.Session)
        AddHandler folders.AfterSelect, Sub(s, e)
                                            explorer.CurrentFolder = e.Node.Tag
                                            items.Items.Clear()
                                            For Each it In e.Node.Tag.Items
                                                items.Items.Add(New ItemEntry With {.Item = it})
                                            Next
                                        End Sub
        AddHandler items.SelectedIndexChanged, Sub()
                                                   explorer.ClearSelection()
                                                   If items.SelectedItem IsNot Nothing Then explorer.AddToSelection(CType(items.SelectedItem, ItemEntry).Item)
                                               End Sub
        AddHandler items.DoubleClick, Sub()
                                          If items.SelectedItem Is Nothing Then Return
                                          Dim it = CType(items.SelectedItem, ItemEntry).Item
                                          ' Outlook marks a mail read as the user opens it (ItemChange follows)
                                          If TypeOf it Is OutlookInterop.MailItem AndAlso it.UnRead Then it.UnRead = False : it.Save()
                                          it.Display()
                                      End Sub
    End Sub

    ' Opens a document (Word) or workbook (Excel) in the host application, as a file given to it.
    Public Sub Open(path As String)
        If _kind = "Word" Then
            _word.Documents.Open(path)
        ElseIf _kind = "Excel" Then
            _excel.Workbooks.Open(IO.Path.GetFullPath(path))
        End If
    End Sub

    ' Opens a mailbox item (by EntryID) in its window, as the user has it open in Outlook.
    Public Sub OpenItem(entryId As String)
        Application.Inspectors.Add(Application.Session.GetItemFromID(entryId)).Display()
    End Sub

    Private Sub ShowDocument()
        ' shown again, Excel's window shows the workbooks as they are now
        If _excel IsNot Nothing AndAlso _excel.Visible Then _excel.Visible = True
        If _word Is Nothing Then Return
        Dim doc = _word.Documents.Cast(Of Microsoft.Office.Interop.Word.Document)().LastOrDefault()
        _document.Text = If(doc Is Nothing, "", _word.ActiveDocument.FullName & vbCrLf & vbCrLf & _word.ActiveDocument.Content.Text.Replace(ChrW(11), vbCrLf).Replace(vbCr, vbCrLf))
    End Sub

    Private Class ItemEntry
        Public Item As Object

        Public Overrides Function ToString() As String
            Return CStr(If(TypeOf Item Is OutlookInterop.ContactItem, Item.FullName, Item.Subject))
        End Function
    End Class

    ' Closing the window: Word closes its documents, Excel ends, then Shutdown of every add-in, then Outlook's Quit.
    Public Sub Shutdown()
        If _shutDown Then Return
        _shutDown = True
        _word?.Quit()
        _excel?.Quit()
        For Each addIn In AddIns
            addIn.HostStop()
        Next
        AddIns.Clear()
        Application.Quit()
    End Sub

    ' the control a ribbon callback gets: Context is the active inspector, else the active explorer
    Private Class HostRibbonControl
        Implements IRibbonControl
        Private ReadOnly _host As Host

        Public Sub New(id As String, tag As String, host As Host)
            Me.Id = id
            Me.Tag = tag
            _host = host
        End Sub

        Public ReadOnly Property Id As String Implements IRibbonControl.Id
        Public ReadOnly Property Tag As String Implements IRibbonControl.Tag

        Public ReadOnly Property Context As Object Implements IRibbonControl.Context
            Get
                Return _host.Application.ActiveWindow()
            End Get
        End Property
    End Class

    ' the ribbon's UI handle: the host's buttons do not change, so invalidating redraws nothing
    Private Class HostRibbonUI
        Implements IRibbonUI

        Public Sub Invalidate() Implements IRibbonUI.Invalidate
        End Sub

        Public Sub InvalidateControl(ControlID As String) Implements IRibbonUI.InvalidateControl
        End Sub
    End Class
End Class
