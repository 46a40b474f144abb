' Stand-in for Managed DirectX 9: BaseMesh, the data a mesh keeps. Vertices and indices live in a VertexBuffer
' and an IndexBuffer of the device stand-in (so mesh.VertexBuffer and LockVertexBuffer share the bytes); each
' face has an attribute id, and the attribute table lists the subsets. Drawing a subset draws nothing.
Namespace Microsoft.DirectX.Direct3D

    ''' <summary>The creation options of a mesh.</summary>
    Partial Public Class MeshOptions
        Private ReadOnly flags As MeshFlags

        Friend Sub New(ByVal flags As MeshFlags)
            Me.flags = flags
        End Sub

        Public ReadOnly Property Value As MeshFlags
            Get
                Return flags
            End Get
        End Property

        Public ReadOnly Property Use32Bit As Boolean
            Get
                Return (flags And MeshFlags.Use32Bit) <> 0
            End Get
        End Property

        Public ReadOnly Property Managed As Boolean
            Get
                Return (flags And MeshFlags.Managed) = MeshFlags.Managed
            End Get
        End Property
    End Class

    Partial Public Class BaseMesh
        Implements IDisposable

        Friend vb As VertexBuffer
        Friend ib As IndexBuffer
        Friend faceAttributes As Integer()
        Friend attributeTable As AttributeRange()
        Friend optionFlags As MeshFlags
        Friend vertexDecl As VertexElement()
        Friend fvf As VertexFormats
        Friend stride As Integer
        Friend ownerDevice As Device
        Private isDisposed As Boolean

        Friend Sub New()
        End Sub

        ''' <summary>Allocates the buffers for numFaces faces and numVertices vertices of the given layout.</summary>
        Friend Sub Allocate(ByVal numFaces As Integer, ByVal numVertices As Integer, ByVal options As MeshFlags, ByVal decl As VertexElement(), ByVal format As VertexFormats, ByVal device As Device)
            optionFlags = options
            vertexDecl = MeshLayout.Ended(decl)
            fvf = format
            stride = MeshLayout.VertexSize(vertexDecl)
            ' A layout without any vertex component (an FVF of 0, say) makes no mesh, nor do zero faces or vertices.
            If stride = 0 OrElse numFaces <= 0 OrElse numVertices <= 0 Then Throw New InvalidCallException()
            ownerDevice = device
            Dim usage As Usage = If((options And MeshFlags.WriteOnly) <> 0, Usage.WriteOnly, Usage.None)
            Dim pool As Pool = If((options And MeshFlags.Managed) <> 0, Pool.Managed, If((options And MeshFlags.SystemMemory) <> 0, Pool.SystemMemory, Pool.Default))
            vb = New VertexBuffer(device, numVertices * stride, usage, format, pool)
            Dim sixteen As Boolean = (options And MeshFlags.Use32Bit) = 0
            ib = New IndexBuffer(device, numFaces * 3 * If(sixteen, 2, 4), usage, pool, sixteen)
            ReDim faceAttributes(numFaces - 1)
            attributeTable = New AttributeRange() {}
        End Sub

#Region "Counts and layout"
        Public ReadOnly Property NumberVertices As Integer
            Get
                If stride = 0 Then Return 0
                Return vb.Data.Length \ stride
            End Get
        End Property

        Public ReadOnly Property NumberFaces As Integer
            Get
                Return faceAttributes.Length
            End Get
        End Property

        Public ReadOnly Property NumberAttributes As Integer
            Get
                Return attributeTable.Length
            End Get
        End Property

        Public ReadOnly Property NumberBytesPerVertex As Integer
            Get
                Return stride
            End Get
        End Property

        Public ReadOnly Property VertexFormat As VertexFormats
            Get
                Return fvf
            End Get
        End Property

        Public ReadOnly Property Declaration As VertexElement()
            Get
                Return CType(vertexDecl.Clone(), VertexElement())
            End Get
        End Property

        Public ReadOnly Property Options As MeshOptions
            Get
                Return New MeshOptions(optionFlags)
            End Get
        End Property

        Public ReadOnly Property Device As Device
            Get
                Return ownerDevice
            End Get
        End Property

        Public ReadOnly Property VertexBuffer As VertexBuffer
            Get
                Return vb
            End Get
        End Property

        Public ReadOnly Property IndexBuffer As IndexBuffer
            Get
                Return ib
            End Get
        End Property

        Public ReadOnly Property Disposed As Boolean
            Get
                Return isDisposed
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Only sets the flag that Disposed reports. The buffers are not released, and the
            ' lock, set-data and draw methods never check the flag, so they keep working after
            ' disposal. The library differs: disposing a mesh there releases the underlying native
            ' mesh.
            isDisposed = True
        End Sub
#End Region

