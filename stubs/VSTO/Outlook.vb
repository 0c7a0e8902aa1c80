' Stand-in for the Visual Studio Tools for Office Outlook classes (Microsoft.Office.Tools.Outlook):
' the Outlook add-in base, form regions, their factories, manifests and attributes. The host
' (stubs/OfficeHost) finds the factories by their attributes, creates the regions in an item's
' window and raises FormRegionShowing/FormRegionClosed.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Forms
Imports OutlookInterop = Microsoft.Office.Interop.Outlook

Namespace Microsoft.Office.Tools.Outlook

    Public Interface Factory
        Inherits Microsoft.Office.Tools.Factory
        Function CreateFormRegionManifest() As FormRegionManifest
        Function CreateFormRegionInitializingEventArgs(outlookItem As Object, formRegionMode As OutlookInterop.OlFormRegionMode, formRegionSize As OutlookInterop.OlFormRegionSize, cancel As Boolean) As FormRegionInitializingEventArgs
    End Interface

    Public MustInherit Class OutlookAddInBase
        Inherits AddInBase

        ' the regions open in this add-in's windows
        Friend ReadOnly OpenRegions As New List(Of IFormRegion)

        Protected Sub New(factory As Factory, serviceProvider As IServiceProvider, primaryCookie As String, identifier As String)
            MyBase.New(factory, serviceProvider, primaryCookie, identifier)
        End Sub

        Public Function GetFormRegions() As IList(Of IFormRegion)
            Return OpenRegions.ToList()
        End Function

        ' the regions open in one explorer or inspector, as the given collection type
        Public Function GetFormRegions(windowOrInspector As Object, type As Type) As FormRegionCollectionBase
            Dim list As IList(Of IFormRegion) = OpenRegions.Where(Function(r) TypeOf r Is FormRegionBase AndAlso CType(r, FormRegionBase).Window Is windowOrInspector).ToList()
            Return CType(Activator.CreateInstance(type, list), FormRegionCollectionBase)
        End Function
    End Class

    Public Interface IFormRegion
        Property Factory As IFormRegionFactory
        ReadOnly Property OutlookFormRegion As OutlookInterop.FormRegion
        ReadOnly Property OutlookItem As Object
    End Interface

    Public Delegate Sub FormRegionInitializingEventHandler(sender As Object, e As FormRegionInitializingEventArgs)

    Public Interface IFormRegionFactory
        Event FormRegionInitializing As FormRegionInitializingEventHandler
        ReadOnly Property Manifest As FormRegionManifest
        ReadOnly Property Kind As FormRegionKindConstants
        Function CreateFormRegion(formRegion As OutlookInterop.FormRegion) As IFormRegion
        Function GetFormRegionStorage(outlookItem As Object, formRegionMode As OutlookInterop.OlFormRegionMode, formRegionSize As OutlookInterop.OlFormRegionSize) As Byte()
        Function IsDisplayedForItem(outlookItem As Object, formRegionMode As OutlookInterop.OlFormRegionMode, formRegionSize As OutlookInterop.OlFormRegionSize) As Boolean
    End Interface

    ' A Windows Forms form region: a user control that the host places in the item's window.
    Public Class FormRegionBase
        Inherits UserControl
        Implements IFormRegion

        Private ReadOnly _formRegion As OutlookInterop.FormRegion
        Friend Window As Object

        Protected Sub New(factory As Microsoft.Office.Tools.Outlook.Factory, formRegion As OutlookInterop.FormRegion)
            _formRegion = formRegion
        End Sub

        Public Event FormRegionShowing As EventHandler
        Public Event FormRegionClosed As EventHandler

        Public Property Factory As IFormRegionFactory Implements IFormRegion.Factory

        Public ReadOnly Property OutlookFormRegion As OutlookInterop.FormRegion Implements IFormRegion.OutlookFormRegion
            Get
                Return _formRegion
            End Get
        End Property

        Public ReadOnly Property OutlookItem As Object Implements IFormRegion.OutlookItem
            Get
                Return _formRegion?.Item
            End Get
        End Property

        Friend Sub HostShowing()
            RaiseEvent FormRegionShowing(Me, EventArgs.Empty)
        End Sub

        Friend Sub HostClosed()
            RaiseEvent FormRegionClosed(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class FormRegionCollectionBase
        Inherits ReadOnlyCollection(Of IFormRegion)

        Public Sub New(list As IList(Of IFormRegion))
            MyBase.New(list)
        End Sub
    End Class

    Public Class FormRegionManifest
        Friend Sub New()
        End Sub

        Public Property FormRegionName As String
        Public Property FormRegionType As FormRegionType = FormRegionType.Adjoining
        Public Property LoadLegacyForm As Boolean
    End Class

    Public Class FormRegionInitializingEventArgs
        Inherits CancelEventArgs

        Friend Sub New(outlookItem As Object, formRegionMode As OutlookInterop.OlFormRegionMode, formRegionSize As OutlookInterop.OlFormRegionSize, cancel As Boolean)
            MyBase.New(cancel)
            Me.OutlookItem = outlookItem
            Me.FormRegionMode = formRegionMode
            Me.FormRegionSize = formRegionSize
        End Sub

        Public ReadOnly Property OutlookItem As Object
        Public ReadOnly Property FormRegionMode As OutlookInterop.OlFormRegionMode
        Public ReadOnly Property FormRegionSize As OutlookInterop.OlFormRegionSize
    End Class

    Public Enum FormRegionKindConstants
        WindowsForms = 0
        Ofs = 1
    End Enum

    Public Enum FormRegionType
        Adjoining = 0
        Replacement = 1
        ReplaceAll = 2
        Separate = 3
    End Enum

    ' the message class(es) whose items show the factory's region
    <AttributeUsage(AttributeTargets.Class, AllowMultiple:=True)>
    Public NotInheritable Class FormRegionMessageClassAttribute
        Inherits Attribute

        Public Const Contact As String = "IPM.Contact"
        Public Const Task As String = "IPM.Task"

        Public Sub New(messageClass As String)
            Me.MessageClass = messageClass
        End Sub

        Public ReadOnly Property MessageClass As String
    End Class

    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class FormRegionNameAttribute
        Inherits Attribute

        Public Sub New(formRegionName As String)
            Me.FormRegionName = formRegionName
        End Sub

        Public ReadOnly Property FormRegionName As String
    End Class
End Namespace
