' Menu and tool handlers edit the scene held in NimbusScene: terrain sculpting, simplifying and
' tessellating, planting geometry on terrain, vertex joining and welding, and material-use checks.
' Most mesh-changing handlers first call RecordChange with a Restore action, so the mesh state
' before the edit can be brought back later. Edit modes are switched through ExitEditMode, and the
' SculptTool panel is shown or hidden to match. The animation sculpt handler fills the form-level
' VertexWeightModifyMeches array with one entry per animation container, each holding a posed
' working copy of that container's mesh. The sculpt tool works on these entries.
Imports Nimbus
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Menu Items"

    Private Sub UpdateLensChangesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpdateLensChangesToolStripMenuItem.Click
        ' Applies only when a camera is selected; for any other object type the click does
        ' nothing.
        If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Camera Then
            NimbusScene.Camera(NimbusScene.SelectedObject).ApplyLensChanges()
        End If
    End Sub
#End Region

    Private Sub SToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SToolStripMenuItem.Click
        If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Terrain Then
            If NimbusScene.SelectedObject > -1 Then
                ' The terrain's recorded changes are cleared before it becomes read-only, so no
                ' stored restore point remains for an object that can no longer be edited.
                ChangesList.Clear(NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain)
                NimbusScene.Terrain(NimbusScene.SelectedObject).SetToReadonly()
            End If
        End If
    End Sub


    Private Sub ScoolpTerrainToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScoolpTerrainToolStripMenuItem.Click
        ' Checked means the item was just turned on. A restore point is recorded before sculpting
        ' starts, then ExitEditMode is called with the sculpt mode and the tool panel is docked at
        ' the top and shown.
        If ScoolpTerrainToolStripMenuItem.Checked = True Then
            RecordChange(Changes.ChangeType.Mesh, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, "", -1, "")
            ExitEditMode(EditingMode.EditSculptGeometry)
            SculptTool.TabIndex = 0
            SculptTool.Dock = DockStyle.Top
            SculptTool.Visible = True
        Else
            ' Unchecking returns to object selection and hides the sculpt panel.
            ExitEditMode(EditingMode.SelectObject)

            SculptTool.Visible = False
        End If
    End Sub

    Private Sub SimplifyToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimplifyToolStripMenuItem1.Click
        ' The clone in _mesh is the fallback: if a memory exception leaves the terrain with no
        ' mesh, the catch blocks put this copy back.
        Dim _mesh As Microsoft.DirectX.Direct3D.Mesh = Nothing
        Dim _adjacency As Integer()
        Try
            ' The restore point is taken before any mesh is replaced, so the unsimplified terrain
            ' can be brought back.
            RecordChange(Changes.ChangeType.Mesh, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, "", -1, "")
            _mesh = NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh.Clone(NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh.Options.Value, NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh.Declaration, NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh.Device)
            ' The adjacency passed to Simplify is derived from the live mesh; the clone has the
            ' same topology.
            _adjacency = NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh.ConvertPointRepsToAdjacency(New Integer() {})
            ' "/" gives a Double, which the Integer assignment rounds. For example, 12 faces give
            ' 2.4, which rounds to 2, so the next test exits; 13 faces give 2.6, which rounds to
            ' 3, and simplification goes ahead.
            Dim newFaceCount As Integer = NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh.NumberFaces / 5

            ' With fewer than 3 target faces the clone is released and the terrain is left
            ' unchanged.
            If newFaceCount < 3 Then
                _mesh.Dispose()
                _mesh = Nothing
                _adjacency = Nothing
                Exit Sub
            End If

            Dim _simplified As Microsoft.DirectX.Direct3D.Mesh = Microsoft.DirectX.Direct3D.Mesh.Simplify(_mesh, _adjacency, newFaceCount, CType(Microsoft.DirectX.Direct3D.MeshFlags.SimplifyFace, Integer))
            ' The new mesh is installed before the old one is disposed, so the terrain always
            ' points at a valid mesh once the swap is done.
            Dim _oldMesh As Microsoft.DirectX.Direct3D.Mesh = NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh
            NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh = _simplified
            _oldMesh.Dispose()
            _mesh.Dispose()
        Catch ex As InsufficientMemoryException
            ' The clone is put back only when the terrain has lost its mesh. If the failure
            ' happened before the swap, the original is still in place and is kept.
            If NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh Is Nothing Then
                NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh = _mesh
            End If
        Catch ex2 As OutOfVideoMemoryException
            If NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh Is Nothing Then
                NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh = _mesh
            End If
        End Try
    End Sub
    Private Sub TessellateNPatchesToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TessellateNPatchesToolStripMenuItem1.Click
        Dim _mesh As Microsoft.DirectX.Direct3D.Mesh = Nothing
        Dim _adjacency As Integer()
        Try
            ' A restore point is recorded first, as in the simplify handler.
            RecordChange(Changes.ChangeType.Mesh, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, "", -1, "")
            _mesh = NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh.Clone(NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh.Options.Value, NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh.Declaration, NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh.Device)
            _adjacency = NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh.ConvertPointRepsToAdjacency(New Integer() {})
            ' Tessellation reads the live terrain mesh with 2.0 segments per edge. The clone made
            ' above is kept only as the fallback for the catch blocks.
            Dim _tessellated As Microsoft.DirectX.Direct3D.Mesh = Microsoft.DirectX.Direct3D.Mesh.TessellateNPatches(NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh, _adjacency, 2.0F, True)

            Dim _oldMesh As Microsoft.DirectX.Direct3D.Mesh = NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh
            ' The old mesh is swapped out and then disposed, in the same order as in the simplify
            ' handler.
            NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh = _tessellated
            _oldMesh.Dispose()
            _mesh.Dispose()
        Catch ex As InsufficientMemoryException
            If NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh Is Nothing Then
                NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh = _mesh
            End If
        Catch ex2 As OutOfVideoMemoryException
            If NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh Is Nothing Then
                NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh = _mesh
            End If

        End Try
    End Sub

    Private Sub AnimationSculpToolMenuItem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnimationSculpToolMenuItem.CheckedChanged
        ' Changes to Checked raised while the form is still being built or loaded are ignored.
        If Created1 = False Or Me.MainFormLoaded_ = False Then
            Exit Sub
        End If
        Dim c As Integer
        Dim flags1 As MeshFlags
        If AnimationSculpToolMenuItem.Checked = True Then
            ' With nothing selected, the item is unchecked again. Setting Checked raises this
            ' event a second time, and that call runs the Else branch at the end.
            If NimbusScene.SelectedObject < 0 Then
                AnimationSculpToolMenuItem.Checked = False
                Exit Sub
            End If
            ' Sculpting of weights applies only to LOD, animated and morph geometry. Other
            ' selected types fall through to leaving edit mode.
            If ((NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Lod) Or (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.AnimatedGeometry) Or (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.MorphGeometry)) Then

                ExitEditMode(EditingMode.EditSculptGeometry)
                SculptTool.TabIndex = 0
                SculptTool.Dock = DockStyle.Top
                SculptTool.Visible = True

                ' One working entry is made for each container of the selected animation layer, so
                ' the array indices match container indices.
                ReDim VertexWeightModifyMeches(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).NumberOfContainers - 1)
                For c = 0 To (NimbusScene.AnimationLayer(NimbusScene.SelectedObject).NumberOfContainers - 1)
                    With NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(c)
                        VertexWeightModifyMeches(c).SkinInfoBackUp = New List(Of SkinInformation)
                        ' The working copy is managed and write-only, and keeps 32-bit indices
                        ' when the original uses them.
                        With .GetOriginalMesh.Options
                            If .Use32Bit Then flags1 = MeshFlags.Use32Bit
                            flags1 = MeshFlags.Managed Or MeshFlags.WriteOnly Or flags1
                        End With


                        ' MeshRep is a separate copy on the UI device. It receives the posed
                        ' vertex positions, while Original keeps the bind-pose data.
                        VertexWeightModifyMeches(c).MeshRep = .GetOriginalMesh.Clone(flags1, .GetOriginalMesh.Declaration, Nimbus.UIRender.Core.Direct3DDevice)

                        VertexWeightModifyMeches(c).Original = .GetOriginalMesh
                        VertexWeightModifyMeches(c).Enabled = .Enabled

                        ' Skinned containers are posed through their skin information; unskinned
                        ' ones are posed by their parent frame's matrix further below.
                        If Not .SkinInformation Is Nothing Then
                            VertexWeightModifyMeches(c).SkinInfo = .SkinInformation
                            VertexWeightModifyMeches(c).SkinInfo.Declaration = VertexWeightModifyMeches(c).Original.Declaration
                            VertexWeightModifyMeches(c).IsSkinned = True
                            Dim it As Integer
                            ' Each bone matrix is the bone's offset matrix multiplied by its
                            ' frame's combined transform. This is the usual pair that takes a
                            ' bind-pose vertex to its posed position.
                            Dim matrice_(VertexWeightModifyMeches(c).SkinInfo.NumberBones - 1) As Microsoft.DirectX.Matrix
                            For it = 0 To (VertexWeightModifyMeches(c).SkinInfo.NumberBones - 1)
                                matrice_(it) = Microsoft.DirectX.Matrix.Multiply(.GetOffsetMatrices()(it), .GetFrames()(it).CombinedTransformationMatrix)
                            Next
                            ' Original is locked read-only as the source and MeshRep is locked
                            ' writable as the destination. Both streams start at 0 so
                            ' UpdateSkinnedMesh maps the vertices one to one.
                            Dim vb As GraphicsStream = VertexWeightModifyMeches(c).Original.LockVertexBuffer(LockFlags.ReadOnly)
                            Dim vb2 As GraphicsStream = VertexWeightModifyMeches(c).MeshRep.LockVertexBuffer(LockFlags.None)
                            vb.Position = 0 : vb2.Position = 0

                            ' The matrices are kept in the entry so later sculpt steps can pose
                            ' vertices the same way.
                            VertexWeightModifyMeches(c).Matrices = matrice_
                            VertexWeightModifyMeches(c).SkinInfo.UpdateSkinnedMesh(matrice_, Nothing, vb, vb2)

                            VertexWeightModifyMeches(c).MeshRep.UnlockVertexBuffer()
                            VertexWeightModifyMeches(c).Original.UnlockVertexBuffer()
                            vb2.Dispose() : vb2 = Nothing : vb.Dispose() : vb = Nothing

                            ' MeshPointRep is a Position|Diffuse copy with 16 bytes per vertex: 12
                            ' for the position, then a 4-byte colour.
                            VertexWeightModifyMeches(c).MeshPointRep = VertexWeightModifyMeches(c).MeshRep.Clone(VertexWeightModifyMeches(c).MeshRep.Options.Value, VertexFormats.Position Or VertexFormats.Diffuse, Nimbus.UIRender.Core.Direct3DDevice)
                            VertexWeightModifyMeches(c).Vertices = Nothing
                            ReDim VertexWeightModifyMeches(c).Vertices(VertexWeightModifyMeches(c).Original.NumberVertices - 1)
                            vb2 = VertexWeightModifyMeches(c).MeshPointRep.LockVertexBuffer(LockFlags.None)
                            vb2.Position = 0
                            Dim col As Integer = Color.Blue.ToArgb
                            ' Each pass skips the 12 position bytes and writes the colour, which
                            ' moves the stream exactly one 16-byte vertex. For example, vertex 0's
                            ' colour sits at byte 12 and vertex 1's at byte 28. Every vertex
                            ' starts blue, and its VertexIndex is its own index.
                            For it = 0 To (VertexWeightModifyMeches(c).Original.NumberVertices - 1)
                                VertexWeightModifyMeches(c).Vertices(it).VertexIndex = it
                                vb2.Position += 12
                                vb2.Write(col)
                            Next
                            VertexWeightModifyMeches(c).MeshPointRep.UnlockVertexBuffer()
                            vb2.Dispose() : vb2 = Nothing
                        Else
                            VertexWeightModifyMeches(c).IsSkinned = False
                            ' Unskinned containers are placed by the frame found under the
                            ' container's ParentFrameName in the layer's bone tree.
                            Dim _frame As AnimationFrameLayer = DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.Find(.ParentFrameName)
                            Dim x As Integer = 0
                            ' If no frame is found, MeshRep keeps its untransformed positions and
                            ' no point mesh or vertex list is built for this container.
                            If Not _frame Is Nothing Then
                                Dim _stream As GraphicsStream = VertexWeightModifyMeches(c).MeshRep.LockVertexBuffer(LockFlags.None)
                                VertexWeightModifyMeches(c).Matrices = New Microsoft.DirectX.Matrix() {_frame.CombinedTransformationMatrix}
                                _stream.Position = 0
                                For x = 0 To (VertexWeightModifyMeches(c).MeshRep.NumberVertices - 1)
                                    ' The loop reads the first 12 bytes of each vertex as the
                                    ' position, steps back, and writes the transformed position
                                    ' over it. It then skips the rest of the stride. For example,
                                    ' with 32 bytes per vertex it skips 20.
                                    Dim pos As New Nimbus.Vector3(_stream.Read(GetType(System.Single)), _stream.Read(GetType(System.Single)), _stream.Read(GetType(System.Single)))
                                    pos = Nimbus.Vector3.TransformCoordinate(pos, VertexWeightModifyMeches(c).Matrices(0))
                                    _stream.Position -= 12
                                    _stream.Write(pos.X) : _stream.Write(pos.Y) : _stream.Write(pos.Z)
                                    _stream.Position += (VertexWeightModifyMeches(c).MeshRep.NumberBytesPerVertex - 12)
                                Next
                                VertexWeightModifyMeches(c).MeshRep.UnlockVertexBuffer()
                                _stream.Dispose() : _stream = Nothing
                                VertexWeightModifyMeches(c).MeshPointRep = VertexWeightModifyMeches(c).MeshRep.Clone(VertexWeightModifyMeches(c).MeshRep.Options.Value, VertexFormats.Position Or VertexFormats.Diffuse, Nimbus.UIRender.Core.Direct3DDevice)
                                VertexWeightModifyMeches(c).Vertices = Nothing
                                ReDim VertexWeightModifyMeches(c).Vertices(VertexWeightModifyMeches(c).Original.NumberVertices - 1)
                                Dim vb2 As GraphicsStream = VertexWeightModifyMeches(c).MeshPointRep.LockVertexBuffer(LockFlags.None)
                                vb2.Position = 0
                                Dim col As Integer = Color.Blue.ToArgb
                                For x = 0 To (VertexWeightModifyMeches(c).Original.NumberVertices - 1)
                                    VertexWeightModifyMeches(c).Vertices(x).VertexIndex = x
                                    vb2.Position += 12
                                    vb2.Write(col)
                                Next
                                VertexWeightModifyMeches(c).MeshPointRep.UnlockVertexBuffer()
                                vb2.Dispose() : vb2 = Nothing
                            End If
                        End If
                    End With
                Next
                ' The selected layer's node under "Bones" in the object tree is expanded, and the
                ' layer root is disabled while sculpting.
                SelectedObjectTree.Nodes("Bones").Nodes(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Name).Expand()
                DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).Enabled = False
            Else
                ExitEditMode(EditingMode.SelectObject)
                SculptTool.Visible = False
            End If
            ' The view is repainted after entering or failing to enter the sculpt mode; the
            ' unchecked branch does not repaint.
            CorePaint()
        Else
            ExitEditMode(EditingMode.SelectObject)
            SculptTool.Visible = False
        End If

    End Sub

    Private Sub TerrainCreationTool1_Done(ByVal Created As Boolean) Handles TerrainCreationTool1.Done
        ' A created terrain is added to the scene and tree. If no terrain was current before, the
        ' newly added one, at the last index, becomes current.
        If Created = True Then
            NimbusScene.AddTerrain(TerrainCreationTool1.tr, SelectedObjectTree)
            If NimbusScene.CurrentTerrain <= (-1) Then
                NimbusScene.CurrentTerrain = (NimbusScene.TerrainCount - 1)
            End If
        End If
        ' The tool is hidden and selection mode restored whether or not a terrain was created.
        TerrainCreationTool1.Visible = False
        ExitEditMode(EditingMode.SelectObject)
    End Sub

    Private Sub PlantOnToTerrainToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PlantOnToTerrainToolStripMenuItem.Click
        If NimbusScene.SelectedObject > -1 Then
            If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then
                ' The height is sampled from the current terrain, not a selected one, at the
                ' geometry's X and Z.
                Dim TerrainYHeight As Single = NimbusScene.Terrain(NimbusScene.CurrentTerrain).GetSurfaceHeight(NimbusScene.Geometry(NimbusScene.SelectedObject).X, NimbusScene.Geometry(NimbusScene.SelectedObject).Z)

                ' Set Y so that the bottom of the bounding box (the vertices' own box, placed at the
                ' object's position) meets the terrain height. With Min.Y at -1 and terrain at 2, Y
                ' becomes 3.
                NimbusScene.Geometry(NimbusScene.SelectedObject).Y = TerrainYHeight - NimbusScene.Geometry(NimbusScene.SelectedObject).BoundingBox.Min.Y
                NimbusScene.Geometry(NimbusScene.SelectedObject).Update()
                ' The footprint and base read next are the box placed at the new position.
                Dim GeoMinY As Single = NimbusScene.Geometry(NimbusScene.SelectedObject).Y + NimbusScene.Geometry(NimbusScene.SelectedObject).BoundingBox.Min.Y
                ' The vertex loop below uses Nov, the vertex count of the current terrain's mesh.
                Dim Nov As Integer = NimbusScene.Terrain(NimbusScene.CurrentTerrain).D3DMesh.NumberVertices
                Dim Geoz As Single = NimbusScene.Geometry(NimbusScene.SelectedObject).Z + NimbusScene.Geometry(NimbusScene.SelectedObject).BoundingBox.Max.Z
                Dim Geoz2 As Single = NimbusScene.Geometry(NimbusScene.SelectedObject).Z + NimbusScene.Geometry(NimbusScene.SelectedObject).BoundingBox.Min.Z
                Dim Geox As Single = NimbusScene.Geometry(NimbusScene.SelectedObject).X + NimbusScene.Geometry(NimbusScene.SelectedObject).BoundingBox.Max.X
                Dim Geox2 As Single = NimbusScene.Geometry(NimbusScene.SelectedObject).X + NimbusScene.Geometry(NimbusScene.SelectedObject).BoundingBox.Min.X
                ' Rec is the geometry's footprint in X and Z; Rec2 surrounds it as the blend ring.
                Dim Rec As New Rectangle3D(Geox2, Geoz2, Geox, Geoz)
                ' The margin is half the magnitude of the Max coordinate, taken outward on both sides.
                ' With Min.X 10 and Max.X 20, the first argument is 0 and the third is 30.
                Dim Rec2 As New Rectangle3D(Geox2 - Math.Abs(Geox / 2), Geoz2 - Math.Abs(Geoz / 2), Geox + Math.Abs(Geox / 2), Geoz + Math.Abs(Geoz / 2))

                Dim y As Type = GetType(System.Single)
                ' The loop treats the first 12 bytes of each vertex as the X, Y, Z position and
                ' skips the remaining NumbExtraBytes. For example, with 32 bytes per vertex it
                ' skips 20.
                Dim sr As GraphicsStream = NimbusScene.Terrain(NimbusScene.CurrentTerrain).D3DMesh.LockVertexBuffer(Microsoft.DirectX.Direct3D.LockFlags.None)

                sr.Position = 0
                Dim NumbExtraBytes As Integer = (NimbusScene.Terrain(NimbusScene.CurrentTerrain).D3DMesh.NumberBytesPerVertex - 12)
                For xx As Integer = 0 To (Nov - 1)
                    Dim Pos As New Microsoft.DirectX.Vector3(sr.Read(y), sr.Read(y), sr.Read(y))

                    sr.Position -= 12
                    ' Vertices under the footprint are set to the object's base height. Those only
                    ' in the wider ring are moved toward that height by LerpCosine with a factor
                    ' of 0.5. All other vertices are written back unchanged.
                    If Rec.Contains(Pos.X, Pos.Z) Then
                        Pos.Y = GeoMinY
                    ElseIf Rec2.Contains(Pos.X, Pos.Z) Then
                        Pos.Y = MathAide.LerpCosine(Pos.Y, GeoMinY, 0.5F)
                    End If
                    sr.Write(New Single() {Pos.X, Pos.Y, Pos.Z})
                    sr.Position += NumbExtraBytes
                Next
                NimbusScene.Terrain(NimbusScene.CurrentTerrain).D3DMesh.UnlockVertexBuffer()
                ' The terrain recalculates its transformation once, after the vertex buffer is
                ' unlocked.
                NimbusScene.Terrain(NimbusScene.CurrentTerrain).CalculateTransformation()
            End If
        End If

    End Sub

    Private Sub SelectedObjectProperty_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectedObjectProperty.Click

    End Sub

    Private Sub RadianToDegreeConverterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadianToDegreeConverterToolStripMenuItem.Click
        ' One converter window is reused, and a new one is made only if none exists or the last
        ' one was closed and disposed.
        If degreetoradtool Is Nothing OrElse degreetoradtool.IsDisposed Then degreetoradtool = New DegreeTool
        degreetoradtool.Show()
    End Sub

    Private Sub JoinVerticesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles JoinVerticesToolStripMenuItem.Click
        If EditMode = EditingMode.EditGeometryVertices Then
            ' Joining needs vertex edit mode and at least two selected vertices; otherwise nothing
            ' is recorded or changed.
            If SelectedVertices.Count >= 2 Then
                ' The restore point is labelled "Join Vertices" and taken before any vertex moves.
                ChangesList.RecordChange(Nimbus.UIRender.Core, Changes.ChangeType.Mesh, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, "", -1, "Join Vertices")
                Dim c As Integer
                Dim NormalVer() As Nimbus.FVFPositionNormalTextured = Nothing
                Dim IndiciesCopy As New List(Of Integer)
                Dim Pos As Nimbus.Vector3
                With NimbusScene.Geometry(NimbusScene.SelectedObject)
                    Dim Indides() As Integer = Nothing
                    .GetIndices(Indides)
                    IndiciesCopy.AddRange(Indides)

                    .GetVertices(NormalVer)

                    ' The selected positions are summed and then divided by the count. For
                    ' example, (0,0,0) and (2,4,0) average to (1,2,0).
                    For c = 0 To SelectedVertices.Count - 1
                        Pos += NormalVer(SelectedVertices(c)).Position

                    Next
                    Pos /= SelectedVertices.Count
                    For c = 0 To (SelectedVertices.Count - 1)

                        ' Every selected vertex moves to the average, and the matching overlay
                        ' vertex in EditVertices moves too and keeps its colour. The triangles
                        ' still index separate vertices that now share one position.
                        NormalVer(SelectedVertices(c)).Position = Pos
                        EditVertices(SelectedVertices(c)) = New Nimbus.FVFPositionColored(NormalVer(SelectedVertices(c)).Position, EditVertices(SelectedVertices(c)).Color)
                    Next
                    .SetVertices(NormalVer)
                    IndiciesCopy = Nothing
                    Indides = Nothing
                End With

            End If
        End If
    End Sub

    Private Sub WeldSelectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WeldSelectionToolStripMenuItem.Click
        If EditMode = EditingMode.EditGeometryVertices Then
            ' Same preconditions as joining, recorded under "Weld Vertices".
            If SelectedVertices.Count >= 2 Then
                ChangesList.RecordChange(Nimbus.UIRender.Core, Changes.ChangeType.Mesh, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, "", -1, "Weld Vertices")
                Dim c As Integer
                Dim NormalVer() As Nimbus.FVFPositionNormalTextured = Nothing
                Dim IndiciesCopy As New List(Of Integer)
                Dim Pos As Nimbus.Vector3
                With NimbusScene.Geometry(NimbusScene.SelectedObject)
                    Dim Indides() As Integer = Nothing
                    .GetIndices(Indides)
                    IndiciesCopy.AddRange(Indides)

                    .GetVertices(NormalVer)

                    For c = 0 To SelectedVertices.Count - 1
                        Pos += NormalVer(SelectedVertices(c)).Position
                        ' Each selected vertex after the first is redirected to the first in the
                        ' index copy, one occurrence per pass until none is left. For example,
                        ' with selection {5, 9, 12}, a triangle (9, 3, 12) becomes (5, 3, 5).
                        If c > 0 Then
                            While IndiciesCopy.Contains(SelectedVertices(c))
                                IndiciesCopy(IndiciesCopy.IndexOf(SelectedVertices(c))) = SelectedVertices(0)
                            End While
                        End If

                    Next
                    Pos /= SelectedVertices.Count
                    ' Only the first selected vertex moves to the average position. The others
                    ' stay in the vertex buffer, but the rewritten indices no longer refer to
                    ' them.
                    NormalVer(SelectedVertices(0)).Position = Pos
                    EditVertices(SelectedVertices(0)) = New Nimbus.FVFPositionColored(Pos, EditVertices(SelectedVertices(0)).Color)
                    .SetVertices(NormalVer)

                    ' The rewritten indices replace the mesh's index data after the vertex
                    ' positions are set.
                    .SetIndices(IndiciesCopy.ToArray, Nothing, True)
                    IndiciesCopy = Nothing
                    Indides = Nothing
                End With
                ' Welding ends the selection: the selection list is cleared, the items that need a
                ' selection are disabled, every overlay vertex is coloured blue again, and the
                ' property grid is emptied.
                SelectedVertices.Clear()
                RemoveSelectedVerticesToolStripMenuItem.Enabled = False
                JoinVerticesToolStripMenuItem.Enabled = False
                For c = 0 To EditVertices.Count - 1
                    Dim vert As Nimbus.FVFPositionColored = EditVertices(c)
                    vert.Color = Color.Blue
                    EditVertices(c) = vert
                Next
                SelectedObjectProperty.SelectedObjects = Nothing

            End If

        End If
    End Sub

    Private Sub IsInUseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IsInUseToolStripMenuItem.Click
        If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then
            Dim ff As Boolean
            Dim geo() As Integer = Nothing
            ' The attribute buffer holds one material index per triangle. The scan stops at the
            ' first triangle using SelectedMaterialIndex.
            NimbusScene.Geometry(NimbusScene.SelectedObject).GetAttributeBuffer(geo)
            Dim c As Integer
            For c = 0 To (geo.Length - 1)
                If geo(c) = SelectedMaterialIndex Then
                    ff = True : Exit For
                End If
            Next
            ' The message only reports whether the material is used, not how many triangles use
            ' it.
            If ff = True Then
                UIMessageBox.MessageBox("Material Information", "Material " & NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).MaterialName & " is been used by this geometry.", MessageType.Information, "Ok", "")
            Else
                UIMessageBox.MessageBox("Material Information", "Material " & NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).MaterialName & " is not in use by any of this geometry triangles.", MessageType.Information, "Ok", "")
            End If
        ElseIf NimbusScene.SelectedObjectType = NimbusScene.ObjectType.AnimatedGeometryContainer Then
            If NimbusScene.SelectedObject > -1 Then
                ' For a container, both the material and container indices must be set; otherwise
                ' the check exits without a message.
                If SelectedMaterialIndex < 0 Then Exit Sub
                If SelectedContainer < 0 Then Exit Sub
                Dim ff As Boolean
                Dim geo() As Integer = Nothing
                ' The same first-match scan as the geometry branch, over the selected container's
                ' attribute buffer.
                NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(SelectedContainer).GetAttributeBuffer(geo)
                Dim c As Integer
                For c = 0 To (geo.Length - 1)
                    If geo(c) = SelectedMaterialIndex Then
                        ff = True : Exit For
                    End If
                Next
                If ff = True Then
                    UIMessageBox.MessageBox("Material Information", "Material " & NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(SelectedContainer).Material(SelectedMaterialIndex).MaterialName & " is been used by this geometry.", MessageType.Information, "Ok", "")
                Else
                    UIMessageBox.MessageBox("Material Information", "Material " & NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(SelectedContainer).Material(SelectedMaterialIndex).MaterialName & " is not in use by any of this geometry triangles.", MessageType.Information, "Ok", "")
                End If

            End If

        End If
    End Sub
End Class
