' Handles the main form's scene file commands and several editing menu commands. These cover
' opening, saving, and exiting with a save prompt when the scene is marked Modified, importing BVH
' animations and HLSL effects, and building a spot texture through a small code-built dialog.
' Opening a scene first offers to save, then asks for a file, resets every selection and releases
' the vertex-weight editing meshes before NimbusScene.LoadScene fills the scene. Long operations
' are wrapped in Assistant.StartWorker and StopWorker while the form is disabled. The Modified
' flag, the undo list and the last-used folders kept in My.MySettings are shared by all these
' handlers.
Imports System.Xml.XPath
Imports System.IO
Imports System.Threading
Imports Nimbus

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a small picker form in code and shows it modally. Only when it returns OK does it ask
    ''' for the two colours, size the generator and produce a texture. On Cancel it returns Nothing.
    ''' The result of each ColorDialog.ShowDialog is not checked, so closing one with Cancel keeps
    ''' the Color the dialog already held.
    ''' </summary>
    Private Function GenerateSpotTexture() As Texture
        Dim Generator As New TextureGenerator
        Dim Picker As New Form
        Dim okButton As Button = New Button()
        Dim cancelButton As Button = New Button()
        Dim TextureSize As New Label()
        Dim TextureSizeBox As New NumericUpDown

        Dim ColorPicker As New ColorDialog

        Picker.TopMost = True

        TextureSize.Left = 2
        TextureSize.Top = 2
        TextureSize.Text = "Texture Size:"

        TextureSizeBox.Left = TextureSize.Left + TextureSize.Width + 1
        TextureSizeBox.Top = TextureSize.Top
        ' This value sets both the width and the height of the generated
        ' texture. It ranges from 2 to 512, starts at 64 and moves in steps of 32.
        TextureSizeBox.Minimum = 2
        TextureSizeBox.DecimalPlaces = 0
        TextureSizeBox.Maximum = 512
        TextureSizeBox.Increment = 32
        TextureSizeBox.Value = 64

        ' Both buttons share one handler, which tells them apart only by their Text. The
        ' "Generate" caption set below must stay equal to the string tested in HandelGenerator.
        AddHandler okButton.Click, AddressOf HandelGenerator
        AddHandler cancelButton.Click, AddressOf HandelGenerator

        Picker.Text = "Spot Texture: Turbulence Generator"
        Picker.Width = 300
        Picker.AutoScaleMode = AutoScaleMode.None
        Picker.AutoSize = False

        cancelButton.Width = 70

        okButton.Text = "Generate"
        ' The buttons sit 2 pixels above the bottom of the client area. That area is measured
        ' before the form is shown, with the fixed width of 300 and the default height.
        okButton.Top = Picker.ClientRectangle.Height - okButton.Height - 2
        okButton.Width = 70
        ' The OK button is placed one Cancel-button width (70) left of the horizontal centre, and
        ' Cancel follows 2 pixels after OK. For example, with a client width of 284, OK starts at
        ' 142 - 70 = 72 and Cancel at 72 + 70 + 2 = 144.
        okButton.Left = Picker.ClientRectangle.Width / 2 - cancelButton.Width
        cancelButton.Top = Picker.ClientRectangle.Height - cancelButton.Height - 2
        cancelButton.Left = okButton.Left + okButton.Width + 2
        cancelButton.Text = "Cancel"

        Picker.Controls.Add(TextureSize)
        Picker.Controls.Add(TextureSizeBox)
        Picker.Controls.Add(okButton)
        Picker.Controls.Add(cancelButton)

        Dim FinalTexture As Texture = Nothing

        ' Blocks until HandelGenerator sets the form's DialogResult. Closing the form from its
        ' title bar also returns Cancel.
        Dim result As DialogResult = Picker.ShowDialog()

        If result = Windows.Forms.DialogResult.OK Then
            UIMessageBox.MessageBox("First Lerp Color Operand.", "Please select a color for the spot texture outer color.", MessageType.Information, "Ok", "")

            ColorPicker.AllowFullOpen = True
            ColorPicker.AnyColor = True
            ColorPicker.SolidColorOnly = False
            ColorPicker.ShowDialog()

            ' Color1 is the outer colour and Color2 the centre colour. This matches
            ' GradientDirection.CenterToOuter, passed to GenerateTexture below.
            Generator.Color1 = ColorPicker.Color

            UIMessageBox.MessageBox("Second Lerp Color Operand.", "Please select a color for the spot texture center color.", MessageType.Information, "Ok", "")
            ColorPicker.ShowDialog()

            Generator.Color2 = ColorPicker.Color

            Generator.GenerateColoredNoise = True

            Assistant.StartWorker("Generating Spot Texture", ThreadPriority.Lowest)

            ' The NumericUpDown value is a Decimal with no decimal places, so CInt gives the side
            ' length used for both width and height.
            Generator.Height = CInt(TextureSizeBox.Value)
            Generator.Width = CInt(TextureSizeBox.Value)

            FinalTexture = Generator.GenerateTexture(TextureGeneratorAttributes.EncludeSinAndPerlin, GradientDirection.CenterToOuter)

            Assistant.StopWorker()
        End If

        ' Runs on both the OK and Cancel paths. Disposing the form also disposes the label, the
        ' numeric box and the two buttons added to it.
        Picker.Dispose()

        Return FinalTexture
    End Function

    ''' <summary>
    ''' Click handler for both picker buttons. It casts the sender to Button and the button's Parent
    ''' to Form. The caption "Generate" maps to OK and any other caption to Cancel. A sender that is
    ''' not a Button, or a parent that is not a Form, raises InvalidCastException, which is caught
    ''' and ignored so the dialog stays open.
    ''' </summary>
    Private Sub HandelGenerator(ByVal sender As Object, ByVal e As EventArgs)
        If sender Is Nothing Then
            Return
        End If
        Try
            Dim Buttom As Button = CType(sender, Button)
            If Not Buttom.Parent Is Nothing Then
                Dim PickerForm As Form = CType(Buttom.Parent, Form)
                If Buttom.Text = "Generate" Then
                    PickerForm.DialogResult = DialogResult.OK
                    PickerForm.Close()
                Else
                    PickerForm.DialogResult = DialogResult.Cancel
                    PickerForm.Close()
                End If
            End If
        Catch ex As InvalidCastException
        End Try
    End Sub

