Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The add-in's resources (My Project/Resources.resx): the ribbon button images.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("SalesOutlookWord.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property alert_info() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("alert_info"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property MySite() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("MySite"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Role() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Role"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
