' Handles menu and control events of the main form for texture editing, enabling geometry, turning
' terrain into geometry, X file export, deform mode and update checks. Most handlers act on the
' shared NimbusScene through its current selection, which is SelectedObjectType plus the
' SelectedObject index. The texture handlers share one pattern. They pick the target slot, and
' when that slot is empty or holds a texture that is not Created, they substitute a fresh
' 256-square A8R8G8B8 texture. They then open a modal TextureTool on it and store whatever the
' tool's Texture holds back into the slot. The terrain texture handlers call RecordChange before
' any editing starts, and handlers that change what is drawn end with CorePaint.
Imports Nimbus
Imports System.Threading
Imports System.ComponentModel
Imports NimbusOBJLoader
Imports Nimbus3DSLoader
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX
Partial Public Class MainForm


    Inherits System.Windows.Forms.Form


#Region "Assistant"


    ''' <summary>
    ''' Mirrors the menu check into the DisableAllMaterials setting and switches the scene's
    ''' real-time drawing to the opposite of that check. The change is wrapped in the Assistant
    ''' worker's busy indicator.
    ''' </summary>
    Private Sub DisableAllMaterialsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisableAllMaterialsToolStripMenuItem.Click
        Try
            ' The worker runs at the lowest thread priority, so the UI thread keeps precedence
            ' while the scene is repainted below.
            Assistant.StartWorker("Generating Low Resolution Geometry", ThreadPriority.Lowest)
            My.Settings.DisableAllMaterials = Me.DisableAllMaterialsToolStripMenuItem.Checked
            ' Scene access needs an existing scene that has not been disposed; otherwise only the
            ' setting is stored.
            If Not NimbusScene Is Nothing AndAlso Not NimbusScene.Disposed Then
                ' Checked means materials are disabled, so real-time drawing is turned off. For
                ' example, Checked = True gives DrawRealTime = False.
                NimbusScene.DrawRealTime = Not Me.DisableAllMaterialsToolStripMenuItem.Checked
                CorePaint()
            End If
        Catch ex As Exception

        Finally
            ' Sits in Finally so that the worker is stopped and the setting is saved even when the
            ' repaint throws, because the Catch discards the exception.
            Assistant.StopWorker()
            My.Settings.Save()
        End Try

    End Sub

    ''' <summary>
    ''' Runs as the context menu opens and labels the item with the action a click would perform:
    ''' "Disable" for enabled geometry and "Enable" for disabled geometry.
    ''' </summary>
    Private Sub GeometryMenuStrip_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles GeometryMenuStrip.Opening
        ' The text only changes when a geometry object with a valid index (0 or more) is selected;
        ' otherwise the previous caption stays.
        If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then
            If NimbusScene.SelectedObject >= 0 Then
                If NimbusScene.Geometry(NimbusScene.SelectedObject).Enabled = True Then
                    Me.EnableToolStripMenuItem.Text = "Disable"
                Else
                    Me.EnableToolStripMenuItem.Text = "Enable"
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flips the Enabled flag of the selected geometry and updates the caption to match. It pairs
    ''' with the Opening handler, so the label stays correct while the menu remains open.
    ''' </summary>
    Private Sub EnableToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableToolStripMenuItem.Click
        If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Geometry Then
            If NimbusScene.SelectedObject >= 0 Then
                ' Disabled geometry becomes enabled and the caption turns to "Disable"; enabled
                ' geometry goes the other way.
                If NimbusScene.Geometry(NimbusScene.SelectedObject).Enabled = False Then
                    NimbusScene.Geometry(NimbusScene.SelectedObject).Enabled = True
                    Me.EnableToolStripMenuItem.Text = "Disable"
                Else
                    NimbusScene.Geometry(NimbusScene.SelectedObject).Enabled = False
                    Me.EnableToolStripMenuItem.Text = "Enable"
                End If
            End If
        End If
    End Sub

#End Region

#Region "Enviroment Mapping"


    ''' <summary>
    ''' Opens the texture tool on the scene's environment cube map and creates one first when none
    ''' exists or the existing one is not Created.
    ''' </summary>
    Private Sub EditEnviromentMapToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditEnviromentMapToolStripMenuItem.Click
        ' A missing map and a map that is not Created take the same path: a new 256-edge A8R8G8B8
        ' cube texture with automatic mipmaps in the managed pool.
        If NimbusScene.EnvironmentMap Is Nothing Then
            NimbusScene.EnvironmentMap = New Nimbus.CubeTexture(Format.A8R8G8B8, 256, Usage.AutoGenerateMipMap, Pool.Managed)
            Dim Editor As New TextureTool

            Editor.Texture = NimbusScene.EnvironmentMap
            Editor.ShowDialog()
            ' The tool may hand back a different texture object, so the scene takes Editor.Texture
            ' after the dialog closes instead of keeping its own reference.
            NimbusScene.EnvironmentMap = Editor.Texture
        Else
            ' An existing map that is Created is edited in place, with no new texture made.
            If NimbusScene.EnvironmentMap.Created Then
                Dim Editor As New TextureTool

                Editor.Texture = NimbusScene.EnvironmentMap
                Editor.ShowDialog()
                NimbusScene.EnvironmentMap = Editor.Texture

            Else

                ' Replaces a map that exists but is not Created, so the editor never receives an
                ' unusable texture.
                NimbusScene.EnvironmentMap = New Nimbus.CubeTexture(Format.A8R8G8B8, 256, Usage.AutoGenerateMipMap, Pool.Managed)
                Dim Editor As New TextureTool

                Editor.Texture = NimbusScene.EnvironmentMap
                Editor.ShowDialog()
                NimbusScene.EnvironmentMap = Editor.Texture

            End If

        End If
    End Sub
#End Region

    ''' <summary>
    ''' Edits the texture of the selected sky dome. The texture kind follows the dome's technique:
    ''' SkyBox uses a cube map and TexturedDome uses a 2D texture. Any other technique does nothing.
    ''' </summary>
    Private Sub EditTextureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditSkyTextureToolStripMenuItem.Click
        If (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.SkyDome) Then
            If (NimbusScene.SelectedObject >= 0) Then
                ' Check which kind of texture we need to edit
                If NimbusScene.SkyDome(NimbusScene.SelectedObject).Technique = Nimbus.SkyDome.SkyTechnique.SkyBox Then ' Edit a cube map
                    ' A single editor instance serves every branch of the cube map case.
                    Dim Editor As New TextureTool

                    ' A missing sky box texture is created as a 256-edge cube texture and edited
                    ' at once.
                    If NimbusScene.SkyDome(NimbusScene.SelectedObject).SkyBoxTexture Is Nothing Then
                        NimbusScene.SkyDome(NimbusScene.SelectedObject).SkyBoxTexture = New Nimbus.CubeTexture(Format.A8R8G8B8, 256, Usage.AutoGenerateMipMap, Pool.Managed)
                        Editor.Texture = NimbusScene.SkyDome(NimbusScene.SelectedObject).SkyBoxTexture
                        Editor.ShowDialog()
                        NimbusScene.SkyDome(NimbusScene.SelectedObject).SkyBoxTexture = Editor.Texture

                    Else
                        ' In the Else branch, both sub-cases only prepare Editor.Texture. The one
                        ' dialog shown after them serves both sub-cases.
                        If NimbusScene.SkyDome(NimbusScene.SelectedObject).SkyBoxTexture.Created Then
                            Editor.Texture = NimbusScene.SkyDome(NimbusScene.SelectedObject).SkyBoxTexture

                            NimbusScene.SkyDome(NimbusScene.SelectedObject).SkyBoxTexture = Editor.Texture
                        Else
                            ' A cube texture that is not Created is swapped for a fresh one before
                            ' the dialog opens.
                            NimbusScene.SkyDome(NimbusScene.SelectedObject).SkyBoxTexture = New Nimbus.CubeTexture(Format.A8R8G8B8, 256, Usage.AutoGenerateMipMap, Pool.Managed)
                            Editor.Texture = NimbusScene.SkyDome(NimbusScene.SelectedObject).SkyBoxTexture
                            NimbusScene.SkyDome(NimbusScene.SelectedObject).SkyBoxTexture = Editor.Texture
                        End If
                        ' The texture the tool holds on return is written back, because the tool
                        ' may replace the object it was given.
                        Editor.ShowDialog()
                        NimbusScene.SkyDome(NimbusScene.SelectedObject).SkyBoxTexture = Editor.Texture

                    End If

                ElseIf NimbusScene.SkyDome(NimbusScene.SelectedObject).Technique = Nimbus.SkyDome.SkyTechnique.TexturedDome Then
                    ' The textured dome uses a 256 by 256 2D texture with mip level count 0 and
                    ' automatic mipmaps, made through InitializeEmptyTexture.
                    Dim Editor As New TextureTool

                    ' A missing dome texture is created, assigned to the dome and edited in one
                    ' branch.
                    If NimbusScene.SkyDome(NimbusScene.SelectedObject).Texture Is Nothing Then
                        NimbusScene.SkyDome(NimbusScene.SelectedObject).Texture = Nimbus.Texture.InitializeEmptyTexture(Format.A8R8G8B8, 256, 256, 0, Usage.AutoGenerateMipMap, Pool.Managed, "Unknamed")
                        Editor.Texture = NimbusScene.SkyDome(NimbusScene.SelectedObject).Texture
                        Editor.ShowDialog()
                        NimbusScene.SkyDome(NimbusScene.SelectedObject).Texture = Editor.Texture
                    Else
                        ' A dome texture that is Created goes to the editor unchanged; one that is
                        ' not Created is replaced first.
                        If NimbusScene.SkyDome(NimbusScene.SelectedObject).Texture.Created Then
                            Editor.Texture = NimbusScene.SkyDome(NimbusScene.SelectedObject).Texture

                            NimbusScene.SkyDome(NimbusScene.SelectedObject).Texture = Editor.Texture
                        Else
                            NimbusScene.SkyDome(NimbusScene.SelectedObject).Texture = Nimbus.Texture.InitializeEmptyTexture(Format.A8R8G8B8, 256, 256, 0, Usage.AutoGenerateMipMap, Pool.Managed, "Unknamed")
                            Editor.Texture = NimbusScene.SkyDome(NimbusScene.SelectedObject).Texture
                            NimbusScene.SkyDome(NimbusScene.SelectedObject).Texture = Editor.Texture
                        End If
                        ' A single dialog covers both sub-cases, and the result is stored on the
                        ' dome afterwards.
                        Editor.ShowDialog()
                        NimbusScene.SkyDome(NimbusScene.SelectedObject).Texture = Editor.Texture
                    End If

                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Redraws the viewport whenever the camera assistant reports a camera change.
    ''' </summary>
    Private Sub Camera_Assistant1_CameraChanged() Handles Camera_Assistant1.CameraChanged
        CorePaint()
    End Sub

    Private Sub Camera_Assistant1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub
    ''' <summary>
    ''' Turns the selected terrain's D3D mesh into a new scene geometry that carries one simple
    ''' material. The index comes from SelectedObject alone.
    ''' </summary>
    Private Sub ToGeoemtryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToGeoemtryToolStripMenuItem.Click
        'First, a simple material will be assigned
        Dim NewMaterial As New Nimbus.Material("Terrain Material")
        With NewMaterial
            ' White base colours with the remaining arguments empty or zero. Blending and specular
            ' are switched off, and UseMaterialRenderState makes the geometry use these render
            ' states.
            .BaseMaterial = New Nimbus.BaseMaterial(Color.White, Color.White, Nothing, Nothing, 0)
            .RenderState.AlphaBlendEnable = False
            .RenderState.SpecularEnable = False
            .UseMaterialRenderState = True
            ' A terrain texture that exists and is Created is copied into the material. A missing
            ' texture or one that is not Created makes the material get a new texture from
            ' CreateNewTexture.
            If Not NimbusScene.Terrain(NimbusScene.SelectedObject).Texture Is Nothing Then
                If NimbusScene.Terrain(NimbusScene.SelectedObject).Texture.Created Then
                    NimbusScene.Terrain(NimbusScene.SelectedObject).Texture.CopyTo(.Texture)
                Else
                    .Texture = Nimbus.Texture.CreateNewTexture
                End If
            Else
                .Texture = Nimbus.Texture.CreateNewTexture
            End If

            ' Each converted geometry gets its own new Effect instance.
            .Effect = New Nimbus.Effect

        End With
        Dim NewGeometry As Nimbus.Geometry
        ' The material array holds exactly one entry, so the whole mesh gets NewMaterial.
        NewGeometry = Nimbus.Geometry.FromD3DMesh(NimbusScene.Terrain(NimbusScene.SelectedObject).D3DMesh, New Nimbus.Material() {NewMaterial})

        ' The geometry is added under SelectedObjectTree and then drawn by the repaint.
        NimbusScene.AddGeometry(NewGeometry, SelectedObjectTree)
        CorePaint()
    End Sub

