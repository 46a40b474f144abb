' Part of the main editor form that draws each frame, handles the form's startup, focus and
' shutdown events, loads textures for sprites and particles, and replaces the current scene with a
' new default one. The render handler draws NimbusScene through the shared UIRender.Core and then
' draws the selection or brush rectangle over it. Closing the form and creating a new scene both
' ask whether to save through the same dialog steps, and both depend on the Modified flag and the
' shared NimbusScene instance. A new scene is a fresh MyScene on the same core, with its
' SceneLoaded and animation-time handlers attached again. It is filled with a default grid, two
' cameras, a point light and a global render state, and it stays disabled (Enabled False, Created1
' False) until it is complete.
Imports Nimbus.FileFormats
Imports Nimbus.Collision
Imports Nimbus.MathLib
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Nimbus
Imports Nimbus.ExtensionMethods
Imports Nimbus.Landscape
Imports Nimbus.Nimbus2D
Imports Nimbus.ParticleSystem
Imports Nimbus.MaterialSystem
Imports System.IO
Imports Microsoft.win32
Imports NimbusOBJLoader
Imports System.Threading
Imports NimbusModeler.OptimizationMethods
Imports NimbusModeler.MyGlobal
Imports Nimbus.ModelLoaders
Imports System.Threading.Thread
Imports Nimbus.MultiViewports
Imports Nimbus.GraphicalUserInterface

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Render"
    ''' <summary>
    ''' Clears the core's texture and resets its world matrix to identity before drawing, so the
    ''' scene does not start from whatever texture or transform the last draw left set. It then
    ''' renders the scene, runs AfterRender, and finally draws LineRec over the finished frame.
    ''' </summary>
    Private Sub Core_OnRender(ByVal ElapsedTime As Double)
        UIRender.Core.Texture = Nothing
        UIRender.Core.World = Microsoft.DirectX.Matrix.Identity

        ' The scene is rendered with an elapsed time of 0 rather than the ElapsedTime argument.
        ' ScreenShotRender is the path that passes a time through.
        NimbusScene.Render(0)

        AfterRender()

        ' The brush rectangle is drawn in both weight-painting and sculpt modes, but only while
        ' DrawWeightToolRect is set. The Dragging test below is separate, so a drag shows the same
        ' LineRec in any mode.
        If EditMode = EditingMode.EditAnimationWeights And DrawWeightToolRect = True Then

            LineRec.Render()

        ElseIf EditMode = EditingMode.EditSculptGeometry And DrawWeightToolRect = True Then

            LineRec.Render()

        End If


        If Dragging = True Then

            LineRec.Render()

        End If

    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Both arguments are ByRef, so the changes made here to MultisampleInfo and
    ''' Screens.SelectedSize are what the core is then initialized with. Multisampling is always
    ''' forced off, and the settings are saved at the end of the method.
    ''' </summary>
    Private Sub Core_ScreenSelected(ByRef Screens As Nimbus.SupportedScreens, ByRef MultisampleInfo As Nimbus.MultiSampleInfo)

        'this routine is called just before the initialization of the core3D

        MultisampleInfo.Type = Microsoft.DirectX.Direct3D.MultiSampleType.None

        ' A quality of 0 goes with type None. Both values are copied into the settings so that the
        ' settings match what the device actually uses.
        MultisampleInfo.MultisampleQuality = 0

        My.Settings.MultisampleQuality = MultisampleInfo.MultisampleQuality
        My.Settings.MultisampleType = MultisampleInfo.Type

        ' If the device cannot reach two samples (for example, its maximum is None), the
        ' full-scene antialiasing setting is switched off.
        If MultisampleInfo.MaximumMultisampleType < Microsoft.DirectX.Direct3D.MultiSampleType.TwoSamples Then
            My.Settings.UseFullSceneAntialiasing = False
        End If

        Globals.MultisampleInfo = MultisampleInfo

        ' ScreensSizes is a structure, so NewSelectedScreen is a copy; it is written back below
        ' when its size differs from the selected one.
        Dim NewSelectedScreen As Nimbus.SupportedScreens.ScreensSizes = Screens.SelectedSize


        ' For cores other than RenderToSurface, a saved back-buffer size takes priority over the
        ' device's choice when it is positive and differs. For example, a saved width of 1024 with
        ' a selected width of 800 gives 1024. A saved value of 0 is overwritten with 800.
        If Not My.Settings.CoreType = SupportedCores.RenderToSurface Then


            If My.Settings.BackBufferWidth > 0 AndAlso Not My.Settings.BackBufferWidth = Screens.SelectedSize.Width Then


                NewSelectedScreen.Width = My.Settings.BackBufferWidth

            Else

                My.Settings.BackBufferWidth = Screens.SelectedSize.Width


            End If


            If My.Settings.BackBufferHeight > 0 AndAlso Not My.Settings.BackBufferHeight = Screens.SelectedSize.Height Then


                NewSelectedScreen.Height = My.Settings.BackBufferHeight

            Else


                My.Settings.BackBufferHeight = Screens.SelectedSize.Height


            End If


            ' Width and height are overridden one at a time, so one of them can come from the
            ' settings while the other keeps the device's value.
            If NewSelectedScreen.Width <> Screens.SelectedSize.Width OrElse NewSelectedScreen.Height <> Screens.SelectedSize.Height Then


                Screens.SelectedSize = NewSelectedScreen

            End If

        Else

            ' A RenderToSurface core always uses the Viewer control's current size. That size
            ' overwrites the saved back-buffer values, so the settings follow the control and not
            ' the other way round.
            NewSelectedScreen.Height = Viewer.Height

            NewSelectedScreen.Width = Viewer.Width

            My.Settings.BackBufferHeight = NewSelectedScreen.Height

            My.Settings.BackBufferWidth = NewSelectedScreen.Width

            Screens.SelectedSize = NewSelectedScreen

        End If


        ' OriginalScreenSize holds the size objects and SupportedScreens holds their strings in
        ' the same order, so index i refers to the same size in both lists.
        Globals.OriginalScreenSize = Screens.AvailableScreenSizes.ToArray

        Globals.SupportedScreens.Clear()
        ' A value of -1 means the selected size is not one of the listed sizes.
        Globals.SelectedScreenIndex = -1


        For i As Integer = 0 To Screens.AvailableScreenSizes.Count - 1

            Globals.SupportedScreens.Add(Screens.AvailableScreenSizes(i).ToString())

            ' The selected size is found in the list by its width and height.
            If Screens.AvailableScreenSizes(i).Width = Screens.SelectedSize.Width AndAlso Screens.AvailableScreenSizes(i).Height = Screens.SelectedSize.Height Then

                Globals.SelectedScreenIndex = i

            End If

        Next

        ' If the selected size is not one of the listed sizes (for example, a custom size from the
        ' settings or the viewer), its text goes into selectedscreen_name instead. When a match is
        ' found, that name is left as it was.
        If Globals.SelectedScreenIndex = -1 Then

            Globals.selectedscreen_name = Screens.SelectedSize.ToString

        End If

        My.Settings.Save()
    End Sub

    ''' <summary>
    ''' Repaints when the form gains focus, so the viewer is not left showing a stale frame.
    ''' </summary>
    Private Sub MainForm_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        CorePaint()
    End Sub

    ''' <summary>
    ''' Repaints once the user finishes resizing, rather than on every intermediate size.
    ''' </summary>
    Private Sub MainForm_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        CorePaint()
    End Sub

    ''' <summary>
    ''' Leaves any edit mode first, then offers to save a modified scene. Closing is never
    ''' cancelled: choosing Discard, cancelling the file dialog, or a failed save all go on to
    ''' dispose everything.
    ''' </summary>
    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing


        ExitEditMode(EditingMode.None)
        If Modified Then


            Dim Result As Windows.Forms.DialogResult = UIMessageBox.MessageBox("Scene Modified.", "The Scene has been modified. Would you like to save this changes?", MessageType.Information, "Save...", "Discard...")

            If Result = Windows.Forms.DialogResult.OK Then

                ' The save dialog is only offered when the core exists, because SaveScene works
                ' through the scene that lives on that core.
                If Not UIRender.Core Is Nothing Then

                    Dim SFD As New SaveFileDialog
                    SFD.Filter = "Nimbus Scene (*.ns)|*.ns"
                    SFD.FilterIndex = 0
                    ' Starts in the last folder used to save, or in My Documents if none is
                    ' stored. The folder is stored with a trailing backslash on the line below.
                    SFD.InitialDirectory = IIf(My.Settings.LastSceneFilePath <> "", My.Settings.LastSceneFilePath, My.Computer.FileSystem.SpecialDirectories.MyDocuments)
                    SFD.RestoreDirectory = True

                    Dim DResult As DialogResult = SFD.ShowDialog

                    If DResult = Windows.Forms.DialogResult.OK Then

                        Try
                            My.Settings.LastSceneFilePath = System.IO.Path.GetDirectoryName(SFD.FileName) & "\"
                            My.Settings.Save()

                            ' CompressTextures is copied from the settings immediately before
                            ' saving, so the setting in force at the moment of the save decides
                            ' whether textures are compressed.
                            NimbusScene.CompressTextures = My.Settings.SaveCompressed
                            NimbusScene.SaveScene(SFD.FileName)

                        Catch exc As Exception

                            UIMessageBox.MessageBox("Open File Method Exception: ", exc.ToString, MessageType.OverCritical, "", "")

                        Finally
                            ' Modified is cleared in Finally, so even a save that threw does not
                            ' prompt again before disposal.
                            Modified = False

                        End Try
                    End If

                End If

            End If

        End If

        ' Disposal runs whatever the user chose. Globals.MainForm is cleared afterwards, undoing
        ' the assignment made in MainForm_Load.
        DisposeMainFormObjects()

        Globals.MainForm = Nothing

    End Sub

    ''' <summary>
    ''' Releases the editors, the undo history, the scene, the gizmo meshes and the viewer. Objects
    ''' that expose a Disposed flag are checked before disposal and then set to Nothing. The
    ''' transform gizmo meshes are disposed without any check, so they must still exist when this
    ''' runs.
    ''' </summary>
    Private Sub DisposeMainFormObjects()

        'dispose all stuff here

        MaterialEditor1.Dispose()
        ' Dispose is called on these two editors directly; a Nothing reference in either would
        ' throw before the remaining cleanup below is reached.
        EffectParameterEditor1.Dispose()

        ' Emptying the change list discards every recorded undo and redo entry.
        ChangesList.Clear()

        If Not NimbusScene Is Nothing Then
            If NimbusScene.Disposed = False Then
                NimbusScene.Dispose()
            End If
            NimbusScene = Nothing
        End If

        If Not OrientationGeometry Is Nothing Then
            If OrientationGeometry.Disposed = False Then
                OrientationGeometry.Dispose()
            End If
            OrientationGeometry = Nothing
        End If

        ' The shared clipboard is cleaned along with the scene, as in
        ' NewSceneToolStripMenuItem_Click.
        MyClipBoard.CleanClipboard()

        Assistant.Dispose()

        If Not LineRec Is Nothing Then
            If LineRec.Disposed = False Then
                LineRec.Dispose()
            End If
            LineRec = Nothing
        End If
        UIMessageBox.Dispose()

        SelectedObjectNameString.Dispose()

        RotationXMesh.Dispose()
        RotationYMesh.Dispose()
        RotationZMesh.Dispose()

        RotationXMesh = Nothing
        RotationYMesh = Nothing
        RotationZMesh = Nothing

        TranslateXMesh.Dispose()
        TranslateYMesh.Dispose()
        TranslateZMesh.Dispose()

        TranslateXMesh = Nothing
        TranslateYMesh = Nothing
        TranslateZMesh = Nothing

        ScaleXMesh.Dispose()
        ScaleYMesh.Dispose()
        ScaleZMesh.Dispose()

        ScaleXMesh = Nothing
        ScaleYMesh = Nothing
        ScaleZMesh = Nothing

        ScaleXYZMesh.Dispose()
        TranslateXYZMesh.Dispose()
        RotationXYZMesh.Dispose()

        TranslateXYZMesh = Nothing
        RotationXYZMesh = Nothing
        ScaleXYZMesh = Nothing


        ' Errors while disposing the viewer are swallowed so that closing can finish. A viewer
        ' that is already in the middle of disposing is skipped.
        Try

            If Not Viewer Is Nothing Then
                If Not Viewer.Disposing Then
                    Viewer.Dispose()

                End If

            End If

        Catch exc As Exception

        End Try


    End Sub


    ''' <summary>
    ''' Publishes this form through Globals and sets the loaded flag. FormClosing later clears
    ''' Globals.MainForm.
    ''' </summary>
    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        Globals.MainForm = Me
        MainFormLoaded_ = True

    End Sub

    ''' <summary>
    ''' Handler attached to each new MyScene in NimbusScene_SceneLoaded's caller,
    ''' NewSceneToolStripMenuItem_Click. A loaded scene that has no line grid gets a default 10,1
    ''' grid built from the settings.
    ''' </summary>
    Private Sub NimbusScene_SceneLoaded(ByVal Sender As Object, ByVal e As EventArgs)

        If NimbusScene.LineGridCount <= 0 Then

            Dim LineGrid As LineGrid = New LineGrid(10, 1)
            LineGrid.Size = My.Settings.LineSize
            LineGrid.GridColor = My.Settings.LineGridColor
            LineGrid.Textured = My.Settings.LineGridStyle
            LineGrid.Create()
            NimbusScene.AddLineGrid(LineGrid)

        End If


        ' MaxAnimationTime becomes the longest total time across animation layers, animations and
        ' camera animations. For example, a layer of 3.0, an animation of 5.5 and a camera
        ' animation of 4.0 give 5.5. A scene with none of these gives 0.
        Dim MaxTime As Double = 0

        For i As Integer = 0 To NimbusScene.AnimationLayerCount - 1

            MaxTime = Math.Max(MaxTime, NimbusScene.AnimationLayer(i).GetTotalAnimationTime)

        Next

        For i As Integer = 0 To NimbusScene.AnimationCount - 1

            MaxTime = Math.Max(MaxTime, NimbusScene.Animation(i).GetTotalAnimationTime)

        Next

        For i As Integer = 0 To NimbusScene.CameraCount - 1


            With NimbusScene.Camera(i)

                ' Cameras without an animation are skipped instead of contributing zero.
                If Not .Animation Is Nothing Then

                    MaxTime = Math.Max(MaxTime, .Animation.GetTotalAnimationTime)

                End If

            End With

        Next

        NimbusScene.MaxAnimationTime = MaxTime

    End Sub

    ''' <summary>
    ''' Keeps the viewer's background colour matched to the environment, but only once the core
    ''' exists.
    ''' </summary>
    Private Sub Enviroment_EnviromentChanged() Handles Enviroment.EnviromentChanged

        If Not UIRender.Core Is Nothing Then
            Viewer.BackColor = Enviroment.BackColor
        End If

    End Sub

    ''' <summary>
    ''' The splash screen is shown before the designer controls are built, on a thread at the lowest
    ''' priority. Initialize runs only after InitializeComponent, so the controls it uses already
    ''' exist.
    ''' </summary>
    Public Sub New()

        MainSplash.ShowSplash(ThreadPriority.Lowest)

        InitializeComponent()
        Initialize()

        ColorPicker.Color = Drawing.Color.Aqua

    End Sub

#End Region

#Region "Functions"


    ''' <summary>
    ''' Entering the container hands focus to the viewer, so keyboard and mouse input reach the
    ''' render control rather than its host.
    ''' </summary>
    Private Sub ViewerContainer_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewerContainer.Enter

        If Not Viewer Is Nothing Then
            Viewer.Select()
        End If

    End Sub

    ''' <summary>
    ''' Focus and Select are both called here. The Enter handler above only calls Select.
    ''' </summary>
    Private Sub ViewerContainer_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewerContainer.GotFocus
        If Not Viewer Is Nothing Then
            Viewer.Focus()
            Viewer.Select()
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Records an undo entry around loading a texture for the selected sprite. If the sprite
    ''' already has a created texture, a Restore change is recorded first, while the old texture is
    ''' still in place. Otherwise, after loading, a Delete change is recorded if a texture now
    ''' exists. Modified is set even if the user cancelled.
    ''' </summary>
    Private Sub LoadTextureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadTextureToolStripMenuItem.Click

        Dim Exists As Boolean

        ' SelectedObject is used as an index into the sprite list, so this handler assumes the
        ' current selection is a sprite.
        If Not NimbusScene.Sprite(NimbusScene.SelectedObject).Texture Is Nothing Then
            If NimbusScene.Sprite(NimbusScene.SelectedObject).Texture.Created Then
                RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, "", -1, "")


                Exists = True
            End If
        End If

        LoadSpriteTexture(NimbusScene.Sprite(NimbusScene.SelectedObject))

        If Not Exists Then
            If Not NimbusScene.Sprite(NimbusScene.SelectedObject).Texture Is Nothing Then
                If NimbusScene.Sprite(NimbusScene.SelectedObject).Texture.Created Then
                    RecordChange(Changes.ChangeType.Texture, Changes.ChangeAction.Delete, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, "", -1, "")
                End If
            End If
        End If

        Modified = True

    End Sub

    ''' <summary>
    ''' Opens a multi-select dialog and appends one texture per non-empty path. Each texture is
    ''' sized to the sprite and uses the sprite's transparent colour. Sprite.Files is extended only
    ''' after Create and AddTexture succeed, so it stays in step with the textures. Files that fail
    ''' are skipped without any message. The function returns True whenever a non-empty list came
    ''' back, even if every file failed.
    ''' </summary>
    Private Function LoadAnimatedSpriteTexture(ByVal Sprite As AnimatedSprite) As Boolean

        Assistant.MultipleTextures = True

        Dim Textures() As String = Assistant.LoadTexture("Load Textures", "")

        If Textures Is Nothing Then Return False
        If Textures.Length = 0 Then Return False

        For i As Integer = 0 To Textures.Length - 1


            If Not Textures(i) = "" Then


                ' CInt rounds the sprite's width and height to whole pixels. For example, 63.5
                ' becomes 64, because VB rounds halves to the even number.
                Dim NewTexture As Nimbus.Texture = Nimbus.Texture.CreateNewTexture(Textures(i),
                                                                                   CInt(Sprite.Width),
                                                                                   CInt(Sprite.Height),
                                                                                   Sprite.TransparentColor.ToArgb,
                                                                                   0,
                                                                                   Pool.Managed,
                                                                                   Format.Unknown,
                                                                                   Filter.Linear,
                                                                                   "Unknamed")


                Try

                    NewTexture.Create()
                    Sprite.AddTexture(NewTexture)
                    Sprite.Files.Add(Textures(i))

                Catch exc As Exception

                End Try

            End If

        Next

        Modified = True

        Return True
    End Function



    ''' <summary>
    ''' Loads a single file. A sprite that is already created is freed before FilePath is replaced
    ''' and Create runs again, so the sprite never holds two textures. A cancelled dialog or an
    ''' empty path returns False and leaves Modified unchanged.
    ''' </summary>
    Private Function LoadSpriteTexture(ByRef sprite As Nimbus.Nimbus2D.Sprite) As Boolean

        Assistant.MultipleTextures = False

        Dim Textures() As String = Assistant.LoadTexture("Load Texture", "")

        If Textures Is Nothing Then Return False
        If Textures.Length = 0 Then Return False

        If Not Textures(0) = "" Then


            If sprite.Created Then

                sprite.Free()
            End If

            sprite.FilePath = Textures(0)
            sprite.Create()

            Modified = True

            Return True

        End If

        Return False

    End Function

    ''' <summary>
    ''' Only returns the chosen path and never creates a texture; the caller is responsible for
    ''' that. An empty string means nothing was chosen, and in that case Modified is not set.
    ''' </summary>
    Private Function LoadParticleTexture() As String
        Assistant.MultipleTextures = False

        Dim Textures() As String = Assistant.LoadTexture("Load Texture", "")

        If Textures Is Nothing Then Return ""
        If Textures.Length = 0 Then Return ""

        If Not Textures(0) = "" Then


            Modified = True

            Return Textures(0)

        End If
        Return ""

    End Function

    ''' <summary>
    ''' Acts only when the selected object is an animated sprite, yet it marks the scene modified in
    ''' every case.
    ''' </summary>
    Private Sub LoadTexturesToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadTexturesToolStripMenuItem.Click

        If NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.AnimatedSprite Then

            LoadAnimatedSpriteTexture(NimbusScene.AnimatedSprite(NimbusScene.SelectedObject))

        End If

        Modified = True
    End Sub

    ''' <summary>
    ''' The editor's render handler is detached while the modal preview runs, so that only the
    ''' preview draws through the shared core. Finally reattaches it even if the preview throws.
    ''' Afterwards the animation time is reset and the selected camera's lens is applied again.
    ''' </summary>
    Private Sub PreviewSceneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviewSceneToolStripMenuItem.Click, PreviewToolStripMenuItem4.Click

        Try
            RemoveHandler UIRender.Core.Render, AddressOf Core_OnRender

            Dim NewPreview As New Preview

            NewPreview.ShowInTaskbar = False
            NewPreview.TopMost = True

            NewPreview.ShowDialog(Me)

            NimbusScene.ResetAnimationTime()

            NimbusScene.Camera(NimbusScene.SelectedCamera).ApplyLensChanges()

        Catch exc As Exception

            UIMessageBox.MessageBox("Unknown exception: ", exc.ToString, MessageType.OverCritical, "", "")

        Finally

            AddHandler UIRender.Core.Render, AddressOf Core_OnRender

        End Try

    End Sub

    ''' <summary>
    ''' Builds a statistics window in code. The text box is disabled so it cannot be edited. The
    ''' form is disposed explicitly because a form shown with ShowDialog is not disposed when it
    ''' closes.
    ''' </summary>
    Private Sub SceneInformationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SceneInformationToolStripMenuItem.Click

        Dim InformationForm As New Form

        Dim RTB As New RichTextBox
        RTB.Enabled = False
        RTB.Visible = True
        RTB.WordWrap = True
        RTB.Text = "Load Time In Seconds during last Load: " & NimbusScene.SceneInformation.LoadTime
        RTB.Text = RTB.Text & vbCrLf & "Number of Animated Sprites: " & NimbusScene.SceneInformation.NumberOfAnimatedSprites
        RTB.Text = RTB.Text & vbCrLf & "Number Of Animations: " & NimbusScene.SceneInformation.NumberOfAnimations
        RTB.Text = RTB.Text & vbCrLf & "Number Of Static Geometries: " & NimbusScene.SceneInformation.NumberOfGeometries
        RTB.Text = RTB.Text & vbCrLf & "Number Of Particle Systems: " & NimbusScene.SceneInformation.NumberOfParticleSystems
        RTB.Text = RTB.Text & vbCrLf & "Number Of Sprites: " & NimbusScene.SceneInformation.NumberOfSprites
        RTB.Text = RTB.Text & vbCrLf & "Number Of Textures: " & NimbusScene.SceneInformation.NumberOfTextures
        RTB.Text = RTB.Text & vbCrLf & "Size in Bytes: " & NimbusScene.SceneInformation.Size

        InformationForm.Controls.Add(RTB)
        InformationForm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
        RTB.Dock = DockStyle.Fill
        InformationForm.Text = "Scene Statistics"
        InformationForm.ShowDialog(Me)
        InformationForm.Dispose()

    End Sub

    ''' <summary>
    ''' Created1 stays False while the scene is replaced. Choosing Discard skips straight to the
    ''' rebuild. A successful save clears Modified, which lets the rebuild go ahead.
    ''' </summary>
    Private Sub NewSceneToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewSceneToolStripMenuItem.Click, ToolStripButton2.Click

        Created1 = False

        If Modified Then

            Dim Result As Windows.Forms.DialogResult = UIMessageBox.MessageBox("Scene Modified.", "The Scene has been modified. Would you like to save this changes?", MessageType.Information, "Save...", "Discard...")

            If Result = Windows.Forms.DialogResult.OK Then

                ' The scene stays disabled through the save. If the save is cancelled or fails it is
                ' enabled again and kept; otherwise it is enabled only at the end of the rebuild.
                NimbusScene.Enabled = False

                Dim SFD As New SaveFileDialog
                SFD.Filter = "Nimbus Scene (*.ns)|*.ns"
                SFD.FilterIndex = 0
                SFD.InitialDirectory = IIf(My.Settings.LastSceneFilePath <> "", My.Settings.LastSceneFilePath, My.Computer.FileSystem.SpecialDirectories.MyDocuments)
                SFD.RestoreDirectory = True

                Dim DResult As DialogResult = SFD.ShowDialog

                If DResult = Windows.Forms.DialogResult.OK Then

                    Try

                        NimbusScene.CompressTextures = My.Settings.SaveCompressed
                        My.Settings.LastSceneFilePath = System.IO.Path.GetDirectoryName(SFD.FileName) & "\"
                        My.Settings.Save()

                        NimbusScene.CompressTextures = My.Settings.SaveCompressed
                        NimbusScene.SaveScene(SFD.FileName)
                        Modified = False


                    Catch exc As Exception

                        UIMessageBox.MessageBox("Open File Method Exception: ", exc.ToString, MessageType.OverCritical, "", "")

                    End Try
                End If

                ' A cancelled dialog or a failed save keeps the current scene.
                If Modified Then
                    NimbusScene.Enabled = True
                    Created1 = True
                    Exit Sub
                End If

            End If

        End If

        Try

            ' Tears down the old scene. It leaves edit mode, disposes the scene, disables Undo and
            ' Redo, clears the history and the clipboard, and finally detaches the handlers from
            ' the old instance. Any error is shown, but a new scene is still built afterwards.
            ExitEditMode(EditingMode.None)

            NimbusScene.Dispose()

            UndoToolStripMenuItem.Enabled = False
            RedoToolStripMenuItem.Enabled = False

            ChangesList.Clear()

            MyClipBoard.CleanClipboard()

            RemoveHandler NimbusScene.SceneAnimationTimeChanged, AddressOf NimbussceneMaxTimeChanged
            RemoveHandler NimbusScene.SceneLoaded, AddressOf NimbusScene_SceneLoaded

        Catch exc As Exception

            UIMessageBox.MessageBox("Unknown exception: ", exc.ToString, MessageType.OverCritical, "", "")

        End Try

        NimbusScene = Nothing

        ' The new scene shares the existing core, so the device is not recreated. The handlers are
        ' attached again because they were removed from the old instance.
        NimbusScene = New MyScene(UIRender.Core)
        AddHandler NimbusScene.SceneAnimationTimeChanged, AddressOf NimbussceneMaxTimeChanged
        AddHandler NimbusScene.SceneLoaded, AddressOf NimbusScene_SceneLoaded


        AnimationController.ClearNodes()
        ' The animation controller is reset to whatever maximum time and tick rate a fresh MyScene
        ' starts with.
        AnimationController.SetScene(NimbusScene.MaxAnimationTime, NimbusScene.TicksPerSecond)
        ' Looping is on while key editing (AllowKeys) is off, as after opening a scene.
        NimbusScene.LoopAnimations = Not AllowKeys.Checked

        ' Kept disabled while it is being populated. It is enabled only at the end, together with
        ' Created1.
        NimbusScene.Enabled = False

        'clean tree
        SelectedObjectTree.Nodes.Item("Geometries").Nodes.Clear()
        ' Tree categories are looked up by key. Item returns Nothing for a missing key, so each
        ' key here must exist in the designer tree, or the call to Nodes throws.
        SelectedObjectTree.Nodes.Item("Cameras").Nodes.Clear()
        SelectedObjectTree.Nodes.Item("Lights").Nodes.Clear()
        SelectedObjectTree.Nodes.Item("TwoDimensions").Nodes.Item(0).Nodes.Clear()
        SelectedObjectTree.Nodes.Item("TwoDimensions").Nodes.Item(1).Nodes.Clear()
        SelectedObjectTree.Nodes.Item("Effects").Nodes.Item("Particle Effects").Nodes.Clear()
        SelectedObjectTree.Nodes.Item("Effects").Nodes.Item("Fogs").Nodes.Clear()
        SelectedObjectTree.Nodes.Item("Effects").Nodes.Item("Sky Dome Collection").Nodes.Clear()
        SelectedObjectTree.Nodes.Item("Effects").Nodes.Item("HLSL").Nodes.Clear()
        SelectedObjectTree.Nodes.Item("Landscapes").Nodes.Clear()
        SelectedObjectTree.Nodes.Item("Billboards").Nodes.Clear()
        SelectedObjectTree.Nodes.Item("Bones").Nodes.Clear()

        Dim LineGrid As New LineGrid(10, 1)
        LineGrid.Size = My.Settings.LineSize
        LineGrid.GridColor = My.Settings.LineGridColor
        LineGrid.Create()
        LineGrid.Textured = My.Settings.LineGridStyle

        'add the grid to the scene
        NimbusScene.AddLineGrid(LineGrid)

        'add default camera
        Dim NewCamera As New Nimbus.TrackBallCamera

        ' Division with / gives a Double. A viewer of 800 by 600 gives 1.333, and a height of 0
        ' gives Infinity rather than an exception.
        NewCamera.AspectRatio = Viewer.Width / Viewer.Height
        ' A field of view of pi/4 is 45 degrees, with depth running from 1 to 5000 units.
        NewCamera.FieldOfView = Math.PI / 4
        NewCamera.NearView = 1
        NewCamera.FarView = 5000
        NewCamera.ApplyLensChanges()

        NewCamera.TrackBallRadius = 10
        NewCamera.Rotate(4.70767F, 0.1)
        NewCamera.Update()

        Dim NewCamera2 As New Nimbus.FirstPersonCamera

        NewCamera2.AspectRatio = Viewer.Width / Viewer.Height
        NewCamera2.FieldOfView = Math.PI / 4
        NewCamera2.NearView = 1
        NewCamera2.FarView = 5000
        NewCamera2.Move(0, -20, 2)
        ' The trackball camera is added first, so it is camera 0, which the next statement
        ' selects.
        NimbusScene.AddCamera(NewCamera, SelectedObjectTree)
        NimbusScene.AddCamera(NewCamera2, SelectedObjectTree)

        NimbusScene.SelectedCamera = 0

        ' Default point light. With Direct3D attenuation 1/(a0 + a1*d + a2*d^2), a point 5 units
        ' away gets 1/(0.1 + 1.0), about 0.91. At distance 0 it gets 10. Range 100 limits how far
        ' the light reaches.
        Dim NewLight As New Nimbus.Light
        NewLight.LightType = Microsoft.DirectX.Direct3D.LightType.Point

        NewLight.Position = New Nimbus.Vector3(0, 10, 5)
        NewLight.DiffuseColor = Drawing.Color.White
        NewLight.SpecularColor = Drawing.Color.White
        NewLight.Range = 100
        NewLight.Attenuation0 = 0.1F
        NewLight.Attenuation1 = 0.2F
        NewLight.Attenuation2 = 0.0F
        NewLight.Enabled = True

        ' The visible representation of the light is built before the light is added to the scene
        ' and tree.
        NewLight.CreateLightRepresentation()

        NimbusScene.AddLight(NewLight, SelectedObjectTree, UIRender.Core)

        ' Standard alpha blending: result = source*alpha + destination*(1-alpha). For example, an
        ' alpha of 0.25 keeps 25% of the new colour and 75% of what is behind it.
        Dim NewRenderState As New Nimbus.RenderState

        With NewRenderState

            .AlphaBlendEnable = True
            .DiffuseMaterialSource = ColorSource.Material
            .SourceBlend = Blend.SourceAlpha
            .DestinationBlend = Blend.InvSourceAlpha
            .SpecularEnable = True
            ' The cull mode is set on the core, not on this render state. The menu item that
            ' matches the mode from the settings is then checked.
            UIRender.Core.CullMode = My.Settings.Cull
            .SlopeScaleDepthBias = 1
            .DepthBias = 0

            If UIRender.Core.CullMode = Cull.Clockwise Then

                Me.CullFrontFacesToolStripMenuItem.Checked = True

            ElseIf UIRender.Core.CullMode = Cull.Counterclockwise Then

                Me.CullBackFacesToolStripMenuItem.Checked = True

            Else

                Me.DissableToolStripMenuItem.Checked = True

            End If


        End With

        NimbusScene.GlobalRenderState = NewRenderState

        Me.Enviroment.nimbusscene = NimbusScene

        SelectedObjectTree.ContextMenuStrip = AllGeometryMenuStrip

        ' Only the four listed shading modes check a menu item; any other value from the settings
        ' leaves none checked.
        UIRender.Core.ShadingMode = My.Settings.ShadingMode

        Select Case UIRender.Core.ShadingMode

            Case ShadingMode.Flat
                FlatSolidShadingToolStripMenuItem.Checked = True

            Case ShadingMode.Gouraud
                GouraudSolidStripMenuItem.Checked = True

            Case ShadingMode.Wireframe
                GouraudWireFrameToolStripMenuItem.Checked = True

            Case ShadingMode.Points
                PointsToolStripMenuItem.Checked = True

        End Select

        ' The scene takes Disable All Materials from the settings.
        DisableAllMaterialsToolStripMenuItem.Checked = My.Settings.DisableAllMaterials
        ' Real-time material drawing is the inverse of the Disable All Materials setting.
        NimbusScene.DrawRealTime = Not My.Settings.DisableAllMaterials

        ' The new scene is marked created and enabled only after everything above is in place.
        ' CorePaint then draws it.
        Created1 = True

        NimbusScene.Enabled = True

        CorePaint()

    End Sub











