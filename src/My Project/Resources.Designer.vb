Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The project's images: the faculty logos shown on the capture screens.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("CapturaCalificaciones.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property logo_medicinaPng() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("logo_medicinaPng"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Derecho() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Derecho"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
