' Stand-in for the Visual Studio Tools for Office ribbon designer classes
' (Microsoft.Office.Tools.Ribbon): the ribbon a designer builds, its tabs, groups and controls.
' The host shows each clickable control as a button and raises its Click event.
Imports System.ComponentModel
Imports System.Drawing
Imports Microsoft.Office.Core

Namespace Microsoft.Office.Tools.Ribbon

    Public Interface IRibbonExtension
    End Interface

    Public Delegate Sub RibbonUIEventHandler(sender As Object, e As RibbonUIEventArgs)
    Public Delegate Sub RibbonControlEventHandler(sender As Object, e As RibbonControlEventArgs)

    Public Class RibbonUIEventArgs
        Inherits EventArgs

        Friend Sub New(ribbonUI As IRibbonUI)
            Me.RibbonUI = ribbonUI
        End Sub

        Public ReadOnly Property RibbonUI As IRibbonUI
    End Class

    Public Class RibbonControlEventArgs
        Inherits EventArgs

        Friend Sub New(control As RibbonControl)
            Me.Control = control
        End Sub

        Public ReadOnly Property Control As RibbonControl
    End Class

    Public Class RibbonBase
        Inherits Component
        Implements IRibbonExtension

        Protected Sub New(factory As RibbonFactory)
            Me.Factory = factory
            factory.Host?.Ribbons.Add(Me)
        End Sub

        Public ReadOnly Property Factory As RibbonFactory
        Public Property Name As String
        Public Property RibbonType As String
        Public ReadOnly Property Tabs As IList(Of RibbonTab) = New List(Of RibbonTab)
        Public Property RibbonUI As IRibbonUI
        Public Property Context As Object

        Public Event Load As RibbonUIEventHandler

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub

        Public Sub PerformLayout()
        End Sub

        Friend Sub HostLoad(ui As IRibbonUI)
            RibbonUI = ui
            RaiseEvent Load(Me, New RibbonUIEventArgs(ui))
        End Sub
    End Class

    ' Globals.Ribbons: the ribbons the host made for the add-in
    Public Class RibbonCollectionBase
        Private ReadOnly _factory As RibbonFactory

        Public Sub New(factory As RibbonFactory)
            _factory = factory
        End Sub

        Protected Function GetRibbon(Of T As RibbonBase)() As T
            Return _factory.Host?.Ribbons.OfType(Of T)().FirstOrDefault()
        End Function
    End Class

    Public NotInheritable Class RibbonFactory
        Friend ReadOnly Host As HostFactory

        Friend Sub New(host As HostFactory)
            Me.Host = host
        End Sub

        Public ReadOnly Property RibbonPosition As New RibbonPosition("")

        Public Function CreateRibbonTab() As RibbonTab
            Return New RibbonTab()
        End Function

        Public Function CreateRibbonGroup() As RibbonGroup
            Return New RibbonGroup()
        End Function

        Public Function CreateRibbonButton() As RibbonButton
            Return New RibbonButton()
        End Function

        Public Function CreateRibbonDropDown() As RibbonDropDown
            Return New RibbonDropDown()
        End Function

        Public Function CreateRibbonEditBox() As RibbonEditBox
            Return New RibbonEditBox()
        End Function

        Public Function CreateRibbonDialogLauncher() As RibbonDialogLauncher
            Return New RibbonDialogLauncher()
        End Function
    End Class

    Public Class RibbonPosition
        Friend Sub New(officeId As String)
            Me.OfficeId = officeId
        End Sub

        Public ReadOnly Property OfficeId As String

        Public Function BeforeOfficeId(officeId As String) As RibbonPosition
            Return New RibbonPosition(officeId)
        End Function
    End Class

    Public Enum RibbonControlIdType
        Custom = 0
        Office = 1
    End Enum

    Public Class RibbonControlId
        Friend Sub New()
        End Sub

        Public Property ControlIdType As RibbonControlIdType
        Public Property OfficeId As String
    End Class

    Public MustInherit Class RibbonComponent
        Inherits Component

        Public Property Name As String
        Public Property Tag As Object

        Public Sub SuspendLayout()
        End Sub

        Public Sub ResumeLayout(performLayout As Boolean)
        End Sub

        Public Sub PerformLayout()
        End Sub
    End Class

    Public Class RibbonTab
        Inherits RibbonComponent

        Friend Sub New()
        End Sub

        Public Property Label As String
        Public ReadOnly Property ControlId As New RibbonControlId()
        Public ReadOnly Property Groups As IList(Of RibbonGroup) = New List(Of RibbonGroup)
        Public Property Position As RibbonPosition
    End Class

    Public Class RibbonGroup
        Inherits RibbonComponent

        Friend Sub New()
        End Sub

        Public Property Label As String
        Public ReadOnly Property Items As IList(Of RibbonControl) = New List(Of RibbonControl)
        Public Property DialogLauncher As RibbonDialogLauncher
    End Class

    Public MustInherit Class RibbonControl
        Inherits RibbonComponent

        Public Property Label As String
        Public Property Enabled As Boolean = True
        Public Property Visible As Boolean = True

        ' what the host's button for this control does
        Friend Overridable Sub HostClick()
        End Sub
    End Class

    Public Class RibbonButton
        Inherits RibbonControl

        Friend Sub New()
        End Sub

        Public Property Image As Image
        Public Property ShowImage As Boolean

        Public Event Click As RibbonControlEventHandler

        Friend Overrides Sub HostClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs(Me))
        End Sub
    End Class

    Public Class RibbonDialogLauncher
        Inherits RibbonControl

        Friend Sub New()
        End Sub

        Public Event Click As RibbonControlEventHandler

        Friend Overrides Sub HostClick()
            RaiseEvent Click(Me, New RibbonControlEventArgs(Me))
        End Sub
    End Class

    Public Class RibbonDropDown
        Inherits RibbonControl

        Friend Sub New()
        End Sub
    End Class

    Public Class RibbonEditBox
        Inherits RibbonControl

        Private _text As String

        Friend Sub New()
        End Sub

        Public Event TextChanged As RibbonControlEventHandler

        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                _text = value
                RaiseEvent TextChanged(Me, New RibbonControlEventArgs(Me))
            End Set
        End Property
    End Class
End Namespace
