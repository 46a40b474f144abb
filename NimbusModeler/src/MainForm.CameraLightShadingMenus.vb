' Handles the main form's menu commands for cameras, lights, geometry grouping, shading mode and
' geometry statistics. Each command works on the shared NimbusScene, either through the index in
' NimbusScene.SelectedObject or by adding new objects under SelectedObjectTree. The camera and
' light restore commands pick their defaults from the type of the selected object. New cameras
' share one lens recipe: the viewer's current aspect ratio, a 45-degree field of view and a 1 to
' 10000 depth range. Geometry grouping folds every geometry into the first one, then rebuilds the
' Geometries branch of the object tree from that single mesh. The three shading items keep one
' choice checked and persist it through My.Settings, while some commands mark the scene Modified
' and call CorePaint to redraw.
#Region "Option Statements"

Option Strict On
Option Explicit On

#End Region

#Region "Imports Statements"

Imports Nimbus

#End Region

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Private Variables"

#End Region

#Region "Camera Object Event Handlers"

    ''' <summary>
    ''' Resets the selected camera according to its CameraType; a type not listed here leaves the
    ''' camera untouched. Each case sets the lens from the viewer size, applies it with Update, then
    ''' calls Restore. For an 800 by 600 viewer the aspect ratio is 800 / 600 = 1.333. VB's /
    ''' divides as Double, so a zero height yields infinity rather than an error. This handler sets
    ''' neither Modified nor repaints.
    ''' </summary>
    Private Sub RestoreCameraToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RestoreCameraToolStripMenuItem.Click
        Select Case NimbusScene.Camera(NimbusScene.SelectedObject).CameraType
            Case CameraType.Custom
                NimbusScene.Camera(NimbusScene.SelectedObject).Enabled = True
                NimbusScene.Camera(NimbusScene.SelectedObject).AspectRatio = CSng(Viewer.Width / Viewer.Height)
                NimbusScene.Camera(NimbusScene.SelectedObject).FieldOfView = CSng(Math.PI / 4)
                NimbusScene.Camera(NimbusScene.SelectedObject).Update() 'set lens
                NimbusScene.Camera(NimbusScene.SelectedObject).Restore() 'set default
            Case CameraType.FirstPerson
                NimbusScene.Camera(NimbusScene.SelectedObject).Enabled = True
                NimbusScene.Camera(NimbusScene.SelectedObject).AspectRatio = CSng(Viewer.Width / Viewer.Height)
                NimbusScene.Camera(NimbusScene.SelectedObject).FieldOfView = CSng(Math.PI / 4)
                NimbusScene.Camera(NimbusScene.SelectedObject).Update() 'set lens
                NimbusScene.Camera(NimbusScene.SelectedObject).Restore() 'set default
            Case CameraType.CustomConstrained
                NimbusScene.Camera(NimbusScene.SelectedObject).Enabled = True
                NimbusScene.Camera(NimbusScene.SelectedObject).AspectRatio = CSng(Viewer.Width / Viewer.Height)
                NimbusScene.Camera(NimbusScene.SelectedObject).FieldOfView = CSng(Math.PI / 4)
                NimbusScene.Camera(NimbusScene.SelectedObject).Update() 'set lens
                NimbusScene.Camera(NimbusScene.SelectedObject).Restore() 'set default
            Case CameraType.TrackBall
                NimbusScene.Camera(NimbusScene.SelectedObject).Enabled = True
                NimbusScene.Camera(NimbusScene.SelectedObject).AspectRatio = CSng(Viewer.Width / Viewer.Height)
                NimbusScene.Camera(NimbusScene.SelectedObject).FieldOfView = CSng(Math.PI / 4)
                NimbusScene.Camera(NimbusScene.SelectedObject).Update() 'set lens
                ' The trackball case casts to TrackBallCamera so its own Restore runs, then calls
                ' Update again on the restored camera.
                CType(NimbusScene.Camera(NimbusScene.SelectedObject), TrackBallCamera).Restore() 'set default
                CType(NimbusScene.Camera(NimbusScene.SelectedObject), TrackBallCamera).Update()
            Case CameraType.TopDown
                NimbusScene.Camera(NimbusScene.SelectedObject).Enabled = True
                NimbusScene.Camera(NimbusScene.SelectedObject).AspectRatio = CSng(Viewer.Width / Viewer.Height)
                NimbusScene.Camera(NimbusScene.SelectedObject).FieldOfView = CSng(Math.PI / 4)
                NimbusScene.Camera(NimbusScene.SelectedObject).Update() 'set lens
                NimbusScene.Camera(NimbusScene.SelectedObject).Restore() 'set default
                ' The top-down case calls Update through a ConstrainedCamera cast after Restore,
                ' so that update sees the restored state.
                CType(NimbusScene.Camera(NimbusScene.SelectedObject), ConstrainedCamera).Update()
        End Select
    End Sub

    ''' <summary>
    ''' Makes the selected object's index the active camera, then updates that camera, marks the
    ''' scene changed and repaints so the viewer shows it at once.
    ''' </summary>
    Private Sub SetAsCurrentViewToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SetAsCurrentViewToolStripMenuItem.Click
        NimbusScene.SelectedCamera = NimbusScene.SelectedObject
        NimbusScene.Camera(NimbusScene.SelectedCamera).Update()
        Modified = True
        CorePaint()
    End Sub

    ''' <summary>
    ''' Resets only the lens of the selected camera. It applies a fresh aspect ratio and 45-degree
    ''' field of view through ApplyLensChanges and calls neither Update nor Restore, unlike the full
    ''' restore above.
    ''' </summary>
    Private Sub RestoreCameraLensToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RestoreCameraLensToolStripMenuItem.Click
        NimbusScene.Camera(NimbusScene.SelectedObject).Enabled = True
        NimbusScene.Camera(NimbusScene.SelectedObject).AspectRatio = CSng(Viewer.Width / Viewer.Height)
        NimbusScene.Camera(NimbusScene.SelectedObject).FieldOfView = CSng(Math.PI / 4)
        NimbusScene.Camera(NimbusScene.SelectedObject).ApplyLensChanges()
        Modified = True
        CorePaint()
    End Sub

    ''' <summary>
    ''' Uses the same DeleteSelectedObject routine that the light menu uses.
    ''' </summary>
    Private Sub DeleteCameraToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteCameraToolStripMenuItem.Click
        DeleteSelectedObject()
    End Sub

    Private Sub RestoreToDefaultToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RestoreToDefaultToolStripMenuItem.Click
        ' The reset runs only when the warning returns OK. On any other answer nothing changes,
        ' but CorePaint at the end still repaints the view.
        If UIMessageBox.MessageBox("Warning", "All camera will be deleted and onlly the default camera will remain", MessageType.Exclamation, "", "") = Windows.Forms.DialogResult.OK Then
            Dim trackBall As TrackBallCamera
            Dim firstPerson As FirstPersonCamera
            ' Always removes index 0 until the count reaches zero, so the loop does not depend on
            ' how the scene renumbers cameras after each removal.
            While NimbusScene.CameraCount <> 0
                NimbusScene.RemoveObject(0, NimbusScene.ObjectType.Camera, SelectedObjectTree)
            End While
            'Create default camera
            trackBall = New TrackBallCamera
            ' The trackball is the only default camera that is enabled; its lens values are set
            ' and applied with ApplyLensChanges before Update is called.
            trackBall.Enabled = True
            trackBall.AspectRatio = CSng(Viewer.Width / Viewer.Height)
            trackBall.FieldOfView = CSng(Math.PI / 4)
            trackBall.NearView = 1.0F
            trackBall.FarView = 10000.0F
            trackBall.ApplyLensChanges()
            trackBall.Update()    'apply the camera

            ' The first-person camera is added disabled and gets the same lens values, without
            ' ApplyLensChanges or Update.
            firstPerson = New FirstPersonCamera()
            firstPerson.Enabled = False
            firstPerson.AspectRatio = CSng(Viewer.Width / Viewer.Height)
            firstPerson.FieldOfView = CSng(Math.PI / 4)
            firstPerson.NearView = 1.0F
            firstPerson.FarView = 10000.0F

            'Add the default cameras to the scene
            NimbusScene.AddCamera(trackBall, SelectedObjectTree)
            NimbusScene.AddCamera(firstPerson, SelectedObjectTree)

            ' Selects index 0 of the camera list rebuilt above and marks the scene changed.
            NimbusScene.SelectedCamera = 0
            Me.Modified = True
        End If
        CorePaint()
    End Sub

    ''' <summary>
    ''' Adds a disabled trackball camera with the shared lens recipe, which can then be made the
    ''' view with the Set As Current View command. This handler neither sets Modified nor repaints.
    ''' </summary>
    Private Sub TrackBallCameraToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TrackBallCameraToolStripMenuItem.Click
        Dim newCamera As New TrackBallCamera
        newCamera.Enabled = False
        newCamera.AspectRatio = CSng(Viewer.Width / Viewer.Height)
        newCamera.FieldOfView = CSng(Math.PI / 4)
        newCamera.NearView = 1.0F
        newCamera.FarView = 10000.0F

        NimbusScene.AddCamera(newCamera, SelectedObjectTree)
    End Sub

    ''' <summary>
    ''' Each fixed-view handler from here builds a ConstrainedCamera from a CameraRestriction
    ''' template, aims it at the origin and places it 20 units out on one axis. The top camera sits
    ''' at Y = +20, above the origin.
    ''' </summary>
    Private Sub TopCameraToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopCameraToolStripMenuItem.Click
        Dim topCamera As New ConstrainedCamera(New CameraRestriction With {.RestrictionTemplate = CameraTag.Top})
        topCamera.Target = New Vector3(0.0F, 0.0F, 0.0F)
        topCamera.Position = New Vector3(0.0F, 20.0F, 0.0F)
        topCamera.Enabled = False
        topCamera.AspectRatio = CSng(Viewer.Width / Viewer.Height)
        topCamera.FieldOfView = CSng(Math.PI / 4)
        topCamera.NearView = 1.0F
        topCamera.FarView = 10000.0F

        NimbusScene.AddCamera(topCamera, SelectedObjectTree)
    End Sub

    ''' <summary>
    ''' The left view sits 20 units along negative X, aimed at the origin.
    ''' </summary>
    Private Sub LeftCameraToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LeftCameraToolStripMenuItem.Click
        Dim leftCamera As New ConstrainedCamera(New CameraRestriction With {.RestrictionTemplate = CameraTag.Left})
        leftCamera.Target = New Vector3(0.0F, 0.0F, 0.0F)
        leftCamera.Position = New Vector3(-20.0F, 0.0F, 0.0F)
        leftCamera.Enabled = False
        leftCamera.AspectRatio = CSng(Viewer.Width / Viewer.Height)
        leftCamera.FieldOfView = CSng(Math.PI / 4)
        leftCamera.NearView = 1.0F
        leftCamera.FarView = 10000.0F

        NimbusScene.AddCamera(leftCamera, SelectedObjectTree)
    End Sub

    ''' <summary>
    ''' The right view mirrors the left one at X = +20.
    ''' </summary>
    Private Sub RightCameraToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RightCameraToolStripMenuItem.Click
        Dim rightCamera As New ConstrainedCamera(New CameraRestriction With {.RestrictionTemplate = CameraTag.Right})
        rightCamera.Target = New Vector3(0.0F, 0.0F, 0.0F)
        rightCamera.Position = New Vector3(20.0F, 0.0F, 0.0F)
        rightCamera.Enabled = False
        rightCamera.AspectRatio = CSng(Viewer.Width / Viewer.Height)
        rightCamera.FieldOfView = CSng(Math.PI / 4)
        rightCamera.NearView = 1.0F
        rightCamera.FarView = 10000.0F

        NimbusScene.AddCamera(rightCamera, SelectedObjectTree)
    End Sub

    ''' <summary>
    ''' The front view sits at Z = -20; the back view below uses Z = +20.
    ''' </summary>
    Private Sub FrontCameraToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FrontCameraToolStripMenuItem.Click
        Dim frontCamera As New ConstrainedCamera(New CameraRestriction With {.RestrictionTemplate = CameraTag.Front})
        frontCamera.Target = New Vector3(0.0F, 0.0F, 0.0F)
        frontCamera.Position = New Vector3(0.0F, 0.0F, -20.0F)
        frontCamera.Enabled = False
        frontCamera.AspectRatio = CSng(Viewer.Width / Viewer.Height)
        frontCamera.FieldOfView = CSng(Math.PI / 4)
        frontCamera.NearView = 1.0F
        frontCamera.FarView = 10000.0F

        NimbusScene.AddCamera(frontCamera, SelectedObjectTree)
    End Sub

    ''' <summary>
    ''' The back view sits at Z = +20, opposite the front camera.
    ''' </summary>
    Private Sub BackCameraToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BackCameraToolStripMenuItem.Click
        Dim backCamera As New ConstrainedCamera(New CameraRestriction With {.RestrictionTemplate = CameraTag.Back})
        backCamera.Target = New Vector3(0.0F, 0.0F, 0.0F)
        backCamera.Position = New Vector3(0.0F, 0.0F, 20.0F)
        backCamera.Enabled = False
        backCamera.AspectRatio = CSng(Viewer.Width / Viewer.Height)
        backCamera.FieldOfView = CSng(Math.PI / 4)
        backCamera.NearView = 1.0F
        backCamera.FarView = 10000.0F

        NimbusScene.AddCamera(backCamera, SelectedObjectTree)
    End Sub

    ''' <summary>
    ''' The bottom view sits at Y = -20, below the origin and aimed up at it.
    ''' </summary>
    Private Sub BottomCameraToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BottomCameraToolStripMenuItem.Click
        Dim bottomCamera As New ConstrainedCamera(New CameraRestriction With {.RestrictionTemplate = CameraTag.Bottom})
        bottomCamera.Target = New Vector3(0.0F, 0.0F, 0.0F)
        bottomCamera.Position = New Vector3(0.0F, -20.0F, 0.0F)
        bottomCamera.Enabled = False
        bottomCamera.AspectRatio = CSng(Viewer.Width / Viewer.Height)
        bottomCamera.FieldOfView = CSng(Math.PI / 4)
        bottomCamera.NearView = 1.0F
        bottomCamera.FarView = 10000.0F

        NimbusScene.AddCamera(bottomCamera, SelectedObjectTree)
    End Sub

    ''' <summary>
    ''' The first-person camera starts at (0, 2, 20), two units up and twenty along positive Z, with
    ''' no target set here. Like the other new cameras, it is added disabled.
    ''' </summary>
    Private Sub FirstPersonCameraToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FirstPersonCameraToolStripMenuItem.Click
        Dim newCamera As New FirstPersonCamera
        newCamera.Position = New Vector3(0.0F, 2.0F, 20.0F)
        newCamera.Enabled = False
        newCamera.AspectRatio = CSng(Viewer.Width / Viewer.Height)
        newCamera.FieldOfView = CSng(Math.PI / 4)
        newCamera.NearView = 1.0F
        newCamera.FarView = 10000.0F

        NimbusScene.AddCamera(newCamera, SelectedObjectTree)
    End Sub

#End Region

#Region "Light Object Event Handlers"

    ''' <summary>
    ''' Restores the selected light to fixed defaults chosen by its LightType. Only Directional and
    ''' Point are handled, so any other type is left as it is. Both cases set a range of 200 and an
    ''' Attenuation1 of 1, enable the light, rebuild its representation and then call Update.
    ''' </summary>
    Private Sub DefaultToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DefaultToolStripMenuItem.Click
        Select Case NimbusScene.Light(NimbusScene.SelectedObject).LightType
            Case Microsoft.DirectX.Direct3D.LightType.Directional
                ' A directional light gets a direction pointing down and toward negative Z, plus a
                ' gray diffuse color; a Direct3D directional light has no position to reset.
                NimbusScene.Light(NimbusScene.SelectedObject).Direction = New Vector3(0.0F, -10.0F, -5.0F)
                NimbusScene.Light(NimbusScene.SelectedObject).DiffuseColor = Color.Gray
                NimbusScene.Light(NimbusScene.SelectedObject).SpecularColor = Color.White
                NimbusScene.Light(NimbusScene.SelectedObject).Range = 200.0F
                NimbusScene.Light(NimbusScene.SelectedObject).Attenuation1 = 1.0F
                NimbusScene.Light(NimbusScene.SelectedObject).Enabled = True
                NimbusScene.Light(NimbusScene.SelectedObject).CreateLightRepresentation()
                NimbusScene.Light(NimbusScene.SelectedObject).Update()
            Case Microsoft.DirectX.Direct3D.LightType.Point
                ' A point light gets a position above the origin and toward positive Z, plus a
                ' white diffuse color; direction does not apply to a Direct3D point light.
                NimbusScene.Light(NimbusScene.SelectedObject).Position = New Vector3(0.0F, 10.0F, 5.0F)
                NimbusScene.Light(NimbusScene.SelectedObject).DiffuseColor = Color.White
                NimbusScene.Light(NimbusScene.SelectedObject).SpecularColor = Color.White
                NimbusScene.Light(NimbusScene.SelectedObject).Range = 200.0F
                NimbusScene.Light(NimbusScene.SelectedObject).Attenuation1 = 1.0F
                NimbusScene.Light(NimbusScene.SelectedObject).Enabled = True
                NimbusScene.Light(NimbusScene.SelectedObject).CreateLightRepresentation()
                NimbusScene.Light(NimbusScene.SelectedObject).Update()
        End Select
    End Sub

    ''' <summary>
    ''' Builds the new light's representation before handing it to the scene with the render core,
    ''' then marks the scene changed; no repaint is requested here.
    ''' </summary>
    Private Sub AddLightToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddLightToolStripMenuItem.Click
        Dim newLight As New Light
        newLight.CreateLightRepresentation()
        NimbusScene.AddLight(newLight, SelectedObjectTree, UIRender.Core)
        Modified = True
    End Sub

    ''' <summary>
    ''' Handles the TurnOffToolStripMenuItem click by deleting the selected object through
    ''' DeleteSelectedObject.
    ''' </summary>
    Private Sub RemoveLightMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TurnOffToolStripMenuItem.Click
        DeleteSelectedObject()
    End Sub

