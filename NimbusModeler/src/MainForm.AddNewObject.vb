' Places a new scene object at a clicked point according to the current CreationType, choosing
' exactly one branch per call. Each 3D branch builds a shape definition from its creation control
' and the shared ColorPicker, turns it into a Nimbus object, may attach a texture, adds it to
' Globals.NimbusScene with SelectedObjectTree, records an undo entry that points at the object's
' index and sets Modified. Sprites, particle effects and billboards follow the same
' add-then-record path with their own setup and texture prompts. Bones instead read and rewrite
' selectedBoneName and the scene selection, so that consecutive clicks grow a chain of bones.
' After the branch, the editor leaves creation mode for every type except Sky, Terrain and Bone,
' and CorePaint redraws the view.
#Region "Namespaces"
Imports Nimbus
Imports System
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Color
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

#End Region

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' X and Y are the click point in control coordinates. The 3D types pass them through
    ''' SetObjectPosition to get a scene position, while the two sprite types copy them straight
    ''' into the sprite's X and Y. A CreationType with no branch here, such as Sky or Terrain, adds
    ''' nothing but still reaches the edit-mode check and the repaint at the end.
    ''' </summary>
    Public Sub AddNewObject(ByVal X As Integer, ByVal Y As Integer)
        If CreationType = NimbusModeler.CreationType.Triangle Then

            'We first create the shape definition (this containes the geometry needed to create one final shape)
            Dim ShapeDefinition As Polygon
            ' A triangle is the generic Polygon definition with its side count fixed at three;
            ' only the length comes from the triangle control.
            ShapeDefinition.Sides = 3
            ' Length is read from the size control at click time, so changing that control
            ' afterwards does not alter a triangle that already exists.
            ShapeDefinition.Length = CreateTriangleControl.TriangleSize.Value
            ShapeDefinition.Color = ColorPicker.Color

            'We now create the geoemtry
            Dim NewGeometry As New Nimbus.Geometry
            ' Create builds the vertices from the definition, and ComputeNormals runs only after
            ' that because normals are derived from the vertices Create produced.
            NewGeometry.Create(ShapeDefinition)
            NewGeometry.ComputeNormals(True)
            ' The position is set here, before any texture work, so the object keeps its placement
            ' even when the texture step below fails.
            NewGeometry.Position = SetObjectPosition(X, Y)
            Try
                'If a texture has been specified for the shape, we will create that texture
                If CreateTriangleControl.TextureToLoad <> "" Then
                    ' Only material 0 receives the texture. Pool.Managed is the Direct3D pool in
                    ' which the runtime keeps its own copy of the resource and restores it after
                    ' device loss, and Format.Unknown lets the format come from the loaded file.
                    NewGeometry.Material(0).Texture = Nimbus.Texture.CreateNewTexture(CreateTriangleControl.TextureToLoad, 0, 0, 0, 0, Pool.Managed, Format.Unknown, 3, "Unknamed")
                    ' Create is called only when the returned texture reports that it is not yet
                    ' created, so a texture that CreateNewTexture already built is not created a
                    ' second time.
                    If NewGeometry.Material(0).Texture.Created = False Then NewGeometry.Material(0).Texture.Create()
                End If

            Catch ex As Exception
                ' The exception is swallowed after the message, so execution continues: the
                ' geometry is still rotated, added and recorded, just without a texture.
                UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
            End Try

            'We create the geometry and set its direction
            NewGeometry.RY = MathAide.DegreeToRadian(180)
            ' The turn set on RY is DegreeToRadian(180), which is pi, about 3.1416 radians. The
            ' steps run in a fixed order: rotation, Update, TransformVertices with World and True,
            ' then UpdateGeometry. This writes the half turn into the vertex data. Only the
            ' triangle, polygon and circle branches do this; the plane, box, cone, cylinder,
            ' torus, sphere and text branches skip it.
            NewGeometry.Update()
            NewGeometry.TransformVertices(NewGeometry.World, True)
            NewGeometry.UpdateGeometry()

            'We set that each material by default uses the misterial render state
            For i As Integer = 0 To NewGeometry.NumberOfMaterials - 1
                ' The loop runs from 0 to NumberOfMaterials - 1, so a geometry that reports zero
                ' materials skips it entirely and leaves its materials untouched.
                NewGeometry.Material(i).UseMaterialRenderState = True
            Next

            'We add the geometry to the scene
            Globals.NimbusScene.AddGeometry(NewGeometry, SelectedObjectTree)

            'We record the change
            RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.GeometryCount - 1, Nimbus.NimbusScene.ObjectType.Geometry, -1, "", -1, "Add Object")
            ' The undo entry just above points at GeometryCount - 1, which the code treats as the
            ' index of the geometry it just added. With three geometries already present, the new
            ' one is index 3, the count becomes 4, and 4 - 1 gives 3.
            Modified = True

        ElseIf CreationType = NimbusModeler.CreationType.Plane Then

            'We first create the shape definition (this containes the geometry needed to create one final shape)
            Dim ShapeDefinition As Quad
            ' The whole Quad is copied from the plane control, so its size and layout come from
            ' there. The color is assigned after the copy, which means the shared ColorPicker
            ' always overrides whatever color the control held.
            ShapeDefinition = CreatePlaneControl.Plane
            ShapeDefinition.Color = ColorPicker.Color

            'We now create the geoemtry
            Dim NewGeometry As New Nimbus.Geometry
            ' Unlike the triangle, polygon and circle branches, the plane is never rotated and its
            ' vertices are never transformed after creation.
            NewGeometry.Create(ShapeDefinition)
            NewGeometry.ComputeNormals(True)
            NewGeometry.Position = SetObjectPosition(X, Y)
            Try
                'If a texture has been specified for the shape, we will create that texture
                If CreatePlaneControl.TextureToLoad <> "" Then
                    ' This is the same texture loading as the triangle, but the path comes from
                    ' the plane control; an empty path skips loading entirely.
                    NewGeometry.Material(0).Texture = Nimbus.Texture.CreateNewTexture(CreatePlaneControl.TextureToLoad, 0, 0, 0, 0, Pool.Managed, Format.Unknown, 3, "Unknamed")
                    If NewGeometry.Material(0).Texture.Created = False Then NewGeometry.Material(0).Texture.Create()
                End If

            Catch ex As Exception
                UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
            End Try

            'We set that each material by default uses the misterial render state
            For i As Integer = 0 To NewGeometry.NumberOfMaterials - 1
                ' Plane materials get only the render-state flag; no wrap mode is set here, unlike
                ' the round shapes further down.
                NewGeometry.Material(i).UseMaterialRenderState = True
            Next

            'We add the geometry to the scene
            Globals.NimbusScene.AddGeometry(NewGeometry, SelectedObjectTree)

            'We record the change
            RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.GeometryCount - 1, Nimbus.NimbusScene.ObjectType.Geometry, -1, "", -1, "Add Object")
            Modified = True

        ElseIf CreationType = NimbusModeler.CreationType.Polygon Then


            'We first create the shape definition (this containes the geometry needed to create one final shape)
            Dim ShapeDefinition As Polygon
            ' The side count and length both come from the polygon control's definition. Only the
            ' color is replaced from the picker before Create.
            ShapeDefinition = CreatePolygonControl.Polygon
            ShapeDefinition.Color = ColorPicker.Color

            'We now create the geoemtry
            Dim NewGeometry As New Nimbus.Geometry
            ' The geometry is created and its normals computed before the position and texture are
            ' applied, the same order used in the triangle branch.
            NewGeometry.Create(ShapeDefinition)
            NewGeometry.ComputeNormals(True)
            NewGeometry.Position = SetObjectPosition(X, Y)
            Try
                'If a texture has been specified for the shape, we will create that texture
                If CreatePolygonControl.TextureToLoad <> "" Then
                    NewGeometry.Material(0).Texture = Nimbus.Texture.CreateNewTexture(CreatePolygonControl.TextureToLoad, 0, 0, 0, 0, Pool.Managed, Format.Unknown, 3, "Unknamed")
                    If NewGeometry.Material(0).Texture.Created = False Then NewGeometry.Material(0).Texture.Create()
                End If

            Catch ex As Exception
                ' A texture failure shows this message but does not stop the polygon from being
                ' rotated, added to the scene and recorded.
                UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
            End Try

            'We set that each material by default uses the misterial render state
            For i As Integer = 0 To NewGeometry.NumberOfMaterials - 1
                NewGeometry.Material(i).UseMaterialRenderState = True
            Next

            'We create the geometry and set its direction
            NewGeometry.RY = MathAide.DegreeToRadian(180)
            ' Here the half turn is applied after the material loop rather than before it as in
            ' the triangle branch. The loop only touches material flags, so the vertex transform
            ' gives the same result either way.
            NewGeometry.Update()
            NewGeometry.TransformVertices(NewGeometry.World, True)
            NewGeometry.UpdateGeometry()

            'We add the geometry to the scene
            Globals.NimbusScene.AddGeometry(NewGeometry, SelectedObjectTree)

            'We record the change
            RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.GeometryCount - 1, Nimbus.NimbusScene.ObjectType.Geometry, -1, "", -1, "Add Object")
            Modified = True

        ElseIf CreationType = NimbusModeler.CreationType.Circle Then

            'We first create the shape definition (this containes the geometry needed to create one final shape)
            Dim ShapeDefinition As Polygon
            ' The circle has no definition of its own on the control. It is built as a Polygon
            ' whose color, radius-like Length and side count are all filled in here.
            ShapeDefinition.Color = ColorPicker.Color
            ' Length comes from the CircleSize control value, in the same way the triangle branch
            ' reads TriangleSize.
            ShapeDefinition.Length = CreateCircleControl.CircleSize.Value
            ' With 50 sides, each edge spans 360 / 50 = 7.2 degrees. A larger count gives a
            ' smoother outline but more vertices.
            ShapeDefinition.Sides = 50 'For a circle, the number of sides equals the quality of the circle

            'We now create the geoemtry
            Dim NewGeometry As New Nimbus.Geometry
            NewGeometry.Create(ShapeDefinition)
            NewGeometry.ComputeNormals(True)
            ' The position comes from the click through SetObjectPosition, as in every other 3D
            ' branch.
            NewGeometry.Position = SetObjectPosition(X, Y)
            Try
                'If a texture has been specified for the shape, we will create that texture
                If CreateCircleControl.TextureToLoad <> "" Then
                    NewGeometry.Material(0).Texture = Nimbus.Texture.CreateNewTexture(CreateCircleControl.TextureToLoad, 0, 0, 0, 0, Pool.Managed, Format.Unknown, 3, "Unknamed")
                    If NewGeometry.Material(0).Texture.Created = False Then NewGeometry.Material(0).Texture.Create()
                End If

            Catch ex As Exception
                UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
            End Try

            'We set that each material by default uses the misterial render state
            For i As Integer = 0 To NewGeometry.NumberOfMaterials - 1
                NewGeometry.Material(i).UseMaterialRenderState = True
            Next

            'We create the geometry and set its direction
            NewGeometry.RY = MathAide.DegreeToRadian(180)
            NewGeometry.Update()
            NewGeometry.TransformVertices(NewGeometry.World, True)
            ' The circle receives the same half turn, written into its vertices, as the triangle
            ' and the polygon.
            NewGeometry.UpdateGeometry()

            'We add the geometry to the scene
            Globals.NimbusScene.AddGeometry(NewGeometry, SelectedObjectTree)

            'We record the change
            RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.GeometryCount - 1, Nimbus.NimbusScene.ObjectType.Geometry, -1, "", -1, "Add Object")
            Modified = True

        ElseIf CreationType = NimbusModeler.CreationType.Box Then

            'We first create the shape definition (this containes the geometry needed to create one final shape)
            Dim ShapeDefinition As Nimbus.Box
            ' The Box definition is copied whole from the box control, then the picker color is
            ' applied over it.
            ShapeDefinition = CreateBoxControl.Box
            ShapeDefinition.Color = ColorPicker.Color

            'We now create the geoemtry
            Dim NewGeometry As New Nimbus.Geometry
            ' The box is neither rotated nor transformed after creation, so its vertices stay as
            ' Create produced them.
            NewGeometry.Create(ShapeDefinition)
            NewGeometry.ComputeNormals(True)
            NewGeometry.Position = SetObjectPosition(X, Y)
            Try
                'If a texture has been specified for the shape, we will create that texture
                If CreateBoxControl.TextureToLoad <> "" Then
                    NewGeometry.Material(0).Texture = Nimbus.Texture.CreateNewTexture(CreateBoxControl.TextureToLoad, 0, 0, 0, 0, Pool.Managed, Format.Unknown, 3, "Unknamed")
                    If NewGeometry.Material(0).Texture.Created = False Then NewGeometry.Material(0).Texture.Create()
                End If

            Catch ex As Exception
                ' After this message the untextured box is still added to the scene and recorded.
                UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
            End Try

            'We set that each material by default uses the misterial render state
            For i As Integer = 0 To NewGeometry.NumberOfMaterials - 1
                NewGeometry.Material(i).UseMaterialRenderState = True
            Next

            'We add the geometry to the scene
            Globals.NimbusScene.AddGeometry(NewGeometry, SelectedObjectTree)

            'We record the change
            RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.GeometryCount - 1, Nimbus.NimbusScene.ObjectType.Geometry, -1, "", -1, "Add Object")
            Modified = True


        ElseIf CreationType = NimbusModeler.CreationType.Cone Then

            'We first create the shape definition (this containes the geometry needed to create one final shape)
            Dim ShapeDefinition As Nimbus.Cylinder
            ' The cone is built from a Nimbus.Cylinder definition taken from the cone control's
            ' Cone property, so both cone and cylinder go through the same definition type.
            ShapeDefinition = CreateConeControl.Cone
            ShapeDefinition.Color = ColorPicker.Color

            'We now create the geoemtry
            Dim NewGeometry As New Nimbus.Geometry
            ' Create builds the cone from that Cylinder definition, and ComputeNormals then
            ' derives normals from the new vertices.
            NewGeometry.Create(ShapeDefinition)
            NewGeometry.ComputeNormals(True)
            NewGeometry.Position = SetObjectPosition(X, Y)
            Try
                'If a texture has been specified for the shape, we will create that texture
                If CreateConeControl.TextureToLoad <> "" Then
                    NewGeometry.Material(0).Texture = Nimbus.Texture.CreateNewTexture(CreateConeControl.TextureToLoad, 0, 0, 0, 0, Pool.Managed, Format.Unknown, 3, "Unknamed")
                    If NewGeometry.Material(0).Texture.Created = False Then NewGeometry.Material(0).Texture.Create()
                End If

            Catch ex As Exception
                UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
            End Try

            'We set that each material by default uses the misterial render state
            For i As Integer = 0 To NewGeometry.NumberOfMaterials - 1
                NewGeometry.Material(i).UseMaterialRenderState = True
                ' Wrap0 set to U enables Direct3D texture wrapping on the U coordinate.
                ' Interpolation across the seam where U jumps between 1 and 0 then takes the short
                ' way round instead of stretching the whole texture back across one face. The same
                ' setting is used for cylinder, torus and sphere.
                NewGeometry.Material(i).RenderState.Wrap0 = Nimbus.WrapCoordinates.U
            Next

            'We add the geometry to the scene
            Globals.NimbusScene.AddGeometry(NewGeometry, SelectedObjectTree)

            'We record the change
            RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.GeometryCount - 1, Nimbus.NimbusScene.ObjectType.Geometry, -1, "", -1, "Add Object")
            Modified = True


        ElseIf CreationType = NimbusModeler.CreationType.Cylinder1 Then

            'We first create the shape definition (this containes the geometry needed to create one final shape)
            Dim ShapeDefinition As Cylinder
            ' Cylinder is referenced here without the Nimbus prefix. It is the same definition
            ' type the cone branch uses, filled in by the cylinder control.
            ShapeDefinition = CreateCylinderControl.Cylinder
            ShapeDefinition.Color = ColorPicker.Color

            'We now create the geoemtry
            Dim NewGeometry As New Nimbus.Geometry
            NewGeometry.Create(ShapeDefinition)
            NewGeometry.ComputeNormals(True)
            NewGeometry.Position = SetObjectPosition(X, Y)
            Try
                'If a texture has been specified for the shape, we will create that texture
                If CreateCylinderControl.TextureToLoad <> "" Then
                    ' The cylinder texture path is read from the cylinder control; any failure
                    ' while loading it falls to the catch below.
                    NewGeometry.Material(0).Texture = Nimbus.Texture.CreateNewTexture(CreateCylinderControl.TextureToLoad, 0, 0, 0, 0, Pool.Managed, Format.Unknown, 3, "Unknamed")
                    If NewGeometry.Material(0).Texture.Created = False Then NewGeometry.Material(0).Texture.Create()
                End If

            Catch ex As Exception
                UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
            End Try

            'We set that each material by default uses the misterial render state
            For i As Integer = 0 To NewGeometry.NumberOfMaterials - 1
                NewGeometry.Material(i).UseMaterialRenderState = True
                ' As with the cone, every material of the cylinder gets U wrapping so the texture
                ' joins smoothly around the curved side.
                NewGeometry.Material(i).RenderState.Wrap0 = Nimbus.WrapCoordinates.U
            Next

            'We add the geometry to the scene
            Globals.NimbusScene.AddGeometry(NewGeometry, SelectedObjectTree)

            'We record the change
            RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.GeometryCount - 1, Nimbus.NimbusScene.ObjectType.Geometry, -1, "", -1, "Add Object")
            Modified = True

        ElseIf CreationType = NimbusModeler.CreationType.Torus Then

            'We first create the shape definition (this containes the geometry needed to create one final shape)
            Dim ShapeDefinition As Torus
            ' The Torus definition comes from the torus control and is recolored from the picker
            ' before Create.
            ShapeDefinition = CreateTorusControl.Torus
            ShapeDefinition.Color = ColorPicker.Color

            'We now create the geoemtry
            Dim NewGeometry As New Nimbus.Geometry
            NewGeometry.Create(ShapeDefinition)
            NewGeometry.ComputeNormals(True)
            NewGeometry.Position = SetObjectPosition(X, Y)
            Try
                'If a texture has been specified for the shape, we will create that texture
                If CreateTorusControl.TextureToLoad <> "" Then
                    NewGeometry.Material(0).Texture = Nimbus.Texture.CreateNewTexture(CreateTorusControl.TextureToLoad, 0, 0, 0, 0, Pool.Managed, Format.Unknown, 3, "Unknamed")
                    If NewGeometry.Material(0).Texture.Created = False Then NewGeometry.Material(0).Texture.Create()
                End If

            Catch ex As Exception
                UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
            End Try

            'We set that each material by default uses the misterial render state
            For i As Integer = 0 To NewGeometry.NumberOfMaterials - 1
                NewGeometry.Material(i).UseMaterialRenderState = True
                ' The torus gets U wrapping as well, since its surface also closes on itself
                ' around the U direction.
                NewGeometry.Material(i).RenderState.Wrap0 = Nimbus.WrapCoordinates.U
            Next

            'We add the geometry to the scene
            Globals.NimbusScene.AddGeometry(NewGeometry, SelectedObjectTree)

            'We record the change
            RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.GeometryCount - 1, Nimbus.NimbusScene.ObjectType.Geometry, -1, "", -1, "Add Object")
            Modified = True

        ElseIf CreationType = NimbusModeler.CreationType.Sphere Then
            'We first create the shape definition (this containes the geometry needed to create one final shape)
            Dim ShapeDefinition As Sphere
            ' The Sphere definition comes from the sphere control; color and UV generation are the
            ' only fields changed here.
            ShapeDefinition = CreateSphereControl.Sphere
            ShapeDefinition.Color = ColorPicker.Color

            'We now create the geoemtry
            Dim NewGeometry As New Nimbus.Geometry
            ' GenerateUV is set on the definition before Create is called, because Create reads
            ' the definition. Setting it afterwards would have no effect on this geometry. The
            ' sphere is the only shape in this method that sets this flag.
            ShapeDefinition.GenerateUV = True
            NewGeometry.Create(ShapeDefinition)
            NewGeometry.ComputeNormals(True)
            NewGeometry.Position = SetObjectPosition(X, Y)
            Try
                'If a texture has been specified for the shape, we will create that texture
                If CreateSphereControl.TextureToLoad <> "" Then
                    ' A sphere texture relies on the UVs requested above; without them the texture
                    ' would have no coordinates to map with.
                    NewGeometry.Material(0).Texture = Nimbus.Texture.CreateNewTexture(CreateSphereControl.TextureToLoad, 0, 0, 0, 0, Pool.Managed, Format.Unknown, 3, "Unknamed")
                    If NewGeometry.Material(0).Texture.Created = False Then NewGeometry.Material(0).Texture.Create()
                End If

            Catch ex As Exception
                UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
            End Try

            'We set that each material by default uses the misterial render state
            For i As Integer = 0 To NewGeometry.NumberOfMaterials - 1
                NewGeometry.Material(i).UseMaterialRenderState = True
                ' U wrapping, together with the generated UVs, lets the texture close around the
                ' sphere without a visible jump at the seam.
                NewGeometry.Material(i).RenderState.Wrap0 = Nimbus.WrapCoordinates.U
            Next

            'We add the geometry to the scene
            Globals.NimbusScene.AddGeometry(NewGeometry, SelectedObjectTree)

            'We record the change
            RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.GeometryCount - 1, Nimbus.NimbusScene.ObjectType.Geometry, -1, "", -1, "Add Object")
            Modified = True

        ElseIf CreationType = NimbusModeler.CreationType.Text Then
            ' When the text is empty, nothing is created or recorded. The method still falls
            ' through to the mode exit and the repaint, so the click simply ends creation mode.
            If CreateTextControl.TextMesh.Text <> "" Then
                'We first create the shape definition (this containes the geometry needed to create one final shape)
                Dim ShapeDefinition As TextMesh
                ShapeDefinition = CreateTextControl.TextMesh
                ' The font comes from FontSelector1, not from the text control, and it is set on
                ' the copied definition before Create builds the mesh from it.
                ShapeDefinition.Font = FontSelector1.SelectedFont
                ShapeDefinition.Color = ColorPicker.Color

                'We now create the geoemtry
                Dim NewGeometry As New Nimbus.Geometry
                ' The text mesh geometry is created from the definition that now holds the chosen
                ' font and color.
                NewGeometry.Create(ShapeDefinition)
                NewGeometry.ComputeNormals(True)
                NewGeometry.Position = SetObjectPosition(X, Y)

                ' The text texture is handled like the other shapes: the untextured mesh is kept
                ' if this block throws.
                Try
                    'If a texture has been specified for the shape, we will create that texture
                    If CreateTextControl.TextureToLoad <> "" Then
                        NewGeometry.Material(0).Texture = Nimbus.Texture.CreateNewTexture(CreateTextControl.TextureToLoad, 0, 0, 0, 0, Pool.Managed, Format.Unknown, 3, "Unknamed")
                        If NewGeometry.Material(0).Texture.Created = False Then NewGeometry.Material(0).Texture.Create()
                    End If

                Catch ex As Exception
                    UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
                End Try


                'We set that each material by default uses the misterial render state
                For i As Integer = 0 To NewGeometry.NumberOfMaterials - 1
                    ' Text materials receive only the render-state flag, with no wrap mode and no
                    ' rotation, like the plane and the box.
                    NewGeometry.Material(i).UseMaterialRenderState = True
                Next


                'We add the geometry to the scene
                Globals.NimbusScene.AddGeometry(NewGeometry, SelectedObjectTree)

                'We record the change
                RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.GeometryCount - 1, Nimbus.NimbusScene.ObjectType.Geometry, -1, "", -1, "Add Object")
                Modified = True

            End If
        ElseIf CreationType = NimbusModeler.CreationType.Sprite Then
            Try
                ' The sprite starts with an empty name and 40 by 40 as the two numeric arguments.
                ' Its texture is supplied afterwards by LoadSpriteTexture.
                Dim ShapeDefinition As New Nimbus2D.Sprite("", 40, 40, False)
                ' The sprite is 2D, so the raw click coordinates are used directly rather than
                ' being converted by SetObjectPosition.
                ShapeDefinition.X = X
                ShapeDefinition.Y = Y
                'If a texture has been specified for the shape, we will create that texture
                If LoadSpriteTexture(ShapeDefinition) = True Then

                    'We add the geometry to the scene
                    Globals.NimbusScene.AddSprite(ShapeDefinition, SelectedObjectTree)

                    'We record the change
                    RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.SpriteCount - 1, Nimbus.NimbusScene.ObjectType.Sprite, -1, "", -1, "Add Object")
                    Modified = True
                Else
                    ' When LoadSpriteTexture returns False, the sprite is disposed and dropped. It
                    ' was never added to the scene, so no undo entry exists for it.
                    ShapeDefinition.Dispose()
                    ShapeDefinition = Nothing
                End If


            Catch ex As Exception
                ' This catch covers the whole sprite branch, including sprite construction, so any
                ' exception leaves the scene without a new sprite.
                UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
            End Try

        ElseIf CreationType = NimbusModeler.CreationType.AnimatedSprite Then
            Try
                ' Position, size and flip rate are all assigned before Create, so that Create can
                ' use them.
                Dim ShapeDefinition As New Nimbus2D.AnimatedSprite
                ShapeDefinition.X = X
                ShapeDefinition.Y = Y
                ShapeDefinition.Height = 40
                ShapeDefinition.FlipRate = 30
                ShapeDefinition.Width = 40
                ' Create runs before the texture load, so LoadAnimatedSpriteTexture receives a
                ' sprite that has already been created and sized 40 by 40.
                ShapeDefinition.Create()
                'If a texture has been specified for the shape, we will load it from the disk and crop according to what was added on the textools
                If LoadAnimatedSpriteTexture(ShapeDefinition) = True Then
                    ' The sprite is enabled only once its texture has loaded successfully, and
                    ' only then is it handed to the scene.
                    ShapeDefinition.Enabled = True
                    'We add the geometry to the scene
                    Globals.NimbusScene.AddAnimatedSprite(ShapeDefinition, SelectedObjectTree)

                    'We record the change
                    RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.AnimatedSpriteCount - 1, Nimbus.NimbusScene.ObjectType.AnimatedSprite, -1, "", -1, "Add Object")
                    Modified = True
                Else
                    ' When texture loading reports failure, the created sprite is disposed so that
                    ' it does not hold on to resources while unreferenced.
                    ShapeDefinition.Dispose()
                    ShapeDefinition = Nothing
                End If
            Catch ex As Exception
                UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
            End Try
        ElseIf CreationType = NimbusModeler.CreationType.ParticleEffect Then

            ' The toolbar buttons are tested in order: fire-480, water fountain, fire, exhaust,
            ' dust. Only the first checked button takes effect, and if none is checked no particle
            ' system is created.
            If CreationPannel1.FireEffectToolStripButton.Checked = True Then
                ' Each effect starts from a ParticleSystem with an empty name, black as an ARGB
                ' integer, and a preset particle type. Every tuning value is assigned afterwards,
                ' before Create.
                Dim ShapeDefinition As New ParticleSystem("", Color.Black.ToArgb, Nimbus.CustomParticleEffect.CustomParticleType.Fire480)
                ShapeDefinition.Position = SetObjectPosition(X, Y)
                ' The prompt's OK result is taken as the Auto choice; any other result, including
                ' closing the box, falls to the Load path.
                Dim CreateParticleTextureMessage As DialogResult = UIMessageBox.MessageBox("Particle Effect", "If you like to autogenerate a spot texture for this effect, select Auto? " & vbCrLf & "You can also load a texture from file if you select Load button", MessageType.Exclamation, "Auto", "Load")
                If CreateParticleTextureMessage = DialogResult.OK Then
                    ' With Auto, a texture object is assigned directly to Texture. Whether it was
                    ' really built is checked later through its Created flag.
                    ShapeDefinition.Texture = GenerateSpotTexture()
                Else
                    ' With Load, the returned file path goes into TextureFilePath. An empty
                    ' return, such as a cancelled file dialog, makes both checks below fail, so no
                    ' effect is added.
                    ShapeDefinition.TextureFilePath = LoadParticleTexture()
                End If

                ' The file-path case is tested first. A creation failure here disposes the system
                ' and sets it to Nothing, and the check that follows then skips adding it.
                If ShapeDefinition.TextureFilePath <> "" Then
                    Try
                        ShapeDefinition.Create()
                    Catch ex As Exception
                        UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
                        ShapeDefinition.Dispose()
                        ShapeDefinition = Nothing
                    End Try


                    If Not ShapeDefinition Is Nothing Then
                        'We add the geometry to the scene
                        Globals.NimbusScene.AddParticleSystem(ShapeDefinition, SelectedObjectTree)

                        'We record the change
                        RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.ParticleSystemCount - 1, Nimbus.NimbusScene.ObjectType.ParticleSystem, -1, "", -1, "Add Object")
                    End If
                ElseIf CreateParticleTextureMessage = DialogResult.OK AndAlso Not ShapeDefinition.Texture Is Nothing AndAlso ShapeDefinition.Texture.Created = True Then
                    ' This branch needs Auto, a non-null texture and that texture reporting
                    ' Created. Unlike the file-path branch, its Create is not wrapped in a Try, so
                    ' an exception here reaches the caller.
                    ShapeDefinition.Create()
                    'We add the geometry to the scene
                    Globals.NimbusScene.AddParticleSystem(ShapeDefinition, SelectedObjectTree)

                    'We record the change
                    RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.ParticleSystemCount - 1, Nimbus.NimbusScene.ObjectType.ParticleSystem, -1, "", -1, "Add Object")
                End If
            ElseIf CreationPannel1.FireEffectToolStripButton1.Checked = True Then
                Dim ShapeDefinition As New ParticleSystem("", Color.Black.ToArgb, Nimbus.CustomParticleEffect.CustomParticleType.Water_Fountain)
                ShapeDefinition.Position = SetObjectPosition(X, Y)
                ' The fountain uses small particles at 0.8 with point scaling and a range of 4.
                ' Like every other setting, these must be assigned before Create.
                ShapeDefinition.ParticleSize = 0.8
                ShapeDefinition.ScaleC = 1
                ShapeDefinition.EnablePointScale = True
                ShapeDefinition.Range = 4.0F
                Dim CreateParticleTextureMessage As DialogResult = UIMessageBox.MessageBox("Particle Effect", "If you like to autogenerate a spot texture for this effect, select Auto? " & vbCrLf & "You can also load a texture from file if you select Load button", MessageType.Exclamation, "Auto", "Load")
                If CreateParticleTextureMessage = DialogResult.OK Then
                    ShapeDefinition.Texture = GenerateSpotTexture()
                Else
                    ShapeDefinition.TextureFilePath = LoadParticleTexture()
                End If
                ' NumberOfParticles is set after the texture prompt but before either Create call,
                ' which is where it takes effect. 1000 particles is the most among these presets.
                ShapeDefinition.NumberOfParticles = 1000
                If ShapeDefinition.TextureFilePath <> "" Then
                    Try
                        ShapeDefinition.Create()
                    Catch ex As Exception
                        UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
                        ShapeDefinition.Dispose()
                        ShapeDefinition = Nothing
                    End Try


                    If Not ShapeDefinition Is Nothing Then
                        'We add the geometry to the scene
                        Globals.NimbusScene.AddParticleSystem(ShapeDefinition, SelectedObjectTree)

                        'We record the change
                        RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.ParticleSystemCount - 1, Nimbus.NimbusScene.ObjectType.ParticleSystem, -1, "", -1, "Add Object")
                    End If
                ElseIf CreateParticleTextureMessage = DialogResult.OK AndAlso Not ShapeDefinition.Texture Is Nothing AndAlso ShapeDefinition.Texture.Created = True Then
                    ShapeDefinition.Create()
                    'We add the geometry to the scene
                    Globals.NimbusScene.AddParticleSystem(ShapeDefinition, SelectedObjectTree)

                    'We record the change
                    RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.ParticleSystemCount - 1, Nimbus.NimbusScene.ObjectType.ParticleSystem, -1, "", -1, "Add Object")
                End If
            ElseIf CreationPannel1.FireEffectToolStripButton2.Checked = True Then
                ' This fire preset uses larger particles at size 4, with ScaleC 3 and a range of
                ' 10, and only 100 particles.
                Dim ShapeDefinition As New ParticleSystem("", Color.Black.ToArgb, Nimbus.CustomParticleEffect.CustomParticleType.Fire)
                ShapeDefinition.Position = SetObjectPosition(X, Y)
                ShapeDefinition.ParticleSize = 4
                ShapeDefinition.ScaleC = 3
                ShapeDefinition.EnablePointScale = True
                ShapeDefinition.Range = 10.0F
                Dim CreateParticleTextureMessage As DialogResult = UIMessageBox.MessageBox("Particle Effect", "If you like to autogenerate a spot texture for this effect, select Auto? " & vbCrLf & "You can also load a texture from file if you select Load button", MessageType.Exclamation, "Auto", "Load")
                If CreateParticleTextureMessage = DialogResult.OK Then
                    ShapeDefinition.Texture = GenerateSpotTexture()
                Else
                    ShapeDefinition.TextureFilePath = LoadParticleTexture()
                End If
                ShapeDefinition.NumberOfParticles = 100
                ShapeDefinition.SourceBlend = Microsoft.DirectX.Direct3D.Blend.SourceAlpha
                ShapeDefinition.DestinationBlend = Microsoft.DirectX.Direct3D.Blend.One
                ' In Direct3D, RevSubtract computes destination times DestinationBlend minus
                ' source times SourceBlend, here dest times 1 minus src times its alpha. Each
                ' particle therefore darkens what lies behind it instead of brightening it.
                ShapeDefinition.BlendOperation = BlendOperation.RevSubtract
                If ShapeDefinition.TextureFilePath <> "" Then
                    Try
                        ShapeDefinition.Create()
                    Catch ex As Exception
                        UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
                        ShapeDefinition.Dispose()
                        ShapeDefinition = Nothing
                    End Try


                    If Not ShapeDefinition Is Nothing Then
                        'We add the geometry to the scene
                        Globals.NimbusScene.AddParticleSystem(ShapeDefinition, SelectedObjectTree)

                        'We record the change
                        RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.ParticleSystemCount - 1, Nimbus.NimbusScene.ObjectType.ParticleSystem, -1, "", -1, "Add Object")
                    End If
                ElseIf CreateParticleTextureMessage = DialogResult.OK AndAlso Not ShapeDefinition.Texture Is Nothing AndAlso ShapeDefinition.Texture.Created = True Then
                    ShapeDefinition.Create()
                    'We add the geometry to the scene
                    Globals.NimbusScene.AddParticleSystem(ShapeDefinition, SelectedObjectTree)

                    'We record the change
                    RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.ParticleSystemCount - 1, Nimbus.NimbusScene.ObjectType.ParticleSystem, -1, "", -1, "Add Object")
                End If
            ElseIf CreationPannel1.FireEffectToolStripButton3.Checked = True Then
                ' Unlike the other presets, exhaust sets its particle count and blend states
                ' before the texture prompt. The order does not matter, because Create has not run
                ' yet.
                Dim ShapeDefinition As New ParticleSystem("", Color.Black.ToArgb, Nimbus.CustomParticleEffect.CustomParticleType.Exhaust)
                ShapeDefinition.Position = SetObjectPosition(X, Y)
                ShapeDefinition.ParticleSize = 2
                ShapeDefinition.ScaleC = 1
                ShapeDefinition.EnablePointScale = True
                ShapeDefinition.Range = 10.0F
                ShapeDefinition.NumberOfParticles = 500
                ShapeDefinition.SourceBlend = Microsoft.DirectX.Direct3D.Blend.One
                ShapeDefinition.DestinationBlend = Microsoft.DirectX.Direct3D.Blend.One
                ' One and One with Add is additive blending, so overlapping particles sum toward
                ' white. Dust uses the same setup below.
                ShapeDefinition.BlendOperation = BlendOperation.Add
                Dim CreateParticleTextureMessage As DialogResult = UIMessageBox.MessageBox("Particle Effect", "If you like to autogenerate a spot texture for this effect, select Auto? " & vbCrLf & "You can also load a texture from file if you select Load button", MessageType.Exclamation, "Auto", "Load")
                If CreateParticleTextureMessage = DialogResult.OK Then
                    ShapeDefinition.Texture = GenerateSpotTexture()
                Else
                    ShapeDefinition.TextureFilePath = LoadParticleTexture()
                End If

                If ShapeDefinition.TextureFilePath <> "" Then
                    Try
                        ShapeDefinition.Create()
                    Catch ex As Exception
                        UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
                        ShapeDefinition.Dispose()
                        ShapeDefinition = Nothing
                    End Try


                    If Not ShapeDefinition Is Nothing Then
                        'We add the geometry to the scene
                        Globals.NimbusScene.AddParticleSystem(ShapeDefinition, SelectedObjectTree)

                        'We record the change
                        RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.ParticleSystemCount - 1, Nimbus.NimbusScene.ObjectType.ParticleSystem, -1, "", -1, "Add Object")
                    End If
                ElseIf CreateParticleTextureMessage = DialogResult.OK AndAlso Not ShapeDefinition.Texture Is Nothing AndAlso ShapeDefinition.Texture.Created = True Then
                    ShapeDefinition.Create()
                    'We add the geometry to the scene
                    Globals.NimbusScene.AddParticleSystem(ShapeDefinition, SelectedObjectTree)

                    'We record the change
                    RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.ParticleSystemCount - 1, Nimbus.NimbusScene.ObjectType.ParticleSystem, -1, "", -1, "Add Object")
                End If
            ElseIf CreationPannel1.FireEffectToolStripButton4.Checked = True Then
                ' The dust preset uses the largest particles here, size 10, with a range of 10 and
                ' 500 particles.
                Dim ShapeDefinition As New ParticleSystem("", Color.Black.ToArgb, Nimbus.CustomParticleEffect.CustomParticleType.Dust)
                ShapeDefinition.Position = SetObjectPosition(X, Y)
                ShapeDefinition.ParticleSize = 10
                ShapeDefinition.ScaleC = 1
                ShapeDefinition.EnablePointScale = True
                ShapeDefinition.Range = 10.0F
                Dim CreateParticleTextureMessage As DialogResult = UIMessageBox.MessageBox("Particle Effect", "If you like to autogenerate a spot texture for this effect, select Auto? " & vbCrLf & "You can also load a texture from file if you select Load button", MessageType.Exclamation, "Auto", "Load")
                If CreateParticleTextureMessage = DialogResult.OK Then
                    ShapeDefinition.Texture = GenerateSpotTexture()
                Else
                    ShapeDefinition.TextureFilePath = LoadParticleTexture()
                End If
                ShapeDefinition.NumberOfParticles = 500
                ShapeDefinition.SourceBlend = Microsoft.DirectX.Direct3D.Blend.One
                ShapeDefinition.DestinationBlend = Microsoft.DirectX.Direct3D.Blend.One
                ShapeDefinition.BlendOperation = BlendOperation.Add
                If ShapeDefinition.TextureFilePath <> "" Then
                    Try
                        ' The dust system is created only when a texture path was returned; a
                        ' failure disposes it, and the Nothing check that follows then skips
                        ' adding it.
                        ShapeDefinition.Create()
                    Catch ex As Exception
                        UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
                        ShapeDefinition.Dispose()
                        ShapeDefinition = Nothing
                    End Try


                    If Not ShapeDefinition Is Nothing Then
                        'We add the geometry to the scene
                        Globals.NimbusScene.AddParticleSystem(ShapeDefinition, SelectedObjectTree)

                        'We record the change
                        RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.ParticleSystemCount - 1, Nimbus.NimbusScene.ObjectType.ParticleSystem, -1, "", -1, "Add Object")
                    End If
                ElseIf CreateParticleTextureMessage = DialogResult.OK AndAlso Not ShapeDefinition.Texture Is Nothing AndAlso ShapeDefinition.Texture.Created = True Then
                    ShapeDefinition.Create()
                    'We add the geometry to the scene
                    Globals.NimbusScene.AddParticleSystem(ShapeDefinition, SelectedObjectTree)

                    'We record the change
                    RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.ParticleSystemCount - 1, Nimbus.NimbusScene.ObjectType.ParticleSystem, -1, "", -1, "Add Object")
                End If
            End If
            ' Modified is assigned once after whichever effect branch ran, including the branches
            ' that ended without adding a system.
            Modified = True

        ElseIf CreationType = NimbusModeler.CreationType.Billboard Then
            Try
                ' A billboard is 10 by 10 and always turned to face the camera. It reuses
                ' LoadParticleTexture to choose its image file.
                Dim ShapeDefinition As New Billboard
                ShapeDefinition.Position = SetObjectPosition(X, Y)
                ShapeDefinition.Height = 10
                ShapeDefinition.Width = 10
                ShapeDefinition.Alignment = Billboard.BillboardAlignment.Face_Camera
                ShapeDefinition.TexturePath = LoadParticleTexture()
                ' Create runs after TexturePath is set, and RecordChange follows inside the same
                ' Try. An exception here therefore skips both adding the billboard and recording
                ' it.
                ShapeDefinition.Create()
                'We add the geometry to the scene
                Globals.NimbusScene.AddBillboard(ShapeDefinition, SelectedObjectTree)
                'We record the change
                RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.BillboardCount - 1, Nimbus.NimbusScene.ObjectType.Billboard, -1, "", -1, "Add Object")
            Catch ex As Exception
                UIMessageBox.MessageBox("Failure creating resource.", "Could not create the specified object. Please check that the texture specified is a valid texture resource.", MessageType.Critical, "", "")
            End Try
            Modified = True
        ElseIf CreationType = NimbusModeler.CreationType.Bone Then
            ' The new bone layer is built first; where it attaches is decided by the selection
            ' checks below.
            Dim BoneFrameLayer As Nimbus.AnimationFrameLayer = New Nimbus.AnimationFrameLayer(True)

            ' The matrix starts as identity with unit scale. Each case then translates it to the
            ' click position and may turn it into an offset from a parent.
            Dim tx As Nimbus.Matrix = Nimbus.Matrix.Identity
            tx.ScaleComponents = New Nimbus.Vector3(1, 1, 1)
            ' Joint size is read from the application settings at creation time and stored on the
            ' bone.
            BoneFrameLayer.JointSize = My.Settings.JointSize
            ' There are three outcomes. With no remembered bone name, or a selection that is not a
            ' skeleton, a new root skeleton is started. If the remembered name is the skeleton's
            ' root bone, the new bone becomes its child. Otherwise the new bone is attached under
            ' the named bone deeper in the tree.
            If selectedBoneName <> "" Then
                If Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Bones Then
                    ' This compares the remembered name with the ChildBone of the selected
                    ' skeleton layer. A match means the click extends directly from the root bone.
                    If selectedBoneName = CType(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.Name Then
                        tx.Translate(SetObjectPosition(X, Y))
                        ' Subtracting the root bone's position turns the world position into an
                        ' offset from the root. If the click maps to (5,0,0) and the root sits at
                        ' (2,0,0), the stored position becomes (3,0,0).
                        tx.Position -= CType(CType(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.TransformationMatrix, Nimbus.Matrix).Position
                        Dim NewKey As New ScaleRotatePosition
                        NewKey.Time = 0
                        NewKey.Scale = New Nimbus.Vector3(1, 1, 1)
                        NewKey.ContainsScale = True
                        NewKey.ContainsRotation = True
                        NewKey.ContainsPosition = True
                        NewKey.Rotation = Nimbus.Quaternion.Identity
                        ' The key at time 0 stores unit scale, identity rotation and the local
                        ' offset, with all three Contains flags set so that each component is
                        ' used.
                        NewKey.Position = tx.Position

                        BoneFrameLayer.AddKey(0, NewKey, -1)
                        ' Transformation, pose and combined matrices all start from the same local
                        ' matrix tx.
                        BoneFrameLayer.TransformationMatrix = tx
                        BoneFrameLayer.PoseMatrix = tx
                        BoneFrameLayer.CombinedTransformationMatrix = BoneFrameLayer.TransformationMatrix
                        ' The name uses the root bone's child count plus one: if the root already
                        ' has two children, the new bone is named Bone3.
                        BoneFrameLayer.Name = "Bone" & (CType(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.NumberOfChilds + 1)
                        Globals.NimbusScene.AddBone(BoneFrameLayer, CType(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.Name, Globals.NimbusScene.SelectedObject, SelectedObjectTree)
                        ' SetBoneBindingPoseMatrix is given the new bone's name, so it is called
                        ' only after AddBone has placed that bone in the selected skeleton.
                        CType(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject), AnimationLayerRoot).SetBoneBindingPoseMatrix(BoneFrameLayer.Name, tx, False)
                        ' Remembering the new bone makes the next click take the deeper-bone path
                        ' below, with this bone as the parent, so repeated clicks form a chain.
                        selectedBoneName = BoneFrameLayer.Name
                    Else
                        ' The remembered bone is looked up by name below the root bone of the
                        ' selected skeleton.
                        Dim BoneFound As Nimbus.AnimationFrameLayer = CType(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.Find(selectedBoneName)
                        tx.Translate(SetObjectPosition(X, Y))
                        Dim BoneBASE As Nimbus.AnimationFrameLayer = BoneFound
                        Dim BoneCounter As Nimbus.Vector3
                        ' The walk climbs from the found bone through each Parent until it reaches
                        ' Nothing. For every bone on the way it adds that bone's Position minus
                        ' its RotationVector.
                        While (Not BoneBASE Is Nothing)
                            BoneCounter += CType(BoneBASE.TransformationMatrix, Nimbus.Matrix).Position - CType(BoneBASE.TransformationMatrix, Nimbus.Matrix).RotationVector
                            BoneBASE = BoneBASE.Parent
                        End While
                        ' If the parent is stored at (3,0,0) with a zero rotation vector and the
                        ' root at (2,0,0), the sum is (5,0,0). A click at (7,0,0) then becomes a
                        ' local offset of (2,0,0).
                        tx.Position -= BoneCounter
                        BoneFrameLayer.CombinedTransformationMatrix = tx
                        BoneFrameLayer.TransformationMatrix = tx
                        BoneFrameLayer.PoseMatrix = tx

                        Dim NewKey As New ScaleRotatePosition
                        NewKey.Time = 0
                        NewKey.Scale = New Nimbus.Vector3(1, 1, 1)
                        NewKey.Rotation = Nimbus.Quaternion.Identity
                        NewKey.Position = tx.Position
                        NewKey.ContainsScale = True
                        NewKey.ContainsRotation = True
                        NewKey.ContainsPosition = True

                        BoneFrameLayer.AddKey(0, NewKey, -1)
                        ' This name also counts the root bone's children, not the children of the
                        ' parent actually chosen below.
                        BoneFrameLayer.Name = "Bone" & (CType(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.NumberOfChilds + 1)
                        ' The parent passed here is the remembered bone name, not the root bone,
                        ' so the new bone goes under the bone found above.
                        Globals.NimbusScene.AddBone(BoneFrameLayer, selectedBoneName, Globals.NimbusScene.SelectedObject, SelectedObjectTree)
                        CType(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject), AnimationLayerRoot).SetBoneBindingPoseMatrix(BoneFrameLayer.Name, tx, False)
                        selectedBoneName = BoneFrameLayer.Name
                    End If
                Else
                    ' Here a name is remembered but the current selection is not a skeleton, for
                    ' example after a geometry was selected. A new root skeleton is started at the
                    ' click position instead.
                    tx.Translate(SetObjectPosition(X, Y))
                    ' With two animation layers already present, the new root is named Root2, so
                    ' the name reflects the layer count before the add.
                    BoneFrameLayer.Name = "Root" & Globals.NimbusScene.AnimationLayerCount.ToString
                    BoneFrameLayer.CombinedTransformationMatrix = tx
                    Dim NewKey As New ScaleRotatePosition
                    BoneFrameLayer.TransformationMatrix = tx
                    BoneFrameLayer.PoseMatrix = tx
                    NewKey.Time = 0
                    NewKey.Scale = New Nimbus.Vector3(1, 1, 1)
                    NewKey.Rotation = Nimbus.Quaternion.Identity
                    NewKey.Position = tx.Position
                    NewKey.ContainsScale = True
                    NewKey.ContainsRotation = True
                    NewKey.ContainsPosition = True

                    BoneFrameLayer.AddKey(0, NewKey, -1)

                    Globals.NimbusScene.AddBone(BoneFrameLayer, "", -1, SelectedObjectTree)
                    Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Bones
                    ' The selection is moved to the last animation layer, which the code treats as
                    ' the skeleton just added. The later lookups and the tree expansion depend on
                    ' this.
                    Globals.NimbusScene.SelectedObject = Globals.NimbusScene.AnimationLayerCount - 1
                    CType(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject), AnimationLayerRoot).SetBoneBindingPoseMatrix(BoneFrameLayer.Name, tx, False)
                    ' The tree lookup is by key: it expects a node named after the new layer under
                    ' the Bones node. A missing key returns Nothing, and Expand would then throw.
                    SelectedObjectTree.Nodes("Bones").Nodes(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject).Name).Expand()
                    ' The root bone is remembered, so the next click takes the child-of-root path
                    ' above.
                    selectedBoneName = CType(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.Name
                End If
            Else
                ' With no bone remembered, the click always starts a new root skeleton at the
                ' clicked position, following the same steps as the root case above.
                tx.Translate(SetObjectPosition(X, Y))
                BoneFrameLayer.CombinedTransformationMatrix = tx
                BoneFrameLayer.Name = "Root" & Globals.NimbusScene.AnimationLayerCount.ToString

                Dim NewKey As New ScaleRotatePosition
                NewKey.Time = 0
                NewKey.Scale = New Nimbus.Vector3(1, 1, 1)
                NewKey.Rotation = Nimbus.Quaternion.Identity
                NewKey.Position = tx.Position
                NewKey.ContainsScale = True
                NewKey.ContainsRotation = True
                NewKey.ContainsPosition = True

                BoneFrameLayer.AddKey(0, NewKey, -1)

                BoneFrameLayer.TransformationMatrix = tx
                BoneFrameLayer.PoseMatrix = tx
                Globals.NimbusScene.AddBone(BoneFrameLayer, "", -1, SelectedObjectTree)
                Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Bones
                Globals.NimbusScene.SelectedObject = Globals.NimbusScene.AnimationLayerCount - 1
                CType(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject), AnimationLayerRoot).SetBoneBindingPoseMatrix(BoneFrameLayer.Name, tx, False)
                SelectedObjectTree.Nodes("Bones").Nodes(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject).Name).Expand()
                ' After this, selectedBoneName holds the new skeleton's root bone, so bone mode
                ' continues from it on the next click.
                selectedBoneName = CType(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.Name
            End If
            Modified = True
            ' In every bone case, including child bones, the undo entry indexes the skeleton
            ' layer that received the bone, SelectedObject.
            RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.SelectedObject, Nimbus.NimbusScene.ObjectType.Bone, -1, "", -1, "Add Object")
        End If
        ' Sky, Terrain and Bone keep the current editing mode, which lets bone clicks keep
        ' chaining. Every other type returns to object selection, even when nothing was added, for
        ' example empty text or a cancelled texture.
        If Not CreationType = NimbusModeler.CreationType.Sky AndAlso Not CreationType = NimbusModeler.CreationType.Terrain AndAlso Not CreationType = NimbusModeler.CreationType.Bone Then
            ExitEditMode(EditingMode.SelectObject)
        End If
        ' The view is repainted on every call, whichever branch ran and whether or not an object
        ' was added.
        CorePaint()
    End Sub
End Class
