' Handles MainForm menu and editor events that change the selected scene object: opening the
' effect editor for a material's effect, rebuilding object-tree nodes after a material edit,
' stepping animation, optimizing terrain, focusing a trackball camera and sphere-mapping geometry.
' The face and vertex tools work on form-level lists shared with the rest of the editing code:
' indices holds three vertex indices per face, OriginalAttributes holds one material id per face,
' and SelectedFacesIndex, SelectedVertices and EditFaces hold the current selection. Each mesh
' edit first records a Restore change in ChangesList. It then rewrites these lists, pushes them
' into the geometry, reads the buffers back so the lists mirror what the geometry holds, and
' repaints. RemoveSelectedFaces and RemoveSelectedVertices attach
' GeometryOperationProgressNotification to the geometry's Progress event only for the duration of
' the edit.
Imports Nimbus
Imports System
Imports System.Math
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing
Imports System.IO
Imports Nimbus.OpenFile

Imports System.Windows.Forms

Partial Public Class MainForm

    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Opens a modal EffectEditor loaded with the source and file name of the selected effect.
    ''' Which effect is read depends on the selected object type. EffectCompiled is hooked before
    ''' ShowDialog so that compile results reach the form while the dialog is open.
    ''' </summary>
    Private Sub MaterialEditor1_EditEffect() Handles MaterialEditor1.EditEffect
        Dim EffectEditor As New EffectEditor
        ' The three type checks are separate If blocks, but SelectedObjectType can match only one
        ' of them, so at most one dialog opens.
        If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Effect Then
            If NimbusScene.Effect(NimbusScene.SelectedObject) Is Nothing Then
                Exit Sub
            Else
                EffectEditor.EffectString = NimbusScene.Effect(NimbusScene.SelectedObject).EffectString
                EffectEditor.EffectFileLoad = NimbusScene.Effect(NimbusScene.SelectedObject).FileName

                AddHandler EffectEditor.EffectCompiled, AddressOf EffectCompiled
                EffectEditor.ShowDialog()
            End If
        End If

        If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.StaticGeometry Then
            If NimbusScene.SelectedObject >= 0 Then
                ' OrElse short-circuits, so a negative SelectedMaterialIndex exits before
                ' Material(-1) is ever indexed.
                If SelectedMaterialIndex < 0 OrElse NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect Is Nothing Then
                    Exit Sub
                Else
                    EffectEditor.EffectString = NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.EffectString
                    EffectEditor.EffectFileLoad = NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.FileName
                    AddHandler EffectEditor.EffectCompiled, AddressOf EffectCompiled
                    EffectEditor.ShowDialog()
                End If
            End If
        End If
        If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.AnimationMaterial Then
            If NimbusScene.SelectedObject < 0 Then
                Exit Sub
            End If
            If SelectedMaterialIndex < 0 Then
                Exit Sub
            End If
            ' Animation materials are addressed by both the selected container and the material
            ' index.
            EffectEditor.EffectString = NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Material(SelectedContainer, SelectedMaterialIndex).Effect.EffectString
            EffectEditor.EffectFileLoad = NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Material(SelectedContainer, SelectedMaterialIndex).Effect.FileName
            AddHandler EffectEditor.EffectCompiled, AddressOf EffectCompiled
            EffectEditor.ShowDialog()

        End If
        EffectEditor.Dispose()

    End Sub
    ''' <summary>
    ''' Rebuilds the object-tree children under the edited material so the tree shows the material's
    ''' current effect and its parameters, then repaints and flags the scene as modified. It returns
    ''' at once when no material or no object is selected.
    ''' </summary>
    Private Sub MaterialEditor1_MaterialModified(ByVal material As Nimbus.Material) Handles MaterialEditor1.MaterialModified
        If SelectedMaterialIndex = -1 Or NimbusScene.SelectedObject = -1 Then Exit Sub
        If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.StaticGeometry Then
            ' The tree position mirrors the scene position: children of the Geometries node follow
            ' geometry indices and each geometry's children follow material indices, so both
            ' indices address the node directly.
            SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(SelectedMaterialIndex).Nodes.Clear()
            ' A material without an effect gets a new one with the default name "Effect", so the
            ' tree always has an effect node to hold parameters.
            If NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect Is Nothing Then
                NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect = New Nimbus.Effect
            End If
            If NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Name Is Nothing Then
                NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Name = "Effect"
            End If
            ' AddToObjectTree returns the position of the new effect node, which is used below to
            ' add the parameter nodes under it.
            Dim Effect As Integer = MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(SelectedMaterialIndex), NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Name, ObjectTreeNodeType.StaticGeometryEffect)
            Dim I As Integer
            For I = 0 To NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Parameters.Count - 1
                ' The label is the parameter's UIName unless that is Nothing or empty, in which
                ' case the plain Name is used.
                Dim Name As String = ""
                If NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Parameters(I).UIName Is Nothing Then
                    Name = NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Parameters(I).Name
                ElseIf NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Parameters(I).UIName <> "" Then
                    Name = NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Parameters(I).UIName
                Else
                    Name = NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Parameters(I).Name
                End If
                MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(SelectedMaterialIndex).Nodes(Effect), Name, ObjectTreeNodeType.StaticGeometryEffectParameter)
            Next
        ElseIf NimbusScene.SelectedObjectType = NimbusScene.ObjectType.AnimationMaterial AndAlso SelectedContainer >= 0 Then

            Dim Bone As TreeNode()
            ' Searches every level under the selected object's Bones node for nodes named after
            ' the selected mesh container.
            Bone = SelectedObjectTree.Nodes("Bones").Nodes(NimbusScene.SelectedObject).Nodes.Find(CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(SelectedContainer), MeshContainer).Name, True)
            ' More than one match means the container cannot be told apart by name, so nothing is
            ' rebuilt.
            If Bone.Length > 1 Then Exit Sub 'Ambigous selection
            If Bone Is Nothing OrElse Bone.Length = 0 Then Exit Sub
            Dim I As Integer
            ' The first child of the material node is taken as its effect node. Only its parameter
            ' children are replaced, using the effect of the material passed in by the event.
            Bone(0).Nodes(SelectedMaterialIndex).Nodes(0).Nodes.Clear()
            For I = 0 To material.Effect.Parameters.Count - 1
                MyScene.AddToObjectTree(Bone(0).Nodes(SelectedMaterialIndex).Nodes(0), material.Effect.Parameters(I).Name, ObjectTreeNodeType.BoneGeometryMaterialEffectParameter)
            Next
        End If
        CorePaint()
        Modified = True
    End Sub
    ''' <summary>
    ''' Animation controller steps move the scene forward or back by Time and repaint, so the
    ''' viewport shows the new state.
    ''' </summary>
    Private Sub AnimationController_AdvanceAnimation(ByVal Time As Double) Handles AnimationController.AdvanceAnimation
        NimbusScene.AdvanceScene(Time)
        CorePaint()
    End Sub
    Private Sub AnimationController_ReverseAnimation(ByVal Time As Double) Handles AnimationController.ReverseAnimation
        NimbusScene.ReverseScene(Time)
        CorePaint()
    End Sub
    Private Sub SetAsActiveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetAsActiveToolStripMenuItem.Click
        ' Only a terrain can be made current; any other selection is ignored.
        If NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Terrain Then
            NimbusScene.CurrentTerrain = NimbusScene.SelectedObject
        End If
    End Sub

    ''' <summary>
    ''' The compact and vertex-cache commands pass the Direct3D MeshFlags straight to the selected
    ''' terrain's Optimize.
    ''' </summary>
    Private Sub CompactToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CompactToolStripMenuItem.Click
        If NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Terrain Then
            NimbusScene.Terrain(NimbusScene.SelectedObject).Optimize(MeshFlags.OptimizeCompact)
        End If
    End Sub

    Private Sub VertexCatchToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VertexCatchToolStripMenuItem.Click
        If NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Terrain Then
            NimbusScene.Terrain(NimbusScene.SelectedObject).Optimize(MeshFlags.OptimizeVertexCache)
        End If
    End Sub

    Private Sub RemoveSelectedFacesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveSelectedFacesToolStripMenuItem.Click
        RemoveSelectedFaces()
    End Sub


    ''' <summary>
    ''' Deletes the selected faces from the selected static geometry and compacts the material list
    ''' so that no material id is left unused. It then rebuilds the selection display from the
    ''' geometry's new buffers.
    ''' </summary>
    Private Sub RemoveSelectedFaces()


        If SelectedFacesIndex.Count > 0 Then

            ' The change entry is written before any list or buffer is modified.
            ChangesList.RecordChange(UIRender.Core, Changes.ChangeType.Mesh, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, "", -1, "Delete Faces")

            ProgressNotificationLable.Text = "Generating New Geometry: "
            ProgressNotificationLable.Visible = True
            ProgressNotificationBar.Visible = True
            ' DoEvents lets the label and bar paint before the long-running work starts.
            Application.DoEvents()

            If NimbusScene.SelectedObject >= 0 And NimbusScene.SelectedObjectType = NimbusScene.ObjectType.StaticGeometry Then
                ' The progress handler is attached for this edit only and is detached once the new
                ' buffers are in place.
                AddHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
            Else
                ExitEditMode(EditingMode.SelectObject)
                Exit Sub
            End If


            Dim Index As Integer
            Dim I As Integer = 0

            Dim J As Integer

            Dim K As Integer

            Dim Lowest As Integer = 0
            Dim Flag As Boolean = False
            ' Faces are marked first rather than removed, so every SelectedFacesIndex entry still
            ' points at its original face; removing one face at a time would shift the positions
            ' of later faces. Face f owns indices 3f to 3f+2 and attribute f.
            For J = 0 To SelectedFacesIndex.Count - 1
                indices(SelectedFacesIndex(J) * 3) = -1
                indices(SelectedFacesIndex(J) * 3 + 1) = -1
                indices(SelectedFacesIndex(J) * 3 + 2) = -1
                OriginalAttributes(SelectedFacesIndex(J)) = -1
            Next

            Do Until Flag = True
                If indices(I) = -1 Then
                    indices.RemoveAt(I)
                    If I <> 0 Then I -= 1
                Else
                    I += 1
                End If
                If I > indices.Count - 1 Then Flag = True
            Loop
            I = 0
            Flag = False
            ' Applies the same compaction to the per-face attribute list, so it keeps one entry
            ' per remaining face.
            Do Until Flag = True
                If OriginalAttributes(I) = -1 Then
                    OriginalAttributes.RemoveAt(I)
                    If I <> 0 Then I -= 1
                Else
                    I += 1
                End If
                If I > OriginalAttributes.Count - 1 Then Flag = True
            Loop


            ' Closes gaps in the material ids left when every face of a material is deleted. Each
            ' pass compares each face's attribute with the previous face's (starting from 0) and
            ' stops at the first jump of more than one. For example, [0,0,2,2,3] finds Index 2;
            ' after one pass it becomes [0,0,1,1,2], which has no gap and ends the loop.
            Dim Found As Boolean = False
            Do Until Found = True

                Lowest = 0
                Index = -1
                For K = 0 To OriginalAttributes.Count - 1
                    If Lowest < OriginalAttributes(K) - 1 Then
                        Index = K
                        Exit For
                    End If
                    Lowest = OriginalAttributes(K)
                Next
                ' Only a gap found after the first face is closed; Index -1 (no gap) or 0 ends the
                ' loop.
                If Index > 0 Then
                    ' Swapping slot J with J-1 for every J from the gap's id upward moves the
                    ' unused material to the last slot and shifts each later material down one.
                    ' With materials M0..M3 and a gap at id 2, the order becomes M0, M2, M3, M1.
                    For J = OriginalAttributes(Index) To NimbusScene.Geometry(NimbusScene.SelectedObject).NumberOfMaterials - 1

                        Try
                            Dim Material As Nimbus.Material = NimbusScene.Geometry(NimbusScene.SelectedObject).Material(J)
                            Dim Material2 As Nimbus.Material = NimbusScene.Geometry(NimbusScene.SelectedObject).Material(J - 1)
                            NimbusScene.Geometry(NimbusScene.SelectedObject).Material(J) = Material2
                            NimbusScene.Geometry(NimbusScene.SelectedObject).Material(J - 1) = Material
                        Catch ex As Exception
                            ' A failed swap is reported and the remaining swaps still run.
                            UIMessageBox.MessageBox("Exeption while fixing Mesh Attributes", ex.Message, MessageType.Critical, "", "")
                        End Try

                    Next
                    ' Decrements the attribute of every face from the gap onward, so those faces
                    ' follow their material into its new slot.
                    For J = Index To OriginalAttributes.Count - 1
                        OriginalAttributes(J) -= 1
                    Next
                Else
                    Found = True
                    Exit Do
                End If
            Loop


            ' Pushes the compacted index and attribute lists into the geometry; they must still
            ' describe whole triangles with one attribute each.
            NimbusScene.Geometry(NimbusScene.SelectedObject).SetIndices(indices.ToArray, OriginalAttributes.ToArray, True)

            EditFaces.Clear()


            ' Refills the selection display vertices from the geometry and tints them translucent
            ' light grey. Indices and attributes are then read back so the form's lists match what
            ' the geometry stored.
            NimbusScene.Geometry(NimbusScene.SelectedObject).GetVertices(SelectedFaces)


            Dim ind() As Integer = Nothing
            indices.Clear()

            NimbusScene.Geometry(NimbusScene.SelectedObject).GetIndices(ind)
            indices.AddRange(ind)
            For K = 0 To SelectedFaces.Length - 1
                SelectedFaces(K).Color = System.Drawing.Color.FromArgb(128, Color.LightGray)
            Next
            OriginalAttributes.Clear()
            ' No faces remain selected, so adding a vertex to selected faces is disabled.
            AddVertexToolStripMenuItem.Enabled = False
            Dim Attr() As Integer = Nothing

            NimbusScene.Geometry(NimbusScene.SelectedObject).GetAttributeBuffer(Attr)

            OriginalAttributes.AddRange(Attr)
            SelectedFacesIndex.Clear()


            ' Bounds are recomputed and the scene is reorganized for the changed mesh before the
            ' handler is detached and the view repainted.
            NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingBox()
            NimbusScene.Organize(NimbusScene.SelectedObject, NimbusScene.ObjectType.StaticGeometry)
            Modified = True
            RemoveHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
            ProgressNotificationLable.Visible = False
            ProgressNotificationBar.Visible = False
            CorePaint()

        End If
    End Sub


    ''' <summary>
    ''' Vertex removal runs only for static geometry.
    ''' </summary>
    Private Sub RemoveSelectedVerticesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveSelectedVerticesToolStripMenuItem.Click
        If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.StaticGeometry Then
            RemoveSelectedVertices()
        End If
    End Sub


    ''' <summary>
    ''' Deletes every face that uses a selected vertex, hands the reduced lists to the geometry,
    ''' calls RemoveUnusedVertices, and reloads indices, attributes and the blue edit-vertex markers
    ''' from the geometry. Organizing, hiding the progress UI, detaching the handler and repainting
    ''' happen even when no vertex is selected.
    ''' </summary>
    Private Sub RemoveSelectedVertices()
        ProgressNotificationLable.Text = "Removing Vertices Progress: "
        ProgressNotificationLable.Visible = True
        ProgressNotificationBar.Visible = True

        ChangesList.RecordChange(UIRender.Core, Changes.ChangeType.Mesh, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, "", -1, "Delete Vertices")

        Application.DoEvents()

        If NimbusScene.SelectedObject >= 0 And NimbusScene.SelectedObjectType = NimbusScene.ObjectType.StaticGeometry Then
            AddHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
        Else
            ExitEditMode(EditingMode.SelectObject)
            Exit Sub
        End If


        If SelectedVertices.Count > 0 Then


            Dim I, J, K As Integer

            Dim Vertices() As Nimbus.FVFPositionColored
            Dim NewIndices() As Integer
            Dim Attr() As Integer

            ' For each selected vertex, faces are scanned from the start. A face with the vertex
            ' at any of its three corners is removed along with its attribute; three RemoveAt
            ' calls at 3J take its three consecutive indices. The For bound is evaluated only
            ' once, so after a removal GoTo 10 restarts the scan with a fresh bound. A vertex is
            ' finished only when a full pass removes nothing.
            For I = 0 To SelectedVertices.Count - 1
