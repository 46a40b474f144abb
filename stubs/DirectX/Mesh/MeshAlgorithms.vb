' Stand-in for Managed DirectX 9: what a mesh computes from its data: Clone (between vertex layouts),
' ComputeNormals, ComputeTangent, ray Intersect/IntersectSubset, adjacency from point representatives or
' from positions within an epsilon.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class BaseMesh

#Region "Clone"
        ''' <summary>
        ''' Turns a mesh's raw vertex bytes, indices and attributes into derived data: clones in
        ''' other layouts, normals, tangents, ray hits and adjacency. MeshOps does the array work.
        ''' PointReps feeds AdjacencyFromReps, so positions become adjacency. RepsFromAdjacency goes
        ''' the other way so that ComputeNormals can share normals across an adjacency. FindBowties
        ''' serves the Validate and Clean methods of Mesh. Faces whose indices are out of range are
        ''' skipped through FaceInRange in ComputeNormals, ray tests and AdjacencyFromReps.
        ''' </summary>
        Public Function Clone(ByVal options As MeshFlags, ByVal declaration As VertexElement(), ByVal device As Device) As Mesh
            Dim result As New Mesh(NumberFaces, NumberVertices, options, declaration, device)
            CopyInto(result)
            Return result
        End Function

        Public Function Clone(ByVal options As MeshFlags, ByVal vertexFormat As VertexFormats, ByVal device As Device) As Mesh
            Dim result As New Mesh(NumberFaces, NumberVertices, options, vertexFormat, device)
            CopyInto(result)
            Return result
        End Function

        ''' <summary>Copies vertices (component by component into the target's layout), indices, attributes and
        ''' the attribute table into a mesh of the same size.</summary>
        Friend Sub CopyInto(ByVal target As BaseMesh)
            target.vb.Data = MeshOps.ConvertVertices(vb.Data, vertexDecl, target.vertexDecl, NumberVertices)
            target.WriteIndices(ReadIndices())
            target.faceAttributes = CType(faceAttributes.Clone(), Integer())
            target.attributeTable = CType(attributeTable.Clone(), AttributeRange())
        End Sub
#End Region

#Region "Normals"
        Public Sub ComputeNormals()
            ComputeNormals(Nothing)
        End Sub

        ''' <summary>Each vertex normal is the angle-weighted sum of the normals of the faces around it; with an
        ''' adjacency, vertices that the adjacency joins share their normal.</summary>
        Public Sub ComputeNormals(ByVal adjacency As Integer())
            Dim normalOffset As Integer = ElementOffset(DeclarationUsage.Normal, 0)
            If normalOffset < 0 Then Throw New InvalidCallException()
            Dim positions As Vector3() = ReadPositions()
            Dim indices As Integer() = ReadIndices()
            Dim reps As Integer()
            If adjacency IsNot Nothing AndAlso adjacency.Length >= indices.Length Then
                reps = MeshOps.RepsFromAdjacency(indices, adjacency, positions)
            Else
                reps = MeshOps.Identity(positions.Length)
            End If
            Dim sums(positions.Length - 1) As Vector3
            For f As Integer = 0 To indices.Length \ 3 - 1
                If Not MeshOps.FaceInRange(indices, f, positions.Length) Then Continue For
                Dim a As Integer = indices(f * 3), b As Integer = indices(f * 3 + 1), c As Integer = indices(f * 3 + 2)
                Dim n As Vector3 = Vector3.Cross(positions(b) - positions(a), positions(c) - positions(a))
                If n.LengthSq() = 0 Then Continue For
                n.Normalize()
                sums(reps(a)) += n * MeshOps.Angle(positions(a), positions(b), positions(c))
                sums(reps(b)) += n * MeshOps.Angle(positions(b), positions(c), positions(a))
                sums(reps(c)) += n * MeshOps.Angle(positions(c), positions(a), positions(b))
            Next
            Dim data As Byte() = vb.Data
            For v As Integer = 0 To positions.Length - 1
                Dim n As Vector3 = sums(reps(v))
                If n.LengthSq() > 0 Then n.Normalize()
                MeshLayout.WriteVector3(data, v * stride + normalOffset, n)
            Next
        End Sub
