' Handles the main form's menu, context-menu and side-panel events. Its tasks are taking a
' screenshot by swapping the render handler, switching point shading, resizing the left and right
' panels by dragging their inner edges, attaching the selected geometry to a bone, tessellating
' the selected geometry and editing or resetting its UV coordinates, and removing bones or bone
' geometry containers. Most handlers act on the current selection held in
' NimbusScene.SelectedObject and SelectedObjectType, and many end with CorePaint to redraw the
' viewer. The resize handlers share the RightPANELDRAGING and LEFTPANELDRAGING flags, which are
' set on mouse down, used on mouse move and cleared on mouse up or leave.
Imports Microsoft.Win32
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports NimbusModeler.Utility
Imports NimbusModeler.MathHelper
Imports Nimbus

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Basic Menu Items"

    ''' <summary>
    ''' Renders the scene once into a texture the size of the viewer, lets the user save it, then
    ''' disposes it. Core_OnRender is swapped for ScreenShotRender so the off-screen pass uses the
    ''' screenshot drawing routine instead of the normal one.
    ''' </summary>
    Private Sub CaptureScreenshotToolStrip_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CaptureScreenshotToolStrip.Click
        Dim Result As Nimbus.Texture = Nothing
        ' Light drawing is switched off before the Try, and the first line grid inside it. The
        ' Finally block turns both back on.
        NimbusScene.DrawLight = False
        RemoveHandler UIRender.Core.Render, AddressOf Core_OnRender
        AddHandler UIRender.Core.Render, AddressOf ScreenShotRender
        Try
            NimbusScene.LineGrid(0).Enabled = False
            UIRender.Core.RenderToTexture(Result, Viewer.Width, Viewer.Height, Direct3D.Filter.Box, 0)
            Assistant.SaveTexture(Result, "Save Screen Shot", "")
            Result.Dispose()
            Result = Nothing
        Finally
            ' Running in Finally means the viewer gets its normal render handler, grid and lights
            ' back even when rendering or saving throws.
            RemoveHandler UIRender.Core.Render, AddressOf ScreenShotRender
            AddHandler UIRender.Core.Render, AddressOf Core_OnRender
            NimbusScene.LineGrid(0).Enabled = True
            NimbusScene.DrawLight = True
        End Try
    End Sub

    ''' <summary>
    ''' The click has already toggled Checked, so the unchecked branch means the user turned points
    ''' off and the checked branch means points were just chosen. Setting 2 in My.Settings stores
    ''' Points and 0 stores Gouraud solid.
    ''' </summary>
    Private Sub PointsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PointsToolStripMenuItem.Click
        Dim CheckAny As Boolean
        If PointsToolStripMenuItem.Checked = False Then
            If GouraudSolidStripMenuItem.Checked = True Then
                CheckAny = True
            End If
            If FlatSolidShadingToolStripMenuItem.Checked = True Then
                CheckAny = True
            End If
            If GouraudWireFrameToolStripMenuItem.Checked = True Then
                CheckAny = True
            End If
            ' Turning points off with no other shading item checked falls back to Gouraud solid,
            ' so one shading item always ends up checked.
            If CheckAny = False Then
                GouraudSolidStripMenuItem.Checked = True
                ' The core's mode is reassigned only when its numeric value is not already zero.
                ' The menu check is set either way.
                If UIRender.Core.ShadingMode <> 0 Then
                    UIRender.Core.ShadingMode = Nimbus.ShadingMode.GouraudSolid
                    My.Settings.ShadingMode = 0
                End If
            End If
        Else
            UIRender.Core.ShadingMode = Nimbus.ShadingMode.Points
            My.Settings.ShadingMode = 2
            ' Choosing points clears the three other shading items, so the choices behave like a
            ' radio group.
            If GouraudSolidStripMenuItem.Checked = True Then
                GouraudSolidStripMenuItem.Checked = False
            End If
            If FlatSolidShadingToolStripMenuItem.Checked = True Then
                FlatSolidShadingToolStripMenuItem.Checked = False
            End If
            If GouraudWireFrameToolStripMenuItem.Checked = True Then
                GouraudWireFrameToolStripMenuItem.Checked = False
            End If
        End If
    End Sub

