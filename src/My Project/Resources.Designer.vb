Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to the add-in's images and sound in My Project\Resources.resx.
    ''' </summary>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("WeldeRex.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property AutoBackup() As System.IO.UnmanagedMemoryStream
            Get
                Return ResourceManager.GetStream("AutoBackup")
            End Get
        End Property

        Friend ReadOnly Property Help() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Help"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Info() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Info"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OpenBackupFolder() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OpenBackupFolder"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Options() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Options"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Toggle_OFF() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Toggle_OFF"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Toggle_ON() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Toggle_ON"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
