' OfficeHost: the ribbon XML controls beyond plain buttons. A dynamicMenu asks getContent for its
' menu when pressed (its buttons then answer --click too); an editBox or comboBox calls onChange with
' its text; every control shows only while the getVisible callbacks of its own, its group's and its
' tab's say so, asked again when the explorer switches folder or selection and when the window is
' activated (a contextMenu's controls get the explorer's selection as Context, and show only while
' something is selected; ContextMenuFolder's get its folder).
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Microsoft.Office.Core
Imports OutlookInterop = Microsoft.Office.Interop.Outlook

Partial Public Class Host
    Private ReadOnly _visibility As New List(Of XmlVisibility)

    Private Class XmlVisibility
        Public Ext As IRibbonExtensibility
        Public Element As XElement
        Public Callbacks As String()
    End Class

    ' the control a getVisible callback of a context menu gets
    Private Class ContextRibbonControl
        Implements IRibbonControl
        Private ReadOnly _context As Func(Of Object)

        Public Sub New(id As String, tag As String, context As Func(Of Object))
            Me.Id = id
            Me.Tag = tag
            _context = context
        End Sub

        Public ReadOnly Property Id As String Implements IRibbonControl.Id
        Public ReadOnly Property Tag As String Implements IRibbonControl.Tag

        Public ReadOnly Property Context As Object Implements IRibbonControl.Context
            Get
                Return _context()
            End Get
        End Property
    End Class

    Private Sub AddXmlControls(ext As IRibbonExtensibility, doc As XDocument)
        For Each el In doc.Descendants().Where(Function(x) x.Attribute("id") IsNot Nothing)
            Dim id = CStr(el.Attribute("id"))
            Dim control As New HostRibbonControl(id, CStr(el.Attribute("tag")), Me)
            Dim label = If(CStr(el.Attribute("label")), id)
            If el.Attribute("getContent") IsNot Nothing Then
                Dim getContent = CStr(el.Attribute("getContent"))
                AddButton(id, label & " ▾", Sub() ShowDynamicMenu(ext, id, CStr(Callback(ext, getContent, control, False))))
            ElseIf el.Attribute("onChange") IsNot Nothing Then
                Dim onChange = CStr(el.Attribute("onChange"))
                Dim box As New TextBox With {.Name = id, .Width = 120}
                AddHandler box.KeyDown, Sub(s, e)
                                            If e.KeyCode = Keys.Enter Then CallbackText(ext, onChange, control, box.Text)
                                        End Sub
                AddHandler box.Leave, Sub() CallbackText(ext, onChange, control, box.Text)
                _ribbon.Controls.Add(New Label With {.Name = id & ".Label", .Text = label, .AutoSize = True})
                _ribbon.Controls.Add(box)
            End If
            If _ribbon.Controls.ContainsKey(id) Then
                Dim chain = el.AncestorsAndSelf().Where(Function(a) a.Attribute("getVisible") IsNot Nothing).Select(Function(a) CStr(a.Attribute("getVisible"))).ToArray()
                If chain.Length > 0 Then _visibility.Add(New XmlVisibility With {.Ext = ext, .Element = el, .Callbacks = chain})
            End If
        Next
    End Sub

    ' a menu from getContent's XML: its buttons call their onAction
    Private Sub ShowDynamicMenu(ext As IRibbonExtensibility, id As String, xml As String)
        Dim menu As New ContextMenuStrip()
        If Not String.IsNullOrEmpty(xml) Then
            For Each b In XElement.Parse(xml).Descendants().Where(Function(x) x.Name.LocalName = "button" AndAlso x.Attribute("onAction") IsNot Nothing)
                Dim item As New HostRibbonControl(CStr(b.Attribute("id")), CStr(b.Attribute("tag")), Me)
                Dim onAction = CStr(b.Attribute("onAction"))
                Dim run As Action = Sub() Callback(ext, onAction, item, False)
                _actions(item.Id) = run
                menu.Items.Add(If(CStr(b.Attribute("label")), item.Id), Nothing, Sub() Click(item.Id))
            Next
        End If
        Dim button = _ribbon.Controls(id)
        If button IsNot Nothing AndAlso button.IsHandleCreated Then menu.Show(button, 0, button.Height)
    End Sub

    ' onChange(control, text)
    Private Shared Sub CallbackText(target As Object, name As String, control As IRibbonControl, text As String)
        Dim m = target.GetType().GetMethod(name, BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
        If m Is Nothing Then Throw New MissingMethodException(target.GetType().FullName, name)
        Try
            m.Invoke(target, m.GetParameters().Select(Function(p, i) If(i = 0, CObj(control), If(i = 1, CObj(text), Nothing))).ToArray())
        Catch ex As TargetInvocationException
            Console.Error.WriteLine("Add-in error in " & control.Id & ": " & ex.InnerException.ToString())
        End Try
    End Sub

    Private Sub HookVisibility()
        If _kind = "Outlook" Then
            Dim explorer = Application.ActiveExplorer()
            AddHandler explorer.FolderSwitch, AddressOf RefreshVisibility
            AddHandler explorer.SelectionChange, AddressOf RefreshVisibility
        End If
        AddHandler Window.Activated, Sub() RefreshVisibility()
        RefreshVisibility()
    End Sub

    ' shows each control while all its getVisible callbacks answer True (a failing callback leaves
    ' the control as it is, as Office does)
    Public Sub RefreshVisibility()
        For Each v In _visibility
            Dim id = CStr(v.Element.Attribute("id"))
            Dim menu = v.Element.Ancestors().FirstOrDefault(Function(a) a.Name.LocalName = "contextMenu")
            Dim context As Func(Of Object)
            If menu Is Nothing Then
                context = Function() Application.ActiveWindow()
            ElseIf CStr(menu.Attribute("idMso")) = "ContextMenuFolder" Then
                context = Function() Application.ActiveExplorer().CurrentFolder
            Else
                context = Function() Application.ActiveExplorer().Selection
            End If
            Dim control As New ContextRibbonControl(id, CStr(v.Element.Attribute("tag")), context)
            Try
                ' an item context menu opens on a selection only
                Dim visible = (menu Is Nothing OrElse CStr(menu.Attribute("idMso")) = "ContextMenuFolder" OrElse Application.ActiveExplorer().Selection.Count > 0) AndAlso
                              v.Callbacks.All(Function(name) CBool(Callback(v.Ext, name, control, False)))
                For Each c In {_ribbon.Controls(id), _ribbon.Controls(id & ".Label")}
                    If c IsNot Nothing Then c.Visible = visible
                Next
            Catch ex As Exception
                Console.Error.WriteLine("Add-in error in " & id & " (getVisible): " & ex.Message)
            End Try
        Next
    End Sub
End Class
