' Creates the Direct3D device for the viewer and turns keyboard and mouse input on the 3D viewer
' into edits and camera motion. The key handlers keep the SpaceBarDown, ShiftDown and RCtrlDown
' flags that the mouse code reads. A held space bar cancels dragging and makes a mouse press stop
' right after the drag rectangle is set. Otherwise a mouse press with a selected object records an
' undo entry and picks a gizmo axis into TransformType. ModifyCameraOnMouseMove turns mouse deltas
' into camera changes chosen by button and camera type, setting Modified whenever it moves the
' camera.
Imports Microsoft.DirectX.Direct3D
Imports Nimbus

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Sets up the D3D device"
    ''' <summary>
    ''' Creates the device into the ByRef Device argument with up to MaxTries retries after a failed
    ''' first attempt, so there are at most 21 attempts in all, run back to back with no delay.
    ''' </summary>
    Private Sub InitializeDevice(ByRef Device As Device, ByRef DriverID As Integer, ByRef DevType As DeviceType, ByRef HNDL As Control, ByRef CreationFlags As CreateFlags, ByRef PresentParams As PresentParameters)
        Const MaxTries As Integer = 20
        Dim tries As Integer

        Try
            ' Critical region and thread affinity are opened inside the Try so the Finally always
            ' closes them, whether the first attempt, a retry or none succeeds.
            System.Threading.Thread.BeginCriticalRegion()
            System.Threading.Thread.BeginThreadAffinity()
            Device = New Microsoft.DirectX.Direct3D.Device(DriverID, DevType, HNDL.Handle, CreationFlags, PresentParams)
        Catch e As Exception
            ' Any failure of the first attempt lands here, including failures unrelated to
            ' exclusive driver access.
            While tries < MaxTries
                Try
                    Device = New Microsoft.DirectX.Direct3D.Device(DriverID, DevType, HNDL.Handle, CreationFlags, PresentParams)
                    ' Setting tries to MaxTries is how the loop ends after a success; each failure
                    ' only adds one.
                    tries = MaxTries
                Catch e2 As Exception
                    tries += 1
                End Try
            End While

            ' Reached only after the first attempt failed. Device is still Nothing here only if no
            ' retry succeeded, because each failed constructor call leaves Device unassigned.
            If Device Is Nothing Then
                MsgBox("Could not initialize Microsoft Direct3D. Please make sure there is no application with exclusive access to the Video Driver.", MsgBoxStyle.Critical, "Initialization Failed")
                ' Application.Exit returns to this method, so execution still goes through the
                ' Finally block and back to the caller with Device left Nothing.
                Application.Exit()
            End If
        Finally
            System.Threading.Thread.EndThreadAffinity()
            System.Threading.Thread.EndCriticalRegion()
        End Try

    End Sub
#End Region