#End Region

#Region "Menu System"

    ''' <summary>
    ''' Delete removes whatever the current edit mode works on. Modified is set True on every Delete
    ''' press, even when the edit mode matches none of the four branches.
    ''' </summary>
    Private Sub SelectedObjectTree_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Delete Then
            If EditMode = EditingMode.SelectObject Then
                DeleteSelectedObject()
            ElseIf EditMode = EditingMode.EditGeometryFaces Then
                RemoveSelectedFaces()
            ElseIf EditMode = EditingMode.EditGeometryVertices Then
                RemoveSelectedVertices()
            ElseIf EditMode = EditingMode.EditMaterial Then
                RemoveSelectedMaterial()
            End If
            Modified = True
        End If
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        AboutBox1.Show()
    End Sub

#End Region

#Region "Panel Modifications"
    ''' <summary>
    ''' A drag starts only if MouseMove has already put the resize cursor up, that is, when the
    ''' pointer is on the panel's edge zone. A non-left button clears any drag in progress.
    ''' </summary>
    Private Sub RightPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RightPanel.MouseDown
        If RightPanel.Cursor <> Cursors.Arrow Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                RightPANELDRAGING = True
            Else
                RightPANELDRAGING = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Leaving the panel ends the drag. A pointer that moves faster than the panel can follow
    ''' therefore stops the resize.
    ''' </summary>
    Private Sub RightPanel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles RightPanel.MouseLeave
        RightPanel.Cursor = Cursors.Arrow
        RightPANELDRAGING = False
    End Sub

    Private Sub RightPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RightPanel.MouseMove
        ' The grab zone is the two leftmost pixels of the right panel, where it meets the viewer.
        If e.X = 0 Or e.X = 1 Then
            RightPanel.Cursor = System.Windows.Forms.Cursors.SizeWE
        Else
            RightPanel.Cursor = Cursors.Arrow
        End If
        If RightPANELDRAGING Then
            ' Layout is suspended on both panels, the right panel's children, the container and
            ' the viewer. The size change is then laid out once when they resume, not once per
            ' control.
            RightPanel.SuspendLayout()
            LeftPanel.SuspendLayout()
            For i As Integer = 0 To RightPanel.Controls.Count - 1
                RightPanel.Controls.Item(i).SuspendLayout()
            Next
            ViewerContainer.SuspendLayout()
            If Not (Viewer Is Nothing) Then Viewer.SuspendLayout()
            ' The new width is the distance from the mouse to the form's right client edge. For
            ' example, a client width of 1000 with the mouse at form x 760 gives a panel 240
            ' pixels wide.
            RightPanel.Size = New System.Drawing.Size(ClientRectangle.Width - PointToClient(MousePosition).X, 0)
            ViewerContainer.ResumeLayout()
            If Not (Viewer Is Nothing) Then Viewer.ResumeLayout()
            LeftPanel.ResumeLayout()
            RightPanel.ResumeLayout()
            For i As Integer = 0 To RightPanel.Controls.Count - 1
                RightPanel.Controls.Item(i).ResumeLayout()
            Next
        End If
    End Sub

    ''' <summary>
    ''' Repaints only if a drag actually happened, so an ordinary click on the panel does not redraw
    ''' the scene.
    ''' </summary>
    Private Sub RightPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RightPanel.MouseUp
        If RightPANELDRAGING = True Then
            CorePaint()
        End If
        RightPANELDRAGING = False
    End Sub

    ''' <summary>
    ''' The object tree is hidden for the duration of a left-panel drag. LeftPanel_MouseUp shows it
    ''' again.
    ''' </summary>
    Private Sub LeftPanel_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LeftPanel.MouseDown
        If LeftPanel.Cursor <> Cursors.Arrow Then
            If e.Button = Windows.Forms.MouseButtons.Left Then
                LEFTPANELDRAGING = True
                If Not SelectedObjectTree Is Nothing Then SelectedObjectTree.Visible = False
            Else
                LEFTPANELDRAGING = False
            End If
        End If
    End Sub

    Private Sub LeftPanel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles LeftPanel.MouseLeave
        LeftPanel.Cursor = Cursors.Arrow
        LEFTPANELDRAGING = False
    End Sub

    Private Sub LeftPanel_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LeftPanel.MouseMove

        ' The grab zone is the two rightmost pixels of the left panel. With a width of 200, that
        ' means x values of 198 or 199.
        If e.X = LeftPanel.Width - 2 Or e.X = LeftPanel.Width - 1 Then
            LeftPanel.Cursor = System.Windows.Forms.Cursors.SizeWE
        Else
            LeftPanel.Cursor = Cursors.Arrow
        End If
        If LEFTPANELDRAGING Then
            LeftPanel.SuspendLayout()
            RightPanel.SuspendLayout()
            ViewerContainer.SuspendLayout()
            If Not (Viewer Is Nothing) Then Viewer.SuspendLayout()
            For i As Integer = 0 To LeftPanel.Controls.Count - 1
                LeftPanel.Controls.Item(i).SuspendLayout()
            Next
            ' The new width equals the mouse's x position in form client coordinates, because the
            ' left panel starts at the form's left edge.
            LeftPanel.Size = New System.Drawing.Size(PointToClient(MousePosition).X, 0)
            ViewerContainer.ResumeLayout()
            If Not (Viewer Is Nothing) Then Viewer.ResumeLayout()
            LeftPanel.ResumeLayout()
            RightPanel.ResumeLayout()
            For i As Integer = 0 To LeftPanel.Controls.Count - 1
                LeftPanel.Controls.Item(i).ResumeLayout()
            Next
        End If
    End Sub

    Private Sub LeftPanel_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles LeftPanel.MouseUp
        If LEFTPANELDRAGING = True Then
            ' Restores the tree hidden in LeftPanel_MouseDown before repainting.
            SelectedObjectTree.Visible = True
            CorePaint()
        End If
        LEFTPANELDRAGING = False
    End Sub
