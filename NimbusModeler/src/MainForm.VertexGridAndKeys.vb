' Lets the user edit the selected vertices of a geometry object through a grid, add and remove
' camera keys, drop a deleted bone from the object tree, switch animation looping, and subdivide a
' geometry mesh. Each handler reads the current selection from NimbusScene and acts only when the
' selected object type fits. Grid edits and subdivision write their results back into the mesh and
' then call CorePaint to redraw. Subdivision first validates the mesh, may clean bowties after
' asking the user, and follows the mesh's Progress event only while the long operation runs.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Drawing.Font
Imports System.Math
Imports Nimbus
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    'Vertex List


#Region "Grid Control"
    'This handles the grid control choice, and grid instructs it to paint
    Private Sub DataGridView1_CellEndEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit
        ' Row and column indexes of -1 come from header cells, so only data cells are handled.
        If (e.RowIndex >= 0) Then
            If (e.ColumnIndex >= 0) Then
                ' Each grid row stands for one selected vertex, so an empty selection leaves
                ' nothing to write.
                If (SelectedVertices.Count = 0) Then
                    Exit Sub
                End If
                If (EditMode = EditingMode.EditGeometryVertices) Then
                    If (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry) Then
                        ' Rows map to vertices through SelectedVertices: if SelectedVertices holds
                        ' {7, 12}, row 1 edits vertex 12 of the mesh.
                        If (SelectedVertices.Count > e.RowIndex) Then
                            Dim vertices() As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured = Nothing
                            ' The whole vertex array is copied out, changed in one element, and
                            ' written back at once by SetVertices below.
                            NimbusScene.Geometry(NimbusScene.SelectedObject).GetVertices(vertices)
                            Try
                                ' Columns 1 to 3 hold X, Y and Z, and columns 4 and 5 hold the
                                ' texture coordinates Tu and Tv.
                                Select Case e.ColumnIndex
                                    Case 1
                                        ' The cell Value is converted to the vertex's field type,
                                        ' so text that won't convert throws and goes to the Catch
                                        ' block.
                                        vertices(SelectedVertices(e.RowIndex)).X = DataGridView1(e.ColumnIndex, e.RowIndex).Value
                                        ' EditVertices keeps a position-and-colour copy of each
                                        ' vertex, so a position change is mirrored there and its
                                        ' colour C kept; texture edits have no such copy.
                                        EditVertices(SelectedVertices(e.RowIndex)) = New FVFPositionColored(vertices(SelectedVertices(e.RowIndex)).Position, EditVertices(SelectedVertices(e.RowIndex)).C)
                                    Case 2
                                        vertices(SelectedVertices(e.RowIndex)).Y = DataGridView1(e.ColumnIndex, e.RowIndex).Value
                                        EditVertices(SelectedVertices(e.RowIndex)) = New FVFPositionColored(vertices(SelectedVertices(e.RowIndex)).Position, EditVertices(SelectedVertices(e.RowIndex)).C)
                                    Case 3
                                        vertices(SelectedVertices(e.RowIndex)).Z = DataGridView1(e.ColumnIndex, e.RowIndex).Value
                                        EditVertices(SelectedVertices(e.RowIndex)) = New FVFPositionColored(vertices(SelectedVertices(e.RowIndex)).Position, EditVertices(SelectedVertices(e.RowIndex)).C)
                                    Case 4
                                        vertices(SelectedVertices(e.RowIndex)).Tu = DataGridView1(e.ColumnIndex, e.RowIndex).Value
                                    Case 5
                                        vertices(SelectedVertices(e.RowIndex)).Tv = DataGridView1(e.ColumnIndex, e.RowIndex).Value
                                End Select
                                ' Writing back only after the Select means a failed conversion
                                ' leaves the mesh unchanged.
                                NimbusScene.Geometry(NimbusScene.SelectedObject).SetVertices(vertices)
                                CorePaint()
                            Catch ex As Exception
                                'Invalid value input, so the cell is shown with the value the mesh still holds
                                Select Case e.ColumnIndex
                                    Case 1
                                        ' The array element was not changed by the failed
                                        ' assignment, so it still holds the mesh's value.
                                        DataGridView1(e.ColumnIndex, e.RowIndex).Value = vertices(SelectedVertices(e.RowIndex)).X
                                    Case 2
                                        DataGridView1(e.ColumnIndex, e.RowIndex).Value = vertices(SelectedVertices(e.RowIndex)).Y
                                    Case 3
                                        DataGridView1(e.ColumnIndex, e.RowIndex).Value = vertices(SelectedVertices(e.RowIndex)).Z
                                    Case 4
                                        DataGridView1(e.ColumnIndex, e.RowIndex).Value = vertices(SelectedVertices(e.RowIndex)).Tu
                                    Case 5
                                        DataGridView1(e.ColumnIndex, e.RowIndex).Value = vertices(SelectedVertices(e.RowIndex)).Tv
                                End Select
                            End Try
                        End If
                    End If
                End If
            End If
        End If
    End Sub
#End Region