#End Region

#Region "Geometry Object Event Handlers"

    ''' <summary>
    ''' Merges all geometries into one mesh at index 0, cleaning bowtie faces first, then rebuilds
    ''' the object tree and bounding volumes for the result. The worker indicator starts before
    ''' anything else and stops in Finally, so every exit, whether early or by exception, ends it.
    ''' </summary>
    Private Sub GroupAllGeometryToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupAllGeometriesToolStripMenuItem.Click
        Dim report As String
        Dim ex As Exception
        Dim materialIndex As Integer
        Dim materialArrayIndex As Integer
        Dim materialName As String
        Dim materialNode As Integer
        Dim effectNode As Integer
        Dim effectParameterIndex As Integer
        Dim effectParameterName As String

        Try
            Assistant.StartWorker("Grouping Geometries", System.Threading.ThreadPriority.Lowest)

            ' With zero or one geometry there is nothing to merge; Exit Sub inside Try still runs
            ' the Finally block.
            If NimbusScene.GeometryCount <= 1 Then
                Exit Sub
            End If

            ' A Nothing report skips the check. A report starting with the bowtie message triggers
            ' a simplification clean of geometry 0 before any join.
            report = NimbusScene.Geometry(0).Validate()

            If report IsNot Nothing Then
                If report.StartsWith("D3DXValidMesh: A bowtie") Then
                    NimbusScene.Geometry(0).Clean(Microsoft.DirectX.Direct3D.CleanType.Simplification)
                End If
            End If

            ' This always merges the last geometry into index 0 and then removes it. Index 0 is
            ' never removed, and each successful pass lowers GeometryCount by one. An exception in
            ' a pass is caught and ends the grouping, leaving the remaining geometries in place.
            While NimbusScene.GeometryCount > 1
                Try
                    report = ""
                    ' Each pass validates the last geometry and, on a bowtie report, cleans it
                    ' before joining it into geometry 0.
                    report = NimbusScene.Geometry(NimbusScene.GeometryCount - 1).Validate()

                    If report IsNot Nothing Then
                        If report.StartsWith("D3DXValidMesh: A bowtie") Then
                            NimbusScene.Geometry(NimbusScene.GeometryCount - 1).Clean(Microsoft.DirectX.Direct3D.CleanType.Simplification)
                        End If
                    End If

                    NimbusScene.Geometry(0).Join(NimbusScene.Geometry(NimbusScene.GeometryCount - 1), True, True)
                    NimbusScene.RemoveObject(NimbusScene.GeometryCount - 1, NimbusScene.ObjectType.Geometry, Me.SelectedObjectTree)
                Catch ex
                    ' On failure, the geometries already merged stay merged, so the scene is
                    ' marked changed before leaving. The tree rebuild and bounding updates below
                    ' are skipped.
                    Me.Modified = True
                    Exit Sub
                End Try
            End While

            ' VB's = treats Nothing as equal to an empty string, so this test also catches a
            ' missing name and gives it the fallback name Geometry.
            If NimbusScene.Geometry(0).Name = "" Then
                NimbusScene.Geometry(0).Name = "Geometry"
            End If

            If NimbusScene.Geometry(0).Name Is Nothing Then
                NimbusScene.Geometry(0).Name = "Geometry"
            End If

            ' The Geometries branch is cleared and refilled with the single merged geometry. Its
            ' node is therefore child 0, which is why materialNode stays 0 below.
            Me.SelectedObjectTree.Nodes("Geometries").Nodes.Clear()
            MyScene.AddToObjectTree(Me.SelectedObjectTree.Nodes("Geometries"), NimbusScene.Geometry(0).Name, ObjectTreeNodeType.StaticGeometry)

            With NimbusScene.Geometry(0)
                materialNode = 0

                ' Each material gets a tree node under the geometry. An empty or missing name
                ' becomes Material plus the material's index, which is also written back to the
                ' material; for example, the third material with no name becomes Material2.
                For materialArrayIndex = 0 To .NumberOfMaterials - 1
                    materialName = ""

                    If .Material(materialArrayIndex).MaterialName = "" Then
                        materialName = "Material" & materialArrayIndex.ToString()
                        .Material(materialArrayIndex).MaterialName = materialName
                    ElseIf .Material(materialArrayIndex).MaterialName Is Nothing Then
                        materialName = "Material" & materialArrayIndex.ToString()
                        .Material(materialArrayIndex).MaterialName = materialName
                    Else
                        materialName = .Material(materialArrayIndex).MaterialName
                    End If

                    ' AddToObjectTree returns the index of the node it created, which is used next
                    ' to find the parent node for the effect.
                    materialIndex = MyScene.AddToObjectTree(Me.SelectedObjectTree.Nodes("Geometries").Nodes(materialNode), materialName, ObjectTreeNodeType.StaticGeometryMaterial)

                    ' Every material ends up with a named effect. A missing effect is replaced by
                    ' a new, disabled Effect so the tree always has an effect node to hold
                    ' parameters, and an empty name becomes Effect.
                    If .Material(materialArrayIndex).Effect IsNot Nothing Then
                        If .Material(materialArrayIndex).Effect.Name = "" Then
                            .Material(materialArrayIndex).Effect.Name = "Effect"
                        ElseIf .Material(materialArrayIndex).Effect.Name Is Nothing Then
                            .Material(materialArrayIndex).Effect.Name = "Effect"
                        End If
                    Else
                        .Material(materialArrayIndex).Effect = New Effect
                        .Material(materialArrayIndex).EffectEnabled = False

                        If .Material(materialArrayIndex).Effect.Name = "" Then
                            .Material(materialArrayIndex).Effect.Name = "Effect"
                        ElseIf .Material(materialArrayIndex).Effect.Name Is Nothing Then
                            .Material(materialArrayIndex).Effect.Name = "Effect"
                        End If
                    End If

                    effectNode = MyScene.AddToObjectTree(Me.SelectedObjectTree.Nodes("Geometries").Nodes(materialNode).Nodes(materialIndex), .Material(materialArrayIndex).Effect.Name, ObjectTreeNodeType.StaticGeometryEffect)

                    ' Each effect parameter is listed by its UIName, falling back to its Name when
                    ' UIName is Nothing or empty.
                    For effectParameterIndex = 0 To .Material(materialArrayIndex).Effect.Parameters.Count - 1
                        effectParameterName = ""

                        If .Material(materialArrayIndex).Effect.Parameters(effectParameterIndex).UIName Is Nothing Then
                            effectParameterName = .Material(materialArrayIndex).Effect.Parameters(effectParameterIndex).Name
                        ElseIf .Material(materialArrayIndex).Effect.Parameters(effectParameterIndex).UIName = "" Then
                            effectParameterName = .Material(materialArrayIndex).Effect.Parameters(effectParameterIndex).Name
                        Else
                            effectParameterName = .Material(materialArrayIndex).Effect.Parameters(effectParameterIndex).UIName
                        End If

                        MyScene.AddToObjectTree(Me.SelectedObjectTree.Nodes("Geometries").Nodes(materialNode).Nodes(materialIndex).Nodes(effectNode), effectParameterName, ObjectTreeNodeType.StaticGeometryEffectParameter)
                    Next 'effect parameter
                Next 'materials

                ' Bounds are recomputed for the whole mesh and for each subset, because the merged
                ' mesh now holds all the joined geometry.
                .ComputeBoundingBox()
                .ComputeBoundingSphere()
                .ComputeSubsetsBoundingBoxes()
                .ComputeSubsetsBoundingSphere()

            End With

            ' Organize runs on geometry 0 once the bounds are current, and then the scene is
            ' marked changed.
            NimbusScene.Organize(0, NimbusScene.ObjectType.Geometry)
            Me.Modified = True

        Finally
            Assistant.StopWorker()
        End Try
    End Sub

#End Region

#Region "Shading Mode Event Handler"

    ''' <summary>
    ''' The three shading handlers share one pattern. When the clicked item reads unchecked, the
    ''' handler looks for another checked shading item; if none is found, Gouraud solid is checked
    ''' and the core is switched to it, so the menu is not left without a choice. Otherwise the
    ''' clicked item's mode is applied and the other items, Points included, are cleared. The
    ''' setting is saved in every case.
    ''' </summary>
    Private Sub GouraudSolidStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GouraudSolidStripMenuItem.Click
        Dim enable As Boolean

        If GouraudSolidStripMenuItem.Checked = False Then

            If GouraudWireFrameToolStripMenuItem.Checked Then
                enable = True
            End If

            If FlatSolidShadingToolStripMenuItem.Checked Then
                enable = True
            End If

            If enable = False Then
                GouraudSolidStripMenuItem.Checked = True

                ' The mode and stored setting change only when the core is not already in Gouraud
                ' solid, so a repeated click writes nothing new.
                If UIRender.Core.ShadingMode <> ShadingMode.GourandShadedSolid Then
                    UIRender.Core.ShadingMode = ShadingMode.GourandShadedSolid
                    My.Settings.ShadingMode = 0
                End If
            End If

        Else
            UIRender.Core.ShadingMode = ShadingMode.GourandShadedSolid

            If GouraudWireFrameToolStripMenuItem.Checked Then
                GouraudWireFrameToolStripMenuItem.Checked = False
            End If

            If FlatSolidShadingToolStripMenuItem.Checked Then
                FlatSolidShadingToolStripMenuItem.Checked = False
            End If
            PointsToolStripMenuItem.Checked = False

            ' In all three handlers, the stored value 0 pairs with Gouraud solid.
            My.Settings.ShadingMode = 0
        End If

        My.Settings.Save()

    End Sub

    Private Sub GouraudWireFrameToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GouraudWireFrameToolStripMenuItem.Click
        Dim enable As Boolean

        ' Clearing wireframe with no other item checked falls back to Gouraud solid, not to
        ' wireframe.
        If GouraudWireFrameToolStripMenuItem.Checked = False Then

            If GouraudSolidStripMenuItem.Checked Then
                enable = True
            End If

            If FlatSolidShadingToolStripMenuItem.Checked Then
                enable = True
            End If

            If enable = False Then
                GouraudSolidStripMenuItem.Checked = True

                If UIRender.Core.ShadingMode <> ShadingMode.GourandShadedSolid Then
                    UIRender.Core.ShadingMode = ShadingMode.GourandShadedSolid
                    My.Settings.ShadingMode = 0
                End If
            End If
        Else
            ' Checking this item clears the others, Points included, so the items act as one
            ' exclusive choice.
            UIRender.Core.ShadingMode = ShadingMode.GouraudWireFrame
            My.Settings.ShadingMode = 1
            PointsToolStripMenuItem.Checked = False

            If GouraudSolidStripMenuItem.Checked Then
                GouraudSolidStripMenuItem.Checked = False
            End If

            If FlatSolidShadingToolStripMenuItem.Checked Then
                FlatSolidShadingToolStripMenuItem.Checked = False
            End If

        End If

        My.Settings.Save()

    End Sub

    Private Sub FlatSolidShadingToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FlatSolidShadingToolStripMenuItem.Click
        Dim enable As Boolean

        ' This uses the same fallback as the wireframe handler: with no other item checked,
        ' Gouraud solid is checked again.
        If FlatSolidShadingToolStripMenuItem.Checked = False Then

            If GouraudSolidStripMenuItem.Checked Then
                enable = True
            End If

            If GouraudWireFrameToolStripMenuItem.Checked Then
                enable = True
            End If

            If enable = False Then
                GouraudSolidStripMenuItem.Checked = True

                If UIRender.Core.ShadingMode <> ShadingMode.GourandShadedSolid Then
                    UIRender.Core.ShadingMode = ShadingMode.GourandShadedSolid
                    My.Settings.ShadingMode = 0
                End If
            End If
        Else
            UIRender.Core.ShadingMode = ShadingMode.FlatShadedSolid
            ' Flat shading is stored as 5, distinct from the 0 and 1 used for the other two
            ' choices.
            My.Settings.ShadingMode = 5
            PointsToolStripMenuItem.Checked = False

            If GouraudSolidStripMenuItem.Checked Then
                GouraudSolidStripMenuItem.Checked = False
            End If

            If GouraudWireFrameToolStripMenuItem.Checked Then
                GouraudWireFrameToolStripMenuItem.Checked = False
            End If

        End If

        My.Settings.Save()

    End Sub

