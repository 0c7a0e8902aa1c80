Option Strict On
Option Explicit On

''' <summary>
''' The Globals class is used as a container to 
''' expose various Office or VSTO related objects 
''' in the global namespace of the project to make 
''' them easier to access.
''' </summary>
<Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "11.0.0.0")> _
Partial Friend NotInheritable Class Globals

    Private Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Returns the object model root of the current host application.
    ''' </summary>
    ''' <value>The object model root of the current host application.</value>
    ''' <remarks>Use this object to programatically access all of the 
    ''' host application's API (for example, when handling events).</remarks>
    Friend Shared Property ThisAddIn() As ThisAddIn
        Get
            Return _ThisAddIn
        End Get
        Set(ByVal value As ThisAddIn)
            If (_ThisAddIn Is Nothing) Then
                _ThisAddIn = value
            Else
                Throw New System.NotSupportedException
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the instance of the Outlook.Factory.
    ''' </summary>
    ''' <value>The instance of the Outlook.Factory defined by the Add-in.</value>
    ''' <remarks></remarks>
    Friend Shared Property Factory() As Global.Microsoft.Office.Tools.Outlook.Factory
        Get
            Return _factory
        End Get
        Set(ByVal value As Microsoft.Office.Tools.Outlook.Factory)
            If (_factory Is Nothing) Then
                _factory = value
            Else
                Throw New NotSupportedException
            End If
        End Set
    End Property
    Private Shared _factory As Global.Microsoft.Office.Tools.Outlook.Factory

    ''' <summary>
    ''' Returns the ThisRibbonCollection instance that was created by the VSTO runtime.
    ''' </summary>
    ''' <value>The ThisRibbonCollection instance that was created by the VSTO runtime.</value>
    ''' <remarks>Use this object to programatically access all of the ribbons in the ribbon
    ''' collection or all of the ribbons specified in the manifest of the project.</remarks>
    Friend Shared ReadOnly Property Ribbons() As ThisRibbonCollection
        Get
            If (_ThisRibbonCollection Is Nothing) Then
                _ThisRibbonCollection = New ThisRibbonCollection(_factory.GetRibbonFactory())
            End If
            Return _ThisRibbonCollection
        End Get
    End Property

    ''' <summary>
    ''' Returns the ThisFormRegionCollection instance that contains collections 
    ''' of supported form regions for each type.
    ''' </summary>
    ''' <value>The ThisFormRegionCollection instance that was created by the 
    ''' VSTO runtime.</value>
    Friend Shared ReadOnly Property FormRegions() As ThisFormRegionCollection
        Get
            If (_ThisFormRegionCollection Is Nothing) Then
                _ThisFormRegionCollection = New ThisFormRegionCollection(ThisAddIn.GetFormRegions())
            End If
            Return _ThisFormRegionCollection
        End Get
    End Property
    Private Shared _ThisFormRegionCollection As ThisFormRegionCollection
End Class

<Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend NotInheritable Class ThisFormRegionCollection
    Inherits Global.Microsoft.Office.Tools.Outlook.FormRegionCollectionBase

    Public Sub New(ByVal list As System.Collections.Generic.IList(Of Global.Microsoft.Office.Tools.Outlook.IFormRegion))
        MyBase.New(list)
    End Sub

    Default Friend Overloads ReadOnly Property Item(ByVal explorer As Global.Microsoft.Office.Interop.Outlook.Explorer) As WindowFormRegionCollection
        Get
            Return CType(Globals.ThisAddIn.GetFormRegions(explorer, GetType(WindowFormRegionCollection)), WindowFormRegionCollection)
        End Get
    End Property

    Default Friend Overloads ReadOnly Property Item(ByVal inspector As Global.Microsoft.Office.Interop.Outlook.Inspector) As WindowFormRegionCollection
        Get
            Return CType(Globals.ThisAddIn.GetFormRegions(inspector, GetType(WindowFormRegionCollection)), WindowFormRegionCollection)
        End Get
    End Property
End Class

<Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend NotInheritable Class WindowFormRegionCollection
    Inherits Global.Microsoft.Office.Tools.Outlook.FormRegionCollectionBase

    Public Sub New(ByVal list As System.Collections.Generic.IList(Of Global.Microsoft.Office.Tools.Outlook.IFormRegion))
        MyBase.New(list)
    End Sub
End Class
