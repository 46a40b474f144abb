' Stand-in for Managed DirectX 9: Sprite draws nothing; it only checks the order of Begin, Draw2D and End.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Sprite
        Implements IDisposable

        Private begun As Boolean
        Private disposedValue As Boolean

        ''' <summary>
        ''' The device argument is ignored and no D3DX sprite is created, so nothing here depends on
        ''' the device's state, unlike Managed DirectX, whose Sprite wraps a real D3DX object.
        ''' </summary>
        Public Sub New(ByVal device As Device)
        End Sub

        Public Sub Begin(ByVal flags As SpriteFlags)
            If begun Then Throw New InvalidCallException()
            begun = True
        End Sub

        Public Sub Draw2D(ByVal srcTexture As Texture, ByVal srcRectangle As Rectangle, ByVal destinationSize As SizeF, ByVal rotationCenter As PointF, ByVal rotationAngle As Single, ByVal position As PointF, ByVal color As Color)
            If Not begun Then Throw New InvalidCallException()
        End Sub

        Public Sub [End]()
            If Not begun Then Throw New InvalidCallException()
            begun = False
        End Sub

        Public ReadOnly Property Disposed As Boolean
            Get
                Return disposedValue
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            disposedValue = True
        End Sub
    End Class

End Namespace
