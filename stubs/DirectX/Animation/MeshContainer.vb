' Stand-in for Managed DirectX 9: MeshContainer, the mesh of a frame (its data, materials, adjacency and skin),
' with the next container of the same frame.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class MeshContainer
        Private materials As ExtendedMaterial() = New ExtendedMaterial() {}
        Private adjacency As Integer() = New Integer() {}

        Public Property Name As String
        Public Property NextContainer As MeshContainer
        Public Property MeshData As MeshData
        Public Property SkinInformation As SkinInformation

        Public Function GetMaterials() As ExtendedMaterial()
            Return CType(materials.Clone(), ExtendedMaterial())
        End Function

        Public Sub SetMaterials(ByVal value As ExtendedMaterial())
            materials = If(value Is Nothing, New ExtendedMaterial() {}, CType(value.Clone(), ExtendedMaterial()))
        End Sub

        Public Function GetAdjacency() As Integer()
            Return CType(adjacency.Clone(), Integer())
        End Function

        Public Sub SetAdjacency(ByVal value As Integer())
            adjacency = If(value Is Nothing, New Integer() {}, CType(value.Clone(), Integer()))
        End Sub

        ''' <summary>Reads the stream's 32-bit face indices from its start (its position is kept).</summary>
        Public Sub SetAdjacency(ByVal value As GraphicsStream)
            If value Is Nothing Then
                adjacency = New Integer() {}
                Return
            End If
            Dim start As Long = value.Position
            Dim bytes(CInt(value.Length) - 1) As Byte
            value.Position = 0
            value.Read(bytes, 0, bytes.Length)
            value.Position = start
            Dim result(bytes.Length \ 4 - 1) As Integer
            Buffer.BlockCopy(bytes, 0, result, 0, result.Length * 4)
            adjacency = result
        End Sub
    End Class

End Namespace
