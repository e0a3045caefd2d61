Namespace My.Resources

    ''' <summary>
    ''' The program's resources (My Project\Resources.resx).
    ''' </summary>
    Friend Module Resources

        Private mvarResourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If mvarResourceManager Is Nothing Then
                    mvarResourceManager = New Global.System.Resources.ResourceManager("yLaunch2.Resources", GetType(Resources).Assembly)
                End If
                Return mvarResourceManager
            End Get
        End Property

        ''' <summary>
        ''' The picture of the start-up window.
        ''' </summary>
        Friend ReadOnly Property yLaunch2Splash() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("yLaunch2Splash"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
