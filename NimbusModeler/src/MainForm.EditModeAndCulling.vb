' Switches the modeler between editing modes and sets face culling from the Options menu.
' ExitEditMode first closes whatever the current EditMode opened. That covers tool panels, checked
' creation buttons, temporary weight meshes and face or vertex selections, and it refreshes the
' selected geometry's normals and bounds on the way out. It then stores the new mode, resets the
' shared transform and selection state, and opens the panels and label for the new mode, calling
' RecordChange when an editing mode is entered. The three culling handlers keep their menu items
' mutually exclusive and push the chosen Cull value to UIRender.Core, RenderEditModeAssistant and
' My.Settings.
#Region "Imports"
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.VisualBasic.ControlChars
Imports System
Imports System.ComponentModel
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Xml.XPath
Imports Nimbus
Imports Nimbus.Functions
Imports Nimbus.SceneGraph
Imports Nimbus.DirectX
Imports Nimbus.DeviceResource
Imports Nimbus.IOSerialize
Imports Nimbus.SceneGraph.Geometry
Imports NimbusModeler.GlobalObjects
Imports System.Security.Cryptography


#End Region

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


#Region "Global Functions:"

#Region "Application Display related functions:"

    ''' <summary>
    ''' Runs in two passes over form-wide state. The first Select Case dispatches on the old
    ''' EditMode and undoes what that mode opened. The second dispatches on NewEditMode and opens
    ''' the new one. Everything between the two passes is reset for every switch, including a switch
    ''' to the same mode, so callers can use this as the single way to change EditMode.
    ''' </summary>
    Friend Sub ExitEditMode(ByVal NewEditMode As EditingMode)
        'Objective: I need to give them an interface so that I can close all
        'options in a fashion that they close down what is open so that when
        'you are adding something and you decide to do a new operation you can disable the other.
        'EditingMode, With Selection


        Select Case EditMode
            Case EditingMode.AddObject
                ' Leaving AddObject shows the camera assistant again, undoing the hide done on
                ' entry to AddObject further down.
                Camera_Assistant1.Visible = True   'So that it can show its self.
                ' Only the tool for the current CreationType is closed. Each branch hides that
                ' type's control panel and unchecks its creation button, so the panel can be
                ' reopened cleanly next time.
                Select Case CreationType
                    Case CreationType.Triangle
                        CreateTriangleControl.Visible = False
                        ColorPicker.Visible = False
                        If CreationPannel1.CreateTriangleButton.Checked = True Then
                            CreationPannel1.CreateTriangleButton.Checked = False
                        End If
                    Case CreationType.Plane
                        CreatePlaneControl.Visible = False
                        ColorPicker.Visible = False
                        If CreationPannel1.CreatePlaneButton.Checked = True Then
                            CreationPannel1.CreatePlaneButton.Checked = False
                        End If
                    Case CreationType.Polygon
                        CreatePolygonControl.Visible = False
                        ColorPicker.Visible = False
                        If CreationPannel1.CreatePolygonButton.Checked = True Then
                            CreationPannel1.CreatePolygonButton.Checked = False
                        End If
                    Case CreationType.Circle
                        CreateCircleControl.Visible = False
                        ColorPicker.Visible = False
                        If CreationPannel1.CreateCircleButton.Checked = True Then
                            CreationPannel1.CreateCircleButton.Checked = False
                        End If
                    Case CreationType.Box
                        CreateBoxControl.Visible = False
                        ColorPicker.Visible = False
                        If CreationPannel1.CreateBoxButton.Checked = True Then
                            CreationPannel1.CreateBoxButton.Checked = False
                        End If
                    Case CreationType.Cone
                        CreateConeControl.Visible = False
                        ColorPicker.Visible = False
                        If CreationPannel1.CreateConeButton.Checked = True Then
                            CreationPannel1.CreateConeButton.Checked = False
                        End If
                    Case CreationType.Cylinder1
                        CreateCylinderControl.Visible = False
                        ColorPicker.Visible = False
                        If CreationPannel1.CreateCylinderButton.Checked = True Then
                            CreationPannel1.CreateCylinderButton.Checked = False
                        End If
                    Case CreationType.Torus
                        CreateTorusControl.Visible = False
                        ColorPicker.Visible = False
                        If CreationPannel1.CreateTorusButton.Checked = True Then
                            CreationPannel1.CreateTorusButton.Checked = False
                        End If
                    Case CreationType.Sphere
                        CreateSphereControl.Visible = False
                        ColorPicker.Visible = False
                        If CreationPannel1.CreateSphereButton.Checked = True Then
                            CreationPannel1.CreateSphereButton.Checked = False
                        End If
                    Case CreationType.Text
                        CreateTextControl.Visible = False
                        ColorPicker.Visible = False
                        ' Text creation also opens the font selector, so it is hidden along with
                        ' the text panel.
                        FontSelector1.Visible = False
                        If CreationPannel1.CreateTextButton.Checked = True Then
                            CreationPannel1.CreateTextButton.Checked = False
                        End If
                    Case CreationType.Sprite
                        ' Sprite and AnimatedSprite have no panel of their own here; only their
                        ' creation button is unchecked.
                        If CreationPannel1.CreateSpriteToolTipButton.Checked = True Then
                            CreationPannel1.CreateSpriteToolTipButton.Checked = False
                        End If
                    Case CreationType.AnimatedSprite
                        If CreationPannel1.CreateAnimatedSprite.Checked = True Then
                            CreationPannel1.CreateAnimatedSprite.Checked = False
                        End If
                    Case CreationType.ParticleEffect
                        ' Only the first checked fire effect button in this order is unchecked.
                        ' For example, if buttons 1 and 3 were both checked, button 1 is cleared
                        ' and button 3 stays checked.
                        If CreationPannel1.FireEffectToolStripButton.Checked Then
                            CreationPannel1.FireEffectToolStripButton.Checked = False
                        ElseIf CreationPannel1.FireEffectToolStripButton1.Checked Then
                            CreationPannel1.FireEffectToolStripButton1.Checked = False
                        ElseIf CreationPannel1.FireEffectToolStripButton2.Checked Then
                            CreationPannel1.FireEffectToolStripButton2.Checked = False
                        ElseIf CreationPannel1.FireEffectToolStripButton3.Checked Then
                            CreationPannel1.FireEffectToolStripButton3.Checked = False
                        ElseIf CreationPannel1.FireEffectToolStripButton4.Checked Then
                            CreationPannel1.FireEffectToolStripButton4.Checked = False
                        End If
                    Case CreationType.Bone
                        CreationPannel1.BoneTool.Checked = False
                    Case CreationType.Billboard
                        CreationPannel1.CreateBillboard.Checked = False
                    Case CreationType.Sky
                        CreateSkyTool.Visible = False
                        CreationPannel1.CreateSkyToolStripButton.Checked = False
                    Case CreationType.Terrain
                        TerrainCreationTool1.Visible = False
                        CreationPannel1.CreateTerrainToolStrip.Checked = False
                End Select
                ' Hidden again regardless of type, which covers the Sprite, ParticleEffect, Bone,
                ' Billboard, Sky and Terrain branches that do not hide it themselves.
                ColorPicker.Visible = False
                ' Reset so the next entry into AddObject starts with no creation tool active.
                CreationType = CreationType.None
            Case EditingMode.EditGeometryFaces
                'Display Mode.
                If EditViewFaceNormalsToolStripMenuItem.Checked = True Then
                    ' Turns off the face normal and face display toggles that this mode uses for
                    ' display.
                    EditViewFaceNormalsToolStripMenuItem.Checked = False
                End If

                'Restore the faces back.
                If EditViewFacesToolStripMenuItem.Checked = True Then
                    EditViewFacesToolStripMenuItem.Checked = False
                End If


                ' Drops the whole face selection (face list, index lists in both index widths, and
                ' selected vertices) so that a later entry into face editing starts empty.
                SelectedFaces = Nothing
                EditFaces.Clear()
                SelectedFacesIndex.Clear()
                indices.Clear()
                indices16.Clear()


                SelectedVertices.Clear()
                ShowFaceNormals = False

                EditNormals = Nothing
                ' Refreshes the mesh only when a mesh is actually selected; -1 means nothing is
                ' selected.
                If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Mesh Then
                    If NimbusScene.SelectedObject > -1 Then
                        ' Re-enables the mesh and recomputes its normals. A failure is swallowed
                        ' so the bounding volume and geometry updates below still run.
                        Try
                            NimbusScene.Geometry(NimbusScene.SelectedObject).Enabled = True
                            NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeNormals()
                        Catch ex As Exception
                        End Try
                        ' Bounds are recomputed after the face edits so that picking and culling
                        ' use the edited shape, then UpdateGeometry pushes the changes.
                        NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingBox()
                        NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingSphere()
                        NimbusScene.Geometry(NimbusScene.SelectedObject).UpdateGeometry()
                        ' When the scene is not drawing in real time, the changed object is passed
                        ' to ModifyNoRealTime so that drawing path sees the edit.
                        If NimbusScene.DrawRealTime = False Then
                            NimbusScene.ModifyNoRealTime(NimbusScene.SelectedObject)
                        End If
                        ' Restores the geometry context menu on the object tree for the selected
                        ' mesh.
                        SelectedObjectTree.ContextMenuStrip = GeometryMenuStrip

                    End If
                End If

                SelectedFacesRenderer = Nothing
            Case EditingMode.EditGeometryVertices
                ' Hides the vertex grid that is shown on entry to vertex editing for a Mesh.
                DataGridView1.Visible = False
                If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Mesh Then
                    If NimbusScene.SelectedObject <> -1 Then
                        ' Unlike the face branch, bounds and UpdateGeometry run before normals
                        ' here, and normals use ComputeNormals(True) inside a Try so a failure
                        ' does not stop the rest of the exit.
                        NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingBox()
                        NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingSphere()
                        NimbusScene.Geometry(NimbusScene.SelectedObject).UpdateGeometry()
                        NimbusScene.Geometry(NimbusScene.SelectedObject).Enabled = True
                        Try
                            NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeNormals(True)
                        Catch ex As Exception
                        End Try

                        If NimbusScene.DrawRealTime = False Then
                            NimbusScene.ModifyNoRealTime(NimbusScene.SelectedObject)
                        End If

                    End If
                    ' Vertex selections and the vertex-only menu actions are cleared even when no
                    ' mesh index is selected, as long as the type is Mesh.
                    EditVertices.Clear()
                    SelectedVertices.Clear()
                    SelectedObjectTree.ContextMenuStrip = GeometryMenuStrip
                    EditVerticesToolStripMenuItem.Checked = False
                    RemoveSelectedVerticesToolStripMenuItem.Enabled = False
                    JoinVerticesToolStripMenuItem.Enabled = False
                ElseIf (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.AnimationLayer) Or (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.RagDoll) Or (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.SmartProp) Then
                    ' For animation layers, rag dolls and smart props, the animation is rebuilt
                    ' and the temporary weight meshes are released before the layer is re-enabled.
                    RebuildAnimation()
                    If VertexWeightModifyMeches IsNot Nothing Then
                        ' Each entry may hold two device meshes. Each one is disposed only if not
                        ' already disposed and is then dropped, and finally the array itself is
                        ' cleared so the next mode builds its own.
                        For cnt As Integer = 0 To VertexWeightModifyMeches.Length - 1
                            'empty down
                            If (Not VertexWeightModifyMeches(cnt).MeshRep Is Nothing) Then
                                If VertexWeightModifyMeches(cnt).MeshRep.Disposed = False Then
                                    VertexWeightModifyMeches(cnt).MeshRep.Dispose()
                                End If
                                VertexWeightModifyMeches(cnt).MeshRep = Nothing
                            End If
                            If (Not VertexWeightModifyMeches(cnt).MeshPointRep Is Nothing) Then
                                If VertexWeightModifyMeches(cnt).MeshPointRep.Disposed = False Then
                                    VertexWeightModifyMeches(cnt).MeshPointRep.Dispose()
                                End If
                                VertexWeightModifyMeches(cnt).MeshPointRep = Nothing
                            End If
                        Next
                        VertexWeightModifyMeches = Nothing
                    End If
                    ' Animated objects get the bone menu on the tree instead of the geometry menu.
                    SelectedObjectTree.ContextMenuStrip = BoneMenuStrip
                    CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).Enabled = True
                    EditAnimationVerticesMenuItem.Checked = False
                    SelectedVertices.Clear()
                End If
            Case EditingMode.EditMaterial
                ' Clears the material selection and hides the editor that material mode opened.
                SelectedMaterialIndex = -1
                MaterialEditor1.Visible = False
            Case EditingMode.SelectObject
                ' The tree menu and property grid are reset only when selection mode is
                ' re-entered. Switching from selection to another mode leaves the selected
                ' object's properties shown.
                If NewEditMode = EditingMode.SelectObject Then
                    SelectedObjectTree.ContextMenuStrip = AllGeometryMenuStrip
                    SelectedObjectProperty.SelectedObject = Nothing
                End If
                MouseOperation = MouseOperation.None
            Case EditingMode.EditSprites
                ' Leaving sprite editing always resets the tree menu and property grid, and
                ' unchecks the sprite creation button if it is still checked.
                SelectedObjectTree.ContextMenuStrip = AllGeometryMenuStrip
                SelectedObjectProperty.SelectedObject = Nothing

                'Reset The Creation Tools,
                If CreationPannel1.CreateSpriteToolTipButton.Checked = True Then
                    CreationPannel1.CreateSpriteToolTipButton.Checked = False
                End If
            Case EditingMode.EditAnimationWeights

                'Animation Mode.
                'The Character is already down with the frame so we do not need to flip it back down here.
                RebuildAnimation()
                If VertexWeightModifyMeches IsNot Nothing Then
                    For cnt As Integer = 0 To VertexWeightModifyMeches.Length - 1
                        'empty down
                        If (Not VertexWeightModifyMeches(cnt).MeshRep Is Nothing) Then
                            If VertexWeightModifyMeches(cnt).MeshRep.Disposed = False Then
                                VertexWeightModifyMeches(cnt).MeshRep.Dispose()
                            End If
                            VertexWeightModifyMeches(cnt).MeshRep = Nothing
                        End If
                        If (Not VertexWeightModifyMeches(cnt).MeshPointRep Is Nothing) Then
                            If VertexWeightModifyMeches(cnt).MeshPointRep.Disposed = False Then
                                VertexWeightModifyMeches(cnt).MeshPointRep.Dispose()
                            End If
                            VertexWeightModifyMeches(cnt).MeshPointRep = Nothing
                        End If
                    Next
                    VertexWeightModifyMeches = Nothing
                End If
                ' The weight options panel opened on entry is hidden, and the layer is re-enabled
                ' only when a valid animation layer index is selected.
                EditVertexWeightsOptions1.Visible = False
                If (NimbusScene.SelectedObject >= 0) And (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.AnimationLayer) Then
                    CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).Enabled = True
                End If
                EditAnimationWeightsMenuItem.Checked = False
            Case EditingMode.EditSculptGeometry
                ' Sculpt exit depends on what was sculpted. Animated types are rebuilt and their
                ' weight meshes released, terrain recreates its clips, and meshes get fresh
                ' normals and a geometry update.
                If (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.AnimationLayer) Or (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.RagDoll) Then
                    RebuildAnimation()
                    If VertexWeightModifyMeches IsNot Nothing Then
                        For cnt As Integer = 0 To VertexWeightModifyMeches.Length - 1
                            'empty down
                            If (Not VertexWeightModifyMeches(cnt).MeshRep Is Nothing) Then
                                If VertexWeightModifyMeches(cnt).MeshRep.Disposed = False Then
                                    VertexWeightModifyMeches(cnt).MeshRep.Dispose()
                                End If
                                VertexWeightModifyMeches(cnt).MeshRep = Nothing
                            End If
                            If (Not VertexWeightModifyMeches(cnt).MeshPointRep Is Nothing) Then
                                If VertexWeightModifyMeches(cnt).MeshPointRep.Disposed = False Then
                                    VertexWeightModifyMeches(cnt).MeshPointRep.Dispose()
                                End If
                                VertexWeightModifyMeches(cnt).MeshPointRep = Nothing
                            End If
                        Next
                        VertexWeightModifyMeches = Nothing
                    End If
                    CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).Enabled = True
                ElseIf NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Terrain Then
                    NimbusScene.Terrain(NimbusScene.SelectedObject).CreateClips()
                ElseIf NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Mesh Then 'Grab Geometry
                    If NimbusScene.SelectedObject > -1 Then
                        Try
                            ' Normals and the geometry update share one Try, so if
                            ' ComputeNormals(True) throws, UpdateGeometry is skipped for this
                            ' exit.
                            NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeNormals(True)
                            NimbusScene.Geometry(NimbusScene.SelectedObject).UpdateGeometry()
                        Catch ex As Exception
                        End Try
                        If NimbusScene.DrawRealTime = False Then
                            NimbusScene.ModifyNoRealTime(NimbusScene.SelectedObject)
                        End If
                    End If
                    NimbusScene.Geometry(NimbusScene.SelectedObject).Enabled = True
                End If
                ' All three sculpt menu entries (mesh, terrain, animation) are unchecked, because
                ' any of them may have opened the shared sculpt tool.
                SculptTool.Visible = False
                SculpToolToolStripMenuItem.Checked = False
                ScoolpTerrainToolStripMenuItem.Checked = False
                AnimationSculpToolMenuItem.Checked = False
            Case EditingMode.EditSpecialAction
                ' Leaving the deform action hides its panel and clears the active SpecialAction.
                DeformGeometry1.Visible = False
                Action = SpecialAction.None
                DeformToolStripMenuItem.Checked = False
        End Select
        ' EditMode is assigned only after the first Select Case, because that block must dispatch
        ' on the old mode to know what to close.
        EditMode = NewEditMode
        MouseOperation = MouseOperation.None
        ' Reset for every switch, not only when leaving material editing.
        SelectedMaterialIndex = -1
        ' Clears all transform tool buttons so no move, rotate or scale operation carries over
        ' into the new mode.
        TranslateButton.Checked = False
        RotateButton.Checked = False
        ScaleButton.Checked = False
        RotateAroundToolStripMenuItem.Checked = False


        'Close the Effect editor.

        EffectParameterEditor1.Visible = False
        ' Closes the effect parameter editor and the bone-to-skin mapping panel for any target
        ' mode, and clears the selected effect parameter.
        selectedparameter = -1
        MapBonesToSkin1.Visible = False
        ' Opens the target mode. Most editing modes show and check the editing menu and set the
        ' status label text.
        Select Case NewEditMode
            Case EditingMode.EditSpecialAction
                DeformGeometry1.Visible = True
                EditModeLabel.Text = "Edit Mode: Deforming"
                EdditingMenuStrip.Visible = True
                EdditingMenuStrip.Checked = True

                ' RecordChange is called on entry, before any deformation happens, so what it
                ' records comes from the mesh as it was before editing. Only Mesh objects are
                ' recorded for deformation.
                Select Case NimbusScene.SelectedObjectType
                    Case NimbusScene.ObjectType.Mesh
                        RecordChange(Changes.ChangeType.Mesh, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, "", -1, "Deformation")

                End Select
            Case EditingMode.EditAnimationWeights
                EdditingMenuStrip.Checked = True
                EdditingMenuStrip.Visible = True
                SelectionButton.Checked = False
                EditVertexWeightsOptions1.Visible = True
                EditModeLabel.Text = "Edit Mode: Editing Weights."
            Case EditingMode.SelectObject
                EdditingMenuStrip.Checked = False
                EdditingMenuStrip.Visible = False
                SelectionButton.Checked = True
                EditModeLabel.Text = "Edit Mode: Selection Mode."
            Case EditingMode.AddObject
                ' Hidden while adding objects; it is shown again when AddObject is left.
                Camera_Assistant1.Visible = False  'To take it away from the view.
                EdditingMenuStrip.Checked = True
                EdditingMenuStrip.Visible = True
                SelectionButton.Checked = False
                EditModeLabel.Text = "Edit Mode: Adding Objects."
            Case EditingMode.EditGeometryFaces
                EdditingMenuStrip.Checked = True
                EdditingMenuStrip.Visible = True
                EditModeLabel.Text = "Edit Mode: Editing Faces."
                SelectedVertices.Clear()
                ' Counts any faces still selected. Coming from face mode itself the list was just
                ' cleared, so the label ends with " Selected Faces: 0".
                If SelectedFacesIndex IsNot Nothing Then
                    EditModeLabel.Text += " Selected Faces: " + SelectedFacesIndex.Count.ToString
                End If
                Select Case NimbusScene.SelectedObjectType
                    Case NimbusScene.ObjectType.Mesh
                        RecordChange(Changes.ChangeType.Mesh, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, "", -1, "Edit Faces")
                    ' Container-based objects are recorded as MeshContainer with the container
                    ' index. This uses SelectedContainer's value from before the switch, because
                    ' it is reset only after this block.
                    Case NimbusScene.ObjectType.MeshContainer, NimbusScene.ObjectType.Sprite, NimbusScene.ObjectType.AnimatedSprite, NimbusScene.ObjectType.SimpleCharacter, NimbusScene.ObjectType.ComplexCharacter, NimbusScene.ObjectType.SmartProp, _
                            NimbusScene.ObjectType.Remote3DObject, NimbusScene.ObjectType.Billboard, NimbusScene.ObjectType.ParticleEffect
                        If SelectedContainer >= 0 Then
                            RecordChange(Changes.ChangeType.MeshContainer, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.ObjectType.MeshContainer, -1, "", SelectedContainer, "Edit Faces")
                        End If
                    Case NimbusScene.ObjectType.AnimatedMesh
                        If SelectedContainer > -1 Then 'In case the container is selected.
                            RecordChange(Changes.ChangeType.MeshContainer, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.ObjectType.MeshContainer, -1, "", SelectedContainer, "Edit Faces")
                        End If
                End Select
            Case EditingMode.EditGeometryVertices
                EdditingMenuStrip.Checked = True
                EdditingMenuStrip.Visible = True
                SelectionButton.Checked = False
                EditModeLabel.Text = "Edit Mode: Editing Vertices."
                SelectedVertices.Clear()
                Select Case NimbusScene.SelectedObjectType
                    Case NimbusScene.ObjectType.Mesh
                        ' The vertex grid is shown only for plain meshes; container types get a
                        ' record but no grid.
                        DataGridView1.Visible = True
                        RecordChange(Changes.ChangeType.Mesh, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, "", -1, "Edit Vertices")
                    Case NimbusScene.ObjectType.MeshContainer, NimbusScene.ObjectType.SimpleCharacter, NimbusScene.ObjectType.ComplexCharacter, NimbusScene.ObjectType.SmartProp, NimbusScene.ObjectType.Remote3DObject, NimbusScene.ObjectType.Billboard, NimbusScene.ObjectType.Sprite, NimbusScene.ObjectType.AnimatedSprite, NimbusScene.ObjectType.ParticleEffect
                        If SelectedContainer >= 0 Then
                            RecordChange(Changes.ChangeType.MeshContainer, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.ObjectType.MeshContainer, -1, "", SelectedContainer, "Edit Vertices")
                        End If
                    Case NimbusScene.ObjectType.AnimatedMesh
                        If SelectedContainer >= 0 Then 'In case the container is selected.
                            RecordChange(Changes.ChangeType.MeshContainer, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.ObjectType.MeshContainer, -1, "", SelectedContainer, "Edit Vertices")
                        End If
                End Select


            ' Turning editing off hides the material editor and clears the property grid, but
            ' changes no menu strip state.
            Case EditingMode.None
                EditModeLabel.Text = "Edit Mode: Editing Disabled."
                MaterialEditor1.Visible = False
                SelectedObjectProperty.SelectedObject = Nothing
            Case EditingMode.EditSculptGeometry
                EdditingMenuStrip.Checked = True
                EdditingMenuStrip.Visible = True
                SelectionButton.Checked = False
                EditModeLabel.Text = "Edit Mode: Sculpting Geometry."
                ' Sculpting records Mesh, MeshContainer, SimpleCharacter and AnimatedMesh types;
                ' the container cases again need a selected container (index 0 or above).
                Select Case NimbusScene.SelectedObjectType
                    Case NimbusScene.ObjectType.Mesh
                        RecordChange(Changes.ChangeType.Mesh, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, "", -1, "Sculpt Geometry")
                    Case NimbusScene.ObjectType.MeshContainer, NimbusScene.ObjectType.SimpleCharacter
                        If SelectedContainer >= 0 Then
                            RecordChange(Changes.ChangeType.MeshContainer, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.ObjectType.MeshContainer, -1, "", SelectedContainer, "Sculpt Geometry")
                        End If
                    Case NimbusScene.ObjectType.AnimatedMesh
                        If SelectedContainer >= 0 Then 'In case the container is selected.
                            RecordChange(Changes.ChangeType.MeshContainer, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.ObjectType.MeshContainer, -1, "", SelectedContainer, "Sculpt Geometry")
                        End If
                End Select
        End Select
        ' Container selection is cleared on every switch, after the new mode has been opened above.
        SelectedContainer = -1
        ' Set on every switch, after the selections above have changed, and the view is repainted
        ' last so it reflects the final state.
        NimbusScene.ReorganizeIndices = True
        CorePaint()
    End Sub
