Namespace My.Resources

    ''' <summary>
    ''' The library's images (My Project\Resources.resx): scrollbar arrows and thumb pieces.
    ''' </summary>
    Friend Module Resources

        Private mvarResourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If mvarResourceManager Is Nothing Then
                    mvarResourceManager = New Global.System.Resources.ResourceManager("LibLorbetoControls.Resources", GetType(Resources).Assembly)
                End If
                Return mvarResourceManager
            End Get
        End Property

        Friend ReadOnly Property uparrow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("uparrow"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property downarrow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("downarrow"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property leftarrow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("leftarrow"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rightarrow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("rightarrow"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property thumbtop() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("thumbtop"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property thumbspantop() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("thumbspantop"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property thumbmiddle() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("thumbmiddle"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property thumbspanbottom() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("thumbspanbottom"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property thumbbottom() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("thumbbottom"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
