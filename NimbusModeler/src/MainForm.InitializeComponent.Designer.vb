Partial Class MainForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Scene", 0, 0)
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Cameras", 1, 1)
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Lights", 4, 4)
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Static Geometry", 2, 2)
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Animations", 16, 16)
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Billboards", 6, 6)
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Particle Effects", 9, 9)
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Fog Effects", 10, 10)
        Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Sky Dome Collection", 15, 15)
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("HLSL", 11, 11)
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Effects", 5, 5, New System.Windows.Forms.TreeNode() {TreeNode7, TreeNode8, TreeNode9, TreeNode10})
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Sprites", 7, 7)
        Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("AnimatedSprites", 7, 7)
        Dim TreeNode14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("2D Objects", 8, 8, New System.Windows.Forms.TreeNode() {TreeNode12, TreeNode13})
        Dim TreeNode15 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Landscapes", 12, 12)
        Me.TopPanel = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel()
        Me.CreationPannel1 = New NimbusModeler.CreationPannel()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.OpenStripButton4 = New System.Windows.Forms.ToolStripButton()
        Me.SaveStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.PasteStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.CopyStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.CloneStripButton2 = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.SelectionButton = New System.Windows.Forms.ToolStripButton()
        Me.TranslateButton = New System.Windows.Forms.ToolStripButton()
        Me.RotateButton = New System.Windows.Forms.ToolStripButton()
        Me.ScaleButton = New System.Windows.Forms.ToolStripButton()
        Me.RotateAroundToolStripMenuItem = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.AllowKeys = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.CaptureScreenshotToolStrip = New System.Windows.Forms.ToolStripButton()
        Me.EdditingMenuStrip = New System.Windows.Forms.ToolStripButton()
        Me.MainFormMenuStrip = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NewSceneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UndoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RedoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ClearHistoryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TransformationsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ObjectCopiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InternalClippboardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CloneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CullModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CullFrontFacesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CullBackFacesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DissableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PreviewSceneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewModeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GouraudSolidStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FlatSolidShadingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GouraudWireFrameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PointsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisableAllMaterialsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PlugingsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RadianToDegreeConverterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NimbusHelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CheckForUpdatesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditModeLabel = New System.Windows.Forms.Label()
        Me.ProgressNotificationLable = New System.Windows.Forms.Label()
        Me.ProgressNotificationBar = New System.Windows.Forms.ProgressBar()
        Me.LeftPanel = New System.Windows.Forms.Panel()
        Me.MaterialEditor1 = New NimbusModeler.MaterialEditor()
        Me.SelectedObjectProperty = New System.Windows.Forms.PropertyGrid()
        Me.SelectedObjectTree = New System.Windows.Forms.TreeView()
        Me.SelectionTreeImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ViewerContainer = New System.Windows.Forms.Panel()
        Me.MatColor = New System.Windows.Forms.ColorDialog()
        Me.CameraMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SetAsCurrentViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RestoreCameraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RestoreCameraLensToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UpdateLensChangesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteCameraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnimationToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddKeyToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveKeyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AllCamerasMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddCameraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TrackBallCameraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FirstPersonCameraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TopCameraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LeftCameraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RightCameraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FrontCameraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BackCameraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BottomCameraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RestoreToDefaultToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AllLightsMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddLightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LightMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TurnOffToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DefaultToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AllGeometryMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.LoadGeometryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GroupAllGeometriesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ViewStatisticsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptimizeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FixBowtiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnableAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisableAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeometryMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EnableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetFocusToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.DropToFlorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScaleAndCenterGeometryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CenterGeometryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PlantOnToTerrainToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.SculpToolToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeformToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditGeometryVerticesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditVerticesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptimizeVerticesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WeldVerticesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveUnusedVerticesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FaceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditViewFacesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SmoothFacesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SimplifyFacesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SubdivideFromEdgeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TessellateNPatchesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ReverseFaceOrderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeometryNormalsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ComputeNormalsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NegateNormalsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NormalizeNormalsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditGeometryUVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditViewUVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GenerateSphericUVMapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SphericalWrapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BoxWrapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ConeMappingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.UVAttlasToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SphereMapping2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ResetUVToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptimizeGeometryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptimizeAttributeSortToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptimizeCompactToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptimizeStripeReorderToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptimizeVertexCachToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CleanBackFacesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ValidateGeometryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnimationToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddKeyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.SplitSubsetsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TextFileFormatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BinaryXFileFormatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.MaterialMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SubsetOptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditViewFacesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SimplifyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SimplifyVerticesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SmoothSubdivideToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteSubsetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MaterialMenuToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TransparencyFromMaterialToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteMaterialToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.IsInUseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TextureMenuToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TransparencyFromTextureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditVerticesMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RemoveSelectedVerticesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.JoinVerticesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WeldSelectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditFacesMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddVertexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddMaterialToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditViewFaceNormalsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveSelectedFacesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExtrudeSelectedFacesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.WeightToolToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RightPanel = New System.Windows.Forms.Panel()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.ID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VertexX = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VertexY = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VertexZ = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VertexTU = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.VERTEXTV = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Camera_Assistant1 = New NimbusModeler.Camera_Assistant()
        Me.MapBonesToSkin1 = New NimbusModeler.MapBonesToSkin()
        Me.ColorPicker = New NimbusModeler.ColorControl()
        Me.DeformGeometry1 = New NimbusModeler.DeformGeometry()
        Me.SculptTool = New NimbusModeler.SculptTool()
        Me.CreateSkyTool = New NimbusModeler.CreateSkyTool()
        Me.CreateTorusControl = New NimbusModeler.CreateTorusControl()
        Me.CreatePolygonControl = New NimbusModeler.CreatePolygonControl()
        Me.CreatePlaneControl = New NimbusModeler.CreatePlaneControl()
        Me.CreateTriangleControl = New NimbusModeler.CreateTriangleControl()
        Me.CreateSphereControl = New NimbusModeler.CreateSphereControl()
        Me.CreateCircleControl = New NimbusModeler.CreateCircleControl()
        Me.EditVertexWeightsOptions1 = New NimbusModeler.EditVertexWeightsOptions()
        Me.TerrainCreationTool1 = New NimbusModeler.TerrainCreationTool()
        Me.CreateCylinderControl = New NimbusModeler.CreateCylinderControl()
        Me.CreateTextControl = New NimbusModeler.CreateTextControl()
        Me.EffectParameterEditor1 = New NimbusModeler.EffectParameterEditor()
        Me.FontSelector1 = New NimbusModeler.FontSelector()
        Me.CreateConeControl = New NimbusModeler.CreateConeControl()
        Me.CreateBoxControl = New NimbusModeler.CreateBoxControl()
        Me.SpriteMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.LoadTextureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveSpriteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnimatedSpritesMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.LoadTexturesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveAnimatedSpriteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ParticleEngineMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RemoveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SceneMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.LoadSceneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveSceneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SceneInformationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PreviewToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.LoadEffectFromFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditEnviromentMapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MainFormToolTipProvider = New System.Windows.Forms.ToolTip(Me.components)
        Me.AllAnimationMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.LoadAnimationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportBVHFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TerrainMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SetTextureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BaseTextureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DetailedTexture1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DetailedTexture6ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetDetailTextureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetAsActiveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptimizeTerrainToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CompactToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.VertexCatchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScoolpTerrainToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FacesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SimplifyToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.TessellateNPatchesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.DrawTerrainCollisionMapToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.XFileTextToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OnlyPositionNormalTexturedInformationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportWithHeightInformationTexturesAndShaddersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.XFileCompressedToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.OnlyPositionNormalTexturedInformationToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportWithHeightInformationTexturesAndShaddersToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToGeoemtryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SkyContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SetAsActiveToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.InactivateToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditSkyTextureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BoneMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AddGeometryToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.GotoBindingPoseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EnabledToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CreateSkinnedMeshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnimationNormalsOptionMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ComputeAnimationNormalsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnimationSkinWeightsOptionsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditAnimationWeightsMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnimationSculpToolMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditAnimationVerticesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ApplyTransformationsToAnimationMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GeometryMenuToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DetachToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnimationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.KeyAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PositionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RotationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScaleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.KeySelectedBoneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AllToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.PositionToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.RotationToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScaleToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetBindingPoseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExportToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.XFileTextFormatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.XFileCompressedToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AllEffectsMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.LoadHLSLEffectFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddNewEffectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HLSLMenustrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.DeleteToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.BottomPanel = New System.Windows.Forms.Panel()
        Me.MousePos = New System.Windows.Forms.Label()
        Me.AnimationController = New NimbusModeler.CustumTrackBar()
        Me.SubdivideX4ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.TopPanel.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ToolStrip1.SuspendLayout()
        Me.MainFormMenuStrip.SuspendLayout()
        Me.LeftPanel.SuspendLayout()
        Me.CameraMenuStrip.SuspendLayout()
        Me.AllCamerasMenuStrip.SuspendLayout()
        Me.AllLightsMenuStrip.SuspendLayout()
        Me.LightMenuStrip.SuspendLayout()
        Me.AllGeometryMenuStrip.SuspendLayout()
        Me.GeometryMenuStrip.SuspendLayout()
        Me.MaterialMenuStrip.SuspendLayout()
        Me.EditVerticesMenuStrip.SuspendLayout()
        Me.EditFacesMenuStrip.SuspendLayout()
        Me.RightPanel.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SpriteMenuStrip.SuspendLayout()
        Me.AnimatedSpritesMenuStrip.SuspendLayout()
        Me.ParticleEngineMenuStrip.SuspendLayout()
        Me.SceneMenuStrip.SuspendLayout()
        Me.AllAnimationMenuStrip.SuspendLayout()
        Me.TerrainMenuStrip.SuspendLayout()
        Me.SkyContextMenuStrip.SuspendLayout()
        Me.BoneMenuStrip.SuspendLayout()
        Me.AllEffectsMenuStrip.SuspendLayout()
        Me.HLSLMenustrip.SuspendLayout()
        Me.BottomPanel.SuspendLayout()
        Me.SuspendLayout()
        'TopPanel
        Me.TopPanel.BackColor = System.Drawing.Color.Transparent
        Me.TopPanel.Controls.Add(Me.PictureBox1)
        Me.TopPanel.Controls.Add(Me.LinkLabel1)
        Me.TopPanel.Controls.Add(Me.CreationPannel1)
        Me.TopPanel.Controls.Add(Me.ToolStrip1)
        Me.TopPanel.Controls.Add(Me.MainFormMenuStrip)
        Me.TopPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.TopPanel.Location = New System.Drawing.Point(0, 0)
        Me.TopPanel.Name = "TopPanel"
        Me.TopPanel.Size = New System.Drawing.Size(1230, 132)
        Me.TopPanel.TabIndex = 0
        'PictureBox1
        Me.PictureBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BackgroundImage = My.Resources.Resources.ICO
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.PictureBox1.Location = New System.Drawing.Point(1204, 24)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(25, 24)
        Me.PictureBox1.TabIndex = 19
        Me.PictureBox1.TabStop = False
        'LinkLabel1
        Me.LinkLabel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LinkLabel1.AutoSize = True
        Me.LinkLabel1.Location = New System.Drawing.Point(1103, 27)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(95, 13)
        Me.LinkLabel1.TabIndex = 3
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "www.modeler-site.example"
        Me.MainFormToolTipProvider.SetToolTip(Me.LinkLabel1, "Link to our Home Page")
        'CreationPannel1
        Me.CreationPannel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CreationPannel1.Location = New System.Drawing.Point(0, 61)
        Me.CreationPannel1.Margin = New System.Windows.Forms.Padding(4)
        Me.CreationPannel1.Name = "CreationPannel1"
        Me.CreationPannel1.Size = New System.Drawing.Size(1230, 71)
        Me.CreationPannel1.TabIndex = 2
        'ToolStrip1
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(28, 28)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton2, Me.OpenStripButton4, Me.SaveStripButton2, Me.PasteStripButton2, Me.CopyStripButton2, Me.CloneStripButton2, Me.ToolStripSeparator4, Me.SelectionButton, Me.TranslateButton, Me.RotateButton, Me.ScaleButton, Me.RotateAroundToolStripMenuItem, Me.ToolStripSeparator6, Me.AllowKeys, Me.ToolStripSeparator1, Me.ToolStripButton1, Me.CaptureScreenshotToolStrip, Me.EdditingMenuStrip})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Margin = New System.Windows.Forms.Padding(2)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Padding = New System.Windows.Forms.Padding(4, 2, 2, 0)
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.ToolStrip1.Size = New System.Drawing.Size(1230, 37)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        'ToolStripButton2
        Me.ToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton2.Image = My.Resources.Resources.DocumentSmall
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(32, 32)
        Me.ToolStripButton2.Text = "ToolStripButton2"
        'OpenStripButton4
        Me.OpenStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OpenStripButton4.Image = My.Resources.Resources.OpenSmall
        Me.OpenStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenStripButton4.Name = "OpenStripButton4"
        Me.OpenStripButton4.Size = New System.Drawing.Size(32, 32)
        Me.OpenStripButton4.Text = "Opens Nimbus Scene Files."
        'SaveStripButton2
        Me.SaveStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveStripButton2.Image = My.Resources.Resources.SaveSmall
        Me.SaveStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveStripButton2.Margin = New System.Windows.Forms.Padding(2, 1, 0, 2)
        Me.SaveStripButton2.Name = "SaveStripButton2"
        Me.SaveStripButton2.Size = New System.Drawing.Size(32, 32)
        Me.SaveStripButton2.Text = "Saves Nimbus Scene Files."
        'PasteStripButton2
        Me.PasteStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PasteStripButton2.Image = My.Resources.Resources.PasteSmall
        Me.PasteStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PasteStripButton2.Name = "PasteStripButton2"
        Me.PasteStripButton2.Size = New System.Drawing.Size(32, 32)
        Me.PasteStripButton2.Text = "Paste"
        'CopyStripButton2
        Me.CopyStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CopyStripButton2.Image = My.Resources.Resources.CopySmall
        Me.CopyStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CopyStripButton2.Name = "CopyStripButton2"
        Me.CopyStripButton2.Size = New System.Drawing.Size(32, 32)
        Me.CopyStripButton2.Text = "Copies the selected object."
        'CloneStripButton2
        Me.CloneStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CloneStripButton2.Image = My.Resources.Resources.Clone
        Me.CloneStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CloneStripButton2.Name = "CloneStripButton2"
        Me.CloneStripButton2.Size = New System.Drawing.Size(32, 32)
        Me.CloneStripButton2.Text = "Clones the selected object."
        'ToolStripSeparator4
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 35)
        'SelectionButton
        Me.SelectionButton.Checked = True
        Me.SelectionButton.CheckOnClick = True
        Me.SelectionButton.CheckState = System.Windows.Forms.CheckState.Checked
        Me.SelectionButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SelectionButton.Image = My.Resources.Resources.Selection
        Me.SelectionButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SelectionButton.Name = "SelectionButton"
        Me.SelectionButton.Size = New System.Drawing.Size(32, 32)
        Me.SelectionButton.Text = "Select"
        Me.SelectionButton.ToolTipText = "Selection Mode (you can also press the escape key to enter this mode)"
        'TranslateButton
        Me.TranslateButton.AutoSize = False
        Me.TranslateButton.BackColor = System.Drawing.Color.Transparent
        Me.TranslateButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TranslateButton.CheckOnClick = True
        Me.TranslateButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TranslateButton.Image = My.Resources.Resources.Translate
        Me.TranslateButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TranslateButton.Margin = New System.Windows.Forms.Padding(4, 1, 2, 2)
        Me.TranslateButton.Name = "TranslateButton"
        Me.TranslateButton.Size = New System.Drawing.Size(32, 32)
        Me.TranslateButton.Text = "Translates the selected object."
        'RotateButton
        Me.RotateButton.AutoSize = False
        Me.RotateButton.BackColor = System.Drawing.Color.Transparent
        Me.RotateButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.RotateButton.CheckOnClick = True
        Me.RotateButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RotateButton.Image = My.Resources.Resources.RotationSmall
        Me.RotateButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RotateButton.Margin = New System.Windows.Forms.Padding(0, 1, 2, 2)
        Me.RotateButton.Name = "RotateButton"
        Me.RotateButton.Size = New System.Drawing.Size(32, 32)
        Me.RotateButton.Text = "Rotates the object around it's center."
        'ScaleButton
        Me.ScaleButton.AutoSize = False
        Me.ScaleButton.BackColor = System.Drawing.Color.Transparent
        Me.ScaleButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ScaleButton.CheckOnClick = True
        Me.ScaleButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ScaleButton.Image = My.Resources.Resources.Scale
        Me.ScaleButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ScaleButton.Margin = New System.Windows.Forms.Padding(0, 1, 2, 2)
        Me.ScaleButton.Name = "ScaleButton"
        Me.ScaleButton.Size = New System.Drawing.Size(32, 32)
        Me.ScaleButton.Text = "Scales the selected object."
        'RotateAroundToolStripMenuItem
        Me.RotateAroundToolStripMenuItem.CheckOnClick = True
        Me.RotateAroundToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RotateAroundToolStripMenuItem.Image = My.Resources.Resources.AutterRotSmall
        Me.RotateAroundToolStripMenuItem.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RotateAroundToolStripMenuItem.Name = "RotateAroundToolStripMenuItem"
        Me.RotateAroundToolStripMenuItem.Size = New System.Drawing.Size(32, 32)
        Me.RotateAroundToolStripMenuItem.Text = "Rotates the object around the distance from the center to its current position."
        Me.RotateAroundToolStripMenuItem.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        'ToolStripSeparator6
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(6, 35)
        'AllowKeys
        Me.AllowKeys.CheckOnClick = True
        Me.AllowKeys.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AllowKeys.Image = My.Resources.Resources.KeysSmall
        Me.AllowKeys.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AllowKeys.Name = "AllowKeys"
        Me.AllowKeys.Size = New System.Drawing.Size(32, 32)
        Me.AllowKeys.Text = "Enable Animation Key"
        'ToolStripSeparator1
        Me.ToolStripSeparator1.Margin = New System.Windows.Forms.Padding(1, 0, 0, 0)
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 35)
        Me.ToolStripSeparator1.Visible = False
        'ToolStripButton1
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = My.Resources.Resources.Film
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(32, 32)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        'CaptureScreenshotToolStrip
        Me.CaptureScreenshotToolStrip.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CaptureScreenshotToolStrip.Image = My.Resources.Resources.Camera1
        Me.CaptureScreenshotToolStrip.ImageTransparentColor = System.Drawing.Color.White
        Me.CaptureScreenshotToolStrip.Margin = New System.Windows.Forms.Padding(4, 1, 0, 2)
        Me.CaptureScreenshotToolStrip.Name = "CaptureScreenshotToolStrip"
        Me.CaptureScreenshotToolStrip.Size = New System.Drawing.Size(32, 32)
        Me.CaptureScreenshotToolStrip.Text = "Save Screen Shot of the current scene."
        'EdditingMenuStrip
        Me.EdditingMenuStrip.Checked = True
        Me.EdditingMenuStrip.CheckOnClick = True
        Me.EdditingMenuStrip.CheckState = System.Windows.Forms.CheckState.Checked
        Me.EdditingMenuStrip.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.EdditingMenuStrip.Image = My.Resources.Resources.edit
        Me.EdditingMenuStrip.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.EdditingMenuStrip.Margin = New System.Windows.Forms.Padding(80, 1, 0, 2)
        Me.EdditingMenuStrip.Name = "EdditingMenuStrip"
        Me.EdditingMenuStrip.Size = New System.Drawing.Size(32, 32)
        Me.EdditingMenuStrip.Text = "Editing"
        Me.EdditingMenuStrip.ToolTipText = "Unchecking this Option exit the current edit mode."
        Me.EdditingMenuStrip.Visible = False
        'MainFormMenuStrip
        Me.MainFormMenuStrip.BackColor = System.Drawing.SystemColors.MenuBar
        Me.MainFormMenuStrip.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MainFormMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.ViewToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MainFormMenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MainFormMenuStrip.Margin = New System.Windows.Forms.Padding(3)
        Me.MainFormMenuStrip.Name = "MainFormMenuStrip"
        Me.MainFormMenuStrip.Padding = New System.Windows.Forms.Padding(2, 2, 0, 2)
        Me.MainFormMenuStrip.ShowItemToolTips = True
        Me.MainFormMenuStrip.Size = New System.Drawing.Size(1230, 24)
        Me.MainFormMenuStrip.TabIndex = 0
        Me.MainFormMenuStrip.Text = "MenuStrip1"
        'FileToolStripMenuItem
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.NewSceneToolStripMenuItem, Me.ImportToolStripMenuItem, Me.ExportToolStripMenuItem, Me.SaveToolStripMenuItem, Me.SaveAsToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        'OpenToolStripMenuItem
        Me.OpenToolStripMenuItem.Image = My.Resources.Resources.OpenSmall
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.OpenToolStripMenuItem.Text = "Open Scene"
        Me.OpenToolStripMenuItem.ToolTipText = "Opens Nimbus Scene Files."
        'NewSceneToolStripMenuItem
        Me.NewSceneToolStripMenuItem.Image = My.Resources.Resources.DocumentSmall
        Me.NewSceneToolStripMenuItem.Name = "NewSceneToolStripMenuItem"
        Me.NewSceneToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.NewSceneToolStripMenuItem.Text = "New Scene"
        Me.NewSceneToolStripMenuItem.ToolTipText = "Creates a New empty Scene."
        'ImportToolStripMenuItem
        Me.ImportToolStripMenuItem.Image = My.Resources.Resources.ImportXSmall
        Me.ImportToolStripMenuItem.Name = "ImportToolStripMenuItem"
        Me.ImportToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.ImportToolStripMenuItem.Text = "Import Geometry"
        Me.ImportToolStripMenuItem.ToolTipText = "Imports Geometry  from X, OBJ and Nimbus Scene files."
        'ExportToolStripMenuItem
        Me.ExportToolStripMenuItem.Image = My.Resources.Resources.ExportXSmall
        Me.ExportToolStripMenuItem.Name = "ExportToolStripMenuItem"
        Me.ExportToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.ExportToolStripMenuItem.Text = "Export Geometry"
        Me.ExportToolStripMenuItem.ToolTipText = "Exports geometry to X File Format only."
        'SaveToolStripMenuItem
        Me.SaveToolStripMenuItem.Image = My.Resources.Resources.SaveSmall
        Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
        Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.SaveToolStripMenuItem.Text = "Save Scene"
        Me.SaveToolStripMenuItem.ToolTipText = "Saves a Copy of the scene."
        'SaveAsToolStripMenuItem
        Me.SaveAsToolStripMenuItem.Image = My.Resources.Resources.SaveAsSmall
        Me.SaveAsToolStripMenuItem.Name = "SaveAsToolStripMenuItem"
        Me.SaveAsToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.SaveAsToolStripMenuItem.Text = "Save As"
        'ExitToolStripMenuItem
        Me.ExitToolStripMenuItem.Image = My.Resources.Resources._exit
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        Me.ExitToolStripMenuItem.ToolTipText = "Exits the application."
        'EditToolStripMenuItem
        Me.EditToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UndoToolStripMenuItem, Me.RedoToolStripMenuItem, Me.ClearHistoryToolStripMenuItem, Me.CopyToolStripMenuItem, Me.PasteToolStripMenuItem, Me.DeleteToolStripMenuItem, Me.CloneToolStripMenuItem})
        Me.EditToolStripMenuItem.Name = "EditToolStripMenuItem"
        Me.EditToolStripMenuItem.Size = New System.Drawing.Size(39, 20)
        Me.EditToolStripMenuItem.Text = "&Edit"
        'UndoToolStripMenuItem
        Me.UndoToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.UndoToolStripMenuItem.Enabled = False
        Me.UndoToolStripMenuItem.Image = My.Resources.Resources.UndoSmall
        Me.UndoToolStripMenuItem.Name = "UndoToolStripMenuItem"
        Me.UndoToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Z), System.Windows.Forms.Keys)
        Me.UndoToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.UndoToolStripMenuItem.Text = "&Undo"
        'RedoToolStripMenuItem
        Me.RedoToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.RedoToolStripMenuItem.Enabled = False
        Me.RedoToolStripMenuItem.Image = My.Resources.Resources.RedoSmall
        Me.RedoToolStripMenuItem.Name = "RedoToolStripMenuItem"
        Me.RedoToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Y), System.Windows.Forms.Keys)
        Me.RedoToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.RedoToolStripMenuItem.Text = "&Redo"
        'ClearHistoryToolStripMenuItem
        Me.ClearHistoryToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TransformationsToolStripMenuItem, Me.ObjectCopiesToolStripMenuItem, Me.InternalClippboardToolStripMenuItem})
        Me.ClearHistoryToolStripMenuItem.Name = "ClearHistoryToolStripMenuItem"
        Me.ClearHistoryToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.ClearHistoryToolStripMenuItem.Text = "Clear History"
        'TransformationsToolStripMenuItem
        Me.TransformationsToolStripMenuItem.Name = "TransformationsToolStripMenuItem"
        Me.TransformationsToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.TransformationsToolStripMenuItem.Text = "Transformations"
        'ObjectCopiesToolStripMenuItem
        Me.ObjectCopiesToolStripMenuItem.Name = "ObjectCopiesToolStripMenuItem"
        Me.ObjectCopiesToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.ObjectCopiesToolStripMenuItem.Text = "All History"
        'InternalClippboardToolStripMenuItem
        Me.InternalClippboardToolStripMenuItem.Name = "InternalClippboardToolStripMenuItem"
        Me.InternalClippboardToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.InternalClippboardToolStripMenuItem.Text = "Clipboard"
        'CopyToolStripMenuItem
        Me.CopyToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.CopyToolStripMenuItem.Image = My.Resources.Resources.CopySmall
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.CopyToolStripMenuItem.Text = "Copy"
        Me.CopyToolStripMenuItem.ToolTipText = "Copies the selected Object/"
        'PasteToolStripMenuItem
        Me.PasteToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.PasteToolStripMenuItem.Image = My.Resources.Resources.PasteSmall
        Me.PasteToolStripMenuItem.Name = "PasteToolStripMenuItem"
        Me.PasteToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.PasteToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.PasteToolStripMenuItem.Text = "Paste"
        Me.PasteToolStripMenuItem.ToolTipText = "Pastes into the selected object."
        'DeleteToolStripMenuItem
        Me.DeleteToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.DeleteToolStripMenuItem.Image = My.Resources.Resources.editdelete
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        Me.DeleteToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Delete), System.Windows.Forms.Keys)
        Me.DeleteToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.DeleteToolStripMenuItem.Text = "Delete"
        Me.DeleteToolStripMenuItem.ToolTipText = "Removes an object from the scene."
        'CloneToolStripMenuItem
        Me.CloneToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.CloneToolStripMenuItem.Image = My.Resources.Resources.Clone
        Me.CloneToolStripMenuItem.Name = "CloneToolStripMenuItem"
        Me.CloneToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.CloneToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.CloneToolStripMenuItem.Text = "Clone"
        Me.CloneToolStripMenuItem.ToolTipText = "Clones the selected object."
        'ViewToolStripMenuItem
        Me.ViewToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.ViewToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CullModeToolStripMenuItem, Me.PreviewSceneToolStripMenuItem, Me.ViewModeToolStripMenuItem, Me.DisableAllMaterialsToolStripMenuItem})
        Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
        Me.ViewToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.ViewToolStripMenuItem.Text = "&View"
        'CullModeToolStripMenuItem
        Me.CullModeToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.CullModeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CullFrontFacesToolStripMenuItem, Me.CullBackFacesToolStripMenuItem, Me.DissableToolStripMenuItem})
        Me.CullModeToolStripMenuItem.Image = My.Resources.Resources.DisableVull
        Me.CullModeToolStripMenuItem.Name = "CullModeToolStripMenuItem"
        Me.CullModeToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.CullModeToolStripMenuItem.Text = "Cull Mode"
        Me.CullModeToolStripMenuItem.ToolTipText = "Select the scene culling method."
        'CullFrontFacesToolStripMenuItem
        Me.CullFrontFacesToolStripMenuItem.CheckOnClick = True
        Me.CullFrontFacesToolStripMenuItem.Image = My.Resources.Resources.karm_2
        Me.CullFrontFacesToolStripMenuItem.Name = "CullFrontFacesToolStripMenuItem"
        Me.CullFrontFacesToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.CullFrontFacesToolStripMenuItem.Text = "Cull Front Faces"
        Me.CullFrontFacesToolStripMenuItem.ToolTipText = "Culls the scene front faces (Not available when using a pure device)"
        'CullBackFacesToolStripMenuItem
        Me.CullBackFacesToolStripMenuItem.CheckOnClick = True
        Me.CullBackFacesToolStripMenuItem.Image = My.Resources.Resources.karm
        Me.CullBackFacesToolStripMenuItem.Name = "CullBackFacesToolStripMenuItem"
        Me.CullBackFacesToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.CullBackFacesToolStripMenuItem.Text = "Cull Back Faces"
        Me.CullBackFacesToolStripMenuItem.ToolTipText = "Culls the scene back faces (Not available when using a pure device)"
        'DissableToolStripMenuItem
        Me.DissableToolStripMenuItem.CheckOnClick = True
        Me.DissableToolStripMenuItem.Image = My.Resources.Resources.DisableVull
        Me.DissableToolStripMenuItem.Name = "DissableToolStripMenuItem"
        Me.DissableToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.DissableToolStripMenuItem.Text = "Dissable"
        Me.DissableToolStripMenuItem.ToolTipText = "Disables cullin."
        'PreviewSceneToolStripMenuItem
        Me.PreviewSceneToolStripMenuItem.Image = My.Resources.Resources.PreviewSmall
        Me.PreviewSceneToolStripMenuItem.Name = "PreviewSceneToolStripMenuItem"
        Me.PreviewSceneToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.PreviewSceneToolStripMenuItem.Text = "Preview Scene"
        Me.PreviewSceneToolStripMenuItem.ToolTipText = "Opens a Real time rendering window with a preview of the scene."
        'ViewModeToolStripMenuItem
        Me.ViewModeToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.ViewModeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GouraudSolidStripMenuItem, Me.FlatSolidShadingToolStripMenuItem, Me.GouraudWireFrameToolStripMenuItem, Me.PointsToolStripMenuItem})
        Me.ViewModeToolStripMenuItem.Image = My.Resources.Resources.SolidRendering
        Me.ViewModeToolStripMenuItem.Name = "ViewModeToolStripMenuItem"
        Me.ViewModeToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.ViewModeToolStripMenuItem.Text = "Shading Mode"
        Me.ViewModeToolStripMenuItem.ToolTipText = "Select a shading mode to use during rendering."
        'GouraudSolidStripMenuItem
        Me.GouraudSolidStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.GouraudSolidStripMenuItem.CheckOnClick = True
        Me.GouraudSolidStripMenuItem.Image = My.Resources.Resources.SolidRendering
        Me.GouraudSolidStripMenuItem.Name = "GouraudSolidStripMenuItem"
        Me.GouraudSolidStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.GouraudSolidStripMenuItem.Text = "Gouraud Solid"
        Me.GouraudSolidStripMenuItem.ToolTipText = "Applies Smooth Gouraud Shading to the scene."
        'FlatSolidShadingToolStripMenuItem
        Me.FlatSolidShadingToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.FlatSolidShadingToolStripMenuItem.CheckOnClick = True
        Me.FlatSolidShadingToolStripMenuItem.Image = My.Resources.Resources.FlatRendering
        Me.FlatSolidShadingToolStripMenuItem.Name = "FlatSolidShadingToolStripMenuItem"
        Me.FlatSolidShadingToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.FlatSolidShadingToolStripMenuItem.Text = "Flat Solid"
        Me.FlatSolidShadingToolStripMenuItem.ToolTipText = "Applies Frat shading to the scene."
        'GouraudWireFrameToolStripMenuItem
        Me.GouraudWireFrameToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.GouraudWireFrameToolStripMenuItem.CheckOnClick = True
        Me.GouraudWireFrameToolStripMenuItem.Image = My.Resources.Resources.WireFrameRendering
        Me.GouraudWireFrameToolStripMenuItem.Name = "GouraudWireFrameToolStripMenuItem"
        Me.GouraudWireFrameToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.GouraudWireFrameToolStripMenuItem.Text = "Wire Frame"
        Me.GouraudWireFrameToolStripMenuItem.ToolTipText = "Applies Wire Frame shading to the scene."
        'PointsToolStripMenuItem
        Me.PointsToolStripMenuItem.CheckOnClick = True
        Me.PointsToolStripMenuItem.Image = My.Resources.Resources.Point
        Me.PointsToolStripMenuItem.Name = "PointsToolStripMenuItem"
        Me.PointsToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.PointsToolStripMenuItem.Text = "Points"
        Me.PointsToolStripMenuItem.ToolTipText = "Draws only the scene vertices using the Gloval or local Render state point size."
        'DisableAllMaterialsToolStripMenuItem
        Me.DisableAllMaterialsToolStripMenuItem.CheckOnClick = True
        Me.DisableAllMaterialsToolStripMenuItem.Name = "DisableAllMaterialsToolStripMenuItem"
        Me.DisableAllMaterialsToolStripMenuItem.Size = New System.Drawing.Size(180, 22)
        Me.DisableAllMaterialsToolStripMenuItem.Text = "Disable All Materials"
        Me.DisableAllMaterialsToolStripMenuItem.ToolTipText = "Disables rendering geometry with materials, textures and effects, also rendering " & _
            "of particles, sky, fog and other effects become disabled."
        'ToolsToolStripMenuItem
        Me.ToolsToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OptionsToolStripMenuItem, Me.PlugingsToolStripMenuItem, Me.RadianToDegreeConverterToolStripMenuItem})
        Me.ToolsToolStripMenuItem.Name = "ToolsToolStripMenuItem"
        Me.ToolsToolStripMenuItem.Size = New System.Drawing.Size(48, 20)
        Me.ToolsToolStripMenuItem.Text = "&Tools"
        'OptionsToolStripMenuItem
        Me.OptionsToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.OptionsToolStripMenuItem.Image = My.Resources.Resources.Config
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.OptionsToolStripMenuItem.Text = "Options"
        Me.OptionsToolStripMenuItem.ToolTipText = "Opens the Nimbus Standard Edition Options pannel."
        'PlugingsToolStripMenuItem
        Me.PlugingsToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.PlugingsToolStripMenuItem.Enabled = False
        Me.PlugingsToolStripMenuItem.Image = My.Resources.Resources.Plugin
        Me.PlugingsToolStripMenuItem.Name = "PlugingsToolStripMenuItem"
        Me.PlugingsToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.PlugingsToolStripMenuItem.Text = "Plug-In Manager"
        'RadianToDegreeConverterToolStripMenuItem
        Me.RadianToDegreeConverterToolStripMenuItem.Image = My.Resources.Resources.ResizeSmall
        Me.RadianToDegreeConverterToolStripMenuItem.Name = "RadianToDegreeConverterToolStripMenuItem"
        Me.RadianToDegreeConverterToolStripMenuItem.Size = New System.Drawing.Size(207, 22)
        Me.RadianToDegreeConverterToolStripMenuItem.Text = "Degree/Radian Converter"
        'HelpToolStripMenuItem
        Me.HelpToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NimbusHelpToolStripMenuItem, Me.AboutToolStripMenuItem, Me.CheckForUpdatesToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        'NimbusHelpToolStripMenuItem
        Me.NimbusHelpToolStripMenuItem.Image = My.Resources.Resources.SymbolHelpSmall
        Me.NimbusHelpToolStripMenuItem.Name = "NimbusHelpToolStripMenuItem"
        Me.NimbusHelpToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.NimbusHelpToolStripMenuItem.Text = "Nimbus Help"
        'AboutToolStripMenuItem
        Me.AboutToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.AboutToolStripMenuItem.Image = My.Resources.Resources.ICO
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.AboutToolStripMenuItem.Text = "About"
        'CheckForUpdatesToolStripMenuItem
        Me.CheckForUpdatesToolStripMenuItem.Name = "CheckForUpdatesToolStripMenuItem"
        Me.CheckForUpdatesToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.CheckForUpdatesToolStripMenuItem.Text = "Check for Updates"
        'EditModeLabel
        Me.EditModeLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.EditModeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EditModeLabel.Location = New System.Drawing.Point(3, 119)
        Me.EditModeLabel.Name = "EditModeLabel"
        Me.EditModeLabel.Size = New System.Drawing.Size(525, 15)
        Me.EditModeLabel.TabIndex = 2
        Me.EditModeLabel.Text = "Edit Mode:"
        Me.EditModeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        'ProgressNotificationLable
        Me.ProgressNotificationLable.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ProgressNotificationLable.Location = New System.Drawing.Point(631, 119)
        Me.ProgressNotificationLable.Name = "ProgressNotificationLable"
        Me.ProgressNotificationLable.Size = New System.Drawing.Size(190, 13)
        Me.ProgressNotificationLable.TabIndex = 1
        Me.ProgressNotificationLable.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ProgressNotificationLable.Visible = False
        'ProgressNotificationBar
        Me.ProgressNotificationBar.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ProgressNotificationBar.Location = New System.Drawing.Point(821, 123)
        Me.ProgressNotificationBar.Name = "ProgressNotificationBar"
        Me.ProgressNotificationBar.Size = New System.Drawing.Size(242, 13)
        Me.ProgressNotificationBar.Step = 1
        Me.ProgressNotificationBar.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressNotificationBar.TabIndex = 0
        Me.ProgressNotificationBar.Visible = False
        'LeftPanel
        Me.LeftPanel.AutoScroll = True
        Me.LeftPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.LeftPanel.Controls.Add(Me.MaterialEditor1)
        Me.LeftPanel.Controls.Add(Me.SelectedObjectProperty)
        Me.LeftPanel.Controls.Add(Me.SelectedObjectTree)
        Me.LeftPanel.Dock = System.Windows.Forms.DockStyle.Left
        Me.LeftPanel.Location = New System.Drawing.Point(0, 132)
        Me.LeftPanel.Name = "LeftPanel"
        Me.LeftPanel.Padding = New System.Windows.Forms.Padding(2)
        Me.LeftPanel.Size = New System.Drawing.Size(218, 558)
        Me.LeftPanel.TabIndex = 5
        'MaterialEditor1
        Me.MaterialEditor1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MaterialEditor1.Caption = "Material Editor"
        Me.MaterialEditor1.DefaultTextureDirectory = Nothing
        Me.MaterialEditor1.Dock = System.Windows.Forms.DockStyle.Top
        Me.MaterialEditor1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaterialEditor1.Location = New System.Drawing.Point(2, 388)
        Me.MaterialEditor1.Name = "MaterialEditor1"
        Me.MaterialEditor1.Size = New System.Drawing.Size(197, 514)
        Me.MaterialEditor1.TabIndex = 2
        Me.MaterialEditor1.Visible = False
        'SelectedObjectProperty
        Me.SelectedObjectProperty.BackColor = System.Drawing.SystemColors.Control
        Me.SelectedObjectProperty.Dock = System.Windows.Forms.DockStyle.Top
        Me.SelectedObjectProperty.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SelectedObjectProperty.Location = New System.Drawing.Point(2, 195)
        Me.SelectedObjectProperty.Name = "SelectedObjectProperty"
        Me.SelectedObjectProperty.Size = New System.Drawing.Size(197, 193)
        Me.SelectedObjectProperty.TabIndex = 1
        Me.SelectedObjectProperty.ToolbarVisible = False
        Me.MainFormToolTipProvider.SetToolTip(Me.SelectedObjectProperty, "Enables the modification of objects properties.")
        'SelectedObjectTree
        Me.SelectedObjectTree.BackColor = System.Drawing.SystemColors.Window
        Me.SelectedObjectTree.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SelectedObjectTree.Dock = System.Windows.Forms.DockStyle.Top
        Me.SelectedObjectTree.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SelectedObjectTree.HideSelection = False
        Me.SelectedObjectTree.HotTracking = True
        Me.SelectedObjectTree.ImageIndex = 0
        Me.SelectedObjectTree.ImageList = Me.SelectionTreeImageList
        Me.SelectedObjectTree.ItemHeight = 28
        Me.SelectedObjectTree.LabelEdit = True
        Me.SelectedObjectTree.Location = New System.Drawing.Point(2, 2)
        Me.SelectedObjectTree.Name = "SelectedObjectTree"
        TreeNode1.ImageIndex = 0
        TreeNode1.Name = "Enviroment"
        TreeNode1.SelectedImageIndex = 0
        TreeNode1.Text = "Scene"
        TreeNode2.ImageIndex = 1
        TreeNode2.Name = "Cameras"
        TreeNode2.SelectedImageIndex = 1
        TreeNode2.Text = "Cameras"
        TreeNode3.ImageIndex = 4
        TreeNode3.Name = "Lights"
        TreeNode3.SelectedImageIndex = 4
        TreeNode3.Text = "Lights"
        TreeNode4.ImageIndex = 2
        TreeNode4.Name = "Geometries"
        TreeNode4.SelectedImageIndex = 2
        TreeNode4.Text = "Static Geometry"
        TreeNode5.ImageIndex = 16
        TreeNode5.Name = "Bones"
        TreeNode5.SelectedImageIndex = 16
        TreeNode5.Text = "Animations"
        TreeNode6.ImageIndex = 6
        TreeNode6.Name = "Billboards"
        TreeNode6.SelectedImageIndex = 6
        TreeNode6.Text = "Billboards"
        TreeNode7.ImageIndex = 9
        TreeNode7.Name = "Particle Effects"
        TreeNode7.SelectedImageIndex = 9
        TreeNode7.Text = "Particle Effects"
        TreeNode8.ImageIndex = 10
        TreeNode8.Name = "Fogs"
        TreeNode8.SelectedImageIndex = 10
        TreeNode8.Text = "Fog Effects"
        TreeNode9.ImageIndex = 15
        TreeNode9.Name = "Sky Dome Collection"
        TreeNode9.SelectedImageIndex = 15
        TreeNode9.Text = "Sky Dome Collection"
        TreeNode10.ImageIndex = 11
        TreeNode10.Name = "HLSL"
        TreeNode10.SelectedImageIndex = 11
        TreeNode10.Text = "HLSL"
        TreeNode11.ImageIndex = 5
        TreeNode11.Name = "Effects"
        TreeNode11.SelectedImageIndex = 5
        TreeNode11.Text = "Effects"
        TreeNode12.ImageIndex = 7
        TreeNode12.Name = "Sprites"
        TreeNode12.SelectedImageIndex = 7
        TreeNode12.Text = "Sprites"
        TreeNode13.ImageIndex = 7
        TreeNode13.Name = "AnimatedSprites"
        TreeNode13.SelectedImageIndex = 7
        TreeNode13.Text = "AnimatedSprites"
        TreeNode14.ImageIndex = 8
        TreeNode14.Name = "TwoDimensions"
        TreeNode14.SelectedImageIndex = 8
        TreeNode14.Text = "2D Objects"
        TreeNode15.ImageIndex = 12
        TreeNode15.Name = "Landscapes"
        TreeNode15.SelectedImageIndex = 12
        TreeNode15.Text = "Landscapes"
        Me.SelectedObjectTree.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3, TreeNode4, TreeNode5, TreeNode6, TreeNode11, TreeNode14, TreeNode15})
        Me.SelectedObjectTree.SelectedImageIndex = 0
        Me.SelectedObjectTree.ShowNodeToolTips = True
        Me.SelectedObjectTree.Size = New System.Drawing.Size(197, 193)
        Me.SelectedObjectTree.TabIndex = 0
        Me.MainFormToolTipProvider.SetToolTip(Me.SelectedObjectTree, "Enable the manipulation/selection of objects in the scene.")
        'SelectionTreeImageList
        Me.SelectionTreeImageList.ImageStream = CType(resources.GetObject("SelectionTreeImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SelectionTreeImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.SelectionTreeImageList.Images.SetKeyName(0, "Scene.png")
        Me.SelectionTreeImageList.Images.SetKeyName(1, "Camera.png")
        Me.SelectionTreeImageList.Images.SetKeyName(2, "Geometry.png")
        Me.SelectionTreeImageList.Images.SetKeyName(3, "Material.png")
        Me.SelectionTreeImageList.Images.SetKeyName(4, "lightSmall.png")
        Me.SelectionTreeImageList.Images.SetKeyName(5, "GeneralEffects.png")
        Me.SelectionTreeImageList.Images.SetKeyName(6, "Billboard (2).png")
        Me.SelectionTreeImageList.Images.SetKeyName(7, "Billboard.png")
        Me.SelectionTreeImageList.Images.SetKeyName(8, "display.png")
        Me.SelectionTreeImageList.Images.SetKeyName(9, "Fire1.png")
        Me.SelectionTreeImageList.Images.SetKeyName(10, "Fog.png")
        Me.SelectionTreeImageList.Images.SetKeyName(11, "FX.png")
        Me.SelectionTreeImageList.Images.SetKeyName(12, "Terrain.png")
        Me.SelectionTreeImageList.Images.SetKeyName(13, "Bone11.png")
        Me.SelectionTreeImageList.Images.SetKeyName(14, "Joint.png")
        Me.SelectionTreeImageList.Images.SetKeyName(15, "Untitled.png")
        Me.SelectionTreeImageList.Images.SetKeyName(16, "Animation.png")
        'ViewerContainer
        Me.ViewerContainer.AllowDrop = True
        Me.ViewerContainer.AutoScroll = True
        Me.ViewerContainer.AutoSize = True
        Me.ViewerContainer.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ViewerContainer.BackColor = System.Drawing.SystemColors.ControlDark
        Me.ViewerContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ViewerContainer.Location = New System.Drawing.Point(218, 132)
        Me.ViewerContainer.Name = "ViewerContainer"
        Me.ViewerContainer.Size = New System.Drawing.Size(804, 558)
        Me.ViewerContainer.TabIndex = 6
        'MatColor
        Me.MatColor.AnyColor = True
        Me.MatColor.Color = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.MatColor.FullOpen = True
        'CameraMenuStrip
        Me.CameraMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SetAsCurrentViewToolStripMenuItem, Me.RestoreCameraToolStripMenuItem, Me.RestoreCameraLensToolStripMenuItem, Me.UpdateLensChangesToolStripMenuItem, Me.DeleteCameraToolStripMenuItem, Me.AnimationToolStripMenuItem2})
        Me.CameraMenuStrip.Name = "CameraMenuStrip"
        Me.CameraMenuStrip.Size = New System.Drawing.Size(189, 136)
        'SetAsCurrentViewToolStripMenuItem
        Me.SetAsCurrentViewToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.SetAsCurrentViewToolStripMenuItem.Name = "SetAsCurrentViewToolStripMenuItem"
        Me.SetAsCurrentViewToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.SetAsCurrentViewToolStripMenuItem.Text = "Set Active Camera"
        'RestoreCameraToolStripMenuItem
        Me.RestoreCameraToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.RestoreCameraToolStripMenuItem.Name = "RestoreCameraToolStripMenuItem"
        Me.RestoreCameraToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.RestoreCameraToolStripMenuItem.Text = "Restore Camera"
        'RestoreCameraLensToolStripMenuItem
        Me.RestoreCameraLensToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.RestoreCameraLensToolStripMenuItem.Name = "RestoreCameraLensToolStripMenuItem"
        Me.RestoreCameraLensToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.RestoreCameraLensToolStripMenuItem.Text = "Restore Camera Lens"
        'UpdateLensChangesToolStripMenuItem
        Me.UpdateLensChangesToolStripMenuItem.Name = "UpdateLensChangesToolStripMenuItem"
        Me.UpdateLensChangesToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.UpdateLensChangesToolStripMenuItem.Text = "Update Lens Changes"
        'DeleteCameraToolStripMenuItem
        Me.DeleteCameraToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.DeleteCameraToolStripMenuItem.Name = "DeleteCameraToolStripMenuItem"
        Me.DeleteCameraToolStripMenuItem.Size = New System.Drawing.Size(188, 22)
        Me.DeleteCameraToolStripMenuItem.Text = "Remove"
        'AnimationToolStripMenuItem2
        Me.AnimationToolStripMenuItem2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddKeyToolStripMenuItem1, Me.RemoveKeyToolStripMenuItem})
        Me.AnimationToolStripMenuItem2.Name = "AnimationToolStripMenuItem2"
        Me.AnimationToolStripMenuItem2.Size = New System.Drawing.Size(188, 22)
        Me.AnimationToolStripMenuItem2.Text = "Animation"
        'AddKeyToolStripMenuItem1
        Me.AddKeyToolStripMenuItem1.Name = "AddKeyToolStripMenuItem1"
        Me.AddKeyToolStripMenuItem1.Size = New System.Drawing.Size(139, 22)
        Me.AddKeyToolStripMenuItem1.Text = "Add Key"
        'RemoveKeyToolStripMenuItem
        Me.RemoveKeyToolStripMenuItem.Name = "RemoveKeyToolStripMenuItem"
        Me.RemoveKeyToolStripMenuItem.Size = New System.Drawing.Size(139, 22)
        Me.RemoveKeyToolStripMenuItem.Text = "Remove Key"
        'AllCamerasMenuStrip
        Me.AllCamerasMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddCameraToolStripMenuItem, Me.RestoreToDefaultToolStripMenuItem})
        Me.AllCamerasMenuStrip.Name = "AllCamerasMenuStrip"
        Me.AllCamerasMenuStrip.Size = New System.Drawing.Size(169, 48)
        'AddCameraToolStripMenuItem
        Me.AddCameraToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.AddCameraToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TrackBallCameraToolStripMenuItem, Me.FirstPersonCameraToolStripMenuItem, Me.TopCameraToolStripMenuItem, Me.LeftCameraToolStripMenuItem, Me.RightCameraToolStripMenuItem, Me.FrontCameraToolStripMenuItem, Me.BackCameraToolStripMenuItem, Me.BottomCameraToolStripMenuItem})
        Me.AddCameraToolStripMenuItem.Name = "AddCameraToolStripMenuItem"
        Me.AddCameraToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.AddCameraToolStripMenuItem.Text = "Add Camera"
        'TrackBallCameraToolStripMenuItem
        Me.TrackBallCameraToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.TrackBallCameraToolStripMenuItem.Name = "TrackBallCameraToolStripMenuItem"
        Me.TrackBallCameraToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.TrackBallCameraToolStripMenuItem.Text = "Track Ball Camera"
        'FirstPersonCameraToolStripMenuItem
        Me.FirstPersonCameraToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.FirstPersonCameraToolStripMenuItem.Name = "FirstPersonCameraToolStripMenuItem"
        Me.FirstPersonCameraToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.FirstPersonCameraToolStripMenuItem.Text = "First Person Camera"
        'TopCameraToolStripMenuItem
        Me.TopCameraToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.TopCameraToolStripMenuItem.Name = "TopCameraToolStripMenuItem"
        Me.TopCameraToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.TopCameraToolStripMenuItem.Text = "Top Camera"
        'LeftCameraToolStripMenuItem
        Me.LeftCameraToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.LeftCameraToolStripMenuItem.Name = "LeftCameraToolStripMenuItem"
        Me.LeftCameraToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.LeftCameraToolStripMenuItem.Text = "Left Camera"
        'RightCameraToolStripMenuItem
        Me.RightCameraToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.RightCameraToolStripMenuItem.Name = "RightCameraToolStripMenuItem"
        Me.RightCameraToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.RightCameraToolStripMenuItem.Text = "Right Camera"
        'FrontCameraToolStripMenuItem
        Me.FrontCameraToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.FrontCameraToolStripMenuItem.Name = "FrontCameraToolStripMenuItem"
        Me.FrontCameraToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.FrontCameraToolStripMenuItem.Text = "Front Camera"
        'BackCameraToolStripMenuItem
        Me.BackCameraToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.BackCameraToolStripMenuItem.Name = "BackCameraToolStripMenuItem"
        Me.BackCameraToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.BackCameraToolStripMenuItem.Text = "Back Camera"
        'BottomCameraToolStripMenuItem
        Me.BottomCameraToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.BottomCameraToolStripMenuItem.Name = "BottomCameraToolStripMenuItem"
        Me.BottomCameraToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.BottomCameraToolStripMenuItem.Text = "Bottom Camera"
        'RestoreToDefaultToolStripMenuItem
        Me.RestoreToDefaultToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.RestoreToDefaultToolStripMenuItem.Name = "RestoreToDefaultToolStripMenuItem"
        Me.RestoreToDefaultToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.RestoreToDefaultToolStripMenuItem.Text = "Restore to Default"
        'AllLightsMenuStrip
        Me.AllLightsMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddLightToolStripMenuItem})
        Me.AllLightsMenuStrip.Name = "AllLightsMenuStrip"
        Me.AllLightsMenuStrip.Size = New System.Drawing.Size(127, 26)
        'AddLightToolStripMenuItem
        Me.AddLightToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.AddLightToolStripMenuItem.Image = My.Resources.Resources.AddlightSmall
        Me.AddLightToolStripMenuItem.Name = "AddLightToolStripMenuItem"
        Me.AddLightToolStripMenuItem.Size = New System.Drawing.Size(126, 22)
        Me.AddLightToolStripMenuItem.Text = "Add Light"
        'LightMenuStrip
        Me.LightMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TurnOffToolStripMenuItem, Me.DefaultToolStripMenuItem})
        Me.LightMenuStrip.Name = "LightMenuStrip"
        Me.LightMenuStrip.Size = New System.Drawing.Size(192, 48)
        'TurnOffToolStripMenuItem
        Me.TurnOffToolStripMenuItem.Image = My.Resources.Resources.editdelete
        Me.TurnOffToolStripMenuItem.Name = "TurnOffToolStripMenuItem"
        Me.TurnOffToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.TurnOffToolStripMenuItem.Text = "Delete Light"
        'DefaultToolStripMenuItem
        Me.DefaultToolStripMenuItem.Name = "DefaultToolStripMenuItem"
        Me.DefaultToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.DefaultToolStripMenuItem.Text = "Restore Default Values"
        'AllGeometryMenuStrip
        Me.AllGeometryMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadGeometryToolStripMenuItem, Me.GroupAllGeometriesToolStripMenuItem, Me.ViewStatisticsToolStripMenuItem, Me.OptimizeToolStripMenuItem, Me.EnableAllToolStripMenuItem, Me.DisableAllToolStripMenuItem})
        Me.AllGeometryMenuStrip.Name = "AllGeometryMenuStrip"
        Me.AllGeometryMenuStrip.Size = New System.Drawing.Size(188, 136)
        'LoadGeometryToolStripMenuItem
        Me.LoadGeometryToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.LoadGeometryToolStripMenuItem.Image = My.Resources.Resources.ImportXSmall
        Me.LoadGeometryToolStripMenuItem.Name = "LoadGeometryToolStripMenuItem"
        Me.LoadGeometryToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.LoadGeometryToolStripMenuItem.Text = "Load Geometry"
        'GroupAllGeometriesToolStripMenuItem
        Me.GroupAllGeometriesToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.GroupAllGeometriesToolStripMenuItem.Name = "GroupAllGeometriesToolStripMenuItem"
        Me.GroupAllGeometriesToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.GroupAllGeometriesToolStripMenuItem.Text = "Group All Geometries"
        'ViewStatisticsToolStripMenuItem
        Me.ViewStatisticsToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.ViewStatisticsToolStripMenuItem.Name = "ViewStatisticsToolStripMenuItem"
        Me.ViewStatisticsToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.ViewStatisticsToolStripMenuItem.Text = "View Statistics"
        'OptimizeToolStripMenuItem
        Me.OptimizeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem2, Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.ToolStripMenuItem5, Me.ToolStripMenuItem6, Me.FixBowtiesToolStripMenuItem})
        Me.OptimizeToolStripMenuItem.Name = "OptimizeToolStripMenuItem"
        Me.OptimizeToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.OptimizeToolStripMenuItem.Text = "Optimize"
        'ToolStripMenuItem2
        Me.ToolStripMenuItem2.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(199, 22)
        Me.ToolStripMenuItem2.Text = "Optimize Vertex Cache"
        Me.ToolStripMenuItem2.ToolTipText = "Reorders faces to increase the cache hit rate of vertex caches."
        'ToolStripMenuItem3
        Me.ToolStripMenuItem3.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(199, 22)
        Me.ToolStripMenuItem3.Text = "Optimize Attribute Sort"
        Me.ToolStripMenuItem3.ToolTipText = "Reorders faces to optimize for fewer attribute bundle state changes and enhanced" & _
            " DrawSubset performance."
        'ToolStripMenuItem4
        Me.ToolStripMenuItem4.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(199, 22)
        Me.ToolStripMenuItem4.Text = "Optimize Compact"
        Me.ToolStripMenuItem4.ToolTipText = "Reorders faces to remove unused vertices and faces."
        'ToolStripMenuItem5
        Me.ToolStripMenuItem5.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(199, 22)
        Me.ToolStripMenuItem5.Text = "Optimize Stripe Reorder"
        Me.ToolStripMenuItem5.ToolTipText = "Reorders faces to maximize the length of adjacent triangles."
        'ToolStripMenuItem6
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(199, 22)
        Me.ToolStripMenuItem6.Text = "Clean Back Faces"
        'FixBowtiesToolStripMenuItem
        Me.FixBowtiesToolStripMenuItem.Name = "FixBowtiesToolStripMenuItem"
        Me.FixBowtiesToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.FixBowtiesToolStripMenuItem.Text = "Fix Bowties"
        'EnableAllToolStripMenuItem
        Me.EnableAllToolStripMenuItem.Name = "EnableAllToolStripMenuItem"
        Me.EnableAllToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.EnableAllToolStripMenuItem.Text = "Enable All"
        'DisableAllToolStripMenuItem
        Me.DisableAllToolStripMenuItem.Name = "DisableAllToolStripMenuItem"
        Me.DisableAllToolStripMenuItem.Size = New System.Drawing.Size(187, 22)
        Me.DisableAllToolStripMenuItem.Text = "Disable All"
        'GeometryMenuStrip
        Me.GeometryMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EnableToolStripMenuItem, Me.SetFocusToolStripMenuItem, Me.ToolStripSeparator3, Me.DropToFlorToolStripMenuItem, Me.ScaleAndCenterGeometryToolStripMenuItem, Me.CenterGeometryToolStripMenuItem, Me.PlantOnToTerrainToolStripMenuItem, Me.ToolStripSeparator2, Me.SculpToolToolStripMenuItem, Me.DeformToolStripMenuItem, Me.EditGeometryVerticesToolStripMenuItem, Me.FaceToolStripMenuItem, Me.GeometryNormalsToolStripMenuItem, Me.EditGeometryUVToolStripMenuItem, Me.OptimizeGeometryToolStripMenuItem, Me.ValidateGeometryToolStripMenuItem, Me.AnimationToolStripMenuItem1, Me.ToolStripSeparator5, Me.SplitSubsetsToolStripMenuItem, Me.ExportToolStripMenuItem1, Me.DeleteToolStripMenuItem1})
        Me.GeometryMenuStrip.Name = "GeometryMenuStrip"
        Me.GeometryMenuStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.GeometryMenuStrip.Size = New System.Drawing.Size(194, 440)
        'EnableToolStripMenuItem
        Me.EnableToolStripMenuItem.Name = "EnableToolStripMenuItem"
        Me.EnableToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.EnableToolStripMenuItem.Text = "Enable"
        'SetFocusToolStripMenuItem
        Me.SetFocusToolStripMenuItem.Name = "SetFocusToolStripMenuItem"
        Me.SetFocusToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.SetFocusToolStripMenuItem.Text = "Set Focus"
        'ToolStripSeparator3
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(190, 6)
        'DropToFlorToolStripMenuItem
        Me.DropToFlorToolStripMenuItem.Name = "DropToFlorToolStripMenuItem"
        Me.DropToFlorToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.DropToFlorToolStripMenuItem.Text = "Drop to Floor"
        'ScaleAndCenterGeometryToolStripMenuItem
        Me.ScaleAndCenterGeometryToolStripMenuItem.Name = "ScaleAndCenterGeometryToolStripMenuItem"
        Me.ScaleAndCenterGeometryToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.ScaleAndCenterGeometryToolStripMenuItem.Text = "Scale Geometry "
        Me.ScaleAndCenterGeometryToolStripMenuItem.ToolTipText = "Scales Geometry to have a radius of One Unit"
        'CenterGeometryToolStripMenuItem
        Me.CenterGeometryToolStripMenuItem.Name = "CenterGeometryToolStripMenuItem"
        Me.CenterGeometryToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.CenterGeometryToolStripMenuItem.Text = "Center Geometry"
        'PlantOnToTerrainToolStripMenuItem
        Me.PlantOnToTerrainToolStripMenuItem.Enabled = False
        Me.PlantOnToTerrainToolStripMenuItem.Name = "PlantOnToTerrainToolStripMenuItem"
        Me.PlantOnToTerrainToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.PlantOnToTerrainToolStripMenuItem.Text = "Plant on to Terrain"
        'ToolStripSeparator2
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(190, 6)
        'SculpToolToolStripMenuItem
        Me.SculpToolToolStripMenuItem.CheckOnClick = True
        Me.SculpToolToolStripMenuItem.Name = "SculpToolToolStripMenuItem"
        Me.SculpToolToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.SculpToolToolStripMenuItem.Text = "Sculpt Tool"
        'DeformToolStripMenuItem
        Me.DeformToolStripMenuItem.CheckOnClick = True
        Me.DeformToolStripMenuItem.Name = "DeformToolStripMenuItem"
        Me.DeformToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.DeformToolStripMenuItem.Text = "Deform"
        'EditGeometryVerticesToolStripMenuItem
        Me.EditGeometryVerticesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditVerticesToolStripMenuItem, Me.OptimizeVerticesToolStripMenuItem, Me.ApplToolStripMenuItem})
        Me.EditGeometryVerticesToolStripMenuItem.Name = "EditGeometryVerticesToolStripMenuItem"
        Me.EditGeometryVerticesToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.EditGeometryVerticesToolStripMenuItem.Text = "Vertices"
        'EditVerticesToolStripMenuItem
        Me.EditVerticesToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.EditVerticesToolStripMenuItem.CheckOnClick = True
        Me.EditVerticesToolStripMenuItem.Image = My.Resources.Resources.edit
        Me.EditVerticesToolStripMenuItem.Name = "EditVerticesToolStripMenuItem"
        Me.EditVerticesToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.EditVerticesToolStripMenuItem.Text = "Edit Vertices"
        'OptimizeVerticesToolStripMenuItem
        Me.OptimizeVerticesToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.OptimizeVerticesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WeldVerticesToolStripMenuItem1, Me.RemoveUnusedVerticesToolStripMenuItem})
        Me.OptimizeVerticesToolStripMenuItem.Name = "OptimizeVerticesToolStripMenuItem"
        Me.OptimizeVerticesToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.OptimizeVerticesToolStripMenuItem.Text = "Optimize Vertices"
        'WeldVerticesToolStripMenuItem1
        Me.WeldVerticesToolStripMenuItem1.BackColor = System.Drawing.SystemColors.Control
        Me.WeldVerticesToolStripMenuItem1.Name = "WeldVerticesToolStripMenuItem1"
        Me.WeldVerticesToolStripMenuItem1.Size = New System.Drawing.Size(204, 22)
        Me.WeldVerticesToolStripMenuItem1.Text = "Merge Vertices (Weld)"
        'RemoveUnusedVerticesToolStripMenuItem
        Me.RemoveUnusedVerticesToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.RemoveUnusedVerticesToolStripMenuItem.Enabled = False
        Me.RemoveUnusedVerticesToolStripMenuItem.Name = "RemoveUnusedVerticesToolStripMenuItem"
        Me.RemoveUnusedVerticesToolStripMenuItem.Size = New System.Drawing.Size(204, 22)
        Me.RemoveUnusedVerticesToolStripMenuItem.Text = "Remove Unused Vertices"
        'ApplToolStripMenuItem
        Me.ApplToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.ApplToolStripMenuItem.Name = "ApplToolStripMenuItem"
        Me.ApplToolStripMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.ApplToolStripMenuItem.Text = "Apply Transformations"
        'FaceToolStripMenuItem
        Me.FaceToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditViewFacesToolStripMenuItem, Me.SmoothFacesToolStripMenuItem, Me.SimplifyFacesToolStripMenuItem, Me.SubdivideFromEdgeToolStripMenuItem, Me.ReverseFaceOrderToolStripMenuItem})
        Me.FaceToolStripMenuItem.Image = My.Resources.Resources.Faces
        Me.FaceToolStripMenuItem.Name = "FaceToolStripMenuItem"
        Me.FaceToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.FaceToolStripMenuItem.Text = "Faces"
        'EditViewFacesToolStripMenuItem
        Me.EditViewFacesToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.EditViewFacesToolStripMenuItem.CheckOnClick = True
        Me.EditViewFacesToolStripMenuItem.Image = My.Resources.Resources.edit
        Me.EditViewFacesToolStripMenuItem.Name = "EditViewFacesToolStripMenuItem"
        Me.EditViewFacesToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.EditViewFacesToolStripMenuItem.Text = "Edit/View Faces"
        'SmoothFacesToolStripMenuItem
        Me.SmoothFacesToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.SmoothFacesToolStripMenuItem.Name = "SmoothFacesToolStripMenuItem"
        Me.SmoothFacesToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.SmoothFacesToolStripMenuItem.Text = "Smooth Faces"
        'SimplifyFacesToolStripMenuItem
        Me.SimplifyFacesToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.SimplifyFacesToolStripMenuItem.Name = "SimplifyFacesToolStripMenuItem"
        Me.SimplifyFacesToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.SimplifyFacesToolStripMenuItem.Text = "Simplify Faces"
        'SubdivideFromEdgeToolStripMenuItem
        Me.SubdivideFromEdgeToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.SubdivideFromEdgeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TessellateNPatchesToolStripMenuItem, Me.SubdivideX4ToolStripMenuItem})
        Me.SubdivideFromEdgeToolStripMenuItem.Name = "SubdivideFromEdgeToolStripMenuItem"
        Me.SubdivideFromEdgeToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.SubdivideFromEdgeToolStripMenuItem.Text = "Subdivide Faces"
        'TessellateNPatchesToolStripMenuItem
        Me.TessellateNPatchesToolStripMenuItem.Name = "TessellateNPatchesToolStripMenuItem"
        Me.TessellateNPatchesToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.TessellateNPatchesToolStripMenuItem.Text = "Subdivide x 2"
        'ReverseFaceOrderToolStripMenuItem
        Me.ReverseFaceOrderToolStripMenuItem.Name = "ReverseFaceOrderToolStripMenuItem"
        Me.ReverseFaceOrderToolStripMenuItem.Size = New System.Drawing.Size(174, 22)
        Me.ReverseFaceOrderToolStripMenuItem.Text = "Reverse Face Order"
        'GeometryNormalsToolStripMenuItem
        Me.GeometryNormalsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ComputeNormalsToolStripMenuItem, Me.NegateNormalsToolStripMenuItem, Me.NormalizeNormalsToolStripMenuItem})
        Me.GeometryNormalsToolStripMenuItem.Name = "GeometryNormalsToolStripMenuItem"
        Me.GeometryNormalsToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.GeometryNormalsToolStripMenuItem.Text = "Normals"
        'ComputeNormalsToolStripMenuItem
        Me.ComputeNormalsToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.ComputeNormalsToolStripMenuItem.Name = "ComputeNormalsToolStripMenuItem"
        Me.ComputeNormalsToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.ComputeNormalsToolStripMenuItem.Text = "Compute Normals"
        'NegateNormalsToolStripMenuItem
        Me.NegateNormalsToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.NegateNormalsToolStripMenuItem.Name = "NegateNormalsToolStripMenuItem"
        Me.NegateNormalsToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.NegateNormalsToolStripMenuItem.Text = "Negate Normals"
        'NormalizeNormalsToolStripMenuItem
        Me.NormalizeNormalsToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.NormalizeNormalsToolStripMenuItem.Name = "NormalizeNormalsToolStripMenuItem"
        Me.NormalizeNormalsToolStripMenuItem.Size = New System.Drawing.Size(176, 22)
        Me.NormalizeNormalsToolStripMenuItem.Text = "Normalize Normals"
        'EditGeometryUVToolStripMenuItem
        Me.EditGeometryUVToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditViewUVToolStripMenuItem, Me.GenerateSphericUVMapToolStripMenuItem, Me.ResetUVToolStripMenuItem})
        Me.EditGeometryUVToolStripMenuItem.Name = "EditGeometryUVToolStripMenuItem"
        Me.EditGeometryUVToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.EditGeometryUVToolStripMenuItem.Text = "Texture Coordinates"
        'EditViewUVToolStripMenuItem
        Me.EditViewUVToolStripMenuItem.Image = My.Resources.Resources.edit
        Me.EditViewUVToolStripMenuItem.Name = "EditViewUVToolStripMenuItem"
        Me.EditViewUVToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.EditViewUVToolStripMenuItem.Text = "Edit/View UV"
        'GenerateSphericUVMapToolStripMenuItem
        Me.GenerateSphericUVMapToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SphericalWrapToolStripMenuItem, Me.BoxWrapToolStripMenuItem, Me.ConeMappingToolStripMenuItem, Me.UVAttlasToolStripMenuItem, Me.SphereMapping2ToolStripMenuItem})
        Me.GenerateSphericUVMapToolStripMenuItem.Name = "GenerateSphericUVMapToolStripMenuItem"
        Me.GenerateSphericUVMapToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.GenerateSphericUVMapToolStripMenuItem.Text = "Predefined Maps"
        'SphericalWrapToolStripMenuItem
        Me.SphericalWrapToolStripMenuItem.Name = "SphericalWrapToolStripMenuItem"
        Me.SphericalWrapToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.SphericalWrapToolStripMenuItem.Text = "Sphere Mapping"
        'BoxWrapToolStripMenuItem
        Me.BoxWrapToolStripMenuItem.Enabled = False
        Me.BoxWrapToolStripMenuItem.Name = "BoxWrapToolStripMenuItem"
        Me.BoxWrapToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.BoxWrapToolStripMenuItem.Text = "Box Mapping"
        'ConeMappingToolStripMenuItem
        Me.ConeMappingToolStripMenuItem.Name = "ConeMappingToolStripMenuItem"
        Me.ConeMappingToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.ConeMappingToolStripMenuItem.Text = "Cylindrical  Mapping"
        'UVAttlasToolStripMenuItem
        Me.UVAttlasToolStripMenuItem.Name = "UVAttlasToolStripMenuItem"
        Me.UVAttlasToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.UVAttlasToolStripMenuItem.Text = "UV Charts"
        Me.UVAttlasToolStripMenuItem.ToolTipText = "Partition uv sets into charts"
        'SphereMapping2ToolStripMenuItem
        Me.SphereMapping2ToolStripMenuItem.Name = "SphereMapping2ToolStripMenuItem"
        Me.SphereMapping2ToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.SphereMapping2ToolStripMenuItem.Text = "Sphere Mapping 2"
        'ResetUVToolStripMenuItem
        Me.ResetUVToolStripMenuItem.Name = "ResetUVToolStripMenuItem"
        Me.ResetUVToolStripMenuItem.Size = New System.Drawing.Size(163, 22)
        Me.ResetUVToolStripMenuItem.Text = "Reset UV"
        'OptimizeGeometryToolStripMenuItem
        Me.OptimizeGeometryToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OptimizeAttributeSortToolStripMenuItem, Me.OptimizeCompactToolStripMenuItem, Me.OptimizeStripeReorderToolStripMenuItem, Me.OptimizeVertexCachToolStripMenuItem, Me.ToolStripMenuItem1, Me.CleanBackFacesToolStripMenuItem})
        Me.OptimizeGeometryToolStripMenuItem.Name = "OptimizeGeometryToolStripMenuItem"
        Me.OptimizeGeometryToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.OptimizeGeometryToolStripMenuItem.Text = "Optimize"
        Me.OptimizeGeometryToolStripMenuItem.ToolTipText = "Reorders faces to maximize the length of adjacent triangles."
        'OptimizeAttributeSortToolStripMenuItem
        Me.OptimizeAttributeSortToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.OptimizeAttributeSortToolStripMenuItem.Name = "OptimizeAttributeSortToolStripMenuItem"
        Me.OptimizeAttributeSortToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.OptimizeAttributeSortToolStripMenuItem.Text = "Optimize Attribute Sort"
        Me.OptimizeAttributeSortToolStripMenuItem.ToolTipText = "Reorders faces to optimize for fewer attribute bundle state changes and enhanced" & _
            " DrawSubset performance."
        'OptimizeCompactToolStripMenuItem
        Me.OptimizeCompactToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.OptimizeCompactToolStripMenuItem.Name = "OptimizeCompactToolStripMenuItem"
        Me.OptimizeCompactToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.OptimizeCompactToolStripMenuItem.Text = "Optimize Compact"
        Me.OptimizeCompactToolStripMenuItem.ToolTipText = "Reorders faces to remove unused vertices and faces."
        'OptimizeStripeReorderToolStripMenuItem
        Me.OptimizeStripeReorderToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.OptimizeStripeReorderToolStripMenuItem.Name = "OptimizeStripeReorderToolStripMenuItem"
        Me.OptimizeStripeReorderToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.OptimizeStripeReorderToolStripMenuItem.Text = "Optimize Stripe Reorder"
        Me.OptimizeStripeReorderToolStripMenuItem.ToolTipText = "Reorders faces to maximize the length of adjacent triangles."
        'OptimizeVertexCachToolStripMenuItem
        Me.OptimizeVertexCachToolStripMenuItem.BackColor = System.Drawing.SystemColors.Control
        Me.OptimizeVertexCachToolStripMenuItem.Name = "OptimizeVertexCachToolStripMenuItem"
        Me.OptimizeVertexCachToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.OptimizeVertexCachToolStripMenuItem.Text = "Optimize Vertex Cache"
        Me.OptimizeVertexCachToolStripMenuItem.ToolTipText = "Reorders faces to increase the cache hit rate of vertex caches."
        'ToolStripMenuItem1
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(199, 22)
        Me.ToolStripMenuItem1.Text = "Fix Bowties"
        'CleanBackFacesToolStripMenuItem
        Me.CleanBackFacesToolStripMenuItem.Name = "CleanBackFacesToolStripMenuItem"
        Me.CleanBackFacesToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.CleanBackFacesToolStripMenuItem.Text = "Clean Back Faces"
        'ValidateGeometryToolStripMenuItem
        Me.ValidateGeometryToolStripMenuItem.Name = "ValidateGeometryToolStripMenuItem"
        Me.ValidateGeometryToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.ValidateGeometryToolStripMenuItem.Text = "Validate Geometry"
        'AnimationToolStripMenuItem1
        Me.AnimationToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddKeyToolStripMenuItem})
        Me.AnimationToolStripMenuItem1.Name = "AnimationToolStripMenuItem1"
        Me.AnimationToolStripMenuItem1.Size = New System.Drawing.Size(193, 22)
        Me.AnimationToolStripMenuItem1.Text = "Animation"
        'AddKeyToolStripMenuItem
        Me.AddKeyToolStripMenuItem.Name = "AddKeyToolStripMenuItem"
        Me.AddKeyToolStripMenuItem.Size = New System.Drawing.Size(192, 22)
        Me.AddKeyToolStripMenuItem.Text = "Convert To Animation"
        'ToolStripSeparator5
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(190, 6)
        'SplitSubsetsToolStripMenuItem
        Me.SplitSubsetsToolStripMenuItem.Name = "SplitSubsetsToolStripMenuItem"
        Me.SplitSubsetsToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.SplitSubsetsToolStripMenuItem.Text = "Split Subsets/Materials"
        'ExportToolStripMenuItem1
        Me.ExportToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TextFileFormatToolStripMenuItem, Me.BinaryXFileFormatToolStripMenuItem})
        Me.ExportToolStripMenuItem1.Image = My.Resources.Resources.ExportXSmall
        Me.ExportToolStripMenuItem1.Name = "ExportToolStripMenuItem1"
        Me.ExportToolStripMenuItem1.Size = New System.Drawing.Size(193, 22)
        Me.ExportToolStripMenuItem1.Text = "Export"
        'TextFileFormatToolStripMenuItem
        Me.TextFileFormatToolStripMenuItem.Name = "TextFileFormatToolStripMenuItem"
        Me.TextFileFormatToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.TextFileFormatToolStripMenuItem.Text = "X File (Text)"
        'BinaryXFileFormatToolStripMenuItem
        Me.BinaryXFileFormatToolStripMenuItem.Name = "BinaryXFileFormatToolStripMenuItem"
        Me.BinaryXFileFormatToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.BinaryXFileFormatToolStripMenuItem.Text = "X File (Binary)"
        'DeleteToolStripMenuItem1
        Me.DeleteToolStripMenuItem1.Image = My.Resources.Resources.editdelete
        Me.DeleteToolStripMenuItem1.Name = "DeleteToolStripMenuItem1"
        Me.DeleteToolStripMenuItem1.Size = New System.Drawing.Size(193, 22)
        Me.DeleteToolStripMenuItem1.Text = "Remove"
        'MaterialMenuStrip
        Me.MaterialMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SubsetOptionsToolStripMenuItem, Me.MaterialMenuToolStripMenuItem, Me.TextureMenuToolStripMenuItem})
        Me.MaterialMenuStrip.Name = "MaterialMenuStrip"
        Me.MaterialMenuStrip.Size = New System.Drawing.Size(199, 70)
        'SubsetOptionsToolStripMenuItem
        Me.SubsetOptionsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditViewFacesToolStripMenuItem1, Me.SimplifyToolStripMenuItem, Me.SimplifyVerticesToolStripMenuItem, Me.SmoothSubdivideToolStripMenuItem, Me.DeleteSubsetToolStripMenuItem})
        Me.SubsetOptionsToolStripMenuItem.Image = My.Resources.Resources.Geometry
        Me.SubsetOptionsToolStripMenuItem.Name = "SubsetOptionsToolStripMenuItem"
        Me.SubsetOptionsToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.SubsetOptionsToolStripMenuItem.Text = "Geometry Subset Menu"
        'EditViewFacesToolStripMenuItem1
        Me.EditViewFacesToolStripMenuItem1.Image = My.Resources.Resources.Faces
        Me.EditViewFacesToolStripMenuItem1.Name = "EditViewFacesToolStripMenuItem1"
        Me.EditViewFacesToolStripMenuItem1.Size = New System.Drawing.Size(171, 22)
        Me.EditViewFacesToolStripMenuItem1.Text = "Edit/View Faces"
        'SimplifyToolStripMenuItem
        Me.SimplifyToolStripMenuItem.Name = "SimplifyToolStripMenuItem"
        Me.SimplifyToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.SimplifyToolStripMenuItem.Text = "Simplify Faces"
        'SimplifyVerticesToolStripMenuItem
        Me.SimplifyVerticesToolStripMenuItem.Name = "SimplifyVerticesToolStripMenuItem"
        Me.SimplifyVerticesToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.SimplifyVerticesToolStripMenuItem.Text = "Simplify Vertices"
        'SmoothSubdivideToolStripMenuItem
        Me.SmoothSubdivideToolStripMenuItem.Name = "SmoothSubdivideToolStripMenuItem"
        Me.SmoothSubdivideToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.SmoothSubdivideToolStripMenuItem.Text = "Smooth Subdivide"
        'DeleteSubsetToolStripMenuItem
        Me.DeleteSubsetToolStripMenuItem.Image = My.Resources.Resources.editdelete
        Me.DeleteSubsetToolStripMenuItem.Name = "DeleteSubsetToolStripMenuItem"
        Me.DeleteSubsetToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.DeleteSubsetToolStripMenuItem.Text = "Delete"
        'MaterialMenuToolStripMenuItem
        Me.MaterialMenuToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TransparencyFromMaterialToolStripMenuItem, Me.CopyToolStripMenuItem2, Me.PasteToolStripMenuItem1, Me.DeleteMaterialToolStripMenuItem1, Me.IsInUseToolStripMenuItem})
        Me.MaterialMenuToolStripMenuItem.Image = My.Resources.Resources.Material
        Me.MaterialMenuToolStripMenuItem.Name = "MaterialMenuToolStripMenuItem"
        Me.MaterialMenuToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.MaterialMenuToolStripMenuItem.Text = "Material Menu"
        'TransparencyFromMaterialToolStripMenuItem
        Me.TransparencyFromMaterialToolStripMenuItem.Name = "TransparencyFromMaterialToolStripMenuItem"
        Me.TransparencyFromMaterialToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.TransparencyFromMaterialToolStripMenuItem.Text = "Transparency From Material"
        'CopyToolStripMenuItem2
        Me.CopyToolStripMenuItem2.Image = My.Resources.Resources.CopySmall
        Me.CopyToolStripMenuItem2.Name = "CopyToolStripMenuItem2"
        Me.CopyToolStripMenuItem2.Size = New System.Drawing.Size(222, 22)
        Me.CopyToolStripMenuItem2.Text = "Copy"
        'PasteToolStripMenuItem1
        Me.PasteToolStripMenuItem1.Image = My.Resources.Resources.PasteSmall
        Me.PasteToolStripMenuItem1.Name = "PasteToolStripMenuItem1"
        Me.PasteToolStripMenuItem1.Size = New System.Drawing.Size(222, 22)
        Me.PasteToolStripMenuItem1.Text = "Paste"
        'DeleteMaterialToolStripMenuItem1
        Me.DeleteMaterialToolStripMenuItem1.Image = My.Resources.Resources.editdelete
        Me.DeleteMaterialToolStripMenuItem1.Name = "DeleteMaterialToolStripMenuItem1"
        Me.DeleteMaterialToolStripMenuItem1.Size = New System.Drawing.Size(222, 22)
        Me.DeleteMaterialToolStripMenuItem1.Text = "Delete"
        'IsInUseToolStripMenuItem
        Me.IsInUseToolStripMenuItem.Name = "IsInUseToolStripMenuItem"
        Me.IsInUseToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.IsInUseToolStripMenuItem.Text = "Is in Use"
        Me.IsInUseToolStripMenuItem.ToolTipText = "Checks the Geometry to determine if this material is been used by any triangle."
        'TextureMenuToolStripMenuItem
        Me.TextureMenuToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TransparencyFromTextureToolStripMenuItem, Me.CopyToolStripMenuItem3, Me.PasteToolStripMenuItem2, Me.DeleteToolStripMenuItem2})
        Me.TextureMenuToolStripMenuItem.Image = My.Resources.Resources.Texture
        Me.TextureMenuToolStripMenuItem.Name = "TextureMenuToolStripMenuItem"
        Me.TextureMenuToolStripMenuItem.Size = New System.Drawing.Size(198, 22)
        Me.TextureMenuToolStripMenuItem.Text = "Texture Menu"
        'TransparencyFromTextureToolStripMenuItem
        Me.TransparencyFromTextureToolStripMenuItem.Name = "TransparencyFromTextureToolStripMenuItem"
        Me.TransparencyFromTextureToolStripMenuItem.Size = New System.Drawing.Size(218, 22)
        Me.TransparencyFromTextureToolStripMenuItem.Text = "Transparency From Texture"
        'CopyToolStripMenuItem3
        Me.CopyToolStripMenuItem3.Image = My.Resources.Resources.CopySmall
        Me.CopyToolStripMenuItem3.Name = "CopyToolStripMenuItem3"
        Me.CopyToolStripMenuItem3.Size = New System.Drawing.Size(218, 22)
        Me.CopyToolStripMenuItem3.Text = "Copy"
        'PasteToolStripMenuItem2
        Me.PasteToolStripMenuItem2.Image = My.Resources.Resources.PasteSmall
        Me.PasteToolStripMenuItem2.Name = "PasteToolStripMenuItem2"
        Me.PasteToolStripMenuItem2.Size = New System.Drawing.Size(218, 22)
        Me.PasteToolStripMenuItem2.Text = "Paste"
        'DeleteToolStripMenuItem2
        Me.DeleteToolStripMenuItem2.Image = My.Resources.Resources.editdelete
        Me.DeleteToolStripMenuItem2.Name = "DeleteToolStripMenuItem2"
        Me.DeleteToolStripMenuItem2.Size = New System.Drawing.Size(218, 22)
        Me.DeleteToolStripMenuItem2.Text = "Delete"
        'EditVerticesMenuStrip
        Me.EditVerticesMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RemoveSelectedVerticesToolStripMenuItem, Me.JoinVerticesToolStripMenuItem, Me.WeldSelectionToolStripMenuItem})
        Me.EditVerticesMenuStrip.Name = "EditVerticesMenuStrip"
        Me.EditVerticesMenuStrip.Size = New System.Drawing.Size(209, 70)
        'RemoveSelectedVerticesToolStripMenuItem
        Me.RemoveSelectedVerticesToolStripMenuItem.Enabled = False
        Me.RemoveSelectedVerticesToolStripMenuItem.Image = My.Resources.Resources.editdelete
        Me.RemoveSelectedVerticesToolStripMenuItem.Name = "RemoveSelectedVerticesToolStripMenuItem"
        Me.RemoveSelectedVerticesToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.RemoveSelectedVerticesToolStripMenuItem.Text = "Remove Selected Vertices"
        'JoinVerticesToolStripMenuItem
        Me.JoinVerticesToolStripMenuItem.Enabled = False
        Me.JoinVerticesToolStripMenuItem.Name = "JoinVerticesToolStripMenuItem"
        Me.JoinVerticesToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.JoinVerticesToolStripMenuItem.Text = "Join Vertices"
        'WeldSelectionToolStripMenuItem
        Me.WeldSelectionToolStripMenuItem.Name = "WeldSelectionToolStripMenuItem"
        Me.WeldSelectionToolStripMenuItem.Size = New System.Drawing.Size(208, 22)
        Me.WeldSelectionToolStripMenuItem.Text = "Weld Selection"
        'EditFacesMenuStrip
        Me.EditFacesMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddVertexToolStripMenuItem, Me.AddMaterialToolStripMenuItem, Me.EditViewFaceNormalsToolStripMenuItem, Me.RemoveSelectedFacesToolStripMenuItem, Me.ExtrudeSelectedFacesToolStripMenuItem, Me.WeightToolToolStripMenuItem})
        Me.EditFacesMenuStrip.Name = "EditFacesMenuStrip"
        Me.EditFacesMenuStrip.Size = New System.Drawing.Size(200, 136)
        'AddVertexToolStripMenuItem
        Me.AddVertexToolStripMenuItem.Name = "AddVertexToolStripMenuItem"
        Me.AddVertexToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.AddVertexToolStripMenuItem.Text = "Add Vertex"
        'AddMaterialToolStripMenuItem
        Me.AddMaterialToolStripMenuItem.Name = "AddMaterialToolStripMenuItem"
        Me.AddMaterialToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.AddMaterialToolStripMenuItem.Text = "Add Material"
        'EditViewFaceNormalsToolStripMenuItem
        Me.EditViewFaceNormalsToolStripMenuItem.CheckOnClick = True
        Me.EditViewFaceNormalsToolStripMenuItem.Name = "EditViewFaceNormalsToolStripMenuItem"
        Me.EditViewFaceNormalsToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.EditViewFaceNormalsToolStripMenuItem.Text = "Edit/View Face Normals"
        'RemoveSelectedFacesToolStripMenuItem
        Me.RemoveSelectedFacesToolStripMenuItem.Name = "RemoveSelectedFacesToolStripMenuItem"
        Me.RemoveSelectedFacesToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.RemoveSelectedFacesToolStripMenuItem.Text = "Remove Selected Faces"
        'ExtrudeSelectedFacesToolStripMenuItem
        Me.ExtrudeSelectedFacesToolStripMenuItem.Enabled = False
        Me.ExtrudeSelectedFacesToolStripMenuItem.Name = "ExtrudeSelectedFacesToolStripMenuItem"
        Me.ExtrudeSelectedFacesToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.ExtrudeSelectedFacesToolStripMenuItem.Text = "Extrude Selected Faces"
        'WeightToolToolStripMenuItem
        Me.WeightToolToolStripMenuItem.Enabled = False
        Me.WeightToolToolStripMenuItem.Name = "WeightToolToolStripMenuItem"
        Me.WeightToolToolStripMenuItem.Size = New System.Drawing.Size(199, 22)
        Me.WeightToolToolStripMenuItem.Text = "Weight Tool"
        'RightPanel
        Me.RightPanel.AutoScroll = True
        Me.RightPanel.BackColor = System.Drawing.SystemColors.Control
        Me.RightPanel.CausesValidation = False
        Me.RightPanel.Controls.Add(Me.DataGridView1)
        Me.RightPanel.Controls.Add(Me.Camera_Assistant1)
        Me.RightPanel.Controls.Add(Me.MapBonesToSkin1)
        Me.RightPanel.Controls.Add(Me.ColorPicker)
        Me.RightPanel.Controls.Add(Me.DeformGeometry1)
        Me.RightPanel.Controls.Add(Me.SculptTool)
        Me.RightPanel.Controls.Add(Me.CreateSkyTool)
        Me.RightPanel.Controls.Add(Me.CreateTorusControl)
        Me.RightPanel.Controls.Add(Me.CreatePolygonControl)
        Me.RightPanel.Controls.Add(Me.CreatePlaneControl)
        Me.RightPanel.Controls.Add(Me.CreateTriangleControl)
        Me.RightPanel.Controls.Add(Me.CreateSphereControl)
        Me.RightPanel.Controls.Add(Me.CreateCircleControl)
        Me.RightPanel.Controls.Add(Me.EditVertexWeightsOptions1)
        Me.RightPanel.Controls.Add(Me.TerrainCreationTool1)
        Me.RightPanel.Controls.Add(Me.CreateCylinderControl)
        Me.RightPanel.Controls.Add(Me.CreateTextControl)
        Me.RightPanel.Controls.Add(Me.EffectParameterEditor1)
        Me.RightPanel.Controls.Add(Me.FontSelector1)
        Me.RightPanel.Controls.Add(Me.CreateConeControl)
        Me.RightPanel.Controls.Add(Me.CreateBoxControl)
        Me.RightPanel.Dock = System.Windows.Forms.DockStyle.Right
        Me.RightPanel.Location = New System.Drawing.Point(1022, 132)
        Me.RightPanel.Name = "RightPanel"
        Me.RightPanel.Padding = New System.Windows.Forms.Padding(2, 0, 0, 0)
        Me.RightPanel.Size = New System.Drawing.Size(208, 558)
        Me.RightPanel.TabIndex = 2
        'DataGridView1
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        Me.DataGridView1.ColumnHeadersHeight = 21
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.DataGridView1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ID, Me.VertexX, Me.VertexY, Me.VertexZ, Me.VertexTU, Me.VERTEXTV})
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DataGridView1.Location = New System.Drawing.Point(2, 1562)
        Me.DataGridView1.Name = "DataGridView1"
        Me.DataGridView1.Size = New System.Drawing.Size(205, 144)
        Me.DataGridView1.TabIndex = 23
        Me.DataGridView1.Visible = False
        'ID
        Me.ID.HeaderText = "Vertex Id"
        Me.ID.MaxInputLength = 2147483647
        Me.ID.Name = "ID"
        Me.ID.ReadOnly = True
        Me.ID.Width = 60
        'VertexX
        Me.VertexX.HeaderText = "X"
        Me.VertexX.MaxInputLength = 2147483647
        Me.VertexX.Name = "VertexX"
        Me.VertexX.Width = 60
        'VertexY
        Me.VertexY.HeaderText = "Y"
        Me.VertexY.MaxInputLength = 2147483647
        Me.VertexY.Name = "VertexY"
        Me.VertexY.Width = 60
        'VertexZ
        Me.VertexZ.HeaderText = "Z"
        Me.VertexZ.MaxInputLength = 2147483647
        Me.VertexZ.Name = "VertexZ"
        Me.VertexZ.Width = 60
        'VertexTU
        Me.VertexTU.HeaderText = "U"
        Me.VertexTU.MaxInputLength = 2147483647
        Me.VertexTU.Name = "VertexTU"
        Me.VertexTU.Width = 60
        'VERTEXTV
        Me.VERTEXTV.HeaderText = "V"
        Me.VERTEXTV.MaxInputLength = 2147483647
        Me.VERTEXTV.Name = "VERTEXTV"
        Me.VERTEXTV.Width = 60
        'Camera_Assistant1
        Me.Camera_Assistant1.Caption = "Camera"
        Me.Camera_Assistant1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Camera_Assistant1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Camera_Assistant1.Location = New System.Drawing.Point(2, 1388)
        Me.Camera_Assistant1.Name = "Camera_Assistant1"
        Me.Camera_Assistant1.Size = New System.Drawing.Size(205, 174)
        Me.Camera_Assistant1.TabIndex = 20
        'MapBonesToSkin1
        Me.MapBonesToSkin1.Caption = "Skin Mapping"
        Me.MapBonesToSkin1.Dock = System.Windows.Forms.DockStyle.Top
        Me.MapBonesToSkin1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MapBonesToSkin1.Location = New System.Drawing.Point(2, 1253)
        Me.MapBonesToSkin1.Margin = New System.Windows.Forms.Padding(2)
        Me.MapBonesToSkin1.Name = "MapBonesToSkin1"
        Me.MapBonesToSkin1.Size = New System.Drawing.Size(205, 135)
        Me.MapBonesToSkin1.TabIndex = 19
        Me.MapBonesToSkin1.Visible = False
        'ColorPicker
        Me.ColorPicker.Caption = "Color Selector"
        Me.ColorPicker.Color = System.Drawing.Color.White
        Me.ColorPicker.Dock = System.Windows.Forms.DockStyle.Top
        Me.ColorPicker.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ColorPicker.Location = New System.Drawing.Point(2, 1115)
        Me.ColorPicker.Margin = New System.Windows.Forms.Padding(4)
        Me.ColorPicker.Name = "ColorPicker"
        Me.ColorPicker.Size = New System.Drawing.Size(205, 138)
        Me.ColorPicker.TabIndex = 17
        Me.ColorPicker.Visible = False
        'DeformGeometry1
        Me.DeformGeometry1.Caption = "Deform Tool"
        Me.DeformGeometry1.Dock = System.Windows.Forms.DockStyle.Top
        Me.DeformGeometry1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DeformGeometry1.Location = New System.Drawing.Point(2, 914)
        Me.DeformGeometry1.Name = "DeformGeometry1"
        Me.DeformGeometry1.Size = New System.Drawing.Size(205, 201)
        Me.DeformGeometry1.TabIndex = 21
        Me.DeformGeometry1.Visible = False
        'SculptTool
        Me.SculptTool.Caption = "Sculpt Tool"
        Me.SculptTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.SculptTool.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SculptTool.Location = New System.Drawing.Point(2, 619)
        Me.SculptTool.Margin = New System.Windows.Forms.Padding(4)
        Me.SculptTool.Name = "SculptTool"
        Me.SculptTool.Size = New System.Drawing.Size(205, 295)
        Me.SculptTool.TabIndex = 15
        Me.SculptTool.Visible = False
        'CreateSkyTool
        Me.CreateSkyTool.Caption = "Sky Options"
        Me.CreateSkyTool.Dock = System.Windows.Forms.DockStyle.Top
        Me.CreateSkyTool.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreateSkyTool.Location = New System.Drawing.Point(2, 373)
        Me.CreateSkyTool.Margin = New System.Windows.Forms.Padding(2)
        Me.CreateSkyTool.Name = "CreateSkyTool"
        Me.CreateSkyTool.Size = New System.Drawing.Size(205, 246)
        Me.CreateSkyTool.TabIndex = 16
        Me.CreateSkyTool.Visible = False
        'CreateTorusControl
        Me.CreateTorusControl.Caption = "Torus Options"
        Me.CreateTorusControl.Dock = System.Windows.Forms.DockStyle.Top
        Me.CreateTorusControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreateTorusControl.Location = New System.Drawing.Point(2, 182)
        Me.CreateTorusControl.Margin = New System.Windows.Forms.Padding(4)
        Me.CreateTorusControl.Name = "CreateTorusControl"
        Me.CreateTorusControl.Size = New System.Drawing.Size(205, 191)
        Me.CreateTorusControl.TabIndex = 12
        Me.CreateTorusControl.Visible = False
        'CreatePolygonControl
        Me.CreatePolygonControl.Caption = "Polygon Options"
        Me.CreatePolygonControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreatePolygonControl.Location = New System.Drawing.Point(1, 1)
        Me.CreatePolygonControl.Margin = New System.Windows.Forms.Padding(4)
        Me.CreatePolygonControl.Name = "CreatePolygonControl"
        Me.CreatePolygonControl.Size = New System.Drawing.Size(206, 143)
        Me.CreatePolygonControl.TabIndex = 8
        Me.CreatePolygonControl.Visible = False
        'CreatePlaneControl
        Me.CreatePlaneControl.Caption = "Plane Options"
        Me.CreatePlaneControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreatePlaneControl.Location = New System.Drawing.Point(1, 1)
        Me.CreatePlaneControl.Margin = New System.Windows.Forms.Padding(4)
        Me.CreatePlaneControl.Name = "CreatePlaneControl"
        Me.CreatePlaneControl.Size = New System.Drawing.Size(206, 208)
        Me.CreatePlaneControl.TabIndex = 7
        Me.CreatePlaneControl.Visible = False
        'CreateTriangleControl
        Me.CreateTriangleControl.Caption = "Triangle Options"
        Me.CreateTriangleControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreateTriangleControl.Location = New System.Drawing.Point(1, 1)
        Me.CreateTriangleControl.Margin = New System.Windows.Forms.Padding(4)
        Me.CreateTriangleControl.Name = "CreateTriangleControl"
        Me.CreateTriangleControl.Size = New System.Drawing.Size(206, 134)
        Me.CreateTriangleControl.TabIndex = 6
        Me.CreateTriangleControl.Visible = False
        'CreateSphereControl
        Me.CreateSphereControl.Caption = "Sphere Options"
        Me.CreateSphereControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreateSphereControl.Location = New System.Drawing.Point(1, 1)
        Me.CreateSphereControl.Margin = New System.Windows.Forms.Padding(2)
        Me.CreateSphereControl.Name = "CreateSphereControl"
        Me.CreateSphereControl.Size = New System.Drawing.Size(206, 135)
        Me.CreateSphereControl.TabIndex = 5
        Me.CreateSphereControl.Visible = False
        'CreateCircleControl
        Me.CreateCircleControl.Caption = "Circle Options"
        Me.CreateCircleControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreateCircleControl.Location = New System.Drawing.Point(1, 1)
        Me.CreateCircleControl.Margin = New System.Windows.Forms.Padding(4)
        Me.CreateCircleControl.Name = "CreateCircleControl"
        Me.CreateCircleControl.Size = New System.Drawing.Size(206, 128)
        Me.CreateCircleControl.TabIndex = 9
        Me.CreateCircleControl.Visible = False
        'EditVertexWeightsOptions1
        Me.EditVertexWeightsOptions1.Caption = "Edit Vertex Weight Options"
        Me.EditVertexWeightsOptions1.EditMode = NimbusModeler.WeightOperation.smooth
        Me.EditVertexWeightsOptions1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EditVertexWeightsOptions1.Location = New System.Drawing.Point(1, 1)
        Me.EditVertexWeightsOptions1.Margin = New System.Windows.Forms.Padding(4)
        Me.EditVertexWeightsOptions1.Name = "EditVertexWeightsOptions1"
        Me.EditVertexWeightsOptions1.Size = New System.Drawing.Size(206, 190)
        Me.EditVertexWeightsOptions1.TabIndex = 4
        Me.EditVertexWeightsOptions1.Value = 0!
        Me.EditVertexWeightsOptions1.Visible = False
        'TerrainCreationTool1
        Me.TerrainCreationTool1.Caption = "Terrain Tool"
        Me.TerrainCreationTool1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TerrainCreationTool1.Location = New System.Drawing.Point(-8, 89)
        Me.TerrainCreationTool1.Margin = New System.Windows.Forms.Padding(4)
        Me.TerrainCreationTool1.Name = "TerrainCreationTool1"
        Me.TerrainCreationTool1.Size = New System.Drawing.Size(205, 820)
        Me.TerrainCreationTool1.TabIndex = 18
        Me.TerrainCreationTool1.Visible = False
        'CreateCylinderControl
        Me.CreateCylinderControl.Caption = "Cylinder Options"
        Me.CreateCylinderControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreateCylinderControl.Location = New System.Drawing.Point(1, 1)
        Me.CreateCylinderControl.Margin = New System.Windows.Forms.Padding(4)
        Me.CreateCylinderControl.Name = "CreateCylinderControl"
        Me.CreateCylinderControl.Size = New System.Drawing.Size(206, 229)
        Me.CreateCylinderControl.TabIndex = 13
        Me.CreateCylinderControl.Visible = False
        'CreateTextControl
        Me.CreateTextControl.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.CreateTextControl.Caption = "Text Options"
        Me.CreateTextControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreateTextControl.Location = New System.Drawing.Point(1, 1)
        Me.CreateTextControl.Margin = New System.Windows.Forms.Padding(4)
        Me.CreateTextControl.Name = "CreateTextControl"
        Me.CreateTextControl.Size = New System.Drawing.Size(206, 181)
        Me.CreateTextControl.TabIndex = 14
        Me.CreateTextControl.Visible = False
        'EffectParameterEditor1
        Me.EffectParameterEditor1.Caption = "Effect Parameter Editor"
        Me.EffectParameterEditor1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EffectParameterEditor1.Location = New System.Drawing.Point(1, 1)
        Me.EffectParameterEditor1.Margin = New System.Windows.Forms.Padding(2)
        Me.EffectParameterEditor1.Name = "EffectParameterEditor1"
        Me.EffectParameterEditor1.Size = New System.Drawing.Size(206, 275)
        Me.EffectParameterEditor1.TabIndex = 22
        Me.EffectParameterEditor1.Visible = False
        'FontSelector1
        Me.FontSelector1.Caption = "Font Selector"
        Me.FontSelector1.Dock = System.Windows.Forms.DockStyle.Top
        Me.FontSelector1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!)
        Me.FontSelector1.FontListBackColor = System.Drawing.SystemColors.Window
        Me.FontSelector1.FontListForeColor = System.Drawing.SystemColors.WindowText
        Me.FontSelector1.Location = New System.Drawing.Point(2, 0)
        Me.FontSelector1.Name = "FontSelector1"
        Me.FontSelector1.SelectedFont = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.FontSelector1.Size = New System.Drawing.Size(205, 182)
        Me.FontSelector1.TabIndex = 1
        Me.FontSelector1.Visible = False
        'CreateConeControl
        Me.CreateConeControl.Caption = "Cone Options"
        Me.CreateConeControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreateConeControl.Location = New System.Drawing.Point(1, 1)
        Me.CreateConeControl.Margin = New System.Windows.Forms.Padding(4)
        Me.CreateConeControl.Name = "CreateConeControl"
        Me.CreateConeControl.Size = New System.Drawing.Size(206, 182)
        Me.CreateConeControl.TabIndex = 11
        Me.CreateConeControl.Visible = False
        'CreateBoxControl
        Me.CreateBoxControl.Caption = "Box Options"
        Me.CreateBoxControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreateBoxControl.Location = New System.Drawing.Point(1, 1)
        Me.CreateBoxControl.Margin = New System.Windows.Forms.Padding(4)
        Me.CreateBoxControl.Name = "CreateBoxControl"
        Me.CreateBoxControl.Size = New System.Drawing.Size(206, 203)
        Me.CreateBoxControl.TabIndex = 10
        Me.CreateBoxControl.Visible = False
        'SpriteMenuStrip
        Me.SpriteMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadTextureToolStripMenuItem, Me.RemoveSpriteToolStripMenuItem})
        Me.SpriteMenuStrip.Name = "SpriteMenuStrip"
        Me.SpriteMenuStrip.Size = New System.Drawing.Size(151, 48)
        'LoadTextureToolStripMenuItem
        Me.LoadTextureToolStripMenuItem.Image = My.Resources.Resources.OpenSmall
        Me.LoadTextureToolStripMenuItem.Name = "LoadTextureToolStripMenuItem"
        Me.LoadTextureToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.LoadTextureToolStripMenuItem.Text = "Load Texture"
        'RemoveSpriteToolStripMenuItem
        Me.RemoveSpriteToolStripMenuItem.Image = My.Resources.Resources.editdelete
        Me.RemoveSpriteToolStripMenuItem.Name = "RemoveSpriteToolStripMenuItem"
        Me.RemoveSpriteToolStripMenuItem.Size = New System.Drawing.Size(150, 22)
        Me.RemoveSpriteToolStripMenuItem.Text = "Remove Sprite"
        'AnimatedSpritesMenuStrip
        Me.AnimatedSpritesMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadTexturesToolStripMenuItem, Me.RemoveAnimatedSpriteToolStripMenuItem})
        Me.AnimatedSpritesMenuStrip.Name = "AnimatedSpritesMenuStrip"
        Me.AnimatedSpritesMenuStrip.Size = New System.Drawing.Size(206, 48)
        'LoadTexturesToolStripMenuItem
        Me.LoadTexturesToolStripMenuItem.Image = My.Resources.Resources.Texture
        Me.LoadTexturesToolStripMenuItem.Name = "LoadTexturesToolStripMenuItem"
        Me.LoadTexturesToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.LoadTexturesToolStripMenuItem.Text = "Add Textures"
        'RemoveAnimatedSpriteToolStripMenuItem
        Me.RemoveAnimatedSpriteToolStripMenuItem.Image = My.Resources.Resources.editdelete
        Me.RemoveAnimatedSpriteToolStripMenuItem.Name = "RemoveAnimatedSpriteToolStripMenuItem"
        Me.RemoveAnimatedSpriteToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.RemoveAnimatedSpriteToolStripMenuItem.Text = "Remove Animated Sprite"
        'ParticleEngineMenuStrip
        Me.ParticleEngineMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RemoveToolStripMenuItem})
        Me.ParticleEngineMenuStrip.Name = "ParticleEngineMenuStrip"
        Me.ParticleEngineMenuStrip.Size = New System.Drawing.Size(118, 26)
        'RemoveToolStripMenuItem
        Me.RemoveToolStripMenuItem.Image = My.Resources.Resources.editdelete
        Me.RemoveToolStripMenuItem.Name = "RemoveToolStripMenuItem"
        Me.RemoveToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.RemoveToolStripMenuItem.Text = "Remove"
        'SceneMenuStrip
        Me.SceneMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadSceneToolStripMenuItem, Me.SaveSceneToolStripMenuItem, Me.SceneInformationToolStripMenuItem, Me.PreviewToolStripMenuItem4, Me.LoadEffectFromFileToolStripMenuItem, Me.EditEnviromentMapToolStripMenuItem})
        Me.SceneMenuStrip.Name = "SceneMenuStrip"
        Me.SceneMenuStrip.Size = New System.Drawing.Size(186, 136)
        'LoadSceneToolStripMenuItem
        Me.LoadSceneToolStripMenuItem.Image = My.Resources.Resources.OpenSmall
        Me.LoadSceneToolStripMenuItem.Name = "LoadSceneToolStripMenuItem"
        Me.LoadSceneToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
        Me.LoadSceneToolStripMenuItem.Text = "Open Scene"
        'SaveSceneToolStripMenuItem
        Me.SaveSceneToolStripMenuItem.Image = My.Resources.Resources.SaveSmall
        Me.SaveSceneToolStripMenuItem.Name = "SaveSceneToolStripMenuItem"
        Me.SaveSceneToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
        Me.SaveSceneToolStripMenuItem.Text = "Save Scene"
        'SceneInformationToolStripMenuItem
        Me.SceneInformationToolStripMenuItem.Name = "SceneInformationToolStripMenuItem"
        Me.SceneInformationToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
        Me.SceneInformationToolStripMenuItem.Text = "Scene Information"
        'PreviewToolStripMenuItem4
        Me.PreviewToolStripMenuItem4.Image = My.Resources.Resources.PreviewSmall
        Me.PreviewToolStripMenuItem4.Name = "PreviewToolStripMenuItem4"
        Me.PreviewToolStripMenuItem4.Size = New System.Drawing.Size(185, 22)
        Me.PreviewToolStripMenuItem4.Text = "Preview"
        'LoadEffectFromFileToolStripMenuItem
        Me.LoadEffectFromFileToolStripMenuItem.Name = "LoadEffectFromFileToolStripMenuItem"
        Me.LoadEffectFromFileToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
        Me.LoadEffectFromFileToolStripMenuItem.Text = "Load Effect From File"
        'EditEnviromentMapToolStripMenuItem
        Me.EditEnviromentMapToolStripMenuItem.Name = "EditEnviromentMapToolStripMenuItem"
        Me.EditEnviromentMapToolStripMenuItem.Size = New System.Drawing.Size(185, 22)
        Me.EditEnviromentMapToolStripMenuItem.Text = "Edit Enviroment Map"
        'MainFormToolTipProvider
        Me.MainFormToolTipProvider.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.MainFormToolTipProvider.ShowAlways = True
        Me.MainFormToolTipProvider.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        'AllAnimationMenuStrip
        Me.AllAnimationMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadAnimationToolStripMenuItem, Me.ImportBVHFileToolStripMenuItem})
        Me.AllAnimationMenuStrip.Name = "AnimationMenuStrip"
        Me.AllAnimationMenuStrip.Size = New System.Drawing.Size(158, 48)
        'LoadAnimationToolStripMenuItem
        Me.LoadAnimationToolStripMenuItem.Image = My.Resources.Resources.ImportXSmall
        Me.LoadAnimationToolStripMenuItem.Name = "LoadAnimationToolStripMenuItem"
        Me.LoadAnimationToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.LoadAnimationToolStripMenuItem.Text = "Load Geometry"
        'ImportBVHFileToolStripMenuItem
        Me.ImportBVHFileToolStripMenuItem.Name = "ImportBVHFileToolStripMenuItem"
        Me.ImportBVHFileToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.ImportBVHFileToolStripMenuItem.Text = "Import BVH File"
        'TerrainMenuStrip
        Me.TerrainMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SetTextureToolStripMenuItem, Me.SetDetailTextureToolStripMenuItem, Me.SetAsActiveToolStripMenuItem, Me.OptimizeTerrainToolStripMenuItem, Me.RemoveToolStripMenuItem1, Me.SToolStripMenuItem, Me.ScoolpTerrainToolStripMenuItem, Me.FacesToolStripMenuItem1, Me.DrawTerrainCollisionMapToolStripMenuItem, Me.ExportToolStripMenuItem2, Me.ToGeoemtryToolStripMenuItem})
        Me.TerrainMenuStrip.Name = "TerrainMenuStrip"
        Me.TerrainMenuStrip.Size = New System.Drawing.Size(218, 246)
        'SetTextureToolStripMenuItem
        Me.SetTextureToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BaseTextureToolStripMenuItem, Me.DetailedTexture1ToolStripMenuItem, Me.ToolStripMenuItem12, Me.ToolStripMenuItem10, Me.ToolStripMenuItem9, Me.ToolStripMenuItem8, Me.DetailedTexture6ToolStripMenuItem})
        Me.SetTextureToolStripMenuItem.Image = My.Resources.Resources.edit
        Me.SetTextureToolStripMenuItem.Name = "SetTextureToolStripMenuItem"
        Me.SetTextureToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.SetTextureToolStripMenuItem.Text = "Edit Texture"
        'BaseTextureToolStripMenuItem
        Me.BaseTextureToolStripMenuItem.Name = "BaseTextureToolStripMenuItem"
        Me.BaseTextureToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.BaseTextureToolStripMenuItem.Text = "Base Texture"
        'DetailedTexture1ToolStripMenuItem
        Me.DetailedTexture1ToolStripMenuItem.Name = "DetailedTexture1ToolStripMenuItem"
        Me.DetailedTexture1ToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.DetailedTexture1ToolStripMenuItem.Text = "Detailed Texture 1"
        'ToolStripMenuItem12
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        Me.ToolStripMenuItem12.Size = New System.Drawing.Size(168, 22)
        Me.ToolStripMenuItem12.Text = "Detailed Texture 2"
        'ToolStripMenuItem10
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        Me.ToolStripMenuItem10.Size = New System.Drawing.Size(168, 22)
        Me.ToolStripMenuItem10.Text = "Detailed Texture 3"
        'ToolStripMenuItem9
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        Me.ToolStripMenuItem9.Size = New System.Drawing.Size(168, 22)
        Me.ToolStripMenuItem9.Text = "Detailed Texture 4"
        'ToolStripMenuItem8
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        Me.ToolStripMenuItem8.Size = New System.Drawing.Size(168, 22)
        Me.ToolStripMenuItem8.Text = "Detailed Texture 5"
        Me.ToolStripMenuItem8.ToolTipText = "Enabled in Nimbus Standard Edition"
        'DetailedTexture6ToolStripMenuItem
        Me.DetailedTexture6ToolStripMenuItem.Name = "DetailedTexture6ToolStripMenuItem"
        Me.DetailedTexture6ToolStripMenuItem.Size = New System.Drawing.Size(168, 22)
        Me.DetailedTexture6ToolStripMenuItem.Text = "Detailed Texture 6"
        Me.DetailedTexture6ToolStripMenuItem.ToolTipText = "Enabled in Nimbus Standard Edition"
        'SetDetailTextureToolStripMenuItem
        Me.SetDetailTextureToolStripMenuItem.Enabled = False
        Me.SetDetailTextureToolStripMenuItem.Name = "SetDetailTextureToolStripMenuItem"
        Me.SetDetailTextureToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.SetDetailTextureToolStripMenuItem.Text = "Set Detail Texture"
        'SetAsActiveToolStripMenuItem
        Me.SetAsActiveToolStripMenuItem.Name = "SetAsActiveToolStripMenuItem"
        Me.SetAsActiveToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.SetAsActiveToolStripMenuItem.Text = "Set As Active"
        'OptimizeTerrainToolStripMenuItem
        Me.OptimizeTerrainToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CompactToolStripMenuItem, Me.VertexCatchToolStripMenuItem})
        Me.OptimizeTerrainToolStripMenuItem.Name = "OptimizeTerrainToolStripMenuItem"
        Me.OptimizeTerrainToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.OptimizeTerrainToolStripMenuItem.Text = "Optimize Terrain"
        'CompactToolStripMenuItem
        Me.CompactToolStripMenuItem.Name = "CompactToolStripMenuItem"
        Me.CompactToolStripMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.CompactToolStripMenuItem.Text = "Compact"
        'VertexCatchToolStripMenuItem
        Me.VertexCatchToolStripMenuItem.Name = "VertexCatchToolStripMenuItem"
        Me.VertexCatchToolStripMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.VertexCatchToolStripMenuItem.Text = "Vertex Cache"
        'RemoveToolStripMenuItem1
        Me.RemoveToolStripMenuItem1.Image = My.Resources.Resources.editdelete
        Me.RemoveToolStripMenuItem1.Name = "RemoveToolStripMenuItem1"
        Me.RemoveToolStripMenuItem1.Size = New System.Drawing.Size(217, 22)
        Me.RemoveToolStripMenuItem1.Text = "Remove"
        'SToolStripMenuItem
        Me.SToolStripMenuItem.Name = "SToolStripMenuItem"
        Me.SToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.SToolStripMenuItem.Text = "Set as Read Only"
        'ScoolpTerrainToolStripMenuItem
        Me.ScoolpTerrainToolStripMenuItem.CheckOnClick = True
        Me.ScoolpTerrainToolStripMenuItem.Name = "ScoolpTerrainToolStripMenuItem"
        Me.ScoolpTerrainToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.ScoolpTerrainToolStripMenuItem.Text = "Sculpt Tool"
        'FacesToolStripMenuItem1
        Me.FacesToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SimplifyToolStripMenuItem1, Me.TessellateNPatchesToolStripMenuItem1})
        Me.FacesToolStripMenuItem1.Image = My.Resources.Resources.Faces
        Me.FacesToolStripMenuItem1.Name = "FacesToolStripMenuItem1"
        Me.FacesToolStripMenuItem1.Size = New System.Drawing.Size(217, 22)
        Me.FacesToolStripMenuItem1.Text = "Faces"
        'SimplifyToolStripMenuItem1
        Me.SimplifyToolStripMenuItem1.Name = "SimplifyToolStripMenuItem1"
        Me.SimplifyToolStripMenuItem1.Size = New System.Drawing.Size(181, 22)
        Me.SimplifyToolStripMenuItem1.Text = "Simplify"
        'TessellateNPatchesToolStripMenuItem1
        Me.TessellateNPatchesToolStripMenuItem1.Name = "TessellateNPatchesToolStripMenuItem1"
        Me.TessellateNPatchesToolStripMenuItem1.Size = New System.Drawing.Size(181, 22)
        Me.TessellateNPatchesToolStripMenuItem1.Text = "Tessellate N Patches"
        'DrawTerrainCollisionMapToolStripMenuItem
        Me.DrawTerrainCollisionMapToolStripMenuItem.CheckOnClick = True
        Me.DrawTerrainCollisionMapToolStripMenuItem.Name = "DrawTerrainCollisionMapToolStripMenuItem"
        Me.DrawTerrainCollisionMapToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.DrawTerrainCollisionMapToolStripMenuItem.Text = "Draw Terrain Collision Map"
        'ExportToolStripMenuItem2
        Me.ExportToolStripMenuItem2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.XFileTextToolStripMenuItem1, Me.XFileCompressedToolStripMenuItem2})
        Me.ExportToolStripMenuItem2.Image = My.Resources.Resources.ExportXSmall
        Me.ExportToolStripMenuItem2.Name = "ExportToolStripMenuItem2"
        Me.ExportToolStripMenuItem2.Size = New System.Drawing.Size(217, 22)
        Me.ExportToolStripMenuItem2.Text = "Export"
        'XFileTextToolStripMenuItem1
        Me.XFileTextToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OnlyPositionNormalTexturedInformationToolStripMenuItem, Me.ExportWithHeightInformationTexturesAndShaddersToolStripMenuItem})
        Me.XFileTextToolStripMenuItem1.Name = "XFileTextToolStripMenuItem1"
        Me.XFileTextToolStripMenuItem1.Size = New System.Drawing.Size(146, 22)
        Me.XFileTextToolStripMenuItem1.Text = "X File (Text)"
        'OnlyPositionNormalTexturedInformationToolStripMenuItem
        Me.OnlyPositionNormalTexturedInformationToolStripMenuItem.Name = "OnlyPositionNormalTexturedInformationToolStripMenuItem"
        Me.OnlyPositionNormalTexturedInformationToolStripMenuItem.Size = New System.Drawing.Size(331, 22)
        Me.OnlyPositionNormalTexturedInformationToolStripMenuItem.Text = "Position, Normal and UV  Only"
        'ExportWithHeightInformationTexturesAndShaddersToolStripMenuItem
        Me.ExportWithHeightInformationTexturesAndShaddersToolStripMenuItem.Name = "ExportWithHeightInformationTexturesAndShaddersToolStripMenuItem"
        Me.ExportWithHeightInformationTexturesAndShaddersToolStripMenuItem.Size = New System.Drawing.Size(331, 22)
        Me.ExportWithHeightInformationTexturesAndShaddersToolStripMenuItem.Text = "With Height Information, Textures, and Shadders"
        'XFileCompressedToolStripMenuItem2
        Me.XFileCompressedToolStripMenuItem2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OnlyPositionNormalTexturedInformationToolStripMenuItem1, Me.ExportWithHeightInformationTexturesAndShaddersToolStripMenuItem1})
        Me.XFileCompressedToolStripMenuItem2.Name = "XFileCompressedToolStripMenuItem2"
        Me.XFileCompressedToolStripMenuItem2.Size = New System.Drawing.Size(146, 22)
        Me.XFileCompressedToolStripMenuItem2.Text = "X File (Binary)"
        'OnlyPositionNormalTexturedInformationToolStripMenuItem1
        Me.OnlyPositionNormalTexturedInformationToolStripMenuItem1.Name = "OnlyPositionNormalTexturedInformationToolStripMenuItem1"
        Me.OnlyPositionNormalTexturedInformationToolStripMenuItem1.Size = New System.Drawing.Size(331, 22)
        Me.OnlyPositionNormalTexturedInformationToolStripMenuItem1.Text = "Position, Normal and UV  Only"
        'ExportWithHeightInformationTexturesAndShaddersToolStripMenuItem1
        Me.ExportWithHeightInformationTexturesAndShaddersToolStripMenuItem1.Name = "ExportWithHeightInformationTexturesAndShaddersToolStripMenuItem1"
        Me.ExportWithHeightInformationTexturesAndShaddersToolStripMenuItem1.Size = New System.Drawing.Size(331, 22)
        Me.ExportWithHeightInformationTexturesAndShaddersToolStripMenuItem1.Text = "With Height Information, Textures, and Shadders"
        'ToGeoemtryToolStripMenuItem
        Me.ToGeoemtryToolStripMenuItem.Name = "ToGeoemtryToolStripMenuItem"
        Me.ToGeoemtryToolStripMenuItem.Size = New System.Drawing.Size(217, 22)
        Me.ToGeoemtryToolStripMenuItem.Text = "To Geoemtry"
        'SkyContextMenuStrip
        Me.SkyContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SetAsActiveToolStripMenuItem1, Me.InactivateToolStripMenuItem, Me.RemoveToolStripMenuItem2, Me.EditSkyTextureToolStripMenuItem})
        Me.SkyContextMenuStrip.Name = "SkyContextMenuStrip"
        Me.SkyContextMenuStrip.Size = New System.Drawing.Size(141, 92)
        'SetAsActiveToolStripMenuItem1
        Me.SetAsActiveToolStripMenuItem1.Enabled = False
        Me.SetAsActiveToolStripMenuItem1.Name = "SetAsActiveToolStripMenuItem1"
        Me.SetAsActiveToolStripMenuItem1.Size = New System.Drawing.Size(140, 22)
        Me.SetAsActiveToolStripMenuItem1.Text = "Set as Active"
        'InactivateToolStripMenuItem
        Me.InactivateToolStripMenuItem.Enabled = False
        Me.InactivateToolStripMenuItem.Name = "InactivateToolStripMenuItem"
        Me.InactivateToolStripMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.InactivateToolStripMenuItem.Text = "Inactivate"
        'RemoveToolStripMenuItem2
        Me.RemoveToolStripMenuItem2.Image = My.Resources.Resources.editdelete
        Me.RemoveToolStripMenuItem2.Name = "RemoveToolStripMenuItem2"
        Me.RemoveToolStripMenuItem2.Size = New System.Drawing.Size(140, 22)
        Me.RemoveToolStripMenuItem2.Text = "Remove"
        'EditSkyTextureToolStripMenuItem
        Me.EditSkyTextureToolStripMenuItem.Image = My.Resources.Resources.edit
        Me.EditSkyTextureToolStripMenuItem.Name = "EditSkyTextureToolStripMenuItem"
        Me.EditSkyTextureToolStripMenuItem.Size = New System.Drawing.Size(140, 22)
        Me.EditSkyTextureToolStripMenuItem.Text = "Edit Texture"
        'BoneMenuStrip
        Me.BoneMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddGeometryToolStripMenuItem, Me.RemoveToolStripMenuItem3, Me.GotoBindingPoseToolStripMenuItem, Me.EnabledToolStripMenuItem, Me.CreateSkinnedMeshToolStripMenuItem, Me.AnimationNormalsOptionMenuItem, Me.AnimationSkinWeightsOptionsMenuItem, Me.AnimationSculpToolMenuItem, Me.ToolStripMenuItem7, Me.GeometryMenuToolStripMenuItem, Me.AnimationToolStripMenuItem, Me.SetBindingPoseToolStripMenuItem, Me.ExportToolStripMenuItem3})
        Me.BoneMenuStrip.Name = "BoneMenuStrip"
        Me.BoneMenuStrip.Size = New System.Drawing.Size(217, 290)
        'AddGeometryToolStripMenuItem
        Me.AddGeometryToolStripMenuItem.Image = My.Resources.Resources.GeometryAdd
        Me.AddGeometryToolStripMenuItem.Name = "AddGeometryToolStripMenuItem"
        Me.AddGeometryToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.AddGeometryToolStripMenuItem.Text = "Add Geometry"
        'RemoveToolStripMenuItem3
        Me.RemoveToolStripMenuItem3.Image = My.Resources.Resources.editdelete
        Me.RemoveToolStripMenuItem3.Name = "RemoveToolStripMenuItem3"
        Me.RemoveToolStripMenuItem3.Size = New System.Drawing.Size(216, 22)
        Me.RemoveToolStripMenuItem3.Text = "Remove"
        'GotoBindingPoseToolStripMenuItem
        Me.GotoBindingPoseToolStripMenuItem.Checked = True
        Me.GotoBindingPoseToolStripMenuItem.CheckOnClick = True
        Me.GotoBindingPoseToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.GotoBindingPoseToolStripMenuItem.Name = "GotoBindingPoseToolStripMenuItem"
        Me.GotoBindingPoseToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.GotoBindingPoseToolStripMenuItem.Text = "Binding Pose"
        'EnabledToolStripMenuItem
        Me.EnabledToolStripMenuItem.CheckOnClick = True
        Me.EnabledToolStripMenuItem.Name = "EnabledToolStripMenuItem"
        Me.EnabledToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.EnabledToolStripMenuItem.Text = "Enabled"
        'CreateSkinnedMeshToolStripMenuItem
        Me.CreateSkinnedMeshToolStripMenuItem.Name = "CreateSkinnedMeshToolStripMenuItem"
        Me.CreateSkinnedMeshToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.CreateSkinnedMeshToolStripMenuItem.Text = "Auto-Bind Skin to Skeleton"
        Me.CreateSkinnedMeshToolStripMenuItem.ToolTipText = "Automatically binds geometry attached to the selected bone using a closer to join" & _
            "t binding algorithm, with specified number of weights selected."
        'AnimationNormalsOptionMenuItem
        Me.AnimationNormalsOptionMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ComputeAnimationNormalsMenuItem})
        Me.AnimationNormalsOptionMenuItem.Name = "AnimationNormalsOptionMenuItem"
        Me.AnimationNormalsOptionMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.AnimationNormalsOptionMenuItem.Text = "Normals"
        'ComputeAnimationNormalsMenuItem
        Me.ComputeAnimationNormalsMenuItem.Name = "ComputeAnimationNormalsMenuItem"
        Me.ComputeAnimationNormalsMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.ComputeAnimationNormalsMenuItem.Text = "Compute Normals"
        'AnimationSkinWeightsOptionsMenuItem
        Me.AnimationSkinWeightsOptionsMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditAnimationWeightsMenuItem})
        Me.AnimationSkinWeightsOptionsMenuItem.Name = "AnimationSkinWeightsOptionsMenuItem"
        Me.AnimationSkinWeightsOptionsMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.AnimationSkinWeightsOptionsMenuItem.Text = "Skin Weights"
        'EditAnimationWeightsMenuItem
        Me.EditAnimationWeightsMenuItem.CheckOnClick = True
        Me.EditAnimationWeightsMenuItem.Image = My.Resources.Resources.edit
        Me.EditAnimationWeightsMenuItem.Name = "EditAnimationWeightsMenuItem"
        Me.EditAnimationWeightsMenuItem.Size = New System.Drawing.Size(165, 22)
        Me.EditAnimationWeightsMenuItem.Text = "Edit Skin Weights"
        'AnimationSculpToolMenuItem
        Me.AnimationSculpToolMenuItem.CheckOnClick = True
        Me.AnimationSculpToolMenuItem.Name = "AnimationSculpToolMenuItem"
        Me.AnimationSculpToolMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.AnimationSculpToolMenuItem.Text = "Sculpt Tool"
        'ToolStripMenuItem7
        Me.ToolStripMenuItem7.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditAnimationVerticesMenuItem, Me.ApplyTransformationsToAnimationMenuItem})
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(216, 22)
        Me.ToolStripMenuItem7.Text = "Vertices"
        'EditAnimationVerticesMenuItem
        Me.EditAnimationVerticesMenuItem.CheckOnClick = True
        Me.EditAnimationVerticesMenuItem.Image = My.Resources.Resources.edit
        Me.EditAnimationVerticesMenuItem.Name = "EditAnimationVerticesMenuItem"
        Me.EditAnimationVerticesMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.EditAnimationVerticesMenuItem.Text = "Edit Vertices"
        'ApplyTransformationsToAnimationMenuItem
        Me.ApplyTransformationsToAnimationMenuItem.Name = "ApplyTransformationsToAnimationMenuItem"
        Me.ApplyTransformationsToAnimationMenuItem.Size = New System.Drawing.Size(195, 22)
        Me.ApplyTransformationsToAnimationMenuItem.Text = "Apply Transformations"
        'GeometryMenuToolStripMenuItem
        Me.GeometryMenuToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DetachToolStripMenuItem, Me.RemoveToolStripMenuItem4})
        Me.GeometryMenuToolStripMenuItem.Image = My.Resources.Resources.Geometry
        Me.GeometryMenuToolStripMenuItem.Name = "GeometryMenuToolStripMenuItem"
        Me.GeometryMenuToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.GeometryMenuToolStripMenuItem.Text = "Geometry Menu"
        'DetachToolStripMenuItem
        Me.DetachToolStripMenuItem.Name = "DetachToolStripMenuItem"
        Me.DetachToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.DetachToolStripMenuItem.Text = "Detach"
        'RemoveToolStripMenuItem4
        Me.RemoveToolStripMenuItem4.Name = "RemoveToolStripMenuItem4"
        Me.RemoveToolStripMenuItem4.Size = New System.Drawing.Size(117, 22)
        Me.RemoveToolStripMenuItem4.Text = "Remove"
        'AnimationToolStripMenuItem
        Me.AnimationToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.KeyAllToolStripMenuItem, Me.KeySelectedBoneToolStripMenuItem})
        Me.AnimationToolStripMenuItem.Image = My.Resources.Resources.Animation
        Me.AnimationToolStripMenuItem.Name = "AnimationToolStripMenuItem"
        Me.AnimationToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.AnimationToolStripMenuItem.Text = "Animation"
        'KeyAllToolStripMenuItem
        Me.KeyAllToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AllToolStripMenuItem, Me.PositionToolStripMenuItem, Me.RotationToolStripMenuItem, Me.ScaleToolStripMenuItem})
        Me.KeyAllToolStripMenuItem.Image = My.Resources.Resources.KeysAddAll
        Me.KeyAllToolStripMenuItem.Name = "KeyAllToolStripMenuItem"
        Me.KeyAllToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.KeyAllToolStripMenuItem.Text = "Key All"
        'AllToolStripMenuItem
        Me.AllToolStripMenuItem.Name = "AllToolStripMenuItem"
        Me.AllToolStripMenuItem.Size = New System.Drawing.Size(119, 22)
        Me.AllToolStripMenuItem.Text = "All"
        'PositionToolStripMenuItem
        Me.PositionToolStripMenuItem.Image = My.Resources.Resources.Translate
        Me.PositionToolStripMenuItem.Name = "PositionToolStripMenuItem"
        Me.PositionToolStripMenuItem.Size = New System.Drawing.Size(119, 22)
        Me.PositionToolStripMenuItem.Text = "Position"
        'RotationToolStripMenuItem
        Me.RotationToolStripMenuItem.Image = My.Resources.Resources.RotationSmall
        Me.RotationToolStripMenuItem.Name = "RotationToolStripMenuItem"
        Me.RotationToolStripMenuItem.Size = New System.Drawing.Size(119, 22)
        Me.RotationToolStripMenuItem.Text = "Rotation"
        'ScaleToolStripMenuItem
        Me.ScaleToolStripMenuItem.Image = My.Resources.Resources.Scale
        Me.ScaleToolStripMenuItem.Name = "ScaleToolStripMenuItem"
        Me.ScaleToolStripMenuItem.Size = New System.Drawing.Size(119, 22)
        Me.ScaleToolStripMenuItem.Text = "Scale"
        'KeySelectedBoneToolStripMenuItem
        Me.KeySelectedBoneToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AllToolStripMenuItem1, Me.PositionToolStripMenuItem1, Me.RotationToolStripMenuItem1, Me.ScaleToolStripMenuItem1})
        Me.KeySelectedBoneToolStripMenuItem.Image = My.Resources.Resources.KeysSmall
        Me.KeySelectedBoneToolStripMenuItem.Name = "KeySelectedBoneToolStripMenuItem"
        Me.KeySelectedBoneToolStripMenuItem.Size = New System.Drawing.Size(170, 22)
        Me.KeySelectedBoneToolStripMenuItem.Text = "Key Selected Bone"
        'AllToolStripMenuItem1
        Me.AllToolStripMenuItem1.Name = "AllToolStripMenuItem1"
        Me.AllToolStripMenuItem1.Size = New System.Drawing.Size(119, 22)
        Me.AllToolStripMenuItem1.Text = "All"
        'PositionToolStripMenuItem1
        Me.PositionToolStripMenuItem1.Image = My.Resources.Resources.Translate
        Me.PositionToolStripMenuItem1.Name = "PositionToolStripMenuItem1"
        Me.PositionToolStripMenuItem1.Size = New System.Drawing.Size(119, 22)
        Me.PositionToolStripMenuItem1.Text = "Position"
        'RotationToolStripMenuItem1
        Me.RotationToolStripMenuItem1.Image = My.Resources.Resources.RotationSmall
        Me.RotationToolStripMenuItem1.Name = "RotationToolStripMenuItem1"
        Me.RotationToolStripMenuItem1.Size = New System.Drawing.Size(119, 22)
        Me.RotationToolStripMenuItem1.Text = "Rotation"
        'ScaleToolStripMenuItem1
        Me.ScaleToolStripMenuItem1.Image = My.Resources.Resources.Scale
        Me.ScaleToolStripMenuItem1.Name = "ScaleToolStripMenuItem1"
        Me.ScaleToolStripMenuItem1.Size = New System.Drawing.Size(119, 22)
        Me.ScaleToolStripMenuItem1.Text = "Scale"
        'SetBindingPoseToolStripMenuItem
        Me.SetBindingPoseToolStripMenuItem.Name = "SetBindingPoseToolStripMenuItem"
        Me.SetBindingPoseToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.SetBindingPoseToolStripMenuItem.Text = "Set Binding Pose"
        'ExportToolStripMenuItem3
        Me.ExportToolStripMenuItem3.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.XFileTextFormatToolStripMenuItem, Me.XFileCompressedToolStripMenuItem1})
        Me.ExportToolStripMenuItem3.Name = "ExportToolStripMenuItem3"
        Me.ExportToolStripMenuItem3.Size = New System.Drawing.Size(216, 22)
        Me.ExportToolStripMenuItem3.Text = "Export"
        'XFileTextFormatToolStripMenuItem
        Me.XFileTextFormatToolStripMenuItem.Name = "XFileTextFormatToolStripMenuItem"
        Me.XFileTextFormatToolStripMenuItem.Size = New System.Drawing.Size(146, 22)
        Me.XFileTextFormatToolStripMenuItem.Text = "X File (Text)"
        'XFileCompressedToolStripMenuItem1
        Me.XFileCompressedToolStripMenuItem1.Name = "XFileCompressedToolStripMenuItem1"
        Me.XFileCompressedToolStripMenuItem1.Size = New System.Drawing.Size(146, 22)
        Me.XFileCompressedToolStripMenuItem1.Text = "X File (Binary)"
        'AllEffectsMenuStrip
        Me.AllEffectsMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LoadHLSLEffectFileToolStripMenuItem, Me.AddNewEffectToolStripMenuItem})
        Me.AllEffectsMenuStrip.Name = "AllEffectsMenuStrip"
        Me.AllEffectsMenuStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.AllEffectsMenuStrip.Size = New System.Drawing.Size(185, 48)
        'LoadHLSLEffectFileToolStripMenuItem
        Me.LoadHLSLEffectFileToolStripMenuItem.Image = My.Resources.Resources.OpenSmall
        Me.LoadHLSLEffectFileToolStripMenuItem.Name = "LoadHLSLEffectFileToolStripMenuItem"
        Me.LoadHLSLEffectFileToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.LoadHLSLEffectFileToolStripMenuItem.Text = "Load HLSL Effect File"
        'AddNewEffectToolStripMenuItem
        Me.AddNewEffectToolStripMenuItem.Image = My.Resources.Resources.NewFXSmall
        Me.AddNewEffectToolStripMenuItem.Name = "AddNewEffectToolStripMenuItem"
        Me.AddNewEffectToolStripMenuItem.Size = New System.Drawing.Size(184, 22)
        Me.AddNewEffectToolStripMenuItem.Text = "Add New Effect"
        'HLSLMenustrip
        Me.HLSLMenustrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteToolStripMenuItem3, Me.EditToolStripMenuItem1})
        Me.HLSLMenustrip.Name = "HLSLMenustrip"
        Me.HLSLMenustrip.Size = New System.Drawing.Size(108, 48)
        'DeleteToolStripMenuItem3
        Me.DeleteToolStripMenuItem3.Image = My.Resources.Resources.editdelete
        Me.DeleteToolStripMenuItem3.Name = "DeleteToolStripMenuItem3"
        Me.DeleteToolStripMenuItem3.Size = New System.Drawing.Size(107, 22)
        Me.DeleteToolStripMenuItem3.Text = "Delete"
        'EditToolStripMenuItem1
        Me.EditToolStripMenuItem1.Image = My.Resources.Resources.edit
        Me.EditToolStripMenuItem1.Name = "EditToolStripMenuItem1"
        Me.EditToolStripMenuItem1.Size = New System.Drawing.Size(107, 22)
        Me.EditToolStripMenuItem1.Text = "Edit"
        'BottomPanel
        Me.BottomPanel.BackColor = System.Drawing.SystemColors.Control
        Me.BottomPanel.Controls.Add(Me.MousePos)
        Me.BottomPanel.Controls.Add(Me.AnimationController)
        Me.BottomPanel.Controls.Add(Me.EditModeLabel)
        Me.BottomPanel.Controls.Add(Me.ProgressNotificationLable)
        Me.BottomPanel.Controls.Add(Me.ProgressNotificationBar)
        Me.BottomPanel.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.BottomPanel.Location = New System.Drawing.Point(0, 690)
        Me.BottomPanel.Name = "BottomPanel"
        Me.BottomPanel.Size = New System.Drawing.Size(1230, 141)
        Me.BottomPanel.TabIndex = 3
        'MousePos
        Me.MousePos.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MousePos.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.MousePos.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MousePos.Location = New System.Drawing.Point(1106, 122)
        Me.MousePos.Name = "MousePos"
        Me.MousePos.Size = New System.Drawing.Size(121, 15)
        Me.MousePos.TabIndex = 3
        Me.MousePos.Text = "X:  Y:  "
        'AnimationController
        Me.AnimationController.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AnimationController.FramsXSecond = 30
        Me.AnimationController.Location = New System.Drawing.Point(2, 4)
        Me.AnimationController.Margin = New System.Windows.Forms.Padding(2)
        Me.AnimationController.MaxTrackValue = 60
        Me.AnimationController.Name = "AnimationController"
        Me.AnimationController.Size = New System.Drawing.Size(1235, 110)
        Me.AnimationController.TabIndex = 0
        Me.AnimationController.Value = 0
        'SubdivideX4ToolStripMenuItem
        Me.SubdivideX4ToolStripMenuItem.Name = "SubdivideX4ToolStripMenuItem"
        Me.SubdivideX4ToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.SubdivideX4ToolStripMenuItem.Text = "Subdivide x 4"
        'MainForm
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(1230, 831)
        Me.Controls.Add(Me.ViewerContainer)
        Me.Controls.Add(Me.RightPanel)
        Me.Controls.Add(Me.LeftPanel)
        Me.Controls.Add(Me.BottomPanel)
        Me.Controls.Add(Me.TopPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MainFormMenuStrip
        Me.Name = "MainForm"
        Me.Text = "Nimbus Standard Edition"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.TopPanel.ResumeLayout(False)
        Me.TopPanel.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.MainFormMenuStrip.ResumeLayout(False)
        Me.MainFormMenuStrip.PerformLayout()
        Me.LeftPanel.ResumeLayout(False)
        Me.CameraMenuStrip.ResumeLayout(False)
        Me.AllCamerasMenuStrip.ResumeLayout(False)
        Me.AllLightsMenuStrip.ResumeLayout(False)
        Me.LightMenuStrip.ResumeLayout(False)
        Me.AllGeometryMenuStrip.ResumeLayout(False)
        Me.GeometryMenuStrip.ResumeLayout(False)
        Me.MaterialMenuStrip.ResumeLayout(False)
        Me.EditVerticesMenuStrip.ResumeLayout(False)
        Me.EditFacesMenuStrip.ResumeLayout(False)
        Me.RightPanel.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SpriteMenuStrip.ResumeLayout(False)
        Me.AnimatedSpritesMenuStrip.ResumeLayout(False)
        Me.ParticleEngineMenuStrip.ResumeLayout(False)
        Me.SceneMenuStrip.ResumeLayout(False)
        Me.AllAnimationMenuStrip.ResumeLayout(False)
        Me.TerrainMenuStrip.ResumeLayout(False)
        Me.SkyContextMenuStrip.ResumeLayout(False)
        Me.BoneMenuStrip.ResumeLayout(False)
        Me.AllEffectsMenuStrip.ResumeLayout(False)
        Me.HLSLMenustrip.ResumeLayout(False)
        Me.BottomPanel.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
