' Stand-in for Managed DirectX 9: Mesh, a BaseMesh with an attribute buffer and table that can be optimized,
' validated, cleaned and welded on the data it holds. The vertex-cache and strip reorders are plain stand-ins:
' they sort faces by attribute and drop unused vertices (as the attribute sort and compact do) but do not
' reorder faces for a vertex cache.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Mesh
        Inherits BaseMesh

        ''' <summary>
        ''' Keeps each face's attribute id in faceAttributes and the attribute ranges in
        ''' attributeTable, both inherited from BaseMesh. OptimizeInPlace and WeldVertices first
        ''' rewrite the indices and vertices, then rebuild the ranges with BuildAttributeTable,
        ''' which needs faces already grouped by attribute. Validate and Clean both find bowties
        ''' through MeshOps.FindBowties. Clean returns a clone made through BaseMesh.Clone with its
        ''' split vertices appended.
        ''' </summary>
        Private lockedAttributes As Integer()

        Public Sub New(ByVal numFaces As Integer, ByVal numVertices As Integer, ByVal options As MeshFlags, ByVal declaration As VertexElement(), ByVal device As Device)
            Allocate(numFaces, numVertices, options, declaration, MeshLayout.FormatFromDeclarator(declaration), device)
        End Sub

        Public Sub New(ByVal numFaces As Integer, ByVal numVertices As Integer, ByVal options As MeshFlags, ByVal vertexFormat As VertexFormats, ByVal device As Device)
            Allocate(numFaces, numVertices, options, VertexInformation.DeclaratorFromFormat(vertexFormat), vertexFormat, device)
        End Sub

        Public Shared Operator =(ByVal left As Mesh, ByVal right As Mesh) As Boolean
            Return left Is right
        End Operator

        Public Shared Operator <>(ByVal left As Mesh, ByVal right As Mesh) As Boolean
            Return left IsNot right
        End Operator

