' The handlers here prepare per-vertex editing copies of the selected animated model, particle
' system or billboard, and run scene-wide validate-then-clean or validate-then-optimize passes
' over every geometry. Entering either edit mode fills VertexWeightModifyMeches with one entry per
' geometry container. Each entry gets a managed clone of the container's mesh posed by its bone or
' parent-frame matrices, and a position-plus-colour point clone whose vertices are tinted for
' display. The animation root is then disabled. Every path that changes the scene sets Modified
' and calls CorePaint, so the viewport redraws from the new state.
Imports Nimbus
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checking the item builds a posed working copy and a blue point mesh for each container of
    ''' the selected object. Unchecking it returns to SelectObject mode.
    ''' </summary>
    Private Sub EditAnimationVerticesMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditAnimationVerticesMenuItem.CheckedChanged
        ' Setting Checked before both Created1 and MainFormLoaded_ are True raises this event but
        ' does no work.
        If Created1 = False Or MainFormLoaded_ = False Then Exit Sub

        If EditAnimationVerticesMenuItem.Checked Then

            ' Clearing Checked raises CheckedChanged again, which runs the Else branch and calls
            ' ExitEditMode(SelectObject), so an empty selection never enters the mode.
            If NimbusScene.SelectedObject < 0 Then EditAnimationVerticesMenuItem.Checked = False : Exit Sub

            ' For any other object type the item stays checked and nothing is built; only the
            ' repaint below runs.
            If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.AnimatedModel Or NimbusScene.SelectedObjectType = NimbusScene.ObjectType.ParticleSystem Or NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Billboard Then

                ExitEditMode(EditingMode.EditGeometryVertices)
                ' ReDim without Preserve discards every entry from a previous edit session. With
                ' zero containers the array is empty and the loop is skipped.
                ReDim VertexWeightModifyMeches(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).NumberOfContainers - 1)
                For x As Integer = 0 To NimbusScene.AnimationLayer(NimbusScene.SelectedObject).NumberOfContainers - 1
                    ' The root's Update(0) runs before any CombinedTransformationMatrix or offset
                    ' matrix is read in this iteration.
                    DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).Update(0)
                    Dim GeometryContainer1 As GeometryContainerLayer = NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(x)

                    VertexWeightModifyMeches(x).SkinInfoBackUp = New List(Of SkinInformation)

                    Dim PositionStream As GraphicsStream
                    Dim PositionBufferStream As GraphicsStream

                    Dim Col As Integer
                    Dim Meshoption As MeshFlags

                    ' The clone keeps 32-bit indices only when the original has them, and it is
                    ' always placed in the managed pool.
                    If GeometryContainer1.GetOriginalMesh.Options.Use32Bit = True Then Meshoption = MeshFlags.Use32Bit
                    Meshoption = MeshFlags.Managed Or Meshoption '16bit clean up
                    ' MeshRep uses the same declaration as the original, so its vertex stride and
                    ' element offsets match. Posed positions are written here while the original
                    ' stays untouched.
                    VertexWeightModifyMeches(x).MeshRep = GeometryContainer1.GetOriginalMesh.Clone(Meshoption, GeometryContainer1.GetOriginalMesh.Declaration(), UIRender.Core.Direct3DDevice)
                    VertexWeightModifyMeches(x).Original = GeometryContainer1.GetOriginalMesh
                    VertexWeightModifyMeches(x).Enabled = GeometryContainer1.Enabled

                    If Not GeometryContainer1.SkinInformation Is Nothing Then

                        VertexWeightModifyMeches(x).SkinInfo = GeometryContainer1.SkinInformation
                        ' UpdateSkinnedMesh reads the source and destination buffers with this
                        ' declaration, so it must match the original that MeshRep was cloned from.
                        VertexWeightModifyMeches(x).SkinInfo.Declaration = VertexWeightModifyMeches(x).Original.Declaration
                        VertexWeightModifyMeches(x).IsSkinned = True

                        ' With zero bones this becomes an empty array.
                        Dim BoneMatrices(VertexWeightModifyMeches(x).SkinInfo.NumberBones - 1) As Microsoft.DirectX.Matrix

                        For y As Integer = 0 To VertexWeightModifyMeches(x).SkinInfo.NumberBones - 1
                            ' Each skinning matrix is the bone's offset matrix times its combined
                            ' frame transform. The offset moves a vertex from mesh space into bone
                            ' space before the frame moves it back into the posed pose.
                            BoneMatrices(y) = Microsoft.DirectX.Matrix.Multiply(GeometryContainer1.GetOffsetMatrices(y), GeometryContainer1.GetFrames(y).CombinedTransformationMatrix)
                        Next

                        ' The original is locked read-only as the skinning source, and MeshRep is
                        ' locked writable as the destination. Both streams start at offset 0 so
                        ' vertex 0 lines up with vertex 0.
                        PositionBufferStream = VertexWeightModifyMeches(x).Original.LockVertexBuffer(LockFlags.ReadOnly)
                        PositionStream = VertexWeightModifyMeches(x).MeshRep.LockVertexBuffer(LockFlags.None)

                        PositionBufferStream.Position = 0
                        PositionStream.Position = 0

                        VertexWeightModifyMeches(x).Matrices = BoneMatrices
                        ' The matrices are kept on the entry, and software skinning blends every
                        ' vertex of the original by its bone weights into MeshRep.
                        VertexWeightModifyMeches(x).SkinInfo.UpdateSkinnedMesh(BoneMatrices, Nothing, PositionBufferStream, PositionStream)

                        ' Both buffers must be unlocked before MeshRep is cloned below.
                        VertexWeightModifyMeches(x).MeshRep.UnlockVertexBuffer()
                        VertexWeightModifyMeches(x).Original.UnlockVertexBuffer()
                        PositionStream.Dispose()
                        PositionStream = Nothing
                        PositionBufferStream.Dispose()
                        PositionBufferStream = Nothing

                        ' Reducing the clone to Position | Diffuse gives a 16-byte vertex: 12
                        ' bytes of three floats, then a 4-byte ARGB colour. The colour loop
                        ' depends on this layout.
                        VertexWeightModifyMeches(x).MeshPointRep = VertexWeightModifyMeches(x).MeshRep.Clone(VertexWeightModifyMeches(x).MeshRep.Options.Value, VertexFormats.Diffuse Or VertexFormats.Position, UIRender.Core.Direct3DDevice)
                        VertexWeightModifyMeches(x).Vertices = Nothing
                        ' One record per original vertex. The point clone has the same vertex
                        ' count, so index y addresses the same vertex in both.
                        ReDim VertexWeightModifyMeches(x).Vertices(VertexWeightModifyMeches(x).Original.NumberVertices - 1)
                        PositionStream = VertexWeightModifyMeches(x).MeshPointRep.LockVertexBuffer(LockFlags.None)

                        PositionStream.Position = 0
                        Col = Color.Blue.ToArgb

                        For y As Integer = 0 To VertexWeightModifyMeches(x).Original.NumberVertices - 1
                            VertexWeightModifyMeches(x).Vertices(y).VertexIndex = y
                            ' Skipping the 12 position bytes and writing 4 colour bytes leaves the
                            ' stream at 16·(y+1). For example, vertex 2's colour is written at
                            ' bytes 44–47.
                            PositionStream.Position += 12
                            PositionStream.Write(Col)

                        Next

                        VertexWeightModifyMeches(x).MeshPointRep.UnlockVertexBuffer()
                        PositionStream.Dispose()
                        PositionStream = Nothing
                    Else

                        VertexWeightModifyMeches(x).IsSkinned = False
                        ' An unskinned container is posed by the frame named in ParentFrameName.
                        ' If no such frame exists, MeshRep stays an unposed copy and the entry
                        ' keeps no point mesh or vertex records.
                        Dim FrameBone As Nimbus.AnimationFrameLayer = DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.Find(GeometryContainer1.ParentFrameName)

                        If FrameBone Is Nothing = False Then
                            Dim VertexStream As GraphicsStream = VertexWeightModifyMeches(x).MeshRep.LockVertexBuffer(LockFlags.None)

                            ' A single matrix stands in for the bone array, so Matrices has the
                            ' same shape for skinned and unskinned entries.
                            VertexWeightModifyMeches(x).Matrices = New Microsoft.DirectX.Matrix() {CType(FrameBone.CombinedTransformationMatrix, Microsoft.DirectX.Matrix)}
                            VertexStream.Position = 0

                            For i As Integer = 0 To VertexWeightModifyMeches(x).MeshRep.NumberVertices - 1
                                ' Position must be the first element of each vertex. The three
                                ' Reads run left to right, giving X, Y, Z.
                                Dim VertexPosition As New Nimbus.Vector3(CSng(VertexStream.Read(GetType(Single))), CSng(VertexStream.Read(GetType(Single))), CSng(VertexStream.Read(GetType(Single))))
                                ' TransformCoordinate treats the point as w = 1 and divides the
                                ' result by w.
                                VertexPosition = Nimbus.Vector3.TransformCoordinate(VertexPosition, VertexWeightModifyMeches(x).Matrices(0))

                                ' Each step moves back over the 12 bytes just read, overwrites
                                ' them with the transformed position, then skips the rest of the
                                ' vertex. With a 32-byte stride, it skips 20 bytes to reach the
                                ' next vertex at offset 32.
                                VertexStream.Position -= 12
                                VertexStream.Write(VertexPosition.X)
                                VertexStream.Write(VertexPosition.Y)
                                VertexStream.Write(VertexPosition.Z)
                                VertexStream.Position += VertexWeightModifyMeches(x).MeshRep.NumberBytesPerVertex - 12
                            Next

                            VertexWeightModifyMeches(x).MeshRep.UnlockVertexBuffer()
                            VertexStream.Dispose()
                            VertexStream = Nothing


                            ' Built from the already transformed MeshRep, so the points sit at the
                            ' frame-posed positions.
                            VertexWeightModifyMeches(x).MeshPointRep = VertexWeightModifyMeches(x).MeshRep.Clone(VertexWeightModifyMeches(x).MeshRep.Options.Value, VertexFormats.Diffuse Or VertexFormats.Position, UIRender.Core.Direct3DDevice)
                            VertexWeightModifyMeches(x).Vertices = Nothing
                            ReDim VertexWeightModifyMeches(x).Vertices(VertexWeightModifyMeches(x).Original.NumberVertices - 1)
                            VertexStream = VertexWeightModifyMeches(x).MeshPointRep.LockVertexBuffer(LockFlags.None)

                            VertexStream.Position = 0
                            Col = Color.Blue.ToArgb
                            For y As Integer = 0 To VertexWeightModifyMeches(x).Original.NumberVertices - 1
                                VertexWeightModifyMeches(x).Vertices(y).VertexIndex = y
                                VertexStream.Position += 12
                                VertexStream.Write(Col)

                            Next
                            VertexWeightModifyMeches(x).MeshPointRep.UnlockVertexBuffer()
                            VertexStream.Dispose()
                            VertexStream = Nothing
                        End If

                    End If

                    GeometryContainer1 = Nothing


                Next

                ' Only this mode swaps the tree's context menu to EditVerticesMenuStrip.
                SelectedObjectTree.ContextMenuStrip = EditVerticesMenuStrip
                ' The root is disabled only after every container has been prepared.
                ' EnabledToolStripMenuItem can set it back.
                DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).Enabled = False

            End If

            ' Repaints even when the selected type was not eligible.
            Call CorePaint()

        Else
            ExitEditMode(EditingMode.SelectObject)
        End If

    End Sub

    ''' <summary>
    ''' Follows the same build as vertex editing, with these differences: points are black, each
    ''' vertex record also gets its bone indices, weights and bone names, and unskinned containers
    ''' are left disabled with no point mesh.
    ''' </summary>
    Private Sub EditAnimationWeightsMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditAnimationWeightsMenuItem.CheckedChanged
        If Created1 = False Or MainFormLoaded_ = False Then Exit Sub

        If EditAnimationWeightsMenuItem.Checked Then
            If NimbusScene.SelectedObject < 0 Then EditAnimationWeightsMenuItem.Checked = False : Exit Sub

            If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.ParticleSystem Or NimbusScene.SelectedObjectType = NimbusScene.ObjectType.AnimatedModel Or NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Billboard Then
                ExitEditMode(EditingMode.EditAnimationWeights)
                ReDim VertexWeightModifyMeches(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).NumberOfContainers - 1)
                ' No Update(0) is called here, so the frame matrices are used in whatever state
                ' they currently hold.
                For X As Integer = 0 To NimbusScene.AnimationLayer(NimbusScene.SelectedObject).NumberOfContainers - 1
                    Dim GeometryContainer1 As GeometryContainerLayer = NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(X)
                    VertexWeightModifyMeches(X).SkinInfoBackUp = New List(Of SkinInformation)
                    Dim Col As Integer
                    Dim PositionStream As GraphicsStream
                    Dim PositionBufferStream As GraphicsStream


                    Dim Meshoption As MeshFlags
                    If GeometryContainer1.GetOriginalMesh.Options.Use32Bit = True Then Meshoption = MeshFlags.Use32Bit
                    ' The managed flag is combined with the original's 32-bit index setting, as in
                    ' the vertex-editing handler.
                    Meshoption = MeshFlags.Managed Or Meshoption '16bit clean up
                    VertexWeightModifyMeches(X).MeshRep = GeometryContainer1.GetOriginalMesh.Clone(Meshoption, GeometryContainer1.GetOriginalMesh.Declaration(), UIRender.Core.Direct3DDevice)
                    VertexWeightModifyMeches(X).Original = GeometryContainer1.GetOriginalMesh
                    VertexWeightModifyMeches(X).Enabled = GeometryContainer1.Enabled

                    If Not GeometryContainer1.SkinInformation Is Nothing Then


                        VertexWeightModifyMeches(X).SkinInfo = GeometryContainer1.SkinInformation
                        VertexWeightModifyMeches(X).SkinInfo.Declaration = VertexWeightModifyMeches(X).Original.Declaration
                        VertexWeightModifyMeches(X).IsSkinned = True

                        Dim BoneMatrices(VertexWeightModifyMeches(X).SkinInfo.NumberBones - 1) As Microsoft.DirectX.Matrix

                        For Y As Integer = 0 To VertexWeightModifyMeches(X).SkinInfo.NumberBones - 1
                            BoneMatrices(Y) = Microsoft.DirectX.Matrix.Multiply(GeometryContainer1.GetOffsetMatrices(Y), GeometryContainer1.GetFrames(Y).CombinedTransformationMatrix)
                        Next


                        PositionBufferStream = VertexWeightModifyMeches(X).Original.LockVertexBuffer(LockFlags.ReadOnly)
                        PositionStream = VertexWeightModifyMeches(X).MeshRep.LockVertexBuffer(LockFlags.None)

                        PositionBufferStream.Position = 0
                        PositionStream.Position = 0

                        VertexWeightModifyMeches(X).Matrices = BoneMatrices
                        ' Skinned positions go into MeshRep the same way as in vertex editing, so
                        ' weights are shown on the posed mesh.
                        VertexWeightModifyMeches(X).SkinInfo.UpdateSkinnedMesh(BoneMatrices, Nothing, PositionBufferStream, PositionStream)

                        VertexWeightModifyMeches(X).MeshRep.UnlockVertexBuffer()
                        VertexWeightModifyMeches(X).Original.UnlockVertexBuffer()
                        PositionStream.Dispose()
                        PositionStream = Nothing
                        PositionBufferStream.Dispose()
                        PositionBufferStream = Nothing

                        VertexWeightModifyMeches(X).MeshPointRep = VertexWeightModifyMeches(X).MeshRep.Clone(VertexWeightModifyMeches(X).MeshRep.Options.Value, VertexFormats.Diffuse Or VertexFormats.Position, UIRender.Core.Direct3DDevice)
                        ' ReDim without Preserve already replaces any earlier Vertices array.
                        ReDim VertexWeightModifyMeches(X).Vertices(VertexWeightModifyMeches(X).Original.NumberVertices - 1)
                        PositionStream = VertexWeightModifyMeches(X).MeshPointRep.LockVertexBuffer(LockFlags.None)

                        PositionStream.Position = 0
                        Col = Color.Black.ToArgb

                        ' The Type object is cached for the three position Reads made per vertex.
                        Dim pv As Type = GetType(Single)
                        For Y As Integer = 0 To VertexWeightModifyMeches(X).Original.NumberVertices - 1
                            VertexWeightModifyMeches(X).Vertices(Y).VertexIndex = Y
                            ' The shared GetVertexBoneWeightInfo receives vertex Y, the record's
                            ' index and weight arrays, and the container's SkinInformation.
                            ' VertexBonesIndex is tested for Nothing right after this call.
                            GeometryContainerLayer.GetVertexBoneWeightInfo(Y, VertexWeightModifyMeches(X).Vertices(Y).VertexBonesIndex, VertexWeightModifyMeches(X).Vertices(Y).VertexWeights, GeometryContainer1.SkinInformation)

                            ' Three discarded Single reads advance 12 bytes, so the colour lands
                            ' at the same 16-byte slot offset as in the vertex-editing loop.
                            PositionStream.Read(pv) : PositionStream.Read(pv) : PositionStream.Read(pv)
                            PositionStream.Write(Col)

                            If VertexWeightModifyMeches(X).Vertices(Y).VertexBonesIndex Is Nothing = False Then
                                ' VertexBonesNames runs parallel to VertexBonesIndex. For example,
                                ' indices {3, 7} give the names of bones 3 and 7 at positions 0
                                ' and 1.
                                ReDim VertexWeightModifyMeches(X).Vertices(Y).VertexBonesNames(VertexWeightModifyMeches(X).Vertices(Y).VertexBonesIndex.Length - 1)
                                For IO As Integer = 0 To VertexWeightModifyMeches(X).Vertices(Y).VertexBonesIndex.Length - 1
                                    VertexWeightModifyMeches(X).Vertices(Y).VertexBonesNames(IO) = VertexWeightModifyMeches(X).SkinInfo.GetBoneName(VertexWeightModifyMeches(X).Vertices(Y).VertexBonesIndex(IO))
                                Next
                            End If

                        Next

                        VertexWeightModifyMeches(X).MeshPointRep.UnlockVertexBuffer()
                        PositionStream.Dispose()
                        PositionStream = Nothing
                    Else

                        ' Without skin information there are no weights to edit. The entry, not
                        ' the container, is disabled, and it keeps only its MeshRep clone.
                        VertexWeightModifyMeches(X).IsSkinned = False
                        VertexWeightModifyMeches(X).Enabled = False

                    End If

                    GeometryContainer1 = Nothing


                Next
                DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).Enabled = False
            End If

            Call CorePaint()
        Else
            ExitEditMode(EditingMode.SelectObject)
        End If

    End Sub


    ''' <summary>
    ''' Copies the menu's Checked state onto the selected animation root. With no selection it falls
    ''' back to SelectObject mode instead.
    ''' </summary>
    Private Sub EnabledToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnabledToolStripMenuItem.Click
        If NimbusScene.SelectedObject < 0 Then ExitEditMode(EditingMode.SelectObject) : Exit Sub
        DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).Enabled = EnabledToolStripMenuItem.Checked
        CorePaint()
    End Sub



    Private Sub UndoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoToolStripMenuItem.Click
        ' Undo runs first so the enabled states and tooltips below reflect the list after the
        ' change.
        ChangesList.Undo()
        UndoToolStripMenuItem.Enabled = ChangesList.CanUndo
        UndoToolStripMenuItem.ToolTipText = "Undo: " & ChangesList.GetUndoToolTipText

        RedoToolStripMenuItem.Enabled = ChangesList.CanRedo
        RedoToolStripMenuItem.ToolTipText = "Redo: " & ChangesList.GetRedoToolTipText
        CorePaint()

    End Sub

    ''' <summary>
    ''' Runs the vertex-cache optimisation over every scene geometry. A geometry whose validation
    ''' text starts with the bowtie prefix can be cleaned instead, and that geometry gets no
    ''' optimisation in this pass. Any other non-empty text shows a warning and ends the whole pass.
    ''' Nothing or an empty string counts as valid.
    ''' </summary>
    Private Sub ToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem2.Click

        For O As Integer = 0 To NimbusScene.GeometryCount - 1
            Dim I As String = NimbusScene.Geometry(O).Validate

            If Not I Is Nothing Then
                If I.StartsWith("D3DXValidMesh: A bowtie") = True Then
                    Dim Answer As DialogResult = UIMessageBox.MessageBox("Mesh Validation", "Bowties where found in this mesh. A bowtie is the usage of a single vertex by two separate fans of triangles. Will you like to fix this and duplicate the vertex so that each fan has its own vertex.", MessageType.Critical, "Fix", "Cancel")
                    ' Cancel stops the loop. Earlier geometries keep their changes, while Modified
                    ' and the repaint below are skipped.
                    If Answer <> DialogResult.OK Then Exit Sub
                    NimbusScene.Geometry(O).Clean(CleanType.Bowties)
                Else
                    ' Exit Sub here also skips Modified and CorePaint for geometries already
                    ' optimised.
                    If I <> "" Then UIMessageBox.MessageBox("Direct3D Warning", I, MessageType.Exclamation, "", "") : Exit Sub
                    NimbusScene.Geometry(O).Optimize(MeshFlags.OptimizeVertexCache)
                End If
            Else
                NimbusScene.Geometry(O).Optimize(MeshFlags.OptimizeVertexCache)
            End If
        Next
        Me.Modified = True
        Call Me.CorePaint()
    End Sub
    ''' <summary>
    ''' Uses the same validate-and-prompt pattern, but valid geometries get CleanType.BackFacing
    ''' instead of an optimisation.
    ''' </summary>
    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click

        For O As Integer = 0 To NimbusScene.GeometryCount - 1
            Dim I As String = NimbusScene.Geometry(O).Validate
            If Not I Is Nothing Then
                If I.StartsWith("D3DXValidMesh: A bowtie") = True Then
                    Dim Answer As DialogResult = UIMessageBox.MessageBox("Mesh Validation", "Bowties where found in this mesh. A bowtie is the usage of a single vertex by two separate fans of triangles. Will you like to fix this and duplicate the vertex so that each fan has its own vertex.", MessageType.Critical, "Fix", "Cancel")
                    If Answer <> DialogResult.OK Then Exit Sub
                    NimbusScene.Geometry(O).Clean(CleanType.Bowties)
                Else
                    If I <> "" Then UIMessageBox.MessageBox("Direct3D Warning", I, MessageType.Exclamation, "", "") : Exit Sub
                    NimbusScene.Geometry(O).Clean(CleanType.BackFacing)
                End If
            Else
                NimbusScene.Geometry(O).Clean(CleanType.BackFacing)
            End If


        Next
        Me.Modified = True
        Call Me.CorePaint()
    End Sub

    ''' <summary>
    ''' Uses the same pattern, with valid geometries reordered by OptimizeStripeReorder.
    ''' </summary>
    Private Sub ToolStripMenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem5.Click

        For O As Integer = 0 To NimbusScene.GeometryCount() - 1
            Dim I As String = NimbusScene.Geometry(O).Validate
            If Not I Is Nothing Then
                If I.StartsWith("D3DXValidMesh: A bowtie") = True Then
                    Dim Answer As DialogResult = UIMessageBox.MessageBox("Mesh Validation", "Bowties where found in this mesh. A bowtie is the usage of a single vertex by two separate fans of triangles. Will you like to fix this and duplicate the vertex so that each fan has its own vertex.", MessageType.Critical, "Fix", "Cancel")

                    If Answer <> DialogResult.OK Then Exit Sub
                    NimbusScene.Geometry(O).Clean(CleanType.Bowties)
                Else
                    If I <> "" Then UIMessageBox.MessageBox("Direct3D Warning", I, MessageType.Exclamation, "", "") : Exit Sub
                    NimbusScene.Geometry(O).Optimize(MeshFlags.OptimizeStripeReorder)
                End If
            Else
                NimbusScene.Geometry(O).Optimize(MeshFlags.OptimizeStripeReorder)
            End If
        Next
        Me.Modified = True
        Call Me.CorePaint()
    End Sub

    ''' <summary>
    ''' Uses the same pattern, with valid geometries passed to OptimizeCompact.
    ''' </summary>
    Private Sub ToolStripMenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem4.Click
        For O As Integer = 0 To NimbusScene.GeometryCount - 1
            Dim I As String = NimbusScene.Geometry(O).Validate
            If Not I Is Nothing Then
                If I.StartsWith("D3DXValidMesh: A bowtie") = True Then
                    Dim Answer As DialogResult = UIMessageBox.MessageBox("Mesh Validation", "Bowties where found in this mesh. A bowtie is the usage of a single vertex by two separate fans of triangles. Will you like to fix this and duplicate the vertex so that each fan has its own vertex.", MessageType.Critical, "Fix", "Cancel")

                    If Answer <> DialogResult.OK Then Exit Sub
                    NimbusScene.Geometry(O).Clean(CleanType.Bowties)
                Else
                    If I <> "" Then UIMessageBox.MessageBox("Direct3D Warning", I, MessageType.Exclamation, "", "") : Exit Sub
                    NimbusScene.Geometry(O).Optimize(MeshFlags.OptimizeCompact)
                End If
            Else
                NimbusScene.Geometry(O).Optimize(MeshFlags.OptimizeCompact)
            End If
        Next
        Me.Modified = True
        Call Me.CorePaint()

    End Sub

    ''' <summary>
    ''' Unlike the other passes, declining the bowtie fix here only skips that geometry, and the
    ''' loop goes on to the next one.
    ''' </summary>
    Private Sub ToolStripMenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem3.Click
        For O As Integer = 0 To NimbusScene.GeometryCount() - 1
            Dim I As String = NimbusScene.Geometry(O).Validate
            If Not I Is Nothing Then
                If I.StartsWith("D3DXValidMesh: A bowtie") = True Then
                    Dim Answer As DialogResult = UIMessageBox.MessageBox("Mesh Validation", "Bowties where found in this mesh. A bowtie is the usage of a single vertex by two separate fans of triangles. Will you like to fix this and duplicate the vertex so that each fan has its own vertex.", MessageType.Critical, "Fix", "Cancel")


                    ' An accepted fix cleans bowties but skips the attribute sort for this
                    ' geometry in this pass.
                    If Answer = DialogResult.OK Then
                        NimbusScene.Geometry(O).Clean(CleanType.Bowties)
                    End If
                Else
                    If I <> "" Then UIMessageBox.MessageBox("Direct3D Warning", I, MessageType.Exclamation, "", "") : Exit Sub
                    NimbusScene.Geometry(O).Optimize(MeshFlags.OptimizeAttributeSort)
                End If
            Else
                NimbusScene.Geometry(O).Optimize(MeshFlags.OptimizeAttributeSort)
            End If
        Next
        Me.Modified = True
        Call Me.CorePaint()
    End Sub

    ''' <summary>
    ''' Turns every scene geometry on and marks the document modified.
    ''' </summary>
    Private Sub EnableAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableAllToolStripMenuItem.Click
        For O As Integer = 0 To NimbusScene.GeometryCount() - 1
            NimbusScene.Geometry(O).Enabled = True
        Next

        Me.Modified = True
        CorePaint()
    End Sub

    ''' <summary>
    ''' Turns every scene geometry off and marks the document modified.
    ''' </summary>
    Private Sub DisableAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisableAllToolStripMenuItem.Click
        For O As Integer = 0 To NimbusScene.GeometryCount() - 1
            NimbusScene.Geometry(O).Enabled = False
        Next

        Me.Modified = True
        CorePaint()
    End Sub

    ''' <summary>
    ''' Cleans bowties on every geometry without validating first, then sorts attributes and
    ''' recomputes both bounds, because the vertex buffer changes. A GeometryException is reported
    ''' and the loop continues with the next geometry. Other exception types are not caught here.
    ''' </summary>
    Private Sub FixBowtiesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FixBowtiesToolStripMenuItem.Click
        For O As Integer = 0 To NimbusScene.GeometryCount() - 1
            Try
                NimbusScene.Geometry(O).Clean(CleanType.Bowties)
                NimbusScene.Geometry(O).Optimize(MeshFlags.OptimizeAttributeSort)
                NimbusScene.Geometry(O).ComputeBoundingBox()
                NimbusScene.Geometry(O).ComputeBoundingSphere()
                Modified = True
            Catch ex As Nimbus.GeometryException
                UIMessageBox.MessageBox("Optimizing Gometry: " & NimbusScene.Geometry(O).Name, "Nimbus could not clean the geometry bowties. Editing and modifying this geometry may result corruption of the application. We strongly advice that you should rearrange this geometry in its original CAD application that is, the software used to create this geometry.", MessageType.Critical, "", "")
            End Try
        Next
        ' Set even when every geometry failed, so the document is always marked modified after
        ' this pass.
        Modified = True
        CorePaint()
    End Sub


End Class
