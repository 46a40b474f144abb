' Stand-in for Managed DirectX 9: SkinInformation, the bones of a skinned mesh (names, offset matrices, the
' vertices each bone moves and their weights). UpdateSkinnedMesh skins vertices on the CPU; the blended-mesh
' conversions add blend weights (and indices) to the vertices and group the faces by the bones they use.
Namespace Microsoft.DirectX.Direct3D

    ''' <summary>The vertices one bone moves and their weights.</summary>
    Partial Public Structure BoneInfluences
        Friend vertices As Integer()
        Friend weights As Single()

        Public Function GetVertices() As Integer()
            Return vertices
        End Function

        Public Function GetWeights() As Single()
            Return weights
        End Function
    End Structure

    Partial Public Class SkinInformation
        Implements IDisposable

        Private ReadOnly vertexCount As Integer
        Private decl As VertexElement()
        Private fvf As VertexFormats
        Private names As String()
        Private offsets As Matrix()
        Private influences As BoneInfluences()
        Private isDisposed As Boolean

        Public Sub New(ByVal numVertices As Integer, ByVal vertexFormat As VertexFormats, ByVal numBones As Integer)
            Me.New(numVertices, VertexInformation.DeclaratorFromFormat(vertexFormat), numBones)
            fvf = vertexFormat
        End Sub

        Public Sub New(ByVal numVertices As Integer, ByVal declaration As VertexElement(), ByVal numBones As Integer)
            vertexCount = numVertices
            decl = MeshLayout.Ended(declaration)
            fvf = MeshLayout.FormatFromDeclarator(decl)
            ReDim names(numBones - 1)
            ReDim offsets(numBones - 1)
            ReDim influences(numBones - 1)
            For i As Integer = 0 To numBones - 1
                offsets(i) = Matrix.Identity
                influences(i).vertices = New Integer() {}
                influences(i).weights = New Single() {}
            Next
        End Sub

        Public ReadOnly Property NumberBones As Integer
            Get
                Return names.Length
            End Get
        End Property

        ''' <summary>The vertex layout of the streams UpdateSkinnedMesh reads and writes.</summary>
        Public Property Declaration As VertexElement()
            Get
                Return CType(decl.Clone(), VertexElement())
            End Get
            Set(ByVal value As VertexElement())
                decl = MeshLayout.Ended(value)
                fvf = MeshLayout.FormatFromDeclarator(decl)
            End Set
        End Property

        Public Property VertexFormat As VertexFormats
            Get
                Return fvf
            End Get
            Set(ByVal value As VertexFormats)
                fvf = value
                If value <> VertexFormats.None Then decl = VertexInformation.DeclaratorFromFormat(value)
            End Set
        End Property

        Public ReadOnly Property Disposed As Boolean
            Get
                Return isDisposed
            End Get
        End Property

        Public Function GetBoneName(ByVal bone As Integer) As String
            Return names(bone)
        End Function

        Public Sub SetBoneName(ByVal bone As Integer, ByVal name As String)
            names(bone) = name
        End Sub

        Public Function GetBoneOffsetMatrix(ByVal bone As Integer) As Matrix
            Return offsets(bone)
        End Function

        Public Sub SetBoneOffsetMatrix(ByVal bone As Integer, ByVal boneTransform As Matrix)
            offsets(bone) = boneTransform
        End Sub

        ''' <summary>Replaces the influences of a bone with the first numInfluences vertices and weights.</summary>
        Public Sub SetBoneInfluence(ByVal bone As Integer, ByVal numInfluences As Integer, ByVal vertices As Integer(), ByVal weights As Single())
            Dim v(numInfluences - 1) As Integer
            Dim w(numInfluences - 1) As Single
            Array.Copy(vertices, v, numInfluences)
            Array.Copy(weights, w, numInfluences)
            influences(bone).vertices = v
            influences(bone).weights = w
        End Sub

        Public Function GetNumBoneInfluences(ByVal bone As Integer) As Integer
            Return influences(bone).vertices.Length
        End Function

        Public Function GetBoneInfluence(ByVal bone As Integer) As BoneInfluences
            Return New BoneInfluences With {.vertices = CType(influences(bone).vertices.Clone(), Integer()), .weights = CType(influences(bone).weights.Clone(), Single())}
        End Function

        Public Function Clone() As SkinInformation
            Dim copy As New SkinInformation(vertexCount, decl, NumberBones)
            copy.fvf = fvf
            For i As Integer = 0 To NumberBones - 1
                copy.names(i) = names(i)
                copy.offsets(i) = offsets(i)
                copy.influences(i) = GetBoneInfluence(i)
            Next
            Return copy
        End Function

        ''' <summary>
        ''' This stub only sets the flag, and names, offsets and influences stay readable
        ''' afterwards. The Direct3DX object instead releases its native skin information on
        ''' Dispose.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            isDisposed = True
        End Sub

        ''' <summary>The influences of each vertex: (bone, weight) pairs, heaviest first.</summary>
        Private Function VertexInfluences() As List(Of KeyValuePair(Of Integer, Single))()
            Dim result(vertexCount - 1) As List(Of KeyValuePair(Of Integer, Single))
            For v As Integer = 0 To vertexCount - 1
                result(v) = New List(Of KeyValuePair(Of Integer, Single))
            Next
            For b As Integer = 0 To NumberBones - 1
                For i As Integer = 0 To influences(b).vertices.Length - 1
                    Dim v As Integer = influences(b).vertices(i)
                    If v >= 0 AndAlso v < vertexCount Then result(v).Add(New KeyValuePair(Of Integer, Single)(b, influences(b).weights(i)))
                Next
            Next
            For v As Integer = 0 To vertexCount - 1
                result(v).Sort(Function(x, y) y.Value.CompareTo(x.Value))
            Next
            Return result
        End Function

        ''' <summary>The largest number of bones that the three vertices of one face use together.</summary>
        Public Function GetMaxFaceInfluences(ByVal indexBuffer As IndexBuffer, ByVal numberFaces As Integer) As Integer
            Dim perVertex As List(Of KeyValuePair(Of Integer, Single))() = VertexInfluences()
            Dim data As Byte() = indexBuffer.Data
            Dim most As Integer = 0
            For f As Integer = 0 To numberFaces - 1
                Dim bones As New HashSet(Of Integer)
                For k As Integer = 0 To 2
                    Dim i As Integer = f * 3 + k
                    Dim v As Integer = If(indexBuffer.IsSixteenBit, If(i * 2 + 1 < data.Length, BitConverter.ToUInt16(data, i * 2), -1), If(i * 4 + 3 < data.Length, BitConverter.ToInt32(data, i * 4), -1))
                    If v < 0 OrElse v >= vertexCount Then Continue For
                    For Each p As KeyValuePair(Of Integer, Single) In perVertex(v)
                        bones.Add(p.Key)
                    Next
                Next
                most = Math.Max(most, bones.Count)
            Next
            Return most
        End Function

        ''' <summary>Skins the vertices of sourceVertices into destVertices (both in Declaration's layout, read
        ''' from their start): each position (and normal) is the weighted sum of it transformed by the bones
        ''' that move it. Vertices no bone moves are copied as they are.</summary>
        Public Sub UpdateSkinnedMesh(ByVal boneTransforms As Matrix(), ByVal boneInvTransposeTransforms As Matrix(), ByVal sourceVertices As GraphicsStream, ByVal destVertices As GraphicsStream)
            Dim stride As Integer = MeshLayout.VertexSize(decl)
            Dim data(CInt(sourceVertices.Length) - 1) As Byte
            sourceVertices.Position = 0
            sourceVertices.Read(data, 0, data.Length)
            Dim result As Byte() = CType(data.Clone(), Byte())
            Dim positionOffset As Integer = -1, normalOffset As Integer = -1
            Dim e As VertexElement? = MeshLayout.Find(decl, DeclarationUsage.Position, 0)
            If e.HasValue Then positionOffset = e.Value.Offset
            e = MeshLayout.Find(decl, DeclarationUsage.Normal, 0)
            If e.HasValue Then normalOffset = e.Value.Offset
            Dim perVertex As List(Of KeyValuePair(Of Integer, Single))() = VertexInfluences()
            For v As Integer = 0 To Math.Min(vertexCount, data.Length \ Math.Max(1, stride)) - 1
                If perVertex(v).Count = 0 OrElse positionOffset < 0 Then Continue For
                Dim p As Vector3 = MeshLayout.ReadVector3(data, v * stride + positionOffset)
                Dim n As Vector3 = If(normalOffset >= 0, MeshLayout.ReadVector3(data, v * stride + normalOffset), New Vector3())
                Dim sumP As New Vector3(), sumN As New Vector3()
                For Each pair As KeyValuePair(Of Integer, Single) In perVertex(v)
                    If pair.Key >= boneTransforms.Length Then Continue For
                    Dim m As Matrix = boneTransforms(pair.Key)
                    sumP += Vector3.TransformCoordinate(p, m) * pair.Value
                    Dim nm As Matrix = If(boneInvTransposeTransforms IsNot Nothing AndAlso pair.Key < boneInvTransposeTransforms.Length, boneInvTransposeTransforms(pair.Key), m)
                    sumN += Vector3.TransformNormal(n, nm) * pair.Value
                Next
                MeshLayout.WriteVector3(result, v * stride + positionOffset, sumP)
                If normalOffset >= 0 AndAlso sumN.LengthSq() > 0 Then
                    sumN.Normalize()
                    MeshLayout.WriteVector3(result, v * stride + normalOffset, sumN)
                End If
            Next
            destVertices.Position = 0
            destVertices.Write(result, 0, CInt(Math.Min(result.Length, destVertices.Length)))
        End Sub

        Public Function ConvertToBlendedMesh(ByVal mesh As Mesh, ByVal options As MeshFlags, ByVal adjacencyIn As Integer(), ByRef maxFaceInfluence As Integer, ByRef boneCombinationTable As BoneCombination()) As Mesh
            ' adjacencyIn is ignored in this stub, unlike Direct3DX, which reads it. Faces are
            ' grouped only by attribute and by the bones they use.
            Return Blend(mesh, options, 0, maxFaceInfluence, boneCombinationTable)
        End Function

        Public Function ConvertToIndexedBlendedMesh(ByVal mesh As Mesh, ByVal options As MeshFlags, ByVal adjacencyIn As Integer(), ByVal paletteSize As Integer, ByRef maxFaceInfluence As Integer, ByRef boneCombinationTable As BoneCombination()) As Mesh
            ' adjacencyIn is ignored in this stub as well, unlike Direct3DX. A paletteSize of zero
            ' or less becomes 1, so the palette path of Blend is always taken.
            Return Blend(mesh, options, Math.Max(1, paletteSize), maxFaceInfluence, boneCombinationTable)
        End Function

        ''' <summary>Groups the faces (by attribute, then by the bones they use: at most maxFaceInfluence bones a
        ''' group without a palette, at most paletteSize with one) and gives each vertex, copied once per group,
        ''' its blend weights (and, with a palette, the palette slots of its bones as blend indices).</summary>
        Private Function Blend(ByVal mesh As Mesh, ByVal options As MeshFlags, ByVal paletteSize As Integer, ByRef maxFaceInfluence As Integer, ByRef table As BoneCombination()) As Mesh
            Dim indices As Integer() = mesh.ReadIndices()
            Dim perVertex As List(Of KeyValuePair(Of Integer, Single))() = VertexInfluences()
            Dim faces As Integer = indices.Length \ 3
            Dim faceBones(faces - 1) As List(Of Integer)
            maxFaceInfluence = 0
            For f As Integer = 0 To faces - 1
                Dim bones As New List(Of Integer)
                For k As Integer = 0 To 2
                    Dim v As Integer = indices(f * 3 + k)
                    If v < vertexCount Then
                        For Each p As KeyValuePair(Of Integer, Single) In perVertex(v)
                            If Not bones.Contains(p.Key) Then bones.Add(p.Key)
                        Next
                    End If
                Next
                bones.Sort()
                faceBones(f) = bones
                maxFaceInfluence = Math.Max(maxFaceInfluence, bones.Count)
            Next
            Dim groupSize As Integer = If(paletteSize > 0, Math.Max(paletteSize, maxFaceInfluence), Math.Max(1, maxFaceInfluence))
            ' Groups: per attribute, bone sets filled greedily up to groupSize.
            Dim groups As New List(Of KeyValuePair(Of Integer, List(Of Integer)))
            Dim groupFaces As New List(Of List(Of Integer))
            Dim order As Integer() = MeshOps.Identity(faces)
            Dim keys(faces - 1) As Long
            For f As Integer = 0 To faces - 1
                keys(f) = (CLng(mesh.faceAttributes(f)) << 32) + f
            Next
            Array.Sort(keys, order)
            For Each f As Integer In order
                Dim placed As Boolean = False
                For g As Integer = 0 To groups.Count - 1
                    If groups(g).Key <> mesh.faceAttributes(f) Then Continue For
                    Dim union As New HashSet(Of Integer)(groups(g).Value)
                    union.UnionWith(faceBones(f))
                    If union.Count <= groupSize Then
                        For Each b As Integer In faceBones(f)
                            If Not groups(g).Value.Contains(b) Then groups(g).Value.Add(b)
                        Next
                        groupFaces(g).Add(f)
                        placed = True
                        Exit For
                    End If
                Next
                If Not placed Then
                    groups.Add(New KeyValuePair(Of Integer, List(Of Integer))(mesh.faceAttributes(f), New List(Of Integer)(faceBones(f))))
                    groupFaces.Add(New List(Of Integer) From {f})
                End If
            Next
            ' The blended layout: the source layout with blend weights (and indices) after the position.
            Dim weightCount As Integer = Math.Max(1, If(paletteSize > 0, maxFaceInfluence, groupSize)) - 1
            Dim newDecl As New List(Of VertexElement)
            Dim offset As Short = 0
            For Each el As VertexElement In MeshLayout.Elements(mesh.vertexDecl)
                If el.DeclarationUsage = DeclarationUsage.BlendWeight OrElse el.DeclarationUsage = DeclarationUsage.BlendIndices Then Continue For
                newDecl.Add(New VertexElement(0, offset, el.DeclarationType, el.DeclarationMethod, el.DeclarationUsage, el.UsageIndex))
                offset += CShort(MeshLayout.TypeSize(el.DeclarationType))
                If el.DeclarationUsage = DeclarationUsage.Position AndAlso el.UsageIndex = 0 Then
                    If weightCount > 0 Then
                        Dim wt As DeclarationType = CType(DeclarationType.Float1 + Math.Min(weightCount, 4) - 1, DeclarationType)
                        newDecl.Add(New VertexElement(0, offset, wt, DeclarationMethod.Default, DeclarationUsage.BlendWeight, 0))
                        offset += CShort(MeshLayout.TypeSize(wt))
                    End If
                    If paletteSize > 0 Then
                        newDecl.Add(New VertexElement(0, offset, DeclarationType.Ubyte4, DeclarationMethod.Default, DeclarationUsage.BlendIndices, 0))
                        offset += 4S
                    End If
                End If
            Next
            newDecl.Add(VertexElement.VertexDeclarationEnd)
            Dim declArray As VertexElement() = newDecl.ToArray()
            Dim sources As New List(Of Integer)
            Dim newIndices(indices.Length - 1) As Integer
            Dim newAttributes(faces - 1) As Integer
            Dim combos(groups.Count - 1) As BoneCombination
            Dim slotOfVertex As New List(Of Integer)
            Dim faceAt As Integer = 0
            For g As Integer = 0 To groups.Count - 1
                Dim copyOf As New Dictionary(Of Integer, Integer)
                combos(g).AttributeId = groups(g).Key
                combos(g).FaceStart = faceAt
                combos(g).FaceCount = groupFaces(g).Count
                combos(g).VertexStart = sources.Count
                Dim ids(Math.Max(groupSize, groups(g).Value.Count) - 1) As Integer
                For i As Integer = 0 To ids.Length - 1
                    ids(i) = If(i < groups(g).Value.Count, groups(g).Value(i), -1)
                Next
                combos(g).BoneId = ids
                For Each f As Integer In groupFaces(g)
                    For k As Integer = 0 To 2
                        Dim v As Integer = indices(f * 3 + k)
                        Dim copy As Integer
                        If Not copyOf.TryGetValue(v, copy) Then
                            copy = sources.Count
                            copyOf(v) = copy
                            sources.Add(v)
                            slotOfVertex.Add(g)
                        End If
                        newIndices(faceAt * 3 + k) = copy
                    Next
                    newAttributes(faceAt) = g
                    faceAt += 1
                Next
                combos(g).VertexCount = sources.Count - combos(g).VertexStart
            Next
            table = combos
            Dim result As New Mesh(faces, sources.Count, options Or (mesh.optionFlags And MeshFlags.Use32Bit), declArray, mesh.ownerDevice)
            Dim sourceData As Byte() = mesh.vb.Data
            Dim gathered(sources.Count * mesh.stride - 1) As Byte
            For i As Integer = 0 To sources.Count - 1
                Buffer.BlockCopy(sourceData, sources(i) * mesh.stride, gathered, i * mesh.stride, mesh.stride)
            Next
            result.vb.Data = MeshOps.ConvertVertices(gathered, mesh.vertexDecl, declArray, sources.Count)
            Dim weightElement As VertexElement? = MeshLayout.Find(declArray, DeclarationUsage.BlendWeight, 0)
            Dim indexElement As VertexElement? = MeshLayout.Find(declArray, DeclarationUsage.BlendIndices, 0)
            For i As Integer = 0 To sources.Count - 1
                Dim ids As Integer() = combos(slotOfVertex(i)).BoneId
                Dim w(3) As Single, slots(3) As Single
                Dim n As Integer = 0
                If sources(i) < vertexCount Then
                    For Each p As KeyValuePair(Of Integer, Single) In perVertex(sources(i))
                        If n > 3 Then Exit For
                        Dim slot As Integer = Array.IndexOf(ids, p.Key)
                        If slot < 0 Then Continue For
                        If paletteSize > 0 Then
                            w(n) = p.Value
                            slots(n) = slot
                            n += 1
                        ElseIf slot < 4 Then
                            w(slot) = p.Value
                        End If
                    Next
                End If
                If weightElement.HasValue Then MeshLayout.WriteFloats(result.vb.Data, i * result.stride + weightElement.Value.Offset, weightElement.Value.DeclarationType, w)
                If indexElement.HasValue Then MeshLayout.WriteFloats(result.vb.Data, i * result.stride + indexElement.Value.Offset, DeclarationType.Ubyte4, slots)
            Next
            result.WriteIndices(newIndices)
            result.faceAttributes = newAttributes
            Dim ranges As New List(Of AttributeRange)
            For g As Integer = 0 To combos.Length - 1
                ranges.Add(New AttributeRange With {.AttributeId = g, .FaceStart = combos(g).FaceStart, .FaceCount = combos(g).FaceCount, .VertexStart = combos(g).VertexStart, .VertexCount = combos(g).VertexCount})
            Next
            result.attributeTable = ranges.ToArray()
            Return result
        End Function

    End Class

End Namespace
