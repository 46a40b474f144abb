Imports Nimbus
Imports Nimbus.KnownPlugins.Geometrics
Imports Nimbus.KnownPlugins.TimingHandlers
Imports Nimbus.DXConstants
Imports NimbusExtendedClasses
Imports NimbusFileFormats
Imports System.Windows.Forms

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Declarations"
#End Region

#Region "Properties"

    ''' <summary>
    ''' Modifies the geometry's properties on mouse moves
    ''' </summary>
    ''' <param name="Difx">The mouse X position</param>
    ''' <param name="Dify">The mouse Y position</param>
    ''' <param name="x">The mouse X position relative to the FarmPanel</param>
    ''' <param name="y">The mouse Y position relative to the FarmPanel</param>
    ''' <param name="e">The pressed button</param>
    ''' <remarks>This function is called by the FarmPanel's MouseMove event</remarks>
    Private Sub ModifyGeometryOnMouseMove(ByVal Difx As Single, ByVal Dify As Single, ByVal x As Integer, ByVal y As Integer, ByVal e As System.Windows.Forms.MouseButtons)
        'Creates a new Geometry variable
        Dim Geo As Geometry = NimbusScene.Geometry(NimbusScene.SelectedObject)

        'Stores the Right and the Up Vector
        Dim Right As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right
        ' Right and Up are read once per call, so every branch below works in the same camera
        ' frame.
        Dim Up As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up

        'Verifies the current MouseOptation
        Select Case MouseOperation

            ' Geo is fetched before the Select, so the selected index must be a valid geometry
            ' even for operations no case handles.
            Case NimbusModeler.MouseOperation.Translate 'Translation for the mouse button 

                Dragging = False 'Obvious

                ' Translation speed grows with the distance from the camera to the bounding sphere
                ' center. For example, at 20 units the modifier is 1.0, so a Difx of 100 moves the
                ' geometry 100 * 0.01 * 1.0 = 1 unit along Right. At 40 units the same drag moves
                ' it 2 units.
                Dim CameradistanceModifier As Single = MathAide.Distance(Geo.BoundingSphere.Center, NimbusScene.Camera(NimbusScene.SelectedCamera).Position) * 0.05F 'Defines a value that multiplies the geometry's position vector to ensure steadily drag speed

                'Verifies the transformation type
                If TransformType = CartesianCoordinateAxis.X Then

                    'Verifies the mouse's movement axis
                    Dim v As Vector3 = (Right * (Difx * 0.01F * CameradistanceModifier))
                    ' The drag is built in the camera plane, and only one world component of it is
                    ' kept. When the camera looks straight along the chosen axis, Right and Up
                    ' have almost no component on that axis, so the drag barely moves the
                    ' geometry.
                    v += (Up * (-Dify * 0.01F * CameradistanceModifier))
                    Geo.X += v.X 'Modifies the geometry's position
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.Y Then

                    'Verifies the mouse's movement axis
                    Dim v As Vector3 = (Right * (Difx * 0.01F * CameradistanceModifier))
                    v += (Up * (-Dify * 0.01F * CameradistanceModifier))
                    Geo.Y += v.Y 'Modifies the geometry's position
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.Z Then

                    'Verifies the mouse's movement axis
                    Dim v As Vector3 = (Right * (Difx * 0.01F * CameradistanceModifier))
                    ' The grouping of Dify * 0.01F differs from the X and Y branches, but the
                    ' product is the same.
                    v += (Up * (-(Dify * 0.01F) * CameradistanceModifier))
                    Geo.Z += v.Z 'Modifies the geometry's position
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.None Then 'All the axis are enabled

                    ' In this branch the whole camera-plane movement is applied, so all three
                    ' position components can change at once.
                    Geo.Position += Right * (Difx * 0.01F * CameradistanceModifier) 'Modifies the geometry's position
                    ' Up is negated, so a positive Dify moves the geometry against the camera's Up
                    ' vector.
                    Geo.Position += -Up * (Dify * 0.01F * CameradistanceModifier) 'Modifies the geometry's position
                    Modified = True 'Indicates that the scene was modified

                End If

            Case NimbusModeler.MouseOperation.Rotate 'Rotation for the mouse button

                Dragging = False 'Obvious

                ' Rotation speed grows with the bounding sphere radius. For example, a radius of
                ' 10 gives 1 degree per unit of m, and m = 30 turns the geometry by -30 degrees,
                ' about -0.524 radians.
                Dim CameradistanceModifier As Single = Geo.BoundingSphere.Radius * 0.1F 'Defines a value that multiplies the geometry's rotation to ensure steadily drag speed

                'Verifies the transformation type
                If TransformType = CartesianCoordinateAxis.X Then

                    'Verifies the mouse's movement axis
                    Dim m As Single = Dify
                    ' The larger of the two mouse increments drives the rotation, so a diagonal
                    ' drag does not add both. On a tie Difx wins. For example, Difx = -3 and Dify
                    ' = 2 gives m = -3.
                    If Math.Max(Math.Abs(Difx), Math.Abs(Dify)) = Math.Abs(Difx) Then m = Difx

                    'Rotate the geometry
                    Geo.RX += MathAide.DegreeToRadian(-(m * CameradistanceModifier))
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.Y Then

                    'Verifies the mouse's movement axis
                    Dim m As Single = Dify
                    If Math.Max(Math.Abs(Difx), Math.Abs(Dify)) = Math.Abs(Difx) Then m = Difx

                    'Rotate the geometry
                    Geo.RY += MathAide.DegreeToRadian(-(m * CameradistanceModifier))
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.Z Then

                    'Verifies the mouse's movement axis
                    Dim m As Single = Dify
                    If Math.Max(Math.Abs(Difx), Math.Abs(Dify)) = Math.Abs(Difx) Then m = Difx

                    'Rotate the geometry
                    Geo.RZ += MathAide.DegreeToRadian(-(m * CameradistanceModifier))
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.None Then 'All the axis are enabled

                    ' Vertical mouse movement turns the geometry about the camera's Right vector,
                    ' and horizontal movement turns it about Up. Both camera vectors are scaled
                    ' and added straight onto the three angle components.
                    Geo.Rotation += (Right * MathAide.DegreeToRadian(-Dify * CameradistanceModifier)) 'Modifies the geometry's rotation
                    Geo.Rotation += (Up * MathAide.DegreeToRadian(-Difx * CameradistanceModifier)) 'Modifies the geometry's rotation
                    Modified = True 'Indicates that the scene was modified

                End If

            Case NimbusModeler.MouseOperation.Scale 'Modification for the mouse button

                Dragging = False 'Obvious

                'Verifies the transformation type
                If TransformType = CartesianCoordinateAxis.X Then

                    'Verifies the mouse's movement axis
                    Dim v As Vector3 = (Right * (Difx * 0.01F))
                    v += (Up * (-Dify * 0.01F))
                    Geo.SX += v.X 'Modifies the geometry's scale
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.Y Then

                    'Verifies the mouse's movement axis
                    Dim v As Vector3 = (Right * (Difx * 0.01F))
                    v += (Up * (-Dify * 0.01F))
                    Geo.SY += v.Y 'Modifies the geometry's scale
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.Z Then

                    'Verifies the mouse's movement axis
                    Dim v As Vector3 = (Right * (Difx * 0.01F))
                    v += (Up * (-Dify * 0.01F))
                    Geo.SZ += v.Z 'Modifies the geometry's scale
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.None Then 'All the axis are enabled

                    ' Scale has no camera or size modifier. 100 units of Difx add 1.0 along Right.
                    ' The result is not clamped, so a long drag can take a component to zero or
                    ' below.
                    Geo.Scale += (Right * Difx * 0.01F) 'Modifies the geometry's scale
                    Geo.Scale += (-Up * Dify * 0.01F) 'Modifies the geometry's scale
                    Modified = True 'Indicates that the scene was modified

                End If
            ' This case uses the same math as Rotate but writes the outer rotation (ORX, ORY, ORZ,
            ' OuterRotation), not Rotation.
            Case NimbusModeler.MouseOperation.RotateAround 'Rotation for the mouse button
                Dragging = False 'Obvious

                Dim CameradistanceModifier As Single = Geo.BoundingSphere.Radius * 0.1F 'Defines a value that multiplies the geometry's rotation to ensure steadily drag speed

                'Verifies the transformation type
                If TransformType = CartesianCoordinateAxis.X Then

                    'Verifies the mouse's movement axis
                    Dim m As Single = Dify
                    If Math.Max(Math.Abs(Difx), Math.Abs(Dify)) = Math.Abs(Difx) Then m = Difx

                    'Rotate the geometry
                    Geo.ORX += MathAide.DegreeToRadian(-(m * CameradistanceModifier))
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.Y Then

                    'Verifies the mouse's movement axis
                    Dim m As Single = Dify
                    If Math.Max(Math.Abs(Difx), Math.Abs(Dify)) = Math.Abs(Difx) Then m = Difx

                    'Rotate the geometry
                    Geo.ORY += MathAide.DegreeToRadian(-(m * CameradistanceModifier))
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.Z Then

                    'Verifies the mouse's movement axis
                    Dim m As Single = Dify
                    If Math.Max(Math.Abs(Difx), Math.Abs(Dify)) = Math.Abs(Difx) Then m = Difx

                    'Rotate the geometry
                    Geo.ORZ += MathAide.DegreeToRadian(-(m * CameradistanceModifier))
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.None Then 'All the axis are enabled

                    ' Vertical movement turns about Right and horizontal movement turns about Up,
                    ' as in Rotate, but the result goes into the outer rotation.
                    Geo.OuterRotation += (Right * MathAide.DegreeToRadian(-Dify * CameradistanceModifier)) 'Modifies the geometry's outer rotation
                    Geo.OuterRotation += (Up * MathAide.DegreeToRadian(-Difx * CameradistanceModifier)) 'Modifies the geometry's outer rotation
                    Modified = True 'Indicates that the scene was modified

                End If


        End Select
        Geo = Nothing
    End Sub

    ''' <summary>
    ''' Modifies the animation's properties on mouse moves
    ''' </summary>
    ''' <param name="Difx">The mouse X position</param>
    ''' <param name="Dify">The mouse Y position</param>
    ''' <param name="x">The mouse X position relative to the FarmPanel</param>
    ''' <param name="y">The mouse Y position relative to the FarmPanel</param>
    ''' <param name="e">The pressed button</param>
    ''' <remarks>This function is called by the FarmPanel's MouseMove event</remarks>
    Private Sub ModifyAnimationOnMouseMove(ByVal Difx As Single, ByVal Dify As Single, ByVal x As Integer, ByVal y As Integer, ByVal e As System.Windows.Forms.MouseButtons)

        'Verifies the current MouseOptation
        Select Case MouseOperation

            ' Layers handle Translate, Rotate and Scale only. Any other operation, RotateAround
            ' included, leaves the layer unchanged.
            Case NimbusModeler.MouseOperation.Translate 'Translation for the mouse button 

                Dragging = False 'Obvious
                Dim Layer As AnimationEditor = NimbusScene.AnimationLayer(NimbusScene.SelectedObject)
                Dim BSphere As BoundingSphere = Layer.BoundingSphere
                ' The factor here is 0.1, while geometry uses 0.05, so a layer moves twice as fast
                ' at the same camera distance. For example, at 20 units the modifier is 2.0 and a
                ' Difx of 100 moves the layer 2 units.
                Dim CameradistanceModifier As Single = MathAide.Distance(BSphere.Center, NimbusScene.Camera(NimbusScene.SelectedCamera).Position) * 0.1F 'Defines a value that multiplies the geometry's position vector to ensure steadily drag speed

                'Verifies the transformation type
                If TransformType = CartesianCoordinateAxis.X Then

                    'Verifies the mouse's movement axis
                    Dim v As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.01F * CameradistanceModifier)
                    v += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-(Dify * 0.01F) * CameradistanceModifier)
                    ' Only the X component of the camera-plane drag reaches the layer, so a camera
                    ' looking along X barely moves it.
                    Layer.Position += New Vector3(v.X, 0, 0) 'Modifies the geometry's position
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.Y Then

                    ' The Y axis ignores the camera frame and Difx. Only vertical mouse movement
                    ' acts, and it is negated, so a positive Dify lowers the layer.
                    Layer.Position += New Vector3(0, -Dify * 0.01F * CameradistanceModifier, 0) 'Modifies the geometry's position
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.Z Then

                    'Verifies the mouse's movement axis
                    Dim v As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.01F * CameradistanceModifier)
                    v += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-(Dify * 0.01F) * CameradistanceModifier)
                    Layer.Position += New Vector3(0, 0, v.Z) 'Modifies the geometry's position
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.None Then 'All the axis are enabled

                    Layer.Position += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.01F * CameradistanceModifier) 'Modifies the geometry's position
                    Layer.Position += -NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (Dify * 0.01F * CameradistanceModifier) 'Modifies the geometry's position
                    Modified = True 'Indicates that the scene was modified
                End If

                ' This line sets Modified even when TransformType matches none of the branches
                ' above.
                Modified = True 'Indicates that the scene was modified
                Layer = Nothing 'Releases the resources

            Case NimbusModeler.MouseOperation.Rotate 'Rotation for the mouse button
                Dragging = False 'Obvious

                Dim Layer As AnimationEditor = NimbusScene.AnimationLayer(NimbusScene.SelectedObject)
                Dim BSphere As BoundingSphere = Layer.BoundingSphere
                ' The factor is 0.01, a tenth of the geometry factor. For example, a radius of 10
                ' turns the layer 0.1 degree per unit of m.
                Dim CameradistanceModifier As Single = BSphere.Radius * 0.01F 'Defines a value that multiplies the layer's rotation to ensure steadily drag speed

                'Verifies the transformation type
                If TransformType = CartesianCoordinateAxis.X Then

                    'Verifies the mouse's movement axis
                    Dim m As Single = Dify
                    If Math.Max(Math.Abs(Difx), Math.Abs(Dify)) = Math.Abs(Difx) Then m = Difx

                    'Rotate the geometry
                    Layer.Rotation += New Vector3(MathAide.DegreeToRadian(-(m * CameradistanceModifier)), 0, 0)
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.Y Then

                    'Verifies the mouse's movement axis
                    Dim m As Single = Dify
                    If Math.Max(Math.Abs(Difx), Math.Abs(Dify)) = Math.Abs(Difx) Then m = Difx

                    'Rotate the geometry
                    Layer.Rotation += New Vector3(0, MathAide.DegreeToRadian(-(m * CameradistanceModifier)), 0)
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.Z Then

                    'Verifies the mouse's movement axis
                    Dim m As Single = Dify
                    If Math.Max(Math.Abs(Difx), Math.Abs(Dify)) = Math.Abs(Difx) Then m = Difx

                    'Rotate the geometry
                    Layer.Rotation += New Vector3(0, 0, MathAide.DegreeToRadian(-(m * CameradistanceModifier)))
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.None Then 'All the axis are enabled

                    ' Vertical movement turns the layer about the camera's Right vector, and
                    ' horizontal movement turns it about Up.
                    Layer.Rotation += (NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * MathAide.DegreeToRadian(-Dify * CameradistanceModifier)) 'Modifies the layer's rotation
                    Layer.Rotation += (NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * MathAide.DegreeToRadian(-Difx * CameradistanceModifier)) 'Modifies the layer's rotation
                    Modified = True 'Indicates that the scene was modified

                End If
                Layer = Nothing 'Releases all the resources
                ' As with translation, the scene is marked modified whether or not a branch ran.
                Modified = True 'Indicates that the scene was modified
            Case NimbusModeler.MouseOperation.Scale 'Modification for the mouse button
                Dragging = False 'Obvious

                ' Layer scale has no distance or size modifier, and 100 units of movement add 1.0.
                ' The Y branch adds Dify with no sign flip, unlike Y translation.
                Dim Layer As AnimationEditor = NimbusScene.AnimationLayer(NimbusScene.SelectedObject)
                'Verifies the transformation type
                If TransformType = CartesianCoordinateAxis.X Then

                    'Verifies the mouse's movement axis
                    Dim v As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.01F)
                    ' The Right term reads Difx and the Up term reads Dify, so for the X and Z axes
                    ' both horizontal and vertical mouse movement change the scale.
                    v += -(NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (Dify * 0.01F))
                    Layer.Scale += New Vector3(v.X, 0, 0) 'Modifies the geometry's scale
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.Y Then

                    'Verifies the mouse's movement axis
                    Layer.Scale += New Vector3(0, Dify * 0.01F, 0) 'Modifies the geometry's scale
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.Z Then

                    'Verifies the mouse's movement axis
                    Dim v As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.01F)
                    v += -(NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (Dify * 0.01F))
                    Layer.Scale += New Vector3(0, 0, v.Z) 'Modifies the geometry's scale
                    Modified = True 'Indicates that the scene was modified

                ElseIf TransformType = CartesianCoordinateAxis.None Then 'All the axis are enabled

                    ' Both mouse increments apply along the camera vectors, and Up is negated.
                    Layer.Scale += (NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * Difx * 0.01F) 'Modifies the geometry's scale
                    Layer.Scale += (-NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * Dify * 0.01F) 'Modifies the geometry's scale
                    Modified = True 'Indicates that the scene was modified

                End If
                Layer = Nothing
        End Select
    End Sub

    ''' <summary>
    ''' Modifies the sprite's properties on mouse moves
    ''' </summary>
    ''' <param name="Difx">The mouse X position</param>
    ''' <param name="Dify">The mouse Y position</param>
    ''' <param name="x">The mouse X position relative to the FarmPanel</param>
    ''' <param name="y">The mouse Y position relative to the FarmPanel</param>
    ''' <param name="e">The pressed button</param>
    ''' <remarks>This function is called by the FarmPanel's MouseMove event</remarks>
    Private Sub ModifySpriteOnMouseMove(ByVal Difx As Single, ByVal Dify As Single, ByVal x As Integer, ByVal y As Integer, ByVal e As System.Windows.Forms.MouseButtons)

        'Verifies the current MouseOptation
        Select Case MouseOperation

            ' Sprites handle Translate, Rotate and Scale only. RotateAround and any other
            ' operation change nothing.
            Case NimbusModeler.MouseOperation.Translate 'Translation for the mouse button

                Dragging = False 'Obvious
                ' The increments are added one to one, with no camera or distance factor, so each
                ' unit of Difx moves the sprite one unit of X.
                NimbusScene.Sprite(NimbusScene.SelectedObject).X += Difx
                NimbusScene.Sprite(NimbusScene.SelectedObject).Y += Dify
                Modified = True 'Indicates that the scene was modified

            Case NimbusModeler.MouseOperation.Rotate 'Rotation for the mouse button

                Dragging = False 'Obvious
                ' The three angles are gathered into a vector so that the camera-relative turn can
                ' be added with vector arithmetic. All three must then be written back.
                Dim Rot As New Vector3(NimbusScene.Sprite(NimbusScene.SelectedObject).RX, NimbusScene.Sprite(NimbusScene.SelectedObject).RY, NimbusScene.Sprite(NimbusScene.SelectedObject).RZ)
                ' There is no speed modifier here. Each unit of Dify turns the sprite by one
                ' degree about the camera's Right vector.
                Rot += (NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * MathAide.DegreeToRadian(-Dify))
                Rot += (NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * MathAide.DegreeToRadian(-Difx))
                NimbusScene.Sprite(NimbusScene.SelectedObject).RX = Rot.X
                NimbusScene.Sprite(NimbusScene.SelectedObject).RY = Rot.Y
                NimbusScene.Sprite(NimbusScene.SelectedObject).RZ = Rot.Z
                Modified = True 'Indicates that the scene was modified

            Case NimbusModeler.MouseOperation.Scale 'Modification for the mouse button

                Dragging = False 'Obvious
                ' Width and Height take the raw increments with no bound. A drag in the negative
                ' direction keeps shrinking them past zero.
                NimbusScene.Sprite(NimbusScene.SelectedObject).Width += Difx
                NimbusScene.Sprite(NimbusScene.SelectedObject).Height += Dify
                Modified = True 'Indicates that the scene was modified

        End Select
    End Sub

    ''' <summary>
    ''' Modifies the sprite3d's properties on mouse moves
    ''' </summary>
    ''' <param name="Difx">The mouse X position</param>
    ''' <param name="Dify">The mouse Y position</param>
    ''' <param name="x">The mouse X position relative to the FarmPanel</param>
    ''' <param name="y">The mouse Y position relative to the FarmPanel</param>
    ''' <param name="e">The pressed button</param>
    ''' <remarks>This function is called by the FarmPanel's MouseMove event</remarks>
    Private Sub ModifyAnimatedSpriteOnMouseMove(ByVal Difx As Single, ByVal Dify As Single, ByVal x As Integer, ByVal y As Integer, ByVal e As System.Windows.Forms.MouseButtons)

        'Verifies the current MouseOptation
        Select Case MouseOperation

            Case NimbusModeler.MouseOperation.Translate 'Translation for the mouse button

                Dragging = False 'Obvious
                ' The increments are added one to one, so each unit of Difx moves the animated
                ' sprite one unit of X.
                NimbusScene.AnimatedSprite(NimbusScene.SelectedObject).X += Difx
                NimbusScene.AnimatedSprite(NimbusScene.SelectedObject).Y += Dify
                Modified = True 'Indicates that the scene was modified

            Case NimbusModeler.MouseOperation.Rotate 'Rotation for the mouse button

                Dragging = False 'Obvious
                ' The angles are copied into a vector, turned about the camera's Right and Up
                ' vectors, and then all three are written back.
                Dim Rot As New Vector3(NimbusScene.AnimatedSprite(NimbusScene.SelectedObject).RX, NimbusScene.AnimatedSprite(NimbusScene.SelectedObject).RY, NimbusScene.AnimatedSprite(NimbusScene.SelectedObject).RZ)
                Rot += (NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * MathAide.DegreeToRadian(-Dify))
                Rot += (NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * MathAide.DegreeToRadian(-Difx))
                NimbusScene.AnimatedSprite(NimbusScene.SelectedObject).RX = Rot.X
                NimbusScene.AnimatedSprite(NimbusScene.SelectedObject).RY = Rot.Y
                NimbusScene.AnimatedSprite(NimbusScene.SelectedObject).RZ = Rot.Z
                Modified = True 'Indicates that the scene was modified

            Case NimbusModeler.MouseOperation.Scale 'Modification for the mouse button

                Dragging = False 'Obvious
                ' Width and Height take the raw increments with no bound, as for plain sprites.
                NimbusScene.AnimatedSprite(NimbusScene.SelectedObject).Width += Difx
                NimbusScene.AnimatedSprite(NimbusScene.SelectedObject).Height += Dify
                Modified = True 'Indicates that the scene was modified

        End Select
    End Sub
#End Region

End Class
