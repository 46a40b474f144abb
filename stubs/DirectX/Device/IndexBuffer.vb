' Stand-in for Managed DirectX 9: IndexBuffer, keeping the 16- or 32-bit indices written into it.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class IndexBuffer
        Inherits Resource

        Friend Store As BufferStore
        Private indexType As Type

        Public Sub New(ByVal typeIndexType As Type, ByVal numberIndices As Integer, ByVal device As Device, ByVal usage As Usage, ByVal pool As Pool)
            MyBase.New(device)
            indexType = If(StructBytes.SizeOfType(typeIndexType) = 4, GetType(Integer), GetType(Short))
            Store = New BufferStore(numberIndices * StructBytes.SizeOfType(indexType))
        End Sub

        Public Sub New(ByVal device As Device, ByVal sizeOfBufferInBytes As Integer, ByVal usage As Usage, ByVal pool As Pool, ByVal sixteenBitIndices As Boolean)
            MyBase.New(device)
            indexType = If(sixteenBitIndices, GetType(Short), GetType(Integer))
            Store = New BufferStore(sizeOfBufferInBytes)
        End Sub

        ''' <summary>The index bytes (for the other stand-in types).</summary>
        Friend Property Data As Byte()
            Get
                Return Store.Data
            End Get
            Set(ByVal value As Byte())
                Store.Data = value
            End Set
        End Property

        ''' <summary>True when the indices are 16-bit.</summary>
        Friend ReadOnly Property IsSixteenBit As Boolean
            Get
                Return indexType Is GetType(Short)
            End Get
        End Property

        Public Function Lock(ByVal offsetToLock As Integer, ByVal sizeToLock As Integer, ByVal flags As LockFlags) As GraphicsStream
            Return Store.LockStream(offsetToLock, sizeToLock, flags)
        End Function

        Public Function Lock(ByVal offsetToLock As Integer, ByVal flags As LockFlags) As Array
            Return Store.LockArray(offsetToLock, indexType, flags, Nothing)
        End Function

        Public Function Lock(ByVal offsetToLock As Integer, ByVal typeIndex As Type, ByVal flags As LockFlags, ByVal ParamArray ranks As Integer()) As Array
            Return Store.LockArray(offsetToLock, typeIndex, flags, ranks)
        End Function

        Public Sub Unlock()
            Store.Unlock()
        End Sub

        Public Sub SetData(ByVal data As Object, ByVal lockAtOffset As Integer, ByVal flags As LockFlags)
            Store.SetData(data, lockAtOffset)
        End Sub
    End Class

End Namespace