#Region "Toolbar"


    Dim TransformType As CartesianCoordinateAxis = CartesianCoordinateAxis.X

#Region "Translations"

    ''' <summary>
    ''' Translate, Rotate and Scale act as one exclusive group. Checking one unchecks the others and
    ''' Rotate Around, and sets MouseOperation. Unchecking falls back to None. The repaint updates
    ''' what the viewer shows.
    ''' </summary>
    Private Sub TranslateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TranslateButton.Click
        If Me.TranslateButton.Checked Then
            SelectionButton.Checked = False
            RotateButton.Checked = False
            ScaleButton.Checked = False
            RotateAroundToolStripMenuItem.Checked = False
            Me.MouseOperation = MouseOperation.Translate
        Else
            Me.MouseOperation = MouseOperation.None
        End If

        CorePaint()

    End Sub

#End Region

#Region "Rotations"

    ''' <summary>
    ''' Same exclusive-group rule as TranslateButton_Click, but for rotation.
    ''' </summary>
    Private Sub RotateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RotateButton.Click
        If Me.RotateButton.Checked Then
            SelectionButton.Checked = False
            TranslateButton.Checked = False
            ScaleButton.Checked = False
            RotateAroundToolStripMenuItem.Checked = False
            Me.MouseOperation = MouseOperation.Rotate
        Else
            Me.MouseOperation = MouseOperation.None
        End If

        CorePaint()
    End Sub

#End Region

#Region "Scale"

    ''' <summary>
    ''' Same exclusive-group rule as TranslateButton_Click, but for scaling.
    ''' </summary>
    Private Sub ScaleButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScaleButton.Click
        If Me.ScaleButton.Checked Then
            SelectionButton.Checked = False
            TranslateButton.Checked = False
            RotateButton.Checked = False
            RotateAroundToolStripMenuItem.Checked = False
            Me.MouseOperation = MouseOperation.Scale
        Else
            Me.MouseOperation = MouseOperation.None
        End If



        CorePaint()

    End Sub

#End Region


#End Region

    ''' <summary>
    ''' Renders with the given elapsed time E, whereas Core_OnRender always passes 0.
    ''' </summary>
    Private Sub ScreenShotRender(ByVal E As Double)

        NimbusScene.Render(E)

    End Sub




End Class
