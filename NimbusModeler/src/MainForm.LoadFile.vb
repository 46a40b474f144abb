' Imports files into the open scene from the modeler's menu, choosing a loader by file extension.
' The menu handler asks for file names, passes each one to LoadFile, and then refreshes the
' animation controller, sets the modified flag and repaints. LoadFile wraps every load in
' StartWorker and StopWorker. It adds what it loads under the currently selected tree node. The
' single-object imports also record an "Import Object" change, and when the new object's bounding
' sphere is larger than the selected camera's far view, they offer to refit that camera. The
' scene-wide tick rate and maximum animation time are shared state that each animation import
' adjusts.
Imports System.IO
Imports Nimbus.NimbusScene
Imports NimbusModeler.TimerClass
Imports NimbusModeler.ModelingFunctions
Imports NimbusModeler.Prefabs
Imports NimbusModeler.Assistant
Imports System.Threading
Imports System.Threading.Thread
Imports [lib] = Nimbus
Imports Nimbus
Imports NimbusModeler.Changes

Partial Public Class MainForm
    Inherits Form

#Region "Menu Items"


#Region "Main Menu Items"



    ''' <summary>
    ''' Loads one file into the open scene, choosing the loader by its extension. Every exception is
    ''' caught and shown in a message, an unknown file loads nothing, and the caller goes on to
    ''' the next file.
    ''' </summary>
    Public Sub LoadFile(ByVal FileName As String)

        Try
            ' Starts the progress worker before anything else so the Finally below has something
            ' to stop, even for an empty name or an unknown extension.
            StartWorker("Loading File: " + Path.GetFileName(FileName), ThreadPriority.Lowest)
            ' An empty name skips all loading, but the worker is still started and stopped.
            If FileName <> "" Then
                Dim Extension As String
                ' The extension is lower-cased so that ".X", ".OBJ" and ".3DS" match the Case
                ' labels. Any other extension matches no Case, and nothing is loaded.
                Extension = LCase(Path.GetExtension(FileName))
                Select Case Extension
                    Case ".x"
                        Dim Geom As [lib].Geometry
                        ' The static geometry is built from the file before the animated mesh is
                        ' tried, so the Catch below can fall back to it without building it again.
                        Geom = New [lib].Geometry(FileName)

                        'Try to Load a simple X Object.

                        Dim Mesh As [lib].AnimatedMesh
                        Mesh = New [lib].AnimatedMesh(FileName, "")

                        Try
                            ' If building the animated mesh throws, control goes to the Catch,
                            ' which disposes the mesh and loads the same file as static geometry
                            ' instead.
                            Mesh.Create()
                            'Outputs from the editor can't be seen en Modeler then.
                            Dim i As Integer
                            For i = 0 To Mesh.NumberOfMaterials - 1
                                ' Each material gets UseMaterialRenderState set so that it renders
                                ' with its own render state in the modeler.
                                Mesh.Material(i).UseMaterialRenderState = True
                            Next
                            Mesh.Name = Path.GetFileNameWithoutExtension(FileName)
                            Dim t As [lib].AnimationEditor
                            ' The mesh is wrapped in an AnimationEditor, and that editor, not the
                            ' raw mesh, is what gets added to the scene as an animation layer.
                            t = New [lib].AnimationEditor(Mesh)


                            'OK, change the ticks
                            If t.TicksPerSecond <> NimbusScene.TicksPerSecond Then t.TicksPerSecond = NimbusScene.TicksPerSecond
                            ' The scene's maximum animation time only ever grows. With a scene
                            ' maximum of 100 and a new animation of 250, it becomes 250; with a
                            ' new animation of 50, it stays at 100.
                            If t.GetTotalAnimationTime > NimbusScene.MaxAnimationTime Then NimbusScene.MaxAnimationTime = t.GetTotalAnimationTime

                            ' The tick rate was brought to the scene's value on the line above, so
                            ' this layer's timing matches the layers already in the scene.
                            NimbusScene.AddAnimation(t, SelectedObjectTree)
                            ' Records the import with a Delete action, the index of the last
                            ' animation layer and the AnimationLayer object type, so that the
                            ' change refers to the layer just added.
                            RecordChange(ChangeType.Complete, ChangeAction.Delete, NimbusScene.AnimationLayerCount - 1, [lib].NimbusScene.ObjectType.AnimationLayer, -1, "", -1, "Import Object")

                            ' Clears the check on the binding-pose menu item once an animated
                            ' object has been imported.
                            GotoBindingPoseToolStripMenuItem.Checked = False

                            Dim GeometryBoundinSphereSize As Single
                            ' Reads the radius from the last animation layer, which is the one
                            ' AddAnimation just appended.
                            GeometryBoundinSphereSize = NimbusScene.AnimationLayer(NimbusScene.AnimationLayerCount - 1).BoundingSphere.Radius


                            'Si la escena actual tiene una cámara seleccionada verifique si necesita ajuste
                            If NimbusScene.SelectedCamera >= 0 Then
                                Dim FrustumFarValue As Single
                                FrustumFarValue = NimbusScene.Camera(NimbusScene.SelectedCamera).FarView
                                ' Refitting is offered only when the radius is larger than the far
                                ' view. For example, a radius of 600 against a far view of 500
                                ' prompts the user, while a radius of 400 does not.
                                If GeometryBoundinSphereSize > FrustumFarValue Then

                                    Dim Result As DialogResult
                                    Result = UIMessageBox.MessageBox("Nimbus File Loader", "This Geometry is bigger than the current View setting and you " + vbCrLf + "will not be able to se this Object Properly. Will you like to resize the Scene?", MessageType.Exclamation, "", "")
                                    If Result = Windows.Forms.DialogResult.Yes Then
                                        ' The far view becomes twice the radius, so a radius of
                                        ' 600 gives a far view of 1200. ApplyLensChanges then
                                        ' pushes the new lens setting to the camera.
                                        NimbusScene.Camera(NimbusScene.SelectedCamera).FarView = GeometryBoundinSphereSize * 2
                                        NimbusScene.Camera(NimbusScene.SelectedCamera).ApplyLensChanges()

                                        Dim BoundinSphereCenter As Vector3
                                        Dim BoundinSphereMin As Vector3
                                        BoundinSphereCenter = NimbusScene.AnimationLayer(NimbusScene.AnimationLayerCount - 1).BoundingSphere.Center
                                        ' The camera position is derived from the sphere's center
                                        ' and radius, and the target is placed at the center.
                                        BoundinSphereMin = NimbusScene.AnimationLayer(NimbusScene.AnimationLayerCount - 1).BoundingSphere.Center + NimbusScene.AnimationLayer(NimbusScene.AnimationLayerCount - 1).BoundingSphere.Radius
                                        NimbusScene.Camera(NimbusScene.SelectedCamera).Target = BoundinSphereCenter
                                        NimbusScene.Camera(NimbusScene.SelectedCamera).Position = BoundinSphereMin
                                        ' Only a trackball camera has its orbit radius changed. It
                                        ' is set to the distance between the new target and the
                                        ' new position, so the orbit passes through the position
                                        ' just set.
                                        If NimbusScene.Camera(NimbusScene.SelectedCamera).CameraType = CameraType.TrackBallCamera Then
                                            CType(NimbusScene.Camera(NimbusScene.SelectedCamera), TrackBallCamera).TrackBallRadius = (BoundinSphereCenter - BoundinSphereMin).Length
                                        End If

                                        ' Update is called after target, position and radius are
                                        ' all set, so the camera applies them together.
                                        NimbusScene.Camera(NimbusScene.SelectedCamera).Update()
                                    End If
                                End If
                            End If
                        Catch Ex As Exception
                            Try
                                ' The failed mesh is disposed and released before the static path
                                ' begins, so only the geometry goes on into the scene.
                                Mesh.Dispose()
                                Mesh = Nothing

                                ' Resets the progress bar, since the failed mesh attempt may have
                                ' left it part-way.
                                Me.ProgressNotificationBar.Value = 0
                                ' Creates the static geometry from the file that was already
                                ' passed to its constructor. If this throws, the outer Catch of
                                ' this block shows the error.
                                Geom.Create()
                                Geom.Use32BitIndices = True

                                'Outputs from the editor can't be seen en Modeler then.
                                Dim i As Integer
                                For i = 0 To Geom.NumberOfMaterials - 1
                                    ' Each material gets the same render-state setting as on the
                                    ' animated-mesh path.
                                    Geom.Material(i).UseMaterialRenderState = True
                                Next
                                Geom.Name = ""


                                ' The geometry is added before normals are computed, so that a
                                ' normals failure still leaves it in the scene.
                                NimbusScene.AddGeometry(Geom, SelectedObjectTree)
                                ' Records the import with a Delete action, the index of the last
                                ' geometry and the Geometry object type.
                                RecordChange(ChangeType.Complete, ChangeAction.Delete, NimbusScene.GeometryCount - 1, [lib].NimbusScene.ObjectType.Geometry, -1, "", -1, "Import Object")
                                ' Kept in its own Try so that a failure while computing normals
                                ' leaves the geometry already added and recorded for undo. Other
                                ' exception types fall through to the Catch below and are shown.
                                Try
                                    ' Normals are computed on the copy held by the scene, found at
                                    ' the last geometry index, rather than through the local
                                    ' variable.
                                    NimbusScene.Geometry(NimbusScene.GeometryCount - 1).ComputeNormals(True)
                                Catch Ex2 As GeometryException
                                    ' The log window is created again if it was never made or has
                                    ' been closed and disposed, because a disposed form cannot be
                                    ' shown.
                                    If LogForm Is Nothing Then
                                        LogForm = New LogForm

                                    End If
                                    If LogForm.IsDisposed Then
                                        LogForm = New LogForm
                                    End If


                                    ' Only an error whose message starts with the bowtie text is
                                    ' written to the log and shown. Any other GeometryException is
                                    ' caught here without a log entry, and loading goes on to the
                                    ' bounding-sphere check.
                                    If Ex2.Message.StartsWith("D3DXValidMesh: A bowtie") Then
                                        LogForm.AddText(Path.GetFileName(FileName) + ": Bowties where found in this mesh. A bowtie is the usage of a single vertex by two separate fans of triangles. To Fix this problem please go to: Geometry Menu -> Optimize Geometry -> Remove Bowties.")
                                        LogForm.ShowIcon = False
                                        LogForm.ShowInTaskbar = False
                                        LogForm.StartPosition = FormStartPosition.CenterScreen
                                        ' Shows the log as an owned window of this form, centered
                                        ' on the screen, without an icon or a taskbar button.
                                        LogForm.Show(Me)
                                    End If

                                End Try
                                Dim GeometryBoundinSphereSize As Single
                                ' The refit check below uses the new geometry's bounding-sphere
                                ' radius, as on the animated path.
                                GeometryBoundinSphereSize = NimbusScene.Geometry(NimbusScene.GeometryCount - 1).BoundingSphere.Radius

                                'Si la escena actual tiene una cámara seleccionada verifique si necesita ajuste
                                If NimbusScene.SelectedCamera >= 0 Then
                                    Dim FrustumFarValue As Single
                                    FrustumFarValue = NimbusScene.Camera(NimbusScene.SelectedCamera).FarView
                                    If GeometryBoundinSphereSize > FrustumFarValue Then

                                        Dim Result As DialogResult
                                        Result = UIMessageBox.MessageBox("Nimbus File Loader", "This Geometry is bigger than the current View setting and you " + vbCrLf + "will not be able to se this Object Properly. Will you like to resize the Scene?", MessageType.Exclamation, "", "")
                                        If Result = Windows.Forms.DialogResult.Yes Then
                                            NimbusScene.Camera(NimbusScene.SelectedCamera).FarView = GeometryBoundinSphereSize * 2
                                            NimbusScene.Camera(NimbusScene.SelectedCamera).ApplyLensChanges()

                                            Dim BoundinSphereCenter As Vector3
                                            Dim BoundinSphereMin As Vector3
                                            BoundinSphereCenter = NimbusScene.Geometry(NimbusScene.GeometryCount - 1).BoundingSphere.Center
                                            ' For static geometry the camera is placed at the
                                            ' bounding box's minimum corner, so the view looks
                                            ' from one corner toward the center.
                                            BoundinSphereMin = NimbusScene.Geometry(NimbusScene.GeometryCount - 1).BoundingBox.Min
                                            NimbusScene.Camera(NimbusScene.SelectedCamera).Target = BoundinSphereCenter
                                            NimbusScene.Camera(NimbusScene.SelectedCamera).Position = BoundinSphereMin
                                            If NimbusScene.Camera(NimbusScene.SelectedCamera).CameraType = CameraType.TrackBallCamera Then
                                                ' The orbit radius is the corner-to-center distance.
                                                ' For example, a center of (0,0,0) and a minimum
                                                ' corner of (-3,-4,0) give a radius of 5.
                                                CType(NimbusScene.Camera(NimbusScene.SelectedCamera), TrackBallCamera).TrackBallRadius = (BoundinSphereCenter - BoundinSphereMin).Length
                                            End If

                                            NimbusScene.Camera(NimbusScene.SelectedCamera).Update()
                                        End If
                                    End If
                                End If
                            Catch Except As Exception
                                ' Reached only when the static-geometry fallback itself fails, so
                                ' the user sees one message after both attempts have failed.
                                UIMessageBox.MessageBox("Nimbus File Loader", "Unable to load " + Path.GetFileName(FileName) + ": " + Except.Message, MessageType.Exclamation, "", "")
                            End Try
                        End Try
                    Case ".ns"
                        ' The file is loaded into a separate temporary scene, and its objects are
                        ' then copied one by one into the open scene under the selected tree node.
                        Dim Scene As New [lib].NimbusScene(UIRender.Core, False, False)
                        ' Lets the form handle pending window messages before the scene load
                        ' starts.
                        Windows.Forms.Application.DoEvents()
                        ' This branch has no inner Try. A failure here goes to the outer Catch,
                        ' and any objects already added by the loops below stay in the scene.
                        Scene.LoadScene(FileName)
                        Dim i As Integer

                        For i = 0 To Scene.AnimatedSpriteCount - 1
                            ' Sprites, billboards, effects, geometry, particle systems and terrain
                            ' are copied only when they are non-null and report Created.
                            If Not Scene.AnimatedSprite(i) Is Nothing Then
                                If Scene.AnimatedSprite(i).Created Then
                                    NimbusScene.AddAnimatedSprite(Scene.AnimatedSprite(i), SelectedObjectTree)
                                End If
                            End If
                        Next
                        For i = 0 To Scene.AnimationCount - 1

                            If Not Scene.Animation(i) Is Nothing Then

                                ' Animations are tested for Disposed instead of Created, and each
                                ' one is wrapped in an AnimationEditor so that its ticks and
                                ' length can be fitted to the scene.
                                If Not Scene.Animation(i).Disposed Then
                                    Dim t As New [lib].AnimationEditor(Scene.Animation(i))

                                    'OK, change the ticks
                                    If t.TicksPerSecond <> NimbusScene.TicksPerSecond Then t.TicksPerSecond = NimbusScene.TicksPerSecond
                                    ' Raises the scene's maximum animation time when this
                                    ' animation is longer, with the same rule as on the .x path.
                                    If t.GetTotalAnimationTime > NimbusScene.MaxAnimationTime Then NimbusScene.MaxAnimationTime = t.GetTotalAnimationTime


                                    NimbusScene.AddAnimation(t, SelectedObjectTree)
                                End If
                            End If
                        Next
                        For i = 0 To Scene.BillboardCount - 1
                            If Not Scene.Billboard(i) Is Nothing Then
                                If Scene.Billboard(i).Created Then
                                    NimbusScene.AddBillboard(Scene.Billboard(i), SelectedObjectTree)
                                End If
                            End If
                        Next
                        For i = 0 To Scene.CameraCount - 1
                            ' Cameras, lights and sky domes are copied when they are non-null,
                            ' with no Created test.
                            If Not Scene.Camera(i) Is Nothing Then
                                NimbusScene.AddCamera(Scene.Camera(i), SelectedObjectTree)
                            End If
                        Next
                        For i = 0 To Scene.EffectCount - 1
                            If Not Scene.Effect(i) Is Nothing Then
                                If Scene.Effect(i).Created Then
                                    NimbusScene.AddEffect(Scene.Effect(i), SelectedObjectTree)
                                End If
                            End If
                        Next
                        For i = 0 To Scene.GeometryCount - 1
                            If Not Scene.Geometry(i) Is Nothing Then
                                If Scene.Geometry(i).Created Then
                                    NimbusScene.AddGeometry(Scene.Geometry(i), SelectedObjectTree)
                                End If
                            End If
                        Next
                        For i = 0 To Scene.LightCount - 1
                            If Not Scene.Light(i) Is Nothing Then
                                ' Lights are the only objects whose add call also receives the
                                ' render core.
                                NimbusScene.AddLight(Scene.Light(i), SelectedObjectTree, UIRender.Core)
                            End If
                        Next
                        For i = 0 To Scene.ParticleSystemCount - 1
                            If Not Scene.ParticleSystem(i) Is Nothing Then
                                If Scene.ParticleSystem(i).Created Then
                                    NimbusScene.AddParticleSystem(Scene.ParticleSystem(i), SelectedObjectTree)
                                End If
                            End If
                        Next
                        For i = 0 To Scene.SkyCount - 1
                            If Not Scene.SkyDome(i) Is Nothing Then
                                ' The loop bound comes from SkyCount, and each item is read
                                ' through SkyDome.
                                NimbusScene.AddSkyDome(Scene.SkyDome(i), SelectedObjectTree)
                            End If
                        Next

                        For i = 0 To Scene.SpriteCount - 1
                            If Not Scene.Sprite(i) Is Nothing Then
                                If Scene.Sprite(i).Created Then
                                    NimbusScene.AddSprite(Scene.Sprite(i), SelectedObjectTree)
                                End If
                            End If
                        Next
                        For i = 0 To Scene.TerrainCount - 1
                            If Not Scene.Terrain(i) Is Nothing Then
                                If Scene.Terrain(i).Created Then
                                    NimbusScene.AddTerrain(Scene.Terrain(i), SelectedObjectTree)
                                End If
                            End If
                        Next

                        ' Drops the reference to the temporary scene. No change record is written
                        ' for objects brought in from a scene file.
                        Scene = Nothing

                    Case ".obj"
                        Dim Geom As [lib].Geometry
                        Geom = New [lib].Geometry(FileName)
                        Try
                            Dim ObjLoader As NimbusOBJLoader.ObjLoader
                            ObjLoader = New NimbusOBJLoader.ObjLoader
                            ' The OBJ loader parses the file into its own model. The geometry is
                            ' then built from that model, not from the file directly, even though
                            ' the file name was also passed to its constructor.
                            ObjLoader.ImportObj(FileName)
                            ' The geometry is built from the OBJ model with a second argument of
                            ' False, while the 3DS path passes True.
                            Geom.Create(ObjLoader.Model, False)
                            'Outputs from the editor can't be seen en Modeler then.
                            Dim i As Integer
                            For i = 0 To Geom.NumberOfMaterials - 1
                                Geom.Material(i).UseMaterialRenderState = True
                            Next
                            Geom.Name = ""


                            NimbusScene.AddGeometry(Geom, SelectedObjectTree)
                            ' Records the import against the geometry just appended, as on the .x
                            ' static path.
                            RecordChange(ChangeType.Complete, ChangeAction.Delete, NimbusScene.GeometryCount - 1, [lib].NimbusScene.ObjectType.Geometry, -1, "", -1, "Import Object")

                            Dim GeometryBoundinSphereSize As Single
                            GeometryBoundinSphereSize = NimbusScene.Geometry(NimbusScene.GeometryCount - 1).BoundingSphere.Radius

                            'Si la escena actual tiene una cámara seleccionada verifique si necesita ajuste
                            If NimbusScene.SelectedCamera >= 0 Then
                                Dim FrustumFarValue As Single
                                FrustumFarValue = NimbusScene.Camera(NimbusScene.SelectedCamera).FarView
                                ' The camera refit below follows the same steps as on the .x
                                ' static path: the far view becomes twice the radius, the position
                                ' goes to the box minimum, and the target goes to the sphere
                                ' center.
                                If GeometryBoundinSphereSize > FrustumFarValue Then

                                    Dim Result As DialogResult
                                    Result = UIMessageBox.MessageBox("Nimbus File Loader", "This Geometry is bigger than the current View setting and you " + vbCrLf + "will not be able to se this Object Properly. Will you like to resize the Scene?", MessageType.Exclamation, "", "")
                                    If Result = Windows.Forms.DialogResult.Yes Then
                                        NimbusScene.Camera(NimbusScene.SelectedCamera).FarView = GeometryBoundinSphereSize * 2
                                        NimbusScene.Camera(NimbusScene.SelectedCamera).ApplyLensChanges()

                                        Dim BoundinSphereCenter As Vector3
                                        Dim BoundinSphereMin As Vector3
                                        BoundinSphereCenter = NimbusScene.Geometry(NimbusScene.GeometryCount - 1).BoundingSphere.Center
                                        BoundinSphereMin = NimbusScene.Geometry(NimbusScene.GeometryCount - 1).BoundingBox.Min
                                        NimbusScene.Camera(NimbusScene.SelectedCamera).Target = BoundinSphereCenter
                                        NimbusScene.Camera(NimbusScene.SelectedCamera).Position = BoundinSphereMin
                                        If NimbusScene.Camera(NimbusScene.SelectedCamera).CameraType = CameraType.TrackBallCamera Then
                                            CType(NimbusScene.Camera(NimbusScene.SelectedCamera), TrackBallCamera).TrackBallRadius = (BoundinSphereCenter - BoundinSphereMin).Length
                                        End If

                                        NimbusScene.Camera(NimbusScene.SelectedCamera).Update()
                                    End If
                                End If
                            End If
                        Catch Ex As Exception
                            ' Any failure in parsing, creating or adding is shown here, and the
                            ' method then goes on to its Finally. A geometry added before the
                            ' failure stays in the scene.
                            UIMessageBox.MessageBox("Nimbus File Loader", "Unable to load " + Path.GetFileName(FileName) + ": " + Ex.Message, MessageType.Exclamation, "", "")
                        Finally
                        End Try
                    Case ".3ds"
                        Dim Geom As [lib].Geometry
                        Geom = New [lib].Geometry(FileName)
                        Try
                            Dim Loader3ds As Nimbus3DSLoader.Nimbus3dsLoader

                            Loader3ds = New Nimbus3DSLoader.Nimbus3dsLoader
                            ' The 3DS loader parses the file into its model, and the geometry is
                            ' then built from that model with True as the second argument.
                            Loader3ds.Import3DS(FileName)
                            Geom.Create(Loader3ds.Model, True)
                            'Outputs from the editor can't be seen en Modeler then.
                            Dim i As Integer
                            For i = 0 To Geom.NumberOfMaterials - 1
                                Geom.Material(i).UseMaterialRenderState = True
                            Next

                            Geom.Name = ""


                            NimbusScene.AddGeometry(Geom, SelectedObjectTree)
                            ' Records the import with the index of the last geometry, so that the
                            ' change refers to the object just added.
                            RecordChange(ChangeType.Complete, ChangeAction.Delete, NimbusScene.GeometryCount - 1, [lib].NimbusScene.ObjectType.Geometry, -1, "", -1, "Import Object")

                            Dim GeometryBoundinSphereSize As Single
                            GeometryBoundinSphereSize = NimbusScene.Geometry(NimbusScene.GeometryCount - 1).BoundingSphere.Radius

                            'Si la escena actual tiene una cámara seleccionada verifique si necesita ajuste
                            If NimbusScene.SelectedCamera >= 0 Then
                                Dim FrustumFarValue As Single
                                FrustumFarValue = NimbusScene.Camera(NimbusScene.SelectedCamera).FarView
                                ' The refit is offered only when the sphere is larger than the far
                                ' view, and only when a camera is selected.
                                If GeometryBoundinSphereSize > FrustumFarValue Then

                                    Dim Result As DialogResult
                                    Result = UIMessageBox.MessageBox("Nimbus File Loader", "This Geometry is bigger than the current View setting and you " + vbCrLf + "will not be able to se this Object Properly. Will you like to resize the Scene?", MessageType.Exclamation, "", "")
                                    If Result = Windows.Forms.DialogResult.Yes Then
                                        NimbusScene.Camera(NimbusScene.SelectedCamera).FarView = GeometryBoundinSphereSize * 2
                                        NimbusScene.Camera(NimbusScene.SelectedCamera).ApplyLensChanges()

                                        Dim BoundinSphereCenter As Vector3
                                        Dim BoundinSphereMin As Vector3
                                        BoundinSphereCenter = NimbusScene.Geometry(NimbusScene.GeometryCount - 1).BoundingSphere.Center
                                        BoundinSphereMin = NimbusScene.Geometry(NimbusScene.GeometryCount - 1).BoundingBox.Min
                                        NimbusScene.Camera(NimbusScene.SelectedCamera).Target = BoundinSphereCenter
                                        NimbusScene.Camera(NimbusScene.SelectedCamera).Position = BoundinSphereMin
                                        If NimbusScene.Camera(NimbusScene.SelectedCamera).CameraType = CameraType.TrackBallCamera Then
                                            CType(NimbusScene.Camera(NimbusScene.SelectedCamera), TrackBallCamera).TrackBallRadius = (BoundinSphereCenter - BoundinSphereMin).Length
                                        End If

                                        NimbusScene.Camera(NimbusScene.SelectedCamera).Update()
                                    End If
                                End If
                            End If
                        Catch Ex As Exception
                            ' Shows the failure and keeps it inside this branch, so the caller
                            ' goes on to its next file.
                            UIMessageBox.MessageBox("Nimbus File Loader", "Unable to load " + Path.GetFileName(FileName) + ": " + Ex.Message, MessageType.Exclamation, "", "")
                        Finally
                        End Try
                    Case ".bvh"
                        Try
                            Dim Animation As [lib].AnimationEditor

                            Animation = New [lib].AnimationEditor
                            ' A BVH file gives only animation data. An empty AnimationEditor is
                            ' filled from the file rather than wrapping a mesh.
                            Animation.FromBVHFile(FileName)
                            Animation.Name = Path.GetFileNameWithoutExtension(FileName)
                            ' The joint size comes from user settings and is converted to Single,
                            ' so a setting that cannot be converted throws here and is reported by
                            ' the Catch below.
                            Animation.JointSize = Convert.ToSingle(My.Settings.JointSize)
                            If Animation.TicksPerSecond <> NimbusScene.TicksPerSecond Then Animation.TicksPerSecond = NimbusScene.TicksPerSecond
                            If Animation.GetTotalAnimationTime > NimbusScene.MaxAnimationTime Then NimbusScene.MaxAnimationTime = Animation.GetTotalAnimationTime


                            ' A BVH import is added without a change record and without the camera
                            ' refit, unlike the geometry imports.
                            NimbusScene.AddAnimation(Animation, SelectedObjectTree)
                        Catch Ex As Exception
                            UIMessageBox.MessageBox("Nimbus File Loader", "Unable to load " + Path.GetFileName(FileName) + ": " + Ex.Message, MessageType.Exclamation, "", "")
                        End Try

                End Select
            End If
        Catch Ex As Exception
            ' Catches what the inner handlers do not cover, such as errors from StartWorker, from
            ' reading the extension, or from anywhere in the .ns branch.
            UIMessageBox.MessageBox("Nimbus File Loader", "Unable to load " + Path.GetFileName(FileName) + ": " + Ex.Message, MessageType.Exclamation, "", "")
        Finally
            ' Runs on every path, including an empty file name or a caught error, so the worker
            ' started above is always stopped.
            StopWorker()
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Load Animation, Load Geometry and Import menu items through one shared dialog
    ''' and one load loop.
    ''' </summary>
    Private Sub LoadGeometryToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadAnimationToolStripMenuItem.Click, LoadGeometryToolStripMenuItem.Click, ImportToolStripMenuItem.Click
        Dim FileNames() As String
        FileNames = Nothing
        ' ImportGeometry supplies the chosen file names. When it returns Nothing, no file is
        ' loaded and the scene is not marked modified or repainted.
        FileNames = ImportGeometry("Import Geometry")
        If FileNames IsNot Nothing Then
            Dim i As Integer


            For i = 0 To FileNames.Length - 1
                ' Each file is loaded in turn. A failure is reported inside LoadFile and does not
                ' stop the loop.
                LoadFile(FileNames(i))
            Next
            ' The animation controller is updated once, after all files are loaded, so it gets the
            ' final maximum time and tick rate that any of them may have changed.
            AnimationController.SetScene(NimbusScene.MaxAnimationTime, NimbusScene.TicksPerSecond)
            ' Set even when every file failed, because LoadFile returns no failure to its caller.
            Modified = True

            ' Repaints once after the whole batch rather than once per file.
            CorePaint()
        End If
    End Sub

#End Region

#End Region
End Class
