' The program's button images, which this source does not hold: blank placeholder images.
Namespace Global.Holders

    Friend Module Images

        Friend ReadOnly Property AddGreen() As Bitmap
            Get
                ' Every read creates a new 16 by 16 bitmap, which defaults to 32-bit ARGB with all
                ' pixels transparent; each caller gets its own instance, and nothing here disposes
                ' it.
                Return New Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property StartGreen() As Bitmap
            Get
                Return New Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property StopRed() As Bitmap
            Get
                Return New Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property PauseBlue() As Bitmap
            Get
                Return New Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property SkipBlue() As Bitmap
            Get
                Return New Bitmap(16, 16)
            End Get
        End Property

        Friend ReadOnly Property printer() As Bitmap
            Get
                Return New Bitmap(16, 16)
            End Get
        End Property

    End Module

End Namespace
