' Handles MainForm events for exporting the scene to DirectX .X files, running geometry and
' skinning operations, adding sky domes, drawing the frame and drop shadow around the viewer, and
' setting animation keys. Export and skin binding run between Assistant.StartWorker and
' Assistant.StopWorker. Most handlers treat NimbusScene.SelectedObject as an index into the
' Geometry, AnimationLayer or Effect list, depending on SelectedObjectType. The keying handlers
' write keys at AnimationController.CurrentTimePosition and then pass the layer to
' AnimationController so its track shows the new keys. Many handlers finish with CorePaint to
' redraw the viewer.
#Region "Imports"
Imports System.IO
Imports System.Threading
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing.Drawing2D
#End Region
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Common Members "

#End Region

#Region "GUI Memeber Collection"

#End Region

#Region "Animation Members"

#End Region


#Region "Export"

    Private Sub ExportAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExportToolStripMenuItem.Click
        If My.Settings.ExportToXNA = False Then
            Dim result As DialogResult
            Dim objSaveFileDialog As New FolderBrowserDialog
            objSaveFileDialog.ShowNewFolderButton = True
            ' The folder browser opens at the last import folder, not at a remembered export
            ' folder.
            objSaveFileDialog.SelectedPath = My.Settings.LastImportFilePath

            result = objSaveFileDialog.ShowDialog
            If (result = DialogResult.OK) Then

                ' The Finally at the end guarantees StopWorker. This mode has no Catch, so the
                ' first save that throws ends both loops, and the exception leaves the handler
                ' after the worker has stopped.
                Assistant.StartWorker("Exporting all Geometry", ThreadPriority.Lowest)

                ' Settings are persisted before any file is written, so they are kept even if a
                ' save throws.
                My.Settings.Save()

                Try

                    For I As Integer = 0 To SelectedObjectTree.Nodes("Geometries").Nodes.Count - 1
                        ' The format starts from the enum's zero value and gains only the
                        ' Compressed flag when the setting is on. The same setup repeats in all
                        ' four loops.
                        Dim format As XFileFormat = CType(0, XFileFormat)

                        If (My.Settings.CompressXFiles = True) Then
                            format = format Or XFileFormat.Compressed
                        End If


                        ' Example: node "Hero" and chosen folder D give D\Hero.X. This mode passes
                        ' empty texture and effect folders, while project mode passes real ones.
                        NimbusScene.Geometry(I).Save(objSaveFileDialog.SelectedPath & "\" & SelectedObjectTree.Nodes("Geometries").Nodes(I).Text & ".X", format, True, My.Settings.MakeTexturePathRelative, My.Settings.CompressXFileTextures, "", "")
                    Next

                    For I As Integer = 0 To SelectedObjectTree.Nodes("Bones").Nodes.Count - 1
                        Dim format As XFileFormat = CType(0, XFileFormat)
                        If (My.Settings.CompressXFiles = True) Then
                            format = format Or XFileFormat.Compressed
                        End If

                        ' SaveToFile takes its arguments in a different order from Geometry.Save:
                        ' the relative-path flag comes before the texture folder, and texture
                        ' compression comes last. It takes no effects folder.
                        NimbusScene.AnimationLayer(I).SaveToFile(objSaveFileDialog.SelectedPath & "\" & SelectedObjectTree.Nodes("Bones").Nodes(I).Text & ".X", format, My.Settings.MakeTexturePathRelative, "", My.Settings.CompressXFileTextures)
                    Next
                Finally
                    Assistant.StopWorker()
                End Try

            End If
        Else

            ' A missing project folder ends the handler before StartWorker, so this Return does
            ' not need a StopWorker.
            If (System.IO.Directory.Exists(My.Settings.XNAProjectPath) = False) Then
                UIMessageBox.MessageBox("XNA Project Path", "XNA Project Path could not be found. Please update this path in the options Form.", MessageType.Information, "", "")
                Return
            End If

            Assistant.StartWorker("Exporting all Geometry", ThreadPriority.Lowest)

            ' Example: project path "Game" sends models to Game\Models\Hero.X. Geometry textures
            ' and effects go to Game\Models\Textures and Game\Models\Effects, while bone layers at
            ' the second loop use Game\Textures.
            Dim ModelProjectRootPath As String = My.Settings.XNAProjectPath & "\Models"
            Dim ProjectTexturePath As String = My.Settings.XNAProjectPath & "\Textures"


            Dim XNAModelTexturePath As String = ModelProjectRootPath & "\Textures"
            Dim XNAModelEffektPath As String = ModelProjectRootPath & "\Effects"


            For I As Integer = 0 To SelectedObjectTree.Nodes("Geometries").Nodes.Count - 1

                Dim format As XFileFormat = CType(0, XFileFormat)

                If (My.Settings.CompressXFiles = True) Then
                    format = format Or XFileFormat.Compressed
                End If
                ' In project mode each item has its own Try, and a failure is reported so the
                ' remaining items are still exported.
                Try
                    NimbusScene.Geometry(I).Save(ModelProjectRootPath & "\" & SelectedObjectTree.Nodes("Geometries").Nodes(I).Text & ".X", format, True, My.Settings.MakeTexturePathRelative, My.Settings.CompressXFileTextures, XNAModelTexturePath, XNAModelEffektPath)
                Catch ex As Exception
                    UIMessageBox.MessageBox("Export Failed", ex.ToString, MessageType.Information)
                End Try
            Next

            For I As Integer = 0 To SelectedObjectTree.Nodes("Bones").Nodes.Count - 1

                Dim format As XFileFormat = CType(0, XFileFormat)

                If (My.Settings.CompressXFiles = True) Then
                    format = format Or XFileFormat.Compressed
                End If

                Try
                    NimbusScene.AnimationLayer(I).SaveToFile(ModelProjectRootPath & "\" & SelectedObjectTree.Nodes("Bones").Nodes(I).Text & ".X", format, My.Settings.MakeTexturePathRelative, ProjectTexturePath, My.Settings.CompressXFileTextures)
                Catch ex As Exception
                    UIMessageBox.MessageBox("Export Failed", ex.ToString, MessageType.Information)
                End Try
            Next

            ' StopWorker is reached without a Finally because each save sits in its own Try. Any
            ' new code added to these loops should stay inside those Try blocks so the worker
            ' still stops.
            Assistant.StopWorker()
        End If
    End Sub

#End Region

#Region "Edit"

    Private Sub UVAttlasToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UVAttlasToolStripMenuItem.Click
        ' The handler is subscribed before the atlas call so Progress events update the bar while
        ' the call runs. It is removed afterwards so later Progress events from this geometry do
        ' not touch the bar.
        AddHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
        ProgressNotificationBar.Visible = True
        ProgressNotificationBar.Value = 0
        ProgressNotificationBar.Minimum = 0

        ProgressNotificationLable.Text = "0% Completed"
        ProgressNotificationLable.Visible = True
        ' Refresh paints the label and bar right away, because the atlas call that follows runs on
        ' this thread and blocks it until it finishes.
        ProgressNotificationLable.Refresh()
        ProgressNotificationBar.Refresh()

        NimbusScene.Geometry(NimbusScene.SelectedObject).CreateUVAttlasGeometry()
        RemoveHandler NimbusScene.Geometry(NimbusScene.SelectedObject).Progress, AddressOf GeometryOperationProgressNotification
        ProgressNotificationBar.Visible = False
        CorePaint()
    End Sub

#End Region

#Region "Modify - primitives "

    ''' <summary>
    ''' Runs when the sky tool closes. The sky is added only when Created is True. The tool is
    ''' hidden and selection mode is restored in both cases.
    ''' </summary>
    Private Sub CreateSkyTool_Done(ByVal Created As Boolean) Handles CreateSkyTool.Done

        If (Created = True) Then
            NimbusScene.AddSkyDome(CreateSkyTool.Sky, SelectedObjectTree)
            ' A new sky becomes current only when no sky was current. Example: the first sky added
            ' gives SkyCount 1, so CurrentSky becomes 0. Later skies leave the current choice
            ' unchanged.
            If (NimbusScene.CurrentSky <= -1) Then
                NimbusScene.CurrentSky = NimbusScene.SkyCount - 1
            End If

        End If

        CreateSkyTool.Visible = False
        Me.ExitEditMode(EditingMode.SelectObject)


    End Sub

#End Region

#Region "Button Actions"

    Private Sub MainForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If (NimbusScene IsNot Nothing) Then
            ' AndAlso evaluates left to right, so Camera is never indexed when SelectedCamera is
            ' negative or there are no cameras.
            If ((NimbusScene.SelectedCamera >= 0) AndAlso (NimbusScene.CameraCount <> 0) AndAlso (NimbusScene.Camera(NimbusScene.SelectedCamera) IsNot Nothing)) Then
                If (Viewer IsNot Nothing) Then
                    ' VB's "/" divides as floating point, so an 800 by 600 viewer gives an aspect
                    ' ratio of 1.333, not 1.
                    NimbusScene.Camera(NimbusScene.SelectedCamera).AspectRatio = CSng(Viewer.Width / Viewer.Height)
                End If
            End If
        End If

        CorePaint()
    End Sub

#End Region

    ''' <summary>
    ''' Vlaue is not read here. The bone count comes from MapBonesToSkin1.NumberOfBones. A failure
    ''' is reported in a message box, and Finally always stops the worker. The tool is hidden and
    ''' the view redrawn even when skinning was declined.
    ''' </summary>
    Private Sub MapBonesToSkin1_Done(ByVal PerformSkinning As Boolean, ByVal CloserInHierarchy As Boolean, ByVal Vlaue As Integer) Handles MapBonesToSkin1.Done
        If (PerformSkinning = True) Then
            Assistant.StartWorker("Binding Skin", ThreadPriority.Lowest)
            Try
                ' With a bone selected, mapping starts at the bone that ChildBone.Find returns for
                ' that name. Otherwise it starts at the root ChildBone. CloserInHierarchy chooses
                ' between hierarchy-based and distance-based mapping.
                If (selectedBoneName <> "") Then
                    If (CloserInHierarchy = True) Then
                        NimbusScene.AnimationLayer(NimbusScene.SelectedObject).MapBonesCloserInHierarchy(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).ChildBone.Find(selectedBoneName), MapBonesToSkin1.NumberOfBones)
                    Else
                        NimbusScene.AnimationLayer(NimbusScene.SelectedObject).MapBoneCloserInDistance(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).ChildBone.Find(selectedBoneName), MapBonesToSkin1.NumberOfBones)
                    End If
                Else
                    If (CloserInHierarchy = True) Then
                        NimbusScene.AnimationLayer(NimbusScene.SelectedObject).MapBonesCloserInHierarchy(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).ChildBone, MapBonesToSkin1.NumberOfBones)
                    Else
                        NimbusScene.AnimationLayer(NimbusScene.SelectedObject).MapBoneCloserInDistance(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).ChildBone, MapBonesToSkin1.NumberOfBones)
                    End If
                End If

            Catch ex As Exception
                UIMessageBox.MessageBox("Create Skinn Failed", ex.ToString, MessageType.Information)
            Finally
                Assistant.StopWorker()
            End Try
        End If
        MapBonesToSkin1.Visible = False
        CorePaint()
    End Sub

#Region "Mesh"

    Private Sub CreateSkinnedMeshToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CreateSkinnedMeshToolStripMenuItem.Click
        MapBonesToSkin1.Visible = True
    End Sub


#End Region

#Region "Animation Actions"

    Private Sub ApplyTransformationsToAnimationMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ApplyTransformationsToAnimationMenuItem.Click
        If (NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.AnimationLayer) Then
            ' Applies the layer's World matrix to its vertices. Other selected object types are
            ' ignored without a message.
            NimbusScene.AnimationLayer(NimbusScene.SelectedObject).TransformVertices(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).World)
        End If
    End Sub

    Private Sub ComputeAnimationNormalsMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComputeAnimationNormalsMenuItem.Click
        If (NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.AnimationLayer) Then
            NimbusScene.AnimationLayer(NimbusScene.SelectedObject).ComputeNormals()
        End If
    End Sub

#End Region

#Region "Viewer Container Painiting"

    Private Sub ViewerContainer_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles ViewerContainer.Paint
        Dim I As Integer
        e.Graphics.CompositingMode = Drawing2D.CompositingMode.SourceOver

        ' The frame sits one pixel outside the viewer. Example: Left 10 and Width 200 give X1 = 9
        ' and X2 = 210.
        Dim X1 As Integer = Viewer.Left - 1
        Dim Y1 As Integer = Viewer.Top - 1
        Dim X2 As Integer = X1 + Viewer.Width + 1
        Dim Y2 As Integer = Y1 + Viewer.Height + 1

        ' Five points, with the last repeating the first, close the rectangle.
        e.Graphics.DrawLines(Pens.WhiteSmoke, New Point() {New Point(X1, Y1), New Point(X2, Y1), New Point(X2, Y2), New Point(X1, Y2), New Point(X1, Y1)})
        ' The shadow gray starts 50 below the average brightness of the background and is clamped
        ' at 0. Example: a background of (120,130,140) averages 130, giving 80.
        Dim cl As Integer = CInt(((CInt(ViewerContainer.BackColor.R) + CInt(ViewerContainer.BackColor.G) + CInt(ViewerContainer.BackColor.B)) / 3)) - 50
        If (cl < 0) Then cl = 0


        Dim cf As Single = 0
        ' b and a start the shadow 4.9 pixels right of and below the frame's top-left corner, so
        ' it shows only along the bottom and right edges. k and m are the bottom-right corner plus
        ' 0.9.
        Dim b As Single = X1 + 0.9! + 4
        Dim a As Single = Y1 + 0.9! + 4
        Dim k As Single = X2 + 0.9!
        Dim m As Single = Y2 + 0.9!
        Dim ca As Integer = 190

        ' Draws 25 L-shaped lines, each 0.25 pixels further out than the last, so the final offset
        ' is 6. The gray rises by 2 per line and the alpha falls from 190 to 166. The gray starts
        ' at 205 at most, for white, and gains 50 in total, so it ends at 255 at most, within
        ' FromArgb's range. Changes to the step count or the offset must keep that bound.
        For I = 0 To 24
            cl += 2
            ' Using disposes each pen as soon as its line is drawn.
            Using ShadowPen As New Pen(System.Drawing.Color.FromArgb(ca - I, cl, cl, cl))
                e.Graphics.DrawLines(ShadowPen, New PointF() {New PointF(b, m + cf), New PointF(k + cf, m + cf), New PointF(k + cf, a)})
            End Using
            cf += 0.25

        Next

        ' After the container's own drawing, CorePaint redraws the viewer contents.
        CorePaint()
    End Sub

#End Region

#Region "Animation Controler"

    ''' <summary>
    ''' Shrinking the time needs confirmation, because the message warns that keys past the new end
    ''' are deleted. If the user declines, the scene keeps its old time. Growing is applied
    ''' directly, and an equal value changes nothing.
    ''' </summary>
    Private Sub AnimationController_MaxTimeChanged(ByVal MaxValue As Double) Handles AnimationController.MaxTimeChanged
        If NimbusScene IsNot Nothing Then
            If NimbusScene.MaxAnimationTime > MaxValue Then
                Dim Result As DialogResult = UIMessageBox.MessageBox("Warning...", "Are you sure to delete all animations beyond new animation time?", MessageType.Exclamation, "Ok Delete Keys", "Cancel")
                If Result = DialogResult.OK Then
                    NimbusScene.MaxAnimationTime1 = MaxValue
                End If
            ElseIf NimbusScene.MaxAnimationTime < MaxValue Then
                NimbusScene.MaxAnimationTime1 = MaxValue
                NimbusScene.MaxAnimationTime1 = MaxValue
            End If
        End If
    End Sub
    ''' <summary>
    ''' Converts seconds to frames. Example: 2.5 s at 30 frames per second gives 75. CInt rounds to
    ''' the nearest integer, and halves round to even.
    ''' </summary>
    Private Sub NimbussceneMaxTimeChanged(ByVal Time As Double)
        AnimationController.MaxTrackValue = CInt(Time * AnimationController.FramsXSecond)
    End Sub
#End Region


#Region "Animation Controller Actions"

    ''' <summary>
    ''' Keys the position of all bones at the current time. The cast throws InvalidCastException if
    ''' the selected layer is not an AnimationLayerRoot. Keying is refused while Binding Pose is
    ''' set. Unlike the other keying handlers, this one always calls SetAnimation.
    ''' </summary>
    Private Sub PositionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PositionToolStripMenuItem.Click
        If (NimbusScene.SelectedObject = -1) Then Return
        If CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).BindingPose = True Then
            UIMessageBox.MessageBox("Nimbus", "Please unselect Binding Pose from the animation menu to be able to animate this object.", MessageType.Information)
            Return
        End If
        CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).AddKeyAll(AnimationController.CurrentTimePosition, Nimbus.AnimationLayerRoot.AddKeyOptions.Position)
        AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
    End Sub

    ''' <summary>
    ''' Keys position, rotation and scale for all bones at the current time.
    ''' </summary>
    Private Sub AllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllToolStripMenuItem.Click
        If (NimbusScene.SelectedObject = -1) Then Return
        If CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).BindingPose = True Then
            UIMessageBox.MessageBox("Nimbus", "Please unselect Binding Pose from the animation menu to be able to animate this object.", MessageType.Information)
            Return
        End If
        CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).AddKeyAll(AnimationController.CurrentTimePosition, Nimbus.AnimationLayerRoot.AddKeyOptions.All)
        ' SetAnimation is called only when the controller has no animation or shows a layer with a
        ' different Name. Because layers are matched by Name, a different layer with the same name
        ' is not reloaded.
        If AnimationController.anim Is Nothing Then
            AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
        Else
            If AnimationController.anim.Name <> NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Name Then
                AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
            End If
        End If

    End Sub

    Private Sub RotationToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RotationToolStripMenuItem.Click
        If (NimbusScene.SelectedObject = -1) Then Return
        If CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).BindingPose = True Then
            UIMessageBox.MessageBox("Nimbus", "Please unselect Binding Pose from the animation menu to be able to animate this object.", MessageType.Information)
            Return
        End If

        ' Keys rotation for all bones. After keying, the controller is updated the same way as in
        ' the handlers above.
        CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).AddKeyAll(AnimationController.CurrentTimePosition, Nimbus.AnimationLayerRoot.AddKeyOptions.Rotation)
        If AnimationController.anim Is Nothing Then
            AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
        Else
            If AnimationController.anim.Name <> NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Name Then
                AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
            End If
        End If

    End Sub

    Private Sub ScaleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScaleToolStripMenuItem.Click
        If (NimbusScene.SelectedObject = -1) Then Return
        If CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).BindingPose = True Then
            UIMessageBox.MessageBox("Nimbus", "Please unselect Binding Pose from the animation menu to be able to animate this object.", MessageType.Information)
            Return
        End If
        ' Keys scale for all bones, with the same Binding Pose check and controller update.
        CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).AddKeyAll(AnimationController.CurrentTimePosition, Nimbus.AnimationLayerRoot.AddKeyOptions.Scale)
        If AnimationController.anim Is Nothing Then
            AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
        Else
            If AnimationController.anim.Name <> NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Name Then
                AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
            End If
        End If

    End Sub

    ''' <summary>
    ''' Keys all channels for the selected bone only. It needs both lastrootboneID and a bone name,
    ''' and with no bone selected it does nothing rather than keying every bone.
    ''' </summary>
    Private Sub AllToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllToolStripMenuItem1.Click
        If (NimbusScene.SelectedObject = -1) Then Return
        If (lastrootboneID = -1) Then Return
        If CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).BindingPose = True Then
            UIMessageBox.MessageBox("Nimbus", "Please unselect Binding Pose from the animation menu to be able to animate this object.", MessageType.Information)
            Return
        End If
        If (selectedBoneName = "") Then Return


        CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).AddKey(selectedBoneName, AnimationController.CurrentTimePosition, Nimbus.AnimationLayerRoot.AddKeyOptions.All)

        If AnimationController.anim Is Nothing Then
            AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
        Else
            If AnimationController.anim.Name <> NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Name Then
                AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
            End If
        End If

    End Sub

    Private Sub PositionToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PositionToolStripMenuItem1.Click
        If (NimbusScene.SelectedObject = -1) Then Return
        If (lastrootboneID = -1) Then Return

        If CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).BindingPose = True Then
            UIMessageBox.MessageBox("Nimbus", "Please unselect Binding Pose from the animation menu to be able to animate this object.", MessageType.Information)
            Return
        End If

        ' With no bone selected, every bone gets a position key. Otherwise only the named bone is
        ' keyed.
        If (selectedBoneName = "") Then
            CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).AddKeyAll(AnimationController.CurrentTimePosition, Nimbus.AnimationLayerRoot.AddKeyOptions.Position)
        Else
            CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).AddKey(selectedBoneName, AnimationController.CurrentTimePosition, Nimbus.AnimationLayerRoot.AddKeyOptions.Position)
        End If


        If AnimationController.anim Is Nothing Then
            AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
        Else
            If AnimationController.anim.Name <> NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Name Then
                AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
            End If
        End If

    End Sub

    Private Sub RotationToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RotationToolStripMenuItem1.Click
        If (NimbusScene.SelectedObject = -1) Then Return
        If (lastrootboneID = -1) Then Return
        If CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).BindingPose = True Then
            UIMessageBox.MessageBox("Nimbus", "Please unselect Binding Pose from the animation menu to be able to animate this object.", MessageType.Information)
            Return
        End If

        ' Same fallback as the position handler: no selected bone means rotation keys for every
        ' bone.
        If (selectedBoneName = "") Then
            CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).AddKeyAll(AnimationController.CurrentTimePosition, Nimbus.AnimationLayerRoot.AddKeyOptions.Rotation)

        Else
            CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).AddKey(selectedBoneName, AnimationController.CurrentTimePosition, Nimbus.AnimationLayerRoot.AddKeyOptions.Rotation)

        End If


        If AnimationController.anim Is Nothing Then
            AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
        Else
            If AnimationController.anim.Name <> NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Name Then
                AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
            End If
        End If

    End Sub

    Private Sub ScaleToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ScaleToolStripMenuItem1.Click
        If (NimbusScene.SelectedObject = -1) Then Return
        If (lastrootboneID = -1) Then Return

        If CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).BindingPose = True Then
            UIMessageBox.MessageBox("Nimbus", "Please unselect Binding Pose from the animation menu to be able to animate this object.", MessageType.Information)
            Return
        End If

        ' Same fallback for scale: no selected bone means scale keys for every bone.
        If (selectedBoneName = "") Then
            CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).AddKeyAll(AnimationController.CurrentTimePosition, Nimbus.AnimationLayerRoot.AddKeyOptions.Scale)

        Else
            CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject), Nimbus.AnimationLayerRoot).AddKey(selectedBoneName, AnimationController.CurrentTimePosition, Nimbus.AnimationLayerRoot.AddKeyOptions.Scale)
        End If


        If AnimationController.anim Is Nothing Then
            AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
        Else
            If AnimationController.anim.Name <> NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Name Then
                AnimationController.SetAnimation(NimbusScene.AnimationLayer(NimbusScene.SelectedObject))
            End If
        End If

    End Sub

