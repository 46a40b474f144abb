' Stand-in for Managed DirectX 9: SimplificationMesh, ProgressiveMesh and Mesh.Simplify. Plain stand-ins: the
' simplification collapses the shortest edges first (each into its midpoint, every vertex component averaged)
' until the face or vertex count is reached; it has no quadric error metric, no attribute weights and does not
' keep texture seams or borders as Direct3DX does. No progressive (level-of-detail) records are kept.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class SimplificationMesh
        Implements IDisposable

        Private source As Mesh

        ''' <summary>
        ''' The adjacency array is ignored in this stub, unlike Direct3DX, which reads face
        ''' neighbours from it to build the simplification mesh. The stub works on a private clone,
        ''' so the caller's mesh is left unchanged.
        ''' </summary>
        Public Sub New(ByVal mesh As Mesh, ByVal adjacency As Integer())
            source = mesh.Clone(mesh.optionFlags, mesh.vertexDecl, mesh.ownerDevice)
        End Sub

        Public ReadOnly Property NumberFaces As Integer
            Get
                Return source.NumberFaces
            End Get
        End Property

        Public ReadOnly Property Declaration As VertexElement()
            Get
                Return source.Declaration
            End Get
        End Property

        ''' <summary>Collapses edges until at most faces faces are left.</summary>
        Public Sub ReduceFaces(ByVal faces As Integer)
            Dim reduced As Mesh = MeshOps.Simplify(source, faces, False)
            source.Dispose()
            source = reduced
        End Sub

        Public Function Clone(ByVal options As MeshFlags, ByVal declaration As VertexElement(), ByVal device As Device) As Mesh
            Return source.Clone(options, declaration, device)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            source.Dispose()
        End Sub
    End Class

    Partial Public Class ProgressiveMesh
        Inherits BaseMesh
    End Class

    Partial Public Class Mesh
        ''' <summary>A copy of the mesh simplified down to minValue faces (MeshFlags.SimplifyFace) or vertices.</summary>
        Public Shared Function Simplify(ByVal mesh As Mesh, ByVal adjacency As Integer(), ByVal minValue As Integer, ByVal options As MeshFlags) As Mesh
            ' Adjacency is also ignored here. Any options value without SimplifyFace counts
            ' vertices, which matches the vertex mode of Direct3DX.
            Return MeshOps.Simplify(mesh, minValue, (options And MeshFlags.SimplifyFace) = 0)
        End Function
    End Class

    Partial Friend Module MeshOps

        ''' <summary>A copy of mesh whose shortest edges are collapsed, pass after pass, until at most target faces
        ''' (or, byVertex, target used vertices) are left. Faces that lose an edge are dropped; vertices no face
        ''' uses are dropped at the end.</summary>
        Friend Function Simplify(ByVal mesh As Mesh, ByVal target As Integer, ByVal byVertex As Boolean) As Mesh
            Dim result As Mesh = mesh.Clone(mesh.optionFlags, mesh.vertexDecl, mesh.ownerDevice)
            Dim indices As Integer() = result.ReadIndices()
            Dim positions As Vector3() = result.ReadPositions()
            Dim data As Byte() = result.vb.Data
            Dim elems As List(Of VertexElement) = MeshLayout.Elements(result.vertexDecl)
            Dim faceCount As Integer = indices.Length \ 3
            Dim alive(faceCount - 1) As Boolean
            Dim incident(positions.Length - 1) As HashSet(Of Integer)
            For v As Integer = 0 To positions.Length - 1
                incident(v) = New HashSet(Of Integer)
            Next
            For f As Integer = 0 To faceCount - 1
                alive(f) = True
                For k As Integer = 0 To 2
                    incident(indices(f * 3 + k)).Add(f)
                Next
            Next
            Dim liveFaces As Integer = faceCount
            Dim liveVertices As Integer = 0
            For v As Integer = 0 To positions.Length - 1
                If incident(v).Count > 0 Then liveVertices += 1
            Next
            Dim done = Function() If(byVertex, liveVertices <= target, liveFaces <= target)
            While Not done()
                Dim edges As New List(Of KeyValuePair(Of Single, Long))
                For f As Integer = 0 To faceCount - 1
                    If Not alive(f) Then Continue For
                    For k As Integer = 0 To 2
                        Dim a As Integer = indices(f * 3 + k), b As Integer = indices(f * 3 + (k + 1) Mod 3)
                        If a < b Then edges.Add(New KeyValuePair(Of Single, Long)((positions(b) - positions(a)).LengthSq(), (CLng(a) << 32) Or b))
                    Next
                Next
                If edges.Count = 0 Then Exit While
                edges.Sort(Function(x, y) x.Key.CompareTo(y.Key))
                Dim touched As New HashSet(Of Integer)
                For Each edge As KeyValuePair(Of Single, Long) In edges
                    If done() Then Exit For
                    Dim a As Integer = CInt(edge.Value >> 32), b As Integer = CInt(edge.Value And &HFFFFFFFFL)
                    If touched.Contains(a) OrElse touched.Contains(b) Then Continue For
                    touched.Add(a) : touched.Add(b)
                    ' a moves to the midpoint and takes b's faces.
                    For Each e As VertexElement In elems
                        Dim x As Single() = MeshLayout.ReadFloats(data, a * result.stride + e.Offset, e.DeclarationType)
                        Dim y As Single() = MeshLayout.ReadFloats(data, b * result.stride + e.Offset, e.DeclarationType)
                        For i As Integer = 0 To 3
                            x(i) = (x(i) + y(i)) / 2
                        Next
                        If e.DeclarationUsage = DeclarationUsage.Normal Then
                            Dim n As New Vector3(x(0), x(1), x(2))
                            If n.LengthSq() > 0 Then n.Normalize()
                            x(0) = n.X : x(1) = n.Y : x(2) = n.Z
                        End If
                        MeshLayout.WriteFloats(data, a * result.stride + e.Offset, e.DeclarationType, x)
                    Next
                    positions(a) = (positions(a) + positions(b)) * 0.5F
                    For Each f As Integer In New List(Of Integer)(incident(b))
                        For k As Integer = 0 To 2
                            If indices(f * 3 + k) = b Then indices(f * 3 + k) = a
                        Next
                        If indices(f * 3) = indices(f * 3 + 1) OrElse indices(f * 3 + 1) = indices(f * 3 + 2) OrElse indices(f * 3) = indices(f * 3 + 2) Then
                            alive(f) = False
                            liveFaces -= 1
                            For k As Integer = 0 To 2
                                Dim v As Integer = indices(f * 3 + k)
                                If incident(v).Remove(f) AndAlso incident(v).Count = 0 Then liveVertices -= 1
                            Next
                        Else
                            incident(a).Add(f)
                        End If
                    Next
                    If incident(b).Count > 0 Then liveVertices -= 1
                    incident(b).Clear()
                Next
            End While
            ' Keep the faces left, then the vertices they use, in their order.
            Dim keptIndices As New List(Of Integer)
            Dim keptAttributes As New List(Of Integer)
            For f As Integer = 0 To faceCount - 1
                If Not alive(f) Then Continue For
                keptIndices.AddRange(New Integer() {indices(f * 3), indices(f * 3 + 1), indices(f * 3 + 2)})
                keptAttributes.Add(result.faceAttributes(f))
            Next
            Dim used(positions.Length - 1) As Boolean
            For Each i As Integer In keptIndices
                used(i) = True
            Next
            Dim keep As New List(Of Integer)
            For v As Integer = 0 To used.Length - 1
                If used(v) Then keep.Add(v)
            Next
            Dim finalIndices As Integer() = keptIndices.ToArray()
            result.faceAttributes = keptAttributes.ToArray()
            result.RemapVertices(keep.ToArray(), finalIndices)
            If result.attributeTable.Length > 0 Then result.OptimizeInPlace(MeshFlags.OptimizeAttributeSort, Nothing)
            Return result
        End Function

    End Module

End Namespace