#End Region

#Region "Context Menu System"

    Private Sub NimbusHelpToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NimbusHelpToolStripMenuItem.Click
        ' The help form is shown modally and disposed as soon as it closes.
        Dim hlp As New F1
        hlp.ShowDialog()
        hlp.Dispose()
    End Sub

    ''' <summary>
    ''' Geometry can only be attached while the root is shown in its binding pose. Otherwise the
    ''' user is told to check that item first, and the edit mode is left unchanged.
    ''' </summary>
    Private Sub AddGeometryToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddGeometryToolStripMenuItem.Click
        If GotoBindingPoseToolStripMenuItem.Checked = False Then
            UIMessageBox.MessageBox("Nimbus Standard Edition", "Please Check the Binding Pose in the context menu before adding geometry to this root bone and try again.", MessageType.Information, "Ok", "")
            Exit Sub
        End If
        ExitEditMode(EditingMode.EditAnimation_AddGeometry)
    End Sub

    ''' <summary>
    ''' Moves a scene geometry into the bone named selectedBoneName under the animation root at
    ''' lastrootboneID, then mirrors the result in the object tree. The mesh is cleaned of bowties
    ''' and an undo point is recorded first. The attach steps run only when lastrootboneID is not -1
    ''' and the named bone is found.
    ''' </summary>
    Sub CreateAnimationLayer(ByVal GeometryIndex As Integer)
        Dim NewMeshLayer As New GeometryContainerLayer
        NimbusScene.Geometry(GeometryIndex).Clean(CleanType.Bowties)
        NimbusScene.Geometry(GeometryIndex).Update()
        'Make sure that the user can undo this action.
        RecordChange(Changes.ChangeType.Mesh, Changes.ChangeAction.Restore, GeometryIndex, Nimbus.NimbusScene.ObjectType.Geometry, -1, "", -1, "Fixing Geometry for Animation")
        If lastrootboneID <> -1 Then
            Dim BoneFrame As AnimationFrameLayer = CType(NimbusScene.AnimationLayer(lastrootboneID), AnimationLayerRoot).ChildBone.Find(selectedBoneName)
            If BoneFrame Is Nothing Then
                Exit Sub
            End If
            ' Multiplying by the geometry's world matrix and then by the inverse of the bone's
            ' combined matrix puts the vertices in the bone's local space. Applying the bone's
            ' combined transform again returns them to the world position they had before.
            NimbusScene.Geometry(GeometryIndex).TransformVertices(NimbusScene.Geometry(GeometryIndex).World * Nimbus.Matrix.Invert(BoneFrame.CombinedTransformationMatrix), True)
            NewMeshLayer.SetGeometry(NimbusScene.Geometry(GeometryIndex))

            Try
                ' Both a False result and an exception end the method with a message. The scene
                ' geometry is then not removed.
                If Not NimbusScene.AnimationLayer(lastrootboneID).AddGeometry(NewMeshLayer, selectedBoneName) Then
                    UIMessageBox.MessageBox("Nimbus Standard Edition", "Nimbus was unable to add the selected geometry to the bone specified.", MessageType.Critical, "Ok", "")
                    Exit Sub
                End If
            Catch ex As Exception
                UIMessageBox.MessageBox("Nimbus Standard Edition", "Nimbus was unable to add the selected geometry to the bone specified.", MessageType.Critical, "Ok", "")
                Exit Sub
            End Try

            ' The geometry leaves the scene's own list only after the bone has accepted the
            ' container.
            NimbusScene.RemoveObject(GeometryIndex, Nimbus.NimbusScene.ObjectType.Geometry, SelectedObjectTree)
            'Now we need to fix the materials if there any. Just in case.
            If NewMeshLayer Is Nothing Then
                Exit Sub
            End If
            ' A missing or empty name is replaced by a default, because the container's name is
            ' later used as the key to find its tree node.
            If NewMeshLayer.Name Is Nothing Then
                NewMeshLayer.Name = "Geometry Container"
            ElseIf NewMeshLayer.Name = "" Then
                NewMeshLayer.Name = "Geometry Container"
            End If
            MyScene.AddToObjectTree(SelectedObjectTree.SelectedNode, NewMeshLayer.Name, ObjectTreeNodeType.BoneGeometry)
            For i As Integer = 0 To NewMeshLayer.NumberOfMaterials - 1
                If NewMeshLayer.Materials(i) Is Nothing Then
                    Continue For
                End If
                NewMeshLayer.Material(i).UseMaterialRenderState = True
                If NewMeshLayer.Materials(i).MaterialName Is Nothing Then
                    NewMeshLayer.Materials(i).MaterialName = "Material"
                ElseIf NewMeshLayer.Materials(i).MaterialName = "" Then
                    NewMeshLayer.Materials(i).MaterialName = "Material"
                End If
                ' AddToObjectTree returns the position of the new material node. Its effect node
                ' is then added beneath that node.
                Dim matindex As Integer = MyScene.AddToObjectTree(SelectedObjectTree.SelectedNode.Nodes(NewMeshLayer.Name), NewMeshLayer.Materials(i).MaterialName, ObjectTreeNodeType.BoneGeometryMaterial)
                ' Materials without an effect get only their material node. Those with one also
                ' get an effect node and one node per effect parameter.
                If NewMeshLayer.Materials(i).Effect Is Nothing Then
                    Continue For
                End If
                If NewMeshLayer.Materials(i).Effect.Name Is Nothing Then
                    NewMeshLayer.Materials(i).Effect.Name = "Effect"
                ElseIf NewMeshLayer.Materials(i).Effect.Name = "" Then
                    NewMeshLayer.Materials(i).Effect.Name = "Effect"
                End If
                MyScene.AddToObjectTree(SelectedObjectTree.SelectedNode.Nodes(NewMeshLayer.Name).Nodes(matindex), NewMeshLayer.Materials(i).Effect.Name, ObjectTreeNodeType.BoneGeometryMaterialEffect)
                For j As Integer = 0 To NewMeshLayer.Materials(i).Effect.Parameters.Count - 1
                    ' Nodes(0) is the effect node, which is the only child this loop adds to each
                    ' material node.
                    MyScene.AddToObjectTree(SelectedObjectTree.SelectedNode.Nodes(NewMeshLayer.Name).Nodes(matindex).Nodes(0), NewMeshLayer.Materials(i).Effect.Parameters.Item(j).Name, ObjectTreeNodeType.BoneGeometryMaterialEffectParameter)
                Next
            Next
            'enable add skinning information.
            CreateSkinnedMeshToolStripMenuItem.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Applies the new checked state to the BindingPose of the selected root, but only when a bone
    ''' or animated bone is selected. With nothing selected (SelectedObject below zero), the item is
    ''' unchecked and the form returns to object selection. For any other selected type, the check
    ''' changes but nothing is applied.
    ''' </summary>
    Private Sub GotoBindingPoseToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GotoBindingPoseToolStripMenuItem.Click
        If GotoBindingPoseToolStripMenuItem.Checked Then
            If NimbusScene.SelectedObject >= 0 Then
                If NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Bone Or NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.AnimatedBone Then
                    CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).BindingPose = True
                End If
            Else
                GotoBindingPoseToolStripMenuItem.Checked = False
                ExitEditMode(EditingMode.SelectObject)
            End If
        Else
            If NimbusScene.SelectedObject >= 0 Then
                If NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Bone Or NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.AnimatedBone Then
                    CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).BindingPose = False
                End If
            Else
                GotoBindingPoseToolStripMenuItem.Checked = False
                ExitEditMode(EditingMode.SelectObject)
            End If
        End If
    End Sub

    Private Sub DeleteToolStripMenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem3.Click
        DeleteSelectedObject()
    End Sub

