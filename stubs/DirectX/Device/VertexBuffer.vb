' Stand-in for Managed DirectX 9: VertexBuffer, keeping the vertex bytes written into it (nothing reaches a GPU).
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class VertexBuffer
        Inherits Resource

        Friend Store As BufferStore

        ''' <summary>
        ''' usage, vertexFormat and pool are unused in this stub; Managed DirectX passes them to
        ''' Direct3D, which uses them when creating the buffer.
        ''' </summary>
        Public Sub New(ByVal typeVertexType As Type, ByVal numVerts As Integer, ByVal device As Device, ByVal usage As Usage, ByVal vertexFormat As VertexFormats, ByVal pool As Pool)
            MyBase.New(device)
            Store = New BufferStore(numVerts * StructBytes.SizeOfType(typeVertexType))
        End Sub

        Public Sub New(ByVal device As Device, ByVal sizeOfBufferInBytes As Integer, ByVal usage As Usage, ByVal vertexFormat As VertexFormats, ByVal pool As Pool)
            MyBase.New(device)
            Store = New BufferStore(sizeOfBufferInBytes)
        End Sub

        ''' <summary>The vertex bytes (for the other stand-in types).</summary>
        Friend Property Data As Byte()
            Get
                Return Store.Data
            End Get
            Set(ByVal value As Byte())
                Store.Data = value
            End Set
        End Property

        Public Function Lock(ByVal offsetToLock As Integer, ByVal sizeToLock As Integer, ByVal flags As LockFlags) As GraphicsStream
            Return Store.LockStream(offsetToLock, sizeToLock, flags)
        End Function

        Public Function Lock(ByVal offsetToLock As Integer, ByVal typeVertex As Type, ByVal flags As LockFlags, ByVal ParamArray ranks As Integer()) As Array
            Return Store.LockArray(offsetToLock, typeVertex, flags, ranks)
        End Function

        Public Sub Unlock()
            Store.Unlock()
        End Sub

        Public Sub SetData(ByVal data As Object, ByVal lockAtOffset As Integer, ByVal flags As LockFlags)
            Store.SetData(data, lockAtOffset)
        End Sub
    End Class

End Namespace