#End Region

#Region "Intersect"
        Public Function Intersect(ByVal rayPos As Vector3, ByVal rayDir As Vector3) As Boolean
            Return Hits(-1, rayPos, rayDir).Count > 0
        End Function

        Public Function Intersect(ByVal rayPos As Vector3, ByVal rayDir As Vector3, ByRef closestHit As IntersectInformation) As Boolean
            Dim found As List(Of IntersectInformation) = Hits(-1, rayPos, rayDir)
            closestHit = If(found.Count > 0, found(0), New IntersectInformation())
            Return found.Count > 0
        End Function

        Public Function Intersect(ByVal rayPos As Vector3, ByVal rayDir As Vector3, ByRef allHits As IntersectInformation()) As Boolean
            Dim found As List(Of IntersectInformation) = Hits(-1, rayPos, rayDir)
            allHits = found.ToArray()
            Return found.Count > 0
        End Function

        Public Function Intersect(ByVal rayPos As Vector3, ByVal rayDir As Vector3, ByRef closestHit As IntersectInformation, ByRef allHits As IntersectInformation()) As Boolean
            Dim found As List(Of IntersectInformation) = Hits(-1, rayPos, rayDir)
            closestHit = If(found.Count > 0, found(0), New IntersectInformation())
            allHits = found.ToArray()
            Return found.Count > 0
        End Function

        Public Function IntersectSubset(ByVal attributeId As Integer, ByVal rayPos As Vector3, ByVal rayDir As Vector3, ByRef closestHit As IntersectInformation) As Boolean
            Dim found As List(Of IntersectInformation) = Hits(attributeId, rayPos, rayDir)
            closestHit = If(found.Count > 0, found(0), New IntersectInformation())
            Return found.Count > 0
        End Function

        Public Function IntersectSubset(ByVal attributeId As Integer, ByVal rayPos As Vector3, ByVal rayDir As Vector3, ByRef closestHit As IntersectInformation, ByRef allHits As IntersectInformation()) As Boolean
            Dim found As List(Of IntersectInformation) = Hits(attributeId, rayPos, rayDir)
            closestHit = If(found.Count > 0, found(0), New IntersectInformation())
            allHits = found.ToArray()
            Return found.Count > 0
        End Function

        ''' <summary>Every face (of one attribute, or all with -1) that the ray pos + t * dir (t >= 0) crosses,
        ''' from either side, nearest first. Dist is t; U and V weigh the face's second and third vertex.</summary>
        Private Function Hits(ByVal attributeId As Integer, ByVal rayPos As Vector3, ByVal rayDir As Vector3) As List(Of IntersectInformation)
            Dim found As New List(Of IntersectInformation)
            Dim positions As Vector3() = ReadPositions()
            Dim indices As Integer() = ReadIndices()
            For f As Integer = 0 To indices.Length \ 3 - 1
                If attributeId >= 0 AndAlso faceAttributes(f) <> attributeId Then Continue For
                If Not MeshOps.FaceInRange(indices, f, positions.Length) Then Continue For
                Dim hit As IntersectInformation
                If MeshOps.RayTriangle(rayPos, rayDir, positions(indices(f * 3)), positions(indices(f * 3 + 1)), positions(indices(f * 3 + 2)), hit) Then
                    hit.FaceIndex = f
                    found.Add(hit)
                End If
            Next
            found.Sort(Function(x, y) x.Dist.CompareTo(y.Dist))
            Return found
        End Function
#End Region