#End Region

#Region "Textures, Light and Effect Controls Events"
    ''' <summary>
    ''' With an effect selected, the editor's parameter replaces the one at selectedparameter and
    ''' the view repaints. With a geometry selected, only the value is copied into the same-named
    ''' parameter of the material at SelectedMaterialIndex, and no repaint follows.
    ''' </summary>
    Private Sub EffectParameterEditor1_ParameterChanged(ByVal param As Nimbus.EffectParameter) Handles EffectParameterEditor1.ParameterChanged
        If NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Effect Then
            If NimbusScene.SelectedObject >= 0 Then
                NimbusScene.Effect(NimbusScene.SelectedObject).Parameters(selectedparameter) = param
                CorePaint()
            End If
        ElseIf NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry Then
            NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Parameter(param.Name).ParameterValue = param.ParameterValue
        End If
    End Sub

    Private Sub TessellateNPatchesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TessellateNPatchesToolStripMenuItem.Click
        ProgressNotificationLable.Text = "Subdivide Operation Progress: "
        ProgressNotificationLable.Visible = True
        ProgressNotificationBar.Visible = True
        ' DoEvents lets the label and bar draw before the tessellation blocks the UI thread.
        System.Windows.Forms.Application.DoEvents()
        If (NimbusScene.SelectedObject >= 0) And (NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry) Then
            ' The progress handler is attached only for a selected geometry. Every later exit path
            ' removes it and hides the progress controls again.
            AddHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
        Else
            ExitEditMode(EditingMode.SelectObject)
            Exit Sub
        End If
        ' Validate returning Nothing or "" counts as a valid mesh, and the mesh is tessellated
        ' directly. A message starting with the bowtie text offers a repair. Any other message is
        ' shown and the operation is abandoned.
        Dim Validate As String = NimbusScene.Geometry(NimbusScene.SelectedObject).Validate
        If Validate Is Nothing Then
            NimbusScene.Geometry(NimbusScene.SelectedObject).TessellateNPatches(2, True)
        ElseIf Validate.StartsWith("D3DXValidMesh: A bowtie") Then
            Dim CallResult As DialogResult = UIMessageBox.MessageBox("Mesh Validation", "Bowties where found in this mesh. A bowtie is the usage of a single vertex by two separate fans of triangles. Will you like to fix this and duplicate the vertex so that each fan has its own vertex.", MessageType.Critical, "Fix", "Cancel")
            ' Any result other than OK, including closing the box, is treated as Cancel.
            If CallResult <> Windows.Forms.DialogResult.OK Then
                RemoveHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
                ProgressNotificationLable.Visible = False
                ProgressNotificationBar.Visible = False
                Exit Sub
            End If
            NimbusScene.Geometry(NimbusScene.SelectedObject).Clean(CleanType.Bowties)
            NimbusScene.Geometry(NimbusScene.SelectedObject).TessellateNPatches(2, True)
        ElseIf Validate = "" Then
            NimbusScene.Geometry(NimbusScene.SelectedObject).TessellateNPatches(2, True)
        Else
            UIMessageBox.MessageBox("Direct3D Warning", Validate, MessageType.Exclamation, "", "")
            RemoveHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
            ProgressNotificationLable.Visible = False
            ProgressNotificationBar.Visible = False
            Exit Sub

        End If
        RemoveHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
        ProgressNotificationLable.Visible = False
        ProgressNotificationBar.Visible = False
        ' Tessellation changes the vertex set, so the bounding box and sphere are recomputed.
        ' Without real-time drawing, the scene is also told the object changed.
        NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingBox()
        NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingSphere()
        If Not NimbusScene.DrawRealTime Then
            NimbusScene.ModifyNoRealTime(NimbusScene.SelectedObject)
        End If
        Modified = True
        CorePaint()
    End Sub

    ''' <summary>
    ''' Passes the selected geometry's vertices, attribute buffer, indices, bounding sphere, subset
    ''' count and materials to a modal UV editor. The array passed in the MList slot is never filled
    ''' and stays Nothing.
    ''' </summary>
    Private Sub EditViewUVToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditViewUVToolStripMenuItem.Click
        Dim UVEdit As New UVEditor()
        UVEdit.RenderingProvider = UIRender.Core
        Dim UVList() As Nimbus.Vector2
        Dim VList() As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured = Nothing
        NimbusScene.Geometry(NimbusScene.SelectedObject).GetVertices(VList)
        Dim SubSetList() As Integer = Nothing
        NimbusScene.Geometry(NimbusScene.SelectedObject).GetAttributeBuffer(SubSetList)
        Dim IndicesList() As Integer = Nothing
        Dim MList() As Short = Nothing
        NimbusScene.Geometry(NimbusScene.SelectedObject).GetIndices(IndicesList)
        UVEdit.SetVertices(VList, NimbusScene.Geometry(NimbusScene.SelectedObject).BoundingSphere, SubSetList, IndicesList, MList, NimbusScene.Geometry(NimbusScene.SelectedObject).SubsetCount, NimbusScene.Geometry(NimbusScene.SelectedObject).GetMaterials())
        UVEdit.ShowDialog()
        UVList = UVEdit.GetUV
        ' UVs are written back by vertex index whatever way the dialog was closed. GetUV must
        ' therefore return at least as many entries as VList has.
        For i As Integer = 0 To VList.Length - 1
            VList(i).Tu = UVList(i).X
            VList(i).Tv = UVList(i).Y
        Next
        NimbusScene.Geometry(NimbusScene.SelectedObject).SetVertices(VList)
        NimbusScene.Geometry(NimbusScene.SelectedObject).UpdateGeometry()
        ' The camera's lens changes are reapplied after the geometry update.
        NimbusScene.Camera(NimbusScene.SelectedCamera).ApplyLensChanges()
    End Sub

    ''' <summary>
    ''' Sets both texture coordinates of every vertex of the selected geometry to zero and pushes
    ''' the vertices back. No repaint is issued here.
    ''' </summary>
    Private Sub ResetUVToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResetUVToolStripMenuItem.Click
        Dim VList() As FVFPositionNormalTextured = Nothing
        NimbusScene.Geometry(NimbusScene.SelectedObject).GetVertices(VList)
        For i As Integer = 0 To VList.Length - 1
            VList(i).Tu = 0
            VList(i).Tv = 0
        Next
        NimbusScene.Geometry(NimbusScene.SelectedObject).SetVertices(VList)
        NimbusScene.Geometry(NimbusScene.SelectedObject).UpdateGeometry()

    End Sub
