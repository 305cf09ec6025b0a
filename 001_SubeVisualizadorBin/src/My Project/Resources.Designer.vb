Namespace My.Resources

    ''' <summary>
    ''' The project's own images (My Project\Resources.resx).
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("SubeVisualizadorBin.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property abrir() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("abrir"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property salir_chico() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("salir_chico"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
