' Applies one mouse-drag step of vertex editing to the selected geometry object. Depending on
' MouseOperation and the axis in TransformType, it translates, rotates or scales the vertices
' coloured red in EditVertices. Mouse offsets become world-space amounts through the selected
' camera's Right and Up vectors. Translation walks the SelectedVertices index list, while rotation
' and scaling scan all of EditVertices for red. After a change, the whole edited list is pushed
' into the selected object with SetVertices, grid rows 1 to 3 are refreshed, and Modified is
' raised.
Imports Nimbus
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Class MainForm
  Inherits System.Windows.Forms.Form

#Region " Private Functions "

  ''' <summary>
  ''' Difx and Dify are the mouse offsets that drive every branch; each call applies one step, so
  ''' repeated calls compound the transform.
  ''' </summary>
  Private Sub ModifyGeometryVerticesOnMouseMove(ByVal Difx As Single, ByVal Dify As Single, ByVal x As Integer, ByVal y As Integer, ByVal e As Windows.Forms.MouseButtons)
    Dim Cam As Camera = NimbusScene.Camera(NimbusScene.SelectedCamera)

    ' Right and Up map a horizontal or vertical mouse offset onto the camera's view plane, and P
    ' feeds the distance-based speed of translation.
    Dim Up As Nimbus.Vector3 = Cam.CameraView.Up
    Dim Right As Nimbus.Vector3 = Cam.CameraView.Right
    Dim P As Nimbus.Vector3 = Cam.Position

    Cam = Nothing
    Select Case MouseOperation
      Case MouseOperation.Translate
        Dragging = False
        Dim haschanged As Boolean = False

        If TransformType = CartesianCoordinateAxis.X Then

          ' For an axis-locked move, the mouse offset is projected onto the view plane and only
          ' that axis component is kept. For example, Difx 10, Dify 0 and Right (1,0,0) give
          ' (0.05,0,0), so xVal is 0.05.
          Dim MovementVector As Nimbus.Vector3 = Right * (Difx * 0.005F)
          MovementVector += Up * (-Dify * 0.005F)

          Dim xVal As Single = MovementVector.X
          For n As Integer = 0 To SelectedVertices.Count - 1
            Dim VertexToChange As FVFPositionColored = EditVertices(SelectedVertices(n))
            ' Red is the selection marker, so a listed index whose vertex is no longer red is
            ' skipped.
            If VertexToChange.ARGB = Color.Red.ToArgb Then
              ' The step grows with distance from the camera, so far vertices keep pace with the
              ' cursor. A vertex 20 units away gets D = 2, and with xVal 0.05 its X grows by 0.1.
              Dim D As Single = Nimbus.MathAide.Distance(VertexToChange.Position, P) * 0.1F
              VertexToChange.X += (xVal * D)
              haschanged = True
              ' The changed copy is stored back at its original index so the list holds the new
              ' value.
              EditVertices(SelectedVertices(n)) = VertexToChange
              ' Grid row n follows the position in SelectedVertices, not the vertex index in
              ' EditVertices.
              DataGridView1.Item(1, n).Value = VertexToChange.X
              DataGridView1.Item(2, n).Value = VertexToChange.Y
              DataGridView1.Item(3, n).Value = VertexToChange.Z
            End If
          Next
          Modified = True
        ElseIf TransformType = CartesianCoordinateAxis.Y Then
          Dim MovementVector As Nimbus.Vector3 = Right * (Difx * 0.005F)
          MovementVector += Up * (-Dify * 0.005F)

          Dim yVal As Single = MovementVector.Y
          For n As Integer = 0 To SelectedVertices.Count - 1
            Dim VertexToChange As FVFPositionColored = EditVertices(SelectedVertices(n))
            If VertexToChange.ARGB = Color.Red.ToArgb Then
              Dim D As Single = Nimbus.MathAide.Distance(VertexToChange.Position, P) * 0.1F
              VertexToChange.Y += (yVal * D)
              haschanged = True
              EditVertices(SelectedVertices(n)) = VertexToChange
              DataGridView1.Item(1, n).Value = VertexToChange.X
              DataGridView1.Item(2, n).Value = VertexToChange.Y
              DataGridView1.Item(3, n).Value = VertexToChange.Z
            End If
          Next
          Modified = True
        ElseIf TransformType = CartesianCoordinateAxis.Z Then
          Dim MovementVector As Nimbus.Vector3 = Right * (Difx * 0.005F)
          ' Same value as the X and Y branches: negating the product equals scaling Up by -Dify.
          MovementVector += -(Up * (Dify * 0.005F))

          Dim zVal As Single = MovementVector.Z
          For n As Integer = 0 To SelectedVertices.Count - 1
            Dim VertexToChange As FVFPositionColored = EditVertices(SelectedVertices(n))
            If VertexToChange.ARGB = Color.Red.ToArgb Then
              Dim D As Single = Nimbus.MathAide.Distance(VertexToChange.Position, P) * 0.1F
              VertexToChange.Z += (zVal * D)
              haschanged = True
              EditVertices(SelectedVertices(n)) = VertexToChange
              DataGridView1.Item(1, n).Value = VertexToChange.X
              DataGridView1.Item(2, n).Value = VertexToChange.Y
              DataGridView1.Item(3, n).Value = VertexToChange.Z
            End If
          Next
          Modified = True
        ElseIf TransformType = CartesianCoordinateAxis.Free Then
          ' Free mode moves in the view plane itself, along Right for horizontal and against Up
          ' for vertical mouse motion, with no axis projection.
          Dim yval As Single = Dify * 0.005F
          Dim xval As Single = Difx * 0.005F
          For n As Integer = 0 To SelectedVertices.Count - 1
            Dim VertexToChange As FVFPositionColored = EditVertices(SelectedVertices(n))
            If VertexToChange.ARGB = Color.Red.ToArgb Then
              Dim D As Single = Nimbus.MathAide.Distance(VertexToChange.Position, P) * 0.1F
              VertexToChange.Position += (Right * (xval * D))
              VertexToChange.Position += (-Up * (yval * D))
              DataGridView1.Item(1, n).Value = VertexToChange.X
              DataGridView1.Item(2, n).Value = VertexToChange.Y
              DataGridView1.Item(3, n).Value = VertexToChange.Z
              EditVertices(SelectedVertices(n)) = VertexToChange
            End If
          Next
          ' haschanged is set here even when no listed vertex was red, so the vertices are still
          ' pushed to the geometry.
          haschanged = True
        End If
        If haschanged Then
          ' The full list replaces the object's vertices, not only the moved ones.
          NimbusScene.Geometry(NimbusScene.SelectedObject).SetVertices(EditVertices.ToArray)
          Modified = True
        End If
      Case MouseOperation.Rotate
        Dim VertexIndex As New List(Of Integer)
        Dim verts As New List(Of CustomVertex.PositionColored)
        ' This Boolean shadows the SelectedVertices list inside this Case and records whether any
        ' red vertex was found.
        Dim SelectedVertices As Boolean = Nothing
        ' Every vertex is scanned, and verts and VertexIndex stay parallel so verts(n) is written
        ' back to EditVertices(VertexIndex(n)).
        For n As Integer = 0 To EditVertices.Count - 1
          If EditVertices(n).ARGB = Color.Red.ToArgb Then
            verts.Add(EditVertices(n))
            VertexIndex.Add(n)
            SelectedVertices = True
          End If
        Next
        Dim R As New Nimbus.Vector3
        If TransformType = CartesianCoordinateAxis.X Then
          ' Mouse offsets are taken as degrees. Dify 5 on the X axis gives a pitch of about
          ' -0.0873 radians.
          R.X = -Nimbus.MathAide.DegreeToRadian(Dify)
          Modified = True
        ElseIf TransformType = CartesianCoordinateAxis.Y Then
          R.Y = Nimbus.MathAide.DegreeToRadian(-Difx)
          Modified = True
        ElseIf TransformType = CartesianCoordinateAxis.Z Then
          R.Z = Nimbus.MathAide.DegreeToRadian(Dify)
          Modified = True
        ElseIf TransformType = CartesianCoordinateAxis.Free Then
          ' Free rotation mixes camera axes into one angle vector whose components then serve as
          ' pitch, yaw and roll.
          R += Right * Nimbus.MathAide.DegreeToRadian(-Dify)
          R += Up * Nimbus.MathAide.DegreeToRadian(-Difx)
          Modified = True
        End If

        ' RotationYawPitchRoll takes yaw, pitch, roll, hence the Y, X, Z order.
        Dim matRotate As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.RotationYawPitchRoll(R.Y, R.X, R.Z)
        ' Moving to the origin, rotating, then moving back makes SelectedFacesCenter the pivot
        ' instead of the world origin.
        Dim matTranslate As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.Translation(SelectedFacesCenter)
        Dim matTranslateToOrigin As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.Translation(-SelectedFacesCenter)
        For n As Integer = 0 To VertexIndex.Count - 1
          Dim v As CustomVertex.PositionColored = verts(n)
          v.Position = Microsoft.DirectX.Vector3.TransformCoordinate(v.Position, matTranslateToOrigin)
          v.Position = Microsoft.DirectX.Vector3.TransformCoordinate(v.Position, matRotate)
          v.Position = Microsoft.DirectX.Vector3.TransformCoordinate(v.Position, matTranslate)
          EditVertices(VertexIndex(n)) = v
          ' Here grid row n is the nth red vertex in EditVertices order.
          DataGridView1.Item(1, n).Value = v.X
          DataGridView1.Item(2, n).Value = v.Y
          DataGridView1.Item(3, n).Value = v.Z
        Next
        If SelectedVertices Then
          NimbusScene.Geometry(NimbusScene.SelectedObject).SetVertices(EditVertices.ToArray)
          Modified = True
        End If
      Case MouseOperation.Scale
        Dim VertexIndex As New List(Of Integer)
        Dim verts As New List(Of CustomVertex.PositionColored)
        Dim SelectedVertices As Boolean = Nothing
        For n As Integer = 0 To EditVertices.Count - 1
          If EditVertices(n).ARGB = Color.Red.ToArgb Then
            verts.Add(EditVertices(n))
            VertexIndex.Add(n)
            SelectedVertices = True
          End If
        Next
        Dim CenterOfScaling As Microsoft.DirectX.Vector3
        ' The bounding-sphere radius of the red vertices sets the scaling speed, so larger
        ' selections change faster per mouse unit.
        Dim radius As Single = Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingSphere(verts.ToArray, VertexFormats.Position Or VertexFormats.Diffuse, CenterOfScaling)

        ' Scaling starts from the identity (1,1,1), and the mouse offset is added on top.
        Dim ScaleValues As New Nimbus.Vector3(1, 1, 1)

        If TransformType = CartesianCoordinateAxis.X Then
          ' For example, radius 2, Difx 10 and Right (1,0,0) give a movement X of 0.2, so
          ' ScaleValues.X becomes 1.2 and a vertex at X 3 moves to 3.6.
          Dim MovementVector As Nimbus.Vector3 = Right * (Difx * (radius * 0.01F))
          MovementVector += Up * (-Dify * (radius * 0.01F))
          ScaleValues.X += MovementVector.X
          Modified = True
        ElseIf TransformType = CartesianCoordinateAxis.Y Then
          Dim MovementVector As Nimbus.Vector3 = Right * (Difx * (radius * 0.01F))
          MovementVector += Up * (-Dify * (radius * 0.01F))
          ScaleValues.Y += MovementVector.Y
          Modified = True
        ElseIf TransformType = CartesianCoordinateAxis.Z Then
          Dim MovementVector As Nimbus.Vector3 = Right * (Difx * (radius * 0.01F))
          MovementVector += Up * (-Dify * (radius * 0.01F))
          ScaleValues.Z += MovementVector.Z
          Modified = True
        ElseIf TransformType = CartesianCoordinateAxis.Free Then
          Dim MovementVector As Nimbus.Vector3 = Right * (Difx * (radius * 0.01F))
          MovementVector += Up * (-Dify * (radius * 0.01F))
          ScaleValues += MovementVector
          Modified = True
        End If
        ' The matrix scales about the coordinate origin, not the bounding-sphere centre, so
        ' vertices also move toward or away from the origin.
        Dim matScale As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.Scaling(ScaleValues.X, ScaleValues.Y, ScaleValues.Z)
        For n As Integer = 0 To VertexIndex.Count - 1
          Dim v As CustomVertex.PositionColored = verts(n)
          With NimbusScene.Camera(NimbusScene.SelectedCamera)
            v.Position = Microsoft.DirectX.Vector3.TransformCoordinate(v.Position, matScale)
          End With
          EditVertices(VertexIndex(n)) = v
          DataGridView1.Item(1, n).Value = v.X
          DataGridView1.Item(2, n).Value = v.Y
          DataGridView1.Item(3, n).Value = v.Z
        Next
        ' Geometry is updated only when at least one red vertex was found in the scan above.
        If SelectedVertices Then
          NimbusScene.Geometry(NimbusScene.SelectedObject).SetVertices(EditVertices.ToArray)
          Modified = True
        End If
    End Select
  End Sub

#End Region

End Class