#Region "Updates"
    ''' <summary>
    ''' Starts the update download and tells the user that no update exists when StartDownloader
    ''' returns False.
    ''' </summary>
    Private Sub CheckForUpdatesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckForUpdatesToolStripMenuItem.Click
        Dim Updater As New UpdateManager
        ' The completion handler is attached before the download starts, so UpdateCompleted on
        ' this form gets the result.
        AddHandler Updater.UpdateCompleted, AddressOf UpdateCompleted
        ' The form is passed as the owner, and the caption text is shown while the check runs.
        If Updater.StartDownloader("Cheking for Updates", Me) = False Then
            UIMessageBox.MessageBox("Updates", "No Update Available", MessageType.Information, "Ok", "")
        End If
        Updater = Nothing
    End Sub

#End Region

#Region "Deforming"

    ''' <summary>
    ''' Switches the editor into the special-action mode used for deforming while the menu item is
    ''' checked, and back to plain object selection when it is not.
    ''' </summary>
    Private Sub DeformToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeformToolStripMenuItem.Click

        If Me.DeformToolStripMenuItem.Checked Then
            ExitEditMode(EditingMode.EditSpecialAction)
        Else
            ExitEditMode(EditingMode.SelectObject)
        End If

    End Sub

    ''' <summary>
    ''' Lets the deform control request a viewport redraw after it changes the geometry.
    ''' </summary>
    Private Sub DeformGeometry1_INeedToRefresh() Handles DeformGeometry1.INeedToRefresh
        CorePaint()
    End Sub


#End Region

    ''' <summary>
    ''' Stores the current pose of the selected animation layer as the skin binding pose.
    ''' </summary>
    Private Sub SetBindingPoseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetBindingPoseToolStripMenuItem.Click
        ' The selected layer must be an AnimationLayerRoot; CType raises InvalidCastException for
        ' any other type.
        CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), AnimationLayerRoot).SetSkinBindingPoseMatrix()
    End Sub

    ''' <summary>
    ''' Exports the selected animation layer as a text X file. The file can also be compressed,
    ''' depending on the user settings.
    ''' </summary>
    Private Sub XFileTextFormatToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XFileTextFormatToolStripMenuItem.Click
        Dim dialog As New SaveFileDialog
        dialog.Filter = "X File Format (*.x)|*.x"
        dialog.FilterIndex = 0
        ' Starts in the last import folder, and RestoreDirectory puts the process's working folder
        ' back once the dialog closes.
        dialog.InitialDirectory = My.Settings.LastImportFilePath
        dialog.RestoreDirectory = True
        ' Export is offered only when an X file or a root frame is selected; for other selections
        ' the handler does nothing.
        If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.XFile Or NimbusScene.SelectedObjectType = NimbusScene.ObjectType.RootFrame Then
            Dim Result As DialogResult
            Result = dialog.ShowDialog

            If Result = Windows.Forms.DialogResult.OK Then
                ' XFileFormat values are flags, so Or adds compression to the text format instead
                ' of replacing it.
                Dim SaveFormat As XFileFormat = XFileFormat.Text
                If My.Settings.CompressXFiles Then
                    SaveFormat = SaveFormat Or XFileFormat.Compressed
                End If


                ' The settings choose relative texture paths and texture compression. An empty
                ' string is passed as the fourth argument.
                NimbusScene.AnimationLayer(NimbusScene.SelectedObject).SaveToFile(dialog.FileName, SaveFormat, My.Settings.MakeTexturePathRelative, "", My.Settings.CompressXFileTextures)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Process.Start with a web address hands it to the shell, which opens it in the default
    ''' browser.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        System.Diagnostics.Process.Start("http://www.vendor.example/")
    End Sub

    ''' <summary>
    ''' The picture box opens the same address as the link label.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        System.Diagnostics.Process.Start("http://www.vendor.example/")
    End Sub

#Region "Terrain Textures"

    ''' <summary>
    ''' Edits the base texture of the selected terrain and records a Texture change with slot
    ''' argument 0 before the edit.
    ''' </summary>
    Private Sub BaseTextureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BaseTextureToolStripMenuItem.Click



        ' Runs only for a terrain selection with an index of 0 or more.
        If (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Terrain) Then
            If (NimbusScene.SelectedObject >= 0) Then

                Dim Editor As New TextureTool

                ' A missing base texture is first recorded with action Delete, then created and
                ' stored on the terrain before the dialog opens.
                If NimbusScene.Terrain(NimbusScene.SelectedObject).Texture Is Nothing Then
                    RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Delete, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 0, "", -1, "")

                    ' The base texture, unlike the detail slots, goes on the terrain before
                    ' editing and is written back again after the dialog.
                    NimbusScene.Terrain(NimbusScene.SelectedObject).Texture = Nimbus.Texture.InitializeEmptyTexture(Format.A8R8G8B8, 256, 256, 0, Usage.AutoGenerateMipMap, Pool.Managed, "Unknamed")

                    Editor.Texture = NimbusScene.Terrain(NimbusScene.SelectedObject).Texture
                    Editor.ShowDialog()
                    NimbusScene.Terrain(NimbusScene.SelectedObject).Texture = Editor.Texture
                    ' Clearing the editor's reference leaves the terrain as the only holder of the
                    ' texture after the write-back.
                    Editor.Texture = Nothing
                Else
                    ' An existing base texture that is Created is recorded with action Restore and
                    ' edited as it is.
                    If NimbusScene.Terrain(NimbusScene.SelectedObject).Texture.Created Then
                        RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 0, "", -1, "")

                        Editor.Texture = NimbusScene.Terrain(NimbusScene.SelectedObject).Texture

                    Else
                        ' A base texture that exists but is not Created counts like a missing one:
                        ' it is recorded as Delete and replaced by a fresh 256 by 256 texture.
                        RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Delete, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 0, "", -1, "")

                        NimbusScene.Terrain(NimbusScene.SelectedObject).Texture = Nimbus.Texture.InitializeEmptyTexture(Format.A8R8G8B8, 256, 256, 0, Usage.AutoGenerateMipMap, Pool.Managed, "Unknamed")
                        Editor.Texture = NimbusScene.Terrain(NimbusScene.SelectedObject).Texture


                    End If
                    ' One dialog and write-back serve both sub-cases of an existing texture.
                    Editor.ShowDialog()
                    NimbusScene.Terrain(NimbusScene.SelectedObject).Texture = Editor.Texture
                    Editor.Texture = Nothing
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Edits detail texture slot 0. RecordChange gets the slot number plus one (here 1), because 0
    ''' is kept for the base texture.
    ''' </summary>
    Private Sub DetailedTexture1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DetailedTexture1ToolStripMenuItem.Click
        If (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Terrain) Then
            If (NimbusScene.SelectedObject >= 0) Then

                Dim Editor As New TextureTool

                ' For an empty slot, the new texture goes only to the editor and reaches the
                ' terrain after the dialog closes.
                If NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(0) Is Nothing Then

                    ' The action is Delete when the slot had no usable texture, and Restore when a
                    ' Created texture is edited.
                    RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Delete, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 1, "", -1, "")

                    Editor.Texture = Nimbus.Texture.InitializeEmptyTexture(Format.A8R8G8B8, 256, 256, 0, Usage.AutoGenerateMipMap, Pool.Managed, "Unknamed")
                    Editor.ShowDialog()
                    NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(0) = Editor.Texture
                    Editor.Texture = Nothing

                Else
                    ' A Created texture is passed to the editor unchanged; a slot that is not
                    ' Created gets a fresh texture, recorded as Delete.
                    If NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(0).Created Then
                        RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 1, "", -1, "")

                        Editor.Texture = NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(0)

                    Else
                        RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Delete, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 1, "", -1, "")

                        Editor.Texture = Nimbus.Texture.InitializeEmptyTexture(Format.A8R8G8B8, 256, 256, 0, Usage.AutoGenerateMipMap, Pool.Managed, "Unknamed")

                    End If

                    ' Whatever the tool returns replaces the slot, and the editor's reference is
                    ' then cleared.
                    Editor.ShowDialog()
                    NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(0) = Editor.Texture
                    Editor.Texture = Nothing

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Edits detail slot 1, recorded with slot argument 2 (1 + 1). The branches match the slot 0
    ''' handler.
    ''' </summary>
    Private Sub ToolStripMenuItem12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem12.Click
        If (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Terrain) Then
            If (NimbusScene.SelectedObject >= 0) Then

                Dim Editor As New TextureTool

                ' Empty slot: Delete is recorded and a new 256 by 256 texture is edited and then
                ' stored.
                If NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(1) Is Nothing Then
                    RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Delete, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 2, "", -1, "")

                    Editor.Texture = Nimbus.Texture.InitializeEmptyTexture(Format.A8R8G8B8, 256, 256, 0, Usage.AutoGenerateMipMap, Pool.Managed, "Unknamed")
                    Editor.ShowDialog()

                    NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(1) = Editor.Texture
                    Editor.Texture = Nothing
                Else
                    ' Created texture: Restore is recorded and the texture is edited in place. Not
                    ' Created: Delete is recorded and a fresh texture is used.
                    If NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(1).Created Then
                        RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 2, "", -1, "")

                        Editor.Texture = NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(1)
                    Else
                        RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Delete, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 2, "", -1, "")

                        Editor.Texture = Nimbus.Texture.InitializeEmptyTexture(Format.A8R8G8B8, 256, 256, 0, Usage.AutoGenerateMipMap, Pool.Managed, "Unknamed")
                    End If
                    Editor.ShowDialog()
                    NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(1) = Editor.Texture
                    Editor.Texture = Nothing

                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Edits detail slot 2, recorded with slot argument 3 (2 + 1), with the same three cases as the
    ''' other detail slots.
    ''' </summary>
    Private Sub ToolStripMenuItem10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem10.Click
        If (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Terrain) Then
            If (NimbusScene.SelectedObject >= 0) Then

                Dim Editor As New TextureTool

                If NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(2) Is Nothing Then
                    RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Delete, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 3, "", -1, "")

                    Editor.Texture = Nimbus.Texture.InitializeEmptyTexture(Format.A8R8G8B8, 256, 256, 0, Usage.AutoGenerateMipMap, Pool.Managed, "Unknamed")
                    Editor.ShowDialog()

                    NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(2) = Editor.Texture
                    Editor.Texture = Nothing
                Else

                    ' Restore is recorded only when a Created texture exists; a texture that is
                    ' not Created is handled as missing.
                    If NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(2).Created Then
                        RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 3, "", -1, "")

                        Editor.Texture = NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(2)
                    Else
                        RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Delete, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 3, "", -1, "")
                        Editor.Texture = Nimbus.Texture.InitializeEmptyTexture(Format.A8R8G8B8, 256, 256, 0, Usage.AutoGenerateMipMap, Pool.Managed, "Unknamed")
                    End If


                    Editor.ShowDialog()
                    NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(2) = Editor.Texture
                    Editor.Texture = Nothing
                End If

            End If
        End If

    End Sub


    ''' <summary>
    ''' Edits detail slot 3, recorded with slot argument 4 (3 + 1).
    ''' </summary>
    Private Sub ToolStripMenuItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem9.Click
        If (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Terrain) Then
            If (NimbusScene.SelectedObject >= 0) Then

                Dim Editor As New TextureTool

                If NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(3) Is Nothing Then
                    RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Delete, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 4, "", -1, "")

                    Editor.Texture = Nimbus.Texture.InitializeEmptyTexture(Format.A8R8G8B8, 256, 256, 0, Usage.AutoGenerateMipMap, Pool.Managed, "Unknamed")

                    Editor.ShowDialog()

                    NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(3) = Editor.Texture
                    Editor.Texture = Nothing
                Else
                    ' A Created texture is edited as it is; otherwise Delete is recorded and a
                    ' fresh texture is made.
                    If NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(3).Created Then
                        RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 4, "", -1, "")

                        Editor.Texture = NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(3)

                    Else
                        RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Delete, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 4, "", -1, "")

                        Editor.Texture = Nimbus.Texture.InitializeEmptyTexture(Format.A8R8G8B8, 256, 256, 0, Usage.AutoGenerateMipMap, Pool.Managed, "Unknamed")

                    End If


                    Editor.ShowDialog()
                    NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(3) = Editor.Texture
                    Editor.Texture = Nothing
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Edits detail slot 4, recorded with slot argument 5 (4 + 1).
    ''' </summary>
    Private Sub ToolStripMenuItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem8.Click
        If (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Terrain) Then
            If (NimbusScene.SelectedObject >= 0) Then

                Dim Editor As New TextureTool

                If NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(4) Is Nothing Then
                    RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Delete, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 5, "", -1, "")


                    Editor.Texture = Nimbus.Texture.InitializeEmptyTexture(Format.A8R8G8B8, 256, 256, 0, Usage.AutoGenerateMipMap, Pool.Managed, "Unknamed")
                    Editor.ShowDialog()

                    NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(4) = Editor.Texture
                    Editor.Texture = Nothing

                Else
                    ' A Created texture is recorded as Restore; a texture that is not Created is
                    ' recorded as Delete and replaced.
                    If NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(4).Created Then
                        RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 5, "", -1, "")
                        Editor.Texture = NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(4)

                    Else
                        RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Delete, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 5, "", -1, "")

                        Editor.Texture = Nimbus.Texture.InitializeEmptyTexture(Format.A8R8G8B8, 256, 256, 0, Usage.AutoGenerateMipMap, Pool.Managed, "Unknamed")

                    End If

                    Editor.ShowDialog()
                    NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(4) = Editor.Texture
                    Editor.Texture = Nothing
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Edits detail slot 5, the sixth and highest detail slot these handlers reach, recorded with
    ''' slot argument 6 (5 + 1).
    ''' </summary>
    Private Sub DetailedTexture6ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DetailedTexture6ToolStripMenuItem.Click
        If (NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Terrain) Then
            If (NimbusScene.SelectedObject >= 0) Then
                Dim Editor As New TextureTool

                If NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(5) Is Nothing Then
                    RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Delete, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 6, "", -1, "")

                    Editor.Texture = Nimbus.Texture.InitializeEmptyTexture(Format.A8R8G8B8, 256, 256, 0, Usage.AutoGenerateMipMap, Pool.Managed, "Unknamed")
                    Editor.ShowDialog()

                    NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(5) = Editor.Texture

                    Editor.Texture = Nothing
                Else
                    ' A Created texture is edited in place after Restore is recorded; a slot that
                    ' is not Created gets a fresh texture and a Delete record.
                    If NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(5).Created Then
                        RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 6, "", -1, "")
                        Editor.Texture = NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(5)

                    Else
                        RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Delete, NimbusScene.SelectedObject, NimbusScene.ObjectType.Terrain, 6, "", -1, "")

                        Editor.Texture = Nimbus.Texture.InitializeEmptyTexture(Format.A8R8G8B8, 256, 256, 0, Usage.AutoGenerateMipMap, Pool.Managed, "Unknamed")

                    End If

                    ' The dialog result is written back to slot 5 and the editor's reference is
                    ' then dropped.
                    Editor.ShowDialog()

                    NimbusScene.Terrain(NimbusScene.SelectedObject).DetailTexture(5) = Editor.Texture

                    Editor.Texture = Nothing
                End If

            End If
        End If

    End Sub
#End Region
End Class
