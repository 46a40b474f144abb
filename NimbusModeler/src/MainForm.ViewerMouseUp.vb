' Handles mouse release in the 3D viewer and rebuilds viewer resources. Viewer_MouseUp scales the
' cursor into back-buffer coordinates using the basex/basey ratios that Viewer_Resize keeps
' current, and normalizes the drag rectangle. It then dispatches on Globals.editMode to a handler,
' which must read RectangleAssistant.DragginRectangle during the call because the rectangle is
' reset right after. Vertex editing keeps SelectedVertices, EditVertices colours, selectedVert and
' SelectedFacesCenter consistent with each other and with the menus and grid. ViewerHadFocus links
' the focus handlers to object picking. ViewerOnCoreLost rebuilds device-bound objects, and
' RebuildAnimation writes the weight-editing meshes back into the selected animation layer.
Imports System.Runtime.CompilerServices
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.IO
Imports Nimbus
Imports Nimbus.CollisionAide
Imports Nimbus.UIRender
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Updates the vertex selection from the drag rectangle on a left release with no mouse
    ''' operation in progress. Selected vertices are drawn red and unselected ones blue, and
    ''' SelectedVertices holds their indexes. For plain geometry it fills the data grid with the
    ''' selection. For bones, weight edit geometry and animation layer containers it marks the
    ''' weight meshes' vertices and their centres.
    ''' </summary>
    Private Sub ModifyVerticesOnMouseUp(ByVal x As Integer, ByVal y As Integer, ByVal e As MouseButtons)

        ' Camera forward vector; a normal whose dot product with it is below zero faces the
        ' viewer, and only such vertices are picked when back-face selection is off.
        Dim CamDir As Nimbus.Vector3 = Globals.NimbusScene.Camera(Globals.NimbusScene.SelectedCamera).CameraView.Forward
        If e = Windows.Forms.MouseButtons.Left And MouseOperation = NimbusModeler.MouseOperation.None Then
            If Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry Then
                Dim VerticesInside As List(Of Integer) = New List(Of Integer)

                ' VerticesInside receives the indexes of the EditVertices entries whose
                ' projection, through the object's world matrix and the selected camera, lies
                ' inside the normalized drag rectangle. A False result means nothing was hit.
                If Nimbus.CollisionAide.RectangleContainsVertices(EditVertices.ToArray, RectangleAssistant.DragginRectangle, Nimbus.UIRender.Core.ViewPort, Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).World, Globals.NimbusScene.Camera(Globals.NimbusScene.SelectedCamera).CameraView, Globals.NimbusScene.Camera(Globals.NimbusScene.SelectedCamera).CameraLens, VerticesInside) Then

                    ' Shift toggles: each hit vertex not yet selected is added and turned red, and
                    ' each already selected one is removed and turned blue, so dragging twice over
                    ' the same vertex deselects it.
                    If ShiftDown Then
                        If My.Settings.EnableBackFacesVerticesSelection Then

                            For i As Integer = 0 To VerticesInside.Count - 1
                                If Not SelectedVertices.Contains(VerticesInside(i)) Then
                                    ' Each entry is read, recoloured and written back, so the list
                                    ' itself holds the new colour.
                                    Dim c = EditVertices(VerticesInside(i))
                                    c.Color = Color.Red
                                    EditVertices(VerticesInside(i)) = c
                                    SelectedVertices.Add(VerticesInside(i))
                                Else
                                    Dim c = EditVertices(VerticesInside(i))
                                    c.Color = Color.Blue
                                    EditVertices(VerticesInside(i)) = c
                                    SelectedVertices.Remove(VerticesInside(i))
                                End If
                            Next
                        Else
                            ' selectedVert is filled here with every vertex of the geometry and
                            ' indexed by geometry vertex index. Later it is cut down to the
                            ' selected vertices only.
                            Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).GetVertices(selectedVert)

                            For i As Integer = 0 To VerticesInside.Count - 1
                                If Not SelectedVertices.Contains(VerticesInside(i)) Then

                                    Dim c = EditVertices(VerticesInside(i))

                                    ' A facing test applies only to adding: an already selected
                                    ' back-facing vertex still toggles off in the Else branch.
                                    If Nimbus.Vector3.Dot(selectedVert(VerticesInside(i)).Normal, CamDir) < 0 Then
                                        c.Color = Color.Red
                                        EditVertices(VerticesInside(i)) = c
                                        SelectedVertices.Add(VerticesInside(i))
                                    End If
                                Else
                                    Dim c = EditVertices(VerticesInside(i))
                                    c.Color = Color.Blue
                                    EditVertices(VerticesInside(i)) = c
                                    SelectedVertices.Remove(VerticesInside(i))
                                End If
                            Next

                        End If

                    Else

                        ' Without Shift the drag replaces the selection, so every vertex is reset
                        ' to blue before the hits are applied.
                        SelectedVertices.Clear()
                        For i As Integer = 0 To EditVertices.Count - 1
                            Dim c = EditVertices(i)
                            c.Color = Color.Blue
                            EditVertices(i) = c
                        Next
                        ' Since the selection was just cleared, a hit is found already selected
                        ' only if its index occurs more than once in VerticesInside, and then that
                        ' later occurrence deselects it.
                        If My.Settings.EnableBackFacesVerticesSelection Then

                            For i As Integer = 0 To VerticesInside.Count - 1
                                If Not SelectedVertices.Contains(VerticesInside(i)) Then

                                    Dim c = EditVertices(VerticesInside(i))
                                    c.Color = Color.Red
                                    EditVertices(VerticesInside(i)) = c
                                    SelectedVertices.Add(VerticesInside(i))
                                Else
                                    Dim c = EditVertices(VerticesInside(i))
                                    c.Color = Color.Blue
                                    EditVertices(VerticesInside(i)) = c
                                    SelectedVertices.Remove(VerticesInside(i))
                                End If
                            Next
                        Else
                            Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).GetVertices(selectedVert)

                            For i As Integer = 0 To VerticesInside.Count - 1
                                If Not SelectedVertices.Contains(VerticesInside(i)) Then
                                    Dim c = EditVertices(VerticesInside(i))
                                    If Nimbus.Vector3.Dot(selectedVert(VerticesInside(i)).Normal, CamDir) < 0 Then
                                        c.Color = Color.Red
                                        EditVertices(VerticesInside(i)) = c
                                        SelectedVertices.Add(VerticesInside(i))
                                    End If
                                Else
                                    Dim c = EditVertices(VerticesInside(i))
                                    c.Color = Color.Blue
                                    EditVertices(VerticesInside(i)) = c
                                    SelectedVertices.Remove(VerticesInside(i))
                                End If
                            Next
                        End If
                    End If
                    ' Joining needs at least two vertices and removing needs one. With exactly one
                    ' selected, Join is disabled and Remove enabled.
                    If SelectedVertices.Count > 0 Then


                        If SelectedVertices.Count > 1 Then
                            JoinVerticesToolStripMenuItem.Enabled = True

                        Else
                            JoinVerticesToolStripMenuItem.Enabled = False

                        End If
                        RemoveSelectedVerticesToolStripMenuItem.Enabled = True

                        ' selectedVert is rebuilt to hold just the selected vertices, in
                        ' SelectedVertices order, so that selectedVert(i) matches
                        ' SelectedVertices(i) for the grid below.
                        ReDim selectedVert(SelectedVertices.Count - 1)

                        Dim lp() As Nimbus.FVFPositionNormalTextured = Nothing
                        Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).GetVertices(lp)
                        For i As Integer = 0 To selectedVert.Length - 1
                            selectedVert(i) = lp(SelectedVertices(i))
                        Next
                        ' Only the centre output of the bounding sphere is kept. It becomes
                        ' SelectedFacesCenter, the point the selection is shown and transformed
                        ' around.
                        Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingSphere(selectedVert, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, SelectedFacesCenter)


                    Else
                        JoinVerticesToolStripMenuItem.Enabled = False

                        RemoveSelectedVerticesToolStripMenuItem.Enabled = False
                        selectedVert = Nothing
                        SelectedFacesCenter = Nimbus.Vector3.Empty
                    End If
                Else
                    ' A drag that hits nothing clears the selection even with Shift held.
                    SelectedFacesCenter = Nimbus.Vector3.Empty
                    SelectedVertices.Clear()
                    RemoveSelectedVerticesToolStripMenuItem.Enabled = False
                    JoinVerticesToolStripMenuItem.Enabled = False

                    For i As Integer = 0 To EditVertices.Count - 1
                        Dim c = EditVertices(i)
                        c.Color = Color.Blue
                        EditVertices(i) = c

                    Next

                    SelectedObjectProperty.SelectedObjects = Nothing

                End If

                ' The grid is rebuilt from scratch; each row holds the vertex index, its position
                ' X, Y, Z and its texture U, V.
                Me.DataGridView1.Rows.Clear()
                If SelectedVertices.Count > 0 Then
                    DataGridView1.Rows.Clear()

                    For i As Integer = 0 To SelectedVertices.Count - 1


                        Dim v As Nimbus.Vector3 = selectedVert(i).Position

                        Dim uv As Nimbus.Vector2 = New Nimbus.Vector2(selectedVert(i).Tu, selectedVert(i).Tv)

                        DataGridView1.Rows.Add(SelectedVertices(i), v.X, v.Y, v.Z, uv.X, uv.Y)


                    Next
                End If
            ElseIf Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Bone Or Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.AnimBoneVertexWeightEditGeometry Or Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.AnimationLayerContainer Then
                ' origVert gets positions from the point representation and ModifiedOrigVert gets
                ' positions read from the Original mesh, one pair per vertex picked in this
                ' release.
                Dim origVert As New List(Of CustomVertex.PositionOnly)
                Dim ModifiedOrigVert As New List(Of CustomVertex.PositionOnly)

                For k As Integer = 0 To VertexWeightModifyMeches.Length - 1
                    Dim i As Integer = k
                    Dim selectedGeoVertices As New List(Of Integer)
                    ' The point mesh's vertices are locked as FVFPositionColored so they can be
                    ' hit-tested and recoloured. The lock is released at the bottom of the loop
                    ' for every mesh, hit or not.
                    Dim v() As Nimbus.FVFPositionColored = VertexWeightModifyMeches(i).MeshPointRep.LockVertexBuffer(GetType(Nimbus.FVFPositionColored), 0, VertexWeightModifyMeches(i).MeshPointRep.NumberVertices)
                    ' Without Shift every vertex of this mesh is deselected and reset to blue
                    ' first; with Shift earlier picks stay, but only this drag's hits feed the
                    ' centres.
                    If Not ShiftDown Then
                        For i2 As Integer = 0 To VertexWeightModifyMeches(i).Vertices.Length - 1
                            VertexWeightModifyMeches(i).Vertices(i2).Selected = False
                            v(i2).ARGB = Color.Blue.ToArgb
                        Next
                    End If


                    ' The identity matrix is passed as the world transform, so the point positions
                    ' are projected as they are stored.
                    If Nimbus.CollisionAide.RectangleContainsVertices(v, RectangleAssistant.DragginRectangle, Nimbus.UIRender.Core.ViewPort, Nimbus.Matrix.Identity, Globals.NimbusScene.Camera(Globals.NimbusScene.SelectedCamera).CameraView, Globals.NimbusScene.Camera(Globals.NimbusScene.SelectedCamera).CameraLens, selectedGeoVertices) Then
                        VertexWeightModifyMeches(i).Selected = True

                        ' The Original buffer is read as a raw stream, one vertex every
                        ' NumberBytesPerVertex bytes, and three Singles are read from the start of
                        ' each vertex.
                        Dim ss As GraphicsStream = VertexWeightModifyMeches(i).Original.LockVertexBuffer(LockFlags.ReadOnly)
                        ss.Position = 0
                        Dim t2 As Type = GetType(Single)
                        Dim nonmodbytes As Integer = VertexWeightModifyMeches(i).Original.NumberBytesPerVertex
                        If My.Settings.EnableBackFacesVerticesSelection Then

                            For i2 As Integer = 0 To selectedGeoVertices.Count - 1
                                Dim index As Integer = selectedGeoVertices(i2)
                                ' Seek to the start of vertex index; for example, with 32-byte
                                ' vertices, index 5 starts at byte 160.
                                ss.Position = index * nonmodbytes
                                VertexWeightModifyMeches(i).Vertices(index).Selected = True
                                v(index).ARGB = Color.Red.ToArgb
                                origVert.Add(New CustomVertex.PositionOnly(v(index).X, v(index).Y, v(index).Z))
                                ModifiedOrigVert.Add(New CustomVertex.PositionOnly(ss.Read(t2), ss.Read(t2), ss.Read(t2)))

                            Next
                        Else

                            ' With back-face selection off, the facing vector comes from MeshRep,
                            ' whose vertex stride can differ from the Original mesh.
                            Dim s As GraphicsStream = VertexWeightModifyMeches(i).MeshRep.LockVertexBuffer(LockFlags.ReadOnly)
                            s.Position = 0
                            Dim bytes As Integer = VertexWeightModifyMeches(i).MeshRep.NumberBytesPerVertex

                            For i2 As Integer = 0 To selectedGeoVertices.Count - 1
                                Dim index As Integer = selectedGeoVertices(i2)
                                s.Position = index * bytes
                                ' Skips 12 bytes, the size of the three Singles at the start of
                                ' the vertex, and reads the next three Singles as the vector
                                ' tested against CamDir.
                                s.Position += 12
                                ss.Position = index * nonmodbytes
                                Dim v2 As New Nimbus.Vector3(s.Read(t2), s.Read(t2), s.Read(t2))
                                If Nimbus.Vector3.Dot(v2, CamDir) < 0 Then

                                    VertexWeightModifyMeches(i).Vertices(index).Selected = True
                                    v(index).ARGB = Color.Red.ToArgb
                                    origVert.Add(New CustomVertex.PositionOnly(v(index).X, v(index).Y, v(index).Z))
                                    ' The Original stream is read only for vertices that pass the
                                    ' facing test. Its position was already set to this vertex, so
                                    ' the reads stay aligned.
                                    ModifiedOrigVert.Add(New CustomVertex.PositionOnly(ss.Read(t2), ss.Read(t2), ss.Read(t2)))


                                End If


                            Next
                            ' MeshRep is locked and released per mesh only on this path; the
                            ' Original lock is released below on both paths.
                            VertexWeightModifyMeches(i).MeshRep.UnlockVertexBuffer()
                            s.Dispose()
                            s = Nothing

                        End If

                        VertexWeightModifyMeches(i).Original.UnlockVertexBuffer()
                        ss.Dispose()
                        ss = Nothing


                    Else

                        ' A mesh with no vertex inside the rectangle is marked unselected, even
                        ' when Shift kept some of its vertices selected.
                        VertexWeightModifyMeches(i).Selected = False

                    End If
                    VertexWeightModifyMeches(i).MeshPointRep.UnlockVertexBuffer()

                Next
                ' Two centres are kept: SelectedFacesCenter from the point positions and
                ' AnimSelectedFacesCenterHelper from the Original positions. When nothing was
                ' picked only the first is cleared, and the helper keeps its previous value.
                If origVert.Count > 0 Then
                    Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingSphere(origVert.ToArray, VertexFormats.Position, SelectedFacesCenter)
                    Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingSphere(ModifiedOrigVert.ToArray, VertexFormats.Position, AnimSelectedFacesCenterHelper)
                Else
                    SelectedFacesCenter = Microsoft.DirectX.Vector3.Empty
                End If

            End If


        End If
        If Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry Then
            ' selectedVert is dropped once the grid has been filled, and the label shows the
            ' selection count. This runs on any button, even when no selection change was made.
            selectedVert = Nothing
            If Not SelectedVertices Is Nothing Then
                If Not SelectedVertices Is Nothing Then
                    EditModeLabel.Text = "Edit Mode: Editing Vertices."
                    EditModeLabel.Text &= " Selected Vertices: " & SelectedVertices.Count.ToString
                Else
                    EditModeLabel.Text = "Edit Mode: Editing Vertices"
                    EditModeLabel.Text &= " Selected Vertices: 0"
                End If

            End If
        End If

    End Sub
    ''' <summary>
    ''' In add-geometry mode, clicking a geometry object attaches it to the currently selected bone
    ''' through CreateAnimationLayer. The bone's id and name are saved first and restored on every
    ''' path, so the bone stays selected whatever was clicked.
    ''' </summary>
    Private Sub AddGeometryToBoneMouseUp(ByVal x As Integer, ByVal y As Integer, ByVal e As MouseButtons)
        lastrootboneID = Globals.NimbusScene.SelectedObject
        Dim name As String = Globals.selectedBoneName
        ' Picking replaces the scene selection with whatever lies under the cursor; -1 means
        ' nothing was hit.
        Globals.NimbusScene.SelectObjectUnderMouse(x, y, SelectedObjectProperty)
        If Globals.NimbusScene.SelectedObject = -1 Then
            Globals.NimbusScene.SelectedObject = lastrootboneID
            Globals.NimbusScene.selectedobjecttype = MyScene.ObjectType.Bone
            Globals.selectedBoneName = name
            Exit Sub
        End If
        If Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry Then
            Dim s As Integer = Globals.NimbusScene.SelectedObject
            ' The bone is reselected before CreateAnimationLayer runs, so during that call the
            ' scene's selection is the bone, and the geometry is passed by its index s.
            Globals.NimbusScene.SelectedObject = lastrootboneID
            Globals.NimbusScene.selectedobjecttype = MyScene.ObjectType.Bone
            Globals.selectedBoneName = name

            CreateAnimationLayer(s)

            CorePaint()
        Else
            Globals.NimbusScene.SelectedObject = lastrootboneID
            Globals.NimbusScene.selectedobjecttype = MyScene.ObjectType.Bone
            Globals.selectedBoneName = name
        End If

    End Sub

    ''' <summary>
    ''' Clearing ViewerHadFocus means the next mouse release in select mode does not pick an object;
    ''' that release only sets the flag back to True. Drag and space-bar state are also dropped so
    ''' no stale drag continues.
    ''' </summary>
    Private Sub Viewer_LostFocus(ByVal s As Object, ByVal e As EventArgs)
        ViewerHadFocus = False
        Dragging = False
        SpaceBarDown = False

    End Sub

    ''' <summary>
    ''' Does the same reset as losing focus, so a focus change in either direction costs one picking
    ''' release.
    ''' </summary>
    Private Sub Viewer_GotFocus(ByVal s As Object, ByVal e As EventArgs)
        ViewerHadFocus = False
        Dragging = False
        SpaceBarDown = False

    End Sub

    Private Sub Viewer_Resize(ByVal s As Object, ByVal e As EventArgs)
        ' Computes basey and basex as the relative difference between the viewer client size and
        ' the back buffer, which Viewer_MouseUp uses to scale cursor positions. When the sizes are
        ' equal the old ratio is left as is; MouseUp then applies no scaling, so the ratio is
        ' unused.
        If Nimbus.UIRender.Core Is Nothing Then Exit Sub

        If Viewer.ClientRectangle.Height < Nimbus.UIRender.Core.BackBufferHeight Then
            basey = Nimbus.UIRender.Core.BackBufferHeight - Viewer.ClientRectangle.Height
            ' Example: a back buffer 800 high in a 600-high client gives basey = 200 / 600, about
            ' 0.333. In MouseUp, y = 300 becomes 300 + 100 = 400, which equals 300 × 800 / 600.
            basey /= Viewer.ClientRectangle.Height
        ElseIf Viewer.ClientRectangle.Height > Nimbus.UIRender.Core.BackBufferHeight Then
            ' Example: a 1000-high client over an 800 back buffer gives basey = 0.2, so in MouseUp
            ' y = 500 becomes 500 − 100 = 400, again y × buffer / client.
            basey = Viewer.ClientRectangle.Height - Nimbus.UIRender.Core.BackBufferHeight
            basey /= Viewer.ClientRectangle.Height
        End If
        If Viewer.ClientRectangle.Width < Nimbus.UIRender.Core.BackBufferWidth Then
            basex = Nimbus.UIRender.Core.BackBufferWidth - Viewer.ClientRectangle.Width
            basex /= Viewer.ClientRectangle.Width
        ElseIf Viewer.ClientRectangle.Width > Nimbus.UIRender.Core.BackBufferWidth Then
            basex = Viewer.ClientRectangle.Width - Nimbus.UIRender.Core.BackBufferWidth
            basex /= Viewer.ClientRectangle.Width
        End If


        If Not Globals.NimbusScene Is Nothing Then
            ' The aspect ratio is updated only while the viewer is larger than 1×1 and
            ' SelectedCamera indexes an existing camera, which keeps the division and the camera
            ' lookup in range.
            If Viewer.Height > 1 AndAlso Viewer.Width > 1 AndAlso Globals.NimbusScene.SelectedCamera >= 0 AndAlso Globals.NimbusScene.CameraCount > Globals.NimbusScene.SelectedCamera Then
                ' The camera lens follows the viewer's current aspect ratio while the viewer is
                ' not collapsed.
                Globals.NimbusScene.Camera(Globals.NimbusScene.SelectedCamera).AspectRatio = CSng(Viewer.Width / Viewer.Height)
                Globals.NimbusScene.Camera(Globals.NimbusScene.SelectedCamera).ApplyLensChanges()
            End If
        End If
        ' A collapsed viewer is not repainted.
        If Viewer.Height <= 1 Or Viewer.Width <= 1 Then
            Exit Sub
        End If
        ViewerContainer.Invalidate()

        Viewer.Invalidate()
        CorePaint()

    End Sub

    ''' <summary>
    ''' Recreates the viewer's device-bound objects: the line grid, using the current line settings,
    ''' the message box mesh, the light representations, the orientation geometry and the selection
    ''' helpers.
    ''' </summary>
    Public Sub ViewerOnCoreLost()

        Dim Line As LineGrid = New LineGrid(10, 1.0F)

        Line.Size = My.Settings.LineSize
        Line.Textured = My.Settings.LineGridStyle
        Line.GridColor = My.Settings.LineGridColor

        Line.Create()
        Globals.NimbusScene.AddLineGrid(Line)
        ' The rebuilt grid is added before the line grid at index 0 is removed.
        Globals.NimbusScene.RemoveObject(0, Nimbus.NimbusScene.ObjectType.LineGrid, True)
        UIMessageBox.Dispose()
        UIMessageBox.InitializeMessageBoxMesh()
        For i As Integer = 0 To Globals.NimbusScene.LightCount - 1
            Globals.NimbusScene.Light(i).CreateLightRepresentation()
        Next
        OrientationGeometry.UpdateGeometry()
        BuildSelectionHelpers()
    End Sub

    ''' <summary>
    ''' The selection label and rectangle and the transformation assistants, built on a new device
    ''' (Core_OnCreate) and again after a lost one (ViewerOnCoreLost).
    ''' </summary>
    Private Sub BuildSelectionHelpers()
        ' Selection name label, drawn at 40, 100 with a blue border.
        SelectedObjectNameString = New SelectedObjectInfo(40, 100, Color.FromArgb(128, 202, 229, 255), New System.Drawing.Font(FontFamily.GenericSerif, 12, FontStyle.Italic))
        SelectedObjectNameString.BorderColor = Color.Blue
        ' Screen-space line used for the drag rectangle outline, built with all its points at the
        ' origin.
        LineRec = New Nimbus.ScreenSpaceLine(New Nimbus.Vector2, New Nimbus.Vector2, System.Drawing.Color.LightGray, 1.5F)
        LineRec.Create()
        LineRec.AddPoints(New Nimbus.Vector2() {New Nimbus.Vector2, New Nimbus.Vector2, New Nimbus.Vector2})
        BuildTranslationAssistant()
    End Sub