#Region " Edit Geometry Methods "

    ''' <summary>
    ''' Turns a screen point into a world position. It unprojects the point at depth 0 and at depth
    ''' 1 through the selected camera's lens and view matrices, with an identity world matrix,
    ''' giving a line from near to far. It then returns where that line meets a Plane built from a
    ''' zero vector and the camera's Up vector. NimbusScene.SelectedCamera must be a valid camera
    ''' index.
    ''' </summary>
    Private Shared Function SetObjectPosition(ByVal X As Integer, ByVal Y As Integer) As Vector3
        Dim ProjectedVector As New Vector3(CSng(X), CSng(Y), 0)
        Dim NearV As Vector3 = Vector3.Unproject(ProjectedVector, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraLens, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView, Matrix.Identity)
        ProjectedVector = New Vector3(CSng(X), CSng(Y), 1)
        Dim FarV As Vector3 = Vector3.Unproject(ProjectedVector, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraLens, NimbusScene.Camera(NimbusScene.SelectedCamera).CameraView, Matrix.Identity)
        Dim PickPerspetive As New Plane(New Vector3, NimbusScene.Camera(NimbusScene.SelectedCamera).Up)
        Return PickPerspetive.IntersectLine(NearV, FarV)
    End Function

    Private Sub RemoveAnimatedSpriteToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveAnimatedSpriteToolStripMenuItem.Click
        'Remove Sprite
        DeleteSelectedObject()
    End Sub

    Private Sub ScaleGeometryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScaleAndCenterGeometryToolStripMenuItem.Click
        ' SelectedObject is -1 when nothing is selected. Setting Modified makes Exit and Open
        ' offer to save, and CorePaint redraws the changed geometry.
        If NimbusScene.SelectedObject > -1 Then
            NimbusScene.Geometry(NimbusScene.SelectedObject).ScaleToUnit()
            Modified = True
            CorePaint()
        End If
    End Sub

    Private Sub CenterGeometryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CenterGeometryToolStripMenuItem.Click
        If NimbusScene.SelectedObject > -1 Then
            NimbusScene.Geometry(NimbusScene.SelectedObject).CenterGeoemtry()
            Modified = True
            CorePaint()
        End If
    End Sub

    ''' <summary>
    ''' Imports one or more BVH files as animations. Every clip is retimed to the scene's tick rate,
    ''' and the scene's maximum animation time is stretched to fit the longest clip.
    ''' </summary>
    Private Sub LoadBVHFileFormatToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ImportBVHFileToolStripMenuItem.Click
        Dim buttom As New OpenFileDialog
        buttom.AddExtension = True
        buttom.CheckFileExists = True
        buttom.CheckPathExists = True
        buttom.Filter = "Biovision File Format (*.bvh)|*.bvh"
        buttom.FilterIndex = 0
        buttom.Multiselect = True
        buttom.InitialDirectory = My.MySettings.Default.LastImportFilePath
        buttom.RestoreDirectory = True
        Dim res As DialogResult = buttom.ShowDialog()
        If res = Windows.Forms.DialogResult.OK AndAlso buttom.FileNames.Length > 0 Then
            ' The remembered folder comes from the first selected file and is stored with a
            ' trailing backslash. It is saved before any file is parsed.
            My.MySettings.Default.LastImportFilePath = Path.GetDirectoryName(buttom.FileNames(0)) + "\"
            My.MySettings.Default.Save()
            Dim I As Integer
            For I = 0 To buttom.FileNames.Length - 1
                ' Each file has its own Try, so a file that throws while loading is skipped
                ' without a message and the remaining files still load.
                Try
                    Dim animation As New AnimationEditor
                    animation.FromBVHFile(buttom.FileNames(I))
                    animation.Name = Path.GetFileNameWithoutExtension(buttom.FileNames(I))
                    animation.JointSize = CSng(My.MySettings.Default.JointSize)
                    If animation.TicksPerSecond <> NimbusScene.TicksPerSecond Then
                        animation.TicksPerSecond = NimbusScene.TicksPerSecond
                    End If
                    ' MaxAnimationTime only grows here. Importing a short clip never shortens the
                    ' scene's timeline.
                    If animation.GetTotalAnimationTime > NimbusScene.MaxAnimationTime Then
                        NimbusScene.MaxAnimationTime = animation.GetTotalAnimationTime
                    End If
                    NimbusScene.AddAnimation(animation, SelectedObjectTree)
                Catch ex As Exception
                End Try
            Next
            ' The animation controller is updated once, after the loop, so it sees the largest
            ' time reached across all imported clips.
            AnimationController.SetScene(NimbusScene.MaxAnimationTime, NimbusScene.TicksPerSecond)
        End If
    End Sub

    ''' <summary>
    ''' Compiles each selected effect file and adds it to the scene, showing compiler errors or
    ''' warnings per file. The worker indicator is started and stopped once for every file.
    ''' </summary>
    Private Sub LoadEffectFromFileToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadEffectFromFileToolStripMenuItem.Click, LoadHLSLEffectFileToolStripMenuItem.Click
        Dim buttom As New OpenFileDialog
        buttom.AddExtension = True
        buttom.CheckFileExists = True
        buttom.CheckPathExists = True
        buttom.Filter = "HLSL Effect (*.fx)|*.fx|All Files (*.*)|*.*"
        buttom.FilterIndex = 0
        buttom.Multiselect = True
        buttom.InitialDirectory = My.MySettings.Default.LastEffectFilePath
        buttom.RestoreDirectory = True
        Dim res As DialogResult = buttom.ShowDialog()
        If res = Windows.Forms.DialogResult.OK Then
            Dim I As Integer
            For I = 0 To buttom.FileNames.Length - 1
                Dim NewEffect As New Effect(buttom.FileNames(I))
                Try
                    Assistant.StartWorker("Loading Effect: " + Path.GetFileNameWithoutExtension(buttom.FileNames(I)), ThreadPriority.Lowest)
                    NewEffect.Create()
                    NimbusScene.AddEffect(NewEffect, SelectedObjectTree)
                    ' EffectCount - 1 is the index of the effect just added by AddEffect. This is
                    ' recorded so the import can be undone.
                    RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, NimbusScene.EffectCount - 1, NimbusScene.ObjectType.Effect, -1, "", -1, "Import Effect")
                Catch ex As NimbusEffectException
                    UIMessageBox.MessageBox("FX Compiler Error", "Effect: " + Path.GetFileName(buttom.FileNames(I)) + vbNewLine + ex.Message, MessageType.Critical, "", "")
                Catch ex As NimbusEffectWarningException
                    NimbusScene.AddEffect(NewEffect, SelectedObjectTree)
                    UIMessageBox.MessageBox("Warnings", "Effect: " + Path.GetFileName(buttom.FileNames(I)) + vbNewLine + ex.Message, MessageType.Information, "", "")
                Finally
                    Assistant.StopWorker()
                End Try
            Next
            ' For a multi-file selection, FileName is the first selected file, so its folder
            ' becomes the next starting directory.
            My.MySettings.Default.LastEffectFilePath = Path.GetDirectoryName(buttom.FileName) + "\"
            My.MySettings.Default.Save()
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Closes the main form, first offering to save a modified scene under a new file name.
    ''' </summary>
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        If Modified = True Then
            ' The first button ("Save...") is treated as OK. Any other answer skips saving and
            ' goes straight to closing.
            Dim res As DialogResult = UIMessageBox.MessageBox("Scene Modified.", "The Scene has been modified. Would you like to save this changes?", MessageType.Information, "Save...", "Discard...")
            If res = Windows.Forms.DialogResult.OK Then
                Dim buttom As New SaveFileDialog
                buttom.Filter = "Nimbus Scene (*.ns)|*.ns"
                buttom.FilterIndex = 0
                ' Falls back to My Documents when no scene folder has been stored yet. This folder
                ' is stored without the trailing backslash that the open and save handlers append.
                buttom.InitialDirectory = IIf(My.MySettings.Default.LastSceneFilePath <> "", My.MySettings.Default.LastSceneFilePath, My.Computer.FileSystem.SpecialDirectories.MyDocuments)
                buttom.RestoreDirectory = True
                Dim result As DialogResult = buttom.ShowDialog()
                If result = Windows.Forms.DialogResult.OK Then
                    Try
                        My.MySettings.Default.LastSceneFilePath = Path.GetDirectoryName(buttom.FileName)
                        My.MySettings.Default.Save()
                        NimbusScene.SaveScene(buttom.FileName)
                    Catch ex As Exception
                        ' A failed save is reported, but the method still goes on to close the
                        ' form.
                        UIMessageBox.MessageBox("Open File Method Exception: ", ex.ToString, MessageType.OverCritical, "", "")
                    End Try
                End If
            End If
        End If
        ' Modified is cleared on every path, including a declined, cancelled or failed save,
        ' before the form is closed.
        Modified = False
        Me.Close()
    End Sub

    ''' <summary>
    ''' Loads a scene file, first offering to save unsaved changes. It then resets all editor state
    ''' tied to the previous scene and makes sure at least one usable camera exists.
    ''' </summary>
    Private Sub OpenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click, OpenStripButton4.Click, LoadSceneToolStripMenuItem.Click
        Dim Exception As Boolean = False
        Dim ExceptionText As String = ""
        'Close any edit in progress... 
        ExitEditMode(EditingMode.None)
        ' The form stays disabled until one of the early returns below or the final Finally block
        ' re-enables it.
        Me.Enabled = False

        If Modified = True Then
            NimbusScene.Enabled = False
            Dim res As DialogResult = UIMessageBox.MessageBox("Scene Modified.", "The Scene has been modified. Would you like to save this changes?", MessageType.Information, "Save...", "Discard...")
            If res = Windows.Forms.DialogResult.OK Then
                Dim buttom As New SaveFileDialog
                buttom.Filter = "Nimbus Scene (*.ns)|*.ns"
                buttom.FilterIndex = 0
                buttom.InitialDirectory = IIf(My.MySettings.Default.LastSceneFilePath <> "", My.MySettings.Default.LastSceneFilePath, My.Computer.FileSystem.SpecialDirectories.MyDocuments)
                buttom.RestoreDirectory = True
                Dim result As DialogResult = buttom.ShowDialog()
                If result = Windows.Forms.DialogResult.OK Then
                    Try
                        ' Unlike the Save command, this save does not clear Modified. The flag is
                        ' cleared anyway before the new scene loads.
                        Assistant.StartWorker("Saving Scene...", ThreadPriority.Lowest)
                        NimbusScene.CompressTextures = My.MySettings.Default.SaveCompressed
                        My.MySettings.Default.LastSceneFilePath = Path.GetDirectoryName(buttom.FileName) + "\"
                        My.MySettings.Default.Save()
                        NimbusScene.SaveScene(buttom.FileName)
                    Catch ex As Exception
                        ' The error is only captured here. It is shown in Finally, after
                        ' StopWorker has run.
                        Exception = True
                        ExceptionText = ex.ToString
                    Finally
                        Assistant.StopWorker()
                        If Exception Then
                            UIMessageBox.MessageBox("Open File Method Exception: ", ExceptionText, MessageType.OverCritical, "", "")
                            ' Resetting the flag lets the same variable report failures of the
                            ' load step below.
                            Exception = False
                        End If
                    End Try
                End If
            End If
        End If

        ' Both a Nothing and an empty result mean no file was chosen. The current scene is left as
        ' it is, even if it was just saved, and the enabled states are restored.
        Dim FileName As String = Assistant.OpenScene("Load Scene")
        If FileName Is Nothing Then
            NimbusScene.Enabled = True
            Me.Enabled = True
            Return
        ElseIf FileName = "" Then
            Me.Enabled = True
            NimbusScene.Enabled = True
            Return
        End If

        Assistant.StartWorker("Loading Scene...", ThreadPriority.Lowest)

        Modified = False

        ' Clears every selection and edit buffer so that nothing keeps indices or vertices from
        ' the scene being replaced.
        NimbusScene.SelectedObject = -1
        NimbusScene.SelectedObjectType = NimbusScene.ObjectType.None
        SelectedMaterialIndex = -1
        SelectedContainer = -1
        SelectedBoneName = ""

        SelectedObjectProperty.SelectedObject = Nothing
        EditVertices.Clear()
        SelectedFacesIndex.Clear()
        SelectedVertices.Clear()

        ' Releases the vertex-weight editing data of the old scene. Each mesh, skin info and skin
        ' backup is disposed only if it is not already disposed, then set to Nothing. Finally the
        ' whole array is dropped.
        If Not VertexWeightModifyMeches Is Nothing Then
            For I As Integer = 0 To VertexWeightModifyMeches.Length - 1
                VertexWeightModifyMeches(I).Matrices = Nothing
                If Not VertexWeightModifyMeches(I).MeshPointRep Is Nothing Then
                    If Not VertexWeightModifyMeches(I).MeshPointRep.Disposed Then
                        VertexWeightModifyMeches(I).MeshPointRep.Dispose()
                    End If
                    VertexWeightModifyMeches(I).MeshPointRep = Nothing
                End If
                If Not VertexWeightModifyMeches(I).MeshRep Is Nothing Then
                    If Not VertexWeightModifyMeches(I).MeshRep.Disposed Then
                        VertexWeightModifyMeches(I).MeshRep.Dispose()
                    End If
                    VertexWeightModifyMeches(I).MeshRep = Nothing
                End If
                If Not VertexWeightModifyMeches(I).Original Is Nothing Then
                    If Not VertexWeightModifyMeches(I).Original.Disposed Then
                        VertexWeightModifyMeches(I).Original.Dispose()
                    End If
                    VertexWeightModifyMeches(I).Original = Nothing
                End If
                If Not VertexWeightModifyMeches(I).SkinInfo Is Nothing Then
                    If Not VertexWeightModifyMeches(I).SkinInfo.Disposed Then
                        VertexWeightModifyMeches(I).SkinInfo.Dispose()
                    End If
                    VertexWeightModifyMeches(I).SkinInfo = Nothing
                End If
                If Not VertexWeightModifyMeches(I).SkinInfoBackUp Is Nothing Then
                    ' Every backup entry is disposed before the list itself is cleared.
                    For B As Integer = 0 To VertexWeightModifyMeches(I).SkinInfoBackUp.Count - 1
                        If Not VertexWeightModifyMeches(I).SkinInfoBackUp(B) Is Nothing Then
                            If Not VertexWeightModifyMeches(I).SkinInfoBackUp(B).Disposed Then
                                VertexWeightModifyMeches(I).SkinInfoBackUp(B).Dispose()
                            End If
                            VertexWeightModifyMeches(I).SkinInfoBackUp(B) = Nothing
                        End If
                    Next
                    VertexWeightModifyMeches(I).SkinInfoBackUp.Clear()
                End If

                If Not VertexWeightModifyMeches(I).Vertices Is Nothing Then
                    For V As Integer = 0 To VertexWeightModifyMeches(I).Vertices.Length - 1
                        If Not VertexWeightModifyMeches(I).Vertices(V).AdjacentVertices Is Nothing Then
                            VertexWeightModifyMeches(I).Vertices(V).AdjacentVertices.Clear()
                        End If
                        VertexWeightModifyMeches(I).Vertices(V).VertexBonesIndex = Nothing
                        VertexWeightModifyMeches(I).Vertices(V).VertexBonesNames = Nothing
                    Next
                    VertexWeightModifyMeches(I).Vertices = Nothing
                End If
                VertexWeightModifyMeches(I) = Nothing
            Next
            VertexWeightModifyMeches = Nothing
        End If

        Try
            My.MySettings.Default.LastSceneFilePath = Path.GetDirectoryName(FileName) + "\"
            My.MySettings.Default.Save()

            ExitEditMode(EditingMode.None)

            ' The undo history refers to the old scene, so it is emptied and Undo/Redo are
            ' disabled before loading.
            ChangesList.Clear()

            UndoToolStripMenuItem.Enabled = False
            RedoToolStripMenuItem.Enabled = False

            NimbusScene.LoadScene(FileName, SelectedObjectTree)

            ' A loaded scene with no selected camera falls back to the first camera, index 0.
            If NimbusScene.SelectedCamera < 0 Then
                NimbusScene.SelectedCamera = 0
            End If

            ' With no camera in the file, a default track-ball camera is created. It is sized to
            ' the viewer's aspect ratio with a π/4 field of view. Update and ApplyLensChanges run
            ' after it is added to the scene.
            If NimbusScene.CameraCount = 0 Then
                'There was no camera file in the Scene...
                Dim DefaultTrackBall As New TrackBallCamera()
                DefaultTrackBall.Enabled = True
                DefaultTrackBall.AspectRatio = CSng(Viewer.Width / Viewer.Height)
                DefaultTrackBall.FieldOfView = CSng(Math.PI / 4)
                DefaultTrackBall.NearView = 1
                DefaultTrackBall.FarView = 5000
                DefaultTrackBall.TrackBallRadius = 5

                NimbusScene.AddCamera(DefaultTrackBall, SelectedObjectTree)
                DefaultTrackBall.Update()
                DefaultTrackBall.ApplyLensChanges()
            End If

            ' Every camera, whether loaded or created, gets the viewer's current aspect ratio and
            ' a π/4 field of view, replacing the lens values stored in the file. ApplyLensChanges
            ' makes the new values take effect.
            If NimbusScene.CameraCount > 0 Then
                For I As Integer = 0 To NimbusScene.CameraCount - 1
                    NimbusScene.Camera(I).Enabled = True
                    'Just to be safe...
                    NimbusScene.Camera(I).AspectRatio = CSng(Viewer.Width / Viewer.Height)
                    NimbusScene.Camera(I).FieldOfView = CSng(Math.PI / 4)
                    NimbusScene.Camera(I).ApplyLensChanges()
                Next
            End If

            ' Needs SelectedCamera below CameraCount. The steps above only guarantee that it is
            ' not negative and that at least one camera exists.
            NimbusScene.Camera(NimbusScene.SelectedCamera).ApplyLensChanges()

            AnimationController.ClearNodes()
            ExitEditMode(EditingMode.SelectObject)
        Catch ex As Exception
            Exception = True
            ExceptionText = ex.ToString
        Finally
            ' The Finally block runs after both success and failure. It always stops the worker,
            ' re-enables the form and hands the loaded timing to the animation controller.
            If Exception Then
                UIMessageBox.MessageBox("Open File Method Exception: ", ExceptionText, MessageType.OverCritical, "", "")
            End If
            Assistant.StopWorker()
            Me.Enabled = True
            AnimationController.SetScene(NimbusScene.MaxAnimationTime, NimbusScene.TicksPerSecond)
            ' Animations loop only while the AllowKeys option is unchecked.
            NimbusScene.LoopAnimations = Not AllowKeys.Checked
            ExitEditMode(EditingMode.SelectObject)
        End Try

        CorePaint()
    End Sub

    ''' <summary>
    ''' Saves the scene, using a Save As dialog when the scene has no file name yet. The form is
    ''' disabled for the duration.
    ''' </summary>
    Private Sub SaveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveToolStripMenuItem.Click, SaveStripButton2.Click, SaveSceneToolStripMenuItem.Click
        Me.Enabled = False

        ' An empty SceneFileName means the scene was never saved or loaded from a file, so the
        ' user must pick a name.
        If NimbusScene.SceneFileName = "" Then

            Dim buttom As New SaveFileDialog
            buttom.Filter = "Nimbus Scene (*.ns)|*.ns"
            buttom.FilterIndex = 0
            ' Falls back to My Documents when no scene folder has been remembered yet.
            buttom.InitialDirectory = IIf(My.MySettings.Default.LastSceneFilePath <> "", My.MySettings.Default.LastSceneFilePath, My.Computer.FileSystem.SpecialDirectories.MyDocuments)
            buttom.RestoreDirectory = True
            Dim result As DialogResult = buttom.ShowDialog()
            If result = Windows.Forms.DialogResult.OK Then
                Try
                    Assistant.StartWorker("Saving Scene...", ThreadPriority.Lowest)
                    NimbusScene.CompressTextures = My.MySettings.Default.SaveCompressed
                    My.MySettings.Default.LastSceneFilePath = Path.GetDirectoryName(buttom.FileName) + "\"
                    My.MySettings.Default.Save()
                    NimbusScene.SaveScene(buttom.FileName)
                    ' This runs only when SaveScene succeeded. Cancelling the dialog leaves Modified
                    ' unchanged.
                    Modified = False
                Catch ex As Exception
                    UIMessageBox.MessageBox("Open File Method Exception: ", ex.ToString, MessageType.OverCritical, "", "")
                Finally
                    Assistant.StopWorker()
                End Try
            End If
        Else
            Try
                Assistant.StartWorker("Saving Scene...", ThreadPriority.Lowest)
                NimbusScene.CompressTextures = My.MySettings.Default.SaveCompressed
                ' For a scene that already has a file, a successful save also clears the undo
                ' history and disables Undo/Redo. The Save As branch above keeps them.
                NimbusScene.SaveScene(NimbusScene.SceneFileName)
                Modified = False
                ChangesList.Clear()
                UndoToolStripMenuItem.Enabled = False
                RedoToolStripMenuItem.Enabled = False
            Catch ex As Exception
                UIMessageBox.MessageBox("Open File Method Exception: ", ex.ToString, MessageType.OverCritical, "", "")
            Finally
                Assistant.StopWorker()
            End Try
        End If
        ' Runs on every path, including a cancelled dialog or a failed save.
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Each call advances ProgressNotificationBar by its Step and invalidates it so the new
    ''' position is drawn. The Progress argument does not set the position.
    ''' </summary>
    Private Sub LoadingFile(ByVal Progress As Integer)
        ProgressNotificationBar.PerformStep()
        ProgressNotificationBar.Invalidate()
    End Sub

End Class
