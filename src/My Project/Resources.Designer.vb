Namespace My.Resources

    ''' <summary>
    ''' Strongly typed access to My Project\Resources.resx: the images and sounds the add-in uses.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("FentaNor.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property toolCollectData() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("toolCollectData"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property play() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("play"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property _stop() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("_stop"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property record() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("record"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property pause() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("pause"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property beep1() As System.IO.Stream
            Get
                Return ResourceManager.GetStream("beep1")
            End Get
        End Property

        Friend ReadOnly Property beep2() As System.IO.Stream
            Get
                Return ResourceManager.GetStream("beep2")
            End Get
        End Property

        Friend ReadOnly Property beepbeep() As System.IO.Stream
            Get
                Return ResourceManager.GetStream("beepbeep")
            End Get
        End Property
    End Module
End Namespace
