' Handles one mouse-drag step for the selected light, particle system or billboard, turning the
' pointer deltas Difx and Dify into changes of position, orientation, size or range according to
' the current MouseOperation and TransformType. Each method reads the selected camera's view Right
' and Up vectors so that screen motion maps onto the camera plane. For single-axis modes it then
' keeps only one component of that mapped delta. All three share form state: the NimbusScene
' selection indexes pick the target, Modified is set after a change is applied, and Dragging is
' cleared on most paths. The light method also refreshes SelectedObjectProperty so the property
' display follows the drag.
Imports System.Windows.Forms
Imports Nimbus

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "用鼠标修改光源参数"

    ''' <summary>
    ''' 在鼠标拖动中修改光源
    ''' </summary>
    Private Sub ModifyLightOnMouseMove(ByVal Difx As Single, ByVal Dify As Single, ByVal x As Integer, ByVal y As Integer, ByVal e As MouseButtons)

        ' MouseOperation decides which light property the drag edits; any other operation leaves
        ' the light untouched.
        Select Case MouseOperation
            '平移操作
            Case MouseOperation.Translate
                Dragging = False

                ' Point and spot lights share identical translate logic. Any other light type is
                ' not moved, though the property display is still refreshed at the end of this
                ' case.
                If NimbusScene.Light(NimbusScene.SelectedObject).LightType = Microsoft.DirectX.Direct3D.LightType.Point Then
                    ' Movement is scaled by the light's distance from the camera, so lights
                    ' farther away move further per pixel of drag. Example: a light 100 units from
                    ' the camera gives backupDis 5, so a Difx of 10 moves it 10 × 0.005 × 5 = 0.25
                    ' units along the camera's Right.
                    Dim backupDis As Single = MathAide.Distance(NimbusScene.Light(NimbusScene.SelectedObject).Position, NimbusScene.Camera(NimbusScene.SelectedCamera).Position) * 0.05F
                    ' backupPos starts as the zero vector and collects only the components that
                    ' the chosen axis allows.
                    Dim backupPos As Vector3
                    If TransformType = CartesianCoordinateAxis.X Then
                        ' The drag is first projected into the camera plane, with Right taking
                        ' horizontal motion and Up taking vertical motion. Dify is negated because
                        ' screen y grows downward. Only the X component is then kept, so the light
                        ' slides along world X.
                        Dim axisDelta As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F * backupDis)
                        axisDelta += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F * backupDis)
                        backupPos.X = axisDelta.X
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Y Then
                        ' The Y axis ignores camera orientation and uses vertical mouse motion
                        ' directly, so dragging upward (negative Dify) raises the light.
                        backupPos.Y = -Dify * 0.005F * backupDis
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Z Then
                        ' This is the same camera-plane projection as the X case, keeping only Z.
                        Dim axisDelta As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F * backupDis)
                        axisDelta += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F * backupDis)
                        backupPos.Z += axisDelta.Z
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.XYZ Then
                        ' Free mode applies the whole camera-plane delta, moving the light
                        ' parallel to the view.
                        backupPos += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F * backupDis)
                        backupPos += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F * backupDis)
                        Modified = True
                    End If
                    ' The offset is added to the current position, so each mouse-move event
                    ' contributes an incremental step rather than an absolute placement.
                    NimbusScene.Light(NimbusScene.SelectedObject).Position += backupPos
                    Modified = True
                ElseIf NimbusScene.Light(NimbusScene.SelectedObject).LightType = Microsoft.DirectX.Direct3D.LightType.Spot Then
                    ' Spot lights use the same distance-scaled translation as point lights above.
                    Dim backupDis As Single = MathAide.Distance(NimbusScene.Light(NimbusScene.SelectedObject).Position, NimbusScene.Camera(NimbusScene.SelectedCamera).Position) * 0.05F
                    Dim backupPos As Vector3
                    If TransformType = CartesianCoordinateAxis.X Then
                        Dim axisDelta As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F * backupDis)
                        axisDelta += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F * backupDis)
                        backupPos.X = axisDelta.X
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Y Then
                        backupPos.Y = -Dify * 0.005F * backupDis
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Z Then
                        Dim axisDelta As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F * backupDis)
                        axisDelta += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F * backupDis)
                        backupPos.Z += axisDelta.Z
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.XYZ Then
                        backupPos += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F * backupDis)
                        backupPos += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (-Dify * 0.005F * backupDis)
                        Modified = True
                    End If
                    NimbusScene.Light(NimbusScene.SelectedObject).Position += backupPos
                    Modified = True
                End If
                ' The property display is refreshed after every translate step, including for
                ' light types that were not moved.
                SelectedObjectProperty.Update()
                '旋转操作
            Case MouseOperation.Rotate
                Dragging = False

                With NimbusScene.Light(NimbusScene.SelectedObject)
                    If TransformType = CartesianCoordinateAxis.X Then
                        Dim backupDelt As Single = Dify
                        ' Per-axis rotation takes whichever mouse delta has the larger magnitude,
                        ' with ties going to Difx. Example: Difx 3 and Dify -5 give backupDelt -5.
                        ' That value is negated to +5 degrees and converted to radians before
                        ' being added.
                        If Math.Max(Math.Abs(Difx), Math.Abs(Dify)) = Math.Abs(Difx) Then
                            backupDelt = Difx
                        End If
                        ' The angle is added in radians straight to the X component of Direction
                        ' rather than rotating the vector about an axis.
                        .Direction += New Vector3(MathAide.DegreeToRadian(-backupDelt), 0, 0)
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Y Then
                        Dim backupDelt As Single = Dify
                        If Math.Max(Math.Abs(Difx), Math.Abs(Dify)) = Math.Abs(Difx) Then
                            backupDelt = Difx
                        End If
                        .Direction += New Vector3(0, MathAide.DegreeToRadian(-backupDelt), 0)
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Z Then
                        Dim backupDelt As Single = Dify
                        If Math.Max(Math.Abs(Difx), Math.Abs(Dify)) = Math.Abs(Difx) Then
                            backupDelt = Difx
                        End If
                        .Direction += New Vector3(0, 0, MathAide.DegreeToRadian(-backupDelt))
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.XYZ Then
                        ' Free rotation nudges Direction along the camera's Right for vertical
                        ' drags and along Up for horizontal drags. Each pixel counts as one
                        ' degree, converted to radians.
                        .Direction += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * MathAide.DegreeToRadian(-Dify)
                        .Direction += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * MathAide.DegreeToRadian(-Difx)
                        Modified = True
                    End If
                    NimbusScene.Light(NimbusScene.SelectedObject).Direction.Normalize()
                End With
                Modified = True
                SelectedObjectProperty.Update()
                '缩放操作
            Case MouseOperation.Scale
                ' Scaling edits cone angles and range only for spot lights. Point lights handle
                ' range in the branch below, and other light types ignore the scale drag.
                If NimbusScene.Light(NimbusScene.SelectedObject).LightType = Microsoft.DirectX.Direct3D.LightType.Spot Then
                    Dragging = False

                    Dim backupPos As Vector3

                    If TransformType = CartesianCoordinateAxis.X Then
                        ' There is no distance scaling here; the raw camera-plane delta is used,
                        ' and only its X component changes the inner cone angle. Example: Difx 20
                        ' with Right along world X adds 0.1 to InnerConeAngle.
                        backupPos = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)
                        backupPos += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * -(Dify * 0.005F)
                        NimbusScene.Light(NimbusScene.SelectedObject).InnerConeAngle += backupPos.X
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Y Then
                        ' The Y axis changes Range by Dify × 0.005, so dragging downward increases
                        ' range. The XYZ case below uses the opposite sign.
                        NimbusScene.Light(NimbusScene.SelectedObject).Range += Dify * 0.005F
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Z Then
                        backupPos = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)
                        backupPos += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * -(Dify * 0.005F)
                        ' The Z component of the camera-plane delta changes the outer cone angle.
                        NimbusScene.Light(NimbusScene.SelectedObject).OuterConeAngle += backupPos.Z
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.XYZ Then
                        ' Free mode splits the drag. Horizontal motion feeds the inner angle
                        ' through Right.X. Vertical motion feeds the outer angle through Up.Z and
                        ' also raises Range when dragging upward.
                        NimbusScene.Light(NimbusScene.SelectedObject).InnerConeAngle += (NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * 0.005F)).X
                        NimbusScene.Light(NimbusScene.SelectedObject).OuterConeAngle += (NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * -(Dify * 0.005F)).Z
                        NimbusScene.Light(NimbusScene.SelectedObject).Range += -(Dify * 0.005F)
                        Modified = True
                    End If
                    SelectedObjectProperty.Update()
                    Modified = True
                ElseIf NimbusScene.Light(NimbusScene.SelectedObject).LightType = Microsoft.DirectX.Direct3D.LightType.Point Then
                    ' For point lights only Range responds to scaling; the X and Z axis modes do
                    ' nothing.
                    If TransformType = CartesianCoordinateAxis.Y Then
                        NimbusScene.Light(NimbusScene.SelectedObject).Range += Dify * 0.005F
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.XYZ Then
                        NimbusScene.Light(NimbusScene.SelectedObject).Range += -Dify * 0.005F
                        Modified = True
                    End If

                    ' A point light's range is kept positive: any result at or below zero is reset
                    ' to 0.01. This clamp is applied on the point-light path only.
                    If NimbusScene.Light(NimbusScene.SelectedObject).Range <= 0.0F Then
                        NimbusScene.Light(NimbusScene.SelectedObject).Range = 0.01F
                    End If
                End If
        End Select

    End Sub

#End Region

#Region "用鼠标修改粒子系统"

    ''' <summary>
    ''' 在鼠标拖动中修改粒子系统
    ''' </summary>
    Private Sub ModifyParticleSystemOnMouseMove(ByVal Difx As Single, ByVal Dify As Single, ByVal x As Integer, ByVal y As Integer, ByVal e As MouseButtons)
        ' The camera axes are read once, up front; all three operations use them to map screen
        ' motion onto the camera plane.
        Dim UpDirection As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up
        Dim RightDirection As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right

        Select Case MouseOperation
            '平移操作
            Case MouseOperation.Translate
                Dragging = False

                With NimbusScene.ParticleSystem(NimbusScene.SelectedObject)
                    ' Translation here is not scaled by camera distance, so each pixel moves the
                    ' particle system 0.005 units along the mapped direction. Example: Difx 40 in
                    ' XYZ mode moves it 0.2 units along Right.
                    Dim backupPos As Vector3
                    If TransformType = CartesianCoordinateAxis.X Then
                        Dim axisDelta As Vector3 = RightDirection * (Difx * 0.005F)
                        axisDelta += UpDirection * -(Dify * 0.005F)
                        backupPos.X = axisDelta.X
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Y Then
                        ' Unlike the light handler, Y here uses +Dify, so dragging downward raises
                        ' the particle system.
                        backupPos.Y = Dify * 0.005F
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Z Then
                        Dim axisDelta As Vector3 = RightDirection * (Difx * 0.005F)
                        axisDelta += UpDirection * -(Dify * 0.005F)
                        backupPos.Z += axisDelta.Z
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.XYZ Then
                        backupPos += RightDirection * (Difx * 0.005F)
                        backupPos += UpDirection * -(Dify * 0.005F)
                        Modified = True
                    End If
                    ' The offset is added to the current position; components not selected by the
                    ' axis stay zero.
                    .Position += backupPos
                End With
                Modified = True
                '旋转操作
            Case MouseOperation.Rotate

                Dragging = False
                With NimbusScene.ParticleSystem(NimbusScene.SelectedObject)
                    If TransformType = CartesianCoordinateAxis.X Then
                        Dim backupDelt As Single = Dify
                        ' Per-axis rotation uses the larger-magnitude delta, with ties going to
                        ' Difx, at one degree per pixel.
                        If Math.Max(Math.Abs(Difx), Math.Abs(Dify)) = Math.Abs(Difx) Then
                            backupDelt = Difx
                        End If
                        ' RX and RZ add the delta unchanged, while RY negates it. The drag
                        ' direction that increases the angle therefore differs between axes.
                        .RX += MathAide.DegreeToRadian(backupDelt)
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Y Then
                        Dim backupDelt As Single = Dify
                        If Math.Max(Math.Abs(Difx), Math.Abs(Dify)) = Math.Abs(Difx) Then
                            backupDelt = Difx
                        End If
                        .RY += MathAide.DegreeToRadian(-backupDelt)
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Z Then
                        Dim backupDelt As Single = Dify
                        If Math.Max(Math.Abs(Difx), Math.Abs(Dify)) = Math.Abs(Difx) Then
                            backupDelt = Difx
                        End If
                        .RZ += MathAide.DegreeToRadian(backupDelt)
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.XYZ Then
                        ' Free rotation adds the camera Right and Up vectors to the Rotation
                        ' vector. They are weighted by the negated vertical and horizontal deltas
                        ' in radians.
                        .Rotation += RightDirection * MathAide.DegreeToRadian(-Dify)
                        .Rotation += UpDirection * MathAide.DegreeToRadian(-Difx)
                        Modified = True
                    End If
                    Modified = True
                End With
                '缩放操作
            Case MouseOperation.Scale

                Dragging = False
                With NimbusScene.ParticleSystem(NimbusScene.SelectedObject)
                    ' Scale uses the same projection as translation, so Y scaling grows when
                    ' dragging downward. Free mode adds the full camera-plane delta to all three
                    ' components.
                    Dim backupScale As Vector3
                    If TransformType = CartesianCoordinateAxis.X Then
                        Dim axisDelta As Vector3 = RightDirection * (Difx * 0.005F)
                        axisDelta += UpDirection * -(Dify * 0.005F)
                        backupScale.X = axisDelta.X
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Y Then
                        backupScale.Y = Dify * 0.005F
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Z Then
                        Dim axisDelta As Vector3 = RightDirection * (Difx * 0.005F)
                        axisDelta += UpDirection * -(Dify * 0.005F)
                        backupScale.Z += axisDelta.Z
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.XYZ Then
                        backupScale += RightDirection * (Difx * 0.005F)
                        backupScale += UpDirection * -(Dify * 0.005F)
                        Modified = True
                    End If
                    ' Scale is changed additively, and nothing here keeps its components positive.
                    .Scale += backupScale
                End With
                Modified = True
        End Select
        Return

    End Sub

