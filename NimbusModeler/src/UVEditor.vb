' Edits texture coordinates by showing each mesh vertex as a point in a plane, with X as U and Y
' as V, drawn over the textured mesh together with a grid and labelled axes. Mouse handlers
' convert window coordinates into back-buffer coordinates using the basex/basey ratios that the
' resize handlers compute. A release selects the points inside the dragged box, and a left-button
' drag moves, rotates or scales the selected points. Selected indices live in Selection, are
' copied into selec and the grid, and are coloured red in Vertices1. Picking a material in the
' combo box selects the vertices of every triangle whose ATTRIBUTES entry matches it. Most
' handlers end by calling PaintAll, which saves the shared render state and restores it
' afterwards. On close, the X and Y of each Vertices1 position are copied into UV, which GetUV
' returns.
Imports Nimbus
Imports Nimbus.Nimbus2D

Public Class UVEditor
    ''' <summary>
    ''' Set by MouseMove on every move with the left button down and cleared by MouseUp. PaintAll
    ''' draws the selection rectangle only while this is True and Selector is checked.
    ''' </summary>
    Private Dragging As Boolean
    ''' <summary>
    ''' Each ratio is the absolute difference between the client size and the back-buffer size,
    ''' divided by the client size. Mouse handlers multiply a coordinate by (1 + ratio) when the
    ''' client is smaller and by (1 - ratio) when it is larger. Example: client height 400 and back
    ''' buffer 500 give basey = 100/400 = 0.25, so y 200 becomes 250, the same fraction (0.5) of
    ''' each height.
    ''' </summary>
    Private basey, basex As Single
    ''' <summary>
    ''' Index i refers to the same vertex in Vertices1, Vertices2 and UV. Vertices1 holds the points
    ''' the user edits, and their colour marks whether they are selected. Vertices2 receives the
    ''' same position on every edit and is the array that triangles are drawn from.
    ''' </summary>
    Private Vertices1(), Vertices2() As FVFPositionColored
    ''' <summary>
    ''' UV is written from vertex positions during mouse transforms and on close. Each selec entry
    ''' matches a grid row by its position in the list.
    ''' </summary>
    Private UV() As Vector2, selec As New List(Of SelectedVertex)
    ''' <summary>
    ''' ATTRIBUTES has one entry per triangle, found at index position \ 3, and is compared with
    ''' ComboBox1.SelectedIndex - 1. colorizer gives the colour for an attribute value. The code
    ''' uses ind when it is set and ind16 otherwise. DragginRectangle is kept in back-buffer space.
    ''' difx1/dify1 hold the previous mouse position, so each move applies only the change since the
    ''' last event.
    ''' </summary>
    Private corecopy As Core,
    drawonmesh As Geometry, mycam As ConstrainedCamera,
    myrenderstate As RenderState,
    ATTRIBUTES() As Integer,
    Selection As New List(Of Integer),
    colorizer As New List(Of Color),
    DragginRectangle As New Rectangle,
    shift As Boolean,
    ind() As Integer, ind16() As Short,
    dify1, difx1 As Single,
    Materials() As Material,
    drawWitoutMar As BaseMaterial
    ''' <summary>
    ''' The origin is set on mouse down, and during a drag the width and height stay signed
    ''' (negative when the mouse moves up or left). MouseMove turns it into the normalized newrec.
    ''' </summary>
    Public DragginRectangleScreenSpace As Rectangle
    ''' <summary>
    ''' newrec is the normalized rectangle whose four edges LineRec draws. SelectedFromCombo becomes
    ''' True when a material other than item 0 is picked. It then filters box selection and changes
    ''' which branch PaintAll draws.
    ''' </summary>
    Private newrec As Rectangle, LineRec As New ScreenSpaceLine(New Vector2, New Vector2, Color.LightGray, 1.0F), ORIGINAL() As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured,
    TEXT1 As Nimbus.Nimbus2D.Text, l As ScreenSpaceLine,
    SelectedFromCombo As Boolean
    ''' <summary>
    ''' Rebuilt from Selection on each paint, so that only the selected points are drawn.
    ''' </summary>
    Friend arrayfromcombo As New List(Of FVFPositionColored)
    ''' <summary>
    ''' A triangle list holding three indices per triangle for the chosen material, built in
    ''' ComboBox1_SelectedIndexChanged. Only the array matching the current index format is
    ''' refreshed.
    ''' </summary>
    Private ComboIndex() As Integer, ComboIndex16() As Short

    ''' <summary>
    ''' Returns the same array the editor writes into, so the caller sees the values from the last
    ''' transform or the last close.
    ''' </summary>
    Public Function GetUV() As Vector2()
        Return UV
    End Function
    ''' <summary>
    ''' Must be set before the form is shown, painted or used with the mouse, because those handlers
    ''' read the back-buffer size and matrices from corecopy.
    ''' </summary>
    Public WriteOnly Property RenderingProvider() As Core
        Set(ByVal value As Core)
            corecopy = value
        End Set
    End Property
    ''' <summary>
    ''' The window closes as a dialog does, which hands input back to its owner; the instance and
    ''' its edits stay for GetUV.
    ''' </summary>
    Private Sub UVEditor_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Me.DialogResult = Windows.Forms.DialogResult.OK
        ' Grid edits change only vertex positions, so this copy is how they reach UV. The loop
        ' indexes Vertices1 once for each UV entry.
        For i As Integer = 0 To UV.Length - 1 Step +1
            UV(i).X = Vertices1(i).Position.X
            UV(i).Y = Vertices1(i).Position.Y
        Next
    End Sub

    Private Sub UVEditor_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Invalidating raises Paint, so the first frame is drawn through PaintAll once the window
        ' is visible.
        RenderTarget.Invalidate()
    End Sub
    ''' <summary>
    ''' Projects with the camera's lens and view and an identity world into a viewport the size of
    ''' the back buffer with depth 0 to 1, so the result is in back-buffer pixels. A NaN in X or Y
    ''' becomes 0 so that a degenerate camera cannot feed NaN endpoints to the line drawer. Z is
    ''' returned unchanged.
    ''' </summary>
    Private Function Project(ByVal vec As Vector3) As Vector3
        Dim n As Vector3
        Dim vp As New Microsoft.DirectX.Direct3D.Viewport
        vp.MaxZ = 1
        vp.MinZ = 0
        vp.Height = corecopy.BackBufferHeight
        vp.Width = corecopy.BackBufferWidth
        n = Vector3.Project(vec, vp, mycam.CameraLens, mycam.CameraView, Matrix.Identity)
        If (Single.IsNaN(n.X)) Then n.X = 0
        If (Single.IsNaN(n.Y)) Then n.Y = 0
        Return n
    End Function
    ''' <summary>
    ''' Draws the axes, the grid lines and the unit labels with depth, clipping, lighting and
    ''' blending turned off, so they always show above the mesh. Each flag it changes is saved first
    ''' and written back at the end. Antialiasing is restored right after the lines, before the text
    ''' is drawn.
    ''' </summary>
    Private Sub rendertext()
        Dim d1 As Boolean = myrenderstate.ZEnable
        Dim d2 As Boolean = myrenderstate.Clipping
        Dim d3 As Boolean = myrenderstate.ZWriteEnable
        Dim d4 As Boolean = myrenderstate.AlphaBlendEnable
        Dim d5 As Boolean = myrenderstate.Lighting
        Dim d7 As Boolean = myrenderstate.AntiAliasedLineEnable
        Dim vec3 As Vector3
        myrenderstate.AntiAliasedLineEnable = False
        myrenderstate.Lighting = False
        myrenderstate.AlphaBlendEnable = False
        myrenderstate.Clipping = False
        myrenderstate.ZEnable = False
        myrenderstate.ZWriteEnable = False
        l.Color = Color.Black
        l.BeginBatch()
        ' The two axis lines span -20 to 20 units and are drawn in black. The colour then switches
        ' to white for the grid.
        vec3 = Project(New Vector3(-20, 0, 0))
        l.Start = New Vector2(vec3.X, vec3.Y)
        vec3 = Project(New Vector3(20, 0, 0))
        l.End = vec3
        l.Draw()

        vec3 = Project(New Vector3(0, -20, 0))
        l.Start = New Vector2(vec3.X, vec3.Y)
        vec3 = Project(New Vector3(0, 20, 0))
        l.End = vec3
        l.Draw()
        l.Color = Color.White

        'Draw the Meters
        Dim c1, c2 As Integer
        ' Grid density follows the camera distance. At the default Z of -2.5, j runs 1, 2, 3 …
        ' 200, giving lines every 0.1 up to 20. Below -5, j steps by 2 (0.1, 0.3, 0.5 …). Below
        ' -10, j runs 5, 10 … 200, giving lines every 0.5. Each j draws four lines, at +s2 and -s2
        ' on both axes, each spanning -40 to 40.
        c1 = 1 : c2 = 1
        If mycam.Position.Z < -5 Then
            c1 = 2
        End If
        If mycam.Position.Z < -10 Then
            c1 = 5 : c2 = 5
        End If
        For j As Integer = c2 To 200 Step c1
            Dim s2 As Single = j * 0.1F
            vec3 = Project(New Vector3(-40, s2, 0))
            l.Start = New Vector2(vec3.X, vec3.Y)
            vec3 = Project(New Vector3(40, s2, 0))
            l.End = vec3
            l.Draw()

            vec3 = Project(New Vector3(s2, -40, 0))
            l.Start = New Vector2(vec3.X, vec3.Y)
            vec3 = Project(New Vector3(s2, 40, 0))
            l.End = vec3
            l.Draw()

            vec3 = Project(New Vector3(-40, -s2, 0))
            l.Start = New Vector2(vec3.X, vec3.Y)
            vec3 = Project(New Vector3(40, -s2, 0))
            l.End = vec3
            l.Draw()

            vec3 = Project(New Vector3(-s2, -40, 0))
            l.Start = New Vector2(vec3.X, vec3.Y)
            vec3 = Project(New Vector3(-s2, 40, 0))
            l.End = vec3
            l.Draw()
        Next
        l.EndBatch()
        myrenderstate.AntiAliasedLineEnable = d7

        ' Labels sit at each whole unit from 0 to 20 on all four half-axes. When i is 0 the origin
        ' label is drawn four times at the same spot.
        For i As Integer = 0 To 20
            vec3 = Project(New Vector3(i, 0, 0))
            TEXT1.Position = New Vector2(vec3.X, vec3.Y)
            TEXT1.Text = "U: " & i.ToString & vbNewLine & "V: 0.0"
            TEXT1.Render()

            vec3 = Project(New Vector3(-i, 0, 0))
            TEXT1.Position = New Vector2(vec3.X, vec3.Y)
            TEXT1.Text = "U: " & (-i).ToString & vbNewLine & "V: 0.0"
            TEXT1.Render()

            vec3 = Project(New Vector3(0, i, 0))
            TEXT1.Position = New Vector2(vec3.X, vec3.Y)
            TEXT1.Text = "U: 0.0" & vbNewLine & "V: " & i.ToString
            TEXT1.Render()

            vec3 = Project(New Vector3(0, -i, 0))
            TEXT1.Position = New Vector2(vec3.X, vec3.Y)
            TEXT1.Text = "U: 0.0" & vbNewLine & "V: " & (-i).ToString
            TEXT1.Render()
        Next


        myrenderstate.ZWriteEnable = d3
        myrenderstate.AlphaBlendEnable = d4
        myrenderstate.Clipping = d2
        myrenderstate.ZEnable = d1
        myrenderstate.Lighting = d5
    End Sub
    ''' <summary>
    ''' Records the drag origin, scaled into back-buffer space, in both rectangles. It does not
    ''' start dragging; the first left-button move does that.
    ''' </summary>
    Private Sub RenderTarget_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RenderTarget.MouseDown
        Dim a1, b1 As Integer
        a1 = e.X
        b1 = e.Y
        If RenderTarget.ClientRectangle.Height < corecopy.BackBufferHeight Then
            b1 = b1 + basey * b1
        ElseIf RenderTarget.ClientRectangle.Height > corecopy.BackBufferHeight Then
            b1 = b1 - basey * b1
        End If
        If RenderTarget.ClientRectangle.Width < corecopy.BackBufferWidth Then
            a1 = a1 + basex * a1
        ElseIf RenderTarget.ClientRectangle.Width > corecopy.BackBufferWidth Then
            a1 = a1 - basex * a1
        End If
        DragginRectangle.X = a1
        DragginRectangle.Y = b1

        DragginRectangleScreenSpace.X = a1
        DragginRectangleScreenSpace.Y = b1
    End Sub
    ''' <summary>
    ''' Ends the drag and clears the drawn rectangle, then completes DragginRectangle from the
    ''' release point. With the left button and Selector checked, it selects the points inside that
    ''' rectangle. Whatever the button, the grid is then rebuilt from Selection and the frame
    ''' repainted.
    ''' </summary>
    Private Sub RenderTarget_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RenderTarget.MouseUp
        Dragging = False
        newrec = Nothing
        DragginRectangleScreenSpace = Nothing
        Dim x1, y1 As Integer
        x1 = e.X
        y1 = e.Y
        If RenderTarget.ClientRectangle.Height < corecopy.BackBufferHeight Then
            y1 = y1 + basey * y1
        ElseIf RenderTarget.ClientRectangle.Height > corecopy.BackBufferHeight Then
            y1 = y1 - basey * y1
        End If
        If RenderTarget.ClientRectangle.Width < corecopy.BackBufferWidth Then
            x1 = x1 + basex * x1
        ElseIf RenderTarget.ClientRectangle.Width > corecopy.BackBufferWidth Then
            x1 = x1 - basex * x1
        End If

        ' Normalizes the rectangle so X and Y are its top-left corner. Example: origin x 300 and
        ' release x 100 give X = 100 and Width = 200.
        If x1 < DragginRectangle.X Then
            Dim a1 As Integer = DragginRectangle.X
            DragginRectangle.X = x1
            DragginRectangle.Width = a1 - DragginRectangle.X
        Else
            DragginRectangle.Width = x1 - DragginRectangle.X
        End If

        If y1 < DragginRectangle.Y Then
            Dim a1 As Integer = DragginRectangle.Y
            DragginRectangle.Y = y1
            DragginRectangle.Height = a1 - DragginRectangle.Y
        Else
            DragginRectangle.Height = y1 - DragginRectangle.Y
        End If
        If DragginRectangle.Height < 0 Then
            DragginRectangle.Height = Math.Abs(DragginRectangle.Height)
            DragginRectangle.Y = DragginRectangle.Y - DragginRectangle.Height
        End If
        If DragginRectangle.Width < 0 Then
            DragginRectangle.Width = Math.Abs(DragginRectangle.Width)
            DragginRectangle.X = DragginRectangle.X - DragginRectangle.Width
        End If

        ' Without Shift, the old selection gets its material colour back first. The first position
        ' of the vertex in the index list, divided by 3, gives its triangle, and ATTRIBUTES of
        ' that triangle picks the colorizer entry. Example: a vertex first found at position 7
        ' belongs to triangle 2. A triangle number past the end of ATTRIBUTES falls back to
        ' triangle 0.
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso Selector.Checked Then
            If Not shift Then
                For i = 0 To Selection.Count - 1 Step +1
                    If ind Is Nothing Then
                        Dim ind1 As Integer = Array.IndexOf(ind16, Selection(i)) \ 3
                        If ind1 = -1 Or ind1 >= ATTRIBUTES.Length Then
                            ind1 = 0
                        End If
                        Vertices1(Selection(i)).Color = colorizer(ATTRIBUTES(ind1))
                    Else
                        Dim ind1 As Integer = Array.IndexOf(ind, Selection(i)) \ 3
                        If ind1 = -1 Or ind1 >= ATTRIBUTES.Length Then
                            ind1 = 0
                        End If
                        Vertices1(Selection(i)).Color = colorizer(ATTRIBUTES(ind1))
                    End If
                Next
                Selection.Clear()
            End If

            ' The back-buffer rectangle and the camera matrices go to CollisionAide with an
            ' identity world. When the call returns True, newselection holds the indices of the
            ' vertices that were hit.
            Dim newselection As New List(Of Integer), vp As New Microsoft.DirectX.Direct3D.Viewport
            vp.MaxZ = 1 : vp.MinZ = 1
            vp.Height = corecopy.BackBufferHeight : vp.Width = corecopy.BackBufferWidth
            If CollisionAide.RectangleContainsVertices(Vertices1, DragginRectangle, vp, Matrix.Identity, mycam.CameraView, mycam.CameraLens, newselection) Then
                ' In material mode with CheckBox1 checked, a hit vertex is kept only if the
                ' triangle where it first appears in the index list has the chosen material (combo
                ' item k means material k-1). Vertices not found in the index list are skipped.
                ' Positions 0 and 1 both fall in triangle 0, as 0 \ 3 and 1 \ 3 do.
                If CheckBox1.Checked And SelectedFromCombo Then
                    If ComboBox1.SelectedIndex >= 0 Then
                        For i As Integer = 0 To newselection.Count - 1 Step +1
                            Dim a1 As Integer
                            If ind Is Nothing Then
                                a1 = Array.IndexOf(ind16, newselection(i))
                            Else
                                a1 = Array.IndexOf(ind, newselection(i))
                            End If

                            If a1 >= 0 Then


                                If a1 < 2 Then
                                    If Not Selection.Contains(newselection(i)) Then
                                        If ATTRIBUTES(0) = ComboBox1.SelectedIndex - 1 Then
                                            Selection.Add(newselection(i))
                                            Vertices1(newselection(i)).Color = Color.Red
                                        End If
                                    End If
                                Else

                                    If Not Selection.Contains(newselection(i)) Then
                                        If ATTRIBUTES(a1 \ 3) = ComboBox1.SelectedIndex - 1 Then
                                            Selection.Add(newselection(i))
                                            Vertices1(newselection(i)).Color = Color.Red
                                        End If
                                    End If
                                End If
                            End If

                        Next
                        If Selection.Count > 0 Then
                            Label2.Text = Selection.Count.ToString + "  Vertices Selected"
                        Else
                            Label2.Text = ""
                        End If
                    End If
                Else
                    ' Otherwise each hit vertex is added once and turned red. With Shift held, the
                    ' earlier selection was not cleared, so selections build up.
                    For i As Integer = 0 To newselection.Count - 1 Step +1
                        If Not Selection.Contains(newselection(i)) Then
                            Selection.Add(newselection(i))
                            Vertices1(newselection(i)).Color = Color.Red
                        End If
                    Next
                    If Selection.Count > 0 Then
                        Label2.Text = Selection.Count.ToString + "  Vertices Selected"
                    Else
                        Label2.Text = ""
                    End If
                End If
            Else
                Label2.Text = ""
            End If
        End If

        ' Row i of the grid, selec(i) and Selection(i) all describe the same vertex.
        ' DataGrid1_CellEndEdit depends on this alignment.
        selec.Clear()
        DataGrid1.Rows.Clear()
        For i As Integer = 0 To Selection.Count - 1
            selec.Add(New SelectedVertex)
            With selec(i)
                .t = UV(Selection(i))
                .ID = Selection(i)
                DataGrid1.Rows.Add(.ID, .t.X, .t.Y)
            End With
        Next
        PaintAll()
    End Sub
    Private Sub RenderTarget_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles RenderTarget.Paint
        PaintAll()
    End Sub
    ''' <summary>
    ''' Draws one full frame and presents it into RenderTarget. The frame holds the mesh with the
    ''' chosen material's texture, the vertex points, an optional triangle overlay, the grid and
    ''' labels, and the drag rectangle. Post-processing is turned off for the frame and restored in
    ''' Finally. The matrices and render states are saved, and the flags matricesSaved, wrapSaved
    ''' and statesSaved make sure that only values already captured are written back if drawing
    ''' throws.
    ''' </summary>
    Public Sub PaintAll()
        Dim ime As Boolean = corecopy.EnableScenePostProcessing
        corecopy.EnableScenePostProcessing = False
        Dim c1, c3 As Boolean, cc1 As Boolean
        Dim oldAlphaBlend As Boolean,
        projection, view, world As Matrix, nk As WrapCoordinates, oldClipping As Boolean, oldLighting As Boolean, oldColorVertex As Boolean
        Dim matricesSaved, wrapSaved, statesSaved As Boolean
        Try
            Try
                ' A plain grey material for the lit, Gouraud-shaded second pass over the
                ' triangles.
                Dim tam As New BaseMaterial(Color.Gray, Color.Gray, Color.Empty, Color.Empty, 0)
                projection = corecopy.Projection
                view = corecopy.View
                world = corecopy.World
                matricesSaved = True
                If corecopy Is Nothing Then
                    Exit Sub
                End If
                corecopy.Begin(Color.Gray)
                mycam.ApplyLensChanges()
                mycam.Update()
                ' Combo item k above 0 uses Materials(k-1). Its texture is its own when
                ' TextureReference is below 0, and otherwise is borrowed from
                ' Materials(TextureReference). A texture is rendered only when it exists and has
                ' been created. Item 0 uses drawWitoutMar.
                If ComboBox1.SelectedIndex > 0 Then
                    corecopy.Material = Materials(ComboBox1.SelectedIndex - 1).BaseMaterial
                    If Materials(ComboBox1.SelectedIndex - 1).TextureReference < 0 Then
                        If Materials(ComboBox1.SelectedIndex - 1).Texture IsNot Nothing Then
                            If Materials(ComboBox1.SelectedIndex - 1).Texture.Created Then
                                Materials(ComboBox1.SelectedIndex - 1).Texture.Render()
                            End If
                        End If
                    Else
                        If Materials(Materials(ComboBox1.SelectedIndex - 1).TextureReference).Texture IsNot Nothing Then
                            If Materials(Materials(ComboBox1.SelectedIndex - 1).TextureReference).Texture.Created Then
                                Materials(Materials(ComboBox1.SelectedIndex - 1).TextureReference).Texture.Render()
                            End If
                        End If
                    End If
                Else
                    corecopy.Material = drawWitoutMar
                End If

                ' Wrap0 is cleared only while the mesh is drawn and is put back right afterwards.
                nk = myrenderstate.Wrap0
                wrapSaved = True
                myrenderstate.Wrap0 = 0

                ' Refreshes the mesh before its World matrix is read for the draw.
                If drawonmesh.Transformed Then drawonmesh.Update()

                corecopy.World = drawonmesh.World
                drawonmesh.Render(0, False)
                myrenderstate.Wrap0 = nk
                corecopy.World = Matrix.Identity
                corecopy.Texture = Nothing

                ' Depth testing and writing are turned off so the points and lines stay on top of
                ' the mesh. ColorVertex is turned on so each vertex's own colour shows, including
                ' red for selected ones.
                oldAlphaBlend = myrenderstate.AlphaBlendEnable
                oldColorVertex = myrenderstate.ColorVertex
                oldLighting = myrenderstate.Lighting
                oldClipping = myrenderstate.Clipping
                c1 = myrenderstate.ZWriteEnable
                c3 = myrenderstate.ZEnable
                cc1 = myrenderstate.AntiAliasedLineEnable
                statesSaved = True
                myrenderstate.ZWriteEnable = False
                myrenderstate.ZEnable = False
                myrenderstate.Clipping = False
                myrenderstate.AlphaBlendEnable = False
                myrenderstate.Lighting = False
                myrenderstate.ColorVertex = True
                myrenderstate.AntiAliasedLineEnable = False

                ' There are four drawing cases. Outside material mode, with CheckBox1 and a
                ' selection, only the selected points are drawn; otherwise all points are drawn.
                ' In material mode with CheckBox1, the selected points and only the chosen
                ' material's triangles are drawn. In material mode without CheckBox1, everything
                ' is drawn. When CheckBox2 is checked, the triangles get an alpha-blended
                ' vertex-colour pass followed by a grey shaded pass.
                If SelectedFromCombo = False Then

                    If CheckBox1.Checked And Selection.Count > 0 Then
                        ' just render the selected stuff

                        arrayfromcombo.Clear()
                        For i As Integer = 0 To Selection.Count - 1
                            arrayfromcombo.Add(Vertices1(Selection(i)))
                        Next
                        If arrayfromcombo.Count <> 0 Then
                            corecopy.DrawPointsFromArray(arrayfromcombo.ToArray, 5.0F)
                        Else
                            corecopy.DrawPointsFromArray(Vertices1, 5.0F)
                            If CheckBox2.Checked Then
                                If ind Is Nothing Then
                                    myrenderstate.AlphaBlendEnable = True
                                    corecopy.DrawTrianglesFromArray(Vertices2, ind16, True)
                                    myrenderstate.AlphaBlendEnable = False
                                    Dim cl As ShadingMode = corecopy.ShadingMode
                                    myrenderstate.ColorVertex = False
                                    myrenderstate.Lighting = True
                                    corecopy.Material = tam
                                    corecopy.ShadingMode = ShadingMode.Gouraud
                                    corecopy.Replicate()
                                    ' The shading mode saved in cl is put back so the change stays
                                    ' within this overlay.
                                    corecopy.ShadingMode = cl
                                Else
                                    myrenderstate.AlphaBlendEnable = True
                                    corecopy.DrawTrianglesFromArray(Vertices2, ind, True)
                                    myrenderstate.AlphaBlendEnable = False
                                    Dim cl As ShadingMode = corecopy.ShadingMode
                                    myrenderstate.ColorVertex = False
                                    myrenderstate.Lighting = True
                                    corecopy.Material = tam
                                    corecopy.ShadingMode = ShadingMode.Gouraud
                                    corecopy.Replicate()
                                    corecopy.ShadingMode = cl
                                End If
                            End If
                        End If
                    Else


                        corecopy.DrawPointsFromArray(Vertices1, 5.0F)
                        If CheckBox2.Checked Then
                            If ind Is Nothing Then
                                myrenderstate.AlphaBlendEnable = True
                                corecopy.DrawTrianglesFromArray(Vertices2, ind16, False)
                                myrenderstate.AlphaBlendEnable = False
                                Dim cl As ShadingMode = corecopy.ShadingMode
                                myrenderstate.ColorVertex = False
                                corecopy.Material = tam
                                myrenderstate.Lighting = True
                                corecopy.ShadingMode = ShadingMode.Gouraud
                                corecopy.DrawTrianglesFromArray(Vertices2, ind16, False)
                                corecopy.ShadingMode = cl
                            Else
                                myrenderstate.AlphaBlendEnable = True
                                corecopy.DrawTrianglesFromArray(Vertices2, ind, False)
                                myrenderstate.AlphaBlendEnable = False
                                Dim cl As ShadingMode = corecopy.ShadingMode
                                myrenderstate.ColorVertex = False
                                corecopy.Material = tam
                                corecopy.ShadingMode = ShadingMode.Gouraud
                                corecopy.DrawTrianglesFromArray(Vertices2, ind, False)
                                corecopy.ShadingMode = cl
                            End If
                        End If
                    End If

                ElseIf CheckBox1.Checked Then
                    arrayfromcombo.Clear()
                    For i As Integer = 0 To Selection.Count - 1
                        arrayfromcombo.Add(Vertices1(Selection(i)))
                    Next
                    If arrayfromcombo.Count <> 0 Then
                        corecopy.DrawPointsFromArray(arrayfromcombo.ToArray, 5.0F)
                        If CheckBox2.Checked Then
                            If ind Is Nothing Then
                                myrenderstate.AlphaBlendEnable = True
                                ' ComboIndex16/ComboIndex hold only the chosen material's
                                ' triangles, so the overlay outlines just that part of the mesh.
                                corecopy.DrawTrianglesFromArray(Vertices2, ComboIndex16, False)
                                myrenderstate.AlphaBlendEnable = False
                                Dim cl As ShadingMode = corecopy.ShadingMode
                                myrenderstate.ColorVertex = False
                                corecopy.Material = tam
                                corecopy.ShadingMode = ShadingMode.Gouraud
                                corecopy.DrawTrianglesFromArray(Vertices2, ComboIndex16, False)
                                corecopy.ShadingMode = cl
                            Else
                                myrenderstate.AlphaBlendEnable = True
                                corecopy.DrawTrianglesFromArray(Vertices2, ComboIndex, False)
                                myrenderstate.AlphaBlendEnable = False
                                Dim cl As ShadingMode = corecopy.ShadingMode
                                myrenderstate.ColorVertex = False
                                corecopy.Material = tam
                                corecopy.ShadingMode = ShadingMode.Gouraud
                                corecopy.DrawTrianglesFromArray(Vertices2, ComboIndex, False)
                                corecopy.ShadingMode = cl
                            End If
                        End If
                    Else
                        ' An empty selection in material mode drops back out of it, so later box
                        ' selections are no longer filtered by material, and all points are drawn.
                        SelectedFromCombo = False
                        corecopy.DrawPointsFromArray(Vertices1, 5.0F)
                        If CheckBox2.Checked Then
                            If ind Is Nothing Then
                                myrenderstate.AlphaBlendEnable = True
                                corecopy.DrawTrianglesFromArray(Vertices2, ind16, False)
                                myrenderstate.AlphaBlendEnable = False
                                Dim cl As ShadingMode = corecopy.ShadingMode
                                myrenderstate.ColorVertex = False
                                corecopy.Material = tam
                                myrenderstate.Lighting = True
                                corecopy.ShadingMode = ShadingMode.Gouraud
                                corecopy.DrawTrianglesFromArray(Vertices2, ind16, False)
                                corecopy.ShadingMode = cl
                            Else
                                myrenderstate.AlphaBlendEnable = True
                                corecopy.DrawTrianglesFromArray(Vertices2, ind, False)
                                myrenderstate.AlphaBlendEnable = False
                                Dim cl As ShadingMode = corecopy.ShadingMode
                                myrenderstate.ColorVertex = False
                                corecopy.Material = tam
                                corecopy.ShadingMode = ShadingMode.Gouraud
                                corecopy.DrawTrianglesFromArray(Vertices2, ind, False)
                                corecopy.ShadingMode = cl
                            End If
                        End If
                    End If
                Else
                    corecopy.DrawPointsFromArray(Vertices1, 5.0F)
                    If CheckBox2.Checked Then
                        If ind Is Nothing Then
                            myrenderstate.AlphaBlendEnable = True
                            corecopy.DrawTrianglesFromArray(Vertices2, ind16, False)
                            myrenderstate.AlphaBlendEnable = False
                            Dim cl As ShadingMode = corecopy.ShadingMode
                            myrenderstate.ColorVertex = False
                            corecopy.Material = tam
                            myrenderstate.Lighting = True
                            corecopy.ShadingMode = ShadingMode.Gouraud
                            corecopy.DrawTrianglesFromArray(Vertices2, ind16, False)
                            corecopy.ShadingMode = cl
                        Else
                            myrenderstate.AlphaBlendEnable = True
                            corecopy.DrawTrianglesFromArray(Vertices2, ind, False)
                            myrenderstate.AlphaBlendEnable = False
                            Dim cl As ShadingMode = corecopy.ShadingMode
                            myrenderstate.ColorVertex = False
                            corecopy.Material = tam
                            corecopy.ShadingMode = ShadingMode.Gouraud
                            corecopy.DrawTrianglesFromArray(Vertices2, ind, False)
                            corecopy.ShadingMode = cl
                        End If
                    End If
                End If
                ' Antialiased lines stay off until after the selection rectangle is drawn and are
                ' restored further down.
                myrenderstate.AlphaBlendEnable = oldAlphaBlend
                myrenderstate.Lighting = oldLighting
                myrenderstate.ColorVertex = oldColorVertex
                myrenderstate.Clipping = oldClipping
                myrenderstate.ZEnable = c3
                myrenderstate.ZWriteEnable = c1
                rendertext()

                TopMost = False
                ' The four edges come from newrec, which MouseMove keeps normalized, so Width and
                ' Height are never negative here.
                If Dragging And Selector.Checked Then

                    LineRec.Start = New Vector2(newrec.X, newrec.Y)
                    LineRec.End = New Vector2(newrec.X + newrec.Width, newrec.Y)
                    LineRec.Render()
                    LineRec.Start = New Vector2(newrec.X, newrec.Y)
                    LineRec.End = New Vector2(newrec.X, newrec.Y + newrec.Height)
                    LineRec.Render()
                    LineRec.Start = New Vector2(newrec.X + newrec.Width, newrec.Y + newrec.Height)
                    LineRec.End = New Vector2(newrec.X, newrec.Y + newrec.Height)
                    LineRec.Render()
                    LineRec.Start = New Vector2(newrec.X + newrec.Width, newrec.Y)
                    LineRec.End = New Vector2(newrec.X + newrec.Width, newrec.Y + newrec.Height)
                    LineRec.Render()

                End If
                myrenderstate.AntiAliasedLineEnable = cc1
                ' Presents without filtering, then restores the matrices that were captured at the
                ' top.
                corecopy.Present(RenderTarget, Microsoft.DirectX.Direct3D.Filter.None)

                corecopy.Projection = projection
                corecopy.View = view
                corecopy.World = world
            Catch ex As Exception
                ' On failure the error is written to the debug output and only the states already
                ' captured are restored. The frame is not presented.
                System.Diagnostics.Debug.WriteLine(ex.ToString())
                If wrapSaved Then myrenderstate.Wrap0 = nk
                If statesSaved Then
                    myrenderstate.AlphaBlendEnable = oldAlphaBlend
                    myrenderstate.Lighting = oldLighting
                    myrenderstate.ColorVertex = oldColorVertex
                    myrenderstate.Clipping = oldClipping
                    myrenderstate.ZEnable = c3
                    myrenderstate.ZWriteEnable = c1
                    myrenderstate.AntiAliasedLineEnable = cc1
                End If
                If matricesSaved Then
                    corecopy.Projection = projection
                    corecopy.View = view
                    corecopy.World = world
                End If
            End Try
        Finally
            ' Runs even on the early Exit Sub, so post-processing is always put back to its
            ' previous setting.
            If corecopy IsNot Nothing Then corecopy.EnableScenePostProcessing = ime
        End Try
    End Sub
    ''' <summary>
    ''' Scales the mouse point into back-buffer space. A left-button move grows the drag rectangle
    ''' and, in Translate, ROTATE or scale1 mode, transforms the selection. A middle-button move
    ''' pans the camera. Each transform uses the change since the previous event, and the new point
    ''' is stored at the end.
    ''' </summary>
    Private Sub RenderTarget_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles RenderTarget.MouseMove
        Dim a1, b1 As Integer, decide_for_rendering As Boolean = Nothing
        a1 = e.X
        b1 = e.Y
        If RenderTarget.ClientRectangle.Height < corecopy.BackBufferHeight Then
            b1 = b1 + basey * b1
        ElseIf RenderTarget.ClientRectangle.Height > corecopy.BackBufferHeight Then
            b1 = b1 - basey * b1
        End If
        If RenderTarget.ClientRectangle.Width < corecopy.BackBufferWidth Then
            a1 = a1 + basex * a1
        ElseIf RenderTarget.ClientRectangle.Width > corecopy.BackBufferWidth Then
            a1 = a1 - basex * a1
        End If
        ' Any left-button move starts a drag, even in a transform mode. The rectangle is still
        ' drawn only when Selector is checked.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Dragging = True
            decide_for_rendering = True
        End If
        If Dragging Then
            DragginRectangle.Width = a1 - DragginRectangle.X

            DragginRectangle.Height = b1 - DragginRectangle.Y

            DragginRectangleScreenSpace.Width = a1 - DragginRectangleScreenSpace.X
            DragginRectangleScreenSpace.Height = b1 - DragginRectangleScreenSpace.Y
        End If

        If e.Button = Windows.Forms.MouseButtons.Left Then

            If Translate.Checked Then
                If Selection.Count >= 1 Then


                    ' Moves the selection by 0.001 units per pixel along the camera view's Right
                    ' and Up vectors. Up is negated because screen y grows downward. Z is zeroed
                    ' to keep points in the UV plane. Example: 50 pixels of motion moves the
                    ' points 0.05 units.
                    Dim shft As Vector3 = (mycam.CameraView.Right * (a1 - difx1) * 0.001F)
                    shft += (-mycam.CameraView.Up * (b1 - dify1) * 0.001F)
                    shft.Z = 0
                    For i As Integer = 0 To Selection.Count - 1 Step +1
                        Dim ind1 As Integer = Selection(i)
                        ' Writing Vertices1, then Vertices2, then UV keeps all three arrays in
                        ' step for this vertex.
                        Vertices1(ind1).Position += shft
                        Vertices2(ind1).Position = Vertices1(ind1).Position
                        UV(ind1).X = Vertices2(ind1).Position.X
                        UV(ind1).Y = Vertices2(ind1).Position.Y
                    Next
                    decide_for_rendering = True
                End If
            ElseIf ROTATE.Checked Then
                If Selection.Count >= 1 Then
                    ' Horizontal and vertical motion are added together and turned into a roll of
                    ' 0.001 radians per pixel about the Z axis, which rotates the points about the
                    ' origin of the UV plane. Example: 30 pixels right and 20 down give 0.05
                    ' radians.
                    Dim ss As Single
                    ss = a1 - difx1
                    ss += b1 - dify1
                    Dim mat As Matrix
                    mat = Matrix.RotationYawPitchRoll(0, 0, ss * 0.001F)
                    For i As Integer = 0 To Selection.Count - 1 Step +1
                        Dim ind1 As Integer = Selection(i)
                        Vertices1(ind1).Position = Vector3.TransformCoordinate(Vertices1(ind1).Position, mat)
                        Vertices2(ind1).Position = Vertices1(ind1).Position
                        UV(ind1).X = Vertices2(ind1).Position.X
                        UV(ind1).Y = Vertices2(ind1).Position.Y
                    Next
                    decide_for_rendering = True
                End If
            ElseIf scale1.Checked Then
                If Selection.Count >= 1 Then


                    ' Adding (1,1,1) makes a motionless event the identity scale. Example: if
                    ' Right is (1,0,0), moving 100 pixels right scales X by 1.1 about the origin.
                    ' The factor is applied on every event, so it compounds over a drag.
                    Dim shft As Vector3 = (mycam.CameraView.Right * (a1 - difx1) * 0.001F)
                    shft += (-mycam.CameraView.Up * (b1 - dify1) * 0.001F)
                    shft += New Vector3(1, 1, 1)
                    Dim scale As Matrix = Matrix.Scaling(shft)

                    For i As Integer = 0 To Selection.Count - 1 Step +1
                        Dim ind1 As Integer = Selection(i)
                        Vertices1(ind1).Position = Vector3.Transform(Vertices1(ind1).Position, scale)
                        Vertices2(ind1).Position = Vertices1(ind1).Position
                        UV(ind1).X = Vertices2(ind1).Position.X
                        UV(ind1).Y = Vertices2(ind1).Position.Y
                    Next
                    decide_for_rendering = True
                End If
            End If
        ElseIf e.Button = Windows.Forms.MouseButtons.Middle Then
            ' Pans opposite to horizontal mouse motion at 0.001 units per pixel. The target
            ' follows the position in X and Y so the view stays square to the plane. Both X and Y
            ' are then clamped to the range -10 to 10.
            mycam.Position += New Vector3(-(a1 - difx1) * 0.001F, (b1 - dify1) * 0.001F, 0)
            mycam.Target = New Vector3(mycam.Position.X, mycam.Position.Y, mycam.Target.Z)
            If mycam.Position.X > 10 Then
                mycam.Position = New Vector3(10, mycam.Position.Y, mycam.Position.Z)
                mycam.Target = New Vector3(mycam.Position.X, mycam.Position.Y, mycam.Target.Z)
            ElseIf mycam.Position.X < -10 Then
                mycam.Position = New Vector3(-10, mycam.Position.Y, mycam.Position.Z)
                mycam.Target = New Vector3(mycam.Position.X, mycam.Position.Y, mycam.Target.Z)
            End If
            If mycam.Position.Y > 10 Then
                mycam.Position = New Vector3(mycam.Position.X, 10, mycam.Position.Z)
                mycam.Target = New Vector3(mycam.Position.X, mycam.Position.Y, mycam.Target.Z)
            ElseIf mycam.Position.Y < -10 Then
                mycam.Position = New Vector3(mycam.Position.X, -10, mycam.Position.Z)
                mycam.Target = New Vector3(mycam.Position.X, mycam.Position.Y, mycam.Target.Z)
            End If
            decide_for_rendering = True
        End If

        dify1 = b1 : difx1 = a1

        ' Builds newrec from the signed screen-space rectangle. When the width is negative, X
        ' becomes the current point and Width becomes the origin minus that point. Example: origin
        ' 300 and current 100 give X 100 and Width 200. Height is handled the same way.
        If decide_for_rendering Then
            If Dragging Then

                If DragginRectangleScreenSpace.Width < 0 Then
                    newrec.Width = DragginRectangleScreenSpace.X - a1
                    newrec.X = a1
                Else
                    newrec.X = DragginRectangleScreenSpace.X
                    newrec.Width = DragginRectangleScreenSpace.Width
                End If

                If DragginRectangleScreenSpace.Height < 0 Then
                    newrec.Height = DragginRectangleScreenSpace.Y - b1
                    newrec.Y = b1
                Else
                    newrec.Y = DragginRectangleScreenSpace.Y
                    newrec.Height = DragginRectangleScreenSpace.Height
                End If

            End If
            PaintAll()
        End If


    End Sub
    ''' <summary>
    ''' Works while RenderTarget has focus because the constructor turns on KeyPreview.
    ''' </summary>
    Private Sub UVEditor_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Windows.Forms.Keys.ShiftKey Then shift = True
    End Sub
    Private Sub UVEditor_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        If e.KeyCode = Windows.Forms.Keys.ShiftKey Then shift = False
    End Sub
    ''' <summary>
    ''' Creates a camera limited to 2D movement, 2.5 units in front of the origin, with a near plane
    ''' of 0.1 and a far plane of 30. The aspect ratio comes from RenderTarget's size.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        KeyPreview = True
        ' Add any initialization after the InitializeComponent() call.
        mycam = New ConstrainedCamera(New CameraRestriction With {.RestrictionTemplate = CameraTag.Limit2DMovement})
        mycam.Enabled = True
        mycam.Target = New Vector3(0, 0, 0)
        mycam.Position = New Vector3(0, 0, -2.5F)
        mycam.AspectRatio = RenderTarget.Width / RenderTarget.Height
        mycam.NearView = 0.1
        mycam.FarView = 30
        AddHandler Load, AddressOf UVEditor_Load
        AddHandler Button2.Click, AddressOf Button2_Click
        AddHandler Button1.Click, AddressOf Button1_Click_1
        AddHandler Button3.Click, AddressOf Button3_Click
        AddHandler Button4.Click, AddressOf Button4_Click
    End Sub
    ''' <summary>
    ''' Item 0 or no selection clears the current selection, restores material colours and leaves
    ''' material mode. Any other item k enters material mode and selects the in-range vertices of
    ''' each triangle whose ATTRIBUTES entry equals k-1. It also records those triangles' indices in
    ''' order for PaintAll and recolours all other triangles' vertices. Exceptions are swallowed,
    ''' and the label, grid and frame are refreshed afterwards.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        Dim comboIndices As New List(Of Integer), comboIndices16 As New List(Of Short)
        Try
            If ComboBox1.SelectedIndex = 0 Then
                If Selection.Count > 0 Then
                    For i As Integer = 0 To Selection.Count - 1
                        If ind Is Nothing Then
                            Dim ind1 As Integer = Array.IndexOf(ind16, Selection(i)) \ 3
                            Vertices1(Selection(i)).Color = colorizer(ATTRIBUTES(ind1))
                        Else
                            Dim ind1 As Integer = Array.IndexOf(ind, Selection(i)) \ 3
                            If ind1 < 0 Or ind1 >= ATTRIBUTES.Length Then
                                ind1 = 0
                            End If
                            Vertices1(Selection(i)).Color = colorizer(ATTRIBUTES(ind1))
                        End If
                    Next
                    Selection.Clear()
                End If
                SelectedFromCombo = False
            ElseIf ComboBox1.SelectedIndex < 0 Then
                If Selection.Count > 0 Then
                    For i As Integer = 0 To Selection.Count - 1
                        If ind Is Nothing Then
                            Dim ind1 As Integer = Array.IndexOf(ind16, Selection(i)) \ 3
                            If ind1 < 0 Or ind1 >= ATTRIBUTES.Length Then
                                ind1 = 0
                            End If
                            Vertices1(Selection(i)).Color = colorizer(ATTRIBUTES(ind1))
                        Else
                            Dim ind1 As Integer = Array.IndexOf(ind, Selection(i)) \ 3
                            If ind1 < 0 Or ind1 >= ATTRIBUTES.Length Then
                                ind1 = 0
                            End If
                            Vertices1(Selection(i)).Color = colorizer(ATTRIBUTES(ind1))
                        End If
                    Next
                    Selection.Clear()
                End If
                SelectedFromCombo = False
            Else
                SelectedFromCombo = True
                Selection.Clear()

                ' Material slot 0 of the mesh receives a new BaseMaterial built from the colours
                ' and sharpness of Materials(0).
                drawonmesh.Material(0).BaseMaterial = New BaseMaterial(Materials(0).BaseMaterial.AmbientColor, Materials(0).BaseMaterial.DiffuseColor, Materials(0).BaseMaterial.EmissiveColor, Materials(0).BaseMaterial.SpecularColor, Materials(0).BaseMaterial.SpecularSharpness)

                For i As Integer = 0 To ATTRIBUTES.Length - 1 Step +1
                    ' Triangle i occupies index positions 3i to 3i+2. Example: triangle 4 uses
                    ' positions 12, 13 and 14.
                    Dim ind1 As Integer = i * 3
                    If ATTRIBUTES(i) = ComboBox1.SelectedIndex - 1 Then

                        If ind Is Nothing Then
                            Dim ix As Integer = ind16(ind1)
                            comboIndices16.Add(ix)

                            If Not Selection.Contains(ix) AndAlso ix >= 0 And ix < Vertices1.Length Then
                                Selection.Add(ix)
                                Vertices1(Selection(Selection.Count - 1)).Color = Color.Red
                            End If

                            ix = ind16(ind1 + 1)
                            comboIndices16.Add(ix)
                            If Not Selection.Contains(ix) AndAlso ix >= 0 And ix < Vertices1.Length Then
                                Selection.Add(ix)
                                Vertices1(Selection(Selection.Count - 1)).Color = Color.Red
                            End If


                            ix = ind16(ind1 + 2)
                            comboIndices16.Add(ix)
                            If Not Selection.Contains(ix) Then
                                If ix >= 0 And ix < Vertices1.Length Then
                                    Selection.Add(ix)
                                    Vertices1(Selection(Selection.Count - 1)).Color = Color.Red
                                End If
                            End If
                        Else
                            Dim ix As Integer = ind(ind1)
                            comboIndices.Add(ix)
                            If Not Selection.Contains(ix) AndAlso ix >= 0 And ix < Vertices1.Length Then
                                Selection.Add(ix)
                                Vertices1(Selection(Selection.Count - 1)).Color = Color.Red
                            End If

                            ix = ind(ind1 + 1)
                            comboIndices.Add(ix)
                            If Not Selection.Contains(ix) AndAlso ix >= 0 And ix < Vertices1.Length Then
                                Selection.Add(ix)
                                Vertices1(Selection(Selection.Count - 1)).Color = Color.Red
                            End If


                            ix = ind(ind1 + 2)
                            comboIndices.Add(ix)
                            If Not Selection.Contains(ix) AndAlso ix >= 0 And ix < Vertices1.Length Then
                                Selection.Add(ix)
                                Vertices1(Selection(Selection.Count - 1)).Color = Color.Red
                            End If
                        End If
                    Else
                        If ind Is Nothing Then
                            Dim c1, c2, c3 As Integer
                            c1 = ind16(ind1) : c2 = ind16(ind1 + 1) : c3 = ind16(ind1 + 2)
                            If c1 > -1 Then Vertices1(c1).Color = colorizer(ATTRIBUTES(i))
                            If c2 > -1 Then Vertices1(c2).Color = colorizer(ATTRIBUTES(i))
                            If c3 > -1 Then Vertices1(c3).Color = colorizer(ATTRIBUTES(i))
                        Else
                            Vertices1(ind(ind1)).Color = colorizer(ATTRIBUTES(i))
                            Vertices1(ind(ind1 + 1)).Color = colorizer(ATTRIBUTES(i))
                            Vertices1(ind(ind1 + 2)).Color = colorizer(ATTRIBUTES(i))
                        End If

                    End If
                Next


                ' Only the array matching the current index format is replaced. The other keeps
                ' its previous contents.
                If ind Is Nothing Then ComboIndex16 = comboIndices16.ToArray Else ComboIndex = comboIndices.ToArray
            End If

        Catch ex As Exception

        End Try


        ' The count covers every distinct vertex added, whether through the combo box or a box
        ' selection.
        If Selection.Count > 0 Then
            Label2.Text = Selection.Count.ToString + "  Vertices Selected"
        Else
            Label2.Text = ""
        End If

        selec.Clear()
        DataGrid1.Rows.Clear()
        For i As Integer = 0 To Selection.Count - 1
            selec.Add(New SelectedVertex)
            With selec(i)
                .t = UV(Selection(i))
                .ID = Selection(i)
                DataGrid1.Rows.Add(.ID, .t.X, .t.Y)
            End With
        Next
        PaintAll()
        ' Focus goes back to the view so that mouse and key input reach it after the combo box is
        ' used.
        RenderTarget.Focus()
    End Sub
    ''' <summary>
    ''' Recomputes the mouse scaling ratios and resets the camera to its default view with the new
    ''' aspect ratio. When the sizes are equal, the ratios keep their old values, but the mouse
    ''' handlers skip the adjustment in that case anyway.
    ''' </summary>
    Private Sub RenderTarget_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles RenderTarget.Resize

        If corecopy Is Nothing Then Exit Sub
        If RenderTarget Is Nothing Then Exit Sub
        If RenderTarget.ClientRectangle.Height < corecopy.BackBufferHeight Then
            basey = corecopy.BackBufferHeight - RenderTarget.ClientRectangle.Height
            basey /= RenderTarget.ClientRectangle.Height
        ElseIf RenderTarget.ClientRectangle.Height > corecopy.BackBufferHeight Then
            basey = RenderTarget.ClientRectangle.Height - corecopy.BackBufferHeight
            basey /= RenderTarget.ClientRectangle.Height
        End If
        If RenderTarget.ClientRectangle.Width < corecopy.BackBufferWidth Then
            basex = corecopy.BackBufferWidth - RenderTarget.ClientRectangle.Width
            basex /= RenderTarget.ClientRectangle.Width
        ElseIf RenderTarget.ClientRectangle.Width > corecopy.BackBufferWidth Then
            basex = RenderTarget.ClientRectangle.Width - corecopy.BackBufferWidth
            basex /= RenderTarget.ClientRectangle.Width
        End If
        If mycam IsNot Nothing Then
            mycam.Target = New Vector3(0, 0, 0)
            mycam.Position = New Vector3(0, 0, -2.5F)
            mycam.AspectRatio = RenderTarget.Width / RenderTarget.Height
            mycam.NearView = 0.1
            mycam.FarView = 30
            mycam.ApplyLensChanges()
        End If
    End Sub
    ''' <summary>
    ''' Does the same work as RenderTarget_Resize but then repaints. It leaves the lens to PaintAll,
    ''' which applies lens changes each frame.
    ''' </summary>
    Private Sub UVEditor_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        If corecopy Is Nothing Then Exit Sub
        If RenderTarget Is Nothing Then Exit Sub

        If RenderTarget.ClientRectangle.Height < corecopy.BackBufferHeight Then
            basey = corecopy.BackBufferHeight - RenderTarget.ClientRectangle.Height
            basey /= RenderTarget.ClientRectangle.Height
        ElseIf RenderTarget.ClientRectangle.Height > corecopy.BackBufferHeight Then
            basey = RenderTarget.ClientRectangle.Height - corecopy.BackBufferHeight
            basey /= RenderTarget.ClientRectangle.Height
        End If
        If RenderTarget.ClientRectangle.Width < corecopy.BackBufferWidth Then
            basex = corecopy.BackBufferWidth - RenderTarget.ClientRectangle.Width
            basex /= RenderTarget.ClientRectangle.Width
        ElseIf RenderTarget.ClientRectangle.Width > corecopy.BackBufferWidth Then
            basex = RenderTarget.ClientRectangle.Width - corecopy.BackBufferWidth
            basex /= RenderTarget.ClientRectangle.Width
        End If

        mycam.Target = New Vector3(0, 0, 0)
        mycam.Position = New Vector3(0, 0, -2.5F)
        mycam.AspectRatio = RenderTarget.Width / RenderTarget.Height
        mycam.NearView = 0.1
        mycam.FarView = 30

        PaintAll()
    End Sub
    ''' <summary>
    ''' Repaints only in material mode.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If SelectedFromCombo Then PaintAll()
    End Sub
    ''' <summary>
    ''' f1 is 0.001 per unit of wheel delta, and the number of zoom steps is delta \ 30. Example:
    ''' +120 gives four steps of 0.12, and -120 gives i from -3 to 0, also four steps, of -0.12.
    ''' Each step repaints. Positive deltas stop at, and clamp Z to, -0.11; negative deltas stop at,
    ''' and clamp Z to, -20.
    ''' </summary>
    Private Sub UVEditor_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        Dim f1 As Single
        If e.Delta = 0 Then

        Else
            f1 = e.Delta * 0.001F
        End If

        If e.Delta > 0 Then
            For i As Integer = 0 To (e.Delta \ 30) - 1
                If mycam.Position.Z >= -0.11 Then
                    mycam.Position = New Vector3(mycam.Position.X, mycam.Position.Y, -0.11)
                    Exit For
                Else
                    mycam.Zoom(f1)
                    PaintAll()
                End If
            Next
        Else
            For i As Integer = e.Delta \ 30 + 1 To 0
                If mycam.Position.Z <= -20 Then
                    mycam.Position = New Vector3(mycam.Position.X, mycam.Position.Y, -20)
                    Exit For
                Else
                    mycam.Zoom(f1)
                    PaintAll()
                End If

            Next
        End If


    End Sub
    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        PaintAll()
    End Sub
    ''' <summary>
    ''' Column 1 edits U and column 2 edits V, while column 0 holds the vertex ID. The new value
    ''' goes into selec, and both vertex arrays are rebuilt from Tu and Tv with Z set to 0. UV is
    ''' not touched here; it is updated on close. Text that cannot convert to a number raises
    ''' InvalidCastException, which is ignored, and the frame is still repainted.
    ''' </summary>
    Private Sub DataGrid1_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGrid1.CellEndEdit

        Dim column, row As Integer
        Try
            row = e.RowIndex
            column = e.ColumnIndex
            If row < 0 Or column < 0 Or selec.Count = 0 Or selec.Count <= row Then
                Exit Sub
            ElseIf column = 1 Then
                selec(row).Tu = DataGrid1.Item(column, row).Value
                Vertices1(Selection(row)).Position = New Vector3(selec(row).Tu, selec(row).Tv, 0)
                Vertices2(Selection(row)).Position = New Vector3(selec(row).Tu, selec(row).Tv, 0)
            ElseIf column = 2 Then
                selec(row).Tv = DataGrid1.Item(column, row).Value
                Vertices1(Selection(row)).Position = New Vector3(selec(row).Tu, selec(row).Tv, 0)
                Vertices2(Selection(row)).Position = New Vector3(selec(row).Tu, selec(row).Tv, 0)
            End If
        Catch ex As InvalidCastException

        End Try
        PaintAll()

    End Sub

End Class
