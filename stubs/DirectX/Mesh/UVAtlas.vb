' Stand-in for Managed DirectX 9: UVAtlas and IntegratedMetricTensor. Plain stand-ins: the atlas gives every
' face a chart of its own (the face flattened in its plane, scaled into one cell of a square grid, its corners
' made separate vertices); it does not merge faces into larger charts or minimize stretch. The metric tensor is
' the surface's own (first fundamental form over the face's texture coordinates); the texture's signal is not read.
Namespace Microsoft.DirectX.Direct3D

    Public Delegate Function PercentageCompleteCallback(ByVal percentComplete As Single) As Boolean

    <Flags()> Public Enum ImtWrap
        U = 1
        V = 2
    End Enum

    Partial Public Structure UVAtlasOutput
        Public Property Mesh As Mesh
    End Structure

    Partial Public Class UVAtlas

        ''' <summary>
        ''' Here maxChartNumber, maxStretch, adjacency and imtArray do not change the result, and
        ''' only Mesh is set in the returned output. The DirectX function grows charts across the
        ''' faces that the adjacency array names as neighbors, weights stretch by the metric tensor,
        ''' and keeps to the chart-count and stretch limits.
        ''' </summary>
        Public Shared Function Create(ByVal mesh As Mesh, ByVal maxChartNumber As Integer, ByVal maxStretch As Single, ByVal width As Integer, ByVal height As Integer, ByVal gutter As Single, ByVal textureIndex As Integer, ByVal adjacency As Integer(), ByVal imtArray As Single(), ByVal callback As PercentageCompleteCallback, ByVal callbackFrequency As Single) As UVAtlasOutput
            Dim indices As Integer() = mesh.ReadIndices()
            Dim positions As Vector3() = mesh.ReadPositions()
            Dim faces As Integer = indices.Length \ 3
            Dim result As Mesh = New Mesh(faces, faces * 3, mesh.optionFlags Or If(faces * 3 > 65535, MeshFlags.Use32Bit, CType(0, MeshFlags)), mesh.vertexDecl, mesh.ownerDevice)
            Dim sources(faces * 3 - 1) As Integer
            Array.Copy(indices, sources, sources.Length)
            result.vb.Data = mesh.vb.Data
            result.CopyVertices(sources)
            Dim tex As VertexElement? = MeshLayout.Find(mesh.vertexDecl, DeclarationUsage.TextureCoordinate, textureIndex)
            Dim cells As Integer = Math.Max(1, CInt(Math.Ceiling(Math.Sqrt(faces))))
            Dim cell As Single = 1.0F / cells
            Dim margin As Single = Math.Min(cell / 4, gutter / Math.Max(1, Math.Max(width, height)))
            Dim data As Byte() = result.vb.Data
            For f As Integer = 0 To faces - 1
                Dim a As Vector3 = positions(indices(f * 3)), b As Vector3 = positions(indices(f * 3 + 1)), c As Vector3 = positions(indices(f * 3 + 2))
                Dim axisU As Vector3 = b - a
                If axisU.LengthSq() = 0 Then axisU = New Vector3(1, 0, 0)
                axisU.Normalize()
                Dim normal As Vector3 = Vector3.Cross(b - a, c - a)
                Dim axisV As Vector3 = If(normal.LengthSq() = 0, New Vector3(0, 1, 0), Vector3.Normalize(Vector3.Cross(normal, axisU)))
                Dim flat As Single()() = {New Single() {0, 0}, New Single() {Vector3.Dot(b - a, axisU), Vector3.Dot(b - a, axisV)}, New Single() {Vector3.Dot(c - a, axisU), Vector3.Dot(c - a, axisV)}}
                Dim minU As Single = Math.Min(0, Math.Min(flat(1)(0), flat(2)(0))), minV As Single = Math.Min(0, Math.Min(flat(1)(1), flat(2)(1)))
                Dim span As Single = Math.Max(Math.Max(0, Math.Max(flat(1)(0), flat(2)(0))) - minU, Math.Max(0, Math.Max(flat(1)(1), flat(2)(1))) - minV)
                Dim scale As Single = If(span > 0, (cell - 2 * margin) / span, 0)
                Dim originU As Single = (f Mod cells) * cell + margin, originV As Single = (f \ cells) * cell + margin
                If tex.HasValue Then
                    For k As Integer = 0 To 2
                        Dim uv As Single() = {originU + (flat(k)(0) - minU) * scale, originV + (flat(k)(1) - minV) * scale, 0, 0}
                        MeshLayout.WriteFloats(data, (f * 3 + k) * result.stride + tex.Value.Offset, tex.Value.DeclarationType, uv)
                    Next
                End If
                If callback IsNot Nothing AndAlso (f = faces - 1 OrElse (callbackFrequency > 0 AndAlso f Mod Math.Max(1, CInt(faces * callbackFrequency)) = 0)) Then
                    callback(CSng((f + 1) / faces))
                End If
            Next
            result.WriteIndices(MeshOps.Identity(faces * 3))
            result.faceAttributes = CType(mesh.faceAttributes.Clone(), Integer())
            If mesh.attributeTable.Length > 0 Then result.attributeTable = result.BuildAttributeTable(MeshOps.Identity(faces * 3))
            Return New UVAtlasOutput With {.Mesh = result}
        End Function

    End Class

    Partial Public Class IntegratedMetricTensor

        ''' <summary>Three floats a face: the metric tensor (E, F, G) of the surface over the face's texture coordinates.</summary>
        Public Shared Function ComputeFromTexture(ByVal mesh As Mesh, ByVal texture As Texture, ByVal textureIndex As Integer, ByVal options As ImtWrap, ByVal callback As PercentageCompleteCallback) As GraphicsStream
            ' Here options does not change the result. In DirectX the wrap flags decide how the
            ' texture is sampled across its U and V edges.
            Dim indices As Integer() = mesh.ReadIndices()
            Dim positions As Vector3() = mesh.ReadPositions()
            Dim tex As VertexElement? = MeshLayout.Find(mesh.vertexDecl, DeclarationUsage.TextureCoordinate, textureIndex)
            Dim faces As Integer = indices.Length \ 3
            Dim values(faces * 3 - 1) As Single
            Dim data As Byte() = mesh.vb.Data
            For f As Integer = 0 To faces - 1
                If Not tex.HasValue Then Continue For
                Dim uv(2)() As Single
                For k As Integer = 0 To 2
                    uv(k) = MeshLayout.ReadFloats(data, indices(f * 3 + k) * mesh.stride + tex.Value.Offset, tex.Value.DeclarationType)
                Next
                Dim e1 As Vector3 = positions(indices(f * 3 + 1)) - positions(indices(f * 3)), e2 As Vector3 = positions(indices(f * 3 + 2)) - positions(indices(f * 3))
                Dim du1 As Single = uv(1)(0) - uv(0)(0), dv1 As Single = uv(1)(1) - uv(0)(1), du2 As Single = uv(2)(0) - uv(0)(0), dv2 As Single = uv(2)(1) - uv(0)(1)
                Dim det As Single = du1 * dv2 - du2 * dv1
                If Math.Abs(det) < 1.0E-12F Then Continue For
                Dim pu As Vector3 = (e1 * dv2 - e2 * dv1) * (1 / det), pv As Vector3 = (e2 * du1 - e1 * du2) * (1 / det)
                Dim area As Single = Math.Abs(det) / 2
                values(f * 3) = Vector3.Dot(pu, pu) * area
                values(f * 3 + 1) = Vector3.Dot(pu, pv) * area
                values(f * 3 + 2) = Vector3.Dot(pv, pv) * area
            Next
            If callback IsNot Nothing Then callback(1)
            Dim bytes(values.Length * 4 - 1) As Byte
            Buffer.BlockCopy(values, 0, bytes, 0, bytes.Length)
            Return New GraphicsStream(bytes)
        End Function

    End Class

End Namespace
