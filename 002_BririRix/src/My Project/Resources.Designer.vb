Namespace My.Resources

    ''' <summary>
    ''' The part's own pictures (My Project\Resources.resx): frmWorking's running, success and
    ''' failure images.
    ''' </summary>
    Friend Module Resources
        Private ReadOnly Manager As New Global.System.Resources.ResourceManager("BririRix.Resources", GetType(Resources).Assembly)

        Friend ReadOnly Property ImageClock() As System.Drawing.Bitmap
            Get
                Return CType(Manager.GetObject("ImageClock"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ImageInfo() As System.Drawing.Bitmap
            Get
                Return CType(Manager.GetObject("ImageInfo"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ImageError() As System.Drawing.Bitmap
            Get
                Return CType(Manager.GetObject("ImageError"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