10:
                For J = 0 To indices.Count \ 3 - 1
                    If indices(J * 3) = SelectedVertices(I) Then
                        indices.RemoveAt(J * 3)
                        indices.RemoveAt(J * 3)
                        indices.RemoveAt(J * 3)

                        OriginalAttributes.RemoveAt(J)
                        GoTo 10
                    End If

                    If indices(J * 3 + 1) = SelectedVertices(I) Then
                        indices.RemoveAt(J * 3)
                        indices.RemoveAt(J * 3)
                        indices.RemoveAt(J * 3)

                        OriginalAttributes.RemoveAt(J)
                        GoTo 10
                    End If

                    If indices(J * 3 + 2) = SelectedVertices(I) Then
                        indices.RemoveAt(J * 3)
                        indices.RemoveAt(J * 3)
                        indices.RemoveAt(J * 3)
                        OriginalAttributes.RemoveAt(J)

                        GoTo 10
                    End If

                Next
            Next

            ' RemoveUnusedVertices is called only after SetIndices, so it works on the reduced
            ' index list.
            NimbusScene.Geometry(NimbusScene.SelectedObject).SetIndices(indices.ToArray, OriginalAttributes.ToArray, True)
            NimbusScene.Geometry(NimbusScene.SelectedObject).RemoveUnusedVertices()


            ' Indices and attributes are read back from the geometry rather than kept, so the
            ' form's lists match the buffers after the vertex removal.
            NimbusScene.Geometry(NimbusScene.SelectedObject).GetVertices(Vertices)
            indices.Clear()

            NimbusScene.Geometry(NimbusScene.SelectedObject).GetIndices(NewIndices)
            indices.AddRange(NewIndices)

            NimbusScene.Geometry(NimbusScene.SelectedObject).GetAttributeBuffer(Attr)
            OriginalAttributes.Clear()
            OriginalAttributes.AddRange(Attr)
            ' The edit-vertex markers are rebuilt from the geometry's vertices and coloured blue.
            EditVertices.Clear()
            For K = 0 To Vertices.Length - 1
                Vertices(K).Color = Color.Blue
            Next
            EditVertices.AddRange(Vertices)
            NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingBox()

            Modified = True
            SelectedVertices.Clear()

        End If

        NimbusScene.Organize(NimbusScene.SelectedObject, NimbusScene.ObjectType.StaticGeometry)
        ProgressNotificationLable.Visible = False
        ProgressNotificationBar.Visible = False
        RemoveHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification

        CorePaint()
    End Sub

    ''' <summary>
    ''' Splits each selected face into three faces around a new vertex at its centroid, then
    ''' recreates the geometry with the new vertices appended. EditFaces holds three vertex indices
    ''' per selected face, in the same order as SelectedFacesIndex. The new vertices are numbered
    ''' after the existing ones.
    ''' </summary>
    Private Sub AddVertexToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddVertexToolStripMenuItem.Click
        Dim NVertices() As Nimbus.FVFPositionNormalTextured = Nothing

        Viewer.SuspendLayout()

        ChangesList.RecordChange(UIRender.Core, Changes.ChangeType.Mesh, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, "", -1, "Add Vertex")

        NimbusScene.Geometry(NimbusScene.SelectedObject).GetVertices(NVertices)
        Dim Vertices As New List(Of Nimbus.FVFPositionNormalTextured)
        Dim NewVertices As New List(Of Nimbus.FVFPositionNormalTextured)
        Dim I As Integer
        Dim K As Integer
        For I = 0 To EditFaces.Count - 1 Step 3
            Dim NewVertex As Nimbus.FVFPositionNormalTextured
            ' The new vertex averages the three corners' position, normal (renormalized after
            ' averaging) and texture coordinates. For corners at (0,0,0), (3,0,0) and (0,3,0), the
            ' position is (1,1,0).
            NewVertex.Position = (NVertices(EditFaces.Item(I)).Position + NVertices(EditFaces.Item(I + 1)).Position + NVertices(EditFaces.Item(I + 2)).Position) / 3
            NewVertex.Normal = Nimbus.Vector3.Normalize((NVertices(EditFaces.Item(I)).Normal + NVertices(EditFaces.Item(I + 1)).Normal + NVertices(EditFaces.Item(I + 2)).Normal) / 3)
            NewVertex.Tu = (NVertices(EditFaces.Item(I)).Tu + NVertices(( _
                                EditFaces.Item(I + 1))).Tu + NVertices(( _
                                EditFaces.Item(I + 2))).Tu) / 3
            NewVertex.Tv = (NVertices(( _
                                EditFaces.Item(I))).Tv + NVertices(( _
                                EditFaces.Item(I + 1))).Tv + NVertices(( _
                                EditFaces.Item(I + 2))).Tv) / 3

            Vertices.Add(NewVertex)
            ' For face f = SelectedFacesIndex(I\3) with corners a, b, c and new vertex n at index
            ' NVertices.Length + Vertices.Count - 1, the face's slot is rewritten as (a, b, n).
            indices((SelectedFacesIndex(( _
                    I \ 3))) * 3) = EditFaces.Item(I)
            indices((SelectedFacesIndex(( _
                    I \ 3))) * 3 + 1) = EditFaces.Item((I + 1))
            indices((SelectedFacesIndex(( _
                    I \ 3))) * 3 + 2) = ( _
                NVertices.Length + ( _
                Vertices.Count - 1))
            ' Each Insert lands at 3f and pushes what was inserted before it to the right, so each
            ' triple is inserted in reverse. After these three inserts the list at 3f reads c, n,
            ' b, a, b, n: face (c, n, b) followed by the rewritten face. The attribute is copied
            ' so the new face keeps the original material.
            indices.Insert((SelectedFacesIndex(( _
                    I \ 3))) * 3, EditFaces.Item((I + 1)))
            indices.Insert((SelectedFacesIndex(( _
                    I \ 3))) * 3, ( _
                    NVertices.Length + ( _
                    Vertices.Count - 1)))
            indices.Insert((SelectedFacesIndex(( _
                    I \ 3))) * 3, EditFaces.Item((I + 2)))
            OriginalAttributes.Insert((SelectedFacesIndex(( _
                    I \ 3))), OriginalAttributes((SelectedFacesIndex(( _
                    I \ 3)))))
            ' Three more inserts put (a, n, c) in front, so face f becomes (a, n, c), (c, n, b)
            ' and (a, b, n) at faces f, f+1 and f+2. All three keep the winding of (a, b, c).
            indices.Insert((SelectedFacesIndex(( _
                    I \ 3))) * 3, EditFaces.Item((I + 2)))
            indices.Insert((SelectedFacesIndex(( _
                    I \ 3))) * 3, ( _
                    NVertices.Length + ( _
                    Vertices.Count - 1)))
            indices.Insert((SelectedFacesIndex(( _
                    I \ 3))) * 3, EditFaces.Item(I))
            OriginalAttributes.Insert((SelectedFacesIndex(( _
                    I \ 3))), OriginalAttributes((SelectedFacesIndex(( _
                    I \ 3)))))
            ' Two faces were inserted before every later face, so selected indices above f move up
            ' by 2, and the next iteration finds its face at the shifted position. For example,
            ' with selected faces 4 and 7, splitting face 4 turns the second entry into 9.
            For K = 0 To SelectedFacesIndex.Count - 1
                If SelectedFacesIndex(K) > SelectedFacesIndex(( _
                    I \ 3)) Then
                    SelectedFacesIndex((K)) += 2
                End If
            Next
        Next

        ' Existing vertices come first and the new ones follow, matching the indices assigned to
        ' them above.
        NewVertices.AddRange(NVertices)
        NewVertices.AddRange(Vertices)
        ' A GeometryException from Create is swallowed, and the buffers are then read back from
        ' whatever the geometry holds.
        Try
            NimbusScene.Geometry(NimbusScene.SelectedObject).Create(NewVertices.ToArray, indices.ToArray, OriginalAttributes.ToArray)
        Catch ex As Nimbus.GeometryException
        End Try


        ' The selection display, indices and attributes are reloaded from the geometry, the face
        ' selection is cleared and SelectedFacesRenderer is set to Nothing.
        NimbusScene.Geometry(NimbusScene.SelectedObject).GetVertices(SelectedFaces)
        Dim ind() As Integer = Nothing
        indices.Clear()

        NimbusScene.Geometry(NimbusScene.SelectedObject).GetIndices(ind)
        indices.AddRange(ind)

        For K = 0 To SelectedFaces.Length - 1
            SelectedFaces(K).Color = System.Drawing.Color.FromArgb(128, Color.LightGray)
        Next

        Dim Attr() As Integer = Nothing


        NimbusScene.Geometry(NimbusScene.SelectedObject).GetAttributeBuffer(Attr)

        SelectedFacesIndex.Clear()

        OriginalAttributes.Clear()
        OriginalAttributes.AddRange(Attr)
        SelectedFacesRenderer = Nothing
        Viewer.ResumeLayout(False)

        NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingBox()

        Modified = True
        CorePaint()
    End Sub

    ''' <summary>
    ''' Points the selected trackball camera at the selected geometry's position and sets its radius
    ''' to the current camera distance. If that distance is inside the bounding sphere, the sphere
    ''' radius is added: distance 3 with radius 5 gives 8. Other camera types are left alone, but
    ''' the scene is still flagged as modified and repainted.
    ''' </summary>
    Private Sub SetFocusToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetFocusToolStripMenuItem.Click
        If NimbusScene.SelectedObject >= 0 AndAlso NimbusScene.SelectedObjectType = NimbusScene.ObjectType.StaticGeometry AndAlso NimbusScene.CameraCount > 0 Then
            If NimbusScene.Camera(NimbusScene.SelectedCamera).CameraType = CameraType.TrackBallCamera Then
                NimbusScene.Camera(NimbusScene.SelectedCamera).Target = NimbusScene.Geometry(NimbusScene.SelectedObject).Position

                CType(NimbusScene.Camera(NimbusScene.SelectedCamera), TrackBallCamera).TrackBallRadius = Nimbus.Vector3.Length(NimbusScene.Camera(NimbusScene.SelectedCamera).Target - NimbusScene.Camera(NimbusScene.SelectedCamera).Position)
                If CType(NimbusScene.Camera(NimbusScene.SelectedCamera), TrackBallCamera).TrackBallRadius < NimbusScene.Geometry(NimbusScene.SelectedObject).BoundingSphere.Radius Then
                    CType(NimbusScene.Camera(NimbusScene.SelectedCamera), TrackBallCamera).TrackBallRadius += NimbusScene.Geometry(NimbusScene.SelectedObject).BoundingSphere.Radius
                End If
            End If
        End If
        Modified = True
        CorePaint()
    End Sub


    ''' <summary>
    ''' Progress handler for geometry operations. The bar's range is reset only when the total
    ''' changes, and the label shows the whole-number percentage; for example, total 200 and
    ''' iteration 50 give "25% Completed".
    ''' </summary>
    Public Sub GeometryOperationProgressNotification(ByVal Method As String, ByVal ProgressTotal As Integer, ByVal CurrentIteration As Integer)
        If ProgressNotificationBar.Maximum <> ProgressTotal Then
            ProgressNotificationBar.Maximum = ProgressTotal
            ProgressNotificationBar.Minimum = 0
        End If
        ProgressNotificationBar.Value = CurrentIteration
        ProgressNotificationLable.Text = CInt(100 / ProgressTotal * CurrentIteration).ToString + "% Completed"
        ' Invalidate and then Refresh force the bar and label to repaint at once instead of
        ' waiting for the message loop.
        ProgressNotificationBar.Invalidate()
        ProgressNotificationBar.Refresh()
        ProgressNotificationLable.Refresh()



    End Sub

    ''' <summary>
    ''' Runs SphereUV and recomputes the bounding sphere on the selected static geometry; an
    ''' exception ends the handler without repainting. When the scene is not drawn in real time,
    ''' ModifyNoRealTime is called for the selected object before repainting.
    ''' </summary>
    Private Sub SphericalWrapToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SphericalWrapToolStripMenuItem.Click
        If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.StaticGeometry AndAlso NimbusScene.SelectedObject > -1 Then
            Try
                NimbusScene.Geometry(NimbusScene.SelectedObject).SphereUV()
                NimbusScene.Geometry(NimbusScene.SelectedObject).ComputeBoundingSphere()
            Catch ex As Exception
                Exit Sub
            End Try
        End If

        If NimbusScene.DrawRealTime = False Then
            NimbusScene.ModifyNoRealTime(NimbusScene.SelectedObject)
        End If
        CorePaint()
    End Sub

End Class
