' Lets the user edit animation meshes by dragging with the mouse: selected vertices are moved,
' rotated or scaled by rewriting their positions inside each mesh's Original vertex buffer.
' ModifyVerticesOnMouseMove receives each mouse move and passes left-button drags without Shift
' either to the geometry handler or to ModifyAnimationVerticesOnMouseMove. That routine branches
' on the form's MouseOperation and TransformType. It turns the mouse deltas Difx and Dify into an
' offset, angle or scale factor using the selected camera's right and up vectors. It then visits
' every enabled, selected entry of VertexWeightModifyMeches, locking its buffer, walking it one
' vertex stride at a time and rewriting the first three Singles of each selected vertex. If any
' vertex changed, it calls RebuildAnimationRepresentationModifyVertices and sets the form's
' Modified flag.
Imports System.Drawing.Bitmap
Imports System.Math
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports NimbusOBJLoader
Imports Nimbus3DSLoader
Imports Nimbus
Imports System.ComponentModel
Imports NimbusModeler.Condition

Partial Public Class MainForm

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Applies one mouse-move step of the current MouseOperation to the selected animation
    ''' vertices. Each branch reads the current buffer contents and adds to them, so consecutive
    ''' calls build on each other instead of being measured from where the drag began.
    ''' </summary>
    Private Sub ModifyAnimationVerticesOnMouseMove(ByVal Difx As Single, ByVal Dify As Single, ByVal x As Integer, ByVal y As Integer, ByVal e As System.Windows.Forms.MouseButtons)
        Dim CurCameraRightVector As Nimbus.Vector3
        Dim CurCameraUpVector As Nimbus.Vector3
        Dim CurCameraPos As Nimbus.Vector3
        ' The camera vectors are copied once, so every vertex in this call moves in the same
        ' screen-aligned frame. The camera position is used to scale moves by each vertex's
        ' distance from the eye.
        With NimbusScene.Camera(NimbusScene.SelectedCamera)
            CurCameraUpVector = .CameraView.Up
            CurCameraRightVector = .CameraView.Right
            CurCameraPos = .Position
        End With

        ' Passed to GraphicsStream.Read so that each call returns one 4-byte Single. Three reads
        ' consume 12 bytes, which the seek-back and stride arithmetic below rely on.
        Dim ReturnType As Type = GetType(Single)

        '拖曳对象时,先暂时停止循环
        Select Case MouseOperation

            ' Translate moves selected vertices along one world axis (X, Y or Z) or, for XYZ,
            ' within the camera's view plane.
            Case MouseOperation.Translate '移动模式
                Dragging = False

                ' This local flag is separate from the form's Me.Modified. It becomes True only
                ' when at least one selected vertex is rewritten, so the rebuild at the end is
                ' skipped when nothing matched.
                Dim Modified As Boolean
                If TransformType = CartesianCoordinateAxis.X Then
                    Dim TDPointNew As Nimbus.Vector3
                    ' The mouse deltas are projected onto the camera's screen axes at 0.005 units
                    ' per pixel, and only the X component is used below. Example: Difx = 10 and
                    ' Dify = 0 with Right = (1,0,0) gives TDPointNew.X = -0.05.
                    TDPointNew = CurCameraRightVector * (-Difx * 0.005F)
                    TDPointNew += CurCameraUpVector * (-Dify * 0.005F)

                    Dim XRatio As Single '随着调整,远处的点变化大,近处的点变化小
                    For iMeshIndex As Integer = 0 To VertexWeightModifyMeches.Length - 1 Step 1
                        '动画也修改网格
                        If VertexWeightModifyMeches(iMeshIndex).Enabled = True AndAlso VertexWeightModifyMeches(iMeshIndex).Selected = True Then
                            ' A lock flag of 0 gives a writable lock, and the stream starts at
                            ' vertex 0. The matching UnlockVertexBuffer comes after the vertex
                            ' loop.
                            Dim OriginalGS As GraphicsStream = VertexWeightModifyMeches(iMeshIndex).Original.LockVertexBuffer(0)
                            ' The sign is flipped for meshes without SkinInfo, so skinned and
                            ' unskinned meshes get opposite signs for the same offset. Continuing
                            ' the example, an unskinned mesh gets XRatio = 0.05 and a skinned one
                            ' gets -0.05.
                            If VertexWeightModifyMeches(iMeshIndex).SkinInfo Is Nothing Then
                                XRatio = -TDPointNew.X
                            Else
                                XRatio = TDPointNew.X
                            End If
                            ' Every branch leaves the stream at the start of the next vertex,
                            ' which keeps Vertices(i).Selected aligned with the i-th vertex in the
                            ' buffer.
                            For iVertexIndex As Integer = 0 To VertexWeightModifyMeches(iMeshIndex).Original.NumberVertices - 1 Step 1
                                If VertexWeightModifyMeches(iMeshIndex).Vertices(iVertexIndex).Selected = True Then
                                    ' The position is taken as the first 12 bytes (three Singles)
                                    ' of the vertex, and reading them advances the stream past
                                    ' them.
                                    Dim TDPoint As New Nimbus.Vector3(OriginalGS.Read(ReturnType), OriginalGS.Read(ReturnType), OriginalGS.Read(ReturnType))
                                    ' This is one tenth of the distance to the camera, so far
                                    ' vertices move further than near ones for the same drag.
                                    ' Example: a vertex 20 units away gives Distance = 2, and with
                                    ' XRatio = 0.05 its X grows by 0.1.
                                    Dim Distance As Single = MathAide.Distance(TDPoint, CurCameraPos) * 0.1F
                                    TDPoint.X += XRatio * Distance

                                    ' Steps back over the three Singles just read, so the new
                                    ' position overwrites them in place.
                                    OriginalGS.Position -= 12
                                    OriginalGS.Write(TDPoint.X)
                                    OriginalGS.Write(TDPoint.Y)
                                    OriginalGS.Write(TDPoint.Z)

                                    Modified = True

                                    ' The 12 position bytes have just been written, so only the
                                    ' rest of this vertex's stride is skipped to reach the next
                                    ' vertex.
                                    OriginalGS.Position += VertexWeightModifyMeches(iMeshIndex).Original.NumberBytesPerVertex - 12
                                Else
                                    ' Unselected vertices are skipped whole without reading any
                                    ' bytes.
                                    OriginalGS.Position += VertexWeightModifyMeches(iMeshIndex).Original.NumberBytesPerVertex
                                End If
                            Next
                            ' Unlocking commits the written positions before the next mesh's
                            ' buffer is locked.
                            VertexWeightModifyMeches(iMeshIndex).Original.UnlockVertexBuffer()
                            OriginalGS.Dispose()
                            OriginalGS = Nothing
                        End If
                    Next
                ElseIf TransformType = CartesianCoordinateAxis.Y Then
                    ' Unlike the X and Z branches, the horizontal delta is not negated here.
                    Dim TDPointNew As Nimbus.Vector3
                    TDPointNew = CurCameraRightVector * (Difx * 0.005F)
                    TDPointNew += CurCameraUpVector * (-Dify * 0.005F)
                    ' YRatio has the same sign for skinned and unskinned meshes. Example: Dify =
                    ' 10 with Up = (0,1,0) and a Right vector with no Y part gives YRatio = -0.05.
                    Dim YRatio As Single = TDPointNew.Y

                    For iMeshIndex As Integer = 0 To VertexWeightModifyMeches.Length - 1 Step 1
                        '动画时选择的面片 
                        If VertexWeightModifyMeches(iMeshIndex).Enabled = True AndAlso VertexWeightModifyMeches(iMeshIndex).Selected = True Then
                            Dim OriginalGS As GraphicsStream = VertexWeightModifyMeches(iMeshIndex).Original.LockVertexBuffer(0)

                            For iVertexIndex As Integer = 0 To VertexWeightModifyMeches(iMeshIndex).Original.NumberVertices - 1 Step 1
                                If VertexWeightModifyMeches(iMeshIndex).Vertices(iVertexIndex).Selected = True Then
                                    Dim TDPoint As New Nimbus.Vector3(OriginalGS.Read(ReturnType), OriginalGS.Read(ReturnType), OriginalGS.Read(ReturnType))
                                    Dim Distance As Single = MathAide.Distance(TDPoint, CurCameraPos) * 0.1F
                                    ' Only Y changes; X and Z are written back exactly as they
                                    ' were read.
                                    TDPoint.Y += YRatio * Distance

                                    OriginalGS.Position -= 12
                                    OriginalGS.Write(TDPoint.X)
                                    OriginalGS.Write(TDPoint.Y)
                                    OriginalGS.Write(TDPoint.Z)

                                    Modified = True

                                    OriginalGS.Position += VertexWeightModifyMeches(iMeshIndex).Original.NumberBytesPerVertex - 12
                                Else
                                    OriginalGS.Position += VertexWeightModifyMeches(iMeshIndex).Original.NumberBytesPerVertex
                                End If
                            Next
                            VertexWeightModifyMeches(iMeshIndex).Original.UnlockVertexBuffer()
                            OriginalGS.Dispose()
                            OriginalGS = Nothing
                        End If
                    Next
                ElseIf TransformType = CartesianCoordinateAxis.Z Then
                    ' Built the same way as in the X branch, but only the Z component is used.
                    ' That component is nonzero only when the camera's Right or Up vector has a Z
                    ' part.
                    Dim TDPointNew As Nimbus.Vector3
                    TDPointNew = CurCameraRightVector * (-Difx * 0.005F)
                    TDPointNew += CurCameraUpVector * (-Dify * 0.005F)
                    Dim ZRatio As Single
                    For iMeshIndex As Integer = 0 To VertexWeightModifyMeches.Length - 1 Step 1
                        '动画时选择的面片
                        If VertexWeightModifyMeches(iMeshIndex).Enabled = True AndAlso VertexWeightModifyMeches(iMeshIndex).Selected = True Then
                            Dim OriginalGS As GraphicsStream = VertexWeightModifyMeches(iMeshIndex).Original.LockVertexBuffer(0)
                            ' Same sign rule as the X branch: the Z offset is negated for meshes
                            ' without SkinInfo.
                            If VertexWeightModifyMeches(iMeshIndex).SkinInfo Is Nothing Then
                                ZRatio = -TDPointNew.Z
                            Else
                                ZRatio = TDPointNew.Z
                            End If
                            For iVertexIndex As Integer = 0 To VertexWeightModifyMeches(iMeshIndex).Original.NumberVertices - 1 Step 1
                                If VertexWeightModifyMeches(iMeshIndex).Vertices(iVertexIndex).Selected = True Then
                                    Dim TDPoint As New Nimbus.Vector3(OriginalGS.Read(ReturnType), OriginalGS.Read(ReturnType), OriginalGS.Read(ReturnType))
                                    Dim Distance As Single = MathAide.Distance(TDPoint, CurCameraPos) * 0.1F
                                    TDPoint.Z += ZRatio * Distance

                                    OriginalGS.Position -= 12
                                    OriginalGS.Write(TDPoint.X)
                                    OriginalGS.Write(TDPoint.Y)
                                    OriginalGS.Write(TDPoint.Z)

                                    Modified = True

                                    OriginalGS.Position += VertexWeightModifyMeches(iMeshIndex).Original.NumberBytesPerVertex - 12
                                Else
                                    OriginalGS.Position += VertexWeightModifyMeches(iMeshIndex).Original.NumberBytesPerVertex
                                End If
                            Next
                            VertexWeightModifyMeches(iMeshIndex).Original.UnlockVertexBuffer()
                            OriginalGS.Dispose()
                            OriginalGS = Nothing
                        End If
                    Next
                ElseIf TransformType = CartesianCoordinateAxis.XYZ Then
                    ' XYZ moves vertices within the camera's view plane instead of along one axis.
                    ' It uses the raw deltas rather than a projected offset.
                    Dim XRatio As Single
                    Dim YRatio As Single
                    For iMeshIndex As Integer = 0 To VertexWeightModifyMeches.Length - 1 Step 1
                        '动画时选择的面片
                        If VertexWeightModifyMeches(iMeshIndex).Enabled = True AndAlso VertexWeightModifyMeches(iMeshIndex).Selected = True Then
                            Dim OriginalGS As GraphicsStream = VertexWeightModifyMeches(iMeshIndex).Original.LockVertexBuffer(0)
                            ' Only the sign of XRatio depends on SkinInfo; YRatio is the same for
                            ' both kinds of mesh.
                            If VertexWeightModifyMeches(iMeshIndex).SkinInfo Is Nothing Then
                                YRatio = Dify * 0.005F
                                XRatio = -(Difx * 0.005F)
                            Else
                                YRatio = Dify * 0.005F
                                XRatio = Difx * 0.005F
                            End If
                            For iVertexIndex As Integer = 0 To VertexWeightModifyMeches(iMeshIndex).Original.NumberVertices - 1 Step 1
                                If VertexWeightModifyMeches(iMeshIndex).Vertices(iVertexIndex).Selected = True Then
                                    Dim TDPoint As New Nimbus.Vector3(OriginalGS.Read(ReturnType), OriginalGS.Read(ReturnType), OriginalGS.Read(ReturnType))
                                    Dim Distance As Single = MathAide.Distance(TDPoint, CurCameraPos) * 0.1F
                                    ' Subtracting along Right and Up keeps the move parallel to
                                    ' the screen. Example: an unskinned mesh with Difx = 10 and
                                    ' Distance = 2 gets XRatio = -0.05, so the vertex moves 0.1
                                    ' units along Right.
                                    TDPoint -= CurCameraRightVector * (XRatio * Distance)
                                    TDPoint -= CurCameraUpVector * (YRatio * Distance)

                                    OriginalGS.Position -= 12
                                    OriginalGS.Write(TDPoint.X)
                                    OriginalGS.Write(TDPoint.Y)
                                    OriginalGS.Write(TDPoint.Z)

                                    Modified = True

                                    OriginalGS.Position += VertexWeightModifyMeches(iMeshIndex).Original.NumberBytesPerVertex - 12
                                Else
                                    OriginalGS.Position += VertexWeightModifyMeches(iMeshIndex).Original.NumberBytesPerVertex
                                End If
                            Next
                            VertexWeightModifyMeches(iMeshIndex).Original.UnlockVertexBuffer()
                            OriginalGS.Dispose()
                            OriginalGS = Nothing
                        End If
                    Next
                End If
                ' The rebuild runs once per call, after every mesh has been unlocked, so it sees
                ' all the written positions.
                If Modified Then
                    RebuildAnimationRepresentationModifyVertices()
                    Me.Modified = True
                End If
            ' Rotate turns selected vertices about a shared pivot. The angle is one degree per
            ' pixel of mouse delta, converted to radians.
            Case MouseOperation.Rotate '旋转模式
                Dragging = False
                ' Starts at zero in every component, so only the angle for the matching axis
                ' becomes nonzero; in XYZ all three components can be set.
                Dim AnimAngle As Nimbus.Vector3
                If TransformType = CartesianCoordinateAxis.X Then
                    ' Vertical mouse motion drives the X and Z rotations and horizontal motion
                    ' drives Y, with a different sign for each axis.
                    AnimAngle.X = -MathAide.DegreeToRadian(Dify)
                    ' Me.Modified is set as soon as the axis matches, before any vertex is
                    ' checked.
                    Me.Modified = True
                ElseIf TransformType = CartesianCoordinateAxis.Y Then
                    AnimAngle.Y = MathAide.DegreeToRadian(-Difx)
                    Me.Modified = True
                ElseIf TransformType = CartesianCoordinateAxis.Z Then
                    AnimAngle.Z = MathAide.DegreeToRadian(Dify)
                    Me.Modified = True
                ElseIf TransformType = CartesianCoordinateAxis.XYZ Then
                    ' Camera Right is weighted by the vertical delta and Up by the horizontal
                    ' delta, then both are summed into one vector. Its components serve as the
                    ' three Euler angles below.
                    AnimAngle += CurCameraRightVector * MathAide.DegreeToRadian(-Dify)
                    AnimAngle += CurCameraUpVector * MathAide.DegreeToRadian(-Difx)

                    Me.Modified = True
                End If

                ' Yaw takes the Y angle, pitch the X angle and roll the Z angle, matching the
                ' component each branch above fills in.
                Dim MatrixRotate As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.RotationYawPitchRoll(AnimAngle.Y, AnimAngle.X, AnimAngle.Z)
                ' The pivot is read once, so every vertex in this call turns about the same point.
                Dim AnimSelectedFacesCenter As Microsoft.DirectX.Vector3 = AnimSelectedFacesCenterHelper
                Dim MatrixTranslateToCenter As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.Translation(AnimSelectedFacesCenter)
                Dim MatrixTranslateFromCenter As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.Translation(-AnimSelectedFacesCenter)

                Dim Modified As Boolean
                For iMeshIndex As Integer = 0 To VertexWeightModifyMeches.Length - 1 Step 1
                    '动画时选择的面片
                    If VertexWeightModifyMeches(iMeshIndex).Enabled = True AndAlso VertexWeightModifyMeches(iMeshIndex).Selected = True Then
                        Dim OriginalGS As GraphicsStream = VertexWeightModifyMeches(iMeshIndex).Original.LockVertexBuffer(0)
                        For iVertexIndex As Integer = 0 To VertexWeightModifyMeches(iMeshIndex).Original.NumberVertices - 1 Step 1
                            If VertexWeightModifyMeches(iMeshIndex).Vertices(iVertexIndex).Selected = True Then
                                ' This branch uses the DirectX vector type so it can be
                                ' transformed directly by the DirectX matrices above.
                                Dim TDPoint As New Microsoft.DirectX.Vector3(OriginalGS.Read(ReturnType), OriginalGS.Read(ReturnType), OriginalGS.Read(ReturnType))
                                ' Order matters: shift so the pivot sits at the origin, rotate,
                                ' then shift back. Rotating first would swing the vertices about
                                ' the world origin instead. Example: a vertex 1 unit from the
                                ' pivot is still 1 unit from it after any angle.
                                TDPoint = Microsoft.DirectX.Vector3.TransformCoordinate(TDPoint, MatrixTranslateFromCenter)
                                TDPoint = Microsoft.DirectX.Vector3.TransformCoordinate(TDPoint, MatrixRotate)
                                TDPoint = Microsoft.DirectX.Vector3.TransformCoordinate(TDPoint, MatrixTranslateToCenter)

                                OriginalGS.Position -= 12
                                OriginalGS.Write(TDPoint.X)
                                OriginalGS.Write(TDPoint.Y)
                                OriginalGS.Write(TDPoint.Z)

                                Modified = True

                                OriginalGS.Position += VertexWeightModifyMeches(iMeshIndex).Original.NumberBytesPerVertex - 12
                            Else
                                OriginalGS.Position += VertexWeightModifyMeches(iMeshIndex).Original.NumberBytesPerVertex
                            End If
                        Next
                        VertexWeightModifyMeches(iMeshIndex).Original.UnlockVertexBuffer()
                        OriginalGS.Dispose()
                        OriginalGS = Nothing
                    End If
                Next

                If Modified Then
                    RebuildAnimationRepresentationModifyVertices()
                    Me.Modified = True
                End If
            ' Scale makes two passes over the selected vertices: a read-only pass that measures
            ' them, then a write pass that applies the scale.
            Case MouseOperation.Scale '缩放模式
                Dragging = False
                Dim AnimScale As Nimbus.Vector3
                ' Collects the positions of every selected vertex across all selected meshes, so
                ' the bounding sphere below covers the whole selection.
                Dim VertexList As New List(Of CustomVertex.PositionOnly)
                For iMeshIndex As Integer = 0 To VertexWeightModifyMeches.Length - 1 Step 1
                    '动画时选择的面片
                    If VertexWeightModifyMeches(iMeshIndex).Enabled = True AndAlso VertexWeightModifyMeches(iMeshIndex).Selected = True Then
                        ' A read-only lock is enough because this pass only measures. The stream
                        ' still has to be advanced by the stride for every vertex.
                        Dim ImmediateGS As GraphicsStream = VertexWeightModifyMeches(iMeshIndex).Original.LockVertexBuffer(LockFlags.ReadOnly)
                        For iVertexIndex As Integer = 0 To VertexWeightModifyMeches(iMeshIndex).Original.NumberVertices - 1 Step 1
                            If VertexWeightModifyMeches(iMeshIndex).Vertices(iVertexIndex).Selected = True Then
                                Dim CV As New Microsoft.DirectX.Vector3(ImmediateGS.Read(ReturnType), ImmediateGS.Read(ReturnType), ImmediateGS.Read(ReturnType))
                                VertexList.Add(New CustomVertex.PositionOnly(CV))
                                ' Nothing is written here, so there is no step back; the remainder
                                ' of the stride is skipped directly.
                                ImmediateGS.Position += VertexWeightModifyMeches(iMeshIndex).Original.NumberBytesPerVertex - 12
                            Else
                                ImmediateGS.Position += VertexWeightModifyMeches(iMeshIndex).Original.NumberBytesPerVertex
                            End If
                        Next
                        VertexWeightModifyMeches(iMeshIndex).Original.UnlockVertexBuffer()
                        ImmediateGS.Dispose()
                        ImmediateGS = Nothing
                    End If
                Next
                Dim BoundingBallCenter As Microsoft.DirectX.Vector3
                ' The radius is measured before any vertex is scaled, and it makes the scale speed
                ' proportional to the size of the selection. Example: on the Y axis, a radius of 2
                ' and Dify = -1 give AnimScale.Y = 0.2, a factor of 1.2.
                Dim BoundingBallRadius As Single = Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingSphere(VertexList.ToArray, Microsoft.DirectX.Direct3D.VertexFormats.Position, BoundingBallCenter)

                If TransformType = CartesianCoordinateAxis.X Then
                    Dim SRPoint As Nimbus.Vector3
                    ' The X and Z branches project the deltas onto the camera's screen axes at 1%
                    ' of the radius per pixel and keep only the matching world component. Example:
                    ' radius 2, Difx = 5, Dify = 0 and Right = (1,0,0) give AnimScale.X = 0.1, a
                    ' factor of 1.1.
                    SRPoint = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * (BoundingBallRadius * 0.01F))
                    SRPoint += -NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (Dify * (BoundingBallRadius * 0.01F))
                    AnimScale.X = SRPoint.X
                ElseIf TransformType = CartesianCoordinateAxis.Y Then
                    ' Y uses only the vertical delta, at ten times the rate of the X and Z
                    ' branches.
                    AnimScale.Y = -(Dify * (BoundingBallRadius * 0.1F))
                ElseIf TransformType = CartesianCoordinateAxis.Z Then
                    Dim SRPoint As Nimbus.Vector3
                    SRPoint = NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * (Difx * (BoundingBallRadius * 0.01F))
                    SRPoint += -NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * (Dify * (BoundingBallRadius * 0.01F))
                    AnimScale.Z = SRPoint.Z
                ElseIf TransformType = CartesianCoordinateAxis.XYZ Then
                    ' In XYZ the deltas also pass through DegreeToRadian, and all three components
                    ' can be nonzero. This gives a non-uniform scale whose weights follow the
                    ' camera's Right and Up vectors.
                    AnimScale += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Right * MathAide.DegreeToRadian(-Dify * (BoundingBallRadius * 0.1F))
                    AnimScale += NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView.Up * MathAide.DegreeToRadian(-Difx * (BoundingBallRadius * 0.1F))
                End If

                ' Only the component of the chosen axis is assigned above, and each one starts at
                ' zero, so each factor is one plus its component. No translation to a center is
                ' applied, unlike rotation.
                Dim MatrixScale As Nimbus.Matrix = Nimbus.Matrix.Scaling(1.0F + AnimScale.X, 1.0F + AnimScale.Y, 1.0F + AnimScale.Z)

                ' The write pass walks the same buffers and selection flags as the measuring pass,
                ' so it scales exactly the vertices that were measured.
                Dim Modified As Boolean
                For iMeshIndex As Integer = 0 To VertexWeightModifyMeches.Length - 1 Step 1
                    '动画时选择的面片
                    If VertexWeightModifyMeches(iMeshIndex).Enabled = True AndAlso VertexWeightModifyMeches(iMeshIndex).Selected = True Then
                        Dim OriginalGS As GraphicsStream = VertexWeightModifyMeches(iMeshIndex).Original.LockVertexBuffer(0)
                        For iVertexIndex As Integer = 0 To VertexWeightModifyMeches(iMeshIndex).Original.NumberVertices - 1 Step 1
                            If VertexWeightModifyMeches(iMeshIndex).Vertices(iVertexIndex).Selected = True Then
                                Dim TDPoint As New Nimbus.Vector3(OriginalGS.Read(ReturnType), OriginalGS.Read(ReturnType), OriginalGS.Read(ReturnType))
                                ' Vertices far from the origin shift as well as stretch. Example:
                                ' with a Y factor of 1.2, a vertex at Y = 10 ends up at Y = 12.
                                TDPoint = Nimbus.Vector3.TransformCoordinate(TDPoint, MatrixScale)

                                OriginalGS.Position -= 12
                                OriginalGS.Write(TDPoint.X)
                                OriginalGS.Write(TDPoint.Y)
                                OriginalGS.Write(TDPoint.Z)

                                Modified = True

                                OriginalGS.Position += VertexWeightModifyMeches(iMeshIndex).Original.NumberBytesPerVertex - 12
                            Else
                                OriginalGS.Position += VertexWeightModifyMeches(iMeshIndex).Original.NumberBytesPerVertex
                            End If
                        Next
                        VertexWeightModifyMeches(iMeshIndex).Original.UnlockVertexBuffer()
                        OriginalGS.Dispose()
                        OriginalGS = Nothing
                    End If
                Next
                If Modified Then
                    RebuildAnimationRepresentationModifyVertices()
                    Me.Modified = True
                End If

        End Select
    End Sub

    ''' <summary>
    ''' This mouse-move entry point only dispatches; the deltas and coordinates are passed on
    ''' unchanged.
    ''' </summary>
    Private Sub ModifyVerticesOnMouseMove(ByVal Difx As Single, ByVal Dify As Single, ByVal x As Integer, ByVal y As Integer, ByVal e As System.Windows.Forms.MouseButtons)
        ' Only left-button drags without Shift edit vertices; any other button, or a drag with
        ' Shift held, does nothing here.
        If e = Windows.Forms.MouseButtons.Left AndAlso ShiftDown = False Then
            If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then
                ModifyGeometryVerticesOnMouseMove(Difx, Dify, x, y, e)
            ElseIf NimbusScene.SelectedObjectType = NimbusScene.ObjectType.AnimationLayer Or NimbusScene.SelectedObjectType = NimbusScene.ObjectType.AnimationGeometry Or NimbusScene.SelectedObjectType = NimbusScene.ObjectType.AnimationGeometryTexture Then
                ModifyAnimationVerticesOnMouseMove(Difx, Dify, x, y, e)
            End If
        End If
    End Sub

End Class
