' Stand-in for Managed DirectX 9: Resource, the base of every device resource. It keeps its device and its
' priority.
Namespace Microsoft.DirectX.Direct3D

    Partial Public MustInherit Class Resource
        Implements IDisposable

        Private ownerDevice As Device
        Private priorityValue As Integer
        Private isDisposed As Boolean

        Public Event Disposing As EventHandler

        Friend Sub New()
        End Sub

        Friend Sub New(ByVal device As Device)
            ownerDevice = device
        End Sub

        Public ReadOnly Property Device As Device
            Get
                Return ownerDevice
            End Get
        End Property

        Public Property Priority As Integer
            Get
                Return priorityValue
            End Get
            Set(ByVal value As Integer)
                priorityValue = value
            End Set
        End Property

        Public ReadOnly Property Disposed As Boolean
            Get
                Return isDisposed
            End Get
        End Property

        ''' <summary>
        ''' Only raises Disposing once and sets the flag; the real Resource also releases its
        ''' Direct3D object.
        ''' </summary>
        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            If isDisposed Then Return
            RaiseEvent Disposing(Me, EventArgs.Empty)
            isDisposed = True
        End Sub

    End Class

End Namespace