#End Region

#Region "Rotation Select"

    Private Sub RotateAroundToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RotateAroundToolStripMenuItem.Click
        ' When checked, the four tool buttons are cleared so only rotate-around appears active.
        ' Unchecking leaves no mouse operation selected.
        If RotateAroundToolStripMenuItem.Checked = True Then
            SelectionButton.Checked = False
            TranslateButton.Checked = False
            RotateButton.Checked = False
            ScaleButton.Checked = False
            MouseOperation = NimbusModeler.MouseOperation.RotateAround
        Else
            MouseOperation = NimbusModeler.MouseOperation.None
        End If
        CorePaint()
    End Sub

#End Region

#Region "Edit Effect"

    Private Sub EditToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditToolStripMenuItem1.Click
        ' The dialog is created before the type checks and disposed at the end on every path,
        ' including when it is never shown.
        Dim EffectEditorDialog As New NimbusModeler.EffectEditor
        If NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Effect Then
            If NimbusScene.Effect(NimbusScene.SelectedObject) IsNot Nothing Then
                EffectEditorDialog.EffectString = NimbusScene.Effect(NimbusScene.SelectedObject).EffectString
                ' EffectCompiled on this form handles the results the dialog reports when it
                ' compiles.
                AddHandler EffectEditorDialog.EffectCompiled, AddressOf EffectCompiled
                EffectEditorDialog.ShowDialog()
            End If
        ElseIf NimbusScene.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry Then
            ' AndAlso checks SelectedObject and SelectedMaterialIndex before any indexing. This
            ' edits the effect of the selected material, not a scene-level effect.
            If NimbusScene.SelectedObject >= 0 AndAlso SelectedMaterialIndex >= 0 AndAlso NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect IsNot Nothing Then
                EffectEditorDialog.EffectString = NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.EffectString
                AddHandler EffectEditorDialog.EffectCompiled, AddressOf EffectCompiled
                EffectEditorDialog.ShowDialog()
            End If
        End If
        EffectEditorDialog.Dispose()
    End Sub

#End Region

End Class