#End Region
#End Region



#Region "Options"

    ''' <summary>
    ''' Reads the item's Checked state as it stands when Click fires. In Direct3D, clockwise winding
    ''' is the default front face, so Cull.Clockwise discards front faces. Unchecking falls back to
    ''' Cull.None and checks the disable item, so one of the three items always stays checked.
    ''' </summary>
    Private Sub CullFrontFacesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CullFrontFacesToolStripMenuItem.Click
        If CullFrontFacesToolStripMenuItem.Checked = True Then
            UIRender.Core.CullMode = Cull.Clockwise
            RenderEditModeAssistant.Cull = Cull.Clockwise
            DissableToolStripMenuItem.Checked = False
            CullBackFacesToolStripMenuItem.Checked = False
            ' The culling choice is written to My.Settings, and Save runs after either branch so
            ' the choice persists across sessions.
            My.Settings.Cull = Cull.Clockwise
        Else
            UIRender.Core.CullMode = Cull.None
            My.Settings.Cull = Cull.None
            RenderEditModeAssistant.Cull = Cull.None
            DissableToolStripMenuItem.Checked = True
        End If
        My.Settings.Save()
    End Sub


    ''' <summary>
    ''' Mirror of the front-face handler. Cull.CounterClockwise discards faces wound
    ''' counter-clockwise, which are the back faces under Direct3D's default winding. Unchecking
    ''' again falls back to Cull.None with the disable item checked.
    ''' </summary>
    Private Sub CullBackFacesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CullBackFacesToolStripMenuItem.Click
        If CullBackFacesToolStripMenuItem.Checked = True Then
            UIRender.Core.CullMode = Cull.CounterClockwise
            DissableToolStripMenuItem.Checked = False
            CullFrontFacesToolStripMenuItem.Checked = False
            My.Settings.Cull = Cull.CounterClockwise
            RenderEditModeAssistant.Cull = Cull.CounterClockwise
        Else
            UIRender.Core.CullMode = Cull.None
            My.Settings.Cull = Cull.None
            RenderEditModeAssistant.Cull = Cull.None
            DissableToolStripMenuItem.Checked = True
        End If
        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' When checked, turns culling off everywhere and unchecks both cull items. Clicking it while
    ''' checked re-checks it and keeps Cull.None in settings and in the edit mode assistant, so
    ''' culling stays disabled.
    ''' </summary>
    Private Sub DissableToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DissableToolStripMenuItem.Click
        If DissableToolStripMenuItem.Checked = True Then
            UIRender.Core.CullMode = Cull.None
            CullBackFacesToolStripMenuItem.Checked = False
            CullFrontFacesToolStripMenuItem.Checked = False
            My.Settings.Cull = Cull.None
            RenderEditModeAssistant.Cull = Cull.None
        Else
            DissableToolStripMenuItem.Checked = True
            My.Settings.Cull = Cull.None
            RenderEditModeAssistant.Cull = Cull.None
        End If
        My.Settings.Save()
    End Sub


#End Region

End Class