#Region "Buffers"
        Public Function LockVertexBuffer(ByVal flags As LockFlags) As GraphicsStream
            Return vb.Lock(0, 0, flags)
        End Function

        Public Function LockVertexBuffer(ByVal typeVertex As Type, ByVal flags As LockFlags, ByVal ParamArray ranks As Integer()) As Array
            Return vb.Lock(0, typeVertex, flags, ranks)
        End Function

        Public Sub UnlockVertexBuffer()
            vb.Unlock()
        End Sub

        Public Function LockIndexBuffer(ByVal flags As LockFlags) As GraphicsStream
            Return ib.Lock(0, 0, flags)
        End Function

        Public Function LockIndexBuffer(ByVal typeIndex As Type, ByVal flags As LockFlags, ByVal ParamArray ranks As Integer()) As Array
            Return ib.Lock(0, typeIndex, flags, ranks)
        End Function

        Public Sub UnlockIndexBuffer()
            ib.Unlock()
        End Sub

        Public Sub SetVertexBufferData(ByVal data As Object, ByVal flags As LockFlags)
            vb.SetData(data, 0, flags)
        End Sub

        Public Sub SetIndexBufferData(ByVal data As Object, ByVal flags As LockFlags)
            ib.SetData(data, 0, flags)
        End Sub

        Public Function GetAttributeTable() As AttributeRange()
            If attributeTable.Length = 0 Then Return Nothing
            Return CType(attributeTable.Clone(), AttributeRange())
        End Function

        ''' <summary>Draws nothing (there is no renderer).</summary>
        Public Sub DrawSubset(ByVal attributeID As Integer)
        End Sub
#End Region

#Region "Data helpers for the stand-ins"
        ''' <summary>All indices, three a face, as 32-bit values.</summary>
        Friend Function ReadIndices() As Integer()
            Dim data As Byte() = ib.Data
            Dim n As Integer = faceAttributes.Length * 3
            Dim result(n - 1) As Integer
            If ib.IsSixteenBit Then
                For i As Integer = 0 To Math.Min(n, data.Length \ 2) - 1
                    result(i) = BitConverter.ToUInt16(data, i * 2)
                Next
            Else
                Buffer.BlockCopy(data, 0, result, 0, Math.Min(n * 4, data.Length))
            End If
            Return result
        End Function

        ''' <summary>Replaces the indices (and the face count) with these, in the buffer's index size.</summary>
        Friend Sub WriteIndices(ByVal indices As Integer())
            Dim faces As Integer = indices.Length \ 3
            If faces <> faceAttributes.Length Then ReDim Preserve faceAttributes(faces - 1)
            If ib.IsSixteenBit Then
                Dim data(indices.Length * 2 - 1) As Byte
                For i As Integer = 0 To indices.Length - 1
                    data(i * 2) = CByte(indices(i) And &HFF)
                    data(i * 2 + 1) = CByte((indices(i) >> 8) And &HFF)
                Next
                ib.Data = data
            Else
                Dim data(indices.Length * 4 - 1) As Byte
                Buffer.BlockCopy(indices, 0, data, 0, data.Length)
                ib.Data = data
            End If
        End Sub

        ''' <summary>The byte offset of an element in a vertex, or -1.</summary>
        Friend Function ElementOffset(ByVal usage As DeclarationUsage, ByVal index As Integer) As Integer
            Dim e As VertexElement? = MeshLayout.Find(vertexDecl, usage, index)
            If e.HasValue Then Return e.Value.Offset
            Return -1
        End Function

        Friend Function ReadPositions() As Vector3()
            Dim n As Integer = NumberVertices
            Dim result(n - 1) As Vector3
            Dim off As Integer = ElementOffset(DeclarationUsage.Position, 0)
            If off < 0 Then off = ElementOffset(DeclarationUsage.PositionTransformed, 0)
            If off < 0 Then Return result
            Dim data As Byte() = vb.Data
            For i As Integer = 0 To n - 1
                result(i) = MeshLayout.ReadVector3(data, i * stride + off)
            Next
            Return result
        End Function

        ''' <summary>Rebuilds the vertices: new vertex i is a copy of old vertex sources(i).</summary>
        Friend Sub CopyVertices(ByVal sources As Integer())
            Dim oldData As Byte() = vb.Data
            Dim newData(sources.Length * stride - 1) As Byte
            For i As Integer = 0 To sources.Length - 1
                Buffer.BlockCopy(oldData, sources(i) * stride, newData, i * stride, stride)
            Next
            vb.Data = newData
        End Sub

        ''' <summary>Keeps the vertices listed in keep (old indices, in the new order) and remaps the indices to them.</summary>
        Friend Sub RemapVertices(ByVal keep As Integer(), ByVal indices As Integer())
            Dim newIndexOf As New Dictionary(Of Integer, Integer)
            For i As Integer = 0 To keep.Length - 1
                If Not newIndexOf.ContainsKey(keep(i)) Then newIndexOf(keep(i)) = i
            Next
            For i As Integer = 0 To indices.Length - 1
                indices(i) = newIndexOf(indices(i))
            Next
            CopyVertices(keep)
            WriteIndices(indices)
        End Sub
#End Region

    End Class

End Namespace
