' Provides the handlers behind the modeler's creation ribbon, and fills its material, effect,
' scene-effect and bone toolstrips from files on disk. Most creation buttons switch the shared
' MainForm into add-object mode and store the CreationType to build, and unchecking them returns
' MainForm to selection mode. The shape buttons also dock their option control above the
' ColorPicker in the right panel. The texture scanner and fog buttons act at once instead, adding
' geometry or fog straight into NimbusScene. PerformEffectPluggins builds one button per .fx or
' .bvh file, keeps the effect source or file path in its Tag, and wires it to a click handler that
' raises AddEffectMaterial, AddEffectScene or AddBones.
Imports System.IO
Imports NimbusModeler.Assistant
''' <summary>
''' Holds no scene data of its own: it reads and writes MainForm, NimbusScene and Globals, and hands
''' toolstrip choices out through the three events. AddEffectMaterial carries a button's display
''' name together with the effect source string read from an effect file.
''' </summary>
Public Class CreationPannel
    '---------------------------------------
    'EVENTS TO HANDLE EFFECTS
    '----------------------------------------
    Public Event AddEffectMaterial(ByVal EffectName As String, ByVal Effect As String)
    ''' <summary>
    ''' Raised by buttons built from the SceneEffects folder, with the same name and effect-source
    ''' pair as AddEffectMaterial.
    ''' </summary>
    Public Event AddEffectScene(ByVal EffectName As String, ByVal Effect As String)
    ''' <summary>
    ''' Raised by bone-template buttons; BonePath is the full path of a .bvh file in the Bones
    ''' folder, not its contents.
    ''' </summary>
    Public Event AddBones(ByVal BonePath As String)
    ''' <summary>
    ''' Shared click handler for every button built from the Materials and Misc folders, whichever
    ''' strip it landed on. The button's Text, set from a name annotation or the fallback name,
    ''' becomes EffectName, and its Tag holds the effect source.
    ''' </summary>
    Private Sub MaterialButtonClick(ByVal sender As Object, ByVal e As EventArgs)

        Dim Material As ToolStripButton = CType(sender, ToolStripButton)
        ' A button whose Tag is missing or empty raises nothing, so listeners only receive a
        ' nonempty effect string.
        If Material.Tag IsNot Nothing AndAlso CStr(Material.Tag) <> "" Then
            RaiseEvent AddEffectMaterial(Material.Text, CStr(Material.Tag))
        End If
        Material = Nothing
    End Sub
    ''' <summary>
    ''' Same as MaterialButtonClick but raises AddEffectScene; it is attached only to buttons from
    ''' the SceneEffects folder, which is what keeps scene effects apart from material effects.
    ''' </summary>
    Private Sub MaterialButton2Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim Material As ToolStripButton = CType(sender, ToolStripButton)
        If Material.Tag IsNot Nothing AndAlso CStr(Material.Tag) <> "" Then
            RaiseEvent AddEffectScene(Material.Text, CStr(Material.Tag))
        End If
        Material = Nothing
    End Sub

    ''' <summary>
    ''' Passes on the .bvh path stored in the button's Tag; an empty or missing Tag raises nothing.
    ''' </summary>
    Private Sub BoneButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim Bone As ToolStripButton = CType(sender, ToolStripButton)
        If Bone.Tag IsNot Nothing AndAlso CStr(Bone.Tag) <> "" Then
            RaiseEvent AddBones(CStr(Bone.Tag))
        End If
        Bone = Nothing
    End Sub


    '----------------------------------------
    'RIBBON EVENTS TO HANDLE CREATION
    '----------------------------------------------------------
    Private Sub CreateTriangleButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreateTriangleButton.Click
        ' Each shape button below follows this pattern. SelectionButton is unchecked first so
        ' selection is not shown as active next to a creation tool. The button's Checked state,
        ' read after the click, then decides between entering add-object mode and dropping back to
        ' selection.
        MainForm.SelectionButton.Checked = False
        If CreateTriangleButton.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.Triangle
            ' The option control gets tab index 0 and the ColorPicker 1, so keyboard focus reaches
            ' the shape's settings before its colour. Both are docked to the top, where docked
            ' controls stack instead of overlapping.
            MainForm.CreateTriangleControl.TabIndex = 0
            MainForm.ColorPicker.TabIndex = 1
            MainForm.CreateTriangleControl.Dock = DockStyle.Top
            MainForm.ColorPicker.Dock = DockStyle.Top
            MainForm.CreateTriangleControl.Visible = True
            MainForm.ColorPicker.Visible = True
        Else
            ' Unchecking returns to selection mode; this handler does not itself hide the option
            ' controls it showed.
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
    End Sub

    ''' <summary>
    ''' Same steps as the triangle handler, with Visible set before docking; the polygon control and
    ''' ColorPicker end in the same state.
    ''' </summary>
    Private Sub CreatePolygonButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreatePolygonButton.Click
        MainForm.SelectionButton.Checked = False
        If CreatePolygonButton.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.Polygon
            MainForm.CreatePolygonControl.Visible = True
            MainForm.CreatePolygonControl.TabIndex = 0
            MainForm.CreatePolygonControl.Dock = DockStyle.Top

            MainForm.ColorPicker.TabIndex = 1
            MainForm.ColorPicker.Dock = DockStyle.Top
            MainForm.ColorPicker.Visible = True
        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
    End Sub
    Private Sub CreateCircleButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreateCircleButton.Click
        MainForm.SelectionButton.Checked = False
        If CreateCircleButton.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.Circle
            MainForm.CreateCircleControl.TabIndex = 0
            MainForm.CreateCircleControl.Dock = DockStyle.Top
            MainForm.CreateCircleControl.Visible = True
            MainForm.ColorPicker.TabIndex = 1
            MainForm.ColorPicker.Dock = DockStyle.Top
            MainForm.ColorPicker.Visible = True
        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
    End Sub

    Private Sub CreatePlaneButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreatePlaneButton.Click
        MainForm.SelectionButton.Checked = False
        If CreatePlaneButton.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.Plane
            MainForm.CreatePlaneControl.TabIndex = 0
            MainForm.CreatePlaneControl.Dock = DockStyle.Top
            MainForm.CreatePlaneControl.Visible = True
            MainForm.ColorPicker.TabIndex = 1
            MainForm.ColorPicker.Dock = DockStyle.Top
            MainForm.ColorPicker.Visible = True

        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
    End Sub

    ''' <summary>
    ''' The box, cone, torus and sphere handlers repeat the triangle steps with their own option
    ''' control and CreationType.
    ''' </summary>
    Private Sub CreateBoxButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreateBoxButton.Click
        MainForm.SelectionButton.Checked = False
        If CreateBoxButton.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.Box
            MainForm.CreateBoxControl.TabIndex = 0
            MainForm.CreateBoxControl.Dock = DockStyle.Top
            MainForm.CreateBoxControl.Visible = True
            MainForm.ColorPicker.TabIndex = 1
            MainForm.ColorPicker.Dock = DockStyle.Top
            MainForm.ColorPicker.Visible = True


        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
    End Sub
    Private Sub CreateConeButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreateConeButton.Click
        MainForm.SelectionButton.Checked = False
        If CreateConeButton.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.Cone
            MainForm.CreateConeControl.TabIndex = 0
            MainForm.CreateConeControl.Dock = DockStyle.Top
            MainForm.CreateConeControl.Visible = True
            MainForm.ColorPicker.TabIndex = 1
            MainForm.ColorPicker.Dock = DockStyle.Top
            MainForm.ColorPicker.Visible = True

        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
    End Sub
    Private Sub CreateTorusButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreateTorusButton.Click
        MainForm.SelectionButton.Checked = False
        If CreateTorusButton.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.Torus
            MainForm.CreateTorusControl.TabIndex = 0
            MainForm.CreateTorusControl.Dock = DockStyle.Top
            MainForm.CreateTorusControl.Visible = True
            MainForm.ColorPicker.TabIndex = 1
            MainForm.ColorPicker.Dock = DockStyle.Top
            MainForm.ColorPicker.Visible = True

        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
    End Sub
    ''' <summary>
    ''' The cylinder button selects CreationType.Cylinder1, the one creation type here whose member
    ''' name differs from its button.
    ''' </summary>
    Private Sub CreateCylinderButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreateCylinderButton.Click
        MainForm.SelectionButton.Checked = False
        If CreateCylinderButton.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.Cylinder1
            MainForm.CreateCylinderControl.Visible = True
            MainForm.CreateCylinderControl.TabIndex = 0
            MainForm.CreateCylinderControl.Dock = DockStyle.Top
            MainForm.ColorPicker.TabIndex = 1
            MainForm.ColorPicker.Dock = DockStyle.Top
            MainForm.ColorPicker.Visible = True

        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
    End Sub
    Private Sub CreateSphereButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreateSphereButton.Click
        MainForm.SelectionButton.Checked = False
        If CreateSphereButton.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.Sphere
            MainForm.CreateSphereControl.TabIndex = 0
            MainForm.CreateSphereControl.Dock = DockStyle.Top
            MainForm.CreateSphereControl.Visible = True
            MainForm.ColorPicker.TabIndex = 1
            MainForm.ColorPicker.Dock = DockStyle.Top
            MainForm.ColorPicker.Visible = True

        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
    End Sub
    ''' <summary>
    ''' Text creation shows three controls instead of two: the text options, the font selector and
    ''' the ColorPicker, tab-ordered 0, 1 and 2.
    ''' </summary>
    Private Sub CreateTextButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreateTextButton.Click
        MainForm.SelectionButton.Checked = False
        If CreateTextButton.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.Text
            ' RightPanel layout is suspended while three controls change Dock and Visible, so the
            ' panel lays out once at ResumeLayout instead of after each change.
            MainForm.RightPanel.SuspendLayout()
            MainForm.CreateTextControl.TabIndex = 0
            MainForm.CreateTextControl.Dock = DockStyle.Top
            MainForm.CreateTextControl.Visible = True
            MainForm.FontSelector1.TabIndex = 1
            MainForm.FontSelector1.Dock = DockStyle.Top
            MainForm.FontSelector1.Visible = True

            MainForm.ColorPicker.TabIndex = 2
            MainForm.ColorPicker.Dock = DockStyle.Top
            MainForm.ColorPicker.Visible = True
            MainForm.RightPanel.ResumeLayout()
        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
    End Sub

    ''' <summary>
    ''' Unlike the shape buttons, terrain does not uncheck SelectionButton and shows only its own
    ''' tool, with no ColorPicker.
    ''' </summary>
    Private Sub CreateTerrain_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreateTerrainToolStrip.Click
        If CreateTerrainToolStrip.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.Terrain
            MainForm.TerrainCreationTool1.Visible = True
        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
    End Sub

    ''' <summary>
    ''' Sky follows the terrain pattern: mode, creation type and its tool panel, without touching
    ''' SelectionButton or the ColorPicker.
    ''' </summary>
    Private Sub CreateSkyToolStripButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreateSkyToolStripButton.Click
        If CreateSkyToolStripButton.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.Sky
            MainForm.CreateSkyTool.Visible = True
        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
    End Sub

    ''' <summary>
    ''' Acts at once instead of setting a creation mode. The user picks one texture, a
    ''' Nimbus.Scanner turns it into geometry, and that geometry is added to the scene under
    ''' MainForm.SelectedObjectTree.
    ''' </summary>
    Private Sub TextureScanner_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TextureScanner.Click
        ' MultipleTextures is a shared Assistant setting and is cleared just before LoadTexture
        ' from the same module; the check below still accepts only a result of exactly one path.
        Assistant.MultipleTextures = False
        Dim Textures As String() = Assistant.LoadTexture("Select a texture to Scann", "")
        ' A cancelled pick (Nothing) or any count other than one adds nothing and leaves Modified
        ' as it was.
        If Textures IsNot Nothing AndAlso Textures.Length = 1 Then

            ' The texture path is given both to the constructor and to Create.
            Dim Scanner As New Nimbus.Scanner(Textures(0), -1)
            Scanner.Create(Textures(0))
            Dim ScannerGeometry As Nimbus.Geometry = Scanner.ToGeometry
            NimbusScene.AddGeometry(ScannerGeometry, MainForm.SelectedObjectTree)
            ' The scanner is disposed only after ToGeometry and AddGeometry have used it.
            Scanner.Dispose()

            MainForm.Modified = True
        End If
        ' The viewport is repainted even when the pick was cancelled.
        MainForm.CorePaint()


    End Sub
    ''' <summary>
    ''' Adds one fog effect straight away and makes it the current selection, so the property grid
    ''' opens on it.
    ''' </summary>
    Private Sub AddFogStripButton2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AddFogStripButton2.Click
        ' Switches to selection mode first; the fog is then selected below rather than placed with
        ' the mouse.
        MainForm.ExitEditMode(EditingMode.SelectObject)

        Dim FogEffect As New Nimbus.Fog
        FogEffect.Create()
        NimbusScene.AddFog(FogEffect, MainForm.SelectedObjectTree)
        ' FogCount - 1 is the last fog in the scene, which is the one just added when AddFog
        ' appends. With one earlier fog, FogCount becomes 2 and the new fog is index 1.
        NimbusScene.SelectedObject = NimbusScene.FogCount - 1
        ' The object type is set together with the index, so the pair points into the fog list
        ' rather than another object list.
        NimbusScene.SelectedObjectType = 21
        ' The grid is given the fog object itself, read back from the scene by the same index.
        MainForm.SelectedObjectProperty.SelectedObject = NimbusScene.Fog(NimbusScene.SelectedObject)
    End Sub


    '********************************
    'Particle Effect
    '**********************************
    Private Sub FireEffectToolStripButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FireEffectToolStripButton.Click
        ' All five particle buttons share this body and set the same ParticleEffect creation type;
        ' which button was pressed is not recorded.
        If FireEffectToolStripButton.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.ParticleEffect
        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
        ' Modified is set on both branches, so unchecking the button also marks the document as
        ' changed.
        MainForm.Modified = True
    End Sub

    ''' <summary>
    ''' Copy of the handler above for the second particle button; the three after it are the same.
    ''' </summary>
    Private Sub FireEffectToolStripButton1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FireEffectToolStripButton1.Click
        If FireEffectToolStripButton1.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.ParticleEffect
        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
        MainForm.Modified = True
    End Sub

    Private Sub FireEffectToolStripButton2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FireEffectToolStripButton2.Click
        If FireEffectToolStripButton2.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.ParticleEffect
        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
        MainForm.Modified = True
    End Sub

    Private Sub FireEffectToolStripButton3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FireEffectToolStripButton3.Click
        If FireEffectToolStripButton3.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.ParticleEffect
        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
        MainForm.Modified = True
    End Sub

    Private Sub FireEffectToolStripButton4_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FireEffectToolStripButton4.Click
        If FireEffectToolStripButton4.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.ParticleEffect
        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
        MainForm.Modified = True
    End Sub

    Private Sub CreateSpriteToolTipButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreateSpriteToolTipButton.Click
        If CreateSpriteToolTipButton.Checked Then
            ' The sprite button unchecks SelectionButton only when turning on, while the shape
            ' buttons do it on every click.
            MainForm.SelectionButton.Checked = False

            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.Sprite

        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
        MainForm.Modified = True
    End Sub

    ''' <summary>
    ''' Animated sprites and billboards follow the particle pattern: mode, creation type, and
    ''' Modified set whichever way the button toggled.
    ''' </summary>
    Private Sub CreateAnimatedSprite_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreateAnimatedSprite.Click
        If CreateAnimatedSprite.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.AnimatedSprite

        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
        MainForm.Modified = True
    End Sub

    Private Sub CreateBillboard_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreateBillboard.Click
        If CreateBillboard.Checked Then
            MainForm.ExitEditMode(EditingMode.AddObject)
            MainForm.CreationType = CreationType.Billboard
        Else
            MainForm.ExitEditMode(EditingMode.SelectObject)

        End If
        MainForm.Modified = True
    End Sub
    ''' <summary>
    ''' Enters add-object mode with CreationType.Bone, by a different route when a skinned mesh is
    ''' selected.
    ''' </summary>
    Private Sub BoneTool_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BoneTool.Click
        If BoneTool.Checked Then
            ' With a skinned mesh selected, only Globals.EditMode is set and ExitEditMode is not
            ' called, so this handler leaves the scene selection as it is. Any other selection
            ' takes the usual ExitEditMode path.
            If NimbusScene.SelectedObjectType <> Nimbus.NimbusScene.ObjectType.SkinnedMesh Then
                MainForm.ExitEditMode(EditingMode.AddObject)
            Else
                Globals.EditMode = EditingMode.AddObject
            End If
            MainForm.CreationType = CreationType.Bone
        Else
            Globals.MainForm.ExitEditMode(EditingMode.SelectObject)
        End If
    End Sub

    ''' <summary>
    ''' Closes the form that directly contains the clicked button. A button whose text is exactly
    ''' "Ok" sets DialogResult.OK, and any other text sets Cancel; setting DialogResult before Close
    ''' lets a ShowDialog caller read the outcome.
    ''' </summary>
    Private Sub TextureGenerationHandler(ByVal sender As Object, ByVal e As EventArgs)
        If sender Is Nothing Then
            Exit Sub
        End If
        Try
            Dim Sender2 As Button = CType(sender, Button)

            If Not Sender2.Parent Is Nothing Then
                ' If the parent is a panel or another non-form container, this cast throws and the
                ' catch below turns the click into a no-op. A sender that is not a Button ends the
                ' same way at the cast above.
                Dim pForm As Form = CType(Sender2.Parent, Form)
                If Sender2.Text = "Ok" Then
                    pForm.DialogResult = Windows.Forms.DialogResult.OK
                    pForm.Close()
                Else
                    pForm.DialogResult = Windows.Forms.DialogResult.Cancel
                    pForm.Close()
                End If
            End If


        Catch ex As InvalidCastException
        End Try


    End Sub

    ''' <summary>
    ''' Performs the necessary actions to plugin new Particle Effect in the toolstrip.
    ''' </summary>
    Public Sub PerformEffectPluggins()
        ' Skipped in the Windows Forms designer. At run time four folders under the application
        ' directory are scanned in order: Materials, Misc, SceneEffects, then Bones.
        If Not DesignMode Then
            Dim EffectsFolder As DirectoryInfo
            Dim EffectFiles() As FileInfo

            Try
                ' A missing Materials folder makes GetFiles throw; the outer catch then ends this
                ' folder only, and the Misc folder is still scanned.
                EffectsFolder = New DirectoryInfo(My.Application.Info.DirectoryPath & "\Library\Effects\Materials")
                EffectFiles = EffectsFolder.GetFiles("*.fx")

                If EffectFiles Is Nothing Then
                    Exit Sub
                End If
                ' Each .fx file gets at most one button; a file whose effect fails to build is
                ' skipped before any handler is attached.
                For Each Effectfile As FileInfo In EffectFiles
                    Dim Material As New ToolStripButton
                    Material.Height = 33
                    Material.Width = 33
                    ' AutoSize is off so the 33 by 33 size holds and every button takes the same
                    ' square slot.
                    Material.AutoSize = False
                    Material.Text = ""
                    ' Only the image is drawn, so Text is not shown on the strip; it serves as the
                    ' tooltip and as the EffectName passed by MaterialButtonClick.
                    Material.DisplayStyle = ToolStripItemDisplayStyle.Image
                    Material.ToolTipText = "Material"
                    Material.BackColor = Color.Transparent
                    ' BuildAutomaticParameters is turned off before Create; the effect is built
                    ' here to read its source and annotations, and the button carries only the
                    ' source text.
                    Dim Eff As New Nimbus.Effect(Effectfile.FullName)
                    Try
                        Eff.BuildAutomaticParameters = False
                        Eff.Create()
                        ' The Tag takes the EffectString while the effect still exists, because
                        ' the effect is disposed at the end of this iteration.
                        Material.Tag = Eff.EffectString
                    Catch ex As Exception
                        ' On a failing Create the effect is disposed and the file is skipped, so
                        ' no button is made.
                        Eff.Dispose()
                        Continue For
                    End Try

                    Try
                        AddHandler Material.Click, AddressOf MaterialButtonClick
                        ' The name search runs only for SAS-compliant effects with parameters. It
                        ' inspects the first parameter whose semantic is Include and stops there,
                        ' whether or not a name was found on it.
                        If Eff.Parameters IsNot Nothing AndAlso Eff.IsSasCompliant Then
                            For i As Integer = 0 To Eff.Parameters.Count - 1
                                If Eff.Parameter(i).SemanticType = Nimbus.ParameterSemanticType.Include Then
                                    For n As Integer = 0 To Eff.Parameter(i).NumberOfAnnotations - 1
                                        ' Name and UIName match case-insensitively, and the first
                                        ' of either ends the annotation scan.
                                        If Eff.Parameters(i).Annotation(n).Name.ToLower = "name" Or _
                                            Eff.Parameters(i).Annotation(n).Name.ToLower = "uiname" Then
                                            ' A name annotation that is not a string, or has no
                                            ' value, ends the scan without a name, leaving the
                                            ' fallback below to apply.
                                            If Not Eff.Parameter(i).Annotation(n).ValueType = Nimbus.EffectParameterType.String OrElse _
                                                Eff.Parameter(i).Annotation(n).Value Is Nothing Then Exit For
                                            ' An empty name also keeps the fallback.
                                            If Not Eff.Parameter(i).Annotation(n).Value = "" Then
                                                Material.Text = CStr(Eff.Parameter(i).Annotation(n).Value)
                                                Material.ToolTipText = Material.Text
                                            End If
                                            Exit For 'No More neccesary
                                        End If
                                    Next
                                    Exit For
                                End If
                            Next
                        End If
                        ' Fallback naming: a file Metal.fx with no usable name annotation gets
                        ' Text "Material" and tooltip "Material:  Metal", so the event still
                        ' receives a name.
                        If Material.Text = "" Then
                            Material.Text = "Material"
                            Material.ToolTipText &= ":  " & Path.GetFileNameWithoutExtension(Effectfile.FullName)
                        End If
                        Dim EffectFileName As String = Path.GetFileNameWithoutExtension(Effectfile.FullName)
                        Dim Folder As String = Effectfile.DirectoryName & "\"
                        ' A preview image with the effect's base name is looked for in the same
                        ' folder, in the order .bmp, .png, .jpg; Metal.bmp wins over Metal.png.
                        If File.Exists(Folder & EffectFileName & ".bmp") Then
                            Dim LoadedBitmap As New Bitmap(Folder & EffectFileName & ".bmp")
                            ' The thumbnail is a separate 32 by 32 image, so the loaded bitmap can
                            ' be disposed right after, releasing its hold on the image file.
                            Material.Image = LoadedBitmap.GetThumbnailImage(32, 32, Nothing, Nothing)
                            LoadedBitmap.Dispose()
                            Material.ImageScaling = ToolStripItemImageScaling.SizeToFit
                        ElseIf File.Exists(Folder & EffectFileName & ".png") Then
                            Dim LoadedBitmap As New Bitmap(Folder & EffectFileName & ".png")
                            Material.Image = LoadedBitmap.GetThumbnailImage(32, 32, Nothing, Nothing)
                            LoadedBitmap.Dispose()
                            Material.ImageScaling = ToolStripItemImageScaling.SizeToFit
                        ElseIf File.Exists(Folder & EffectFileName & ".jpg") Then
                            Dim LoadedBitmap As New Bitmap(Folder & EffectFileName & ".jpg")
                            Material.Image = LoadedBitmap.GetThumbnailImage(32, 32, Nothing, Nothing)
                            LoadedBitmap.Dispose()
                            Material.ImageScaling = ToolStripItemImageScaling.SizeToFit
                        Else
                            ' With no preview file the built-in Material resource is used.
                            Material.Image = My.Resources.Material
                            Material.ImageScaling = ToolStripItemImageScaling.SizeToFit
                        End If
                        ' The button is added only after every step above succeeded; an exception
                        ' from image loading or annotations drops this button, and the loop goes
                        ' on to the next file.
                        MaterialsToolStrip.Items.Add(Material)
                    Catch ex As Exception
                    End Try
                    ' Disposed whether or not the button was added; only the source string in Tag
                    ' is kept.
                    Eff.Dispose()
                    Eff = Nothing
                Next
            Catch ex As Exception
            End Try

            'Load Effects in the default effect folder
            Try
                ' A file whose button fails, on a bad image file or a failing annotation read,
                ' gets no button; any other exception ends this folder only, and the scene
                ' effect and bone folders are still scanned.
                EffectsFolder = New DirectoryInfo(My.Application.Info.DirectoryPath & "\Library\Effects\Misc")
                EffectFiles = EffectsFolder.GetFiles("*.fx")
                If EffectFiles Is Nothing Then
                    Exit Sub
                End If

                ' Misc effects are built like Materials ones, with one addition: a "tab"
                ' annotation chooses the strip.
                For Each Effectfile As FileInfo In EffectFiles
                    Dim Material As New ToolStripButton
                    Material.Height = 33
                    Material.Width = 33
                    Material.AutoSize = False
                    Material.Text = ""
                    Material.DisplayStyle = ToolStripItemDisplayStyle.Image
                    Material.ToolTipText = "Material"
                    Material.BackColor = Color.Transparent
                    Dim Eff As New Nimbus.Effect(Effectfile.FullName)
                    Try
                        Eff.BuildAutomaticParameters = False
                        Eff.Create()
                        Material.Tag = Eff.EffectString
                    Catch ex As Exception
                        Eff.Dispose()
                        Continue For
                    End Try
                    Try
                        ' Tab stays empty unless an annotation sets it, and empty sends the button
                        ' to MaterialsToolStrip.
                        Dim Tab As String = ""

                        AddHandler Material.Click, AddressOf MaterialButtonClick
                        If Eff.Parameters IsNot Nothing AndAlso Eff.IsSasCompliant Then
                            For i As Integer = 0 To Eff.Parameters.Count - 1
                                If Eff.Parameter(i).SemanticType = Nimbus.ParameterSemanticType.Include Then
                                    For n As Integer = 0 To Eff.Parameter(i).NumberOfAnnotations - 1
                                        If Eff.Parameters(i).Annotation(n).Name.ToLower = "name" Or _
                                            Eff.Parameters(i).Annotation(n).Name.ToLower = "uiname" Then
                                            If Not Eff.Parameter(i).Annotation(n).ValueType = Nimbus.EffectParameterType.String OrElse _
                                                Eff.Parameter(i).Annotation(n).Value Is Nothing Then Exit For
                                            If Not Eff.Parameter(i).Annotation(n).Value = "" Then
                                                Material.Text = CStr(Eff.Parameter(i).Annotation(n).Value)
                                                Material.ToolTipText = Material.Text
                                            End If
                                            Exit For
                                        ElseIf Eff.Parameters(i).Annotation(n).Name.ToLower = "tab" Then
                                            ' Tab is read only from a string-typed annotation with
                                            ' a value. A name annotation ends the scan, so order
                                            ' matters: tab="effects" then name="Glow" puts Glow on
                                            ' the effects strip, while name="Glow" then
                                            ' tab="effects" leaves Tab empty and puts it on the
                                            ' materials strip.
                                            If Eff.Parameter(i).Annotation(n).ValueType = Nimbus.EffectParameterType.String Then
                                                If Not Eff.Parameter(i).Annotation(n).Value Is Nothing Then
                                                    Tab = CStr(Eff.Parameter(i).Annotation(n).Value)
                                                End If
                                            End If
                                        End If
                                    Next
                                    Exit For
                                End If
                            Next
                        End If
                        If Material.Text = "" Then
                            Material.Text = "Material"
                            Material.ToolTipText &= ":  " & Path.GetFileNameWithoutExtension(Effectfile.FullName)
                        End If
                        Dim EffectFileName As String = Path.GetFileNameWithoutExtension(Effectfile.FullName)
                        Dim Folder As String = Effectfile.DirectoryName & "\"
                        If File.Exists(Folder & EffectFileName & ".bmp") Then
                            Dim LoadedBitmap As New Bitmap(Folder & EffectFileName & ".bmp")
                            Material.Image = LoadedBitmap.GetThumbnailImage(32, 32, Nothing, Nothing)
                            LoadedBitmap.Dispose()
                            Material.ImageScaling = ToolStripItemImageScaling.SizeToFit
                        ElseIf File.Exists(Folder & EffectFileName & ".png") Then
                            Dim LoadedBitmap As New Bitmap(Folder & EffectFileName & ".png")
                            Material.Image = LoadedBitmap.GetThumbnailImage(32, 32, Nothing, Nothing)
                            LoadedBitmap.Dispose()
                            Material.ImageScaling = ToolStripItemImageScaling.SizeToFit
                        ElseIf File.Exists(Folder & EffectFileName & ".jpg") Then
                            Dim LoadedBitmap As New Bitmap(Folder & EffectFileName & ".jpg")
                            Material.Image = LoadedBitmap.GetThumbnailImage(32, 32, Nothing, Nothing)
                            LoadedBitmap.Dispose()
                            Material.ImageScaling = ToolStripItemImageScaling.SizeToFit
                        Else
                            Material.Image = My.Resources.Material
                            Material.ImageScaling = ToolStripItemImageScaling.SizeToFit
                        End If

                        ' Tab compares case-insensitively: "Material", "material" or empty go to
                        ' MaterialsToolStrip, "Effects" goes to CreateEffectsToolStrip, and any
                        ' other value leaves the button on no strip.
                        If Tab.ToLower = "material" Or Tab.ToLower = "" Then
                            MaterialsToolStrip.Items.Add(Material)
                        ElseIf Tab.ToLower = "effects" Then
                            ' Buttons on the effects strip still raise AddEffectMaterial, since
                            ' their click handler is MaterialButtonClick.
                            CreateEffectsToolStrip.Items.Add(Material)
                        End If
                    Catch ex As Exception
                    End Try

                    Eff.Dispose()
                    Eff = Nothing
                Next
            Catch ex As Exception
            End Try

            'Load Scene Effect in the scene Effect Folder
            Try
                ' Scene effects are built the same way but labelled "Scene Effect", go to
                ' SceneEffectsToolStrip, and are wired to MaterialButton2Click so they raise
                ' AddEffectScene.
                EffectsFolder = New DirectoryInfo(My.Application.Info.DirectoryPath & "\Library\Effects\SceneEffects")
                EffectFiles = EffectsFolder.GetFiles("*.fx")

                If EffectFiles Is Nothing Then
                    Exit Sub
                End If
                For Each Effectfile As FileInfo In EffectFiles

                    Dim Material As New ToolStripButton
                    Material.Height = 33
                    Material.Width = 33
                    Material.AutoSize = False
                    Material.Text = ""
                    Material.DisplayStyle = ToolStripItemDisplayStyle.Image
                    Material.ToolTipText = "Scene Effect"
                    Material.BackColor = Color.Transparent
                    Dim Eff As New Nimbus.Effect(Effectfile.FullName)
                    Try
                        Eff.BuildAutomaticParameters = False
                        Eff.Create()
                        Material.Tag = Eff.EffectString
                    Catch ex As Exception
                        Eff.Dispose()
                        Continue For
                    End Try

                    Try
                        AddHandler Material.Click, AddressOf MaterialButton2Click
                        If Eff.Parameters IsNot Nothing AndAlso Eff.IsSasCompliant Then
                            For i As Integer = 0 To Eff.Parameters.Count - 1
                                If Eff.Parameter(i).SemanticType = Nimbus.ParameterSemanticType.Include Then
                                    For n As Integer = 0 To Eff.Parameter(i).NumberOfAnnotations - 1
                                        If Eff.Parameters(i).Annotation(n).Name.ToLower = "name" Or _
                                            Eff.Parameters(i).Annotation(n).Name.ToLower = "uiname" Then
                                            If Not Eff.Parameter(i).Annotation(n).ValueType = Nimbus.EffectParameterType.String OrElse _
                                                Eff.Parameter(i).Annotation(n).Value Is Nothing Then Exit For
                                            If Not Eff.Parameter(i).Annotation(n).Value = "" Then
                                                Material.Text = CStr(Eff.Parameter(i).Annotation(n).Value)
                                                Material.ToolTipText = Material.Text
                                            End If
                                            Exit For
                                        End If
                                    Next
                                    Exit For
                                End If
                            Next
                        End If
                        If Material.Text = "" Then
                            ' Fallback name for an unnamed scene effect: Blur.fx gives tooltip
                            ' "Scene Effect:  Blur".
                            Material.Text = "Scene Effect"
                            Material.ToolTipText &= ":  " & Path.GetFileNameWithoutExtension(Effectfile.FullName)
                        End If
                        Dim EffectFileName As String = Path.GetFileNameWithoutExtension(Effectfile.FullName)
                        Dim Folder As String = Effectfile.DirectoryName & "\"
                        If File.Exists(Folder & EffectFileName & ".bmp") Then
                            Dim LoadedBitmap As New Bitmap(Folder & EffectFileName & ".bmp")
                            Material.Image = LoadedBitmap.GetThumbnailImage(32, 32, Nothing, Nothing)
                            LoadedBitmap.Dispose()
                            Material.ImageScaling = ToolStripItemImageScaling.SizeToFit
                        ElseIf File.Exists(Folder & EffectFileName & ".png") Then
                            Dim LoadedBitmap As New Bitmap(Folder & EffectFileName & ".png")
                            Material.Image = LoadedBitmap.GetThumbnailImage(32, 32, Nothing, Nothing)
                            LoadedBitmap.Dispose()
                            Material.ImageScaling = ToolStripItemImageScaling.SizeToFit
                        ElseIf File.Exists(Folder & EffectFileName & ".jpg") Then
                            Dim LoadedBitmap As New Bitmap(Folder & EffectFileName & ".jpg")
                            Material.Image = LoadedBitmap.GetThumbnailImage(32, 32, Nothing, Nothing)
                            LoadedBitmap.Dispose()
                            Material.ImageScaling = ToolStripItemImageScaling.SizeToFit
                        Else
                            ' Scene effects without a preview also use the Material resource
                            ' image.
                            Material.Image = My.Resources.Material
                            Material.ImageScaling = ToolStripItemImageScaling.SizeToFit
                        End If

                        SceneEffectsToolStrip.Items.Add(Material)
                    Catch ex As Exception
                    End Try

                    Eff.Dispose()
                    Eff = Nothing
                Next
            Catch ex As Exception
            End Try


            'Load Bones in the Bones Folder
            Try
                ' Bone templates are .bvh files; nothing is parsed here, and the button carries
                ' only the file path.
                EffectsFolder = New DirectoryInfo(My.Application.Info.DirectoryPath & "\Library\Bones\")
                EffectFiles = EffectsFolder.GetFiles("*.bvh")

                If EffectFiles Is Nothing Then
                    Exit Sub
                End If
                For Each Effectfile As FileInfo In EffectFiles

                    Dim Material As New ToolStripButton
                    Material.Height = 33
                    Material.Width = 33
                    Material.AutoSize = False
                    Material.Text = ""
                    Material.DisplayStyle = ToolStripItemDisplayStyle.Image
                    Material.ToolTipText = "Bone Template"
                    Material.BackColor = Color.Transparent
                    ' Tag is the full path, which BoneButton_Click passes on as BonePath; it is
                    ' set outside the Try, so it is filled for every listed file.
                    Material.Tag = Effectfile.FullName
                    Dim EffectFileName As String = Path.GetFileNameWithoutExtension(Effectfile.FullName)
                    AddHandler Material.Click, AddressOf BoneButton_Click
                    Dim Folder As String = Effectfile.DirectoryName & "\"
                    ' Only image loading and the add are guarded; a failure drops this button and
                    ' the loop moves to the next .bvh file.
                    Try
                        If File.Exists(Folder & EffectFileName & ".bmp") Then
                            Dim LoadedBitmap As New Bitmap(Folder & EffectFileName & ".bmp")
                            Material.Image = LoadedBitmap.GetThumbnailImage(32, 32, Nothing, Nothing)
                            LoadedBitmap.Dispose()
                            Material.ImageScaling = ToolStripItemImageScaling.SizeToFit
                        ElseIf File.Exists(Folder & EffectFileName & ".png") Then
                            Dim LoadedBitmap As New Bitmap(Folder & EffectFileName & ".png")
                            Material.Image = LoadedBitmap.GetThumbnailImage(32, 32, Nothing, Nothing)
                            LoadedBitmap.Dispose()
                            Material.ImageScaling = ToolStripItemImageScaling.SizeToFit
                        ElseIf File.Exists(Folder & EffectFileName & ".jpg") Then
                            Dim LoadedBitmap As New Bitmap(Folder & EffectFileName & ".jpg")
                            Material.Image = LoadedBitmap.GetThumbnailImage(32, 32, Nothing, Nothing)
                            LoadedBitmap.Dispose()
                            Material.ImageScaling = ToolStripItemImageScaling.SizeToFit
                        Else
                            Material.Image = My.Resources.Material
                            Material.ImageScaling = ToolStripItemImageScaling.SizeToFit
                        End If
                        AnimationCreationToolStrep.Items.Add(Material)
                    Catch ex As Exception
                    End Try
                Next
            Catch ex As Exception
            End Try

        End If
    End Sub

End Class