#Region "Keyboard Events"

    ''' <summary>
    ''' Sets flags that the mouse handlers read. Keys.ControlKey is reported for either Ctrl key.
    ''' </summary>
    Private Sub Viewer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Space
                ' Suppressing the key press keeps the space from also reaching the control as a
                ' typed character.
                e.SuppressKeyPress = True
                SpaceBarDown = True
                ' Pressing space ends any drag in progress; Viewer_MouseDown also clears Dragging
                ' while space is held.
                Dragging = False
            Case Keys.ShiftKey
                ShiftDown = True
            Case Keys.ControlKey
                RCtrlDown = True
        End Select

    End Sub

    ''' <summary>
    ''' Clears the modifier flags set in Viewer_KeyDown and handles Escape, Delete and the context
    ''' menu key.
    ''' </summary>
    Private Sub Viewer_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Space
                e.SuppressKeyPress = True
                SpaceBarDown = False
            Case Keys.ShiftKey
                ShiftDown = False
            Case Keys.ControlKey
                RCtrlDown = False
            Case Keys.Escape
                ' Escape always returns to object selection, whatever mode is active.
                ExitEditMode(EditingMode.SelectObject)
            Case Keys.Delete
                If EditMode = EditingMode.SelectObject Then
                    ' An object is deleted only when both a type and a non-negative index are
                    ' selected; the editor still returns to selection mode when nothing was
                    ' deleted.
                    If NimbusScene.SelectedObjectType <> Nimbus.NimbusScene.ObjectType.None AndAlso NimbusScene.SelectedObject >= 0 Then
                        Me.DeleteSelectedObject()
                    End If
                    ExitEditMode(EditingMode.SelectObject)
                ElseIf EditMode = EditingMode.EditGeometryFaces Then
                    RemoveSelectedFaces()
                ElseIf EditMode = EditingMode.EditGeometryVertices Then
                    RemoveSelectedVertices()
                ElseIf EditMode = EditingMode.EditMaterial Then
                    RemoveSelectedMaterial()
                End If
                ' Modified is set on every Delete press, including in modes with no branch above
                ' and when nothing was selected.
                Me.Modified = True
            Case Keys.Apps
                If Me.SelectedObjectTree.ContextMenuStrip IsNot Nothing Then
                    ' The Apps key toggles the menu: it hides the menu if it is open and opens it
                    ' otherwise.
                    MenuShown = Me.SelectedObjectTree.ContextMenuStrip.Visible
                    If MenuShown Then
                        Me.SelectedObjectTree.ContextMenuStrip.Hide()
                    Else
                        ' The viewer takes focus first so the menu opens over it.
                        Me.Viewer.Select()
                        ' Integer division centres the menu, so an 801×600 viewer puts it at (400,
                        ' 300).
                        Me.SelectedObjectTree.ContextMenuStrip.Show(Me.Viewer, New Point(Me.Viewer.Width \ 2, Me.Viewer.Height \ 2))
                    End If
                End If
        End Select
    End Sub

#End Region

#Region "Mouse Events for the 3d window."
    ''' <summary>
    ''' Runs only once the render core exists and is initialized. It converts the click to
    ''' back-buffer pixels, starts the selection rectangle, then either opens the context menu or
    ''' picks the gizmo axis for the current transform.
    ''' </summary>
    Private Sub Viewer_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If UIRender.Core Is Nothing Then Exit Sub
        If Not UIRender.Core.Initialized Then Exit Sub
        Dim x As Integer = e.X
        Dim y As Integer = e.Y
        ' When the viewer and back buffer differ in size, the click is scaled by basey and basex.
        ' For example, with basey at 0.25 a y of 100 becomes 125 when the viewer is shorter than
        ' the back buffer and 75 when it is taller; equal sizes leave it unchanged.
        If Me.Viewer.ClientRectangle.Height < UIRender.Core.BackBufferHeight Then
            y += basey * y
        ElseIf Me.Viewer.ClientRectangle.Height > UIRender.Core.BackBufferHeight Then
            y -= basey * y
        End If

        If Me.Viewer.ClientRectangle.Width < UIRender.Core.BackBufferWidth Then
            x += basex * x
        ElseIf Me.Viewer.ClientRectangle.Width > UIRender.Core.BackBufferWidth Then
            x -= basex * x
        End If
        ' Both drag rectangles start at the same converted point, and this runs before the space
        ' bar check, so a left click with space held still moves the rectangle start.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Me.RectangleAssistant.DragginRectangleScreenSpace.X = x
            Me.RectangleAssistant.DragginRectangleScreenSpace.Y = y

            Me.RectangleAssistant.DragginRectangle.X = x
            Me.RectangleAssistant.DragginRectangle.Y = y
        End If

        ' With space held, the press stops here: no context menu and no gizmo picking.
        If SpaceBarDown Then Dragging = False : Exit Sub

        If Me.SelectedObjectTree.ContextMenuStrip IsNot Nothing AndAlso e.Button = Windows.Forms.MouseButtons.Right Then
            ' The menu opens at the raw client location, not at the scaled x and y used for hit
            ' tests.
            Me.SelectedObjectTree.ContextMenuStrip.Show(Me.Viewer, e.Location)
            Exit Sub
        End If

        ' A right click with no context menu, and any left or middle click, reach the gizmo
        ' picking. Each operation records a Restore entry before the drag, so undo returns to the
        ' pose from before the drag. The entry is recorded even when no gizmo axis is hit.
        If NimbusScene.SelectedObject >= 0 Then
            If Me.MouseOperation = NimbusModeler.MouseOperation.Translate Then
                RecordChange(Changes.ChangeType.Position, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, selectedBoneName, SelectedContainer, "Translation")
                ' The meshes are tested in the order X, Y, Z, then XYZ, and the first hit wins.
                ' Where an axis mesh overlaps the XYZ mesh, the single axis is chosen; a miss sets
                ' None.
                If Me.TranslateXMesh.MouseIntersectsGeometry(New Vector3(CSng(x), CSng(y), 0), UIRender.Core) Then
                    TransformType = CartesianCoordinateAxis.X
                ElseIf Me.TranslateYMesh.MouseIntersectsGeometry(New Vector3(CSng(x), CSng(y), 0), UIRender.Core) Then
                    TransformType = CartesianCoordinateAxis.Y
                ElseIf Me.TranslateZMesh.MouseIntersectsGeometry(New Vector3(CSng(x), CSng(y), 0), UIRender.Core) Then
                    TransformType = CartesianCoordinateAxis.Z
                ElseIf Me.TranslateXYZMesh.MouseIntersectsGeometry(New Vector3(CSng(x), CSng(y), 0), UIRender.Core) Then
                    TransformType = CartesianCoordinateAxis.XYZ
                Else
                    TransformType = CartesianCoordinateAxis.None
                End If
            ElseIf Me.MouseOperation = NimbusModeler.MouseOperation.Rotate Then
                RecordChange(Changes.ChangeType.Rotation, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, selectedBoneName, SelectedContainer, "Rotation")
                If Me.RotationXMesh.MouseIntersectsGeometry(New Vector3(CSng(x), CSng(y), 0), UIRender.Core) Then
                    TransformType = CartesianCoordinateAxis.X
                ElseIf Me.RotationYMesh.MouseIntersectsGeometry(New Vector3(CSng(x), CSng(y), 0), UIRender.Core) Then
                    TransformType = CartesianCoordinateAxis.Y
                ElseIf Me.RotationZMesh.MouseIntersectsGeometry(New Vector3(CSng(x), CSng(y), 0), UIRender.Core) Then
                    TransformType = CartesianCoordinateAxis.Z
                ElseIf Me.RotationXYZMesh.MouseIntersectsGeometry(New Vector3(CSng(x), CSng(y), 0), UIRender.Core) Then
                    TransformType = CartesianCoordinateAxis.XYZ
                Else
                    TransformType = CartesianCoordinateAxis.None
                End If
            ElseIf Me.MouseOperation = NimbusModeler.MouseOperation.Scale Then
                RecordChange(Changes.ChangeType.Scaling, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, selectedBoneName, SelectedContainer, "Scale")
                If Me.ScaleXMesh.MouseIntersectsGeometry(New Vector3(CSng(x), CSng(y), 0), UIRender.Core) Then
                    TransformType = CartesianCoordinateAxis.X
                ElseIf Me.ScaleYMesh.MouseIntersectsGeometry(New Vector3(CSng(x), CSng(y), 0), UIRender.Core) Then
                    TransformType = CartesianCoordinateAxis.Y
                ElseIf Me.ScaleZMesh.MouseIntersectsGeometry(New Vector3(CSng(x), CSng(y), 0), UIRender.Core) Then
                    TransformType = CartesianCoordinateAxis.Z
                ElseIf Me.ScaleXYZMesh.MouseIntersectsGeometry(New Vector3(CSng(x), CSng(y), 0), UIRender.Core) Then
                    TransformType = CartesianCoordinateAxis.XYZ
                Else
                    TransformType = CartesianCoordinateAxis.None
                End If
            ElseIf Me.MouseOperation = NimbusModeler.MouseOperation.RotateAround Then
                ' The rotate-around operation reuses the rotation gizmo meshes but records an
                ' OutterRotation change. For any operation outside these four, TransformType keeps
                ' its previous value.
                RecordChange(Changes.ChangeType.OutterRotation, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, selectedBoneName, SelectedContainer, "Outer Rotation")
                If Me.RotationXMesh.MouseIntersectsGeometry(New Vector3(CSng(x), CSng(y), 0), UIRender.Core) Then
                    TransformType = CartesianCoordinateAxis.X
                ElseIf Me.RotationYMesh.MouseIntersectsGeometry(New Vector3(CSng(x), CSng(y), 0), UIRender.Core) Then
                    TransformType = CartesianCoordinateAxis.Y
                ElseIf Me.RotationZMesh.MouseIntersectsGeometry(New Vector3(CSng(x), CSng(y), 0), UIRender.Core) Then
                    TransformType = CartesianCoordinateAxis.Z
                ElseIf Me.RotationXYZMesh.MouseIntersectsGeometry(New Vector3(CSng(x), CSng(y), 0), UIRender.Core) Then
                    TransformType = CartesianCoordinateAxis.XYZ
                Else
                    TransformType = CartesianCoordinateAxis.None
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Difx and Dify are mouse deltas. The button value is compared with "=", so a move with two
    ''' buttons held, such as Left Or Right, matches no branch and changes nothing.
    ''' </summary>
    Private Sub ModifyCameraOnMouseMove(ByVal Difx As Single, ByVal Dify As Single, ByVal x As Integer, ByVal y As Integer, ByVal e As MouseButtons)

        If e = MouseButtons.Left Then
            Select Case NimbusScene.Camera(NimbusScene.SelectedCamera).CameraType
                Case CameraType.None, CameraType.[Static]

                Case CameraType.FirstPerson
                    If Difx <> 0 Then
                        ' Each delta unit is a tenth of a degree, so a Difx of 30 turns the camera
                        ' 3 degrees, about 0.0524 radians.
                        DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), FirstPersonCamera).LookLeftRight(MathAide.DegreeToRadian(Difx * 0.1F))
                        Modified = True
                    End If
                    If Dify <> 0 Then
                        DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), FirstPersonCamera).LookUpDown(MathAide.DegreeToRadian(Dify * 0.1F))
                        Modified = True
                    End If
                Case CameraType.Trackball
                    If Difx = 0 And Dify = 0 Then Exit Select
                    ' Yaw and pitch are applied together in one Rotate call, at the same tenth of
                    ' a degree per delta unit.
                    DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), TrackBallCamera).Rotate(MathAide.DegreeToRadian(Difx * 0.1F), MathAide.DegreeToRadian(Dify * 0.1F))
                    Modified = True

                Case CameraType.Constrained
                    ' Pans a constrained camera by moving Position and Target by the same offset,
                    ' so the view direction stays the same. Each delta unit is 0.01 world units,
                    ' so a Difx of 50 moves 0.5. Both vectors are copied out, shifted and assigned
                    ' back, because changing a Vector3 returned by a property would only change a
                    ' copy.
                    If Difx <> 0 Or Dify <> 0 Then
                        Dim Pos As Vector3
                        Dim Target As Vector3

                        ' The restriction chooses which axes the deltas drive. In X_Z, Difx moves
                        ' X and Dify moves Z. In Y_Z and Z_Y, Difx moves Z and Dify moves Y. In
                        ' X_Y and Y_X, Difx moves X and Dify moves Y. In Z_X, Difx moves X and
                        ' Dify moves Z. Any other restriction moves nothing and leaves Modified
                        ' unchanged.
                        If DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Restriction.RestrictionTemplate = CameraTag.X_Z Then
                            Target = DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Target
                            Pos = DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Position

                            Pos.X += Difx * 0.01F
                            Pos.Z += Dify * 0.01F
                            Target.X += Difx * 0.01F
                            Target.Z += Dify * 0.01F

                            DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Position = Pos
                            DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Target = Target
                            Modified = True

                        ElseIf DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Restriction.RestrictionTemplate = CameraTag.Y_Z Then
                            Dim PosA As Vector3
                            Dim TargetA As Vector3

                            TargetA = DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Target
                            PosA = DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Position

                            PosA.Y += Dify * 0.01F
                            PosA.Z += Difx * 0.01F
                            TargetA.Y += Dify * 0.01F
                            TargetA.Z += Difx * 0.01F

                            DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Position = PosA
                            DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Target = TargetA
                            Modified = True

                        ElseIf DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Restriction.RestrictionTemplate = CameraTag.X_Y Then
                            Dim PosB As Vector3
                            Dim TargetB As Vector3

                            TargetB = DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Target
                            PosB = DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Position

                            PosB.Y += Dify * 0.01F
                            PosB.X += Difx * 0.01F
                            TargetB.Y += Dify * 0.01F
                            TargetB.X += Difx * 0.01F

                            DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Position = PosB
                            DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Target = TargetB
                            Modified = True

                        ElseIf DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Restriction.RestrictionTemplate = CameraTag.Z_X Then
                            Dim PosC As Vector3
                            Dim TargetC As Vector3


                            TargetC = DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Target
                            PosC = DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Position

                            PosC.Z += Dify * 0.01F
                            PosC.X += Difx * 0.01F
                            TargetC.Z += Dify * 0.01F
                            TargetC.X += Difx * 0.01F

                            DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Position = PosC
                            DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Target = TargetC
                            Modified = True

                        ElseIf DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Restriction.RestrictionTemplate = CameraTag.Y_X Then
                            Dim PosE As Vector3
                            Dim TargetE As Vector3

                            TargetE = DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Target
                            PosE = DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Position

                            PosE.X += Difx * 0.01F
                            PosE.Y += Dify * 0.01F
                            TargetE.Y += Dify * 0.01F
                            TargetE.X += Difx * 0.01F

                            DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Position = PosE
                            DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Target = TargetE
                            Modified = True

                        ElseIf DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Restriction.RestrictionTemplate = CameraTag.Z_Y Then
                            Dim PosD As Vector3
                            Dim TargetD As Vector3

                            TargetD = DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Target
                            PosD = DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Position

                            PosD.Y += Dify * 0.01F
                            PosD.Z += Difx * 0.01F
                            TargetD.Y += Dify * 0.01F
                            TargetD.Z += Difx * 0.01F

                            DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Position = PosD
                            DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Target = TargetD
                            Modified = True
                        End If
                    End If
            End Select
        ElseIf e = Windows.Forms.MouseButtons.Right Then
            Select Case NimbusScene.Camera(NimbusScene.SelectedCamera).CameraType
                Case CameraType.None, CameraType.[Static]
                Case CameraType.FirstPerson
                    ' The gate lets a purely horizontal move through, which moves the camera by
                    ' zero yet still sets Modified, because only Dify drives this dolly along the
                    ' forward vector.
                    If Difx = 0 And Dify = 0 Then Exit Select
                    With DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), FirstPersonCamera)
                        .Position += .CameraView.Forward * (Dify * 0.01F)
                        Modified = True
                    End With
                Case CameraType.Trackball
                    If Difx = 0 And Dify = 0 Then Exit Select
                    With DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), TrackBallCamera)
                        Dim CamDist As Single
                        ' The zoom step is scaled by a tenth of the distance to the target, so
                        ' zooming slows near the target. With a distance of 100 and a Dify of 10,
                        ' CamDist is 10 and Zoom gets -1.
                        CamDist = MathAide.Distance(.Position, .Target) * 0.1F
                        .Zoom(-Dify * 0.01F * CamDist)
                        Modified = True
                        ' In a single-line If, every colon-separated statement belongs to the Then
                        ' part. Once the radius falls to 0.01 or less, the target is pushed 50
                        ' units forward, the radius is reset to 50 and the camera is updated, so
                        ' zooming can keep going forward.
                        If .TrackBallRadius <= 0.01F Then .Target += .CameraView.Forward * 50.0F : .TrackBallRadius = 50.0F : .Update()
                    End With
            End Select

        ElseIf e = Windows.Forms.MouseButtons.Middle Then
            Select Case NimbusScene.Camera(NimbusScene.SelectedCamera).CameraType
                Case CameraType.None, CameraType.[Static]

                Case CameraType.FirstPerson
                    If Difx = 0 And Dify = 0 Then Exit Select
                    ' Difx is negated for the first Move argument, and Dify drives the third. At
                    ' 0.01 units per delta unit, a Difx of 20 gives -0.2.
                    DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), FirstPersonCamera).Move(-Difx * 0.01F, 0, Dify * 0.01F)
                    Modified = True
                Case CameraType.Trackball
                    If Difx = 0 And Dify = 0 Then Exit Select
                    With NimbusScene.Camera(NimbusScene.SelectedCamera)
                        Dim CamDist As Single
                        ' Only the target moves here, through the base camera members with no
                        ' cast. The step scales with distance: at a distance of 200 CamDist is 2,
                        ' so a Difx of 10 shifts the target by -1 along Right.
                        CamDist = MathAide.Distance(.Position, .Target) * 0.01F
                        .Target += .CameraView.Right * (-Difx * 0.05F * CamDist)
                        .Target += .CameraView.Up * (Dify * 0.05F * CamDist)
                        Modified = True
                    End With
            End Select
        End If
    End Sub

#End Region

End Class
