' Menu and toolbar handlers on the main form that split, delete, clone, copy and paste scene
' content, from whole geometries down to single materials, textures and mesh subsets, and that set
' or clear the active sky. Every handler works on the current selection, read from
' Globals.NimbusScene.SelectedObject, SelectedObjectType and the form's SelectedMaterialIndex, and
' most of them keep SelectedObjectTree in step with the scene by removing or rebuilding the
' matching tree nodes. Copy and Paste share state through MyClipBoard: Copy empties it and then
' fills GeometrySubsetCopy or GeometryCopy, depending on the edit mode, and Paste checks which of
' the two is present and not disposed. Paste records an undo entry with RecordChange before it
' joins a mesh into the selected geometry. Operations that add new objects record an entry
' afterwards, aimed at the object that was just appended.
Imports Microsoft.DirectX.Direct3D

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    'Edit Mesh
    ' Faces <-> Polygons
    '<they are stored in a ordered manner: 0,1,2,3,4,5 just multiply each value by 3 to obtain the index of the vertex that describes each triangle>
    'Note* indices contains old face indices = index*3

    Private Sub SplitSubsetsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SplitSubsetsToolStripMenuItem.Click
        ' Any exception ends the handler with no message, so every step after the one that failed
        ' is skipped.
        Try
            ' A negative SelectedObject means no geometry is selected, and then nothing happens.
            If Globals.NimbusScene.SelectedObject >= 0 Then
                Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Enabled = False
                ' The subsets have to be split out before GetSubset can return them. Copy and
                ' DeleteGeometrySubset call these in the same order.
                Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).SplitGeometrySubsets()
                ' The upper bound is SubsetCount - 1, so three subsets give slots 0 to 2. A count
                ' of 0 gives an empty array, and then the source is removed and nothing is added
                ' back.
                Dim Subsets(Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).SubsetCount - 1) As Nimbus.Geometry
                For h As Integer = 0 To Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).SubsetCount - 1
                    Subsets(h) = Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).GetSubset(h)
                    ' Every subset takes the source's name, so a geometry called "Box" with three
                    ' subsets becomes three geometries called "Box".
                    Subsets(h).Name = Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Name
                    ' The subsets stay disabled until each one has been added back to the scene.
                    Subsets(h).Enabled = False
                Next
                ' All subsets are gathered before this call because RemoveObject removes the
                ' source geometry they are read from. After it, SelectedObject no longer points to
                ' that geometry.
                Globals.NimbusScene.RemoveObject(Globals.NimbusScene.SelectedObject, Nimbus.NimbusScene.ObjectType.Geometry, SelectedObjectTree)
                For i As Integer = 0 To Subsets.Length - 1
                    Subsets(i).Enabled = True
                    ' Each subset is appended as its own geometry and gets its own tree node
                    ' through AddGeometry.
                    Globals.NimbusScene.AddGeometry(Subsets(i), SelectedObjectTree)
                Next
                ' The scene is organised once, against the current camera, after all the subsets
                ' are in place.
                Globals.NimbusScene.Organize(Globals.NimbusScene.Camera(Globals.NimbusScene.SelectedCamera))
                ' Nothing stays selected, because the old index pointed at the geometry that was
                ' removed.
                Globals.NimbusScene.SelectedObject = -1
                Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.None
                SelectedMaterialIndex = -1
                SelectedObjectProperty.SelectedObject = Nothing
                ' The face, vertex and index edit buffers below all belonged to the removed mesh,
                ' so they are emptied to keep later edits from reaching stale data.
                EditNormals = Nothing
                EditFaces.Clear()
                SelectedFacesIndex.Clear()
                SelectedFacesRenderer = Nothing
                EditVertices.Clear()
                SelectedVertices.Clear()
                NewVertices.Clear()
                indices.Clear()
                indices16.Clear()
                OriginalAttributes.Clear()
                ' The editor returns to plain object selection once the buffers are empty.
                ExitEditMode(EditingMode.SelectObject)
                Modified = True
                CorePaint()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Removes the material at SelectedMaterialIndex from either the selected geometry or the
    ''' selected container of an animation layer, and keeps the object tree in step.
    ''' </summary>
    Private Sub RemoveSelectedMaterial()
        If SelectedMaterialIndex >= 0 Then
            If Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry Then
                ' A geometry with exactly one material keeps it, and the call does nothing.
                If Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).NumberOfMaterials <> 1 Then
                    Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).RemoveMaterial(SelectedMaterialIndex, 0)
                    ' The Direct3D attribute-sort optimisation reorders the faces by attribute, so
                    ' the subsets are grouped again after the material is gone.
                    Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Optimize(MeshFlags.OptimizeAttributeSort)
                    Globals.NimbusScene.Organize(Globals.NimbusScene.SelectedObject, Nimbus.NimbusScene.ObjectType.Geometry)
                    ' The material's tree node goes with it, at the removed material's index.
                    SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject).Nodes.RemoveAt(SelectedMaterialIndex)
                    ' The index is reset when it now points past the end. For example, removing
                    ' index 2 of three materials leaves two, and 2 >= 2 resets the index to 0.
                    If SelectedMaterialIndex >= Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).NumberOfMaterials Then
                        SelectedMaterialIndex = 0
                    End If
                    ' The geometry is enabled again once its materials and tree node have been
                    ' updated.
                    Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Enabled = True
                    Modified = True
                End If
            ElseIf Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.AnimationMaterial Then
                ' An animation material can only be removed with a container selected, because the
                ' material belongs to that container.
                If Globals.SelectedContainer < 0 Then
                    Exit Sub
                End If
                If SelectedMaterialIndex < 0 Then
                    Exit Sub
                End If
                Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject).Container(Globals.SelectedContainer).RemoveMaterial(SelectedMaterialIndex, 0)
                ' The count is read after the removal. With one material or none left, only the
                ' index is reset and the tree is not touched.
                If Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject).Container(Globals.SelectedContainer).NumberOfMaterials <= 1 Then
                    SelectedMaterialIndex = 0
                Else
                    ' This expects the selected node to be a material node whose siblings are in
                    ' the same order as the container's materials. The selection then moves to the
                    ' first sibling.
                    Dim ParentNode As System.Windows.Forms.TreeNode = SelectedObjectTree.SelectedNode.Parent
                    ParentNode.Nodes.RemoveAt(SelectedMaterialIndex)
                    SelectedObjectTree.SelectedNode = ParentNode.Nodes(0)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The menu item does the same thing as Delete in EditMaterial mode.
    ''' </summary>
    Private Sub DeleteMaterialToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteMaterialToolStripMenuItem1.Click
        RemoveSelectedMaterial()
    End Sub

    ''' <summary>
    ''' The remove-sprite and generic remove items both use the same object deletion.
    ''' </summary>
    Private Sub RemoveSpriteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveSpriteToolStripMenuItem.Click
        DeleteSelectedObject()
    End Sub

    Private Sub RemoveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveToolStripMenuItem.Click
        DeleteSelectedObject()
    End Sub

    ''' <summary>
    ''' The selected geometry, particle system or animation is appended as a new object, and an undo
    ''' entry is recorded whose Delete action targets that new object.
    ''' </summary>
    Private Sub CloneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloneStripButton2.Click, CloneToolStripMenuItem.Click
        If Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry Then
            If Globals.NimbusScene.SelectedObject > -1 Then
                ' Geometries are duplicated with Clone before they are added.
                Globals.NimbusScene.AddGeometry(Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Clone(), SelectedObjectTree)
                ' The new object is last in the geometry list, so its index is GeometryCount - 1.
                ' Undoing the clone deletes it again.
                RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.GeometryCount - 1, Nimbus.NimbusScene.ObjectType.Geometry, -1, "", -1, "Clone")
            End If
        ElseIf Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.ParticleSystem Then
            If Globals.NimbusScene.SelectedObject > -1 Then
                ' The particle system is passed to AddParticleSystem as it is, with no Clone call
                ' here.
                Globals.NimbusScene.AddParticleSystem(Globals.NimbusScene.ParticleSystem(Globals.NimbusScene.SelectedObject), SelectedObjectTree)
                RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.ParticleSystemCount - 1, Nimbus.NimbusScene.ObjectType.ParticleSystem, -1, "", -1, "Clone")
            End If
        ElseIf Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Animation AndAlso Globals.NimbusScene.SelectedObject > -1 Then
            Globals.NimbusScene.AddAnimation(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject), SelectedObjectTree)
            ' After an animation clone, the binding-pose menu item is shown unchecked.
            GotoBindingPoseToolStripMenuItem.Checked = False
            RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.AnimationLayerCount - 1, Nimbus.NimbusScene.ObjectType.Animation, -1, "", -1, "Clone")
        End If
    End Sub

    ''' <summary>
    ''' The texture is copied into the clipboard only when the selected material has one and it has
    ''' been created, so the clipboard does not take an empty texture.
    ''' </summary>
    Private Sub CopyToolStripMenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToolStripMenuItem3.Click
        If Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry Then
            ' This path expects SelectedMaterialIndex to point to an existing material of the
            ' selected geometry.
            If Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Texture IsNot Nothing Then
                If Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Texture.Created Then
                    Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Texture.CopyTo(MyClipBoard.TextureCopy)
                End If
            End If
        ElseIf Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.AnimationMaterial AndAlso Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Texture IsNot Nothing AndAlso Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Texture.Created Then
            Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Texture.CopyTo(MyClipBoard.TextureCopy)
        End If
    End Sub

    ''' <summary>
    ''' A texture taken by CopyToolStripMenuItem3 is copied onto the selected material's texture,
    ''' for a geometry or an animation material.
    ''' </summary>
    Private Sub PasteToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteToolStripMenuItem2.Click
        If MyClipBoard.TextureCopy IsNot Nothing Then
            If Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry Then
                If MyClipBoard.TextureCopy.Created Then
                    ' CopyTo writes into the texture the material already has. The material does
                    ' not get a new texture object.
                    MyClipBoard.TextureCopy.CopyTo(Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Texture)
                End If
            ElseIf Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.AnimationMaterial AndAlso MyClipBoard.TextureCopy.Created Then
                MyClipBoard.TextureCopy.CopyTo(Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Texture)
            End If
        End If
    End Sub

    ''' <summary>
    ''' One handler serves all three delete items. The edit mode decides what gets deleted, and it
    ''' is checked in this order: vertices, then faces, then material, and only after that the whole
    ''' object.
    ''' </summary>
    Private Sub DeleteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveToolStripMenuItem1.Click, RemoveToolStripMenuItem2.Click, DeleteToolStripMenuItem.Click
        If Globals.EditMode = EditingMode.EditGeometryVertices Then
            RemoveSelectedVertices()
            Exit Sub
        End If
        If Globals.EditMode = EditingMode.EditGeometryFaces Then
            RemoveSelectedFaces()
            Exit Sub
        End If
        If Globals.EditMode = EditingMode.EditMaterial Then
            RemoveSelectedMaterial()
            Exit Sub
        End If
        DeleteSelectedObject()
    End Sub

    Private Sub DeleteGeometrySubsetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteSubsetToolStripMenuItem.Click
        ' A mesh with several subsets loses only the subset at SelectedMaterialIndex, since material
        ' index and subset index are the same here. A mesh of one subset is removed whole.
        If Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).SubsetCount > 1 Then
            ' A negative index means no subset is chosen, so nothing is deleted.
            If SelectedMaterialIndex < 0 Then
                Exit Sub
            End If
            Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).DeleteGeometrySubset(SelectedMaterialIndex)
            ' The subsets are split again after the deletion, so the mesh's subset list matches
            ' the faces that remain before Organize runs.
            Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).SplitGeometrySubsets()
            Globals.NimbusScene.Organize(Globals.NimbusScene.SelectedObject, Nimbus.NimbusScene.ObjectType.Geometry)
            ' The tree node sits at the same index as the deleted subset, so it is removed from
            ' there.
            SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject).Nodes(SelectedMaterialIndex).Remove()
            ' The old index may no longer point at any material, so the selection is cleared and
            ' the editor leaves material editing.
            SelectedMaterialIndex = -1
            ExitEditMode(EditingMode.SelectObject)
            Modified = True
        ElseIf Globals.NimbusScene.SelectedObject >= 0 Then
            ' A geometry of one subset, or with a count of 0 or less, is removed from the scene
            ' and from the tree as a whole.
            Globals.NimbusScene.RemoveObject(Globals.NimbusScene.SelectedObject, Nimbus.NimbusScene.ObjectType.Geometry, SelectedObjectTree)
            Modified = True
        End If
    End Sub

    ''' <summary>
    ''' Only the selected material's BaseMaterial goes to the clipboard. Texture and effect are left
    ''' out.
    ''' </summary>
    Private Sub CopyToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyToolStripMenuItem2.Click
        If Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry Then
            MyClipBoard.MaterialCopy = Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(SelectedMaterialIndex).BaseMaterial
        ElseIf Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.AnimationMaterial Then
            MyClipBoard.MaterialCopy = Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject).Material(SelectedMaterialIndex).BaseMaterial
        End If
    End Sub

    Private Sub PasteToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteToolStripMenuItem1.Click
        ' The paste happens only when MaterialCopy differs from Nothing under its = operator.
        If Not MyClipBoard.MaterialCopy = Nothing Then
            If Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry Then
                ' The clipboard value is assigned to the selected material's BaseMaterial and
                ' replaces the one it had.
                Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(SelectedMaterialIndex).BaseMaterial = MyClipBoard.MaterialCopy
            ElseIf Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.AnimationMaterial Then
                Globals.NimbusScene.AnimationLayer(Globals.NimbusScene.SelectedObject).Material(SelectedMaterialIndex).BaseMaterial = MyClipBoard.MaterialCopy
            End If
        End If
    End Sub

    Private Sub CopyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopyStripButton2.Click, CopyToolStripMenuItem.Click
        Copy()
    End Sub

    ''' <summary>
    ''' Copies only when a geometry is selected. In EditMaterial mode it takes the subset at
    ''' SelectedMaterialIndex, and in SelectObject mode it takes a clone of the whole geometry. In
    ''' any other mode the clipboard is left as it was.
    ''' </summary>
    Private Sub Copy()
        If Globals.NimbusScene IsNot Nothing AndAlso Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry Then
            If Globals.EditMode = EditingMode.EditMaterial Then
                ' The clipboard is emptied first, so only one of the two geometry copies is set
                ' afterwards. Paste relies on this when it picks which copy to use.
                MyClipBoard.CleanClipboard()
                If Globals.NimbusScene.SelectedObject >= 0 Then
                    ' The subsets are split before GetSubset reads the one matching the selected
                    ' material.
                    Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).SplitGeometrySubsets()
                    MyClipBoard.GeometrySubsetCopy = Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).GetSubset(SelectedMaterialIndex)
                End If
            ElseIf Globals.EditMode = EditingMode.SelectObject Then
                MyClipBoard.CleanClipboard()
                If Globals.NimbusScene.SelectedObject >= 0 AndAlso Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry Then
                    MyClipBoard.GeometryCopy = Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Clone()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pastes geometry from the clipboard. With a geometry selected, the clipboard mesh is joined
    ''' into it and its material tree is rebuilt. With nothing selected and the "Geometries" root
    ''' node chosen, a clone of the clipboard mesh is added as a new geometry.
    ''' </summary>
    Private Sub Paste()
        If Globals.NimbusScene IsNot Nothing Then
            If Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry Then
                ' In EditMaterial mode a subset copy takes priority over a whole-geometry copy. In
                ' other modes the whole geometry is checked first.
                If Globals.EditMode = EditingMode.EditMaterial Then
                    If MyClipBoard.GeometrySubsetCopy IsNot Nothing Then
                        If Not MyClipBoard.GeometrySubsetCopy.Disposed Then
                            ' The undo snapshot is taken before Join, so it holds the mesh as it
                            ' was before the paste. Only this path records the Mesh change type;
                            ' the other pastes into a geometry record Complete.
                            RecordChange(Changes.ChangeType.Mesh, Changes.ChangeAction.Restore, Globals.NimbusScene.SelectedObject, Globals.NimbusScene.SelectedObjectType, -1, "", -1, "Paste")
                            Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Join(MyClipBoard.GeometrySubsetCopy, True, True)
                            Globals.NimbusScene.Organize(Globals.NimbusScene.SelectedObject, Nimbus.NimbusScene.ObjectType.Geometry)
                            ' The geometry's material nodes are all rebuilt from its current
                            ' materials, because Join can change how many there are and in what
                            ' order.
                            SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject).Nodes.Clear()
                            For i As Integer = 0 To Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).NumberOfMaterials - 1
                                Dim MaterialName As String = Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(i).MaterialName
                                ' A material with no name is shown by its position, so material 2
                                ' appears as "Material 2".
                                If MaterialName = "" Then
                                    MaterialName = "Material " & i.ToString()
                                End If
                                ' AddToObjectTree returns the new node's index, which is used to
                                ' reach that material node. Its first child, Nodes(0), is the
                                ' effect node added on the next line.
                                Dim NodeIndex As Integer = MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject), MaterialName, ObjectTreeNodeType.StaticGeometryMaterial)
                                MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject).Nodes(NodeIndex), Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(i).Effect.Name, ObjectTreeNodeType.StaticGeometryEffect)
                                For j As Integer = 0 To Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(i).Effect.Parameters.Count - 1
                                    ' This path labels parameters by Name. The other paste paths
                                    ' prefer UIName.
                                    MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject).Nodes(NodeIndex).Nodes(0), Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(i).Effect.Parameter(j).Name, ObjectTreeNodeType.StaticGeometryEffectParameter)
                                Next
                            Next
                        End If
                    ElseIf MyClipBoard.GeometryCopy IsNot Nothing Then
                        If Not MyClipBoard.GeometryCopy.Disposed Then
                            RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Restore, Globals.NimbusScene.SelectedObject, Globals.NimbusScene.SelectedObjectType, -1, "", -1, "Paste")
                            ' Here Join runs before Organize, which is called after the tree has
                            ' been rebuilt.
                            Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Join(MyClipBoard.GeometryCopy, True, True)
                            SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject).Nodes.Clear()
                            For i As Integer = 0 To Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).NumberOfMaterials - 1
                                Dim MaterialName As String = Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(i).MaterialName
                                If MaterialName = "" Then
                                    MaterialName = "Material " & i.ToString()
                                End If
                                Dim NodeIndex As Integer = MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject), MaterialName, ObjectTreeNodeType.StaticGeometryMaterial)
                                MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject).Nodes(NodeIndex), Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(i).Effect.Name, ObjectTreeNodeType.StaticGeometryEffect)
                                For j As Integer = 0 To Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(i).Effect.Parameters.Count - 1
                                    Dim ParameterName As String
                                    With Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(i).Effect.Parameter(j)
                                        ' UIName is used only when it is neither Nothing nor
                                        ' empty, and Name is used in every other case.
                                        If .UIName Is Nothing Then
                                            ParameterName = .Name
                                        ElseIf .UIName <> "" Then
                                            ParameterName = .UIName
                                        Else
                                            ParameterName = .Name
                                        End If
                                    End With
                                    MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject).Nodes(NodeIndex).Nodes(0), ParameterName, ObjectTreeNodeType.StaticGeometryEffectParameter)
                                Next
                            Next
                            Globals.NimbusScene.Organize(Globals.NimbusScene.SelectedObject, Nimbus.NimbusScene.ObjectType.Geometry)
                        End If
                    End If
                ElseIf MyClipBoard.GeometryCopy IsNot Nothing Then
                    If Not MyClipBoard.GeometryCopy.Disposed Then
                        RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Restore, Globals.NimbusScene.SelectedObject, Globals.NimbusScene.SelectedObjectType, -1, "", -1, "Paste")
                        Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Join(MyClipBoard.GeometryCopy, True, True)
                        SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject).Nodes.Clear()
                        For i As Integer = 0 To Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).NumberOfMaterials - 1
                            Dim MaterialName As String = Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(i).MaterialName
                            If MaterialName = "" Then
                                MaterialName = "Material " & i.ToString()
                            End If
                            Dim NodeIndex As Integer = MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject), MaterialName, ObjectTreeNodeType.StaticGeometryMaterial)
                            MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject).Nodes(NodeIndex), Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(i).Effect.Name, ObjectTreeNodeType.StaticGeometryEffect)
                            For j As Integer = 0 To Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(i).Effect.Parameters.Count - 1
                                Dim ParameterName As String
                                With Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(i).Effect.Parameter(j)
                                    If .UIName Is Nothing Then
                                        ParameterName = .Name
                                    ElseIf .UIName <> "" Then
                                        ParameterName = .UIName
                                    Else
                                        ParameterName = .Name
                                    End If
                                End With
                                MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject).Nodes(NodeIndex).Nodes(0), ParameterName, ObjectTreeNodeType.StaticGeometryEffectParameter)
                            Next
                        Next
                        Globals.NimbusScene.Organize(Globals.NimbusScene.SelectedObject, Nimbus.NimbusScene.ObjectType.Geometry)
                    End If
                ElseIf MyClipBoard.GeometrySubsetCopy IsNot Nothing AndAlso Not MyClipBoard.GeometrySubsetCopy.Disposed Then
                    RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Restore, Globals.NimbusScene.SelectedObject, Globals.NimbusScene.SelectedObjectType, -1, "", -1, "Paste")
                    Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Join(MyClipBoard.GeometrySubsetCopy, True, True)
                    Globals.NimbusScene.Organize(Globals.NimbusScene.SelectedObject, Nimbus.NimbusScene.ObjectType.Geometry)
                    SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject).Nodes.Clear()
                    For i As Integer = 0 To Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).NumberOfMaterials - 1
                        Dim MaterialName As String = Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(i).MaterialName
                        If MaterialName = "" Then
                            MaterialName = "Material " & i.ToString()
                        End If
                        Dim NodeIndex As Integer = MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject), MaterialName, ObjectTreeNodeType.StaticGeometryMaterial)
                        MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject).Nodes(NodeIndex), Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(i).Effect.Name, ObjectTreeNodeType.StaticGeometryEffect)
                        For j As Integer = 0 To Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(i).Effect.Parameters.Count - 1
                            Dim ParameterName As String
                            With Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject).Material(i).Effect.Parameter(j)
                                If .UIName Is Nothing Then
                                    ParameterName = .Name
                                ElseIf .UIName <> "" Then
                                    ParameterName = .UIName
                                Else
                                    ParameterName = .Name
                                End If
                            End With
                            MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(Globals.NimbusScene.SelectedObject).Nodes(NodeIndex).Nodes(0), ParameterName, ObjectTreeNodeType.StaticGeometryEffectParameter)
                        Next
                    Next
                End If
            ElseIf Globals.NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.None AndAlso SelectedObjectTree.SelectedNode IsNot Nothing AndAlso SelectedObjectTree.SelectedNode.Name = "Geometries" Then
                ' The geometry count before the paste tells whether anything was actually added.
                Dim Count As Integer = Globals.NimbusScene.GeometryCount
                If MyClipBoard.GeometrySubsetCopy IsNot Nothing Then
                    If Not MyClipBoard.GeometrySubsetCopy.Disposed Then
                        ' A clone is added, so the clipboard keeps its own mesh and can be pasted
                        ' again.
                        Globals.NimbusScene.AddGeometry(MyClipBoard.GeometrySubsetCopy.Clone(), SelectedObjectTree)
                    End If
                ElseIf MyClipBoard.GeometryCopy IsNot Nothing AndAlso Not MyClipBoard.GeometryCopy.Disposed Then
                    Globals.NimbusScene.AddGeometry(MyClipBoard.GeometryCopy.Clone(), SelectedObjectTree)
                End If
                ' The undo entry deletes the last geometry, the one just appended by the paste; with
                ' nothing pasted there is nothing to undo.
                If Globals.NimbusScene.GeometryCount > Count Then RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, Globals.NimbusScene.GeometryCount - 1, Nimbus.NimbusScene.ObjectType.Geometry, -1, "", -1, "Paste")
            End If
        End If
    End Sub

    Private Sub PasteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PasteStripButton2.Click, PasteToolStripMenuItem.Click
        Paste()
    End Sub

    Private Sub SetAsActiveToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetAsActiveToolStripMenuItem1.Click
        ' The selected sky becomes the active one. Only Inactivate stays enabled, so the same sky
        ' cannot be set twice.
        If Globals.NimbusScene.CurrentSky <> Globals.NimbusScene.SelectedObject Then
            Globals.NimbusScene.CurrentSky = Globals.NimbusScene.SelectedObject
            InactivateToolStripMenuItem.Enabled = True
            SetAsActiveToolStripMenuItem1.Enabled = False
            Modified = True
        End If
    End Sub

    Private Sub InactivateToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InactivateToolStripMenuItem.Click
        If Globals.NimbusScene.CurrentSky = Globals.NimbusScene.SelectedObject Then
            ' -1 leaves the scene with no active sky. This runs only when the selected sky is the
            ' one currently active.
            Globals.NimbusScene.CurrentSky = -1
            InactivateToolStripMenuItem.Enabled = False
            SetAsActiveToolStripMenuItem1.Enabled = True
            Modified = True
        End If
    End Sub
End Class
