'------------------------------------------------------------------------------
' Strongly typed access to My Project/Resources.resx (what the resource designer generates).
'------------------------------------------------------------------------------
Option Strict On
Option Explicit On

Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property disclaimer() As String
            Get
                Return ResourceManager.GetString("disclaimer", Culture)
            End Get
        End Property

        Friend ReadOnly Property find_1196_16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("find_1196_16", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property logo_trasparente() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_trasparente", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property sfondo_about() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("sfondo_about", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
