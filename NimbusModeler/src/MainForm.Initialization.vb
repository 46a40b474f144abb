' Sets up the modeler's main window and keeps it in step with the scene. Initialize applies the
' visual-style and window-state settings and, in single-window mode, replaces whatever sits in
' ViewerContainer with a new UIRender viewer, sizes it and routes its input events to the form.
' InitializeCore uses Viewer, so it needs the viewer that Initialize builds. It hooks the viewer's
' core events, creates the core from saved settings and derives basex and basey from the
' back-buffer and client sizes. The remaining handlers link the options dialog, the tool buttons,
' the property grid and the scene tree to NimbusScene, and repaint through CorePaint.
Imports System.Drawing.Imaging
Imports System.Windows.Forms.VisualStyles
Imports Microsoft.DirectX
Imports Nimbus
Imports Microsoft.DirectX.Direct3D


Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Declared WithEvents, so methods with a Handles clause on it are attached to the instance
    ''' created along with the form.
    ''' </summary>
    Private WithEvents Enviroment As New EnviromentProperties

    ''' <summary>
    ''' The property grid and tree handlers are attached here with AddHandler instead of Handles
    ''' clauses. Each call adds one more subscription, so the handlers run once for every call that
    ''' has been made.
    ''' </summary>
    Private Sub AddAproppiateHandlersFix()
        AddHandler SelectedObjectProperty.PropertyValueChanged, AddressOf SelectedObjectProperty_PropertyValueChanged
        AddHandler SelectedObjectTree.AfterSelect, AddressOf SelectedObjectTree_AfterSelect
        AddHandler SelectedObjectTree.KeyDown, AddressOf SelectedObjectTree_KeyDown
    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        MyBase.WndProc(m)
    End Sub

    Private Sub Initialize()
        ' EnableVisualStyles only affects controls created after it runs. With the setting off,
        ' the application falls back to unthemed drawing.
        If My.Settings.UseWindowVisualStiles Then
            Application.EnableVisualStyles()
            Application.VisualStyleState = VisualStyleState.ClientAndNonClientAreasEnabled
            If New Version(My.Computer.Info.OSVersion).Major >= 6 Then
            End If
        Else
            Application.VisualStyleState = VisualStyleState.NoneEnabled
        End If
        If My.Settings.Maximized = True Then WindowState = FormWindowState.Maximized
        If My.Settings.MultipleWindows Then
        Else
            ' The previous viewer is disposed before a new one is built, so running Initialize
            ' again does not keep an old render control alive.
            If Viewer IsNot Nothing AndAlso Not Viewer.IsDisposed Then Viewer.Dispose()
            ' Whatever control is at index 0 of ViewerContainer is taken out of the collection
            ' before it is disposed, which leaves the container empty for the new viewer.
            If ViewerContainer.Controls IsNot Nothing AndAlso ViewerContainer.Controls.Count > 0 AndAlso ViewerContainer.Controls(0) IsNot Nothing AndAlso Not (ViewerContainer.Controls(0).IsDisposed) Then
                Dim oldChild As Control = ViewerContainer.Controls(0)
                ViewerContainer.Controls.RemoveAt(0)
                oldChild.Dispose()
            End If
            Viewer = New UIRender
            ' Layout is suspended on both controls while the viewer is added and sized, so its
            ' bounds and anchors are applied together when layout resumes.
            ViewerContainer.SuspendLayout()
            Viewer.SuspendLayout()
            ViewerContainer.Controls.Add(Viewer)
            Viewer.BackColor = ViewerContainer.BackColor
            ' This leaves a 10-pixel margin on every side. A 800x600 container gives a viewer at
            ' (10,10) sized 780x580, and the four-way anchor keeps those margins when the
            ' container is resized.
            Viewer.Left = 10
            Viewer.Top = 10
            Viewer.Height = ViewerContainer.Height - 20
            Viewer.Width = ViewerContainer.Width - 20
            Viewer.Anchor = (AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right)
            Viewer.Enabled = True
            ' Integer division centres the control in RightPanel. A 250-pixel panel and a
            ' 200-pixel picker give Left = (250-200)\2 = 25.
            ColorPicker.Left = (RightPanel.Width - ColorPicker.Width) \ 2
            FontSelector1.Left = (RightPanel.Width - FontSelector1.Width) \ 2

            ' The viewer's input and focus events go to the form's handlers. Layout and
            ' SizeChanged both go to Viewer_Resize, so it runs on any size or layout change.
            AddHandler Viewer.MouseUp, AddressOf Viewer_MouseUp
            AddHandler Viewer.MouseDown, AddressOf Viewer_MouseDown
            AddHandler Viewer.MouseMove, AddressOf Viewer_MouseMove
            AddHandler Viewer.KeyDown, AddressOf Viewer_KeyDown
            AddHandler Viewer.KeyUp, AddressOf Viewer_KeyUp
            AddHandler Viewer.MouseWheel, AddressOf Viewer_MouseWheel
            AddHandler Viewer.LostFocus, AddressOf Viewer_LostFocus
            AddHandler Viewer.GotFocus, AddressOf Viewer_GotFocus
            AddHandler Viewer.Layout, AddressOf Viewer_Resize
            AddHandler Viewer.SizeChanged, AddressOf Viewer_Resize

            ViewerContainer.ResumeLayout(True)

            Viewer.ResumeLayout(True)
            ViewerContainer.PerformLayout()
            Viewer.Visible = True

            Viewer.PerformAutoScale()
            Viewer.PerformLayout()

            ' Every child of RightPanel is docked to Top, which stacks them in z-order and
            ' stretches each one to the panel's width.
            For i As Integer = 0 To RightPanel.Controls.Count - 1
                RightPanel.Controls(i).Dock = DockStyle.Top
            Next

            End If


        ' This runs in both window modes.
        AddAproppiateHandlersFix()
    End Sub


    Private Sub InitializeCore()
        ' These handlers are attached before Viewer.Initialize, so any of these events raised
        ' during core creation reach the form.
        AddHandler Viewer.OnScreenSelected, AddressOf Core_ScreenSelected
        AddHandler Viewer.OnCreate, AddressOf Core_OnCreate
        AddHandler Viewer.OnCoreInitializeDevice, AddressOf InitializeDevice
        AddHandler Viewer.CoreLost, AddressOf ViewerOnCoreLost

        ' The stored CoreType integer is cast to CoreCreationType to choose how the core is
        ' created.
        Viewer.Initialize(CType(My.Settings.CoreType, CoreCreationType), My.Settings.UseStencilBuffer, My.Settings.FloatingPoint)
        ' The render handler and the core flags go through the shared UIRender.Core member, not
        ' through the Viewer instance.
        AddHandler UIRender.Core.Render, AddressOf Core_OnRender
        UIRender.Core.FullSceneAntialiased = My.Settings.UseFullSceneAntialiasing
        UIRender.Core.EnableScenePostProcessing = My.Settings.EnablePostProcessing

        ' basey becomes (back-buffer height − client height) / client height. For example, a 600
        ' buffer with a 500 client gives 100/500, and a 750 client gives −150/750. Equal heights
        ' skip both branches and leave basey as it was.
        If Viewer.ClientRectangle.Height < UIRender.Core.BackBufferHeight Then
            basey = UIRender.Core.BackBufferHeight - Viewer.ClientRectangle.Height
            basey /= Viewer.ClientRectangle.Height
        ElseIf Viewer.ClientRectangle.Height > UIRender.Core.BackBufferHeight Then
            basey = UIRender.Core.BackBufferHeight - Viewer.ClientRectangle.Height
            basey /= Viewer.ClientRectangle.Height
        End If

        ' basex is derived the same way from the widths, and is also left unchanged when the
        ' widths match.
        If Viewer.ClientRectangle.Width < UIRender.Core.BackBufferWidth Then
            basex = UIRender.Core.BackBufferWidth - Viewer.ClientRectangle.Width
            basex /= Viewer.ClientRectangle.Width
        ElseIf Viewer.ClientRectangle.Width > UIRender.Core.BackBufferWidth Then
            basex = UIRender.Core.BackBufferWidth - Viewer.ClientRectangle.Width
            basex /= Viewer.ClientRectangle.Width
        End If
    End Sub

    ''' <summary>
    ''' Does nothing until Created1 is set. Refresh invalidates the viewer and repaints it
    ''' immediately.
    ''' </summary>
    Public Sub CorePaint()
        If Created1 Then Viewer.Refresh()
    End Sub

    Private Sub OptionsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OptionsToolStripMenuItem.Click
        Dim opt As New OptionsForm
        Dim result As DialogResult = opt.ShowDialog

        ' OK persists the dialog's changes. Any other result reloads the saved values, which
        ' discards edits the dialog made in memory.
        If result = Windows.Forms.DialogResult.OK Then
            My.Settings.Save()
        Else
            My.Settings.Reload()
        End If

        ' These values are re-applied whatever the dialog result. Every animation layer is cast to
        ' AnimationLayerRoot to receive the joint size.
        UIRender.Core.NormalizeNormals = My.Settings.NormalizeNormals
        If NimbusScene IsNot Nothing Then
            For i As Integer = 0 To NimbusScene.AnimationLayerCount - 1
                CType(NimbusScene.AnimationLayer(i), AnimationLayerRoot).JointSize = My.Settings.JointSize
            Next
        End If

        opt.Dispose()
        opt = Nothing
        ExitEditMode(EditingMode.SelectObject)
        ' A pending restart replaces re-applying post-processing, which otherwise takes the
        ' possibly changed setting.
        If RestartNimbus Then RestartNimbusApplication() Else UIRender.Core.EnableScenePostProcessing = My.Settings.EnablePostProcessing
    End Sub

    Private Sub SelectionButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectionButton.Click
        ' Checking Selection clears the translate, rotate, scale and rotate-around tools. Vertex
        ' and face editing modes are kept; any other mode returns to object selection.
        If SelectionButton.Checked Then
            TranslateButton.Checked = False
            RotateButton.Checked = False
            ScaleButton.Checked = False
            RotateAroundToolStripMenuItem.Checked = False
            MouseOperation = MouseOperation.None
            If EditMode = EditingMode.EditGeometryVertices Then Exit Sub
            If EditMode = EditingMode.EditGeometryFaces Then Exit Sub
            ExitEditMode(EditingMode.SelectObject)
        Else
            ' Unchecking is undone when no other transform tool is active in SelectObject mode, so
            ' one tool always stays checked.
            If Not TranslateButton.Checked And Not RotateButton.Checked And Not ScaleButton.Checked And EditMode = EditingMode.SelectObject Then SelectionButton.Checked = True
        End If
    End Sub

    Private Sub SelectedObjectProperty_PropertyValueChanged(ByVal s As System.Object, ByVal e As PropertyValueChangedEventArgs)
        Dim valueChanged As Boolean = True
        Try
            valueChanged = CBool(e.OldValue <> e.ChangedItem.Value)
        Catch ex As InvalidCastException
        End Try
        Try
            ' The <> is a late-bound comparison. Values that cannot be compared raise
            ' InvalidCastException, and such a change is then treated as a real one. Equal
            ' values still repaint and set Modified.
            If valueChanged Then
                Select Case EditMode
                    Case EditingMode.EditGeometryVertices
                End Select
                ' With no scene loaded, this leaves before CorePaint, so Modified is not set.
                If NimbusScene Is Nothing Then Exit Sub
                If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Camera Then

                    ' Camera(SelectedCamera) is updated only when the selected object's index
                    ' differs from SelectedCamera.
                    If Not NimbusScene.SelectedObject = NimbusScene.SelectedCamera Then NimbusScene.Camera(NimbusScene.SelectedCamera).Update()
                End If
            End If
            CorePaint()
            Modified = True
        Catch ex As InvalidCastException

        End Try
    End Sub

    Private Sub SelectedObjectTree_BeforeLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles SelectedObjectTree.BeforeLabelEdit
        ' Nodes without a parent (the tree's roots) cannot be renamed.
        If e.Node.Parent Is Nothing Then e.CancelEdit = True
    End Sub

    Private Sub SelectedObjectTree_AfterLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles SelectedObjectTree.AfterLabelEdit
        ' Trim$ turns a Nothing label into "". That means an edit that ends without changes, as
        ' well as a blank or whitespace-only name, is cancelled.
        If Trim$(e.Label) = "" Then e.CancelEdit = True : Exit Sub
        If Not e.Node.Tag Is Nothing Then
            ' The Tag's NodeType picks the scene collection to rename. Depending on the case, the
            ' item is found by the node's index, by NimbusScene.SelectedObject, by
            ' SelectedMaterialIndex, or by e.Node.Text, which still holds the old name during
            ' AfterLabelEdit.
            Dim Otype As ObjectNodeType = CType(e.Node.Tag, ObjectNodeType)
            Select Case Otype.NodeType
                Case ObjectTreeNodeType.AnimatedSprite
                    NimbusScene.AnimatedSprite(e.Node.Index).Name = e.Label
                Case ObjectTreeNodeType.Animation
                    NimbusScene.AnimationLayer(e.Node.Index).Name = e.Label
                Case ObjectTreeNodeType.Billboard
                    NimbusScene.Billboard(e.Node.Index).Name = e.Label
                Case ObjectTreeNodeType.BoneGeometry
                    If NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(e.Node.Text) IsNot Nothing Then
                        CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(e.Node.Text), MeshContainer).Name = e.Label
                    End If
                Case ObjectTreeNodeType.Bone
                    Dim n As TreeNode = e.Node
                    ' A bone with no grandparent is a layer node just under a root. It selects
                    ' that layer by node index and renames the layer itself.
                    If n.Parent.Parent Is Nothing Then
                        NimbusScene.SelectedObject = n.Index
                        NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Name = e.Label
                    Else
                        ' Nested bones are looked up by their old name in the layer's ChildBone
                        ' hierarchy.
                        If CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.Find(e.Node.Text) IsNot Nothing Then
                            CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).ChildBone.Find(e.Node.Text).Name = e.Label
                            ' The node's Name is the key that selecting the bone looks it up by.
                            e.Node.Name = e.Label
                            ' selectedBoneName follows the rename only for the currently selected
                            ' node.
                            If e.Node Is SelectedObjectTree.SelectedNode Then selectedBoneName = e.Label
                            ' The layer is refreshed and given to AnimationController again, so
                            ' the controller picks up the renamed bone.
                            CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).Refresh()
                            AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
                        Else
                            ' The edit is cancelled when the bone is not found, so the node keeps
                            ' its old text.
                            e.CancelEdit = True
                        End If
                    End If
                Case ObjectTreeNodeType.BoneGeometryMaterial
                    If NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Material(e.Node.Text) IsNot Nothing Then
                        NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Material(e.Node.Text).MaterialName = e.Label
                    Else
                        e.CancelEdit = True
                    End If
                Case ObjectTreeNodeType.BoneGeometryMaterialEffect
                    ' Every material effect in the layer whose name equals the old text is
                    ' renamed, so effects that share a name all change together.
                    For i As Integer = 0 To NimbusScene.AnimationLayer(NimbusScene.SelectedObject).NumberOfMaterials - 1
                        Dim mat As Nimbus.Material = NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Material(i)
                        If mat.Effect IsNot Nothing AndAlso mat.Effect.Name = e.Node.Text Then mat.Effect.Name = e.Label
                        mat = Nothing
                    Next
                Case ObjectTreeNodeType.BoneGeometryMaterialEffectParameter
                    ' Parameters, cameras and lights cannot be renamed.
                    e.CancelEdit = True
                Case ObjectTreeNodeType.Camera
                    e.CancelEdit = True
                Case ObjectTreeNodeType.Effects
                    NimbusScene.Effect(NimbusScene.SelectedObject).Name = e.Label
                Case ObjectTreeNodeType.effectParameter
                    e.CancelEdit = True
                Case ObjectTreeNodeType.Fog
                    NimbusScene.Fog(NimbusScene.SelectedObject).Name = e.Label
                Case ObjectTreeNodeType.Light
                    e.CancelEdit = True
                Case ObjectTreeNodeType.ParticleSystem
                    NimbusScene.ParticleSystem(NimbusScene.SelectedObject).Name = e.Label
                Case ObjectTreeNodeType.Sky
                    NimbusScene.SkyDome(NimbusScene.SelectedObject).Name = e.Label
                Case ObjectTreeNodeType.Sprite
                    NimbusScene.Sprite(NimbusScene.SelectedObject).Name = e.Label
                Case ObjectTreeNodeType.StaticGeometry
                    NimbusScene.Geometry(NimbusScene.SelectedObject).Name = e.Label
                Case ObjectTreeNodeType.StaticGeometryEffect
                    ' The material is taken from SelectedMaterialIndex, not from the node being
                    ' edited.
                    If NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect IsNot Nothing Then NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Name = e.Label
                Case ObjectTreeNodeType.StaticGeometryEffectParameter
                    e.CancelEdit = True
                Case ObjectTreeNodeType.StaticGeometryMaterial
                    NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).MaterialName = e.Label
                Case ObjectTreeNodeType.Terrain
                    ' Terrain is renamed through SelectedObject, like the other single-object
                    ' types.
                    NimbusScene.Terrain(NimbusScene.SelectedObject).Name = e.Label
            End Select
        End If
    End Sub
End Class
