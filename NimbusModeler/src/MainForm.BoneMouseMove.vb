' Applies one mouse-drag step to the skeleton of the selected scene object. It moves, rotates or
' scales either a named bone or the whole object, depending on MouseOperation, TransformType,
' whether the object's AnimationLayerRoot is in binding pose, and whether selectedBoneName is set.
' Pixel deltas become offsets along the selected camera's right and up vectors, at 0.005 per
' pixel, or become rotation angles in degrees. In binding pose, bone changes are read with
' GetSkinBindingPoseMatrix and written back with SetBoneBindingPoseMatrix. Otherwise the code
' edits an AnimationFrameLayer's TransformationMatrix or World, or the root's World.
Imports Nimbus, Nimbus.MathAide, System.Math
Imports DirectX = Microsoft.DirectX

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Bone Modification Mouse Event Processing"
    ''' <summary>
    ''' Runs once per mouse-move step and changes only Difx and Dify's share of the motion. Each
    ''' call reads the current matrix and writes back a slightly changed one, so repeated calls
    ''' during a drag add up to the full movement.
    ''' </summary>
    Private Sub ModifyBoneOnMouseMove(ByVal Difx As Single, ByVal Dify As Single, ByVal x As Integer, ByVal y As Integer, ByVal e As MouseButtons)
        ' Translation, Rotation, Scale
        Dim moveTrans As Matrix
        ' All of these are locals, so nothing carries over between calls. A single call only adds
        ' the offset or angle from its own Difx/Dify to the stored matrix.
        Dim trans, YawPitchRoll, tempMove, pos As Vector3
        Dim moveDistance As Single
        Dim animFrameLayer As AnimationFrameLayer
        Dim rotation As DirectX.Quaternion
        Dim rotAngle As Single
        ' Only the XYZAxis rotation branches use these two cached camera axes. The translate and
        ' scale branches read the camera's Right and Up again at each use.
        Dim cameraRight As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right
        Dim cameraUp As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up

        ' Each of the three handled operations begins by clearing Dragging. Any other
        ' MouseOperation value falls through without changing the scene.
        Select Case Me.MouseOperation
            Case MouseOperation.Translate
                Me.Dragging = False
                ' Translate edits the animated pose when the root is not in binding pose. The
                ' binding-pose edit is in the Else branch.
                If Not DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).BindingPose Then
                    ' An empty selectedBoneName targets the root ChildBone itself. Otherwise the
                    ' bone is found by name under it.
                    If selectedBoneName <> "" Then
                        animFrameLayer = DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.Find(selectedBoneName)
                    Else
                        animFrameLayer = DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone
                    End If
                    moveTrans = animFrameLayer.TransformationMatrix
                    ' Movement speed grows with the camera's distance to the bone's world
                    ' position, so a drag feels about the same at any zoom. For example, a camera
                    ' 20 units away gives moveDistance 10, and a 10-pixel XYZ drag then moves 10 *
                    ' 0.005 * 10 = 0.5 units along the camera's right. At zero distance the
                    ' product stays zero and the bone does not move.
                    moveDistance = Distance(NimbusScene.Camera(NimbusScene.SelectedCamera).Position, animFrameLayer.CombinedTransformationMatrix.Position)
                    If (moveDistance > 0) Then
                        moveDistance = moveDistance / 2
                    End If
                    ' XAxis builds the full camera-plane offset but keeps only its X component.
                    ' The bone therefore moves along X by however much the drag projects onto X.
                    ' Example: camera right (1,0,0), Difx 20, moveDistance 4 gives trans.X = 0.1 *
                    ' 4 = 0.4.
                    If (TransformType = CartesianCoordinateAxis.XAxis) Then
                        tempMove = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)
                        tempMove += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F)
                        trans.X = tempMove.X * moveDistance
                        Me.Modified = True
                    ElseIf (TransformType = CartesianCoordinateAxis.YAxis) Then
                        ' YAxis uses only the vertical delta, with the sign flipped. Dify -10 with
                        ' moveDistance 4 gives trans.Y = 0.05 * 4 = 0.2.
                        trans.Y = -(Dify * 0.005F) * moveDistance
                        Me.Modified = True
                    ElseIf (TransformType = CartesianCoordinateAxis.ZAxis) Then
                        ' ZAxis works like XAxis but keeps the Z component. That component is
                        ' nonzero only when the camera's right or up vector has some Z.
                        tempMove = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)
                        tempMove += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F)
                        trans.Z += tempMove.Z * moveDistance
                        Me.Modified = True
                    ElseIf (TransformType = CartesianCoordinateAxis.XYZAxis) Then
                        ' XYZAxis moves freely in the camera's view plane, using both right and
                        ' up. The distance scaling is applied to each term.
                        trans += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F) * moveDistance
                        trans += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F) * moveDistance
                        Me.Modified = True
                    End If
                    ' The offset is multiplied on after the bone's existing local transformation,
                    ' so it is added to the matrix's current translation. The result then replaces
                    ' TransformationMatrix.
                    moveTrans *= Matrix.Translation(trans.X, trans.Y, trans.Z)
                    animFrameLayer.TransformationMatrix = moveTrans
                    Me.Modified = True
                Else
                    ' Binding-pose translate. A named bone gets its skin binding matrix shifted.
                    ' With no bone selected, the root World is shifted instead. Neither path
                    ' scales by camera distance, so each pixel is a fixed 0.005 units.
                    If selectedBoneName <> "" Then
                        ' The bone's binding matrix is read, changed locally and written back in
                        ' full by SetBoneBindingPoseMatrix. Editing the returned value alone would
                        ' not update the layer.
                        moveTrans = DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).GetSkinBindingPoseMatrix(selectedBoneName)
                        If (TransformType = CartesianCoordinateAxis.XAxis) Then
                            pos = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)
                            pos += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F)
                            trans.X = pos.X
                            Me.Modified = True
                        ElseIf (TransformType = CartesianCoordinateAxis.YAxis) Then
                            ' This is the same sign rule as the animated YAxis case, but without
                            ' distance scaling. Dify -10 gives trans.Y = 0.05.
                            trans.Y = -(Dify * 0.005F)
                            Me.Modified = True
                        ElseIf (TransformType = CartesianCoordinateAxis.ZAxis) Then
                            pos = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)
                            pos += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F)
                            trans.Z += pos.Z
                            Me.Modified = True
                        ElseIf (TransformType = CartesianCoordinateAxis.XYZAxis) Then
                            trans += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)
                            trans += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F)
                            Me.Modified = True
                        End If
                        moveTrans *= Matrix.Translation(trans.X, trans.Y, trans.Z)
                        DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).SetBoneBindingPoseMatrix(selectedBoneName, moveTrans, False)
                        Me.Modified = True
                    Else
                        If (TransformType = CartesianCoordinateAxis.XAxis) Then
                            tempMove = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)
                            tempMove += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F)
                            trans.X = tempMove.X
                            Me.Modified = True
                        ElseIf (TransformType = CartesianCoordinateAxis.YAxis) Then
                            trans.Y = -(Dify * 0.005F)
                            Me.Modified = True
                        ElseIf (TransformType = CartesianCoordinateAxis.ZAxis) Then
                            tempMove = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)
                            tempMove += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F)
                            trans.Z += tempMove.Z
                            Me.Modified = True
                        ElseIf (TransformType = CartesianCoordinateAxis.XYZAxis) Then
                            trans += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)
                            trans += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F)
                            Me.Modified = True
                        End If
                        ' The whole object is moved by multiplying the translation onto the root's
                        ' World matrix.
                        DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).World *= Matrix.Translation(trans.X, trans.Y, trans.Z)
                        Me.Modified = True
                    End If
                End If

            ' Unlike Translate, this test checks for binding pose first. The animated-pose
            ' rotation is in the outer Else branch.
            Case MouseOperation.Rotate
                Me.Dragging = False
                If DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).BindingPose Then
                    If selectedBoneName <> "" Then
                        moveTrans = DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).GetSkinBindingPoseMatrix(selectedBoneName)
                        YawPitchRoll = New Vector3
                        If (TransformType = CartesianCoordinateAxis.XAxis) Then
                            ' The angle comes from whichever delta has the larger magnitude, read
                            ' as degrees. Ties go to Difx. Example: Difx 3 and Dify -5 give
                            ' rotAngle -5 degrees; Difx 4 and Dify -4 give 4 degrees.
                            rotAngle = Dify
                            If System.Math.Max(Abs(Difx), Abs(Dify)) = Abs(Difx) Then
                                rotAngle = Difx
                            End If
                            ' This rotates about the fixed unit X axis. With DirectX
                            ' Matrix.Multiply(R, M), R is applied before M, so the rotation
                            ' happens in the bone's local frame and the bone's translation stays
                            ' in place.
                            rotation = DirectX.Quaternion.RotationAxis(New DirectX.Vector3(1.0F, 0.0F, 0.0F), DegreeToRadian(rotAngle))
                            moveTrans = DirectX.Matrix.Multiply(DirectX.Matrix.RotationQuaternion(rotation), moveTrans)
                            DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).SetBoneBindingPoseMatrix(selectedBoneName, moveTrans, False)
                            Me.Modified = True
                        ElseIf (TransformType = CartesianCoordinateAxis.YAxis) Then
                            rotAngle = Dify
                            If System.Math.Max(Abs(Difx), Abs(Dify)) = Abs(Difx) Then
                                rotAngle = Difx
                            End If
                            ' This is the same local-frame rotation as the X case, about the unit
                            ' Y axis.
                            rotation = DirectX.Quaternion.RotationAxis(New DirectX.Vector3(0.0F, 1.0F, 0.0F), DegreeToRadian(rotAngle))
                            moveTrans = DirectX.Matrix.Multiply(DirectX.Matrix.RotationQuaternion(rotation), moveTrans)
                            DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).SetBoneBindingPoseMatrix(selectedBoneName, moveTrans, False)
                            Me.Modified = True
                        ElseIf (TransformType = CartesianCoordinateAxis.ZAxis) Then
                            rotAngle = Dify
                            If System.Math.Max(Abs(Difx), Abs(Dify)) = Abs(Difx) Then
                                rotAngle = Difx
                            End If
                            ' This is the same local-frame rotation as the X case, about the unit
                            ' Z axis.
                            rotation = DirectX.Quaternion.RotationAxis(New DirectX.Vector3(0.0F, 0.0F, 1.0F), DegreeToRadian(rotAngle))
                            moveTrans = DirectX.Matrix.Multiply(DirectX.Matrix.RotationQuaternion(rotation), moveTrans)
                            DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).SetBoneBindingPoseMatrix(selectedBoneName, moveTrans, False)
                            Me.Modified = True
                        ElseIf (TransformType = CartesianCoordinateAxis.XYZAxis) Then
                            ' Free rotation weights camera right by Difx and camera up by Dify,
                            ' both in radians, and sums them. The summed vector's Y, X and Z are
                            ' passed as yaw, pitch and roll. Example: camera right (1,0,0), up
                            ' (0,1,0), Difx 10, Dify 0 gives pitch of about 0.1745 rad and zero
                            ' yaw and roll.
                            YawPitchRoll += cameraRight * DegreeToRadian(Difx)
                            YawPitchRoll += cameraUp * DegreeToRadian(Dify)
                            moveTrans = DirectX.Matrix.Multiply(DirectX.Matrix.RotationYawPitchRoll(YawPitchRoll.Y, YawPitchRoll.X, YawPitchRoll.Z), moveTrans)
                            DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).SetBoneBindingPoseMatrix(selectedBoneName, moveTrans, False)
                            Me.Modified = True
                        End If
                        Me.Modified = True
                    Else
                        ' With no bone selected in binding pose, the whole object is rotated. The
                        ' axes come from the current World matrix's Right, Up and Forward rows, so
                        ' each turn is about the object's own axes rather than the world axes.
                        moveTrans = DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).World
                        YawPitchRoll = New Vector3
                        Dim base As Matrix = moveTrans
                        Dim rightVector As Vector3 = base.Right
                        Dim upVector As Vector3 = base.Up
                        Dim forwardVector As Vector3 = base.Forward
                        base = Nothing
                        Dim NewMatrix As Matrix
                        If (TransformType = CartesianCoordinateAxis.XAxis) Then
                            rotAngle = Dify
                            If System.Math.Max(Abs(Difx), Abs(Dify)) = Abs(Difx) Then
                                rotAngle = Difx
                            End If
                            ' This rotates about the object's own right vector. Because the
                            ' rotation is applied before World, position is preserved. The result
                            ' replaces the root World.
                            rotation = DirectX.Quaternion.RotationAxis(rightVector, DegreeToRadian(rotAngle))
                            NewMatrix = DirectX.Matrix.Multiply(DirectX.Matrix.RotationQuaternion(rotation), moveTrans)
                            DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).World = NewMatrix
                            Me.Modified = True
                        ElseIf (TransformType = CartesianCoordinateAxis.YAxis) Then
                            rotAngle = Dify
                            If System.Math.Max(Abs(Difx), Abs(Dify)) = Abs(Difx) Then
                                rotAngle = Difx
                            End If
                            ' This rotates about the object's up vector, in the same way as the X
                            ' case.
                            rotation = DirectX.Quaternion.RotationAxis(upVector, DegreeToRadian(rotAngle))
                            NewMatrix = DirectX.Matrix.Multiply(DirectX.Matrix.RotationQuaternion(rotation), moveTrans)
                            DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).World = NewMatrix
                            Me.Modified = True
                        ElseIf (TransformType = CartesianCoordinateAxis.ZAxis) Then
                            rotAngle = Dify
                            If System.Math.Max(Abs(Difx), Abs(Dify)) = Abs(Difx) Then
                                rotAngle = Difx
                            End If
                            ' This rotates about the object's forward vector, in the same way as
                            ' the X case.
                            rotation = DirectX.Quaternion.RotationAxis(forwardVector, DegreeToRadian(rotAngle))
                            NewMatrix = DirectX.Matrix.Multiply(DirectX.Matrix.RotationQuaternion(rotation), moveTrans)
                            DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).World = NewMatrix
                            Me.Modified = True
                        ElseIf (TransformType = CartesianCoordinateAxis.XYZAxis) Then
                            ' This uses the same camera-based yaw/pitch/roll as the binding-pose
                            ' bone case, applied to the root World.
                            YawPitchRoll += cameraRight * DegreeToRadian(Difx)
                            YawPitchRoll += cameraUp * DegreeToRadian(Dify)
                            NewMatrix = DirectX.Matrix.Multiply(DirectX.Matrix.RotationYawPitchRoll(YawPitchRoll.Y, YawPitchRoll.X, YawPitchRoll.Z), moveTrans)
                            DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).World = NewMatrix
                            Me.Modified = True
                        End If
                        Me.Modified = True
                    End If
                Else
                    ' Animated-pose rotation edits the bone's TransformationMatrix. The root
                    ' ChildBone is used when no name is selected.
                    Dim chdBone As AnimationFrameLayer
                    If selectedBoneName <> "" Then
                        chdBone = DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.Find(selectedBoneName)
                    Else
                        chdBone = DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone
                    End If
                    moveTrans = chdBone.TransformationMatrix
                    tempMove = New Vector3
                    If (TransformType = CartesianCoordinateAxis.XAxis) Then
                        rotAngle = Dify
                        If System.Math.Max(Abs(Difx), Abs(Dify)) = Abs(Difx) Then
                            rotAngle = Difx
                        End If
                        Dim NewMatrix As Matrix

                        ' The rotation axes here come from the bone's current matrix rows. XAxis
                        ' uses Forward, YAxis uses Right and ZAxis uses Up. The axes therefore
                        ' follow the bone as it turns.
                        rotation = DirectX.Quaternion.RotationAxis(moveTrans.Forward, DegreeToRadian(rotAngle))
                        NewMatrix = DirectX.Matrix.Multiply(DirectX.Matrix.RotationQuaternion(rotation), moveTrans)
                        chdBone.TransformationMatrix = NewMatrix
                        Me.Modified = True
                    ElseIf (TransformType = CartesianCoordinateAxis.YAxis) Then
                        rotAngle = Dify
                        If System.Math.Max(Abs(Difx), Abs(Dify)) = Abs(Difx) Then
                            rotAngle = Difx
                        End If
                        Dim NewMatrix As Matrix

                        ' Rotates about the matrix's Right row. The angle is chosen by the same
                        ' dominant-delta rule as above.
                        rotation = DirectX.Quaternion.RotationAxis(moveTrans.Right, DegreeToRadian(rotAngle))
                        NewMatrix = DirectX.Matrix.Multiply(DirectX.Matrix.RotationQuaternion(rotation), moveTrans)
                        chdBone.TransformationMatrix = NewMatrix
                        Me.Modified = True
                    ElseIf (TransformType = CartesianCoordinateAxis.ZAxis) Then
                        rotAngle = Dify
                        If System.Math.Max(Abs(Difx), Abs(Dify)) = Abs(Difx) Then
                            rotAngle = Difx
                        End If
                        Dim NewMatrix As Matrix

                        ' Rotates about the matrix's Up row. The angle is chosen by the same
                        ' dominant-delta rule as above.
                        rotation = DirectX.Quaternion.RotationAxis(moveTrans.Up, DegreeToRadian(rotAngle))
                        NewMatrix = DirectX.Matrix.Multiply(DirectX.Matrix.RotationQuaternion(rotation), moveTrans)
                        chdBone.TransformationMatrix = NewMatrix
                        Me.Modified = True
                    ElseIf (TransformType = CartesianCoordinateAxis.XYZAxis) Then
                        ' This is the same camera-derived yaw/pitch/roll composition as the
                        ' binding-pose case, here applied to the animated bone.
                        tempMove += cameraRight * DegreeToRadian(Difx)
                        tempMove += cameraUp * DegreeToRadian(Dify)
                        Dim sca As Matrix
                        sca = DirectX.Matrix.Multiply(DirectX.Matrix.RotationYawPitchRoll(tempMove.Y, tempMove.X, tempMove.Z), moveTrans)
                        chdBone.TransformationMatrix = sca
                        Me.Modified = True
                    End If
                    Me.Modified = True
                End If

            ' Scale treats the camera-plane offset as an amount to add to scale factors, not to
            ' positions.
            Case MouseOperation.Scale
                Me.Dragging = False
                ' Scaling
                If DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).BindingPose Then
                    ' In binding pose, the offset is added to the binding matrix's ScaleComponents
                    ' and the whole matrix is written back. Example: XYZAxis with camera right
                    ' (1,0,0), Difx 20 and Dify 0 raises X scale by 0.1.
                    moveTrans = DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).GetSkinBindingPoseMatrix(selectedBoneName)
                    If (TransformType = CartesianCoordinateAxis.XAxis) Then
                        pos = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)
                        pos += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F)
                        trans.X = pos.X
                        Me.Modified = True
                    ElseIf (TransformType = CartesianCoordinateAxis.YAxis) Then
                        ' Unlike translation, the Y scale delta is not negated here. A positive
                        ' Dify increases Y scale; for example, Dify 10 adds 0.05.
                        trans.Y = Dify * 0.005F
                        Me.Modified = True
                    ElseIf (TransformType = CartesianCoordinateAxis.ZAxis) Then
                        pos = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)
                        pos += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F)
                        trans.Z += pos.Z
                        Me.Modified = True
                    ElseIf (TransformType = CartesianCoordinateAxis.XYZAxis) Then
                        ' XYZAxis adds the full camera-plane offset to all three scale factors.
                        ' This can raise one factor and lower another.
                        trans += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)
                        trans += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F)
                        Me.Modified = True
                    End If
                    ' The offset is applied through the ScaleComponents property of the local
                    ' copy. SetBoneBindingPoseMatrix then stores the result.
                    moveTrans.ScaleComponents += trans
                    DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).SetBoneBindingPoseMatrix(selectedBoneName, moveTrans, False)
                    Me.Modified = True
                Else
                    ' The animated-pose scale edits the bone's World matrix, not its
                    ' TransformationMatrix.
                    Dim chdBone As AnimationFrameLayer
                    If selectedBoneName <> "" Then
                        chdBone = DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.Find(selectedBoneName)
                    Else
                        chdBone = DirectCast(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone
                    End If
                    If (TransformType = CartesianCoordinateAxis.XAxis) Then
                        pos = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)
                        pos += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F)
                        tempMove.X = pos.X
                        Me.Modified = True
                    ElseIf (TransformType = CartesianCoordinateAxis.YAxis) Then
                        ' As in the binding-pose branch, a positive Dify grows Y scale here
                        ' without any sign flip.
                        tempMove.Y = Dify * 0.005F
                        Me.Modified = True
                    ElseIf (TransformType = CartesianCoordinateAxis.ZAxis) Then
                        pos = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)
                        pos += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F)
                        tempMove.Z += pos.Z
                        Me.Modified = True
                    ElseIf (TransformType = CartesianCoordinateAxis.XYZAxis) Then
                        tempMove += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)
                        tempMove += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F)
                        Me.Modified = True
                    End If
                    ' World is split into rotation, scale and position, and then rebuilt in
                    ' rotation, scale, translation order with the increased scale. The bone keeps
                    ' its orientation and position. Example: scale (1,1,1) plus tempMove (0.1,0,0)
                    ' gives Scaling(1.1,1,1).
                    With chdBone.World
                        moveTrans = Matrix.RotationQuaternion(.QuaternionRotation)
                        moveTrans = Matrix.Multiply(moveTrans, Matrix.Scaling(.ScaleComponents + tempMove))
                        moveTrans = Matrix.Multiply(moveTrans, Matrix.Translation(.Position))
                    End With
                    ' The rebuilt matrix replaces the bone's World. Until this assignment the bone
                    ' is unchanged, because the With block only reads World.
                    chdBone.World = moveTrans
                    Me.Modified = True
                End If

        End Select
    End Sub
#End Region

End Class