#Region "Adjacency"
        ''' <summary>Adjacency with every vertex its own representative: faces are neighbours when they share two indices.</summary>
        Public Function ConvertPointRepsToAdjacency() As Integer()
            Return ConvertPointRepsToAdjacency(New Integer() {})
        End Function

        ''' <summary>Three neighbour faces a face (-1 for none), one per edge; an empty array stands for identity.</summary>
        Public Function ConvertPointRepsToAdjacency(ByVal pointReps As Integer()) As Integer()
            If pointReps Is Nothing OrElse pointReps.Length < NumberVertices Then pointReps = MeshOps.Identity(NumberVertices)
            Return MeshOps.AdjacencyFromReps(ReadIndices(), pointReps)
        End Function

        ''' <summary>Fills adjacency, treating vertices whose positions lie within epsilon as one.</summary>
        Public Sub GenerateAdjacency(ByVal epsilon As Single, ByVal adjacency As Integer())
            Dim result As Integer() = MeshOps.AdjacencyFromReps(ReadIndices(), MeshOps.PointReps(ReadPositions(), epsilon))
            If adjacency IsNot Nothing Then Array.Copy(result, adjacency, Math.Min(result.Length, adjacency.Length))
        End Sub
#End Region

    End Class

    Partial Public Class Mesh

        ''' <summary>Per-vertex tangents (and binormals when binormIndex is not -1) from the positions and the
        ''' texture coordinates of texStage, written to the Tangent/BiNormal elements of those usage indices.</summary>
        Public Sub ComputeTangent(ByVal texStage As Integer, ByVal tangentIndex As Integer, ByVal binormIndex As Integer, ByVal wrap As Integer)
            ' wrap is never read, so texture coordinates are never treated as wrapping, unlike
            ' D3DX, where a wrap of 1 makes them wrap in U and V.
            Dim texElement As VertexElement? = MeshLayout.Find(vertexDecl, DeclarationUsage.TextureCoordinate, texStage)
            Dim tangentOffset As Integer = ElementOffset(DeclarationUsage.Tangent, tangentIndex)
            Dim binormOffset As Integer = If(binormIndex < 0, -1, ElementOffset(DeclarationUsage.BiNormal, binormIndex))
            If Not texElement.HasValue Then Throw New InvalidCallException()
            Dim positions As Vector3() = ReadPositions()
            Dim indices As Integer() = ReadIndices()
            Dim data As Byte() = vb.Data
            Dim uv(positions.Length - 1)() As Single
            For v As Integer = 0 To positions.Length - 1
                uv(v) = MeshLayout.ReadFloats(data, v * stride + texElement.Value.Offset, texElement.Value.DeclarationType)
            Next
            Dim tangents(positions.Length - 1) As Vector3
            Dim binormals(positions.Length - 1) As Vector3
            For f As Integer = 0 To indices.Length \ 3 - 1
                Dim a As Integer = indices(f * 3), b As Integer = indices(f * 3 + 1), c As Integer = indices(f * 3 + 2)
                Dim e1 As Vector3 = positions(b) - positions(a), e2 As Vector3 = positions(c) - positions(a)
                Dim du1 As Single = uv(b)(0) - uv(a)(0), dv1 As Single = uv(b)(1) - uv(a)(1)
                Dim du2 As Single = uv(c)(0) - uv(a)(0), dv2 As Single = uv(c)(1) - uv(a)(1)
                Dim det As Single = du1 * dv2 - du2 * dv1
                If Math.Abs(det) < 0.000000001F Then Continue For
                Dim t As Vector3 = (e1 * dv2 - e2 * dv1) * (1.0F / det)
                Dim bn As Vector3 = (e2 * du1 - e1 * du2) * (1.0F / det)
                For Each v As Integer In New Integer() {a, b, c}
                    tangents(v) += t
                    binormals(v) += bn
                Next
            Next
            For v As Integer = 0 To positions.Length - 1
                If tangents(v).LengthSq() > 0 Then tangents(v).Normalize()
                If binormals(v).LengthSq() > 0 Then binormals(v).Normalize()
                If tangentOffset >= 0 Then MeshLayout.WriteVector3(data, v * stride + tangentOffset, tangents(v))
                If binormOffset >= 0 Then MeshLayout.WriteVector3(data, v * stride + binormOffset, binormals(v))
            Next
        End Sub

    End Class

    ''' <summary>Mesh computations on plain arrays, shared by the mesh stand-ins.</summary>
    Friend Module MeshOps

        ''' <summary>0, 1, ..., count - 1.</summary>
        Friend Function Identity(ByVal count As Integer) As Integer()
            Dim result(Math.Max(0, count) - 1) As Integer
            For i As Integer = 0 To result.Length - 1
                result(i) = i
            Next
            Return result
        End Function

        ''' <summary>Vertex data of count vertices converted from one layout to another (missing components are 0).</summary>
        Friend Function ConvertVertices(ByVal source As Byte(), ByVal sourceDecl As VertexElement(), ByVal targetDecl As VertexElement(), ByVal count As Integer) As Byte()
            Dim sourceStride As Integer = MeshLayout.VertexSize(sourceDecl)
            Dim targetStride As Integer = MeshLayout.VertexSize(targetDecl)
            Dim target(count * targetStride - 1) As Byte
            For Each t As VertexElement In MeshLayout.Elements(targetDecl)
                Dim s As VertexElement? = MeshLayout.Find(sourceDecl, t.DeclarationUsage, t.UsageIndex)
                If Not s.HasValue Then Continue For
                Dim size As Integer = MeshLayout.TypeSize(t.DeclarationType)
                For v As Integer = 0 To count - 1
                    Dim from As Integer = v * sourceStride + s.Value.Offset
                    Dim [to] As Integer = v * targetStride + t.Offset
                    If from + MeshLayout.TypeSize(s.Value.DeclarationType) > source.Length Then Exit For
                    If s.Value.DeclarationType = t.DeclarationType Then
                        Buffer.BlockCopy(source, from, target, [to], size)
                    Else
                        MeshLayout.WriteFloats(target, [to], t.DeclarationType, MeshLayout.ReadFloats(source, from, s.Value.DeclarationType))
                    End If
                Next
            Next
            Return target
        End Function

        ''' <summary>True when the three indices of face f name vertices that exist (faces that do not are skipped).</summary>
        Friend Function FaceInRange(ByVal indices As Integer(), ByVal f As Integer, ByVal vertexCount As Integer) As Boolean
            For k As Integer = 0 To 2
                Dim i As Integer = indices(f * 3 + k)
                If i < 0 OrElse i >= vertexCount Then Return False
            Next
            Return True
        End Function

        ''' <summary>The angle at corner p between the edges to q and r.</summary>
        Friend Function Angle(ByVal p As Vector3, ByVal q As Vector3, ByVal r As Vector3) As Single
            Dim u As Vector3 = q - p, w As Vector3 = r - p
            Dim lu As Single = u.Length(), lw As Single = w.Length()
            If lu = 0 OrElse lw = 0 Then Return 0
            Return CSng(Math.Acos(Math.Max(-1.0, Math.Min(1.0, Vector3.Dot(u, w) / (lu * lw)))))
        End Function

        ''' <summary>Ray against triangle from both sides (Moller-Trumbore); t >= 0.</summary>
        Friend Function RayTriangle(ByVal origin As Vector3, ByVal dir As Vector3, ByVal v0 As Vector3, ByVal v1 As Vector3, ByVal v2 As Vector3, ByRef hit As IntersectInformation) As Boolean
            Dim e1 As Vector3 = v1 - v0, e2 As Vector3 = v2 - v0
            Dim p As Vector3 = Vector3.Cross(dir, e2)
            Dim det As Single = Vector3.Dot(e1, p)
            If Math.Abs(det) < 1.0E-20F Then Return False
            Dim inv As Single = 1.0F / det
            Dim s As Vector3 = origin - v0
            Dim u As Single = Vector3.Dot(s, p) * inv
            If u < 0 OrElse u > 1 Then Return False
            Dim q As Vector3 = Vector3.Cross(s, e1)
            Dim v As Single = Vector3.Dot(dir, q) * inv
            If v < 0 OrElse u + v > 1 Then Return False
            Dim t As Single = Vector3.Dot(e2, q) * inv
            If t < 0 Then Return False
            hit.U = u
            hit.V = v
            hit.Dist = t
            Return True
        End Function

        ''' <summary>For each vertex, the lowest-numbered vertex whose position lies within epsilon (itself when none).</summary>
        Friend Function PointReps(ByVal positions As Vector3(), ByVal epsilon As Single) As Integer()
            Dim reps(positions.Length - 1) As Integer
            Dim cell As Single = Math.Max(epsilon, 0.000001F)
            Dim grid As New Dictionary(Of Long, List(Of Integer))
            Dim key = Function(x As Long, y As Long, z As Long) ((x And &HFFFFFL) << 40) Or ((y And &HFFFFFL) << 20) Or (z And &HFFFFFL)
            For v As Integer = 0 To positions.Length - 1
                Dim p As Vector3 = positions(v)
                Dim cx As Long = CLng(Math.Floor(p.X / cell)), cy As Long = CLng(Math.Floor(p.Y / cell)), cz As Long = CLng(Math.Floor(p.Z / cell))
                reps(v) = v
                For dx As Long = -1 To 1
                    For dy As Long = -1 To 1
                        For dz As Long = -1 To 1
                            Dim list As List(Of Integer) = Nothing
                            If grid.TryGetValue(key(cx + dx, cy + dy, cz + dz), list) Then
                                For Each w As Integer In list
                                    Dim d As Vector3 = positions(w) - p
                                    If w < reps(v) AndAlso Math.Abs(d.X) <= epsilon AndAlso Math.Abs(d.Y) <= epsilon AndAlso Math.Abs(d.Z) <= epsilon Then reps(v) = reps(w)
                                Next
                            End If
                        Next
                    Next
                Next
                Dim own As List(Of Integer) = Nothing
                If Not grid.TryGetValue(key(cx, cy, cz), own) Then
                    own = New List(Of Integer)
                    grid(key(cx, cy, cz)) = own
                End If
                own.Add(v)
            Next
            Return reps
        End Function

        ''' <summary>Faces are neighbours across an edge when its two representatives match; -1 where none.</summary>
        Friend Function AdjacencyFromReps(ByVal indices As Integer(), ByVal reps As Integer()) As Integer()
            Dim adjacency(indices.Length - 1) As Integer
            Dim open As New Dictionary(Of Long, Integer)
            For i As Integer = 0 To adjacency.Length - 1
                adjacency(i) = -1
            Next
            For f As Integer = 0 To indices.Length \ 3 - 1
                If Not FaceInRange(indices, f, reps.Length) Then Continue For
                For e As Integer = 0 To 2
                    Dim a As Integer = reps(indices(f * 3 + e)), b As Integer = reps(indices(f * 3 + (e + 1) Mod 3))
                    If a = b Then Continue For
                    Dim k As Long = (CLng(Math.Min(a, b)) << 32) Or CLng(Math.Max(a, b))
                    Dim other As Integer
                    If open.TryGetValue(k, other) Then
                        adjacency(f * 3 + e) = other \ 3
                        adjacency(other) = f
                        open.Remove(k)
                    Else
                        open(k) = f * 3 + e
                    End If
                Next
            Next
            Return adjacency
        End Function

        ''' <summary>Point representatives implied by an adjacency: the vertices that meet across a shared edge are one.</summary>
        Friend Function RepsFromAdjacency(ByVal indices As Integer(), ByVal adjacency As Integer(), ByVal positions As Vector3()) As Integer()
            Dim parent As Integer() = MeshOps.Identity(positions.Length)
            Dim find As Func(Of Integer, Integer) = Function(x As Integer)
                                                        While parent(x) <> x
                                                            parent(x) = parent(parent(x))
                                                            x = parent(x)
                                                        End While
                                                        Return x
                                                    End Function
            For f As Integer = 0 To indices.Length \ 3 - 1
                For e As Integer = 0 To 2
                    Dim g As Integer = adjacency(f * 3 + e)
                    If g < 0 OrElse g * 3 + 2 >= indices.Length Then Continue For
                    For Each mine As Integer In New Integer() {indices(f * 3 + e), indices(f * 3 + (e + 1) Mod 3)}
                        For k As Integer = 0 To 2
                            Dim theirs As Integer = indices(g * 3 + k)
                            If (positions(theirs) - positions(mine)).LengthSq() = 0 Then
                                Dim ra As Integer = find(mine), rb As Integer = find(theirs)
                                If ra <> rb Then parent(Math.Max(ra, rb)) = Math.Min(ra, rb)
                            End If
                        Next
                    Next
                Next
            Next
            Dim reps(positions.Length - 1) As Integer
            For v As Integer = 0 To reps.Length - 1
                reps(v) = find(v)
            Next
            Return reps
        End Function

        ''' <summary>Vertices used by more than one fan of faces (fans joined through the adjacency): for each extra
        ''' fan, the vertex and the index positions (face * 3 + corner) that use it in that fan.</summary>
        Friend Function FindBowties(ByVal indices As Integer(), ByVal adjacency As Integer(), ByVal vertexCount As Integer) As List(Of KeyValuePair(Of Integer, List(Of Integer)))
            Dim result As New List(Of KeyValuePair(Of Integer, List(Of Integer)))
            Dim corners As New Dictionary(Of Integer, List(Of Integer))
            For i As Integer = 0 To indices.Length - 1
                Dim list As List(Of Integer) = Nothing
                If Not corners.TryGetValue(indices(i), list) Then
                    list = New List(Of Integer)
                    corners(indices(i)) = list
                End If
                list.Add(i)
            Next
            For Each entry As KeyValuePair(Of Integer, List(Of Integer)) In corners
                If entry.Value.Count < 2 Then Continue For
                Dim faceOf As New Dictionary(Of Integer, Integer)
                For Each c As Integer In entry.Value
                    faceOf(c \ 3) = c
                Next
                Dim fan As New Dictionary(Of Integer, Integer)
                Dim fans As Integer = 0
                For Each start As Integer In faceOf.Keys
                    If fan.ContainsKey(start) Then Continue For
                    Dim members As New List(Of Integer)
                    Dim stack As New Stack(Of Integer)
                    stack.Push(start)
                    fan(start) = fans
                    While stack.Count > 0
                        Dim f As Integer = stack.Pop()
                        members.Add(faceOf(f))
                        For e As Integer = 0 To 2
                            Dim g As Integer = adjacency(f * 3 + e)
                            Dim touches As Boolean = indices(f * 3 + e) = entry.Key OrElse indices(f * 3 + (e + 1) Mod 3) = entry.Key
                            If touches AndAlso g >= 0 AndAlso faceOf.ContainsKey(g) AndAlso Not fan.ContainsKey(g) Then
                                fan(g) = fans
                                stack.Push(g)
                            End If
                        Next
                    End While
                    If fans > 0 Then result.Add(New KeyValuePair(Of Integer, List(Of Integer))(entry.Key, members))
                    fans += 1
                Next
            Next
            Return result
        End Function

        ''' <summary>True when every component of vertices a and b lies within the epsilons of its usage.</summary>
        Friend Function ComponentsMatch(ByVal data As Byte(), ByVal stride As Integer, ByVal elems As List(Of VertexElement), ByVal a As Integer, ByVal b As Integer, ByVal eps As WeldEpsilons) As Boolean
            For Each e As VertexElement In elems
                Dim limit As Single
                Select Case e.DeclarationUsage
                    Case DeclarationUsage.Position : limit = eps.Position
                    Case DeclarationUsage.BlendWeight : limit = eps.BlendWeights
                    Case DeclarationUsage.Normal : limit = eps.Normal
                    Case DeclarationUsage.PointSize : limit = eps.PointSize
                    Case DeclarationUsage.Color : limit = If(e.UsageIndex = 0, eps.Diffuse, eps.Specular)
                    Case DeclarationUsage.TextureCoordinate
                        limit = If(eps.TextureCoordinate IsNot Nothing AndAlso e.UsageIndex < eps.TextureCoordinate.Length, eps.TextureCoordinate(e.UsageIndex), 0)
                    Case DeclarationUsage.Tangent : limit = eps.Tangent
                    Case DeclarationUsage.BiNormal : limit = eps.Binormal
                    Case DeclarationUsage.TessellateFactor : limit = eps.TessellateFactor
                    Case Else : limit = 0
                End Select
                Dim x As Single() = MeshLayout.ReadFloats(data, a * stride + e.Offset, e.DeclarationType)
                Dim y As Single() = MeshLayout.ReadFloats(data, b * stride + e.Offset, e.DeclarationType)
                For i As Integer = 0 To 3
                    If Math.Abs(x(i) - y(i)) > limit Then Return False
                Next
            Next
            Return True
        End Function

    End Module

End Namespace
