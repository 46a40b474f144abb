' Deletes whatever is currently selected in the scene after the user confirms in a message box.
' The method branches on NimbusScene.SelectedObjectType and reads form state such as
' SelectedContainer, selectedBoneName, SelectedMaterialIndex and IsGeometryEffectSelected to pick
' the sub-item to delete. Some branches delete a part in place and then set result to Cancel so
' the shared tail skips. Other branches only ask for confirmation and leave an OK answer for the
' shared tail. That tail removes the whole object through NimbusScene.RemoveObject and resets the
' selection. Every completed deletion sets Modified.
#Region "Imports"

Imports System
Imports System.Windows.Forms
Imports System.Drawing

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.Direct3DX

Imports Nimbus
Imports Nimbus.DirectX9
Imports Nimbus.ManagedGraph

#End Region

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form


    Private Sub DeleteSelectedObject()

        ' Nothing happens unless a type is selected and the index is non-negative, because every
        ' branch indexes scene collections with SelectedObject.
        If NimbusScene.SelectedObjectType <> NimbusScene.ObjectType.None AndAlso NimbusScene.SelectedObject >= 0 Then
            ' The answer here also works as a flag for the shared removal at the end: only OK
            ' reaches it.
            Dim result As DialogResult
            Select Case NimbusScene.SelectedObjectType
                Case NimbusScene.ObjectType.Skin, NimbusScene.ObjectType.AnimationGeometry
                    ' A selected container index means only that mesh container is deleted, not
                    ' the whole animated object.
                    If SelectedContainer > -1 Then 'Is a Container Selected
                        result = UIMessageBox.MessageBox("Deleting Object", "Do you really which to delete this Item?", MessageType.Exclamation, "Delete", "Cancel")
                        If result = DialogResult.OK Then
                            ' The next container is read before its slot is cleared, so it can be
                            ' linked again below.
                            Dim nextCont As GeometryContainerLayer = NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(SelectedContainer).NextContainer
                            NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(SelectedContainer) = Nothing
                            ' The following container is attached to the bone named by its
                            ' ParentFrameName, so it stays reachable after the deleted one is
                            ' gone; an empty name skips this.
                            If nextCont IsNot Nothing AndAlso Not (nextCont.ParentFrameName = "") Then
                                CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.Find(nextCont.ParentFrameName).MeshContainer = nextCont
                            End If
                            ' The layer is refreshed before the animation controller is bound to
                            ' it again, so the controller sees the changed containers.
                            CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).Refresh()
                            AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
                            ChangesList.Clear(NimbusScene.SelectedObject, NimbusScene.SelectedObjectType)
                            Modified = True
                            ' Cancel stops the shared tail from removing the whole object, since
                            ' only the container was deleted.
                            result = DialogResult.Cancel
                        End If
                    Else
                        ' With no bone name selected, an OK answer goes on to the shared tail and
                        ' deletes the whole bone hierarchy.
                        If selectedBoneName Is Nothing Or selectedBoneName = "" Then
                            result = UIMessageBox.MessageBox("Deleting Object", "This action will delete de entire bone hierarchy not just the selected bone. Do you really which to continue?" & ControlChars.NewLine & "To delete this particular bone you will need to open the the Animation Controller Window and select the delete bone from the menu.", MessageType.Exclamation, "Delete", "Cancel")

                        Else
                            ' The bone is looked up by name in the child bones of the selected
                            ' root layer.
                            Dim selBoneLayer As AnimationFrameLayer = CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.Find(selectedBoneName)
                            ' A bone name that cannot be found, or the root bone, is treated like
                            ' the whole hierarchy. The animation view is cleared only when the
                            ' answer is Delete.
                            If selBoneLayer Is Nothing Then
                                result = UIMessageBox.MessageBox("Deleting Object", "This action will delete de entire bone hierarchy not just the selected bone. Do you really which to continue?" & ControlChars.NewLine & "To delete this particular bone you will need to open the the Animation Controller Window and select the delete bone from the menu.", MessageType.Exclamation, "Delete", "Cancel")
                                ' The controller is cleared now because the shared tail clears it
                                ' only for AnimationLayerBone, not for Skin or AnimationGeometry.
                                If result = DialogResult.OK Then AnimationController.SetAnimation(Nothing)
                            ElseIf selBoneLayer.IsRoot Then
                                result = UIMessageBox.MessageBox("Deleting Object", "This action will delete de entire bone hierarchy not just the selected bone. Do you really which to continue?" & ControlChars.NewLine & "To delete this particular bone you will need to open the the Animation Controller Window and select the delete bone from the menu.", MessageType.Exclamation, "Delete", "Cancel")
                                If result = DialogResult.OK Then AnimationController.SetAnimation(Nothing)
                            Else
                                ' A non-root bone that was found is removed alone, not the whole
                                ' hierarchy.
                                result = UIMessageBox.MessageBox("Deleting Object", "Do you really which to delete this Item?", MessageType.Exclamation, "Delete", "Cancel")
                                If result = DialogResult.OK Then
                                    selBoneLayer = Nothing
                                    ' If RemoveBone returns False, the method leaves at once with
                                    ' the message shown: the selection, the tree and Modified are
                                    ' not changed.
                                    If Not NimbusScene.AnimationLayer(NimbusScene.SelectedObject).RemoveBone(selectedBoneName) Then
                                        UIMessageBox.MessageBox("Can Not Delete", "The selected bone can not be removed until it's input connections are deleted. Please delete any skin linked to this bone or any of its child bones from the object before removing this bone.", MessageType.Information, "", "")
                                        Exit Sub
                                    End If
                                    ' After the bone is removed, the controller is bound to the
                                    ' layer again so it no longer refers to the deleted bone.
                                    AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
                                    ChangesList.Clear(NimbusScene.SelectedObject, NimbusScene.SelectedObjectType)
                                    ' The search covers all nodes below the selected object's
                                    ' entry under the "Bones" tree node, with the bone name as the
                                    ' key; only the first match is removed.
                                    Dim SelNodes() As TreeNode = SelectedObjectTree.Nodes("Bones").Nodes(NimbusScene.SelectedObject).Nodes.Find(selectedBoneName, True)
                                    If SelNodes IsNot Nothing AndAlso SelNodes.Length > 0 Then
                                        ' The bone and container selection are reset only when a
                                        ' tree node was found, so that the form state matches the
                                        ' tree.
                                        selectedBoneName = ""
                                        SelectedContainer = -1
                                        SelNodes(0).Remove()
                                    End If
                                    Modified = True
                                    ' Cancel stops the shared tail, because only the one bone was
                                    ' deleted.
                                    result = DialogResult.Cancel
                                End If
                            End If
                        End If
                    End If

                Case NimbusScene.ObjectType.AnimationLayerBone
                    ' Only a confirmation is asked here; on OK the shared tail clears the
                    ' controller and removes the layer.
                    result = UIMessageBox.MessageBox("Deleting Object", "This action will delete de entire bone hierarchy not just the selected bone. Do you really which to continue?" & ControlChars.NewLine & "To delete this particular bone you will need to open the the Animation Controller Window and select the delete bone from the menu.", MessageType.Exclamation, "Delete", "Cancel")
                Case NimbusScene.ObjectType.Geometry
                    ' A negative material index means the geometry itself is selected, so OK
                    ' deletes the whole geometry through the shared tail.
                    If SelectedMaterialIndex < 0 Then
                        result = UIMessageBox.MessageBox("Deleting Object", "This action will delete the entire Geometry. Do you really which to continue?" & ControlChars.NewLine & "To delete this particular Material you can select Remove Material from the Material Menu, or select a material and press delete.", MessageType.Exclamation, "Delete", "Cancel")
                    Else
                        If (IsGeometryEffectSelected) Then
                            result = UIMessageBox.MessageBox("Deleting Object", "This action will delete the selected effect and all automatic builded/loaded effect resources like textures. Do you really which to continue?", MessageType.Exclamation, "Delete", "Cancel")
                            If (result = DialogResult.OK) Then
                                ' The old effect is disposed before a blank Nimbus.Effect takes
                                ' its place, so the material is never left without an effect.
                                NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Dispose()
                                NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect = New Nimbus.Effect()
                                ' The child nodes under the first node of the material's tree
                                ' entry are cleared to match the blank effect.
                                SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(SelectedMaterialIndex).Nodes(0).Nodes.Clear()
                                Modified = True
                                ChangesList.Clear(NimbusScene.SelectedObject, NimbusScene.SelectedObjectType)
                                result = DialogResult.Cancel
                            End If
                        Else
                            result = UIMessageBox.MessageBox("Deleting Object", "This action will delete the selected Material and all the content, includding Effect, Texture, Render Options etc Do you really which to continue?", MessageType.Exclamation, "Delete", "Cancel")
                            If (result = DialogResult.OK) Then
                                ' RemoveSelectedMaterial handles the material removal; Cancel
                                ' afterwards keeps the geometry from being removed by the shared
                                ' tail.
                                RemoveSelectedMaterial()
                                ChangesList.Clear(NimbusScene.SelectedObject, NimbusScene.SelectedObjectType)
                                result = DialogResult.Cancel
                            End If
                        End If
                    End If
                Case NimbusScene.ObjectType.Material
                    ' No prompt is shown and result is never assigned here, so it keeps its
                    ' default value, which is not OK, and the shared removal is skipped.
                    RemoveSelectedMaterial()
                Case NimbusScene.ObjectType.Effect
                    ' This branch and the ones below only ask for confirmation; on OK the shared
                    ' tail removes the selected object.
                    result = UIMessageBox.MessageBox("Deleting Object", "This action will delete the selected effect and all automatic builded/loaded effect resources like textures. Do you really which to continue?" & ControlChars.NewLine & "To delete this particular Material you need to select Remove Material from the Material Menu.", MessageType.Exclamation, "Delete", "Cancel")
                Case NimbusScene.ObjectType.RenderOptions
                    result = UIMessageBox.MessageBox("Deleting Object", "Do you really which to delete this Item?", MessageType.Exclamation, "Delete", "Cancel")
                Case NimbusScene.ObjectType.FacesSubdivision
                    result = UIMessageBox.MessageBox("Deleting Object", "Do you really which to delete this Item?", MessageType.Exclamation, "Delete", "Cancel")
                Case NimbusScene.ObjectType.PointsSubdivision
                    result = UIMessageBox.MessageBox("Deleting Object", "Do you really which to delete this Item?", MessageType.Exclamation, "Delete", "Cancel")
                Case Else
                    result = UIMessageBox.MessageBox("Deleting Object", "Do you really which to delete this Item?", MessageType.Exclamation, "Delete", "Cancel")
            End Select
            ' Change records are cleared while SelectedObject still holds the index that
            ' RemoveObject needs.
            If result = DialogResult.OK Then
                ChangesList.Clear(NimbusScene.SelectedObject, NimbusScene.SelectedObjectType)
                ' For a bone layer, the controller is cleared before the layer it plays is
                ' removed.
                If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.AnimationLayerBone Then
                    AnimationController.SetAnimation(Nothing)
                End If
                ' The tree is passed in so RemoveObject can update it along with the scene.
                NimbusScene.RemoveObject(NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, SelectedObjectTree)
                SelectedObjectProperty.SelectedObject = Nothing
                ' Selection moves to the first tree node and the property grid is emptied, so
                ' neither one shows the deleted object.
                SelectedObjectTree.SelectedNode = SelectedObjectTree.Nodes(0)
                ' The index and type are reset only after removal, because RemoveObject reads them
                ' as arguments.
                NimbusScene.SelectedObject = -1
                NimbusScene.SelectedObjectType = NimbusScene.ObjectType.None
                ' Edit mode goes back to plain object selection, since the edited object may no
                ' longer exist.
                ExitEditMode(EditingMode.SelectObject)
                Modified = True
            End If
        End If

    End Sub

End Class
