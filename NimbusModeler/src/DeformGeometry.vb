''' <summary>
''' Shows a panel that previews one of four vertex deformations (heart shape, flatten, fold, spiral)
''' on the selected scene geometry, driven by an angle in NumericUpDown1 and an axis chosen with
''' XDir, YDir or ZDir. The four mode check boxes are kept mutually exclusive and record the mode in
''' the shared Globals.Action, which the angle handler reads to pick a Deform routine. Each routine
''' starts from a snapshot of the original vertices kept in VertsBackUp, so previews never
''' accumulate, and raises INeedToRefresh after writing vertices back. Clicking an axis while a
''' preview is active offers to apply the current shape and take a new snapshot.
''' </summary>
Public Class DeformGeometry
    Inherits NimbusModeler.NimbusBaseControl

    ''' <summary>
    ''' Snapshot of the selected geometry's vertices taken on the first deformation; Nothing means
    ''' no preview has been applied yet. It is cleared each time the panel is shown, so a new
    ''' selection gets a new snapshot.
    ''' </summary>
    Private VertsBackUp As Nimbus.FVFPositionNormalTextured()

    ''' <summary>
    ''' Raised after vertices are written back so a listener can redraw the scene.
    ''' </summary>
    Public Event INeedToRefresh()
    ''' <summary>
    ''' Set just before the code itself changes NumericUpDown1.Value; the next ValueChanged clears
    ''' it and returns without deforming or restoring.
    ''' </summary>
    Private InternallySet As Boolean

    ''' <summary>
    ''' Called from Load; because NumericUpDown1_ValueChanged and the visibility handler carry no
    ''' Handles clause, neither runs before the control has loaded.
    ''' </summary>
    Private Sub addAppropiateHandlersFix()
        'Make sure that we dont need to hit the Deform button to deform
        '/-- Fix to add correct handlers withing FrameWork --\
        AddHandler Me.VisibleChanged, AddressOf DeformGeometry_VisibleChanged
        AddHandler Me.NumericUpDown1.ValueChanged, AddressOf NumericUpDown1_ValueChanged

    End Sub

    ''' <summary>
    ''' Setting Checked in code raises no Click, so clearing the other boxes does not re-enter their
    ''' handlers. Unchecking the active box returns the mode to None.
    ''' </summary>
    Private Sub CheckBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.Click
        If CheckBox1.Checked Then
            CheckBox2.Checked = False
            CheckBox3.Checked = False
            CheckBox4.Checked = False
            Globals.Action = SpecialAction.HeartShape
            Label1.Text = "Degree"
        Else
            Globals.Action = SpecialAction.None
        End If
    End Sub

    ''' <summary>
    ''' Hiding the panel always resets the mode to None. Showing it drops the old snapshot, and when
    ''' no mode is active it also clears the boxes and the angle, so the panel opens blank.
    ''' </summary>
    Private Sub DeformGeometry_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.Visible Then
            VertsBackUp = Nothing
            If Globals.Action = SpecialAction.None Then
                InternallySet = True
                CheckBox1.Checked = False
                CheckBox2.Checked = False
                CheckBox3.Checked = False
                CheckBox4.Checked = False
                NumericUpDown1.Value = 0.0
                ' An angle already at zero raises no ValueChanged, so the flag is cleared here.
                InternallySet = False
            End If
        Else
            Globals.Action = SpecialAction.None
        End If
    End Sub

    ''' <summary>
    ''' Guards run in order: hidden panel, internal change, no scene, a non-geometry selection, no
    ''' selected index; any of these returns without touching vertices.
    ''' </summary>
    Private Sub NumericUpDown1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not (Me.Visible) Then
            Exit Sub
        End If

        If InternallySet Then
            InternallySet = False
            Exit Sub
        End If

        If Globals.NimbusScene Is Nothing Then
            Exit Sub
        End If

        If Globals.NimbusScene.SelectedObjectType <> Nimbus.NimbusScene.ObjectType.Geometry Then
            Exit Sub
        End If

        If Globals.NimbusScene.SelectedObject < 0 Then
            Exit Sub
        End If

        ' A zero angle with a snapshot restores the original vertices unchanged and skips the
        ' deform routines.
        If NumericUpDown1.Value = 0 AndAlso Not (VertsBackUp Is Nothing) Then
            Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).SetVertices(VertsBackUp)
            Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).UpdateGeometry()
            RaiseEvent INeedToRefresh()
            Exit Sub
        End If

        If Globals.Action = SpecialAction.HeartShape Then
            DeformHeartShape()
        ElseIf Globals.Action = SpecialAction.FlattNuts Then
            DeformFlattenNuts()
        ElseIf Globals.Action = SpecialAction.Fold Then
            DeformFold()
        ElseIf Globals.Action = SpecialAction.Spriral Then
            DeformSpiral()
        End If

    End Sub

    ''' <summary>
    ''' Shifts each vertex along the chosen axis by an amount that grows with the absolute value of
    ''' another coordinate measured against half the bounding radius. The snapshot is copied first,
    ''' so every call starts from the original vertices. Example: radius 2, 90 degrees (about 1.5708
    ''' rad), X axis: a vertex with Y = 3 moves by (3 - 1) * 1.5708, about +3.14, while one with Y =
    ''' 0 moves by about -1.57.
    ''' </summary>
    Private Sub DeformHeartShape()
        Dim vertices As Nimbus.FVFPositionNormalTextured() = Nothing

        ' The first call stores a copy of the live vertices; later calls rebuild the working array
        ' from that copy instead of reading the already deformed geometry.
        If VertsBackUp Is Nothing Then
            Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).GetVertices(vertices)
            ReDim VertsBackUp(vertices.Length - 1)
            vertices.CopyTo(VertsBackUp, 0)

        Else
            ReDim vertices(VertsBackUp.Length - 1)
            VertsBackUp.CopyTo(vertices, 0)
        End If

        ' Bounding sphere radius scales the effect so it follows the model's size.
        Dim bs As Nimbus.BoundingSphere = Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).BoundingSphere

        Dim degree As Single = NumericUpDown1.Value

        If XDir.Checked Then
            For i As Integer = 0 To vertices.Length - 1

                Dim pos As Nimbus.Vector3 = vertices(i).Position


                Try
                    If degree > 0 Then
                        pos.X += (Math.Abs(pos.Y) - bs.Radius / 2) * Nimbus.MathAide.DegreeToRadian(degree)
                    ElseIf degree < 0 Then
                        pos.X -= (Math.Abs(pos.Y) - bs.Radius / 2) * Nimbus.MathAide.DegreeToRadian(degree)
                    End If
                Catch dbz As System.DivideByZeroException
                    System.Diagnostics.Debugger.Log(0, "Deforming", "Division by zero")
                End Try


                vertices(i).Position = pos
            Next
        ElseIf YDir.Checked Then
            For i As Integer = 0 To vertices.Length - 1

                Dim pos As Nimbus.Vector3 = vertices(i).Position

                Try

                    If degree > 0 Then
                        pos.Y += (Math.Abs(pos.X) - bs.Radius / 2) * Nimbus.MathAide.DegreeToRadian(degree)
                    ElseIf degree < 0 Then
                        pos.Y -= (Math.Abs(pos.X) - bs.Radius / 2) * Nimbus.MathAide.DegreeToRadian(degree)
                    End If
                Catch dbz As System.DivideByZeroException
                    System.Diagnostics.Debugger.Log(0, "Deforming", "Division by zero")
                End Try


                vertices(i).Position = pos
            Next
        ElseIf ZDir.Checked Then
            For i As Integer = 0 To vertices.Length - 1

                Dim pos As Nimbus.Vector3 = vertices(i).Position
                Try

                    If degree > 0 Then
                        pos.Z += (Math.Abs(pos.X) - bs.Radius / 2) * Nimbus.MathAide.DegreeToRadian(degree)
                    ElseIf degree < 0 Then
                        pos.Z -= (Math.Abs(pos.X) - bs.Radius / 2) * Nimbus.MathAide.DegreeToRadian(degree)
                    End If

                Catch dbz As System.DivideByZeroException
                    System.Diagnostics.Debugger.Log(0, "Deforming", "Division by zero")
                End Try

                vertices(i).Position = pos
            Next
        End If

        ' Normals are rebuilt after moving positions so lighting matches the new shape.
        Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).SetVertices(vertices)
        Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).ComputeNormals(True)
        RaiseEvent INeedToRefresh()

    End Sub


    ''' <summary>
    ''' Moves each vertex along the chosen axis in proportion to how far its coordinate on that axis
    ''' lies from the sphere centre, less the radius. Here the angle is turned into radians once,
    ''' before the loop. Example, assuming Distance gives straight-line length: centre X 0, radius
    ''' 2, vertex X 1, 30 degrees (about 0.5236 rad): dist = 1 - 2 = -1, so X becomes 1 + 0.5236,
    ''' about 1.52.
    ''' </summary>
    Private Sub DeformFlattenNuts()
        Dim vertices As Nimbus.FVFPositionNormalTextured() = Nothing

        If VertsBackUp Is Nothing Then
            Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).GetVertices(vertices)
            ReDim VertsBackUp(vertices.Length - 1)
            vertices.CopyTo(VertsBackUp, 0)

        Else
            ReDim vertices(VertsBackUp.Length - 1)
            VertsBackUp.CopyTo(vertices, 0)
        End If

        Dim bs As Nimbus.BoundingSphere = Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).BoundingSphere
        Dim degree As Single = Nimbus.MathAide.DegreeToRadian(NumericUpDown1.Value)

        If XDir.Checked Then
            For i As Integer = 0 To vertices.Length - 1

                Dim pos As Nimbus.Vector3 = vertices(i).Position

                Try
                    ' The comparison point equals the centre except on X, so the distance measures
                    ' only the X offset.
                    Dim dist As Single = System.Math.Abs(Nimbus.MathAide.Distance(bs.Center, New Nimbus.Vector3(pos.X, bs.Center.Y, bs.Center.Z))) - bs.Radius

                    pos.X -= (dist * degree)
                Catch dbz As System.DivideByZeroException
                    System.Diagnostics.Debugger.Log(0, "Deforming", "Division by zero")
                End Try

                vertices(i).Position = pos
            Next
        ElseIf YDir.Checked Then
            For i As Integer = 0 To vertices.Length - 1

                Dim pos As Nimbus.Vector3 = vertices(i).Position
                Try

                    Dim dist As Single = Math.Abs(Nimbus.MathAide.Distance(bs.Center, New Nimbus.Vector3(bs.Center.X, pos.Y, bs.Center.Z))) - bs.Radius

                    pos.Y -= (dist * degree)
                Catch dbz As System.DivideByZeroException
                    System.Diagnostics.Debugger.Log(0, "Deforming", "Division by zero")
                End Try



                vertices(i).Position = pos
            Next
        ElseIf ZDir.Checked Then
            For i As Integer = 0 To vertices.Length - 1

                Dim pos As Nimbus.Vector3 = vertices(i).Position
                Try
                    Dim dist As Single = System.Math.Abs(Nimbus.MathAide.Distance(bs.Center, New Nimbus.Vector3(bs.Center.X, bs.Center.Y, pos.Z))) - bs.Radius

                    pos.Z -= (dist * degree)
                Catch dbz As System.DivideByZeroException
                    System.Diagnostics.Debugger.Log(0, "Deforming", "Division by zero")
                End Try


                vertices(i).Position = pos
            Next
        End If

        Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).SetVertices(vertices)
        Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).ComputeNormals(True)
        RaiseEvent INeedToRefresh()
    End Sub


    ''' <summary>
    ''' Rotates each vertex about the object-space centre by an angle proportional to its offset
    ''' along another axis, divided by the radius squared, so vertices at the centre stay fixed and
    ''' the ends turn most. Example: radius 2, 90 degrees (about 1.5708 rad), X axis, vertex Z
    ''' offset 2: 2 * 0.5 * 1.5708 / 2, about 0.785 rad about the Y axis.
    ''' </summary>
    Private Sub DeformFold()

        Dim vertices As Nimbus.FVFPositionNormalTextured() = Nothing

        If VertsBackUp Is Nothing Then
            Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).GetVertices(vertices)
            ReDim VertsBackUp(vertices.Length - 1)
            vertices.CopyTo(VertsBackUp, 0)

        Else
            ReDim vertices(VertsBackUp.Length - 1)
            VertsBackUp.CopyTo(vertices, 0)
        End If

        Dim bs As Nimbus.BoundingSphere = Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).BoundingSphere
        Dim rotationDegree As Single = Nimbus.MathAide.DegreeToRadian(NumericUpDown1.Value)

        If XDir.Checked Then

            ' Reciprocal radius, computed once per call and applied together with a second
            ' division by the radius inside the loop.
            Dim radius As Single = 1 / bs.Radius

            For i As Integer = 0 To vertices.Length - 1
                Dim pos As Nimbus.Vector3 = vertices(i).Position
                Dim degree As Single = ((pos.Z - bs.ObjectSpaceCenter.Z) * radius * rotationDegree) / bs.Radius
                ' The vertex is moved to the centre before rotating and moved back after, so the
                ' turn is about the object's own centre.
                pos = Nimbus.MathAide.RotateVector(pos - bs.ObjectSpaceCenter, New Nimbus.Vector3(0, 1, 0), degree, True) + bs.ObjectSpaceCenter
                vertices(i).Position = pos
            Next
        ElseIf YDir.Checked Then

            Dim fRSC As Single = 1 / bs.Radius

            For i As Integer = 0 To vertices.Length - 1
                Dim pos As Nimbus.Vector3 = vertices(i).Position
                Dim degree As Single = ((pos.X - bs.ObjectSpaceCenter.X) * fRSC * rotationDegree) / bs.Radius
                pos = Nimbus.MathAide.RotateVector(pos - bs.ObjectSpaceCenter, New Nimbus.Vector3(0, 0, 1), degree, True) + bs.ObjectSpaceCenter
                vertices(i).Position = pos
            Next
        ElseIf ZDir.Checked Then
            Dim radius As Single = 1 / bs.Radius

            For i As Integer = 0 To vertices.Length - 1
                Dim pos As Nimbus.Vector3 = vertices(i).Position
                Dim degree As Single = ((pos.Y - bs.ObjectSpaceCenter.Y) * radius * rotationDegree) / bs.Radius
                pos = Nimbus.MathAide.RotateVector(pos - bs.ObjectSpaceCenter, New Nimbus.Vector3(1, 0, 0), degree, True) + bs.ObjectSpaceCenter
                vertices(i).Position = pos
            Next
        End If

        Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).SetVertices(vertices)
        Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).ComputeNormals(True)
        RaiseEvent INeedToRefresh()
    End Sub


    ''' <summary>
    ''' Twists vertices about the chosen axis by an angle that grows along that same axis. Each
    ''' position is shifted by a pivot one radius along the axis before rotating and shifted back
    ''' after.
    ''' </summary>
    Private Sub DeformSpiral()

        Dim vertices As Nimbus.FVFPositionNormalTextured() = Nothing

        If VertsBackUp Is Nothing Then
            Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).GetVertices(vertices)
            ReDim VertsBackUp(vertices.Length - 1)
            vertices.CopyTo(VertsBackUp, 0)

        Else
            ReDim vertices(VertsBackUp.Length - 1)
            VertsBackUp.CopyTo(vertices, 0)
        End If

        Dim bs As Nimbus.BoundingSphere = Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).BoundingSphere
        Dim rotationDegree As Single = Nimbus.MathAide.DegreeToRadian(NumericUpDown1.Value)

        If XDir.Checked Then

            Dim l1 As Single = 1 / bs.Radius

            Dim pivot As New Nimbus.Vector3(bs.Radius, 0, 0)
            Dim axis As New Nimbus.Vector3(1, 0, 0)

            For i As Integer = 0 To vertices.Length - 1
                Dim pos As Nimbus.Vector3 = vertices(i).Position
                ' l2 maps the coordinate from -radius..+radius onto 0..2 relative to the centre.
                ' Example: radius 2, vertex at the centre: l2 = (0 + 2) / 2 = 1.
                Dim l2 As Single = (pos.X - bs.ObjectSpaceCenter.X + bs.Radius) * l1


                ' With l2 = 1, radius 2 and 90 degrees, this gives 1.5708 / 2, about 0.785 rad;
                ' the next line adds DegreeToRadian(l2), about 0.0175, for roughly 0.803 in total.
                Dim degree As Single = (l2 * rotationDegree) / bs.Radius
                pos = Nimbus.MathAide.RotateVector(pos - bs.ObjectSpaceCenter + pivot, axis, degree + Nimbus.MathAide.DegreeToRadian(l2), True) + bs.ObjectSpaceCenter - pivot
                vertices(i).Position = pos
            Next
        ElseIf YDir.Checked Then

            Dim l1 As Single = 1 / bs.Radius

            Dim pivot As New Nimbus.Vector3(0, bs.Radius, 0)
            Dim axis As New Nimbus.Vector3(0, 1, 0)

            For i As Integer = 0 To vertices.Length - 1
                Dim pos As Nimbus.Vector3 = vertices(i).Position
                Dim l2 As Single = (pos.Y - bs.ObjectSpaceCenter.Y + bs.Radius) * l1


                Dim degree As Single = (l2 * rotationDegree) / bs.Radius
                pos = Nimbus.MathAide.RotateVector(pos - bs.ObjectSpaceCenter + pivot, axis, degree + Nimbus.MathAide.DegreeToRadian(l2), True) + bs.ObjectSpaceCenter - pivot

                vertices(i).Position = pos
            Next
        ElseIf ZDir.Checked Then

            Dim l1 As Single = 1 / bs.Radius

            Dim pivot As New Nimbus.Vector3(0, 0, bs.Radius)
            Dim axis As New Nimbus.Vector3(0, 0, 1)

            For i As Integer = 0 To vertices.Length - 1
                Dim pos As Nimbus.Vector3 = vertices(i).Position
                Dim l2 As Single = (pos.Z - bs.ObjectSpaceCenter.Z + bs.Radius) * l1


                Dim degree As Single = (l2 * rotationDegree) / bs.Radius
                pos = Nimbus.MathAide.RotateVector(pos - bs.ObjectSpaceCenter + pivot, axis, degree + Nimbus.MathAide.DegreeToRadian(l2), True) + bs.ObjectSpaceCenter - pivot

                vertices(i).Position = pos
            Next
        End If


        Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).SetVertices(vertices)
        Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).ComputeNormals(True)
        RaiseEvent INeedToRefresh()
    End Sub

    ''' <summary>
    ''' Changing axis while a preview is active asks whether to keep the current shape first; with
    ''' no snapshot or a zero angle there is nothing to keep, so it returns quietly.
    ''' </summary>
    Private Sub Dir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XDir.Click, ZDir.Click, YDir.Click
        If Globals.NimbusScene Is Nothing Then
            Exit Sub
        End If

        If Globals.NimbusScene.SelectedObjectType <> Nimbus.NimbusScene.ObjectType.Geometry Then
            Exit Sub
        End If

        If Globals.NimbusScene.SelectedObject < 0 Then
            Exit Sub
        End If

        If VertsBackUp Is Nothing Then
            Exit Sub
        End If

        If NumericUpDown1.Value = 0 Then
            Exit Sub
        End If

        Dim result As System.Windows.Forms.DialogResult = UIMessageBox.MessageBox("Deforming Geometry", "Would you like to apply deformation to vertices?", MessageType.Exclamation, "Yes", "No")

        ' Flag is set before the angle is reset so the ValueChanged raised below returns at once
        ' instead of writing the snapshot back over the applied vertices.
        If result = Windows.Forms.DialogResult.OK Then
            InternallySet = True
            ' The geometry's own World matrix is passed to TransformVertices before normals are
            ' rebuilt and the buffer is updated.
            Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).TransformVertices(Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).World, False)

            Try
                Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).ComputeNormals(False)
            Catch ex As Exception

            End Try


            Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).UpdateGeometry()
            ' Applied vertices become the new snapshot, so later angle changes deform from this
            ' shape.
            Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).GetVertices(VertsBackUp)
            ' Angle was non-zero (checked above), so this change raises ValueChanged, which
            ' consumes InternallySet.
            NumericUpDown1.Value = 0
            RaiseEvent INeedToRefresh()
        End If
    End Sub

    ''' <summary>
    ''' Same exclusive selection as CheckBox1, for the flatten mode.
    ''' </summary>
    Private Sub CheckBox2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.Click
        If CheckBox2.Checked Then
            Globals.Action = SpecialAction.FlattNuts
            CheckBox1.Checked = False
            CheckBox3.Checked = False
            CheckBox4.Checked = False
            Label1.Text = "Degree"
        Else
            Globals.Action = SpecialAction.None
        End If
    End Sub


    ''' <summary>
    ''' Wired to Click despite its name; selects the fold mode exclusively.
    ''' </summary>
    Private Sub CheckBox3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox3.Click
        If CheckBox3.Checked Then
            Globals.Action = SpecialAction.Fold
            CheckBox2.Checked = False
            CheckBox1.Checked = False
            CheckBox4.Checked = False
            Label1.Text = "Degree"
        Else
            Globals.Action = SpecialAction.None
        End If
    End Sub

    ''' <summary>
    ''' Wired to Click despite its name; selects the spiral mode exclusively.
    ''' </summary>
    Private Sub CheckBox4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox4.Click
        If CheckBox4.Checked Then
            Globals.Action = SpecialAction.Spriral
            CheckBox2.Checked = False
            CheckBox1.Checked = False
            CheckBox3.Checked = False
            Label1.Text = "Degree"
        Else
            Globals.Action = SpecialAction.None
        End If
    End Sub

    ''' <summary>
    ''' Load is where the angle and visibility handlers get attached.
    ''' </summary>
    Private Sub DeformGeometry_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        addAppropiateHandlersFix()

    End Sub
End Class