#End Region

#Region "Statistics Event Handler"

    ''' <summary>
    ''' Sums vertex, triangle and byte counts over every geometry and shows them in a modal tool
    ''' window owned by this form. Bytes per geometry are bytes per vertex times vertex count; for
    ''' 1000 vertices of 32 bytes that is 32000 bytes, shown as 32000 / 1024 = 31.25 KB. With no
    ''' geometry the loop does not run and every total reads 0.
    ''' </summary>
    Private Sub ViewStatisticsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ViewStatisticsToolStripMenuItem.Click
        Dim vertices As Integer
        Dim triangle As Integer
        Dim bytes As Integer

        For index As Integer = 0 To NimbusScene.GeometryCount - 1
            vertices += NimbusScene.Geometry(index).NumberOfVertices 'vertex count
            triangle += NimbusScene.Geometry(index).NumberOfFaces 'triangle count
            bytes += NimbusScene.Geometry(index).NumberOfBytesPerVertex * NimbusScene.Geometry(index).NumberOfVertices
        Next

        Dim statisticsForm As New Form
        Dim statistics As New RichTextBox

        ' The disabled RichTextBox shows the lines as text the user cannot edit.
        statistics.Enabled = False
        statistics.Visible = True
        statistics.WordWrap = True
        statistics.Text = "Total number of vertices: " & vertices.ToString()
        statistics.Text &= ControlChars.NewLine & "Total number of triangles: " & triangle.ToString()
        statistics.Text &= ControlChars.NewLine & "Size in kilobytes: " & (bytes / 1024).ToString() & " KB"

        statisticsForm.Controls.Add(statistics)
        statisticsForm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
        statistics.Dock = System.Windows.Forms.DockStyle.Fill
        statisticsForm.Text = "Geometry Statistics"
        ' ShowDialog blocks until the window closes, and a form shown modally is not disposed on
        ' close, so it is disposed explicitly afterwards.
        statisticsForm.ShowDialog(Me)
        statisticsForm.Dispose()

    End Sub

#End Region

End Class
