Namespace My.Resources
    ' Strongly typed access to Resources.resx (the images the forms use).
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("JK_XML2OPT_PZ.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property DOKUMENT_do() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DOKUMENT_do"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property KONFIGURACJA_16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("KONFIGURACJA_16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OK() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OK"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PLUS_16x16() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PLUS_16x16"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
