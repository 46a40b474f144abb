' Builds the colored handle meshes of a transform gizmo and stores them in the form's mesh fields.
' It makes three torus rings and a sphere for rotation, three box-on-shaft handles and a center
' box for scaling, and three cone-on-shaft arrows and a center box for moving. One Torus, Box,
' Cylinder and cone description is reused across meshes, with mostly only Color changed between
' Create calls, so later shapes inherit earlier sizes. Each mesh goes through Create, then a
' rotation, scale or position, then Update, then TransformVertices with the new World, and finally
' Clean, Optimize and UpdateGeometry. Culling on the renderer core is off for the whole build and
' the saved mode is written back at the end.
Imports Nimbus
Imports Nimbus.UIRender
Imports Direct3D = Microsoft.DirectX.Direct3D
Imports CleanType = Microsoft.DirectX.Direct3D.CleanType

Partial Public Class MainForm
    Inherits Form

#Region " Translation Assistant Methods "

    ''' <summary>
    ''' Constructs meshes for use as transformation assistants
    ''' </summary>
    Private Sub BuildTranslationAssistant()

        'store the current cull mode
        Dim current_cull As Microsoft.DirectX.Direct3D.Cull = UIRender.Core.CullMode

        'temporarily turn off culling
        UIRender.Core.CullMode = Microsoft.DirectX.Direct3D.Cull.None

#Region " Generate Rotation Meshes "

        'setup new geometry
        RotationXMesh = New Geometry()
        RotationYMesh = New Geometry()
        RotationZMesh = New Geometry()
        RotationXYZMesh = New Geometry()

        ' Rotation Assistant
        Dim _torus As New Torus
        ' All three rings come from this one torus. The radii, ring count and side count are set
        ' once and only Color changes before each Create, so every ring starts with outer radius
        ' 0.5 and inner radius 0.015.
        With _torus

            '// Create the x-axis rotation circle.
            .Color = Color.Green
            .InnerRadius = 0.015F
            .OuterRadius = 0.5F
            .Rings = 40
            .Sides = 6
            RotationXMesh.Create(_torus)

            '// Create the y-axis rotation circle.
            .Color = Color.Yellow
            RotationYMesh.Create(_torus)

            '// Create the z-axis rotation circle.
            .Color = Color.Red
            RotationZMesh.Create(_torus)

            ' Smaller circles for rotations to allow axis preview
            ' and allow you to grab them easier with an IntersectionTest
            '// Scale the z-axis circle.
            RotationZMesh.Scale = New Vector3(0.9F, 0.9F, 0.9F)
            '// Scale the y-axis circle.
            RotationYMesh.Scale = New Vector3(0.8F, 0.8F, 0.8F)

            '// Update the circle meshes world matrix.
            RotationYMesh.Update()
            ' Update runs after Scale is set so the World handed to TransformVertices carries the
            ' factors. The Z ring's outer radius becomes 0.5 × 0.9 = 0.45 and the Y ring's becomes
            ' 0.5 × 0.8 = 0.4, while X keeps 0.5, so the rings do not sit on top of each other.
            RotationZMesh.Update()

            ' Build the rotation assistant
            ' Combine the circle meshes into a single mesh.
            RotationYMesh.TransformVertices(RotationYMesh.World, True)
            RotationZMesh.TransformVertices(RotationZMesh.World, True)

        End With

        ' Optimize/cleanup the x-axis rotation circle.
        '// Hide the other circles with the preview circle.
        RotationXMesh.RY = MathAide.DegreeToRadian(90.0F)
        ' The X ring turns a quarter about Y and the Y ring a quarter about X, while the Z ring
        ' keeps the torus's own orientation. The Y ring's 0.8 scale already went through
        ' TransformVertices before this turn.
        RotationYMesh.RX = MathAide.DegreeToRadian(90.0F)

        '// Update the first meshes world matrix.
        RotationXMesh.Update()
        RotationYMesh.Update()

        '// Build the rotation assistant
        RotationXMesh.TransformVertices(RotationXMesh.World, True)
        ' X and Y need this second pass because their rotations were set after the first one. Z
        ' has no rotation, and its scale was passed through earlier.
        RotationYMesh.TransformVertices(RotationYMesh.World, True)
        ' For each ring the order is Clean, then Optimize, then UpdateGeometry, so UpdateGeometry
        ' runs after both passes have changed the mesh.
        RotationXMesh.Clean(CleanType.BackFacing)
        RotationYMesh.Clean(CleanType.BackFacing)
        RotationZMesh.Clean(CleanType.BackFacing)
        RotationXMesh.Optimize(Direct3D.MeshFlags.OptimizeVertexCache)
        RotationYMesh.Optimize(Direct3D.MeshFlags.OptimizeVertexCache)
        RotationZMesh.Optimize(Direct3D.MeshFlags.OptimizeVertexCache)
        RotationXMesh.UpdateGeometry()
        RotationYMesh.UpdateGeometry()
        RotationZMesh.UpdateGeometry()
        ' The rings only turn off alpha blending. Unlike the scale and move handles below, their Z
        ' test and Z write flags are not touched.
        RotationXMesh.Material(0).RenderState.AlphaBlendEnable = False
        RotationYMesh.Material(0).RenderState.AlphaBlendEnable = False
        RotationZMesh.Material(0).RenderState.AlphaBlendEnable = False
        ' Every handle mesh in this method gets this flag switched on after its material's render
        ' state has been edited.
        RotationXMesh.Material(0).UseMaterialRenderState = True
        RotationYMesh.Material(0).UseMaterialRenderState = True
        RotationZMesh.Material(0).UseMaterialRenderState = True
        ' Z is assigned after the last TransformVertices call for the rings, so it does not go
        ' through those vertex passes.
        RotationXMesh.Z = 1.0F
        RotationYMesh.Z = 1.0F
        RotationZMesh.Z = 1.0F

        ' Optimize/cleanup the XYZ Rotation.
        Dim _sphere As New Sphere()
        ' The center rotation handle is a sphere of radius 0.1, a fifth of the outer ring radius.
        With _sphere
            .Color = Color.SteelBlue
            .Slices = 10
            .Stacks = 10
            .Radius = 0.1F
        End With
        RotationXYZMesh.Create(_sphere)
        ' No Update or transform property precedes this call, so it uses whatever World the new
        ' sphere already holds.
        RotationXYZMesh.TransformVertices(RotationXYZMesh.World, True)
        RotationXYZMesh.Clean(CleanType.BackFacing)
        RotationXYZMesh.Optimize(Direct3D.MeshFlags.OptimizeVertexCache)
        RotationXYZMesh.UpdateGeometry()
        RotationXYZMesh.Material(0).RenderState.AlphaBlendEnable = False
        RotationXYZMesh.Material(0).UseMaterialRenderState = True

#End Region '// Generate Rotation Meshes

#Region " Generate Scale Meshes "

        ' Create temporary parts for the scale assistent
        ' Scale assistant (scale aswell as over all scale)
        Dim _box As New Box()

        ' Create the scaling meshes.
        Dim _cylinder As New Cylinder()
        ' temp2 holds each shaft in turn. It is created from the cylinder, transformed and joined
        ' onto a box, then disposed and set to Nothing before the next axis reuses the variable.
        Dim temp2 As New Geometry
        ' These cylinder settings stay in force for the rest of the method, so the move arrows
        ' below get the same 0.5-long, 0.01-radius shaft with only its color changed.
        With _cylinder
            .Open = False
            .Radius1 = 0.01F
            .Radius2 = 0.01F
            .Slices = 10
            .Stacks = 5
            .Length = 0.5F

            .Color = Color.Green

            ' The box is a 0.1 cube that is reused for all four scale handles, with only Color
            ' changed each time.
            _box.Color = Color.Green
            _box.Depth = 0.1F
            _box.Height = 0.1F
            _box.Width = 0.1F
            _box.Subdivisions = 1
            _box.TextureTile = 1

            ' Build ScaleX
            temp2.Create(_cylinder)

            ScaleXMesh = New Geometry()
            ScaleXMesh.Create(_box)
            ' Each axis box is moved 0.3 along its axis and passed through TransformVertices
            ' before the shaft is joined. The shaft is placed nearer the center, at 0.13.
            ScaleXMesh.Position = New Vector3(0.3F, 0.0F, 0.0F)
            ScaleXMesh.Update()
            ScaleXMesh.TransformVertices(ScaleXMesh.World, True)

            ' Scale handles turn off the Z test and Z writes as well as alpha blending. The shaft
            ' gets the same three flags so both parts of the joined mesh agree.
            ScaleXMesh.Material(0).RenderState.ZWriteEnable = False
            ScaleXMesh.Material(0).RenderState.ZEnable = False
            ScaleXMesh.Material(0).RenderState.AlphaBlendEnable = False

            ' The shaft is turned and transformed first, then scaled and moved and transformed
            ' again. The quarter turn is therefore applied to the full 0.5 length, and the halving
            ' to 0.25 happens in the second pass.
            temp2.RY = MathAide.DegreeToRadian(90.0F)
            temp2.Update()
            temp2.TransformVertices(temp2.World, True)
            temp2.Scale = New Vector3(0.5F, 0.5F, 0.5F)
            temp2.Position = New Vector3(0.13F, 0.0F, 0.0F)
            temp2.Update()
            temp2.TransformVertices(temp2.World, True)
            temp2.Material(0).RenderState.ZWriteEnable = False
            temp2.Material(0).RenderState.ZEnable = False
            temp2.Material(0).RenderState.AlphaBlendEnable = False
            ' Box and shaft were given the same color and the same three render-state flags. This
            ' keeps material 0 a match for both parts once the other entry is removed.
            ScaleXMesh.Join(temp2)

            ' remove the materials
            ScaleXMesh.RemoveMaterial(1, 0)

            temp2.Dispose()
            temp2 = Nothing

            ' Build ScaleY
            .Color = Color.Yellow
            temp2 = New Geometry()
            temp2.Create(_cylinder)
            _box.Color = Color.Yellow
            ScaleYMesh = New Geometry()
            ScaleYMesh.Create(_box)
            ScaleYMesh.Position = New Vector3(0.0F, 0.3F, 0.0F)
            ScaleYMesh.Update()
            ScaleYMesh.TransformVertices(ScaleYMesh.World, True)

            ScaleYMesh.Material(0).RenderState.ZWriteEnable = False
            ScaleYMesh.Material(0).RenderState.ZEnable = False
            ScaleYMesh.Material(0).RenderState.AlphaBlendEnable = False

            ' The Y shaft turns -90 degrees about X, whereas the X shaft turned 90 degrees about
            ' Y. It then sits 0.13 up the Y axis.
            temp2.RX = MathAide.DegreeToRadian(-90.0F)
            temp2.Update()
            temp2.TransformVertices(temp2.World, True)
            temp2.Scale = New Vector3(0.5F, 0.5F, 0.5F)
            temp2.Position = New Vector3(0.0F, 0.13F, 0.0F)
            temp2.Update()
            temp2.TransformVertices(temp2.World, True)
            temp2.Material(0).RenderState.ZWriteEnable = False
            temp2.Material(0).RenderState.ZEnable = False
            temp2.Material(0).RenderState.AlphaBlendEnable = False
            ScaleYMesh.Join(temp2)

            ' remove the materials
            ScaleYMesh.RemoveMaterial(1, 0)

            temp2.Dispose()
            temp2 = Nothing

            ' Build ScaleZ
            .Color = Color.Red
            temp2 = New Geometry()
            temp2.Create(_cylinder)
            _box.Color = Color.Red
            ScaleZMesh = New Geometry()
            ScaleZMesh.Create(_box)
            ScaleZMesh.Position = New Vector3(0.0F, 0.0F, 0.3F)
            ScaleZMesh.Update()
            ScaleZMesh.TransformVertices(ScaleZMesh.World, True)

            ScaleZMesh.Material(0).RenderState.ZWriteEnable = False
            ScaleZMesh.Material(0).RenderState.ZEnable = False
            ScaleZMesh.Material(0).RenderState.AlphaBlendEnable = False

            ' The Z shaft takes no rotation because the cylinder's own orientation serves the Z
            ' axis. Only the 0.5 scale and the 0.13 offset are applied.
            temp2.Scale = New Vector3(0.5F, 0.5F, 0.5F)
            temp2.Position = New Vector3(0.0F, 0.0F, 0.13F)
            temp2.Update()
            temp2.TransformVertices(temp2.World, True)
            temp2.Material(0).RenderState.ZWriteEnable = False
            temp2.Material(0).RenderState.ZEnable = False
            temp2.Material(0).RenderState.AlphaBlendEnable = False
            ScaleZMesh.Join(temp2)

            ' remove the materials
            ScaleZMesh.RemoveMaterial(1, 0)

            temp2.Dispose()
            temp2 = Nothing

            ' Center in object optimize it and bypass renderstates etc
            ScaleXMesh.Clean(CleanType.BackFacing)
            ScaleYMesh.Clean(CleanType.BackFacing)
            ScaleZMesh.Clean(CleanType.BackFacing)
            ScaleXMesh.Optimize(Direct3D.MeshFlags.OptimizeVertexCache)
            ScaleYMesh.Optimize(Direct3D.MeshFlags.OptimizeVertexCache)
            ScaleZMesh.Optimize(Direct3D.MeshFlags.OptimizeVertexCache)
            ScaleXMesh.UpdateGeometry()
            ScaleYMesh.UpdateGeometry()
            ScaleZMesh.UpdateGeometry()
            ScaleXMesh.Material(0).UseMaterialRenderState = True
            ScaleYMesh.Material(0).UseMaterialRenderState = True
            ScaleZMesh.Material(0).UseMaterialRenderState = True

            ' Create the over all scale mesh.
            _box.Color = Color.SteelBlue
            ' The overall scale box is the same cube in steel blue, with no shaft and no position
            ' or TransformVertices step.
            ScaleXYZMesh = New Geometry()
            ScaleXYZMesh.Create(_box)
            ScaleXYZMesh.Clean(CleanType.BackFacing)
            ScaleXYZMesh.Optimize(Direct3D.MeshFlags.OptimizeVertexCache)
            ScaleXYZMesh.UpdateGeometry()
            ' It gets the same three flags as the axis handles. The center move handle is cloned
            ' from this mesh further down.
            ScaleXYZMesh.Material(0).RenderState.ZWriteEnable = False
            ScaleXYZMesh.Material(0).RenderState.ZEnable = False
            ScaleXYZMesh.Material(0).RenderState.AlphaBlendEnable = False
            ScaleXYZMesh.Material(0).UseMaterialRenderState = True
        End With

#End Region '// Generate Scale Meshes


#Region " Generate Translation Meshes "

        '// Translation Assistant
        Dim _cone As New Cylinder
        ' Radius2 of 0 closes one end of the cylinder to a point, forming the arrow head. Its 0.05
        ' base and 0.2 length are halved below to 0.025 and 0.1.
        With _cone
            .Open = False
            .Radius1 = 0.05F
            .Radius2 = 0.0F
            .Slices = 10
            .Stacks = 5
            .Color = Color.Green
            .Length = 0.2F
        End With

        ' Create X-Axis Translate.
        _cylinder.Color = Color.Green
        ' _cylinder is still the shaft used for the scale handles, so each move arrow's shaft
        ' matches its scale handle's shaft.
        temp2 = New Geometry()
        temp2.Create(_cylinder)
        TranslateXMesh = New Geometry()
        TranslateXMesh.Create(_cone)
        TranslateXMesh.RY = MathAide.DegreeToRadian(90.0F)
        TranslateXMesh.Update()
        TranslateXMesh.TransformVertices(TranslateXMesh.World, True)
        TranslateXMesh.Scale = New Vector3(0.5F, 0.5F, 0.5F)
        ' The arrow head at 0.5 and its shaft at 0.4 sit farther out along the axis than the scale
        ' box at 0.3.
        TranslateXMesh.Position = New Vector3(0.5F, 0.0F, 0.0F)
        TranslateXMesh.Update()
        TranslateXMesh.TransformVertices(TranslateXMesh.World, True)
        temp2.RY = MathAide.DegreeToRadian(90.0F)
        temp2.Update()
        temp2.TransformVertices(temp2.World, True)
        temp2.Scale = New Vector3(0.5F, 0.5F, 0.5F)
        temp2.Position = New Vector3(0.4F, 0.0F, 0.0F)
        temp2.Update()
        temp2.TransformVertices(temp2.World, True)

        TranslateXMesh.Material(0).RenderState.ZWriteEnable = False
        TranslateXMesh.Material(0).RenderState.ZEnable = False
        TranslateXMesh.Material(0).RenderState.AlphaBlendEnable = False
        ' Only the move handles call ApplyStage after editing their render states.
        TranslateXMesh.Material(0).RenderState.ApplyStage()
        temp2.Material(0).RenderState.ZWriteEnable = False
        temp2.Material(0).RenderState.ZEnable = False
        temp2.Material(0).RenderState.AlphaBlendEnable = False
        temp2.Material(0).RenderState.ApplyStage()

        TranslateXMesh.Join(temp2, False, True)

        ' remove the materials
        TranslateXMesh.RemoveMaterial(1, 0)

        temp2.Dispose()
        temp2 = Nothing

        ' Create Y-Axis Translate.
        _cone.Color = Color.Yellow
        _cylinder.Color = Color.Yellow
        temp2 = New Geometry()
        temp2.Create(_cylinder)
        TranslateYMesh = New Geometry()
        TranslateYMesh.Create(_cone)
        ' Both the cone and the shaft of the Y arrow turn -90 degrees about X, the same turn used
        ' for the Y scale shaft.
        TranslateYMesh.RX = MathAide.DegreeToRadian(-90.0F)
        TranslateYMesh.Update()
        TranslateYMesh.TransformVertices(TranslateYMesh.World, True)
        TranslateYMesh.Scale = New Vector3(0.5F, 0.5F, 0.5F)
        TranslateYMesh.Position = New Vector3(0.0F, 0.5F, 0.0F)
        TranslateYMesh.Update()
        TranslateYMesh.TransformVertices(TranslateYMesh.World, True)

        TranslateYMesh.Material(0).RenderState.ZWriteEnable = False
        TranslateYMesh.Material(0).RenderState.ZEnable = False
        TranslateYMesh.Material(0).RenderState.AlphaBlendEnable = False
        TranslateYMesh.Material(0).RenderState.ApplyStage()

        temp2.RX = MathAide.DegreeToRadian(-90.0F)
        temp2.Update()
        temp2.TransformVertices(temp2.World, True)
        temp2.Scale = New Vector3(0.5F, 0.5F, 0.5F)
        temp2.Position = New Vector3(0.0F, 0.4F, 0.0F)
        temp2.Update()
        temp2.TransformVertices(temp2.World, True)
        temp2.Material(0).RenderState.ZWriteEnable = False
        temp2.Material(0).RenderState.ZEnable = False
        temp2.Material(0).RenderState.AlphaBlendEnable = False
        temp2.Material(0).RenderState.ApplyStage()
        TranslateYMesh.Join(temp2)

        ' remove the materials
        TranslateYMesh.RemoveMaterial(1, 0)

        temp2.Dispose()
        temp2 = Nothing

        ' Create Z-Axis Translate.
        _cone.Color = Color.Red
        _cylinder.Color = Color.Red
        TranslateZMesh = New Geometry()
        ' The Z arrow needs no rotation, so the cone and shaft each take only a 0.5 scale and a Z
        ' position of 0.5 and 0.4.
        TranslateZMesh.Create(_cone)
        temp2 = New Geometry()
        temp2.Create(_cylinder)
        TranslateZMesh.Scale = New Vector3(0.5F, 0.5F, 0.5F)
        TranslateZMesh.Position = New Vector3(0.0F, 0.0F, 0.5F)
        TranslateZMesh.Update()
        TranslateZMesh.TransformVertices(TranslateZMesh.World, True)

        TranslateZMesh.Material(0).RenderState.ZWriteEnable = False
        TranslateZMesh.Material(0).RenderState.ZEnable = False
        TranslateZMesh.Material(0).RenderState.AlphaBlendEnable = False
        TranslateZMesh.Material(0).RenderState.ApplyStage()

        temp2.Scale = New Vector3(0.5F, 0.5F, 0.5F)
        temp2.Position = New Vector3(0.0F, 0.0F, 0.4F)
        temp2.Update()
        temp2.TransformVertices(temp2.World, True)
        temp2.Material(0).RenderState.ZWriteEnable = False
        temp2.Material(0).RenderState.ZEnable = False
        temp2.Material(0).RenderState.AlphaBlendEnable = False
        temp2.Material(0).RenderState.ApplyStage()
        TranslateZMesh.Join(temp2)

        ' remove the materials
        TranslateZMesh.RemoveMaterial(1, 0)

        temp2.Dispose()
        temp2 = Nothing

        ' Optimize and cleanup all of the meshes.
        TranslateXMesh.Clean(CleanType.BackFacing)
        ' The move arrows switch on UseMaterialRenderState before UpdateGeometry, whereas the
        ' rings and scale handles do it afterward.
        TranslateYMesh.Clean(CleanType.BackFacing)
        TranslateZMesh.Clean(CleanType.BackFacing)
        TranslateXMesh.Optimize(Direct3D.MeshFlags.OptimizeVertexCache)
        TranslateYMesh.Optimize(Direct3D.MeshFlags.OptimizeVertexCache)
        TranslateZMesh.Optimize(Direct3D.MeshFlags.OptimizeVertexCache)
        TranslateXMesh.Material(0).UseMaterialRenderState = True
        TranslateYMesh.Material(0).UseMaterialRenderState = True
        TranslateZMesh.Material(0).UseMaterialRenderState = True
        TranslateXMesh.UpdateGeometry()
        TranslateYMesh.UpdateGeometry()
        ' After this call the center move handle is cloned from the steel-blue scale box, and the
        ' cull mode saved at the start is restored.
        TranslateZMesh.UpdateGeometry()

        ' Create the center translate assistant.
        TranslateXYZMesh = ScaleXYZMesh.Clone()

#End Region '// Generate Translate Meshes

        'reset to the original cull mode 
        UIRender.Core.CullMode = current_cull

    End Sub

#End Region '// Translation Assistant Methods

End Class
