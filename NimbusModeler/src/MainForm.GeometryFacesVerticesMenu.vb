' Menu handlers that edit the currently selected geometry object: they recompute, negate or
' normalize normals, simplify, smooth, weld, drop unused vertices, bake the world transform,
' validate, delete, and switch into face or vertex edit mode. Each handler works on
' NimbusScene.Geometry(NimbusScene.SelectedObject). Afterwards most of them set Modified and
' refresh the object's no-real-time copy when DrawRealTime is False, then call CorePaint. Several
' steps treat a Validate result or an exception message that starts with the bowtie prefix as
' fixable, calling Clean(CleanType.Bowties) before retrying. The longer operations attach
' GeometryOperationProgressNotification to the object's Progress event and show the progress label
' and bar until they finish.
Imports System.Drawing.Imaging
Imports Nimbus
Imports Nimbus.DirectX
Imports System.Drawing.Drawing2D
Imports NimbusFileSystem
Imports Nimbus.MathLib
Imports Nimbus.KnowledgeSystem
Imports Microsoft.DirectX
Imports Microsoft.DirectX.DirectInput
Imports Microsoft.DirectX.Direct3D

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form



#Region "Geometry Editing"

    Private Sub ComputeNormalsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComputeNormalsToolStripMenuItem.Click
        ' Validate returns Nothing or an empty string for a mesh it accepts, and both lead
        ' straight to ComputeNormals. Any other text aborts the handler unless it is the bowtie
        ' message, which the user can choose to fix.
        Dim res As String = NimbusScene.Geometry(NimbusScene.SelectedObject).Validate()

        If res IsNot Nothing Then
            If res.StartsWith("D3DXValidMesh: A bowtie") Then
                Dim dl As DialogResult = UIMessageBox.MessageBox("Mesh Validation", "Bowties where found in this mesh. A bowtie is the usage of a " & _
                                                            "single vertex by two separate fans of triangles. Will you like to fix this " & _
                                                            "and duplicate the vertex so that each fan has its own vertex.", MessageType.Critical, "Fix", "Cancel")
                ' Fix cleans the bowties first and only then recomputes normals. Cancel leaves the
                ' mesh and the Modified flag untouched.
                If dl = Windows.Forms.DialogResult.OK Then
                    NimbusScene.Geometry(NimbusScene.SelectedObject).Clean(CleanType.Bowties)
                    NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeNormals(True)
                Else
                    Exit Sub
                End If
            Else
                ' A non-bowtie, non-empty message is shown as a warning, and the handler exits
                ' before Modified is set or the view is repainted.
                If res = "" Then
                    NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeNormals(True)
                Else
                    UIMessageBox.MessageBox("Direct3D Warning", res, MessageType.Exclamation, "", "")
                    Exit Sub
                End If
            End If
        Else
            NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeNormals(True)
        End If
        ' This tail runs only when normals were actually recomputed. It marks the document dirty,
        ' rebuilds the non-real-time copy of this one object if needed, and redraws.
        Modified = True
        If NimbusScene.DrawRealTime = False Then
            NimbusScene.ModifyNoRealTime(NimbusScene.SelectedObject)
        End If
        CorePaint()

    End Sub

    Private Sub NegateNormalsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NegateNormalsToolStripMenuItem.Click
        ' After negating, EditNormals is rebuilt from the updated vertices so the drawn normal
        ' lines match the new directions.
        NimbusScene.Geometry(NimbusScene.SelectedObject).NegateNormals()
        Dim devIndex As Int32
        Dim tempVerts() As FVFPositionNormal = Nothing
        NimbusScene.Geometry(NimbusScene.SelectedObject).GetVertices(tempVerts)
        EditNormals = Nothing
        ' Each vertex gives one line segment of two entries, so 3 vertices give 6 entries with
        ' indices 0 to 5. devIndex starts at 0 and advances by 2 per vertex.
        ReDim EditNormals((tempVerts.Length * 2) - 1)
        For index As Int32 = 0 To tempVerts.Length - 1

            ' The blue end sits at the vertex position and the white end at position plus normal,
            ' so a segment's length equals the normal's length.
            EditNormals(devIndex).Position = tempVerts(index).Position
            EditNormals(devIndex).Color = Drawing.Color.Blue
            EditNormals(devIndex + 1).Position = tempVerts(index).Position + tempVerts(index).Normal
            EditNormals(devIndex + 1).Color = Drawing.Color.White
            devIndex += 2

        Next
        Modified = True
        If NimbusScene.DrawRealTime = False Then
            NimbusScene.ModifyNoRealTime(NimbusScene.SelectedObject)
        End If
        CorePaint()
    End Sub

    Private Sub NormalizeNormalsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NormalizeNormalsToolStripMenuItem.Click
        ' Uses the same rebuild of EditNormals as the negate handler, so the drawn lines shorten
        ' or lengthen to the normalized length.
        NimbusScene.Geometry(NimbusScene.SelectedObject).NormalizeNormals()
        Dim devIndex As Int32
        Dim tempVerts() As FVFPositionNormal = Nothing
        NimbusScene.Geometry(NimbusScene.SelectedObject).GetVertices(tempVerts)
        EditNormals = Nothing
        ReDim EditNormals((tempVerts.Length * 2) - 1)
        For index As Int32 = 0 To tempVerts.Length - 1

            EditNormals(devIndex).Position = tempVerts(index).Position
            EditNormals(devIndex).Color = Drawing.Color.Blue
            EditNormals(devIndex + 1).Position = tempVerts(index).Position + tempVerts(index).Normal
            EditNormals(devIndex + 1).Color = Drawing.Color.White
            devIndex += 2

        Next
        Modified = True
        If NimbusScene.DrawRealTime = False Then
            NimbusScene.ModifyNoRealTime(NimbusScene.SelectedObject)
        End If
        CorePaint()
    End Sub

    Private Sub EditViewFacesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditViewFacesToolStripMenuItem.Click
        ' The menu item's Checked state picks the action: checked enters face editing, unchecked
        ' returns to object selection. Face editing also needs a geometry selection with an index
        ' of at least 0.
        If EditViewFacesToolStripMenuItem.Checked Then

            If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then
                If NimbusScene.SelectedObject > -1 Then
                    NimbusScene.Geometry(NimbusScene.SelectedObject).Enabled = False
                    ' The object's vertices go into SelectedFaces and its index buffer replaces
                    ' the contents of the shared indices list. The list is created on first use
                    ' and cleared on later ones.
                    NimbusScene.Geometry(NimbusScene.SelectedObject).GetVertices(SelectedFaces)
                    Dim getIndices() As Int32 = Nothing
                    NimbusScene.Geometry(NimbusScene.SelectedObject).GetIndices(getIndices)
                    If indices Is Nothing Then indices = New List(Of Int32)
                    If indices.Count > 0 Then indices.Clear()
                    indices.AddRange(getIndices)

                    For index As Int32 = 0 To SelectedFaces.Length - 1
                        ' Every copied vertex is tinted light gray with alpha 128, giving the
                        ' half-transparent base color for faces in edit mode.
                        SelectedFaces(index).Color = Drawing.Color.FromArgb(128, Drawing.Color.LightGray)
                    Next

                    SelectedObjectTree.ContextMenuStrip = EditFacesMenuStrip
                    AddVertexToolStripMenuItem.Enabled = False
                    Dim attributes() As Int32 = Nothing
                    ' The attribute buffer is copied into OriginalAttributes here, before
                    ' ExitEditMode switches to face editing, so the buffers are already filled
                    ' when the mode changes.
                    OriginalAttributes.Clear()
                    NimbusScene.Geometry(NimbusScene.SelectedObject).GetAttributeBuffer(attributes)
                    OriginalAttributes.AddRange(attributes)
                    ExitEditMode(EditingMode.EditGeometryFaces)
                Else
                    ExitEditMode(EditingMode.SelectObject) 'Let's not allow this kind of thing.. ever L-)...
                End If
            Else
                ExitEditMode(EditingMode.SelectObject) 'Let's not allow this kind of thing.. ever L-)...
            End If
        Else
            ExitEditMode(EditingMode.SelectObject)
        End If

    End Sub

    ''' <summary>
    ''' The check mark is kept only when normals are shown; every other branch clears it.
    ''' ShowFaceNormals is the state the rest of the form reads.
    ''' </summary>
    Private Sub ViewFaceNormalsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditViewFaceNormalsToolStripMenuItem.Click
        ' Face normals can only be shown in face edit mode. Outside it, the handler always clears
        ' the flag, the check mark and EditNormals.
        If EditMode = EditingMode.EditGeometryFaces Then
            If EditViewFaceNormalsToolStripMenuItem.Checked Then
                If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then

                    If NimbusScene.SelectedObject > -1 Then
                        ' GetFacesNormals is called with True and with False, and the two arrays
                        ' are paired by face index. Each segment runs from normals(i) -
                        ' startNormals(i) to normals(i).
                        Dim normals() As Nimbus.Vector3 = NimbusScene.Geometry(NimbusScene.SelectedObject).GetFacesNormals(True)
                        Dim startNormals() As Nimbus.Vector3 = NimbusScene.Geometry(NimbusScene.SelectedObject).GetFacesNormals(False)
                        EditNormals = Nothing
                        ReDim EditNormals((normals.Length * 2) - 1)
                        Dim devIndex As Int32
                        ' The loop steps through EditNormals two entries at a time while devIndex
                        ' counts faces. For example, 4 faces give 8 entries, index takes the
                        ' values 0, 2, 4, 6, and devIndex goes from 0 to 3.
                        For index As Int32 = 0 To EditNormals.Length - 1 Step 2
                            EditNormals(index).Position = normals(devIndex) - startNormals(devIndex)
                            EditNormals(index).Color = Drawing.Color.BlueViolet
                            EditNormals(index + 1).Position = normals(devIndex)
                            EditNormals(index + 1).Color = Drawing.Color.WhiteSmoke
                            devIndex += 1
                        Next
                        ShowFaceNormals = True
                        normals = Nothing
                        startNormals = Nothing
                        EditViewFaceNormalsToolStripMenuItem.Checked = True
                    Else
                        ShowFaceNormals = False
                        EditNormals = Nothing
                        EditViewFaceNormalsToolStripMenuItem.Checked = False
                    End If
                Else
                    ShowFaceNormals = False
                    EditNormals = Nothing
                    EditViewFaceNormalsToolStripMenuItem.Checked = False
                End If

            Else
                ShowFaceNormals = False
                EditNormals = Nothing
                EditViewFaceNormalsToolStripMenuItem.Checked = False
            End If
        Else
            EditViewFaceNormalsToolStripMenuItem.Checked = False
            ShowFaceNormals = False
            EditNormals = Nothing
        End If
    End Sub

    Private Sub SimplifyFacesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SimplifyFacesToolStripMenuItem.Click

        ' The validation handling before simplifying follows the same rules as in ComputeNormals.
        ' A non-bowtie message or a Cancel exits before any change is made.
        Dim res As String = NimbusScene.Geometry(NimbusScene.SelectedObject).Validate()
        If res IsNot Nothing Then
            If res.StartsWith("D3DXValidMesh: A bowtie") Then
                Dim dl As DialogResult = UIMessageBox.MessageBox("Mesh Validation", "Bowties where found in this mesh. A bowtie is the usage of a " & _
                                                            "single vertex by two separate fans of triangles. Will you like to fix this " & _
                                                            "and duplicate the vertex so that each fan has its own vertex.", MessageType.Critical, "Fix", "Cancel")
                If dl = Windows.Forms.DialogResult.OK Then
                    NimbusScene.Geometry(NimbusScene.SelectedObject).Clean(CleanType.Bowties)
                    NimbusScene.Geometry(NimbusScene.SelectedObject).SimplifyFaces(MeshFlags.DoNotClip)
                Else
                    Exit Sub
                End If
            Else
                If res = "" Then
                    NimbusScene.Geometry(NimbusScene.SelectedObject).SimplifyFaces(MeshFlags.DoNotClip)
                Else
                    UIMessageBox.MessageBox("Direct3D Warning", res, MessageType.Exclamation, "", "")
                    Exit Sub
                End If
            End If
        Else
            NimbusScene.Geometry(NimbusScene.SelectedObject).SimplifyFaces(MeshFlags.DoNotClip)
        End If

        ' Simplifying changes the faces, so when face normals are currently displayed, EditNormals
        ' is rebuilt from the simplified mesh. It uses the same two-entries-per-face layout as
        ' ViewFaceNormals.
        If EditMode = EditingMode.EditGeometryFaces Then
            If ShowFaceNormals = True Then
                Dim normals() As Nimbus.Vector3 = NimbusScene.Geometry(NimbusScene.SelectedObject).GetFacesNormals(True)
                Dim startNormals() As Nimbus.Vector3 = NimbusScene.Geometry(NimbusScene.SelectedObject).GetFacesNormals(False)
                EditNormals = Nothing
                ReDim EditNormals((normals.Length * 2) - 1)
                Dim devIdnex As Int32
                For index As Int32 = 0 To EditNormals.Length - 1 Step 2
                    EditNormals(index).Position = normals(devIdnex) - startNormals(devIdnex)
                    EditNormals(index).Color = Drawing.Color.BlueViolet
                    EditNormals(index + 1).Position = normals(devIdnex)
                    EditNormals(index + 1).Color = Drawing.Color.WhiteSmoke
                    devIdnex += 1
                Next
                ShowFaceNormals = True
                normals = Nothing
                startNormals = Nothing
            End If

        End If
        Modified = True
        ' Normals are recomputed after simplifying. On a GeometryException, bowties are cleaned
        ' and one more attempt is made.
        Try
            NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeNormals(True)
        Catch ex As GeometryException
            Try

                NimbusScene.Geometry(NimbusScene.SelectedObject).Clean(CleanType.Bowties)
                NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeNormals(True)
            Catch ex2 As Exception
                ' If the retry fails with the bowtie message, bowties are cleaned again without
                ' recomputing normals. Any other exception from the retry is ignored.
                If ex2.Message.StartsWith("D3DXValidMesh: A bowtie") Then
                    NimbusScene.Geometry(NimbusScene.SelectedObject).Clean(CleanType.Bowties)
                End If
            End Try
        End Try
        ' Both bounding volumes are recomputed because simplification changes the vertex set.
        NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingBox()
        NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingSphere()
        If NimbusScene.DrawRealTime = False Then
            NimbusScene.ModifyNoRealTime(NimbusScene.SelectedObject)
        End If
        CorePaint()
    End Sub

    Private Sub SmoothFacesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SmoothFacesToolStripMenuItem.Click
        ' The progress label and bar are shown, and DoEvents lets them paint before the long
        ' operation blocks the UI thread.
        ProgressNotificationLable.Text = "Smoothing Geometry Faces: "
        ProgressNotificationLable.Visible = True
        ProgressNotificationBar.Visible = True
        Application.DoEvents()
        ' The progress handler is attached only for a valid geometry selection. Otherwise the form
        ' returns to object selection and the progress controls stay visible.
        If NimbusScene.SelectedObject >= 0 And NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then
            AddHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
        Else
            ExitEditMode(EditingMode.SelectObject)
            Exit Sub
        End If
        Try
            ' An exception from Smooth is reported and the operation stops; the handler is
            ' still removed in Finally.
            NimbusScene.Geometry(NimbusScene.SelectedObject).Smooth()
        Catch ex As Exception
            ProgressNotificationLable.Visible = False
            ProgressNotificationBar.Visible = False
            UIMessageBox.MessageBox("Operation Failed", ex.Message, MessageType.Exclamation, "", "")
            Exit Sub
        Finally
            RemoveHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
        End Try

        Try
            ' Same normal-recompute fallback as in Simplify: on a GeometryException, clean bowties
            ' and retry once. A second GeometryException is ignored, so smoothing still completes.
            NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeNormals(True)
        Catch ex As GeometryException
            NimbusScene.Geometry(NimbusScene.SelectedObject).Clean(CleanType.Bowties)
            Try
                NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeNormals(True)
            Catch exn As GeometryException

            End Try

        End Try

        ' Bounds are recomputed and the progress controls hidden only on the success path. The
        ' failure path above hides the controls itself.
        NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingBox()
        NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingSphere()
        Modified = True
        ProgressNotificationLable.Visible = False
        ProgressNotificationBar.Visible = False
        If NimbusScene.DrawRealTime = False Then
            NimbusScene.ModifyNoRealTime(NimbusScene.SelectedObject)
        End If
        CorePaint()
    End Sub

    Private Sub WeldVerticesToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WeldVerticesToolStripMenuItem1.Click
        ProgressNotificationLable.Text = "Welding Operation Progress: "
        ProgressNotificationLable.Visible = True
        ProgressNotificationBar.Visible = True
        Application.DoEvents()
        ' Same guard as in Smooth. The Progress handler must be attached to the same object it is
        ' later removed from, so SelectedObject must not change in between.
        If NimbusScene.SelectedObject >= 0 And NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then
            AddHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
        Else
            ExitEditMode(EditingMode.SelectObject)
            Exit Sub
        End If
        Try
            NimbusScene.Geometry(NimbusScene.SelectedObject).WeldVertices()
        Catch ex As GeometryException
            ' A GeometryException with any other message is reported and the operation stops.
            If ex.Message.StartsWith("D3DXValidMesh: A bowtie") Then
                Dim dl As DialogResult = UIMessageBox.MessageBox("Operation Failed", "Bowties where found in this mesh. A bowtie is the usage of a " & _
                                                           "single vertex by two separate fans of triangles. Will you like to fix this " & _
                                                           "and duplicate the vertex so that each fan has its own vertex?", MessageType.Critical, "Fix", "Cancel")
                If dl = Windows.Forms.DialogResult.OK Then
                    NimbusScene.Geometry(NimbusScene.SelectedObject).Clean(CleanType.Bowties)
                    ' After a Fix, welding is tried a second time inside the Catch block, with the
                    ' progress handler still attached.
                    NimbusScene.Geometry(NimbusScene.SelectedObject).WeldVertices()
                Else
                    ' On Cancel, the handler is removed and the progress controls are hidden here,
                    ' but execution then falls through to the shared tail below. That tail removes
                    ' the handler again, recomputes the bounding volumes and sets Modified.
                    RemoveHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
                    ProgressNotificationLable.Visible = False
                    ProgressNotificationBar.Visible = False
                End If
            Else
                RemoveHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
                ProgressNotificationLable.Visible = False
                ProgressNotificationBar.Visible = False
                UIMessageBox.MessageBox("Operation Failed", ex.Message, MessageType.Exclamation, "", "")
                Exit Sub
            End If
        End Try
        ' This shared tail runs after a successful weld and after either choice in the bowtie
        ' prompt.
        RemoveHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
        ProgressNotificationLable.Visible = False
        ProgressNotificationBar.Visible = False
        NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingBox()
        NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingSphere()
        Modified = True
        If NimbusScene.DrawRealTime = False Then
            NimbusScene.ModifyNoRealTime(NimbusScene.SelectedObject)
        End If
        CorePaint()
    End Sub

    Private Sub RemoveUnusedVerticesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveUnusedVerticesToolStripMenuItem.Click
        ProgressNotificationLable.Text = "Removing Vertices Progress: "
        ProgressNotificationLable.Visible = True
        ProgressNotificationBar.Visible = True
        Application.DoEvents()
        If NimbusScene.SelectedObject >= 0 And NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then
            AddHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
        Else
            ExitEditMode(EditingMode.SelectObject)
            Exit Sub
        End If
        ' No exception handling surrounds this call, so a failure would leave the progress handler
        ' attached and the progress controls visible.
        NimbusScene.Geometry(NimbusScene.SelectedObject).RemoveUnusedVertices()
        NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingBox()
        Modified = True
        RemoveHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
        ProgressNotificationLable.Visible = False
        ProgressNotificationBar.Visible = False
        If NimbusScene.DrawRealTime = False Then
            NimbusScene.ModifyNoRealTime(NimbusScene.SelectedObject)
        End If
        CorePaint()
    End Sub

    Private Sub ApplToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplToolStripMenuItem.Click

        ' The vertices are transformed by the object's own World matrix, with True as the second
        ' argument. Normals are then recomputed, and any failure in that step is ignored.
        NimbusScene.Geometry(NimbusScene.SelectedObject).TransformVertices(NimbusScene.Geometry(NimbusScene.SelectedObject).World, True)
        Try
            NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeNormals(True)
        Catch ex As Exception

        End Try

        Modified = True
        If NimbusScene.DrawRealTime = False Then
            NimbusScene.ModifyNoRealTime(NimbusScene.SelectedObject)
        End If
        CorePaint()
    End Sub

    Private Sub EditVerticesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditVerticesToolStripMenuItem.Click
        ' Checked enters vertex editing for a geometry selection and unchecked returns to object
        ' selection. For a non-geometry selection nothing changes, yet Modified is still set at
        ' the end.
        If EditVerticesToolStripMenuItem.Checked Then
            If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then
                SelectedObjectTree.ContextMenuStrip = EditVerticesMenuStrip
                NimbusScene.Geometry(NimbusScene.SelectedObject).Enabled = False
                Dim verts() As FVFPositionColored = Nothing
                ' Vertices are read in FVFPositionColored form so each one can carry the blue
                ' marker color before being stored in EditVertices.
                NimbusScene.Geometry(NimbusScene.SelectedObject).GetVertices(verts)
                ' Indices and the attribute buffer are copied into the shared lists in the same
                ' way as in face mode, before ExitEditMode switches to vertex editing.
                indices.Clear()
                Dim tempIndices() As Int32 = Nothing
                NimbusScene.Geometry(NimbusScene.SelectedObject).GetIndices(tempIndices)
                indices.AddRange(tempIndices)
                Dim attributes() As Int32 = Nothing
                NimbusScene.Geometry(NimbusScene.SelectedObject).GetAttributeBuffer(attributes)
                OriginalAttributes.Clear()
                OriginalAttributes.AddRange(attributes)
                EditVertices.Clear()
                For index As Int32 = 0 To verts.Length - 1
                    verts(index).Color = Drawing.Color.Blue
                Next
                EditVertices.AddRange(verts)
                ExitEditMode(EditingMode.EditGeometryVertices)


            End If
        Else
            ExitEditMode(EditingMode.SelectObject)
        End If
        Modified = True
    End Sub

    Private Sub ValidateGeometryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ValidateGeometryToolStripMenuItem.Click
        Dim res As String = NimbusScene.Geometry(NimbusScene.SelectedObject).Validate()
        ' Only the bowtie message offers a fix. If cleaning throws a GeometryException, the
        ' warning shows the original validation text.
        If res IsNot Nothing AndAlso res.StartsWith("D3DXValidMesh: A bowtie") Then
            Dim dl As DialogResult = UIMessageBox.MessageBox("Mesh Validation", "Bowties where found in this mesh. A bowtie is the usage of a " & _
                                                            "single vertex by two separate fans of triangles. Will you like to fix this " & _
                                                            "and duplicate the vertex so that each fan has its own vertex.", MessageType.Critical, "Fix", "Cancel")
            If dl = Windows.Forms.DialogResult.OK Then
                Try
                    NimbusScene.Geometry(NimbusScene.SelectedObject).Clean(CleanType.Bowties)
                Catch ex As GeometryException
                    UIMessageBox.MessageBox("Warning: Cloud not Clean Bowties.", res, MessageType.Exclamation, "", "")
                End Try

            End If

        Else
            ' A Nothing string compares equal to "" in VB, so an accepted mesh, whether Nothing or
            ' empty, shows no message. Any other text is shown as a warning.
            If res <> "" Then
                UIMessageBox.MessageBox("Direct3D Warning", res, MessageType.Exclamation, "", "")
            End If

        End If
        ' Modified is set even when validation found nothing and no cleaning took place.
        Modified = True
    End Sub

    Private Sub DeleteToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem1.Click
        DeleteSelectedObject()
        ' After a deletion, the whole non-real-time geometry is rebuilt through
        ' CreateNoReaLTimeGeometry, rather than calling ModifyNoRealTime for a single index as the
        ' other handlers do.
        If NimbusScene.DrawRealTime = False Then
            NimbusScene.CreateNoReaLTimeGeometry()
        End If
        Modified = True
    End Sub

#End Region

End Class