#Region "Mouse control in viewer and object manipulation(Core functionality)"

    ''' <summary>
    ''' Handles every mouse release in the viewer: it ends a drag, converts the cursor to
    ''' back-buffer coordinates, runs the handler for the current edit mode, then resets the drag
    ''' rectangles and repaints. Nothing happens until the rendering core is initialized.
    ''' </summary>
    Private Sub Viewer_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not Nimbus.UIRender.Core.Initialized Then Exit Sub
        Dim s As Boolean
        ' s records whether a repaint is due; ending a drag and every edit-mode case set it.
        If Dragging Then
            Dragging = False
            s = True
            RectangleAssistant.Reconstruct = New Rectangle
        End If
        '-- Get the mouse location
        Dim IX As Integer
        Dim IY As Integer
        IX = e.X
        IY = e.Y
        ' Scales the cursor from client pixels to back-buffer pixels with the ratios from
        ' Viewer_Resize, so picking matches what is rendered in the stretched image.
        If Viewer.ClientRectangle.Height < Nimbus.UIRender.Core.BackBufferHeight Then
            IY = CInt(IY + (basey * IY))


        ElseIf Viewer.ClientRectangle.Height > Nimbus.UIRender.Core.BackBufferHeight Then
            IY = CInt(IY - (basey * IY))

        End If
        If Viewer.ClientRectangle.Width < Nimbus.UIRender.Core.BackBufferWidth Then

            IX = CInt(IX + (basex * IX))
        ElseIf Viewer.ClientRectangle.Width > Nimbus.UIRender.Core.BackBufferWidth Then

            IX = CInt(IX - (basex * IX))
        End If
        ' Dragging up or left leaves a negative size; this makes it positive and moves the origin
        ' back. Example: Y = 200, Height = −50 becomes Y = 150, Height = 50, covering 150 to 200.
        If RectangleAssistant.DragginRectangle.Height < 0 Then
            RectangleAssistant.DragginRectangle.Height = Math.Abs(RectangleAssistant.DragginRectangle.Height)
            RectangleAssistant.DragginRectangle.Y -= RectangleAssistant.DragginRectangle.Height
        End If
        If RectangleAssistant.DragginRectangle.Width < 0 Then
            RectangleAssistant.DragginRectangle.Width = Math.Abs(RectangleAssistant.DragginRectangle.Width)
            RectangleAssistant.DragginRectangle.X -= RectangleAssistant.DragginRectangle.Width
        End If
        ' While the space bar is held the release does nothing else: the drag rectangles are not
        ' reset, ViewerHadFocus is left unchanged and no repaint is made.
        If SpaceBarDown Then
            Dragging = False
            s = True
            Exit Sub
        End If
        Select Case Globals.editMode
            Case EditingMode.AddObject
                '-- Add a new node to the scene
                If e.Button = MouseButtons.Left Then
                    AddNewObject(IX, IY)
                End If
                s = True
                Exit Select
            Case EditingMode.SelectObject
                '-- select the node
                If ViewerHadFocus Then
                    SelectObjectUnderMouseOnMouseUp(IX, IY, e.Button)
                End If
                s = True
                Exit Select

            Case EditingMode.EditGeometryFaces
                If MouseOperation = NimbusModeler.MouseOperation.None Then
                    ModifyFacesOnMouseUp(IX, IY, e.Button)
                End If
                s = True
                Exit Select

            Case EditingMode.EditGeometryVertices
                ' ModifyVerticesOnMouseUp checks the button and MouseOperation itself, so every
                ' release in this mode reaches it.
                ModifyVerticesOnMouseUp(IX, IY, e.Button)
                s = True
                Exit Select

            Case EditingMode.EditAnimation_AddGeometry
                ' Any mouse button triggers the bone attachment.
                AddGeometryToBoneMouseUp(IX, IY, e.Button)
                s = True
                Exit Select
            Case EditingMode.EditAnimationWeights
                ' Hides the weight tool's rectangle when the button is released.
                DrawWeightToolRect = False

                s = True
                Exit Select

            Case EditingMode.EditSculptGeometry
                If Globals.NimbusScene.SelectedObject > -1 And Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry Then

                    ' Normals are recomputed once when the button is released, after the sculpt
                    ' stroke.
                    Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).ComputeNormals(True)
                End If
                s = True
                Exit Select
        End Select
        ' Both drag rectangles are cleared after dispatch, so handlers must use them during the
        ' call above.
        RectangleAssistant.DragginRectangleScreenSpace = New Rectangle
        RectangleAssistant.DragginRectangle = New Rectangle
        ViewerHadFocus = True
        If s Then
            CorePaint()
        End If
    End Sub

    ''' <summary>
    ''' Writes the weight-editing meshes back into the selected animation layer and then drops them.
    ''' Entry i of VertexWeightModifyMeches goes to container i of AnimationLayer(SelectedObject),
    ''' so that layer needs at least as many containers as there are meshes.
    ''' </summary>
    Private Sub RebuildAnimation()
        If Globals.NimbusScene.SelectedObject < 0 Then Exit Sub


        If Globals.NimbusScene.SelectedObjectType = MyScene.ObjectType.AnimBoneVertexWeightEditGeometry Or Globals.NimbusScene.SelectedObjectType = MyScene.ObjectType.Bone Or Globals.NimbusScene.SelectedObjectType = MyScene.ObjectType.AnimationLayerContainer Then
            If VertexWeightModifyMeches Is Nothing Then Exit Sub


            For i As Integer = 0 To VertexWeightModifyMeches.Length - 1
                Dim s As GeometryContainerLayer = CType(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject).Container(i), GeometryContainerLayer)
                ' The container gets a clone of Original with the same options, declaration and
                ' device, so it holds a mesh separate from the edit copy released below.
                s.SetMesh(VertexWeightModifyMeches(i).Original.Clone(VertexWeightModifyMeches(i).Original.Options.Value, VertexWeightModifyMeches(i).Original.Declaration, VertexWeightModifyMeches(i).Original.Device))
                ' Skinned meshes regenerate their skinning data; others only rebuild their mesh
                ' data.
                If VertexWeightModifyMeches(i).IsSkinned Then
                    s.GenerateSkinnedMesh()
                Else
                    s.RebuildMeshData()
                End If

                s = Nothing
            Next

            ' Clearing the array ends weight editing; a second call exits early until new meshes
            ' are built.
            VertexWeightModifyMeches = Nothing
        End If
    End Sub
#End Region

End Class