#Region "Camera"
    'This handles the addition and removal of keys to camera
    Private Sub AddKeyToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddKeyToolStripMenuItem1.Click
        ' Keys are added at the animation controller's current time position, and only for a
        ' selected camera.
        If (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Camera) Then
            'Handle key frame insertion
            NimbusScene.Camera(NimbusScene.SelectedObject).AddKey(AnimationController.CurrentTimePosition)
        End If
    End Sub

    Private Sub RemoveKeyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveKeyToolStripMenuItem.Click
        If (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Camera) Then
            ' Removal uses the same current time position, so the time slider must be at the key's
            ' time.
            NimbusScene.Camera(NimbusScene.SelectedObject).RemoveKey(AnimationController.CurrentTimePosition)
        End If
    End Sub
#End Region

    Private Sub AnimationController_BoneDeleted(ByVal BoneName As String) Handles AnimationController.BoneDeleted
        ' Only these five object types have a Bones branch in the selected-object tree.
        If (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.BaseModel Or NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Light Or NimbusScene.SelectedObjectType = NimbusScene.ObjectType.SkeletalModel Or NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Model Or NimbusScene.SelectedObjectType = NimbusScene.ObjectType.MorphModel) Then
            ' The bone is searched for by name under the selected object's node in the Bones
            ' branch, looking through all nested levels.
            Dim ChildNode() As TreeNode = SelectedObjectTree.Nodes.Item("Bones").Nodes(NimbusScene.SelectedObject).Nodes.Find(BoneName, True)
            If (ChildNode IsNot Nothing) Then
                If (ChildNode.Length > 0) Then
                    ' The bone selection is cleared before the node is removed, so nothing still
                    ' points at the deleted bone; only the first match is removed.
                    selectedBoneName = ""
                    SelectedContainer = -1
                    ChildNode(0).Remove()
                End If
            End If
        End If
    End Sub

    'This handles the process of Allowing or preventing of animation from looping
    Private Sub AllowKeys_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllowKeys.CheckedChanged
        If (NimbusScene IsNot Nothing) Then
            ' The checkbox works inversely: checking it turns looping off.
            NimbusScene.LoopAnimations = Not AllowKeys.Checked
        End If
    End Sub
    'Start of Geometry Operations
    Private Sub SubdivideX4ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SubdivideX4ToolStripMenuItem.Click
        ProgressNotificationLable.Text = "Subdivide Operation Progress: "
        ProgressNotificationLable.Visible = True
        ProgressNotificationBar.Visible = True
        ' DoEvents lets the label and bar paint before the long tessellation blocks the UI thread.
        Application.DoEvents()
        If (NimbusScene.SelectedObject >= 0 And NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry) Then
            ' The progress handler is attached before validation and tessellation, and each later
            ' exit path detaches it again.
            AddHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf Me.GeometryOperationProgressNotification
        Else
            ' Without a selected geometry object, the form leaves edit mode and returns to object
            ' selection.
            Me.ExitEditMode(EditingMode.SelectObject)
            Exit Sub
        End If
        ' Validate returns Nothing for no warning, in which case tessellation goes ahead directly.
        Dim WarningText As String = NimbusScene.Geometry(NimbusScene.SelectedObject).Validate
        If (WarningText IsNot Nothing) Then
            ' Only bowtie warnings can be repaired here; the message's prefix is used to tell them
            ' apart.
            If (WarningText.StartsWith("D3DXValidMesh: A bowtie")) Then
                Dim result As DialogResult = UIMessageBox.MessageBox("Mesh Validation", "Bowties where found in this mesh. A bowtie is the usage of a single vertex by two separate fans of triangles. Will you like to fix this and duplicate the vertex so that each fan has its own vertex.", MessageType.Critical, "Fix", "Cancel")
                If (result = Windows.Forms.DialogResult.OK) Then
                    ' Cleaning bowties duplicates the shared vertices before the mesh is
                    ' tessellated.
                    NimbusScene.Geometry(NimbusScene.SelectedObject).Clean(Microsoft.DirectX.Direct3D.CleanType.Bowties)
                    ' Tessellation is called with 4 and True, matching the "X4" of the menu item.
                    NimbusScene.Geometry(NimbusScene.SelectedObject).TessellateNPatches(4, True)
                Else
                    RemoveHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf Me.GeometryOperationProgressNotification
                    ProgressNotificationLable.Visible = False
                    ProgressNotificationBar.Visible = False
                    Exit Sub
                End If
            ElseIf (WarningText <> "") Then
                ' Any other non-empty warning is shown and the operation is cancelled without
                ' changing the mesh.
                UIMessageBox.MessageBox("Direct3D Warning", WarningText, MessageType.Exclamation, "", "")
                RemoveHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf Me.GeometryOperationProgressNotification
                ProgressNotificationLable.Visible = False
                ProgressNotificationBar.Visible = False
                Exit Sub
            Else
                NimbusScene.Geometry(NimbusScene.SelectedObject).TessellateNPatches(4, True)
            End If
        Else
            NimbusScene.Geometry(NimbusScene.SelectedObject).TessellateNPatches(4, True)
        End If
        RemoveHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf Me.GeometryOperationProgressNotification
        ProgressNotificationLable.Visible = False
        ProgressNotificationBar.Visible = False
        ' The mesh's shape has changed, so its bounding box and sphere are computed again for
        ' later culling and picking.
        NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingBox()
        NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingSphere()
        If (Not NimbusScene.DrawRealTime) Then
            ' When the scene does not draw in real time, its stored version of the object is
            ' refreshed explicitly.
            NimbusScene.ModifyNoRealTime(NimbusScene.SelectedObject)
        End If
        ' Marks the scene as having unsaved changes.
        Modified = True
        CorePaint()
    End Sub

End Class
