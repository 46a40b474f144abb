' Edits the Direct3D mesh behind a Geometry and converts it to and from plain D3D meshes. The mesh
' lives in objMesh and the material table in Mat1. Each editing method reads buffers from objMesh,
' changes them or replaces objMesh, and then usually calls UpdateRenderingMesh so the rendered
' copy matches. Smooth and the parameterless WeldVertices first make sure the mesh uses 32-bit
' indices, because they read the index buffer as an Integer array. Long operations report through
' the Progress event and set Visible1 to False while the mesh is being changed.
Imports System.Collections.ObjectModel
Imports System.Windows.Forms
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Class Geometry : Implements IWorldObject

#Region "Methods"
    ''' <summary>Sets the faces indices.</summary>
    ''' <param name="Indices">The new Indices to set</param>
    ''' <param name="NewAttributes">The new attribute table or Nothing to reset all attributes.</param>
    ''' <remarks>
    ''' <para>This method resets all the geometry data, including position, rotation, scale and attribute table. This method is slow, so resetting the whole indices of a geometry will have a performance impact.</para>
    ''' <para>This method removes completely unused faces. Subsets associated with faces will still work and faces will keep the indices, if the indices points to the unused faces, references to such faces will cause unexpected result.</para>
    ''' </remarks>
    Public Sub SetIndices(ByVal Indices() As Integer, Optional ByVal NewAttributes() As Integer = Nothing, Optional ByVal PerformUpdate As Boolean = True)
        ' A null or empty index array leaves the mesh untouched, and no update runs.
        If Indices Is Nothing OrElse Indices.Length <= 0 Then
            Return
        End If

        ' The mesh is rebuilt only when the face count changes. For example, 12 indices on a
        ' 3-face mesh gives 12 <> 9, so a 4-face mesh (12 \ 3) is created with the same vertex
        ' count and declaration.
        If Indices.Length <> objMesh.NumberFaces * 3 Then
            Dim Mesh1 As New Mesh(Indices.Length \ 3, objMesh.NumberVertices, objMesh.Options.Value, objMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
            Dim VertexBuffer As GraphicsStream = Nothing

            VertexBuffer = objMesh.LockVertexBuffer(LockFlags.ReadOnly)
            ' Copies the old vertex buffer byte for byte (vertex count times stride), so the
            ' vertices survive the rebuild unchanged.
            Mesh1.SetVertexBufferData(VertexBuffer.Read(GetType(Byte), New Integer() {objMesh.NumberVertices * objMesh.NumberBytesPerVertex}), LockFlags.None)
            objMesh.UnlockVertexBuffer()
            objMesh.Dispose()
            objMesh = Nothing
            VertexBuffer.Dispose()
            VertexBuffer = Nothing
            ' The rebuilt mesh is cloned into system memory with 32-bit indices, so the Integer
            ' index array written below fits the index buffer format.
            objMesh = Mesh1.Clone(MeshFlags.SystemMemory Or MeshFlags.Use32Bit, Mesh1.Declaration, StrongInternals.CoreReference.Direct3DDevice)
            Mesh1.Dispose()
            Mesh1 = Nothing
        End If

        ' Writes the whole index buffer, whether the mesh was rebuilt or kept.
        objMesh.SetIndexBufferData(Indices, LockFlags.None)
        If NewAttributes Is Nothing Then
            Debugger.Log(10, "Geometry Index Operation:", "Warning: Since the New Attributes parameter is empty, all attribute information will be loss when rebuilding the geometry from new indices size.")
        Else
            ' This uses floating division. 12 indices give 4.0, which matches a 4-element array;
            ' an index count that is not a multiple of three never matches, so the attributes are
            ' then skipped.
            If NewAttributes.Length <> Indices.Length / 3 Then
                Debugger.Log(10, "Geometry Index Operation:", "Warning: Invalid Attributes specified, Attributes length is not equal to the new ammount of faces. Attributes can not be set.")
            Else
                ' Locking with Discard hands back an array for the buffer; its old contents are
                ' not kept.
                Dim AttributesBuffer() As Integer = objMesh.LockAttributeBufferArray(LockFlags.Discard)

                ' Points the local variable at NewAttributes, so the unlock that follows writes
                ' the caller's attribute values into the mesh.
                AttributesBuffer = NewAttributes
                objMesh.UnlockAttributeBuffer(AttributesBuffer)
            End If
        End If
        ' Passing False lets a caller make several changes and refresh the rendering mesh only
        ' once at the end.
        If PerformUpdate Then
            UpdateRenderingMesh()
        End If
    End Sub
    ''' <summary>Converts a Microsoft.DirectX.Direct3D.Mesh and Array of materials to a Geometry.</summary>
    Public Shared Function FromD3DMesh(ByVal Mesh As Mesh, ByVal Materials As Material()) As Geometry
        Dim geo As New Geometry
        ' Both branches clone with SystemMemory and Use32Bit, so the new geometry always holds a
        ' 32-bit, system-memory copy and never the caller's mesh.
        If Mesh.Options.Use32Bit Then
            geo.objMesh = Mesh.Clone(MeshFlags.SystemMemory Or MeshFlags.Use32Bit, Mesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
        Else
            geo.objMesh = Mesh.Clone(Microsoft.DirectX.Direct3D.MeshFlags.SystemMemory Or Microsoft.DirectX.Direct3D.MeshFlags.Use32Bit, Mesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
        End If
        ' Creates one material slot per input material; a zero-length input gives an empty table.
        geo.Mat1 = New Material(Materials.Length - 1) {}

        For i As Integer = 0 To Materials.Length - 1
            geo.Mat1(i) = New Material
            geo.Mat1(i).BaseMaterial = Materials(i).BaseMaterial
            ' Each material gets its own Effect.Clone() result rather than a reference to the
            ' source effect.
            geo.Mat1(i).Effect = Materials(i).Effect.Clone()
            geo.Mat1(i).MaterialName = Materials(i).MaterialName
            ' A diffuse alpha of 255 means fully opaque, so alpha blending is turned off for that
            ' material.
            If geo.Mat1(i).BaseMaterial1.DiffuseColor.A = Byte.MaxValue Then
                geo.Mat1(i).RenderState.AlphaBlendEnable = False
            End If

            Materials(i).Texture1.CopyTo(geo.Mat1(i).Texture1)
            geo.Mat1(i).UseMaterialRenderState = Materials(i).UseMaterialRenderState
        Next

        ' Bounds and tangents are computed from the cloned mesh before the rendering mesh is built
        ' and the geometry is marked as created.
        geo.ComputeBoundingBox()
        geo.ComputeBoundingSphere()
        geo.GenerateTangents()
        geo.UpdateRenderingMesh()
        geo.Created1 = True

        Return geo
    End Function
    ''' <summary>Converts a Geometry to a Microsoft.DirectX.Direct3D.Mesh.</summary>
    Public Shared Function ToD3DMesh(ByVal Geometry As Geometry, Optional ByVal MeshOptions As MeshFlags = MeshFlags.Managed) As Mesh
        ' Returns a new clone that the caller owns and must dispose; the geometry keeps its own
        ' mesh. The default options put the clone in the managed pool.
        Return Geometry.objMesh.Clone(MeshOptions, Geometry.objMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
    End Function
    ''' <summary>Gets the internal materials table.</summary>
    Public Function GetMaterials() As Material()
        ' Returns the array held in Mat1 itself, so changes to its elements act directly on this
        ' geometry.
        Return Mat1
    End Function
    ''' <summary>Sets the materials to the geometry. After setting the materials you must call the Services.UpdateGeometryInstance method.</summary>
    ''' <param name="Materials">The new materials.</param>
    Public Sub SetMaterials(ByVal Materials() As Material)
        ' Stores the caller's array reference without copying it.
        Mat1 = Materials
    End Sub
    ''' <summary>Checks if the epsilon distance between the two vertices is less to determine if they can be welded.</summary>
    ''' <param name="v1">The first vertex.</param>
    ''' <param name="v2">The second vertex.</param>
    ''' <param name="diff">The Epsilon distance, If the distance between the vertices is less than epsilon, then return true, otherwise returns false.</param>
    Private Shared Function CanWeld(ByVal v1 As Vector3, ByVal v2 As Vector3, ByVal diff As Single) As Boolean
        ' Each axis is tested on its own, so the test is a box of half-width diff around v1, not a
        ' sphere.
        Dim xdiff As Single = v1.X - v2.X
        Dim ydiff As Single = v1.Y - v2.Y
        Dim zdiff As Single = v1.Z - v2.Z

        ' For example, with diff 0.0001, an X difference of 0.00005 passes and 0.0001 fails
        ' because the bound is strict. A zero difference always passes, so diff 0 welds only
        ' identical coordinates.
        If xdiff < 0 Then
            If Not (xdiff > -diff) Then
                Return False
            End If
        ElseIf xdiff > 0 Then
            If xdiff >= diff Then
                Return False
            End If
        End If

        If ydiff < 0 Then
            If Not (ydiff > -diff) Then
                Return False
            End If
        ElseIf ydiff > 0 Then
            If ydiff >= diff Then
                Return False
            End If
        End If

        If zdiff < 0 Then
            If Not (zdiff > -diff) Then
                Return False
            End If
        ElseIf zdiff > 0 Then
            If zdiff >= diff Then
                Return False
            End If
        End If
        Return True
    End Function
    ''' <summary>Smooths the geometry using mesh averaging.</summary>
    Public Sub Smooth()
        Dim VertexProcessed, ArrayPosition As Integer
        ' The geometry is hidden while its vertices are being rewritten and shown again at the
        ' end.
        Visible1 = False
        Dim VerticesData() As FVFPositionNormalTextured = Nothing
        GetVertices(VerticesData)
        ' The progress total is about twice the face count plus 10, but one event is raised per
        ' face.
        Dim ProgressCount As Integer = objMesh.NumberFaces + objMesh.NumberFaces + 10
        VertexProcessed = 0

        ' A 16-bit mesh is cloned to 32-bit indices and then cloned again so objMesh keeps the
        ' device-side options of the intermediate copy.
        If Use32BitIndices = False Then
            Dim temp As Microsoft.DirectX.Direct3D.Mesh = objMesh.Clone(MeshFlags.SystemMemory Or MeshFlags.Use32Bit, objMesh.Declaration, StrongInternals.CoreReference.DeviceVar)

            objMesh.Dispose()
            objMesh = Nothing
            objMesh = temp.Clone(temp.Options.Value, temp.Declaration, StrongInternals.CoreReference.DeviceVar)
            temp.Dispose()
            temp = Nothing
        End If


        ' The index buffer stays locked until after SetVertices, and is read as three Integers per
        ' face.
        Dim Indices As Integer() = CType(objMesh.LockIndexBuffer(GetType(Integer), LockFlags.ReadOnly, objMesh.NumberFaces * 3), Integer())

        Dim ConnectedVertices As Collection(Of Integer) = New Collection(Of Integer)
        Dim averagePosition As Vector3

        Dim Corner2, Corner0, Corner1 As Integer
        ' Only the first corner of each face, Indices(ArrayPosition), is moved. A vertex that is
        ' first corner of several faces is smoothed once per such face, and a vertex that is never
        ' a first corner does not move.
        For i As Integer = 0 To objMesh.NumberFaces - 1
            ConnectedVertices.Clear()
            ' The ring starts with the face's own two other corners; matching faces add their
            ' corners only when they are not already in the list.
            ConnectedVertices.Add(Indices(ArrayPosition + 1)) '2 and 3 on the 0 to 2 position selection
            ConnectedVertices.Add(Indices(ArrayPosition + 2)) '3 on the 0 to 2 position selection
            'Next Position
            For FLoop1 As Integer = 0 To objMesh.NumberFaces - 1
                ' Every other face that shares the first corner contributes its two remaining
                ' corners as neighbours.
                If FLoop1 <> i Then
                    Corner0 = FLoop1 * 3
                    Corner1 = FLoop1 * 3 + 1
                    Corner2 = FLoop1 * 3 + 2
                    If Indices(Corner0) = Indices(ArrayPosition) Then
                        If Not ConnectedVertices.Contains(Indices(Corner1)) Then
                            ConnectedVertices.Add(Indices(Corner1))
                        End If
                        If Not ConnectedVertices.Contains(Indices(Corner2)) Then
                            ConnectedVertices.Add(Indices(Corner2))
                        End If

                    ElseIf Indices(Corner1) = Indices(ArrayPosition) Then
                        If Not ConnectedVertices.Contains(Indices(Corner0)) Then
                            ConnectedVertices.Add(Indices(Corner0))
                        End If
                        If Not ConnectedVertices.Contains(Indices(Corner2)) Then
                            ConnectedVertices.Add(Indices(Corner2))
                        End If

                    ElseIf Indices(Corner2) = Indices(ArrayPosition) Then
                        If Not ConnectedVertices.Contains(Indices(Corner1)) Then
                            ConnectedVertices.Add(Indices(Corner1))
                        End If
                        If Not ConnectedVertices.Contains(Indices(Corner0)) Then
                            ConnectedVertices.Add(Indices(Corner0))
                        End If

                    End If
                End If
            Next
            averagePosition = New Vector3
            ' With exactly 6 neighbours, each one weighs 1/16 and the vertex weighs 10/16, and the
            ' weights sum to 1. With fewer than 6 neighbours the vertex is left as it is.
            If ConnectedVertices.Count = 6 Then
                For index As Integer = 0 To ConnectedVertices.Count - 1
                    averagePosition = averagePosition + VerticesData(ConnectedVertices(index)).Position / 16.0F
                Next index
                averagePosition = averagePosition + VerticesData(Indices(ArrayPosition)).Position / 16.0F * 10.0F
                VerticesData(Indices(ArrayPosition)).Position = averagePosition
            ElseIf ConnectedVertices.Count > 6 Then
                For index As Integer = 0 To ConnectedVertices.Count - 1
                    averagePosition = averagePosition + VerticesData(ConnectedVertices(index)).Position / (8.0F * ConnectedVertices.Count) * 3.0F
                Next index
                ' Positions are written back straight away, so later faces average positions that
                ' have already been moved.
                VerticesData(Indices(ArrayPosition)).Position = VerticesData(Indices(ArrayPosition)).Position / 16.0F * 10.0F + averagePosition
            End If
            ArrayPosition += 3
            VertexProcessed += 1
            RaiseEvent Progress("Smooth", ProgressCount, VertexProcessed)
        Next

        ' Vertices are written back before the index buffer is unlocked, and then the rendering
        ' mesh is rebuilt.
        SetVertices(VerticesData)
        objMesh.UnlockIndexBuffer()
        UpdateRenderingMesh()
        Visible1 = True
    End Sub

    ''' <summary>Clones this geometry to a new geometry object (Materials will share the same shader effect)</summary>
    Public Overloads Function Clone() As Geometry
        Dim NGeo As New Geometry
        ' The material table gets one new Material per source material, built field by field
        ' instead of sharing the source objects.
        NGeo.Mat1 = New Material(Mat1.Length - 1) {}
        NGeo.Name = Name

        For i As Integer = 0 To NGeo.NumberOfMaterials - 1
            NGeo.Mat1(i) = New Material(Mat1(i).MaterialName)
            NGeo.Mat1(i).BaseMaterial = Me(i).BaseMaterial
            NGeo.Mat1(i).RenderState1 = Me(i).RenderState
            NGeo.Mat1(i).UseMaterialRenderState = Me(i).UseMaterialRenderState
            ' A texture reference is copied as is; a private texture is duplicated only when the
            ' reference is negative and a texture exists.
            NGeo.Mat1(i).TextureReference = Me(i).TextureReference
            If Me(i).TextureReference < 0 AndAlso Me(i).Texture1 IsNot Nothing Then
                NGeo.Mat1(i).Texture = New Texture()
                ' An uncreated source texture still gives the clone an empty Texture object; only
                ' a created texture has its content copied.
                If Me(i).Texture1.Created = True Then
                    Me(i).Texture1.CopyTo(NGeo.Mat1(i).Texture1)
                End If
            End If

            ' A live effect is cloned; a missing or disposed effect is replaced by a new Effect,
            ' so every cloned material ends up with one.
            If Me(i).Effect IsNot Nothing Then
                If Me(i).Effect.Disposed = False Then
                    NGeo.Mat1(i).Effect = Me(i).Effect.Clone()
                Else
                    NGeo.Mat1(i).Effect = New Effect()
                End If
            Else
                NGeo.Mat1(i).Effect = New Effect()
            End If
        Next

        ' The new mesh has the same face count, vertex count, options and declaration, so the raw
        ' buffer copies below line up.
        NGeo.objMesh = New Microsoft.DirectX.Direct3D.Mesh(objMesh.NumberFaces, objMesh.NumberVertices, objMesh.Options.Value, objMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
        Dim GS As GraphicsStream
        GS = objMesh.LockVertexBuffer(LockFlags.ReadOnly)
        GS.Position = 0

        ' Vertex data is copied as raw bytes: vertex count times bytes per vertex.
        NGeo.objMesh.SetVertexBufferData(GS.Read(GetType(Byte), New Integer() {objMesh.NumberVertices * objMesh.NumberBytesPerVertex}), LockFlags.None)
        objMesh.UnlockVertexBuffer()
        GS.Dispose()
        GS = Nothing

        GS = objMesh.LockIndexBuffer(LockFlags.ReadOnly)
        ' Reads faces * 3 Integers from the source index buffer into the clone.
        NGeo.objMesh.SetIndexBufferData(GS.Read(GetType(Integer), New Integer() {objMesh.NumberFaces * 3}), LockFlags.None)
        objMesh.UnlockIndexBuffer()
        GS.Dispose()
        GS = Nothing

        ' The preallocated arrays are replaced by the locked buffers. The clone is unlocked with
        ' the source's attribute array, which copies the per-face subset ids.
        Dim AttributeB1() As Integer = New Integer(objMesh.NumberFaces) {}
        AttributeB1 = objMesh.LockAttributeBufferArray(LockFlags.ReadOnly)
        Dim AttributeB2 As Integer() = New Integer(objMesh.NumberFaces) {}
        AttributeB2 = NGeo.objMesh.LockAttributeBufferArray(LockFlags.Discard)
        AttributeB2 = AttributeB1
        NGeo.objMesh.UnlockAttributeBuffer(AttributeB2)
        objMesh.UnlockAttributeBuffer()

        ' Adjacency built from the source's point representatives is valid for the clone because
        ' both share the same topology. Attribute sorting then groups faces by subset.
        Dim adj1() As Integer = objMesh.ConvertPointRepsToAdjacency(New Integer() {})
        NGeo.objMesh.OptimizeInPlace(MeshFlags.OptimizeAttributeSort, adj1)

        NGeo.Created1 = True 'Hack to allow to render the cloned geometry.
        ' Transform and bounds are copied rather than recomputed, since the vertex data is
        ' identical.
        NGeo.Position = Position
        NGeo.Rotation = Rotation
        NGeo.Scale = Scale
        NGeo.BoundingBox = Me.BoundingBox
        NGeo.BoundingSphere = Me.BoundingSphere
        NGeo.UpdateRenderingMesh()
        Return NGeo
    End Function
    ''' <summary>Welds (Merge) common vertices in the geometry to smooth it normals.
    ''' This method takes fully optimizations into account to preserve UV coordinates and avoid texture (image) stretching while welding vertices plus misc fixes.</summary>
    Public Sub WeldVertices()
        ' A default WeldEpsilons is passed to the D3DX weld.
        Dim Epsilon As New WeldEpsilons
        Dim f1 As Integer
        Dim VItems As String = ""
        Dim AdjacencyB() As Integer
        ' The visibility on entry is saved and restored on both the normal path and the fallback
        ' path.
        Dim VisibleCheck As Boolean = Visible1
        Visible1 = False

        ' Forces 32-bit indices, which the Integer index array in the fallback path relies on.
        If Use32BitIndices = False Then
            Dim d As Mesh = objMesh.Clone(MeshFlags.SystemMemory Or MeshFlags.Use32Bit, objMesh.Declaration, StrongInternals.CoreReference.DeviceVar)

            objMesh.Dispose()
            objMesh = Nothing
            objMesh = d.Clone(d.Options.Value, d.Declaration, StrongInternals.CoreReference.DeviceVar)
            d.Dispose()
            d = Nothing
        End If
        AdjacencyB = objMesh.ConvertPointRepsToAdjacency(New Integer() {})


        VItems = ""
        ' Validate writes any problem text into VItems. Only a report that starts with the bowtie
        ' message triggers cleaning.
        objMesh.Validate(AdjacencyB, VItems)
        Dim I1 As Integer = 0
        RaiseEvent Progress("WeldVertices", 3, 0)
        If VItems.StartsWith("D3DXValidMesh: A bowtie") Then
            Dim OldMesh As Mesh = objMesh
            ' Clean removes back-facing and bowtie faces and may return a new mesh; the old one is
            ' disposed only when a different object came back.
            objMesh = Mesh.Clean(CleanType.BackFacing Or CleanType.Bowties, OldMesh, AdjacencyB, AdjacencyB)
            If OldMesh IsNot objMesh Then OldMesh.Dispose()
        End If
        ' A backup copy is taken so that a failed D3DX weld can be undone before the manual
        ' fallback runs.
        Dim Clone1 As Mesh = objMesh.Clone(objMesh.Options.Value, objMesh.Declaration, StrongInternals.CoreReference.DeviceVar)
        RaiseEvent Progress("WeldVertices", 3, 1)
        Try
            ' The D3DX weld uses the WeldAll flag; on success the backup is released and the
            ' method exits early.
            objMesh.WeldVertices(WeldEpsilonsFlags.WeldAll, Epsilon, Nothing)
            UpdateRenderingMesh()

            I1 += 1
            Clone1.Dispose()
            Clone1 = Nothing
            RaiseEvent Progress("WeldVertices", 3, 2)
            Visible1 = VisibleCheck
        Catch excpt As Exception
            ' On any exception, the mesh is restored from the backup and control jumps to the
            ' manual weld below.
            objMesh.Dispose()
            objMesh = Nothing
            objMesh = Clone1.Clone(Clone1.Options.Value, Clone1.Declaration, StrongInternals.CoreReference.DeviceVar)
            Clone1.Dispose()
            Clone1 = Nothing
            GoTo WeldVerticesEmergency
        End Try
        Exit Sub
WeldVerticesEmergency:

        ' The fallback raises one progress event per face plus a final one.
        Dim ProgressMax As Integer = objMesh.NumberFaces + 2
        ' The index buffer is locked writable because welding rewrites indices in place until the
        ' unlock further down.
        Dim indexB() As Integer = CType(objMesh.LockIndexBuffer(GetType(System.Int32), LockFlags.None, objMesh.NumberFaces * 3), Integer())
        Dim Vertices1() As FVFPositionNormalTextured = Nothing
        GetVertices(Vertices1)
        ' The tolerance is fixed at 0.0001 on each axis, applied through CanWeld.
        Dim Equal As Single = 0.0001F
        For var As Integer = 0 To objMesh.NumberFaces - 1
            Dim x, y As Integer, fv As Integer
            For f1 = 0 To indexB.Length - 1
                ' Index slots whose vertex is one of face var's own three vertices are skipped, so
                ' a face is never welded with itself.
                If indexB(var * 3) <> indexB(f1) AndAlso indexB(var * 3 + 1) <> indexB(f1) AndAlso indexB(var * 3 + 2) <> indexB(f1) Then
                    For y = 0 To 2
                        fv = var * 3 + y
                        If CanWeld(Vertices1(indexB(fv)).Position, Vertices1(indexB(f1)).Position, Equal) = True Then
                            ' Position, normal and UV are each averaged into the vertex at slot
                            ' f1. For example, X values of 1.0 and 1.00004 become 1.00002.
                            Vertices1(indexB(f1)).Position = (Vertices1(indexB(fv)).Position + Vertices1(indexB(f1)).Position) / 2
                            Vertices1(indexB(f1)).Normal = (Vertices1(indexB(fv)).Normal + Vertices1(indexB(f1)).Normal) / 2
                            Vertices1(indexB(f1)).Tu = (Vertices1(indexB(fv)).Tu + Vertices1(indexB(f1)).Tu) / 2
                            Vertices1(indexB(f1)).Tv = (Vertices1(indexB(fv)).Tv + Vertices1(indexB(f1)).Tv) / 2
                            ' Every index that pointed at the absorbed corner is redirected to the
                            ' surviving vertex, so the absorbed vertex is no longer referenced by
                            ' any face.
                            Dim OldIndex As Integer = indexB(fv)
                            For x = 0 To indexB.Length - 1
                                If indexB(x) = OldIndex Then
                                    indexB(x) = indexB(f1)
                                End If
                            Next
                        End If
                    Next

                End If
            Next
            RaiseEvent Progress("WeldVertices", ProgressMax, I1)
            I1 += 1
        Next

        objMesh.UnlockIndexBuffer()
        SetVertices(Vertices1)

        UpdateRenderingMesh()
        I1 += 1
        RaiseEvent Progress("WeldVertices", ProgressMax, I1)
        Visible1 = VisibleCheck
    End Sub
    ''' <summary>
    ''' Replaces objMesh with a mesh that D3DX UVAtlas has unwrapped, guided by an integrated metric
    ''' tensor taken from a 1024x1024 texture. Progress is reported through PercentageCompleted.
    ''' </summary>
    Public Sub CreateUVAttlasGeometry()
        Dim Output1 As UVAtlasOutput
        Try
            Dim AdjacencyB() As Integer
            Dim d1 As Integer
            Dim data As GraphicsStream = Nothing
            Dim data2() As Single

            Dim inSo As System.Type
            Dim texs As Microsoft.DirectX.Direct3D.Texture = Nothing
            Try
                ' The texture is created in the managed pool and disposed in the inner Finally,
                ' together with the tensor stream.
                texs = New Microsoft.DirectX.Direct3D.Texture(StrongInternals.CoreReference.DeviceVar, 1024, 1024, 1, Usage.None, Format.A8R8G8B8, Pool.Managed)
                data = IntegratedMetricTensor.ComputeFromTexture(objMesh, texs, 0, ImtWrap.U Or ImtWrap.V, AddressOf PercentageCompleted)
                ' The stream is read as Singles, four bytes each, so its byte length divided by 4
                ' gives the element count.
                ReDim data2(CInt(data.Length / 4) - 1)
                data.Position = 0

                inSo = GetType(Single)
                d1 = 0

                data2 = CType(data.Read(inSo, New Integer() {CInt(data.Length / 4)}), Single())
                AdjacencyB = objMesh.ConvertPointRepsToAdjacency(New Integer() {})
                ' The tensor array and point-rep adjacency come from the current mesh, and the
                ' atlas targets a 1024x1024 texture size.
                Output1 = UVAtlas.Create(objMesh, 0, 0.5F, 1024, 1024, 2.5F, 0, AdjacencyB, data2, AddressOf PercentageCompleted, 0.1F)

                ' objMesh is swapped only after UVAtlas.Create returns. An exception in any
                ' earlier step ends the block without rethrowing and leaves the mesh as it was.
                objMesh.Dispose()
                objMesh = Nothing
                objMesh = Output1.Mesh
            Catch excps As Exception
            Finally
                If data IsNot Nothing Then data.Dispose()
                If texs IsNot Nothing Then texs.Dispose()
            End Try
        Finally
            ' Output1 is reset whatever happens; the mesh it held now belongs to objMesh.
            Output1 = New UVAtlasOutput
        End Try
        ' Runs on success and after a caught failure alike.
        UpdateRenderingMesh()

    End Sub
    ''' <summary>
    ''' Turns the 0 to 1 fraction from D3DX into a 0 to 100 Progress event; for example, 0.42
    ''' reports 42. It always returns True.
    ''' </summary>
    Private Function PercentageCompleted(ByVal Percentage As Single) As Boolean
        RaiseEvent Progress("CreateUVAttlas", 100, CInt(Percentage * 100))
        Return True
    End Function
#End Region
#Region "Shader implementation"
    ''' <summary>Welds (Merge) common vertices in the geometry to smooth his normals.
    ''' This method takes fully optimizations into account to preserve UV coordinates and avoid texture (image) stretching while welding vertices plus misc fixes.</summary>
    ''' <param name="Epsilon">The Epsilon to define the tolerance level to weld vertices.</param>
    Public Sub WeldVertices(ByVal Epsilon As Single)
        ' The geometry is hidden first. If Drawing stays True for 20000 DoEvents passes, the
        ' method returns without welding and Visible1 stays False.
        Visible1 = False
        If Drawing = True Then
            Dim i2 As Integer
            ' Pumps the message loop so the drawing code can finish before the buffers are locked.
            While Drawing = True
                Application.DoEvents()
                If i2 >= 20000 Then Exit Sub
                i2 += 1
            End While
        End If
        ' The progress total is the face count plus 3 and advances once per face.
        Dim ProgressMax As Integer = objMesh.NumberFaces + 3
        Dim I1 As Integer = 0
        RaiseEvent Progress("WeldVertices", ProgressMax, 0)

        Dim indexB() As Integer = CType(objMesh.LockIndexBuffer(GetType(System.Int32), LockFlags.None, objMesh.NumberFaces * 3), Integer())
        Dim Vertices1() As FVFPositionNormalTextured = Nothing
        GetVertices(Vertices1)
        For f1 As Integer = 0 To objMesh.NumberFaces - 1
            Dim f2, x, fv As Integer
            For f2 = 0 To indexB.Length - 1
                ' Only the three index slots of face f1 itself are skipped. Slots in other faces
                ' that hold the same vertex pass CanWeld at zero distance and merge with it, which
                ' changes nothing.
                If f2 <> f1 * 3 AndAlso f2 <> f1 * 3 + 1 AndAlso f2 <> f1 * 3 + 2 Then
                    For x = 0 To 2
                        If Geometry.CanWeld(Vertices1(indexB(f1 * 3 + x)).Position, Vertices1(indexB(f2)).Position, Epsilon) Then
                            Vertices1(indexB(f2)).Position = (Vertices1(indexB(f1 * 3 + x)).Position + Vertices1(indexB(f2)).Position) / 2
                            Vertices1(indexB(f2)).Normal = (Vertices1(indexB(f1 * 3 + x)).Normal + Vertices1(indexB(f2)).Normal) / 2
                            Vertices1(indexB(f2)).Tu = (Vertices1(indexB(f1 * 3 + x)).Tu + Vertices1(indexB(f2)).Tu) / 2
                            Vertices1(indexB(f2)).Tv = (Vertices1(indexB(f1 * 3 + x)).Tv + Vertices1(indexB(f2)).Tv) / 2
                            ' Every index to the absorbed corner is redirected to the vertex at
                            ' slot f2. Its averaged position, normal and UV were written just
                            ' above.
                            Dim OldIndex As Integer = indexB(f1 * 3 + x)
                            For fv = 0 To indexB.Length - 1
                                If indexB(fv) = OldIndex Then
                                    indexB(fv) = indexB(f2)
                                End If
                            Next
                        End If
                    Next
                End If
            Next
            RaiseEvent Progress("WeldVertices", ProgressMax, I1)
            I1 += 1
        Next
        objMesh.UnlockIndexBuffer()
        SetVertices(Vertices1)

        UpdateRenderingMesh()
        RaiseEvent Progress("WeldVertices", ProgressMax, I1 + 1)
        ' Visibility is set to True here, not restored to the value it had on entry.
        Visible1 = True
    End Sub
#End Region

End Class
