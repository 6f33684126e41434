Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The program's resources (My Project\Resources.resx).</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("DorviRio.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property collpase() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("collpase"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property dashboard() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("dashboard"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property expanda() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("expanda"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property plus() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("plus"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>The XML schema of a station's BeltaDor_Response envelope.</summary>
        Friend ReadOnly Property VersionCheck() As String
            Get
                Return ResourceManager.GetString("VersionCheck")
            End Get
        End Property

        Friend ReadOnly Property warn_icon() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("warn_icon"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property wheel() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("wheel"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
