Namespace My.Resources

    ''' <summary>
    ''' The program's bitmaps, read from Resources.resx.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("lorvovia.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Files_icon_12x12() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Files_icon_12x12"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Tool_Copy_icon_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Tool_Copy_icon_16x16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Log_Out_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Log_Out_16x16"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
