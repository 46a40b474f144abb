' Stand-in for Managed DirectX 9: Mesh.TessellateNPatches. Plain stand-in: each face is split into
' segments x segments flat triangles (vertex components interpolated linearly, normals renormalized); it does not
' bend the surface along the normals as N-patches do, quadratic or not.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Mesh

        ''' <summary>
        ''' adjacencyIn is ignored in this stub, unlike Direct3DX, which reads face neighbours from
        ''' it when it is given. Here a point on an edge is shared only between faces that name the
        ''' same two vertex indices.
        ''' </summary>
        Public Shared Function TessellateNPatches(ByVal mesh As Mesh, ByVal adjacencyIn As Integer(), ByVal numSegs As Single, ByVal quadraticInterpolation As Boolean) As Mesh
            Dim s As Integer = Math.Max(1, CInt(Math.Round(numSegs)))
            Dim indices As Integer() = mesh.ReadIndices()
            Dim source As Byte() = mesh.vb.Data
            Dim stride As Integer = mesh.stride
            Dim elems As List(Of VertexElement) = MeshLayout.Elements(mesh.vertexDecl)
            Dim vertices As New List(Of Byte())
            Dim vertexOf As New Dictionary(Of String, Integer)
            For v As Integer = 0 To mesh.NumberVertices - 1
                Dim copy(stride - 1) As Byte
                Buffer.BlockCopy(source, v * stride, copy, 0, stride)
                vertices.Add(copy)
            Next
            Dim newIndices As New List(Of Integer)
            Dim newAttributes As New List(Of Integer)
            ' A point of face (a, b, c) at grid step (i, j): weights (s - i - j, i, j) / s; points on an edge are shared.
            Dim point = Function(a As Integer, b As Integer, c As Integer, i As Integer, j As Integer) As Integer
                            Dim parts As New SortedDictionary(Of Integer, Integer)
                            For Each pair As Integer() In New Integer()() {New Integer() {a, s - i - j}, New Integer() {b, i}, New Integer() {c, j}}
                                If pair(1) = 0 Then Continue For
                                If parts.ContainsKey(pair(0)) Then parts(pair(0)) += pair(1) Else parts(pair(0)) = pair(1)
                            Next
                            If parts.Count = 1 Then
                                For Each only As Integer In parts.Keys
                                    Return only
                                Next
                            End If
                            Dim key As New System.Text.StringBuilder
                            For Each p As KeyValuePair(Of Integer, Integer) In parts
                                key.Append(p.Key).Append(":"c).Append(p.Value).Append(" "c)
                            Next
                            Dim found As Integer
                            If vertexOf.TryGetValue(key.ToString(), found) Then Return found
                            Dim blended(stride - 1) As Byte
                            For Each e As VertexElement In elems
                                Dim sum(3) As Single
                                For Each p As KeyValuePair(Of Integer, Integer) In parts
                                    Dim values As Single() = MeshLayout.ReadFloats(source, p.Key * stride + e.Offset, e.DeclarationType)
                                    For k As Integer = 0 To 3
                                        sum(k) += values(k) * p.Value / s
                                    Next
                                Next
                                If e.DeclarationUsage = DeclarationUsage.Normal Then
                                    Dim n As New Vector3(sum(0), sum(1), sum(2))
                                    If n.LengthSq() > 0 Then n.Normalize()
                                    sum(0) = n.X : sum(1) = n.Y : sum(2) = n.Z
                                End If
                                MeshLayout.WriteFloats(blended, e.Offset, e.DeclarationType, sum)
                            Next
                            vertices.Add(blended)
                            vertexOf(key.ToString()) = vertices.Count - 1
                            Return vertices.Count - 1
                        End Function
            For f As Integer = 0 To indices.Length \ 3 - 1
                Dim a As Integer = indices(f * 3), b As Integer = indices(f * 3 + 1), c As Integer = indices(f * 3 + 2)
                For j As Integer = 0 To s - 1
                    For i As Integer = 0 To s - 1 - j
                        newIndices.AddRange(New Integer() {point(a, b, c, i, j), point(a, b, c, i + 1, j), point(a, b, c, i, j + 1)})
                        newAttributes.Add(mesh.faceAttributes(f))
                        If i + j < s - 1 Then
                            newIndices.AddRange(New Integer() {point(a, b, c, i + 1, j), point(a, b, c, i + 1, j + 1), point(a, b, c, i, j + 1)})
                            newAttributes.Add(mesh.faceAttributes(f))
                        End If
                    Next
                Next
            Next
            Dim options As MeshFlags = mesh.optionFlags Or If(vertices.Count > 65535, MeshFlags.Use32Bit, CType(0, MeshFlags))
            Dim result As New Mesh(newAttributes.Count, vertices.Count, options, mesh.vertexDecl, mesh.ownerDevice)
            Dim data As Byte() = result.vb.Data
            For v As Integer = 0 To vertices.Count - 1
                Buffer.BlockCopy(vertices(v), 0, data, v * stride, stride)
            Next
            result.WriteIndices(newIndices.ToArray())
            result.faceAttributes = newAttributes.ToArray()
            If mesh.attributeTable.Length > 0 Then result.attributeTable = result.BuildAttributeTable(newIndices.ToArray())
            Return result
        End Function

    End Class

End Namespace
