Option Strict On
Option Explicit On

Namespace My.Resources
    'The images the forms read, from the embedded resources webconnect.Resources.
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("webconnect.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property autodesk_logo_rgb_color_logo_black_text_medium() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("autodesk_logo_rgb_color_logo_black_text_medium"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Edit_UndoHS() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Edit_UndoHS"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Search() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Search"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property delete() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("delete"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Add_32_green() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Add_32_green"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property model_info() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("model_info"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
