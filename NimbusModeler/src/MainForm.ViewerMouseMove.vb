' Turns mouse movement over the 3D viewer into edits of the current scene, and turns a left-button
' release into a selection that is mirrored in the object tree. Viewer_MouseMove rescales the
' cursor when the viewer and back buffer sizes differ and works out the movement since the last
' event. It then hands the movement to one per-mode or per-object-type handler, updates the drag
' or tool rectangle outline in LineRec, and repaints. ModifyAnimationWeightsOnMouseMove is one of
' those handlers: it edits the bone weights of vertices under the weight tool rectangle that
' Viewer_MouseMove last placed. SelectObjectUnderMouseOnMouseUp picks the object under the cursor
' and syncs the tree node, context menu and property grid.
Imports System.ComponentModel
Imports System.Runtime.InteropServices

Imports Nimbus
Imports Nimbus.UIRender
Imports NimbusModeler.CoreModifiers

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse move over the viewer. It shows the raw cursor position, then does
    ''' nothing more until UIRender.Core exists and is initialized, because the back buffer size and
    ''' the painting below depend on it.
    ''' </summary>
    Private Sub Viewer_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        MousePos.Text = String.Concat("{X: ", e.X.ToString(), " | Y: ", e.Y.ToString(), "}")

        If UIRender.Core Is Nothing Then
            Exit Sub
        End If

        If Not UIRender.Core.Initialized Then
            Exit Sub
        End If

        Dim x, y As Integer
        x = e.X
        y = e.Y

        ' When the viewer and the back buffer differ in size, each axis is scaled by a factor
        ' instead of being used as is. For example, with basey = 0.5 and y = 100, a viewer shorter
        ' than the buffer gives 150 and a taller one gives 50. When the heights are equal, y is
        ' left unchanged.
        If Viewer.ClientRectangle.Height < UIRender.Core.BackBufferHeight Then
            y = y + (basey * y)
        ElseIf Viewer.ClientRectangle.Height > UIRender.Core.BackBufferHeight Then
            y = y - (basey * y)
        End If

        If Viewer.ClientRectangle.Width < UIRender.Core.BackBufferWidth Then
            x = x + (basex * x)
        ElseIf Viewer.ClientRectangle.Width > UIRender.Core.BackBufferWidth Then
            x = x - (basex * x)
        End If

        ' mpx and mpy are the movement since the previous event, measured in the rescaled space.
        ' For example, a previous x of 100 and a current x of 104 give mpx = 4. Every handler
        ' below gets both this difference and the absolute x and y.
        Dim mpx, mpy As Single
        mpx = x - MouseMovementDifference.X
        mpy = y - MouseMovementDifference.Y

        ' Starts False, so the viewer is repainted only when a branch below asks for it.
        Dim refresh As Boolean

        ' While the space bar is held and a camera is selected, the move drives that camera and no
        ' other edit runs. Dragging is cleared so no selection rectangle is drawn.
        If SpaceBarDown And (Globals.NimbusScene.SelectedCamera >= 0) Then
            Dragging = False
            ModifyCameraOnMouseMove(mpx, mpy, x, y, e.Button)
            refresh = True
            Modified = True
        Else

            ' A left-button move with no mouse operation in progress starts a rubber-band
            ' selection. The rectangle's width and height are then stretched to the cursor
            ' whatever the operation is. Its X and Y origin are not set here, so they keep the
            ' value set elsewhere. The size can go negative when the cursor moves left of or above
            ' the origin.
            If e.Button = Windows.Forms.MouseButtons.Left Then
                If Me.MouseOperation = NimbusModeler.MouseOperation.None Then
                    Dragging = True
                    refresh = True
                End If

                RectangleAssistant.DragginRectangle.Width = x - RectangleAssistant.DragginRectangle.X
                RectangleAssistant.DragginRectangle.Height = y - RectangleAssistant.DragginRectangle.Y

                RectangleAssistant.DragginRectangleScreenSpace.Width = x - RectangleAssistant.DragginRectangleScreenSpace.X
                RectangleAssistant.DragginRectangleScreenSpace.Height = y - RectangleAssistant.DragginRectangleScreenSpace.Y

            End If

            ' Exactly one handler runs for each move, chosen by the edit mode and, in object
            ' selection mode, by the selected object's type. Each branch that calls a handler also
            ' marks the scene as modified and asks for a repaint.
            Select Case Globals.EditMode
                Case EditingMode.EditGeometryVertices

                    ModifyVerticesOnMouseMove(mpx, mpy, x, y, e.Button)
                    refresh = True
                    Modified = True
                Case EditingMode.EditGeometryFaces

                    ModifyGeometryFacesOnMouseMove(mpx, mpy, x, y, e.Button)
                    refresh = True
                    Modified = True
                Case EditingMode.SelectObject
                    ' In object selection mode, only left-button moves change objects. Other
                    ' buttons fall through without a repaint.
                    If e.Button <> Windows.Forms.MouseButtons.Left Then Exit Select
                    If Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then
                        ModifyGeometryOnMouseMove(mpx, mpy, x, y, e.Button)
                        refresh = True
                        Modified = True
                    ElseIf Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Bone Then
                        ' A bone-type selection with no selected bone name goes to the animation
                        ' handler. With a bone name, it goes to the bone handler.
                        If Globals.selectedBoneName = "" Then
                            ModifyAnimationOnMouseMove(mpx, mpy, x, y, e.Button)
                            refresh = True
                            Modified = True
                        Else
                            ModifyBoneOnMouseMove(mpx, mpy, x, y, e.Button)
                            refresh = True
                            Modified = True
                        End If
                    ElseIf Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Animations Then
                        ModifyAnimationOnMouseMove(mpx, mpy, x, y, e.Button)
                        refresh = True
                        Modified = True
                    ElseIf Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Sprite Then
                        ModifySpriteOnMouseMove(mpx, mpy, x, y, e.Button)
                        refresh = True
                        Modified = True
                    ElseIf Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.AnimatedSprite Then
                        ModifyAnimatedSpriteOnMouseMove(mpx, mpy, x, y, e.Button)
                        refresh = True
                        Modified = True
                    ElseIf Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Light Then
                        ModifyLightOnMouseMove(mpx, mpy, x, y, e.Button)
                        refresh = True
                        Modified = True
                    ElseIf Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.ParticleSystem Then
                        ModifyParticleSystemOnMouseMove(mpx, mpy, x, y, e.Button)
                        refresh = True
                        Modified = True
                    ElseIf Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Billboard Then
                        ModifyBillboardOnMouseMove(mpx, mpy, x, y, e.Button)
                        refresh = True
                        Modified = True
                    End If
                ' The weight tool always repaints so its rectangle follows the cursor even while
                ' no button is pressed. It clears Dragging so the weight square, not a selection
                ' band, is drawn. Weights change only while the left button is held.
                Case EditingMode.EditAnimationWeights
                    Dragging = False
                    DrawWeightToolRect = True
                    refresh = True
                    If e.Button = Windows.Forms.MouseButtons.Left Then
                        ModifyAnimationWeightsOnMouseMove(mpx, mpy, x, y, e.Button)
                    End If
                    Modified = True

                ' Sculpting follows the weight tool pattern. The brush square follows the cursor
                ' on every move, and the mesh is changed only while the left button is held and an
                ' object is selected. Animation and bone selections both use the same sculpt
                ' handler.
                Case EditingMode.EditSculptGeometry
                    Dragging = False
                    DrawWeightToolRect = True
                    refresh = True
                    Modified = True
                    If e.Button = Windows.Forms.MouseButtons.Left And (Globals.NimbusScene.SelectedObject >= 0) Then
                        If Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then
                            ModifySculptGeometryOnMouseMoveDown(mpx, mpy)
                        ElseIf Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Animations Then
                            ModifySculpAnimationOnMouseMove(mpx, mpy)
                        ElseIf Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Bone Then
                            ModifySculpAnimationOnMouseMove(mpx, mpy)
                        ElseIf Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Terrain Then
                            ModifySculpTerrainOnMouseMove(mpx, mpy)
                        End If
                    End If
            End Select

        End If

        ' Stored only after every handler has run, so the handlers see the movement relative to
        ' the previous event. The stored values are the rescaled coordinates, not the raw ones.
        MouseMovementDifference.X = x
        MouseMovementDifference.Y = y

        If refresh Then

            ' The band's width and height can be negative. It is turned into a rectangle with a
            ' non-negative size before the outline is built. For example, origin X = 100 with the
            ' cursor at x = 60 gives width -40, so Reconstruct becomes X = 60, Width = 40.
            If Dragging Then
                If RectangleAssistant.DragginRectangleScreenSpace.Width < 0 Then
                    RectangleAssistant.Reconstruct.Width = RectangleAssistant.DragginRectangleScreenSpace.X - x
                    RectangleAssistant.Reconstruct.X = x
                Else
                    RectangleAssistant.Reconstruct.X = RectangleAssistant.DragginRectangleScreenSpace.X
                    RectangleAssistant.Reconstruct.Width = RectangleAssistant.DragginRectangleScreenSpace.Width
                End If

                If RectangleAssistant.DragginRectangleScreenSpace.Height < 0 Then
                    RectangleAssistant.Reconstruct.Height = RectangleAssistant.DragginRectangleScreenSpace.Y - y
                    RectangleAssistant.Reconstruct.Y = y
                Else
                    RectangleAssistant.Reconstruct.Y = RectangleAssistant.DragginRectangleScreenSpace.Y
                    RectangleAssistant.Reconstruct.Height = RectangleAssistant.DragginRectangleScreenSpace.Height
                End If

                ' Five points trace the rectangle clockwise from the top-left corner and return to
                ' it, so a line strip through them closes the outline.
                LineRec.LinePoint(0) = _
                    New Vector2(RectangleAssistant.Reconstruct.X, RectangleAssistant.Reconstruct.Y)

                LineRec.LinePoint(1) = _
                    New Vector2((RectangleAssistant.Reconstruct.X + RectangleAssistant.Reconstruct.Width), RectangleAssistant.Reconstruct.Y)

                LineRec.LinePoint(2) = _
                    New Vector2((RectangleAssistant.Reconstruct.X + RectangleAssistant.Reconstruct.Width), (RectangleAssistant.Reconstruct.Y + RectangleAssistant.Reconstruct.Height))

                LineRec.LinePoint(3) = _
                            New Vector2(RectangleAssistant.Reconstruct.X, (RectangleAssistant.Reconstruct.Y + RectangleAssistant.Reconstruct.Height))

                LineRec.LinePoint(4) = _
                           New Vector2(RectangleAssistant.Reconstruct.X, RectangleAssistant.Reconstruct.Y)
            Else
                ' When no band is being dragged, the tool modes draw a square centred on the
                ' cursor. For example, SelectorSize 20 at (50, 50) gives a square at (40, 40) with
                ' size 20. ModifyAnimationWeightsOnMouseMove tests vertices against this same
                ' WeightToolRectangle on the next move.
                If Globals.EditMode = EditingMode.EditAnimationWeights Then
                    If DrawWeightToolRect Then
                        Dim mid As Single
                        mid = EditVertexWeightsOptions1.SelectorSize / 2.0F

                        RectangleAssistant.WeightToolRectangle.Y = y - mid
                        RectangleAssistant.WeightToolRectangle.X = x - mid
                        RectangleAssistant.WeightToolRectangle.Width = EditVertexWeightsOptions1.SelectorSize
                        RectangleAssistant.WeightToolRectangle.Height = EditVertexWeightsOptions1.SelectorSize

                        LineRec.LinePoint(0) = _
                        New Vector2(RectangleAssistant.WeightToolRectangle.X, RectangleAssistant.WeightToolRectangle.Y)

                        LineRec.LinePoint(1) = _
                            New Vector2((RectangleAssistant.WeightToolRectangle.X + RectangleAssistant.WeightToolRectangle.Width), RectangleAssistant.WeightToolRectangle.Y)

                        LineRec.LinePoint(2) = _
                            New Vector2((RectangleAssistant.WeightToolRectangle.X + RectangleAssistant.WeightToolRectangle.Width), (RectangleAssistant.WeightToolRectangle.Y + RectangleAssistant.WeightToolRectangle.Height))

                        LineRec.LinePoint(3) = _
                            New Vector2(RectangleAssistant.WeightToolRectangle.X, (RectangleAssistant.WeightToolRectangle.Y + RectangleAssistant.WeightToolRectangle.Height))

                        LineRec.LinePoint(4) = _
                                   New Vector2(RectangleAssistant.WeightToolRectangle.X, RectangleAssistant.WeightToolRectangle.Y)
                    End If
                ElseIf Globals.EditMode = EditingMode.EditSculptGeometry Then

                    ' Same centred square as the weight tool, sized by the sculpt tool's ToolSize
                    ' value instead.
                    If DrawWeightToolRect Then
                        Dim mid As Single
                        mid = SculptTool.ToolSize.Value / 2

                        RectangleAssistant.WeightToolRectangle.Y = y - mid
                        RectangleAssistant.WeightToolRectangle.X = x - mid
                        RectangleAssistant.WeightToolRectangle.Width = SculptTool.ToolSize.Value
                        RectangleAssistant.WeightToolRectangle.Height = SculptTool.ToolSize.Value

                        LineRec.LinePoint(0) = _
                        New Vector2(RectangleAssistant.WeightToolRectangle.X, RectangleAssistant.WeightToolRectangle.Y)

                        LineRec.LinePoint(1) = _
                            New Vector2((RectangleAssistant.WeightToolRectangle.X + RectangleAssistant.WeightToolRectangle.Width), RectangleAssistant.WeightToolRectangle.Y)

                        LineRec.LinePoint(2) = _
                            New Vector2((RectangleAssistant.WeightToolRectangle.X + RectangleAssistant.WeightToolRectangle.Width), (RectangleAssistant.WeightToolRectangle.Y + RectangleAssistant.WeightToolRectangle.Height))

                        LineRec.LinePoint(3) = _
                            New Vector2(RectangleAssistant.WeightToolRectangle.X, (RectangleAssistant.WeightToolRectangle.Y + RectangleAssistant.WeightToolRectangle.Height))

                        LineRec.LinePoint(4) = _
                                   New Vector2(RectangleAssistant.WeightToolRectangle.X, RectangleAssistant.WeightToolRectangle.Y)
                    End If
                End If

            End If

            ' Repaints only when some branch set refresh. When nothing was edited or dragged, the
            ' frame is left as it is.
            CorePaint()
        End If
    End Sub

    ''' <summary>
    ''' Uses the square last stored in WeightToolRectangle and the selected camera. For each
    ''' skinned, selected mesh, it changes the weight that each vertex inside the square gives to
    ''' the bone named by Globals.selectedBoneName. It also colours the vertex's marker point in
    ''' MeshPointRep by the new weight. difx, dify, x, y and e are not read here.
    ''' </summary>
    Public Sub ModifyAnimationWeightsOnMouseMove(ByVal difx As Single, ByVal dify As Single, ByVal x As Single, ByVal y As Single, ByVal e As System.Windows.Forms.MouseButtons)
        Dim forward As Vector3
        Dim changed As Boolean
        Dim selectedVertices As New List(Of Integer)

        ' The camera's forward direction is used to tell front-facing vertices from back-facing
        ' ones below.
        forward = Globals.NimbusScene.Camera(Globals.NimbusScene.SelectedCamera).CameraView.Forward

        Dim weightSlot As Integer
        Dim pointVertices As FVFPositionColored()
        Dim stream As Microsoft.DirectX.GraphicsStream
        Dim bytesPerVertex As Integer
        Dim floatType As Type
        Dim boneIndex As Integer
        Dim normal As Vector3
        Dim vertexIndex As Integer
        Dim boneName As String
        Dim vertexBone As Integer

        For meshIndex As Integer = 0 To VertexWeightModifyMeches.Length - 1
            If VertexWeightModifyMeches(meshIndex).IsSkinned AndAlso VertexWeightModifyMeches(meshIndex).Selected Then
                ' Locks the marker point buffer for writing so the colours set below land in it.
                ' This lock is released at the end of each mesh whether or not any vertex was hit.
                pointVertices = DirectCast(VertexWeightModifyMeches(meshIndex).MeshPointRep.LockVertexBuffer(GetType(FVFPositionColored), Microsoft.DirectX.Direct3D.LockFlags.None, VertexWeightModifyMeches(meshIndex).MeshPointRep.NumberVertices), FVFPositionColored())
                weightSlot = -1

                ' Fills selectedVertices with the indices of the marker points that project inside
                ' the tool square, using the selected camera's view and lens with an identity
                ' world matrix. The real mesh buffer is locked only when at least one point is
                ' hit.
                If CollisionAide.RectangleContainsVertices(pointVertices, RectangleAssistant.WeightToolRectangle, UIRender.Core, Matrix.Identity, Globals.NimbusScene.Camera(Globals.NimbusScene.SelectedCamera).CameraView, Globals.NimbusScene.Camera(Globals.NimbusScene.SelectedCamera).CameraLens, selectedVertices) Then
                    changed = True
                    stream = VertexWeightModifyMeches(meshIndex).MeshRep.LockVertexBuffer(Microsoft.DirectX.Direct3D.LockFlags.ReadOnly)
                    bytesPerVertex = VertexWeightModifyMeches(meshIndex).MeshRep.NumberBytesPerVertex
                    floatType = GetType(Single)
                    stream.Position = 0
                    boneIndex = -1

                    For selectedIndex As Integer = 0 To selectedVertices.Count - 1
                        ' The first 12 bytes of each vertex are skipped, and the next three
                        ' Singles are read as its normal. The stream position is set per vertex,
                        ' so the selected indices can come in any order.
                        stream.Position = selectedVertices(selectedIndex) * bytesPerVertex + 12
                        normal = New Vector3(CSng(stream.Read(floatType)), CSng(stream.Read(floatType)), CSng(stream.Read(floatType)))

                        ' Unless back-face selection is enabled in the settings, a vertex whose
                        ' normal points along the camera's forward direction, or is perpendicular
                        ' to it, is left unchanged.
                        If Not My.Settings.EnableBackFacesVerticesSelection AndAlso Vector3.Dot(normal, forward) >= 0.0F Then
                            Continue For
                        End If

                        vertexIndex = selectedVertices(selectedIndex)
                        weightSlot = -1
                        boneIndex = -1

                        ' boneIndex becomes the mesh bone whose name matches the selected bone,
                        ' and stays -1 when no bone of this mesh has that name. weightSlot becomes
                        ' the position of that bone in the vertex's own bone list, and stays -1
                        ' when the vertex is not influenced by it.
                        For bone As Integer = 0 To VertexWeightModifyMeches(meshIndex).SkinInfo.NumberBones - 1
                            boneName = VertexWeightModifyMeches(meshIndex).SkinInfo.GetBoneName(bone)
                            If Globals.selectedBoneName = boneName Then
                                boneIndex = bone
                                If VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexBonesIndex IsNot Nothing Then
                                    For slot As Integer = 0 To VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexBonesIndex.Length - 1
                                        vertexBone = VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexBonesIndex(slot)
                                        If vertexBone = bone Then
                                            weightSlot = slot
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        Next

                        ' Reassign gives an uninfluenced vertex a single influence from the
                        ' selected bone with weight 1. When the vertex already has weights but not
                        ' this bone, the bone's index replaces the entry at weightSlot, or the
                        ' first entry when there is no slot. The existing weight values are kept.
                        If EditVertexWeightsOptions1.EditMode = WeightOperation.Reassign Then
                            If VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexBonesIndex Is Nothing OrElse VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexBonesIndex.Length = 0 Then
                                VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexBonesIndex = New Integer(0) {}
                                VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexBonesIndex(0) = boneIndex
                            End If

                            If VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexWeights Is Nothing OrElse VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexWeights.Length = 0 Then
                                VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexWeights = New Single(0) {}
                                VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexWeights(0) = 1.0F
                            ElseIf Array.IndexOf(VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexBonesIndex, boneIndex) < 0 Then
                                If weightSlot > -1 Then
                                    VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexBonesIndex(weightSlot) = boneIndex
                                Else
                                    VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexBonesIndex(0) = boneIndex
                                End If
                            End If
                        ElseIf weightSlot > -1 Then
                            Select Case EditVertexWeightsOptions1.EditMode
                                Case WeightOperation.add
                                    VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexWeights(weightSlot) += EditVertexWeightsOptions1.Value
                                    pointVertices(vertexIndex).ARGB = Microsoft.DirectX.Direct3D.ColorOperator.Lerp(0, -1, VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexWeights(weightSlot))
                                Case WeightOperation.[set]
                                    VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexWeights(weightSlot) = EditVertexWeightsOptions1.Value
                                    pointVertices(vertexIndex).ARGB = Microsoft.DirectX.Direct3D.ColorOperator.Lerp(0, -1, VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexWeights(weightSlot))
                                Case WeightOperation.smooth

                                Case WeightOperation.substract
                                    VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexWeights(weightSlot) -= EditVertexWeightsOptions1.Value
                                    pointVertices(vertexIndex).ARGB = Microsoft.DirectX.Direct3D.ColorOperator.Lerp(0, -1, VertexWeightModifyMeches(meshIndex).Vertices(vertexIndex).VertexWeights(weightSlot))
                            End Select
                        End If
                    Next

                    ' Unlocks and disposes the read-only stream before moving to the next mesh, so
                    ' the next lock starts from a fresh stream.
                    VertexWeightModifyMeches(meshIndex).MeshRep.UnlockVertexBuffer()
                    stream.Dispose()
                    stream = Nothing
                End If

                VertexWeightModifyMeches(meshIndex).MeshPointRep.UnlockVertexBuffer()
            End If
        Next

        ' The animated representation is rebuilt once, after all meshes, and only when some mesh
        ' had a vertex inside the square.
        If changed Then
            RebuildAnimationRepresentation(True)
        End If
    End Sub

    ''' <summary>
    ''' Acts only on a left-button release when no mouse operation is in progress. The selected type
    ''' is saved before picking, so when nothing ends up under the cursor the code still knows which
    ''' category was active.
    ''' </summary>
    Private Sub SelectObjectUnderMouseOnMouseUp(ByVal x As Integer, ByVal y As Integer, ByVal e As System.Windows.Forms.MouseButtons)

        If e <> Windows.Forms.MouseButtons.Left Then Exit Sub

        Dim o As NimbusScene.ObjectType

        o = Globals.NimbusScene.SelectedObjectType

        If Me.MouseOperation <> NimbusModeler.MouseOperation.None Then Exit Sub

        Globals.NimbusScene.SelectObjectUnderMouse(x, y, SelectedObjectProperty)

        ' With nothing picked, the camera, geometry and light categories switch the tree to their
        ' category node and its all-items menu, and clear the property grid. The other types leave
        ' the tree as it was.
        If Globals.NimbusScene.SelectedObject = -1 Then
            If o = NimbusScene.ObjectType.Camera Then
                SelectedObjectTree.ContextMenuStrip = AllCamerasMenuStrip
                SelectedObjectTree.SelectedNode = SelectedObjectTree.Nodes("Cameras")
                SelectedObjectProperty.SelectedObject = Nothing
            ElseIf o = NimbusScene.ObjectType.Bone Then
            ElseIf o = NimbusScene.ObjectType.BoundingSphere Then
            ElseIf o = NimbusScene.ObjectType.Billboard Then
            ElseIf o = NimbusScene.ObjectType.ParticleEmitter Then
            ElseIf o = NimbusScene.ObjectType.Animations Then
            ElseIf o = NimbusScene.ObjectType.Particle Then
            ElseIf o = NimbusScene.ObjectType.Geometry Then
                SelectedObjectTree.ContextMenuStrip = AllGeometryMenuStrip
                SelectedObjectTree.SelectedNode = SelectedObjectTree.Nodes("Geometries")
                SelectedObjectProperty.SelectedObject = Nothing
            ElseIf o = NimbusScene.ObjectType.Light Then
                SelectedObjectTree.ContextMenuStrip = AllLightsMenuStrip
                SelectedObjectTree.SelectedNode = SelectedObjectTree.Nodes("Lights")
                SelectedObjectProperty.SelectedObject = Nothing
            ElseIf o = NimbusScene.ObjectType.Portal Then
            ElseIf o = NimbusScene.ObjectType.LevelOfDetail Then
            ElseIf o = NimbusScene.ObjectType.ParticleSystem Then
            ElseIf o = NimbusScene.ObjectType.Sprite Then
            ElseIf o = NimbusScene.ObjectType.Skeleton Then

            End If
        ElseIf Globals.NimbusScene.SelectedObject >= 0 Then
            ' A picked object's index is used directly as the child position under its category
            ' node. This assumes the tree lists objects in the same order as the scene. Focus is
            ' handed back to the viewer afterwards so keyboard input keeps going to it.
            If Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then
                SelectedObjectTree.ContextMenuStrip = GeometryMenuStrip
                SelectedObjectTree.SelectedNode = SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject)
                SelectedObjectTree.Select()
                SelectedObjectTree.SelectedNode.Expand()
                Viewer.Select()
            ElseIf Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Camera Then
                SelectedObjectTree.ContextMenuStrip = CameraMenuStrip
                SelectedObjectTree.SelectedNode = SelectedObjectTree.Nodes("cameras").Nodes(Globals.NimbusScene.SelectedObject)
                SelectedObjectTree.Select()
                SelectedObjectTree.SelectedNode.Expand()
            ElseIf Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Light Then
                SelectedObjectTree.ContextMenuStrip = LightMenuStrip
                SelectedObjectTree.SelectedNode = SelectedObjectTree.Nodes("Lights").Nodes(Globals.NimbusScene.SelectedObject)
                SelectedObjectTree.Select()
                SelectedObjectTree.SelectedNode.Expand()
                Viewer.Select()
            ElseIf Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Animations Then
                ' A pick that the scene reports as an animation is turned into a bone selection,
                ' and the tree shows the bone entry at the same index.
                Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Bone
                SelectedObjectTree.ContextMenuStrip = BoneMenuStrip
                SelectedObjectTree.SelectedNode = SelectedObjectTree.Nodes("Bones").Nodes(Globals.NimbusScene.SelectedObject)
                SelectedObjectTree.Select()
                SelectedObjectTree.SelectedNode.Expand()
                Viewer.Select()
            ElseIf Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Bone Then
                ' With a bone name set, the whole subtree of the picked bone entry is searched for
                ' a node with that name, and the first match is selected. With no match, the
                ' previous node stays selected and is expanded.
                If Globals.selectedBoneName <> "" And Globals.selectedBoneName IsNot Nothing Then
                    Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Bone
                    SelectedObjectTree.ContextMenuStrip = BoneMenuStrip
                    Dim bones As TreeNode()
                    bones = SelectedObjectTree.Nodes("Bones").Nodes(Globals.NimbusScene.SelectedObject).Nodes.Find(Globals.selectedBoneName, True)
                    If bones.Length > 0 Then
                        SelectedObjectTree.SelectedNode = bones(0)
                    End If
                    SelectedObjectTree.SelectedNode.Expand()
                    Viewer.Select()
                Else
                    Globals.NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Bone
                    SelectedObjectTree.ContextMenuStrip = BoneMenuStrip
                    ' The temporary-selection flag is raised before the tree's selected node
                    ' changes.
                    SelectedObjectTreeTemporarySelected = True
                    SelectedObjectTree.SelectedNode = SelectedObjectTree.Nodes("Bones").Nodes(Globals.NimbusScene.SelectedObject)
                    SelectedObjectTree.Select()
                    SelectedObjectTree.SelectedNode.Expand()
                    Viewer.Select()
                End If
            End If
        End If

    End Sub

End Class
