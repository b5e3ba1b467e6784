Namespace My.Resources

    'The project's resources: My Project/Resources.resx.
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("SSDTweaker.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property btn_buynowCC_LG() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("btn_buynowCC_LG"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