#End Region

    'Paint after removing the selected object.
    Private Sub PaintAfterRemoval()
        CorePaint()
    End Sub

    ''' <summary>
    ''' DELETINGOBJECT stays True while the removal runs and is cleared at the end. An animated bone
    ''' is deleted as a whole object. For a plain bone, either the bone named selectedBoneName is
    ''' removed, or, if no bone is named, the geometry container at SelectedContainer is cleared.
    ''' </summary>
    Private Sub RemoveToolStripMenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RemoveToolStripMenuItem3.Click
        DELETINGOBJECT = True
        If NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.AnimatedBone Then
            DeleteSelectedObject()
        ElseIf NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Bone Then
            'Removing bone frames from Animation Frame
            Try
                If selectedBoneName <> "" Then
                    ' A False result means the bone was refused. The message tells the user to
                    ' delete its key frames first, and the tree is left unchanged.
                    If Not NimbusScene.AnimationLayer(NimbusScene.SelectedObject).RemoveBone(selectedBoneName) Then
                        UIMessageBox.MessageBox("Invalid Operation", "The selected bone can not be removed until it's input connections are deleted. Please delete any key frame from the animation before removing this bone.", MessageType.Information, "", "")
                    Else
                        ' The root's tree node is taken by its position SelectedObject under
                        ' "Bones". Its subtree is then searched recursively for the bone's name,
                        ' and only the first match is removed.
                        Dim BoneNode() As TreeNode = SelectedObjectTree.Nodes.Item("Bones").Nodes.Item(NimbusScene.SelectedObject).Nodes.Find(selectedBoneName, True)
                        If (Not BoneNode Is Nothing) Then
                            If BoneNode.Length > 0 Then
                                ' The bone and container selection is cleared before the node
                                ' goes, so no later action refers to the removed bone.
                                selectedBoneName = ""
                                SelectedContainer = -1
                                BoneNode(0).Remove()
                            End If
                        End If
                    End If
                    SelectedObjectTree.Refresh()
                    ' The animation controller is reset to the scene's maximum animation time and
                    ' tick rate, since the set of bones just changed.
                    AnimationController.SetScene(NimbusScene.MaxAnimationTime, NimbusScene.TicksPerSecond)
                ElseIf SelectedContainer <> -1 Then
                    'make sure the occurrencias are removed from the tree.
                    If Not NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(SelectedContainer) Is Nothing Then
                        ' The container's name is read before its slot is set to Nothing, because
                        ' that name is needed afterwards to find its tree node.
                        Dim ContainerName As String = NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(SelectedContainer).Name
                        NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(SelectedContainer) = Nothing
                        ' Here the root's tree node is found by the animation layer's name, not by
                        ' position. The search is recursive, so nodes with the same name at any
                        ' depth are checked.
                        For i As Integer = 0 To SelectedObjectTree.Nodes.Item("Bones").Nodes.Item(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Name).Nodes.Find(ContainerName, True).Length - 1
                            If Not SelectedObjectTree.Nodes.Item("Bones").Nodes.Item(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Name).Nodes.Find(ContainerName, True)(i).Tag Is Nothing Then
                                ' Only a node tagged as BoneGeometry is removed. Material or
                                ' effect nodes that share the container's name are left alone.
                                If CType(SelectedObjectTree.Nodes.Item("Bones").Nodes.Item(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Name).Nodes.Find(ContainerName, True)(i).Tag, ObjectNodeType).NodeType = ObjectTreeNodeType.BoneGeometry Then
                                    SelectedObjectTree.Nodes.Item("Bones").Nodes.Item(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Name).Nodes.Find(ContainerName, True)(i).Remove()
                                    ' Stops after the first removal, so at most one tree node is
                                    ' removed per call.
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
                'Due to a little update to the little engine I decided to do this.
            End Try
        End If
        'Object Deleted Effectively.
        DELETINGOBJECT = False
    End Sub


End Class
