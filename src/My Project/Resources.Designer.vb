Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' Recursos del modulo (My Project\Resources.resx): las imagenes de los botones.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("modEcom.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property disk() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("disk"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property cross() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("cross"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