#End Region

#Region "用鼠标修改公告板"

    ''' <summary>
    ''' Applies one drag step to the selected billboard in the same way as the particle-system
    ''' handler. The differences are that rotation steps are far smaller and scaling changes only
    ''' Width and Height.
    ''' </summary>
    Private Sub ModifyBillboardOnMouseMove(ByVal Difx As Single, ByVal Dify As Single, ByVal x As Integer, ByVal y As Integer, ByVal e As MouseButtons)
        Dim UpDirection As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up
        Dim RightDirection As Vector3 = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right

        Select Case MouseOperation
            '平移操作
            Case MouseOperation.Translate
                Dragging = False

                With NimbusScene.Billboard(NimbusScene.SelectedObject)
                    Dim backupPos As Vector3
                    If TransformType = CartesianCoordinateAxis.X Then
                        Dim axisDelta As Vector3 = RightDirection * (Difx * 0.005F)
                        axisDelta += UpDirection * -(Dify * 0.005F)
                        backupPos.X = axisDelta.X
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Y Then
                        ' As with particle systems, Y uses +Dify, so dragging downward raises the
                        ' billboard.
                        backupPos.Y = Dify * 0.005F
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Z Then
                        Dim axisDelta As Vector3 = RightDirection * (Difx * 0.005F)
                        axisDelta += UpDirection * -(Dify * 0.005F)
                        backupPos.Z += axisDelta.Z
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.XYZ Then
                        backupPos += RightDirection * (Difx * 0.005F)
                        backupPos += UpDirection * -(Dify * 0.005F)
                        Modified = True
                    End If
                    ' The offset is accumulated onto the current position, one step per mouse-move
                    ' event.
                    .Position += backupPos
                End With
                Modified = True
                '旋转操作
            Case MouseOperation.Rotate

                Dragging = False
                With NimbusScene.Billboard(NimbusScene.SelectedObject)
                    Dim backupRot As Vector3
                    If TransformType = CartesianCoordinateAxis.X Then
                        Dim axisDelta As Vector3 = RightDirection * (Difx * 0.005F)
                        axisDelta += UpDirection * -(Dify * 0.005F)
                        ' The mapped delta is scaled by 0.005 before being treated as degrees.
                        ' Example: Difx 20 with Right along world X gives 0.1 degrees, about
                        ' 0.0017 radians, per event. That is far less than the one degree per
                        ' pixel used for particle systems.
                        backupRot.X = MathAide.DegreeToRadian(axisDelta.X)
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Y Then
                        ' The Y axis again bypasses the camera and uses vertical motion directly,
                        ' scaled by 0.005 and taken as degrees.
                        backupRot.Y = MathAide.DegreeToRadian(Dify * 0.005F)
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Z Then
                        Dim axisDelta As Vector3 = RightDirection * (Difx * 0.005F)
                        axisDelta += UpDirection * -(Dify * 0.005F)
                        backupRot.Z += MathAide.DegreeToRadian(axisDelta.Z)
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.XYZ Then
                        ' Free mode converts each weighted delta to radians before multiplying by
                        ' the camera axis.
                        backupRot += RightDirection * MathAide.DegreeToRadian(Difx * 0.005F)
                        backupRot += UpDirection * MathAide.DegreeToRadian(-(Dify * 0.005F))
                        Modified = True
                    End If
                    ' Rotation receives the increment additively, like Position above.
                    .Rotation += backupRot
                End With
                Modified = True
                '缩放操作
            Case MouseOperation.Scale

                Dragging = False
                With NimbusScene.Billboard(NimbusScene.SelectedObject)
                    Dim backupScale As Vector3
                    ' The size delta is built the same way as the translation delta.
                    If TransformType = CartesianCoordinateAxis.X Then
                        Dim axisDelta As Vector3 = RightDirection * (Difx * 0.005F)
                        axisDelta += UpDirection * -(Dify * 0.005F)
                        backupScale.X = axisDelta.X
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Y Then
                        backupScale.Y = Dify * 0.005F
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.Z Then
                        Dim axisDelta As Vector3 = RightDirection * (Difx * 0.005F)
                        axisDelta += UpDirection * -(Dify * 0.005F)
                        backupScale.Z += axisDelta.Z
                        Modified = True
                    ElseIf TransformType = CartesianCoordinateAxis.XYZ Then
                        backupScale += RightDirection * (Difx * 0.005F)
                        backupScale += UpDirection * -(Dify * 0.005F)
                        Modified = True
                    End If
                    ' Only the Y and X parts of the delta are used, for Height and Width.
                    ' backupScale.Z is never applied, so the Z axis mode leaves the billboard's
                    ' size unchanged.
                    .Height += backupScale.Y
                    .Width += backupScale.X
                End With
                Modified = True
        End Select
        Return

    End Sub

#End Region

End Class
