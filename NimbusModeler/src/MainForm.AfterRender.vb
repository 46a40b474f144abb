' Draws the editor overlays on top of the already rendered scene, choosing what to draw from
' EditMode: selected faces, editable vertices, bone weight point clouds, a highlighted material
' subset, a selection box with a name label, or sculpting wireframes. Each branch copies the
' render states it is about to change into RenderEditModeAssistant, changes them, draws, and then
' writes them back, so the scene's own settings are kept for the next frame. Branches that respond
' to a rotate, translate or scale mouse operation set the shared flags and worldMatrix for the
' transform gizmo. After the switch, the depth buffer is cleared, an orientation indicator is
' drawn in front of the camera, and then the gizmo set that matches the flags is drawn.
Imports Nimbus
Imports Direct3D = Microsoft.DirectX.Direct3D

Partial Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' Returns early without drawing anything, and without clearing the depth buffer, when there is
    ''' no scene or the scene is disabled. Every other path runs through the mode switch and then
    ''' always reaches the depth clear, the orientation indicator and the gizmo assignments at the
    ''' end.
    ''' </summary>
    Private Sub AfterRender()

        ' Placement of the transform gizmo for this frame: a uniform scale proportional to the
        ' camera's distance, then a translation to the edited item. Each block that can set one of
        ' the flags below to True assigns worldMatrix in that same block, so it has been computed
        ' whenever a gizmo is drawn.
        Dim worldMatrix As Matrix
        ' These flags are derived from MouseOperation, which holds a single value, so at most one
        ' of them is True and it picks the gizmo set drawn at the end. Rotate and RotateAround
        ' both count as rotating. Branches that never assign the flags leave all three False, so
        ' no gizmo is drawn.
        Dim isRotating As Boolean
        Dim isTranslating As Boolean
        Dim isScaling As Boolean

        'Release the Compiled Material
        UIRender.Core.Material = Nothing
        UIRender.Core.Texture = Nothing

        If NimbusScene Is Nothing Then Exit Sub

        'If disabled then do not render or process anything
        If NimbusScene.Enabled = False Then Exit Sub

        'If the model is being edited then render somthing here
        Select Case EditMode

            ' Face editing: optionally draws face normals, then the selected face triangles with
            ' their vertex colours, then the same faces again under wireframe shading with a black
            ' material. This needs a selected Geometry; any other selection leaves the edit mode.
            Case EditingMode.EditGeometryFaces

                ' And evaluates both operands. The overlay is drawn only for a non-negative index
                ' whose selected type is Geometry; anything else falls to the Else branch, which
                ' returns the editor to object selection.
                If (NimbusScene.SelectedObject > -1) And (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry) Then

                    'Temporary material
                    Dim editmat As BaseMaterial = New BaseMaterial(Drawing.Color.Black)

                    'Render the editing geometry
                    Dim geo As Geometry = NimbusScene.Geometry(NimbusScene.SelectedObject)
                    ' The overlay arrays are treated as local to the geometry, so the selected
                    ' object's world matrix positions them on screen.
                    UIRender.Core.World = geo.World

                    'Setup Render State
                    Me.RenderEditModeAssistant.LightsEnabled = NimbusScene.GlobalRenderState.Lighting
                    ' Lighting, vertex colour, cull and both depth flags are saved here. The later
                    ' writes put these values back after the face passes have changed them.
                    Me.RenderEditModeAssistant.ColorVertex = NimbusScene.GlobalRenderState.ColorVertex
                    Me.RenderEditModeAssistant.Cull = UIRender.Core.CullMode
                    Me.RenderEditModeAssistant.ZEnabled = NimbusScene.GlobalRenderState.ZEnable
                    Me.RenderEditModeAssistant.ZWriteEnabled = NimbusScene.GlobalRenderState.ZWriteEnable

                    'Render face normals
                    UIRender.Core.CullMode = Direct3D.Cull.CounterClockwise
                    If ShowFaceNormals = True Then
                        ' Lighting is switched off so the normal lines show their own vertex
                        ' colours unchanged, and switched on again straight after the draw.
                        NimbusScene.GlobalRenderState.Lighting = False
                        UIRender.Core.DrawLinesFromArray(EditNormals, Direct3D.PrimitiveType.LineList)
                        NimbusScene.GlobalRenderState.Lighting = True
                    End If

                    'Render selected faces
                    If SelectedFaces IsNot Nothing Then
                        ' Three vertices are the minimum for one triangle, so a shorter
                        ' SelectedFaces array skips the fill pass, the widget, the wireframe pass
                        ' and the gizmo.
                        If SelectedFaces.Length >= 3 Then

                            NimbusScene.GlobalRenderState.ColorVertex = True
                            NimbusScene.GlobalRenderState.Lighting = False
                            ' The 32-bit index list takes precedence over indices16. When both are
                            ' empty, no triangles are drawn and Replicate below is not called
                            ' either.
                            If (indices.Count > 0) Then
                                UIRender.Core.DrawTrianglesFromArray(SelectedFaces, indices.ToArray, True)
                            ElseIf (indices16.Count > 0) Then
                                UIRender.Core.DrawTrianglesFromArray(SelectedFaces, indices16.ToArray, True)
                            End If

                            'Draw edit vertex widget
                            If SelectedFacesRenderer IsNot Nothing Then
                                If SelectedFacesRenderer.Length >= 3 Then
                                    UIRender.Core.DrawTrianglesFromArray(SelectedFacesRenderer)
                                End If
                            End If
                            NimbusScene.GlobalRenderState.Lighting = True
                            NimbusScene.GlobalRenderState.ColorVertex = False

                            'Set render mode to fillmode
                            Me.RenderEditModeAssistant.ShadingMode = UIRender.Core.ShadingMode
                            UIRender.Core.Material = editmat
                            UIRender.Core.ShadingMode = ShadingMode.WireFrame

                            ' Both branches make the same call. It runs only when one of the index
                            ' lists has entries, which matches the condition for the triangle pass
                            ' above.
                            If (indices.Count > 0) Then
                                UIRender.Core.Replicate()
                            ElseIf (indices16.Count > 0) Then
                                UIRender.Core.Replicate()
                            End If

                            If SelectedFacesRenderer IsNot Nothing Then
                                If SelectedFacesRenderer.Length >= 3 Then

                                    Dim scaleFact As Vector3
                                    Dim transFact As Vector3

                                    ' All three flags are computed from the current mouse
                                    ' operation. Whichever one is True decides which gizmo is
                                    ' drawn after the depth clear at the end of the method.
                                    isRotating = (Me.MouseOperation = NimbusModeler.MouseOperation.Rotate) Or (Me.MouseOperation = NimbusModeler.MouseOperation.RotateAround)
                                    isTranslating = (Me.MouseOperation = NimbusModeler.MouseOperation.Translate)
                                    isScaling = (Me.MouseOperation = NimbusModeler.MouseOperation.Scale)

                                    If isRotating Or isScaling Or isTranslating Then

                                        ' The gizmo centre is the centre of the selected faces
                                        ' plus the centre of the geometry's bounding sphere. For
                                        ' example, a faces centre of (1,0,0) and a sphere centre
                                        ' of (0,2,0) put the gizmo at (1,2,0).
                                        transFact = SelectedFacesCenter
                                        transFact += NimbusScene.Geometry(NimbusScene.SelectedObject).BoundingSphere.Center

                                        ' Inverting the view matrix gives the camera's own world
                                        ' transform, and its Position is used as the eye location.
                                        ' Scaling by 0.2 times the eye distance keeps the gizmo at
                                        ' roughly the same screen size: a camera 30 units away
                                        ' gives a scale of (6,6,6).
                                        Dim _c = Matrix.Invert(NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView)
                                        scaleFact = New Vector3(1, 1, 1) * MathAide.Distance(_c.Position, transFact) * 0.2
                                        ' Multiply(Scaling, Translation) scales about the mesh
                                        ' origin first and then moves the result, so the gizmo
                                        ' grows around its own centre instead of being pushed away
                                        ' from the target.
                                        worldMatrix = Matrix.Multiply(Matrix.Scaling(scaleFact), Matrix.Translation(transFact))

                                    End If

                                    ' The cull mode, depth flags and shading mode saved at the
                                    ' start of the case are written back once the widget branch
                                    ' has run.
                                    UIRender.Core.CullMode = Me.RenderEditModeAssistant.Cull
                                    NimbusScene.GlobalRenderState.ZEnable = Me.RenderEditModeAssistant.ZEnabled
                                    NimbusScene.GlobalRenderState.ZWriteEnable = Me.RenderEditModeAssistant.ZWriteEnabled
                                    UIRender.Core.ShadingMode = Me.RenderEditModeAssistant.ShadingMode

                                End If
                            End If
                            ' Lighting, vertex colour and shading mode are returned to the values
                            ' saved in RenderEditModeAssistant before the fill and wireframe
                            ' passes changed them.
                            NimbusScene.GlobalRenderState.Lighting = Me.RenderEditModeAssistant.LightsEnabled
                            NimbusScene.GlobalRenderState.ColorVertex = Me.RenderEditModeAssistant.ColorVertex
                            UIRender.Core.ShadingMode = Me.RenderEditModeAssistant.ShadingMode

                        End If
                    End If

                Else
                    ' A selection that is not geometry drops the editor back to object selection.
                    ' Drawing for this frame still continues to the orientation indicator below.
                    ExitEditMode(EditingMode.SelectObject)
                End If

                UIRender.Core.CullMode = Me.RenderEditModeAssistant.Cull
            ' Vertex editing: for a selected Geometry, draws the edit vertices as a translucent
            ' light grey surface, then as vertex-coloured points, plus any newly added points. For
            ' a selected bone-type object, it shows the weight point clouds instead.
            Case EditingMode.EditGeometryVertices

                ' The cull mode is saved at the start of the case rather than inside a branch, so
                ' the write-back after both branches restores a value captured in this frame.
                Me.RenderEditModeAssistant.Cull = UIRender.Core.CullMode
                UIRender.Core.CullMode = Direct3D.Cull.CounterClockwise

                If (NimbusScene.SelectedObject > -1) And (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry) Then

                    'This block of code shows which verticies are selected and their range of motion
                    'Le us render the verticies so we can select them...
                    'Setup render states
                    Me.RenderEditModeAssistant.AlphaBlendEnable = NimbusScene.GlobalRenderState.AlphaBlendEnable
                    ' Every state that the surface pass and point pass change is saved first:
                    ' point size, shading, blend factors, diffuse source, vertex colour and
                    ' lighting.
                    Me.RenderEditModeAssistant.PointSize = NimbusScene.GlobalRenderState.PointSize
                    Me.RenderEditModeAssistant.ShadingMode = UIRender.Core.ShadingMode
                    Dim editmat As BaseMaterial = New BaseMaterial(Drawing.Color.LightGray)

                    Me.RenderEditModeAssistant.SourceBlend = NimbusScene.GlobalRenderState.SourceBlend
                    Me.RenderEditModeAssistant.DestinationBlend = NimbusScene.GlobalRenderState.DestinationBlend
                    Me.RenderEditModeAssistant.DiffuseMaterialSource = NimbusScene.GlobalRenderState.DiffuseMaterialSource
                    Me.RenderEditModeAssistant.ColorVertex = NimbusScene.GlobalRenderState.ColorVertex
                    Me.RenderEditModeAssistant.LightsEnabled = NimbusScene.GlobalRenderState.Lighting

                    'Setup editing world matrix
                    UIRender.Core.World = NimbusScene.Geometry(NimbusScene.SelectedObject).World

                    'Setup editing Material
                    editmat.DiffuseColor = Drawing.Color.FromArgb(128, editmat.DiffuseColor)
                    editmat.AmbientColor = Drawing.Color.FromArgb(128, editmat.DiffuseColor)
                    ' Makes editmat the active material before the translucent surface is drawn.
                    editmat.SetAsCoreMaterial()

                    UIRender.Core.ShadingMode = ShadingMode.Solid
                    NimbusScene.GlobalRenderState.AlphaBlendEnable = True
                    NimbusScene.GlobalRenderState.ColorVertex = False
                    NimbusScene.GlobalRenderState.Lighting = True

                    NimbusScene.GlobalRenderState.SourceBlend = Direct3D.Blend.SourceAlpha
                    NimbusScene.GlobalRenderState.DestinationBlend = Direct3D.Blend.InvSourceAlpha
                    ' Taking the diffuse colour from the material rather than from the vertices
                    ' makes the alpha of 128 set above apply to the whole surface.
                    NimbusScene.GlobalRenderState.DiffuseMaterialSource = Direct3D.ColorSource.Material

                    ' When EditVertices is empty, neither the surface nor the points are drawn and
                    ' no gizmo is set for this selection.
                    If EditVertices.Count > 0 Then
                        Dim temp = EditVertices.ToArray
                        ' The vertex list is copied once into temp and reused for the point pass.
                        ' Only the 32-bit indices list is passed here; indices16 is not consulted
                        ' in this mode.
                        UIRender.Core.DrawTrianglesFromArray(temp, indices.ToArray, False)

                        'Setup Editing points
                        NimbusScene.GlobalRenderState.AlphaBlendEnable = False
                        UIRender.Core.ShadingMode = ShadingMode.WireFrame
                        NimbusScene.GlobalRenderState.ColorVertex = True
                        NimbusScene.GlobalRenderState.Lighting = False

                        'Render the verticies that are to be edited on the screen
                        UIRender.Core.CullMode = Direct3D.Cull.None
                        UIRender.Core.DrawPointsFromArray(temp, 4)

                        ' The gizmo is set up only when at least one vertex is selected. Its
                        ' centre adds the translation part of the geometry's world matrix to
                        ' SelectedFacesCenter, without applying the world matrix's rotation or
                        ' scale.
                        If SelectedVertices.Count > 0 Then
                            Dim scaleFact As Vector3
                            Dim transFact As Vector3

                            isRotating = (Me.MouseOperation = NimbusModeler.MouseOperation.Rotate) Or (Me.MouseOperation = NimbusModeler.MouseOperation.RotateAround)
                            isTranslating = (Me.MouseOperation = NimbusModeler.MouseOperation.Translate)
                            isScaling = (Me.MouseOperation = NimbusModeler.MouseOperation.Scale)

                            If isRotating Or isScaling Or isTranslating Then
                                transFact = SelectedFacesCenter
                                transFact += NimbusScene.Geometry(NimbusScene.SelectedObject).World.Position
                                Dim _c = Matrix.Invert(NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView)
                                scaleFact = New Vector3(1, 1, 1) * MathAide.Distance(_c.Position, transFact) * 0.2
                                worldMatrix = Matrix.Multiply(Matrix.Scaling(scaleFact), Matrix.Translation(transFact))
                            End If
                        End If

                    End If

                    ' Newly added vertices are drawn as points with the same point call, whether
                    ' or not EditVertices had entries.
                    If NewVertices.Count > 0 Then
                        Dim ver = NewVertices.ToArray
                        UIRender.Core.DrawPointsFromArray(ver, 4)
                    End If

                    'Return render states
                    NimbusScene.GlobalRenderState.PointSize = Me.RenderEditModeAssistant.PointSize
                    NimbusScene.GlobalRenderState.AlphaBlendEnable = Me.RenderEditModeAssistant.AlphaBlendEnable
                    UIRender.Core.ShadingMode = Me.RenderEditModeAssistant.ShadingMode

                    NimbusScene.GlobalRenderState.SourceBlend = Me.RenderEditModeAssistant.SourceBlend
                    NimbusScene.GlobalRenderState.DestinationBlend = Me.RenderEditModeAssistant.DestinationBlend
                    NimbusScene.GlobalRenderState.DiffuseMaterialSource = Me.RenderEditModeAssistant.DiffuseMaterialSource
                    NimbusScene.GlobalRenderState.ColorVertex = Me.RenderEditModeAssistant.ColorVertex
                    NimbusScene.GlobalRenderState.Lighting = Me.RenderEditModeAssistant.LightsEnabled


                ElseIf ((NimbusScene.SelectedObject > -1) And (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Bone) Or _
                                                   NimbusScene.SelectedObjectType = NimbusScene.ObjectType.MorphBone Or _
                                                   NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Skinbone) AndAlso _
                                                                                VertexWeightModifyMeches IsNot Nothing Then

                    'This block of code shows which verticies are selected and their range of motion
                    'Le us render the verticies so we can select them...
                    'Setup render states
                    UIRender.Core.World = Matrix.Identity
                    Me.RenderEditModeAssistant.AlphaBlendEnable = NimbusScene.GlobalRenderState.AlphaBlendEnable
                    Me.RenderEditModeAssistant.PointSize = NimbusScene.GlobalRenderState.PointSize
                    Me.RenderEditModeAssistant.LightsEnabled = NimbusScene.GlobalRenderState.Lighting
                    ' The dedicated weight-editing material becomes the device material for the
                    ' surface pass.
                    Me.RenderEditModeAssistant.EditAnimationWeightsMaterial.SetAsCoreMaterial()
                    Me.RenderEditModeAssistant.ColorVertex = NimbusScene.GlobalRenderState.ColorVertex

                    ' Counter1 indexes both VertexWeightModifyMeches and the selected layer's
                    ' Container list, so the two are treated as parallel arrays. A mesh surface is
                    ' drawn only when the container at the same index is enabled.
                    For Counter1 As Integer = 0 To Me.VertexWeightModifyMeches.Length - 1
                        If VertexWeightModifyMeches(Counter1).MeshRep IsNot Nothing Then
                            If NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(Counter1).Enabled = True Then
                                'Draw subsets to remove the texture of the mesh
                                For subset As Integer = 0 To VertexWeightModifyMeches(Counter1).MeshRep.NumberAttributes - 1
                                    ' Each attribute subset is drawn directly from the mesh, so
                                    ' the weight material set above colours the surface instead of
                                    ' the mesh's own textures.
                                    VertexWeightModifyMeches(Counter1).MeshRep.DrawSubset(subset)
                                Next
                            End If
                        End If
                    Next

                    'Setup Editing points
                    NimbusScene.GlobalRenderState.AlphaBlendEnable = False
                    NimbusScene.GlobalRenderState.ColorVertex = True
                    NimbusScene.GlobalRenderState.Lighting = False
                    ' A point size of 3 makes the weight vertices large enough to see and pick.
                    ' The saved size is written back after the point pass.
                    NimbusScene.GlobalRenderState.PointSize = 3
                    UIRender.Core.CullMode = Direct3D.Cull.None

                    'Render the verticies that are to be edited on the screen
                    For Counter2 As Integer = 0 To Me.VertexWeightModifyMeches.Length - 1
                        If VertexWeightModifyMeches(Counter2).MeshPointRep IsNot Nothing Then
                            If VertexWeightModifyMeches(Counter2).Enabled = True Then
                                ' The points come straight from the point mesh's vertex buffer,
                                ' using its vertex count, vertex format and bytes per vertex. This
                                ' pass checks the weight mesh's own Enabled flag, not the
                                ' container's flag.
                                UIRender.Core.DrawPoints(VertexWeightModifyMeches(Counter2).MeshPointRep.VertexBuffer, _
                                                        VertexWeightModifyMeches(Counter2).MeshPointRep.NumberVertices, _
                                                        VertexWeightModifyMeches(Counter2).MeshPointRep.VertexFormat, _
                            VertexWeightModifyMeches(Counter2).MeshPointRep.NumberBytesPerVertex)
                            End If
                        End If
                    Next

                    'Let the mouse modify the verticies here
                    Dim scaleFact As Vector3
                    Dim transFact As Vector3

                    ' Here the gizmo is centred on SelectedFacesCenter alone, with no object
                    ' position added, which matches the identity world matrix used for these
                    ' meshes.
                    isRotating = (Me.MouseOperation = NimbusModeler.MouseOperation.Rotate) Or (Me.MouseOperation = NimbusModeler.MouseOperation.RotateAround)
                    isTranslating = (Me.MouseOperation = NimbusModeler.MouseOperation.Translate)
                    isScaling = (Me.MouseOperation = NimbusModeler.MouseOperation.Scale)

                    If isRotating Or isScaling Or isTranslating Then

                        transFact = CType(SelectedFacesCenter, Vector3)
                        Dim _c = Matrix.Invert(NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView)
                        scaleFact = New Vector3(1, 1, 1) * MathAide.Distance(_c.Position, transFact) * 0.2
                        worldMatrix = Matrix.Multiply(Matrix.Scaling(scaleFact), Matrix.Translation(transFact))

                    End If

                    'Return Render States
                    NimbusScene.GlobalRenderState.ColorVertex = Me.RenderEditModeAssistant.ColorVertex
                    NimbusScene.GlobalRenderState.Lighting = Me.RenderEditModeAssistant.LightsEnabled
                    NimbusScene.GlobalRenderState.PointSize = Me.RenderEditModeAssistant.PointSize
                    NimbusScene.GlobalRenderState.AlphaBlendEnable = Me.RenderEditModeAssistant.AlphaBlendEnable

                End If
                UIRender.Core.CullMode = Me.RenderEditModeAssistant.Cull

            ' Weight editing: uses the same surface pass and point pass as the bone branch of
            ' vertex editing. Both passes are gated only by each weight mesh's own Enabled flag,
            ' the bones are drawn afterwards, and no gizmo flag is set.
            Case EditingMode.EditAnimationWeights

                Me.RenderEditModeAssistant.Cull = UIRender.Core.CullMode
                UIRender.Core.CullMode = Direct3D.Cull.CounterClockwise

                ' When the weight meshes have not been built, nothing is drawn for this mode apart
                ' from the cull save and write-back around it.
                If VertexWeightModifyMeches IsNot Nothing Then
                    'This block of code shows which verticies are selected and their range of motion
                    'Le us render the verticies so we can select them...
                    'Setup render states
                    UIRender.Core.World = Matrix.Identity
                    Me.RenderEditModeAssistant.AlphaBlendEnable = NimbusScene.GlobalRenderState.AlphaBlendEnable
                    Me.RenderEditModeAssistant.PointSize = NimbusScene.GlobalRenderState.PointSize
                    Me.RenderEditModeAssistant.LightsEnabled = NimbusScene.GlobalRenderState.Lighting
                    Me.RenderEditModeAssistant.EditAnimationWeightsMaterial.SetAsCoreMaterial()
                    Me.RenderEditModeAssistant.ColorVertex = NimbusScene.GlobalRenderState.ColorVertex

                    For Counter3 As Integer = 0 To Me.VertexWeightModifyMeches.Length - 1
                        If VertexWeightModifyMeches(Counter3).MeshRep IsNot Nothing Then
                            If VertexWeightModifyMeches(Counter3).Enabled = True Then
                                'Draw subsets to remove the texture of the mesh
                                For subset As Integer = 0 To VertexWeightModifyMeches(Counter3).MeshRep.NumberAttributes - 1
                                    VertexWeightModifyMeches(Counter3).MeshRep.DrawSubset(subset)
                                Next
                            End If
                        End If
                    Next

                    'Setup Editing points
                    NimbusScene.GlobalRenderState.AlphaBlendEnable = False
                    NimbusScene.GlobalRenderState.ColorVertex = True
                    NimbusScene.GlobalRenderState.Lighting = False
                    NimbusScene.GlobalRenderState.PointSize = 3
                    UIRender.Core.CullMode = Direct3D.Cull.None

                    'Render the verticies that are to be edited on the screen
                    For Counter4 As Integer = 0 To Me.VertexWeightModifyMeches.Length - 1
                        If VertexWeightModifyMeches(Counter4).MeshPointRep IsNot Nothing Then
                            If VertexWeightModifyMeches(Counter4).Enabled = True Then
                                UIRender.Core.DrawPoints(VertexWeightModifyMeches(Counter4).MeshPointRep.VertexBuffer, _
                                                        VertexWeightModifyMeches(Counter4).MeshPointRep.NumberVertices, _
                                                        VertexWeightModifyMeches(Counter4).MeshPointRep.VertexFormat, _
                            VertexWeightModifyMeches(Counter4).MeshPointRep.NumberBytesPerVertex)
                            End If
                        End If
                    Next

                    'Return Render States
                    NimbusScene.GlobalRenderState.ColorVertex = Me.RenderEditModeAssistant.ColorVertex
                    NimbusScene.GlobalRenderState.Lighting = Me.RenderEditModeAssistant.LightsEnabled
                    NimbusScene.GlobalRenderState.PointSize = Me.RenderEditModeAssistant.PointSize
                    NimbusScene.GlobalRenderState.AlphaBlendEnable = Me.RenderEditModeAssistant.AlphaBlendEnable

                    'Render the bones
                    CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).DrawBones()

                End If


                UIRender.Core.CullMode = Me.RenderEditModeAssistant.Cull

            ' Material editing: re-renders only the subset at SelectedMaterialIndex with the
            ' SelectedSubsetColor material and blending on, which highlights that subset. Disabled
            ' geometry draws nothing, and a selection that is not geometry leaves the edit mode.
            Case EditingMode.EditMaterial

                If (NimbusScene.SelectedObject > -1) And (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry) Then
                    If NimbusScene.Geometry(NimbusScene.SelectedObject).Enabled Then
                        UIRender.Core.Texture = Nothing
                        Me.RenderEditModeAssistant.AlphaBlendEnable = NimbusScene.GlobalRenderState.AlphaBlendEnable
                        ' Blending is enabled only for the highlighted subset draw, and the saved
                        ' value is written back straight after it.
                        NimbusScene.GlobalRenderState.AlphaBlendEnable = True
                        UIRender.Core.Material = SelectedSubsetColor
                        UIRender.Core.World = NimbusScene.Geometry(NimbusScene.SelectedObject).World
                        NimbusScene.Geometry(NimbusScene.SelectedObject).Render(SelectedMaterialIndex, False)
                        'Return render states
                        NimbusScene.GlobalRenderState.AlphaBlendEnable = Me.RenderEditModeAssistant.AlphaBlendEnable
                    End If
                Else
                    ExitEditMode(EditingMode.SelectObject)
                End If

            ' Object selection: for each selected object type, draws a marker and the name label
            ' where it applies, and sets the gizmo flags and worldMatrix for the types that can be
            ' transformed.
            Case EditingMode.SelectObject
                '##############################
                'This section renders a selection bounding box

                If (NimbusScene.SelectedObject > -1) And (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry) Then
                    Dim geo As Geometry = NimbusScene.Geometry(NimbusScene.SelectedObject)

                    'Show render states
                    Me.RenderEditModeAssistant.ShadingMode = UIRender.Core.ShadingMode
                    Me.RenderEditModeAssistant.AlphaBlendEnable = NimbusScene.GlobalRenderState.AlphaBlendEnable
                    Me.RenderEditModeAssistant.Cull = UIRender.Core.CullMode
                    NimbusScene.GlobalRenderState.AlphaBlendEnable = True

                    Me.RenderEditModeAssistant.ZEnabled = NimbusScene.GlobalRenderState.ZEnable
                    Me.RenderEditModeAssistant.ZWriteEnabled = NimbusScene.GlobalRenderState.ZWriteEnable
                    ' The shading, blending, cull and depth states, together with the slope-scaled
                    ' depth bias, are saved here; the bias is written back straight after the box
                    ' is drawn.
                    Me.RenderEditModeAssistant.SlopeScaleDepthBias = NimbusScene.GlobalRenderState.SlopeScaleDepthBias

                    UIRender.Core.CullMode = Direct3D.Cull.CounterClockwise
                    UIRender.Core.ShadingMode = ShadingMode.Solid
                    UIRender.Core.Texture = Nothing
                    UIRender.Core.Material = Nothing

                    'Set render states
                    NimbusScene.GlobalRenderState.ZWriteEnable = True
                    NimbusScene.GlobalRenderState.ZEnable = True
                    NimbusScene.GlobalRenderState.SlopeScaleDepthBias = -0.1

                    Me.RenderEditModeAssistant.LightsEnabled = NimbusScene.GlobalRenderState.Lighting
                    NimbusScene.GlobalRenderState.Lighting = False
                    UIRender.Core.World = geo.World

                    ' The box is drawn with geo.World as the world matrix, so it follows the
                    ' object's position, rotation and scale.
                    geo.BoundingBox.DrawRepresentation(UIRender.Core)

                    ' The bias is restored straight after the box. Depth test and writes are then
                    ' switched off with zero bias, so the label below is not hidden by scene
                    ' geometry. The saved depth flags return at the end of this branch.
                    NimbusScene.GlobalRenderState.SlopeScaleDepthBias = Me.RenderEditModeAssistant.SlopeScaleDepthBias

                    'Return render states
                    UIRender.Core.ShadingMode = Me.RenderEditModeAssistant.ShadingMode

                    NimbusScene.GlobalRenderState.ZWriteEnable = False
                    NimbusScene.GlobalRenderState.ZEnable = False
                    NimbusScene.GlobalRenderState.SlopeScaleDepthBias = 0

                    '##############################
                    'Render Object Bounding Sphere name
                    '##############################

                    'Work out minumum and maximum x and y
                    Dim VecPos As Vector3 = Vector3.TransformCoordinate(geo.BoundingSphere.Center, geo.World)

                    Dim Radius = geo.BoundingSphere.Radius

                    Dim _view As Matrix
                    _view = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView

                    Dim pos As Vector3 = VecPos + (Radius * _view.Right) + (geo.BoundingSphere.Radius * NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up)

                    'Okay, project min amd max

                    Dim min As Vector3 = Vector3.Project(pos, UIRender.Core.ViewPort, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraLens, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView, Matrix.Identity)

                    'Configure the string
                    SelectedObjectNameString.Position = min.XY
                    'Render 
                    SelectedObjectNameString.Render()

                    'Return render states
                    NimbusScene.GlobalRenderState.AlphaBlendEnable = Me.RenderEditModeAssistant.AlphaBlendEnable
                    NimbusScene.GlobalRenderState.Lighting = Me.RenderEditModeAssistant.LightsEnabled

                    'Render the currently chosen edit control for this object
                    isRotating = (Me.MouseOperation = NimbusModeler.MouseOperation.Rotate) Or (Me.MouseOperation = NimbusModeler.MouseOperation.RotateAround)
                    isTranslating = (Me.MouseOperation = NimbusModeler.MouseOperation.Translate)
                    isScaling = (Me.MouseOperation = NimbusModeler.MouseOperation.Scale)

                    ' Geometry uses a factor of 0.25 instead of the 0.2 used elsewhere, so a
                    ' camera 40 units from the world-space sphere centre gives a scale of
                    ' (10,10,10).
                    If isRotating Or isScaling Or isTranslating Then

                        Dim scaleFact As Vector3
                        Dim transFact As Vector3

                        Dim objPos As BoundingSphere = geo.BoundingSphere
                        transFact = Vector3.TransformCoordinate(objPos.Center, geo.World)

                        Dim MainStreamMat As Matrix
                        MainStreamMat = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView
                        Dim _c = Matrix.Invert(MainStreamMat)
                        scaleFact = New Vector3(1, 1, 1) * MathAide.Distance(_c.Position, transFact) * 0.25
                        worldMatrix = Matrix.Multiply(Matrix.Scaling(scaleFact), Matrix.Translation(transFact))

                    End If

                    'Set render states
                    UIRender.Core.CullMode = Me.RenderEditModeAssistant.Cull
                    NimbusScene.GlobalRenderState.ZEnable = Me.RenderEditModeAssistant.ZEnabled
                    NimbusScene.GlobalRenderState.ZWriteEnable = Me.RenderEditModeAssistant.ZWriteEnabled
                    UIRender.Core.ShadingMode = Me.RenderEditModeAssistant.ShadingMode
                    geo = Nothing

                ElseIf (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Bone) Or _
                       (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Skinbone) Or _
                       (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.MorphBone) Then

                    'Show render states
                    Me.RenderEditModeAssistant.ShadingMode = UIRender.Core.ShadingMode
                    Me.RenderEditModeAssistant.AlphaBlendEnable = NimbusScene.GlobalRenderState.AlphaBlendEnable
                    Me.RenderEditModeAssistant.Cull = UIRender.Core.CullMode
                    NimbusScene.GlobalRenderState.AlphaBlendEnable = True

                    Me.RenderEditModeAssistant.ZEnabled = NimbusScene.GlobalRenderState.ZEnable
                    Me.RenderEditModeAssistant.ZWriteEnabled = NimbusScene.GlobalRenderState.ZWriteEnable
                    Me.RenderEditModeAssistant.SlopeScaleDepthBias = NimbusScene.GlobalRenderState.SlopeScaleDepthBias

                    UIRender.Core.CullMode = Direct3D.Cull.CounterClockwise
                    UIRender.Core.ShadingMode = ShadingMode.Solid
                    UIRender.Core.Texture = Nothing
                    UIRender.Core.Material = Nothing

                    'Set render states
                    NimbusScene.GlobalRenderState.ZWriteEnable = True
                    NimbusScene.GlobalRenderState.ZEnable = True
                    NimbusScene.GlobalRenderState.SlopeScaleDepthBias = -0.1

                    Me.RenderEditModeAssistant.LightsEnabled = NimbusScene.GlobalRenderState.Lighting
                    NimbusScene.GlobalRenderState.Lighting = False

                    ' The bias is restored straight after being set, because nothing is drawn in
                    ' between in this branch.
                    NimbusScene.GlobalRenderState.SlopeScaleDepthBias = Me.RenderEditModeAssistant.SlopeScaleDepthBias

                    'Return render states
                    UIRender.Core.ShadingMode = Me.RenderEditModeAssistant.ShadingMode

                    NimbusScene.GlobalRenderState.ZWriteEnable = False
                    NimbusScene.GlobalRenderState.ZEnable = False
                    NimbusScene.GlobalRenderState.SlopeScaleDepthBias = 0

                    ' When a bone name is set, the label and gizmo are placed at that bone's
                    ' combined position. A name that ChildBone.Find cannot resolve draws neither
                    ' the label nor the gizmo, and the flags stay False.
                    If selectedBoneName <> "" And selectedBoneName IsNot Nothing Then
                        'Bone is selected
                        Dim bone As AnimationFrameLayer = CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.Find(selectedBoneName)
                        If bone IsNot Nothing Then

                            'work out the position of the label
                            Dim mincord As Vector3 = Vector3.Project(bone.CombinedPosition, UIRender.Core.ViewPort, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraLens, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView, Matrix.Identity)
                            'Configure the string
                            SelectedObjectNameString.Position = mincord.XY
                            'Render 
                            SelectedObjectNameString.Render()

                            '#####################
                            'Animation frame may be enabled

                            'Render the currently chosen edit control for this object
                            isRotating = (Me.MouseOperation = NimbusModeler.MouseOperation.Rotate) Or (Me.MouseOperation = NimbusModeler.MouseOperation.RotateAround)
                            isTranslating = (Me.MouseOperation = NimbusModeler.MouseOperation.Translate)
                            isScaling = (Me.MouseOperation = NimbusModeler.MouseOperation.Scale)

                            If isRotating Or isScaling Or isTranslating Then

                                Dim scaleFact As Vector3
                                Dim transFact As Vector3

                                transFact = bone.CombinedPosition

                                Dim _c = Matrix.Invert(NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView)
                                scaleFact = New Vector3(1, 1, 1) * MathAide.Distance(_c.Position, transFact) * 0.2
                                worldMatrix = Matrix.Multiply(Matrix.Scaling(scaleFact), Matrix.Translation(transFact))

                            End If
                        End If
                    Else
                        'No bone is selected but tell user animation layer is selected
                        If SelectedContainer > -1 Then
                            ' The flags are computed before the frame lookup, so both the found
                            ' branch and the fallback branch can use them.
                            isRotating = (Me.MouseOperation = NimbusModeler.MouseOperation.Rotate) Or (Me.MouseOperation = NimbusModeler.MouseOperation.RotateAround)
                            isTranslating = (Me.MouseOperation = NimbusModeler.MouseOperation.Translate)
                            isScaling = (Me.MouseOperation = NimbusModeler.MouseOperation.Scale)
                            Dim an As AnimationFrameLayer = CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.Find(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(SelectedContainer).ParentFrameName)

                            If an IsNot Nothing Then

                                'work out the position of the label
                                Dim mincord As Vector3 = Vector3.Project(an.CombinedPosition, UIRender.Core.ViewPort, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraLens, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView, Matrix.Identity)
                                'Configure the string
                                SelectedObjectNameString.Position = mincord.XY

                                'Render the currently chosen edit control for this object
                                If isRotating Or isScaling Or isTranslating Then

                                    Dim scaleFact As Vector3
                                    Dim transFact As Vector3

                                    transFact = an.CombinedPosition

                                    Dim _c = Matrix.Invert(NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView)
                                    scaleFact = New Vector3(1, 1, 1) * MathAide.Distance(_c.Position, transFact) * 0.2
                                    worldMatrix = Matrix.Multiply(Matrix.Scaling(scaleFact), Matrix.Translation(transFact))

                                End If

                            Else
                                ' Fallback anchor: the layer's bounding sphere centre plus the
                                ' radius along the view matrix's Right vector, then along its Up
                                ' vector at projection time. Unlike the geometry branch, the
                                ' centre is not transformed by a world matrix first.
                                Dim pos As Vector3 = NimbusScene.AnimationLayer(NimbusScene.SelectedObject).BoundingSphere.Center + _
                                                       (NimbusScene.AnimationLayer(NimbusScene.SelectedObject).BoundingSphere.Radius * _
                                                        NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right)

                                Dim Radius = NimbusScene.AnimationLayer(NimbusScene.SelectedObject).BoundingSphere.Radius

                                Dim min As Vector3 = Vector3.Project(pos + (Radius * NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up), UIRender.Core.ViewPort, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraLens, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView, Matrix.Identity)

                                'Configure the string
                                SelectedObjectNameString.Position = min.XY

                                'Render the currently chosen edit control for this object
                                If isRotating Or isScaling Or isTranslating Then
                                    Dim scaleFact As Vector3
                                    Dim transFact As Vector3

                                    ' The gizmo sits at the translation of the root layer's world
                                    ' matrix, not at the bounding sphere centre used for the
                                    ' label.
                                    transFact = CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).World.Position

                                    Dim _c = Matrix.Invert(NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView)
                                    scaleFact = New Vector3(1, 1, 1) * MathAide.Distance(_c.Position, transFact) * 0.2
                                    worldMatrix = Matrix.Multiply(Matrix.Scaling(scaleFact), Matrix.Translation(transFact))
                                End If

                            End If

                            SelectedObjectNameString.Render()

                        Else
                            ' With no bone name and no container selected, the label and gizmo use
                            ' the same layer-level fallback as a missing container frame, and the
                            ' label is always drawn.
                            Dim pos As Vector3 = NimbusScene.AnimationLayer(NimbusScene.SelectedObject).BoundingSphere.Center + _
                                                   (NimbusScene.AnimationLayer(NimbusScene.SelectedObject).BoundingSphere.Radius * _
                                                    NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right)

                            Dim Radius = NimbusScene.AnimationLayer(NimbusScene.SelectedObject).BoundingSphere.Radius

                            Dim min As Vector3 = Vector3.Project(pos + (Radius * NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up), UIRender.Core.ViewPort, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraLens, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView, Matrix.Identity)

                            'Configure the string
                            SelectedObjectNameString.Position = min.XY

                            SelectedObjectNameString.Render()

                            'Render the currently chosen edit control for this object
                            isRotating = (Me.MouseOperation = NimbusModeler.MouseOperation.Rotate) Or (Me.MouseOperation = NimbusModeler.MouseOperation.RotateAround)
                            isTranslating = (Me.MouseOperation = NimbusModeler.MouseOperation.Translate)
                            isScaling = (Me.MouseOperation = NimbusModeler.MouseOperation.Scale)

                            If isRotating Or isScaling Or isTranslating Then
                                Dim scaleFact As Vector3
                                Dim transFact As Vector3

                                transFact = CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).World.Position

                                Dim _c = Matrix.Invert(NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView)
                                scaleFact = New Vector3(1, 1, 1) * MathAide.Distance(_c.Position, transFact) * 0.2
                                worldMatrix = Matrix.Multiply(Matrix.Scaling(scaleFact), Matrix.Translation(transFact))
                            End If

                        End If

                    End If

                    'Return render states
                    NimbusScene.GlobalRenderState.AlphaBlendEnable = Me.RenderEditModeAssistant.AlphaBlendEnable
                    NimbusScene.GlobalRenderState.Lighting = Me.RenderEditModeAssistant.LightsEnabled
                    UIRender.Core.CullMode = Me.RenderEditModeAssistant.Cull
                    NimbusScene.GlobalRenderState.ZEnable = Me.RenderEditModeAssistant.ZEnabled
                    NimbusScene.GlobalRenderState.ZWriteEnable = Me.RenderEditModeAssistant.ZWriteEnabled

                ElseIf (NimbusScene.SelectedObject > -1) And (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Terrain) Then
                    UIRender.Core.World = NimbusScene.Terrain(NimbusScene.SelectedObject).World

                    'Show render states
                    Me.RenderEditModeAssistant.ShadingMode = UIRender.Core.ShadingMode
                    Me.RenderEditModeAssistant.AlphaBlendEnable = NimbusScene.GlobalRenderState.AlphaBlendEnable

                    Me.RenderEditModeAssistant.ZEnabled = NimbusScene.GlobalRenderState.ZEnable
                    Me.RenderEditModeAssistant.ZWriteEnabled = NimbusScene.GlobalRenderState.ZWriteEnable
                    Me.RenderEditModeAssistant.Cull = UIRender.Core.CullMode
                    Me.RenderEditModeAssistant.SlopeScaleDepthBias = NimbusScene.GlobalRenderState.SlopeScaleDepthBias
                    Me.RenderEditModeAssistant.ColorVertex = NimbusScene.GlobalRenderState.ColorVertex

                    'Set render states
                    NimbusScene.GlobalRenderState.AlphaBlendEnable = False
                    UIRender.Core.CullMode = Direct3D.Cull.CounterClockwise
                    ' Point shading draws only the terrain's vertices, which marks the selection
                    ' without covering the terrain's normal rendering.
                    UIRender.Core.ShadingMode = ShadingMode.Point
                    UIRender.Core.Texture = Nothing
                    UIRender.Core.Material = Nothing

                    NimbusScene.GlobalRenderState.ZWriteEnable = True
                    NimbusScene.GlobalRenderState.ZEnable = True
                    NimbusScene.GlobalRenderState.SlopeScaleDepthBias = -0.1
                    NimbusScene.GlobalRenderState.Lighting = False

                    ' The collision map needs vertex colours on to show its colouring. The saved
                    ' vertex colour value is written back at the end of this branch.
                    If Me.DrawTerrainCollisionMapToolStripMenuItem.Checked = True Then
                        NimbusScene.GlobalRenderState.ColorVertex = True
                        NimbusScene.Terrain(NimbusScene.SelectedObject).DrawCollitionMap()
                    Else
                        NimbusScene.Terrain(NimbusScene.SelectedObject).RenderTerrainOnly()
                    End If

                    'work out the position of the label
                    Dim mincord As Vector3 = Vector3.Project(New Vector3, UIRender.Core.ViewPort, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraLens, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView, Matrix.Identity)
                    'Configure the string
                    SelectedObjectNameString.Position = mincord.XY
                    'Render 
                    SelectedObjectNameString.Render()

                    ' The bias is restored only after both the terrain pass and the label have
                    ' been drawn, unlike the geometry branch, which restores it before drawing the
                    ' label.
                    NimbusScene.GlobalRenderState.SlopeScaleDepthBias = Me.RenderEditModeAssistant.SlopeScaleDepthBias

                    'Return render states
                    UIRender.Core.ShadingMode = Me.RenderEditModeAssistant.ShadingMode
                    NimbusScene.GlobalRenderState.AlphaBlendEnable = Me.RenderEditModeAssistant.AlphaBlendEnable
                    NimbusScene.GlobalRenderState.Lighting = Me.RenderEditModeAssistant.LightsEnabled
                    UIRender.Core.CullMode = Me.RenderEditModeAssistant.Cull
                    NimbusScene.GlobalRenderState.ColorVertex = Me.RenderEditModeAssistant.ColorVertex
                    NimbusScene.GlobalRenderState.ZEnable = Me.RenderEditModeAssistant.ZEnabled
                    NimbusScene.GlobalRenderState.ZWriteEnable = Me.RenderEditModeAssistant.ZWriteEnabled

                ElseIf (NimbusScene.SelectedObject > -1) And (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Language) Then
                    'work out the position of the label
                    Dim mincord As Vector3 = Vector3.Project(New Vector3, UIRender.Core.ViewPort, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraLens, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView, Matrix.Identity)

                    'Configure the string
                    SelectedObjectNameString.Position = mincord.XY

                    'Render 
                    SelectedObjectNameString.Render()
                ElseIf (NimbusScene.SelectedObject > -1) And (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.ParticleSystem) Then
                    'Work out minumum and maximum x and y
                    Dim VecPos As Vector3 = NimbusScene.ParticleSystem(NimbusScene.SelectedObject).BoundingSphere.Center

                    Dim Radius = NimbusScene.ParticleSystem(NimbusScene.SelectedObject).BoundingSphere.Radius

                    Dim _view As Matrix
                    _view = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView

                    Dim pos As Vector3 = VecPos + (Radius * _view.Right) + (NimbusScene.ParticleSystem(NimbusScene.SelectedObject).BoundingSphere.Radius * NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up)

                    'Okay, project min amd max

                    Dim min As Vector3 = Vector3.Project(pos, UIRender.Core.ViewPort, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraLens, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView, Matrix.Identity)

                    'Configure the string
                    SelectedObjectNameString.Position = min.XY

                    'Render 
                    SelectedObjectNameString.Render()

                    'Render the currently chosen edit control for this object
                    isRotating = (Me.MouseOperation = NimbusModeler.MouseOperation.Rotate) Or (Me.MouseOperation = NimbusModeler.MouseOperation.RotateAround)
                    isTranslating = (Me.MouseOperation = NimbusModeler.MouseOperation.Translate)
                    isScaling = (Me.MouseOperation = NimbusModeler.MouseOperation.Scale)

                    If isRotating Or isScaling Or isTranslating Then

                        Dim scaleFact As Vector3
                        Dim transFact As Vector3

                        transFact = NimbusScene.ParticleSystem(NimbusScene.SelectedObject).World.Position

                        Dim _c = Matrix.Invert(NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView)
                        scaleFact = New Vector3(1, 1, 1) * MathAide.Distance(_c.Position, transFact) * 0.2
                        worldMatrix = Matrix.Multiply(Matrix.Scaling(scaleFact), Matrix.Translation(transFact))

                    End If

                ElseIf NimbusScene.SelectedObjectType = NimbusScene.ObjectType.BillBoard Then

                    'Render the currently chosen edit control for this object
                    isRotating = (Me.MouseOperation = NimbusModeler.MouseOperation.Rotate) Or (Me.MouseOperation = NimbusModeler.MouseOperation.RotateAround)
                    isTranslating = (Me.MouseOperation = NimbusModeler.MouseOperation.Translate)
                    isScaling = (Me.MouseOperation = NimbusModeler.MouseOperation.Scale)

                    If isRotating Or isScaling Or isTranslating Then

                        Dim scaleFact As Vector3
                        Dim transFact As Vector3

                        transFact = NimbusScene.Billboard(NimbusScene.SelectedObject).Position

                        Dim _c = Matrix.Invert(NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView)
                        scaleFact = New Vector3(1, 1, 1) * MathAide.Distance(_c.Position, transFact) * 0.2
                        worldMatrix = Matrix.Multiply(Matrix.Scaling(scaleFact), Matrix.Translation(transFact))

                    End If
                ElseIf NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Light Then

                    'Render the currently chosen edit control for this object
                    isRotating = (Me.MouseOperation = NimbusModeler.MouseOperation.Rotate) Or (Me.MouseOperation = NimbusModeler.MouseOperation.RotateAround)
                    isTranslating = (Me.MouseOperation = NimbusModeler.MouseOperation.Translate)
                    isScaling = (Me.MouseOperation = NimbusModeler.MouseOperation.Scale)

                    If isRotating Or isScaling Or isTranslating Then

                        Dim scaleFact As Vector3
                        Dim transFact As Vector3

                        transFact = NimbusScene.Light(NimbusScene.SelectedObject).Position

                        Dim _c = Matrix.Invert(NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView)
                        scaleFact = New Vector3(1, 1, 1) * MathAide.Distance(_c.Position, transFact) * 0.2
                        worldMatrix = Matrix.Multiply(Matrix.Scaling(scaleFact), Matrix.Translation(transFact))

                    End If

                End If

            ' Sculpting: geometry is drawn twice (translucent grey, then a blue wireframe),
            ' terrain is drawn as a slightly enlarged wireframe, and bone-type selections show the
            ' weight point clouds. No gizmo flags are set in this mode.
            Case EditingMode.EditSculptGeometry
                '##############################
                'This section renders sculpting the geometry

                If (NimbusScene.SelectedObject > -1) Then
                    If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then

                        Dim geo As Geometry = NimbusScene.Geometry(NimbusScene.SelectedObject)

                        'Render the selected object
                        'Show render states
                        Me.RenderEditModeAssistant.ShadingMode = UIRender.Core.ShadingMode
                        ' The saves here cover exactly the states this branch writes back at its
                        ' end: shading, blending, cull, lighting, depth test, blend factors and
                        ' diffuse source.
                        Me.RenderEditModeAssistant.AlphaBlendEnable = NimbusScene.GlobalRenderState.AlphaBlendEnable

                        Me.RenderEditModeAssistant.Cull = UIRender.Core.CullMode

                        Me.RenderEditModeAssistant.LightsEnabled = NimbusScene.GlobalRenderState.Lighting
                        Me.RenderEditModeAssistant.ZEnabled = NimbusScene.GlobalRenderState.ZEnable

                        Me.RenderEditModeAssistant.SourceBlend = NimbusScene.GlobalRenderState.SourceBlend
                        Me.RenderEditModeAssistant.DestinationBlend = NimbusScene.GlobalRenderState.DestinationBlend
                        Me.RenderEditModeAssistant.DiffuseMaterialSource = NimbusScene.GlobalRenderState.DiffuseMaterialSource

                        geo = NimbusScene.Geometry(NimbusScene.SelectedObject)
                        UIRender.Core.World = geo.World
                        UIRender.Core.CullMode = Direct3D.Cull.CounterClockwise
                        UIRender.Core.ShadingMode = ShadingMode.WireFrame
                        UIRender.Core.Texture = Nothing
                        UIRender.Core.Material = Nothing

                        'Firstly render the geometry as some material
                        Dim MaterialPreview As BaseMaterial = New BaseMaterial(Drawing.Color.LightGray)
                        ' As in vertex editing, alpha 128 with SourceAlpha and InvSourceAlpha
                        ' blending makes the grey surface about half transparent.
                        MaterialPreview.DiffuseColor = Drawing.Color.FromArgb(128, MaterialPreview.DiffuseColor)
                        MaterialPreview.AmbientColor = Drawing.Color.FromArgb(128, MaterialPreview.DiffuseColor)
                        MaterialPreview.SetAsCoreMaterial()

                        'Set render states
                        UIRender.Core.ShadingMode = ShadingMode.Solid
                        NimbusScene.GlobalRenderState.AlphaBlendEnable = True
                        NimbusScene.GlobalRenderState.ColorVertex = False
                        NimbusScene.GlobalRenderState.Lighting = True

                        NimbusScene.GlobalRenderState.SourceBlend = Direct3D.Blend.SourceAlpha
                        NimbusScene.GlobalRenderState.DestinationBlend = Direct3D.Blend.InvSourceAlpha
                        NimbusScene.GlobalRenderState.DiffuseMaterialSource = Direct3D.ColorSource.Material

                        ' Every subset is drawn with the preview material installed above. A
                        ' SubsetCount of zero draws nothing.
                        For subset As Integer = 0 To geo.SubsetCount - 1
                            geo.Render(subset, False)
                        Next

                        'Render as a wire frame
                        MaterialPreview.DiffuseColor = Drawing.Color.Blue
                        MaterialPreview.AmbientColor = MaterialPreview.DiffuseColor
                        MaterialPreview.SetAsCoreMaterial()

                        ' Lighting is off so the wire lines keep a flat blue regardless of the
                        ' scene's lights.
                        NimbusScene.GlobalRenderState.Lighting = False
                        UIRender.Core.ShadingMode = ShadingMode.WireFrame
                        For subset As Integer = 0 To geo.SubsetCount - 1
                            geo.Render(subset, False)
                        Next

                        'Return render states
                        UIRender.Core.ShadingMode = Me.RenderEditModeAssistant.ShadingMode
                        NimbusScene.GlobalRenderState.AlphaBlendEnable = Me.RenderEditModeAssistant.AlphaBlendEnable
                        NimbusScene.GlobalRenderState.Lighting = Me.RenderEditModeAssistant.LightsEnabled
                        NimbusScene.GlobalRenderState.ZEnable = Me.RenderEditModeAssistant.ZEnabled
                        UIRender.Core.CullMode = Me.RenderEditModeAssistant.Cull
                        NimbusScene.GlobalRenderState.SourceBlend = Me.RenderEditModeAssistant.SourceBlend
                        NimbusScene.GlobalRenderState.DestinationBlend = Me.RenderEditModeAssistant.DestinationBlend
                        NimbusScene.GlobalRenderState.DiffuseMaterialSource = Me.RenderEditModeAssistant.DiffuseMaterialSource

                    ElseIf NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Terrain Then

                        'Show render states
                        Me.RenderEditModeAssistant.ShadingMode = UIRender.Core.ShadingMode
                        Me.RenderEditModeAssistant.AlphaBlendEnable = NimbusScene.GlobalRenderState.AlphaBlendEnable

                        Me.RenderEditModeAssistant.Cull = UIRender.Core.CullMode

                        Me.RenderEditModeAssistant.LightsEnabled = NimbusScene.GlobalRenderState.Lighting

                        ' Scaling by 1.01 before the terrain's world matrix enlarges it by 1%
                        ' about its local origin. A vertex at local (100,0,0) becomes (101,0,0),
                        ' which lifts the wireframe just off the solid terrain.
                        UIRender.Core.World = Matrix.Multiply(Matrix.Scaling(1.01, 1.01, 1.01), NimbusScene.Terrain(NimbusScene.SelectedObject).World)

                        NimbusScene.GlobalRenderState.AlphaBlendEnable = False
                        UIRender.Core.CullMode = Direct3D.Cull.CounterClockwise
                        UIRender.Core.ShadingMode = ShadingMode.WireFrame
                        UIRender.Core.Texture = Nothing
                        UIRender.Core.Material = Nothing
                        NimbusScene.GlobalRenderState.Lighting = False

                        NimbusScene.Terrain(NimbusScene.SelectedObject).RenderTerrainOnly()

                        'Return render states
                        UIRender.Core.ShadingMode = Me.RenderEditModeAssistant.ShadingMode
                        NimbusScene.GlobalRenderState.AlphaBlendEnable = Me.RenderEditModeAssistant.AlphaBlendEnable
                        NimbusScene.GlobalRenderState.Lighting = Me.RenderEditModeAssistant.LightsEnabled
                        UIRender.Core.CullMode = Me.RenderEditModeAssistant.Cull

                    ElseIf (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Bone) Or _
                           (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.MorphBone) Or _
                           (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Skinbone) Then

                        ' Bone-type selections show the same weight surface and point passes as
                        ' vertex editing, with the surface gated by the container at the same
                        ' index and the points gated by the weight mesh's Enabled flag.
                        If VertexWeightModifyMeches IsNot Nothing Then
                            'This block of code shows which verticies are selected and their range of motion
                            'Le us render the verticies so we can select them...
                            'Setup render states
                            UIRender.Core.World = Matrix.Identity
                            Me.RenderEditModeAssistant.AlphaBlendEnable = NimbusScene.GlobalRenderState.AlphaBlendEnable
                            Me.RenderEditModeAssistant.PointSize = NimbusScene.GlobalRenderState.PointSize
                            Me.RenderEditModeAssistant.LightsEnabled = NimbusScene.GlobalRenderState.Lighting
                            Me.RenderEditModeAssistant.EditAnimationWeightsMaterial.SetAsCoreMaterial()
                            Me.RenderEditModeAssistant.ColorVertex = NimbusScene.GlobalRenderState.ColorVertex

                            For Counter5 As Integer = 0 To Me.VertexWeightModifyMeches.Length - 1
                                If VertexWeightModifyMeches(Counter5).MeshRep IsNot Nothing Then
                                    If NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(Counter5).Enabled = True Then
                                        'Draw subsets to remove the texture of the mesh
                                        For subset As Integer = 0 To VertexWeightModifyMeches(Counter5).MeshRep.NumberAttributes - 1
                                            VertexWeightModifyMeches(Counter5).MeshRep.DrawSubset(subset)
                                        Next
                                    End If
                                End If
                            Next

                            'Setup Editing points
                            NimbusScene.GlobalRenderState.AlphaBlendEnable = False
                            NimbusScene.GlobalRenderState.ColorVertex = True
                            NimbusScene.GlobalRenderState.Lighting = False
                            NimbusScene.GlobalRenderState.PointSize = 3
                            UIRender.Core.CullMode = Direct3D.Cull.None

                            'Render the verticies that are to be edited on the screen
                            For Counter6 As Integer = 0 To Me.VertexWeightModifyMeches.Length - 1
                                If VertexWeightModifyMeches(Counter6).MeshPointRep IsNot Nothing Then
                                    If VertexWeightModifyMeches(Counter6).Enabled = True Then
                                        UIRender.Core.DrawPoints(VertexWeightModifyMeches(Counter6).MeshPointRep.VertexBuffer, _
                                                                VertexWeightModifyMeches(Counter6).MeshPointRep.NumberVertices, _
                                                                VertexWeightModifyMeches(Counter6).MeshPointRep.VertexFormat, _
                                    VertexWeightModifyMeches(Counter6).MeshPointRep.NumberBytesPerVertex)
                                    End If
                                End If
                            Next

                            'Return Render States
                            NimbusScene.GlobalRenderState.ColorVertex = Me.RenderEditModeAssistant.ColorVertex
                            NimbusScene.GlobalRenderState.Lighting = Me.RenderEditModeAssistant.LightsEnabled
                            NimbusScene.GlobalRenderState.PointSize = Me.RenderEditModeAssistant.PointSize
                            NimbusScene.GlobalRenderState.AlphaBlendEnable = Me.RenderEditModeAssistant.AlphaBlendEnable

                        End If
                    End If

                End If
            ' This mode draws no overlay. The flags stay False, so only the orientation indicator
            ' follows.
            Case EditingMode.EditSpecialAction

        End Select

        'Clear the zbuffer 
        NimbusScene.Core.Direct3DDevice.Clear(Direct3D.ClearFlags.ZBuffer, Drawing.Color.Empty, 1, 0)

        '##############################
        'Section 3 Render the Oridentation tool

        '#######################

        Me.RenderEditModeAssistant.AlphaBlendEnable = NimbusScene.GlobalRenderState.AlphaBlendEnable
        Me.RenderEditModeAssistant.LightsEnabled = NimbusScene.GlobalRenderState.Lighting
        Me.RenderEditModeAssistant.ColorVertex = NimbusScene.GlobalRenderState.ColorVertex

        NimbusScene.GlobalRenderState.AlphaBlendEnable = True

        Dim worldMat As Matrix
        worldMat = Matrix.Identity

        'Apply rotation
        Dim cameraInverse = Matrix.Invert(NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView)
        ' cameraInverse is the camera's world transform. Its rotation is cancelled here by the
        ' inverted quaternion before that transform is applied, so the indicator keeps the world's
        ' axis directions on screen. Scaling(1,1,1) is the identity.
        worldMat = Matrix.Multiply(worldMat, Matrix.Multiply(Matrix.Scaling(1.0, 1.0, 1.0), Matrix.RotationQuaternion(Quaternion.Invert(cameraInverse.QuaternionRotation))))

        'Apply temperary translation
        worldMat = Matrix.Multiply(worldMat, Matrix.Translation(New Vector3(0, 0, 40)))

        'Apply inverse camera matrix
        worldMat = Matrix.Multiply(worldMat, cameraInverse)

        'Render the ellipsoid wire frame
        UIRender.Core.World = worldMat

        NimbusScene.GlobalRenderState.ColorVertex = True
        NimbusScene.GlobalRenderState.Lighting = False
        ' The axis lines use their own vertex colours with lighting off. The indicator mesh drawn
        ' next is lit, with vertex colour switched off.
        UIRender.Core.DrawLinesFromArray(OrientationLine, Direct3D.PrimitiveType.LineList)

        NimbusScene.GlobalRenderState.ColorVertex = False
        NimbusScene.GlobalRenderState.Lighting = True

        ' Every subset of the indicator geometry is drawn with the same world matrix.
        For subset As Integer = 0 To Me.OrientationGeometry.SubsetCount - 1
            Me.OrientationGeometry.Render(subset, True)
        Next

        NimbusScene.GlobalRenderState.Lighting = Me.RenderEditModeAssistant.LightsEnabled
        NimbusScene.GlobalRenderState.AlphaBlendEnable = Me.RenderEditModeAssistant.AlphaBlendEnable
        NimbusScene.GlobalRenderState.ColorVertex = Me.RenderEditModeAssistant.ColorVertex

        ' All twelve gizmo meshes get worldMatrix on every frame, whether or not any of them is
        ' drawn. The value comes from this frame only when one of the flags is True.
        RotationXMesh.World = worldMatrix
        RotationYMesh.World = worldMatrix
        RotationZMesh.World = worldMatrix
        RotationXYZMesh.World = worldMatrix

        TranslateXMesh.World = worldMatrix
        TranslateYMesh.World = worldMatrix
        TranslateZMesh.World = worldMatrix
        TranslateXYZMesh.World = worldMatrix

        ScaleXMesh.World = worldMatrix
        ScaleYMesh.World = worldMatrix
        ScaleZMesh.World = worldMatrix
        ScaleXYZMesh.World = worldMatrix

        '#######################

        If isRotating Then

            ' The cull and shading modes are saved into the assistant again, because the branch
            ' states restored earlier may differ from what is current now.
            RenderEditModeAssistant.Cull = UIRender.Core.CullMode
            RenderEditModeAssistant.ShadingMode = UIRender.Core.ShadingMode
            ' The ambient colour is held in a local and put back after the draw, because the
            ' assistant has no field for it.
            Dim AmbStore As Drawing.Color = UIRender.Core.AmbientColor

            UIRender.Core.CullMode = Direct3D.Cull.CounterClockwise
            UIRender.Core.ShadingMode = ShadingMode.Solid

            ' WhiteSmoke ambient light keeps the gizmo bright whatever the scene's ambient colour
            ' is.
            UIRender.Core.AmbientColor = Drawing.Color.WhiteSmoke

            UIRender.Core.World = worldMatrix

            'Render the controls so we can detect them, when selecting
            RotationYMesh.Render(0, True)
            RotationZMesh.Render(0, True)
            RotationXMesh.Render(0, True)
            RotationXYZMesh.Render(0, True)

            'Return render states
            UIRender.Core.AmbientColor = AmbStore

            UIRender.Core.CullMode = Me.RenderEditModeAssistant.Cull
            UIRender.Core.ShadingMode = Me.RenderEditModeAssistant.ShadingMode

        End If

        '#####################

        If isTranslating Then
            ' The translation gizmo follows the same save, draw and restore pattern as the
            ' rotation gizmo.
            RenderEditModeAssistant.Cull = UIRender.Core.CullMode
            RenderEditModeAssistant.ShadingMode = UIRender.Core.ShadingMode

            Dim AmbStore As Drawing.Color = UIRender.Core.AmbientColor

            UIRender.Core.CullMode = Direct3D.Cull.CounterClockwise
            UIRender.Core.ShadingMode = ShadingMode.Solid

            UIRender.Core.AmbientColor = Drawing.Color.WhiteSmoke

            UIRender.Core.World = worldMatrix

            TranslateXMesh.Render(0, True)
            TranslateYMesh.Render(0, True)
            TranslateZMesh.Render(0, True)
            TranslateXYZMesh.Render(0, True)

            'Return render states
            UIRender.Core.AmbientColor = AmbStore

            UIRender.Core.CullMode = Me.RenderEditModeAssistant.Cull
            UIRender.Core.ShadingMode = Me.RenderEditModeAssistant.ShadingMode

        End If

        '#####################

        If isScaling Then

            ' The scaling gizmo follows the same save, draw and restore pattern, again drawing
            ' subset 0 of each of its four meshes.
            RenderEditModeAssistant.Cull = UIRender.Core.CullMode
            RenderEditModeAssistant.ShadingMode = UIRender.Core.ShadingMode

            Dim AmbStore As Drawing.Color = UIRender.Core.AmbientColor

            UIRender.Core.CullMode = Direct3D.Cull.CounterClockwise
            UIRender.Core.ShadingMode = ShadingMode.Solid

            UIRender.Core.AmbientColor = Drawing.Color.WhiteSmoke

            'Render the controls so we can detect them, when selecting
            UIRender.Core.World = worldMatrix

            ScaleXMesh.Render(0, True)
            ScaleYMesh.Render(0, True)
            ScaleZMesh.Render(0, True)
            ScaleXYZMesh.Render(0, True)

            'Return render states
            UIRender.Core.AmbientColor = AmbStore

            UIRender.Core.CullMode = Me.RenderEditModeAssistant.Cull
            UIRender.Core.ShadingMode = Me.RenderEditModeAssistant.ShadingMode

        End If

    End Sub

End Class
