' Stand-in for Managed DirectX 9: Line draws nothing; it keeps its width, pattern and antialias settings and
' checks Begin/End order.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Line
        Implements IDisposable

        Private begun As Boolean
        Private disposedValue As Boolean

        ''' <summary>
        ''' The device argument is ignored in this stub, unlike Managed DirectX, where the line
        ''' object is created on that device.
        ''' </summary>
        Public Sub New(ByVal device As Device)
        End Sub

        Public Property Width As Single = 1
        Public Property Antialias As Boolean
        Public Property GlLines As Boolean
        Public Property Pattern As Integer = -1
        Public Property PatternScale As Single = 1

        Public Sub Begin()
            If begun Then Throw New InvalidCallException()
            begun = True
        End Sub

        Public Sub Draw(ByVal vertexList As Vector2(), ByVal color As Color)
            Draw(vertexList, color.ToArgb())
        End Sub

        Public Sub Draw(ByVal vertexList As Vector2(), ByVal color As Integer)
            If vertexList Is Nothing OrElse vertexList.Length < 2 Then Throw New InvalidCallException()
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