#Region "Attributes"
        ''' <summary>The attribute id of every face, as a copy; UnlockAttributeBuffer writes it back.</summary>
        Public Function LockAttributeBufferArray(ByVal flags As LockFlags) As Integer()
            Dim copy As Integer() = CType(faceAttributes.Clone(), Integer())
            lockedAttributes = If((flags And LockFlags.ReadOnly) = 0, copy, Nothing)
            Return copy
        End Function

        Public Sub UnlockAttributeBuffer()
            If lockedAttributes IsNot Nothing Then UnlockAttributeBuffer(lockedAttributes)
        End Sub

        Public Sub UnlockAttributeBuffer(ByVal dataAttribute As Integer())
            lockedAttributes = Nothing
            If dataAttribute Is Nothing Then Return
            Array.Copy(dataAttribute, faceAttributes, Math.Min(dataAttribute.Length, faceAttributes.Length))
        End Sub

        Public Sub SetAttributeTable(ByVal table As AttributeRange())
            attributeTable = If(table Is Nothing, New AttributeRange() {}, CType(table.Clone(), AttributeRange()))
        End Sub
#End Region

#Region "Optimize"
        ''' <summary>Attribute sort (faces grouped by attribute id, in a stable order, and the attribute table
        ''' rebuilt) and compact (unused vertices dropped, the others kept in order). The vertex-cache and strip
        ''' reorders do both and nothing more.</summary>
        Public Sub OptimizeInPlace(ByVal flags As MeshFlags, ByVal adjacencyIn As Integer())
            ' adjacencyIn is never read here, whereas D3DX uses the adjacency when it reorders
            ' faces for the vertex cache and for strips.
            Dim sortFaces As Boolean = (flags And (MeshFlags.OptimizeAttributeSort Or MeshFlags.OptimizeVertexCache Or MeshFlags.OptimizeStripeReorder)) <> 0
            Dim compact As Boolean = (flags And (MeshFlags.OptimizeCompact Or MeshFlags.OptimizeVertexCache Or MeshFlags.OptimizeStripeReorder)) <> 0
            Dim indices As Integer() = ReadIndices()
            If sortFaces Then
                Dim order As Integer() = MeshOps.Identity(NumberFaces)
                Dim keys As Long() = New Long(order.Length - 1) {}
                For f As Integer = 0 To order.Length - 1
                    keys(f) = (CLng(faceAttributes(f)) << 32) + f
                Next
                Array.Sort(keys, order)
                Dim newIndices(indices.Length - 1) As Integer
                Dim newAttributes(order.Length - 1) As Integer
                For i As Integer = 0 To order.Length - 1
                    Array.Copy(indices, order(i) * 3, newIndices, i * 3, 3)
                    newAttributes(i) = faceAttributes(order(i))
                Next
                indices = newIndices
                faceAttributes = newAttributes
            End If
            If compact Then
                Dim used(NumberVertices - 1) As Boolean
                For Each i As Integer In indices
                    If i >= 0 AndAlso i < used.Length Then used(i) = True
                Next
                Dim keep As New List(Of Integer)
                For v As Integer = 0 To used.Length - 1
                    If used(v) Then keep.Add(v)
                Next
                If keep.Count < used.Length Then RemapVertices(keep.ToArray(), indices)
            End If
            WriteIndices(indices)
            If sortFaces Then attributeTable = BuildAttributeTable(indices)
        End Sub

        ''' <summary>One range per attribute id present, over faces that must already be sorted by attribute.</summary>
        Friend Function BuildAttributeTable(ByVal indices As Integer()) As AttributeRange()
            Dim table As New List(Of AttributeRange)
            Dim f As Integer = 0
            While f < faceAttributes.Length
                Dim r As New AttributeRange With {.AttributeId = faceAttributes(f), .FaceStart = f, .VertexStart = Integer.MaxValue}
                Dim last As Integer = -1
                While f < faceAttributes.Length AndAlso faceAttributes(f) = r.AttributeId
                    For k As Integer = 0 To 2
                        r.VertexStart = Math.Min(r.VertexStart, indices(f * 3 + k))
                        last = Math.Max(last, indices(f * 3 + k))
                    Next
                    f += 1
                End While
                r.FaceCount = f - r.FaceStart
                r.VertexCount = last - r.VertexStart + 1
                table.Add(r)
            End While
            Return table.ToArray()
        End Function
#End Region

#Region "Validate and Clean"
        Public Sub Validate(ByVal adjacency As Integer())
            Dim errors As String = Nothing
            Validate(adjacency, errors)
        End Sub

        ''' <summary>Checks indices and adjacency; bowties are reported in the text only. Throws InvalidMeshException
        ''' for indices or adjacency out of range.</summary>
        Public Sub Validate(ByVal adjacency As Integer(), ByRef errorsAndWarnings As String)
            Dim text As New System.Text.StringBuilder
            Dim invalid As Boolean = False
            Dim indices As Integer() = ReadIndices()
            Dim nv As Integer = NumberVertices
            For i As Integer = 0 To indices.Length - 1
                If indices(i) < 0 OrElse indices(i) >= nv Then
                    text.AppendLine("D3DXValidMesh: Index out of range (face " & (i \ 3) & ", index " & indices(i) & ").")
                    invalid = True
                    Exit For
                End If
            Next
            If adjacency IsNot Nothing AndAlso adjacency.Length >= indices.Length AndAlso Not invalid Then
                For i As Integer = 0 To indices.Length - 1
                    Dim g As Integer = adjacency(i)
                    If g <> -1 AndAlso (g < 0 OrElse g >= NumberFaces) Then
                        text.AppendLine("D3DXValidMesh: Adjacency out of range (face " & (i \ 3) & ").")
                        invalid = True
                        Exit For
                    End If
                Next
                If Not invalid Then
                    Dim bowties As Integer = MeshOps.FindBowties(indices, adjacency, nv).Count
                    If bowties > 0 Then
                        text.AppendLine("D3DXValidMesh: A bowtie was found.  Bowties can be fixed by calling D3DXCleanMesh (" & bowties & " vertices).")
                    End If
                End If
            End If
            errorsAndWarnings = text.ToString()
            If invalid Then Throw New InvalidMeshException()
        End Sub

        ''' <summary>Splits the vertices of back-facing face pairs and of bowties so that each vertex belongs to one
        ''' fan; the faces, so the adjacency, stay as they are. Returns the mesh itself when nothing needs it.</summary>
        Public Shared Function Clean(ByVal cleanType As CleanType, ByVal mesh As Mesh, ByVal adjacency As Integer(), ByVal adjacencyOut As Integer()) As Mesh
            Dim indices As Integer() = mesh.ReadIndices()
            If adjacency Is Nothing OrElse adjacency.Length < indices.Length Then adjacency = mesh.ConvertPointRepsToAdjacency()
            Dim duplicates As New List(Of Integer)
            Dim nv As Integer = mesh.NumberVertices
            If (cleanType And CleanType.BackFacing) <> 0 Then
                Dim seen As New HashSet(Of String)
                For f As Integer = 0 To indices.Length \ 3 - 1
                    Dim key As Integer() = {indices(f * 3), indices(f * 3 + 1), indices(f * 3 + 2)}
                    Array.Sort(key)
                    If Not seen.Add(String.Join(",", key)) Then
                        For k As Integer = 0 To 2
                            duplicates.Add(indices(f * 3 + k))
                            indices(f * 3 + k) = nv + duplicates.Count - 1
                        Next
                    End If
                Next
            End If
            If (cleanType And CleanType.BowTies) <> 0 Then
                For Each fan As KeyValuePair(Of Integer, List(Of Integer)) In MeshOps.FindBowties(indices, adjacency, nv + duplicates.Count)
                    duplicates.Add(fan.Key)
                    For Each corner As Integer In fan.Value
                        indices(corner) = nv + duplicates.Count - 1
                    Next
                Next
            End If
            If adjacencyOut IsNot Nothing Then Array.Copy(adjacency, adjacencyOut, Math.Min(adjacency.Length, adjacencyOut.Length))
            If duplicates.Count = 0 Then Return mesh
            Dim result As Mesh = mesh.Clone(mesh.optionFlags, mesh.vertexDecl, mesh.ownerDevice)
            Dim keep As New List(Of Integer)(MeshOps.Identity(nv))
            For Each d As Integer In duplicates
                keep.Add(If(d < nv, d, keep(d)))
            Next
            result.CopyVertices(keep.ToArray())
            result.WriteIndices(indices)
            Return result
        End Function
#End Region

#Region "Weld"
        ''' <summary>Merges vertices at the same position (WeldAll), or whose every component lies within the given
        ''' epsilons, and drops the vertices no face uses any more.</summary>
        Public Sub WeldVertices(ByVal flags As WeldEpsilonsFlags, ByVal epsilons As WeldEpsilons, ByVal adjacencyIn As Integer())
            ' adjacencyIn is never read, so representatives come from positions alone. Only the
            ' WeldAll flag changes the result.
            Dim positions As Vector3() = ReadPositions()
            Dim reps As Integer() = MeshOps.PointReps(positions, epsilons.Position)
            If (flags And WeldEpsilonsFlags.WeldAll) = 0 Then
                Dim data As Byte() = vb.Data
                Dim elems As List(Of VertexElement) = MeshLayout.Elements(vertexDecl)
                For v As Integer = 0 To reps.Length - 1
                    If reps(v) <> v AndAlso Not MeshOps.ComponentsMatch(data, stride, elems, v, reps(v), epsilons) Then reps(v) = v
                Next
            End If
            Dim indices As Integer() = ReadIndices()
            For i As Integer = 0 To indices.Length - 1
                indices(i) = reps(indices(i))
            Next
            Dim used(positions.Length - 1) As Boolean
            For Each i As Integer In indices
                used(i) = True
            Next
            Dim keep As New List(Of Integer)
            For v As Integer = 0 To used.Length - 1
                If used(v) Then keep.Add(v)
            Next
            ' Vertices that no face uses are dropped whatever the flags say, while D3DX keeps them
            ' when DoNotRemoveVertices is set.
            RemapVertices(keep.ToArray(), indices)
            If attributeTable.Length > 0 Then attributeTable = BuildAttributeTable(indices)
        End Sub
#End Region

    End Class

End Namespace
