Partial Class EffectEditor
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.NewToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.OpenToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.SaveToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.toolStripSeparator = New System.Windows.Forms.ToolStripSeparator
        Me.CutToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.CopyToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.PasteToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.FindText = New System.Windows.Forms.ToolStripButton
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.CompileToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripDropDownButton1 = New System.Windows.Forms.ToolStripDropDownButton
        Me.DebugginEnabledToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ForceSoftwareShadersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NoPreShadersToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NoOptimizationsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.HelpToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.EditEffect = New System.Windows.Forms.RichTextBox
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemCopy = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemCut = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItemPaste = New System.Windows.Forms.ToolStripMenuItem
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.GlobalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.STANDARDSGLOBALToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StandardMaterialGlobalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StandardPreProcessEffectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StandardPostProcessEffectToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AmbientToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TextureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DTextureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RenderTargetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DepthStencilToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DiffuseTexutreToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.HLSLVirtualMachineFunctionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NimbusGeneratedFunctionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NoiseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NoiseToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ColoredNoiseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TilableNoiseToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TilableNoiseToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ColoredNoiseToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.TurbulenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TurbulenceToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ColoredTurbulenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TilableTurbulenceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TurbulenceToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.ColoredTurbulenceToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.SolidColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DTextureVolumeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DTextureToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.HLSL3DVirtualMachineToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripMenuItem
        Me.CubeTexutreToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CubeTextureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TextureFunction2DToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TextureFunction3DToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.VertexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PositionOnlyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PositionNormalToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PositionNormalTexturedToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PositionNormalTangentBinormalTextureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LightPositionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LightStructureToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LightPositionToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.LightDiffuseColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LightAmbientColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LightSpecularColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DirectionalLightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LightStructureToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.LightDirectionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LightDiffuseColorToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.LightAmbientColorToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.LightSpecularColorToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.SpotLightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LightStructureToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.LightPositionToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.LightDirectionToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.InnerConeAngleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.OutterConeAngleToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LightDiffuseColorToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.LightAmbientColorToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.LightSpecularColorToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.CameraToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.CameraWorldPositionToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MaterialToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MaterialAmbientColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DiffuseColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SpecularColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EmmisiveColorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SpecularPowerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TransformationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WorldMatrixToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ViewMatrixToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ProjectionMatrixToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WorldViewMatrixToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.WorldViewProjectionMatrixToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TechniquePassToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TechniqueToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.EmptyPassToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TimeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AbsoluteTimeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ElapsedTimeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.VariableToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FloatToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FloatSliderWidgetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.FloatNumericUpDownWidgetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Float3VectorWidgetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Float3ColorWidgetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Float4VectorWidgetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Float4ColorWidgetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BoolToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.IntegerToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.IntegerSliderWidgetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.IntegerNumericUpDownWidgetToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.InsertFilePathToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripProgressBar1 = New System.Windows.Forms.ToolStripProgressBar
        Me.ToolStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewToolStripButton, Me.OpenToolStripButton, Me.SaveToolStripButton, Me.toolStripSeparator, Me.CutToolStripButton, Me.CopyToolStripButton, Me.PasteToolStripButton, Me.FindText, Me.toolStripSeparator1, Me.CompileToolStripButton, Me.ToolStripDropDownButton1, Me.ToolStripSeparator2, Me.HelpToolStripButton})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(964, 31)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'NewToolStripButton
        '
        Me.NewToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.NewToolStripButton.Image = My.Resources.Resources.NewFXSmall
        Me.NewToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NewToolStripButton.Name = "NewToolStripButton"
        Me.NewToolStripButton.Size = New System.Drawing.Size(28, 28)
        Me.NewToolStripButton.Text = "&New"
        '
        'OpenToolStripButton
        '
        Me.OpenToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.OpenToolStripButton.Image = My.Resources.Resources.OpenSmall
        Me.OpenToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.OpenToolStripButton.Name = "OpenToolStripButton"
        Me.OpenToolStripButton.Size = New System.Drawing.Size(28, 28)
        Me.OpenToolStripButton.Text = "&Open"
        '
        'SaveToolStripButton
        '
        Me.SaveToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.SaveToolStripButton.Image = My.Resources.Resources.SaveSmall
        Me.SaveToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.SaveToolStripButton.Name = "SaveToolStripButton"
        Me.SaveToolStripButton.Size = New System.Drawing.Size(28, 28)
        Me.SaveToolStripButton.Text = "&Save"
        '
        'toolStripSeparator
        '
        Me.toolStripSeparator.Name = "toolStripSeparator"
        Me.toolStripSeparator.Size = New System.Drawing.Size(6, 31)
        '
        'CutToolStripButton
        '
        Me.CutToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CutToolStripButton.Image = My.Resources.Resources.CutSmall
        Me.CutToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CutToolStripButton.Name = "CutToolStripButton"
        Me.CutToolStripButton.Size = New System.Drawing.Size(28, 28)
        Me.CutToolStripButton.Text = "C&ut"
        '
        'CopyToolStripButton
        '
        Me.CopyToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CopyToolStripButton.Image = My.Resources.Resources.CopySmall
        Me.CopyToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CopyToolStripButton.Name = "CopyToolStripButton"
        Me.CopyToolStripButton.Size = New System.Drawing.Size(28, 28)
        Me.CopyToolStripButton.Text = "&Copy"
        '
        'PasteToolStripButton
        '
        Me.PasteToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.PasteToolStripButton.Image = My.Resources.Resources.PasteSmall
        Me.PasteToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PasteToolStripButton.Name = "PasteToolStripButton"
        Me.PasteToolStripButton.Size = New System.Drawing.Size(28, 28)
        Me.PasteToolStripButton.Text = "&Paste"
        '
        'FindText
        '
        Me.FindText.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FindText.Image = My.Resources.Resources.Search
        Me.FindText.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FindText.Name = "FindText"
        Me.FindText.Size = New System.Drawing.Size(28, 28)
        Me.FindText.Text = "Find..."
        Me.FindText.ToolTipText = "Find...."
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(6, 31)
        '
        'CompileToolStripButton
        '
        Me.CompileToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CompileToolStripButton.Image = My.Resources.Resources.Compile
        Me.CompileToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CompileToolStripButton.Name = "CompileToolStripButton"
        Me.CompileToolStripButton.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.CompileToolStripButton.Size = New System.Drawing.Size(31, 28)
        Me.CompileToolStripButton.Text = "Compile"
        Me.CompileToolStripButton.ToolTipText = "Compile..."
        '
        'ToolStripDropDownButton1
        '
        Me.ToolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripDropDownButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DebugginEnabledToolStripMenuItem, Me.ForceSoftwareShadersToolStripMenuItem, Me.NoPreShadersToolStripMenuItem, Me.NoOptimizationsToolStripMenuItem})
        Me.ToolStripDropDownButton1.Image = My.Resources.Resources.Flags
        Me.ToolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButton1.Name = "ToolStripDropDownButton1"
        Me.ToolStripDropDownButton1.Size = New System.Drawing.Size(37, 28)
        Me.ToolStripDropDownButton1.Text = "ToolStripDropDownButton1"
        '
        'DebugginEnabledToolStripMenuItem
        '
        Me.DebugginEnabledToolStripMenuItem.Checked = True
        Me.DebugginEnabledToolStripMenuItem.CheckOnClick = True
        Me.DebugginEnabledToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DebugginEnabledToolStripMenuItem.Name = "DebugginEnabledToolStripMenuItem"
        Me.DebugginEnabledToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.DebugginEnabledToolStripMenuItem.Text = "Debuggin Enabled"
        '
        'ForceSoftwareShadersToolStripMenuItem
        '
        Me.ForceSoftwareShadersToolStripMenuItem.CheckOnClick = True
        Me.ForceSoftwareShadersToolStripMenuItem.Name = "ForceSoftwareShadersToolStripMenuItem"
        Me.ForceSoftwareShadersToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.ForceSoftwareShadersToolStripMenuItem.Text = "Force Software Shaders"
        '
        'NoPreShadersToolStripMenuItem
        '
        Me.NoPreShadersToolStripMenuItem.Checked = True
        Me.NoPreShadersToolStripMenuItem.CheckOnClick = True
        Me.NoPreShadersToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.NoPreShadersToolStripMenuItem.Name = "NoPreShadersToolStripMenuItem"
        Me.NoPreShadersToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.NoPreShadersToolStripMenuItem.Text = "No PreShaders"
        '
        'NoOptimizationsToolStripMenuItem
        '
        Me.NoOptimizationsToolStripMenuItem.CheckOnClick = True
        Me.NoOptimizationsToolStripMenuItem.Name = "NoOptimizationsToolStripMenuItem"
        Me.NoOptimizationsToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.NoOptimizationsToolStripMenuItem.Text = "No Optimizations"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 31)
        '
        'HelpToolStripButton
        '
        Me.HelpToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.HelpToolStripButton.Enabled = False
        Me.HelpToolStripButton.Image = My.Resources.Resources.SymbolHelpSmall
        Me.HelpToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.HelpToolStripButton.Name = "HelpToolStripButton"
        Me.HelpToolStripButton.Size = New System.Drawing.Size(28, 28)
        Me.HelpToolStripButton.Text = "He&lp"
        '
        'TextBox1
        '
        Me.TextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.TextBox1.Location = New System.Drawing.Point(0, 635)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox1.Size = New System.Drawing.Size(964, 81)
        Me.TextBox1.TabIndex = 2
        '
        'EditEffect
        '
        Me.EditEffect.AcceptsTab = True
        Me.EditEffect.AutoWordSelection = True
        Me.EditEffect.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.EditEffect.ContextMenuStrip = Me.ContextMenuStrip1
        Me.EditEffect.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EditEffect.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EditEffect.HideSelection = False
        Me.EditEffect.Location = New System.Drawing.Point(0, 31)
        Me.EditEffect.Name = "EditEffect"
        Me.EditEffect.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedBoth
        Me.EditEffect.ShowSelectionMargin = True
        Me.EditEffect.Size = New System.Drawing.Size(964, 604)
        Me.EditEffect.TabIndex = 3
        Me.EditEffect.Text = ""
        Me.EditEffect.WordWrap = False
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemCopy, Me.ToolStripMenuItemCut, Me.ToolStripMenuItemPaste, Me.SelectAllToolStripMenuItem, Me.ToolStripMenuItem1, Me.InsertFilePathToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(152, 136)
        '
        'ToolStripMenuItemCopy
        '
        Me.ToolStripMenuItemCopy.Name = "ToolStripMenuItemCopy"
        Me.ToolStripMenuItemCopy.Size = New System.Drawing.Size(151, 22)
        Me.ToolStripMenuItemCopy.Text = "Copy"
        '
        'ToolStripMenuItemCut
        '
        Me.ToolStripMenuItemCut.Name = "ToolStripMenuItemCut"
        Me.ToolStripMenuItemCut.Size = New System.Drawing.Size(151, 22)
        Me.ToolStripMenuItemCut.Text = "Cut"
        '
        'ToolStripMenuItemPaste
        '
        Me.ToolStripMenuItemPaste.Name = "ToolStripMenuItemPaste"
        Me.ToolStripMenuItemPaste.Size = New System.Drawing.Size(151, 22)
        Me.ToolStripMenuItemPaste.Text = "Paste"
        '
        'SelectAllToolStripMenuItem
        '
        Me.SelectAllToolStripMenuItem.Name = "SelectAllToolStripMenuItem"
        Me.SelectAllToolStripMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.SelectAllToolStripMenuItem.Text = "Select All"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GlobalToolStripMenuItem, Me.TextureToolStripMenuItem, Me.VertexToolStripMenuItem, Me.LightToolStripMenuItem, Me.CameraToolStripMenuItem, Me.MaterialToolStripMenuItem, Me.TransformationToolStripMenuItem, Me.TechniquePassToolStripMenuItem, Me.TimeToolStripMenuItem, Me.VariableToolStripMenuItem})
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(151, 22)
        Me.ToolStripMenuItem1.Text = "Snippets"
        '
        'GlobalToolStripMenuItem
        '
        Me.GlobalToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.STANDARDSGLOBALToolStripMenuItem, Me.AmbientToolStripMenuItem})
        Me.GlobalToolStripMenuItem.Name = "GlobalToolStripMenuItem"
        Me.GlobalToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.GlobalToolStripMenuItem.Text = "General"
        '
        'STANDARDSGLOBALToolStripMenuItem
        '
        Me.STANDARDSGLOBALToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StandardMaterialGlobalToolStripMenuItem, Me.StandardPreProcessEffectToolStripMenuItem, Me.StandardPostProcessEffectToolStripMenuItem})
        Me.STANDARDSGLOBALToolStripMenuItem.Name = "STANDARDSGLOBALToolStripMenuItem"
        Me.STANDARDSGLOBALToolStripMenuItem.Size = New System.Drawing.Size(121, 22)
        Me.STANDARDSGLOBALToolStripMenuItem.Text = "GLOBAL "
        '
        'StandardMaterialGlobalToolStripMenuItem
        '
        Me.StandardMaterialGlobalToolStripMenuItem.Name = "StandardMaterialGlobalToolStripMenuItem"
        Me.StandardMaterialGlobalToolStripMenuItem.Size = New System.Drawing.Size(220, 22)
        Me.StandardMaterialGlobalToolStripMenuItem.Text = "Standard Material Global "
        '
        'StandardPreProcessEffectToolStripMenuItem
        '
        Me.StandardPreProcessEffectToolStripMenuItem.Name = "StandardPreProcessEffectToolStripMenuItem"
        Me.StandardPreProcessEffectToolStripMenuItem.Size = New System.Drawing.Size(220, 22)
        Me.StandardPreProcessEffectToolStripMenuItem.Text = "Standard PreProcess Effect"
        '
        'StandardPostProcessEffectToolStripMenuItem
        '
        Me.StandardPostProcessEffectToolStripMenuItem.Name = "StandardPostProcessEffectToolStripMenuItem"
        Me.StandardPostProcessEffectToolStripMenuItem.Size = New System.Drawing.Size(220, 22)
        Me.StandardPostProcessEffectToolStripMenuItem.Text = "Standard PostProcess Effect"
        '
        'AmbientToolStripMenuItem
        '
        Me.AmbientToolStripMenuItem.Name = "AmbientToolStripMenuItem"
        Me.AmbientToolStripMenuItem.Size = New System.Drawing.Size(121, 22)
        Me.AmbientToolStripMenuItem.Text = "Ambient"
        '
        'TextureToolStripMenuItem
        '
        Me.TextureToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DTextureToolStripMenuItem, Me.DTextureVolumeToolStripMenuItem, Me.CubeTexutreToolStripMenuItem, Me.TextureFunction2DToolStripMenuItem, Me.TextureFunction3DToolStripMenuItem})
        Me.TextureToolStripMenuItem.Name = "TextureToolStripMenuItem"
        Me.TextureToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.TextureToolStripMenuItem.Text = "Texture"
        '
        'DTextureToolStripMenuItem
        '
        Me.DTextureToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RenderTargetToolStripMenuItem, Me.DepthStencilToolStripMenuItem, Me.DiffuseTexutreToolStripMenuItem, Me.HLSLVirtualMachineFunctionToolStripMenuItem, Me.NimbusGeneratedFunctionToolStripMenuItem})
        Me.DTextureToolStripMenuItem.Name = "DTextureToolStripMenuItem"
        Me.DTextureToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.DTextureToolStripMenuItem.Text = "2D Texture"
        '
        'RenderTargetToolStripMenuItem
        '
        Me.RenderTargetToolStripMenuItem.Name = "RenderTargetToolStripMenuItem"
        Me.RenderTargetToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.RenderTargetToolStripMenuItem.Text = "Render Target"
        '
        'DepthStencilToolStripMenuItem
        '
        Me.DepthStencilToolStripMenuItem.Name = "DepthStencilToolStripMenuItem"
        Me.DepthStencilToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.DepthStencilToolStripMenuItem.Text = "Depth Stencil"
        '
        'DiffuseTexutreToolStripMenuItem
        '
        Me.DiffuseTexutreToolStripMenuItem.Name = "DiffuseTexutreToolStripMenuItem"
        Me.DiffuseTexutreToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.DiffuseTexutreToolStripMenuItem.Text = "Diffuse Texutre"
        '
        'HLSLVirtualMachineFunctionToolStripMenuItem
        '
        Me.HLSLVirtualMachineFunctionToolStripMenuItem.Name = "HLSLVirtualMachineFunctionToolStripMenuItem"
        Me.HLSLVirtualMachineFunctionToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.HLSLVirtualMachineFunctionToolStripMenuItem.Text = "HLSL Virtual Machine Function"
        '
        'NimbusGeneratedFunctionToolStripMenuItem
        '
        Me.NimbusGeneratedFunctionToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NoiseToolStripMenuItem, Me.TilableNoiseToolStripMenuItem, Me.TurbulenceToolStripMenuItem, Me.TilableTurbulenceToolStripMenuItem, Me.SolidColorToolStripMenuItem})
        Me.NimbusGeneratedFunctionToolStripMenuItem.Name = "NimbusGeneratedFunctionToolStripMenuItem"
        Me.NimbusGeneratedFunctionToolStripMenuItem.Size = New System.Drawing.Size(237, 22)
        Me.NimbusGeneratedFunctionToolStripMenuItem.Text = "Nimbus Generated Function"
        '
        'NoiseToolStripMenuItem
        '
        Me.NoiseToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NoiseToolStripMenuItem1, Me.ColoredNoiseToolStripMenuItem})
        Me.NoiseToolStripMenuItem.Name = "NoiseToolStripMenuItem"
        Me.NoiseToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.NoiseToolStripMenuItem.Text = "Noise"
        '
        'NoiseToolStripMenuItem1
        '
        Me.NoiseToolStripMenuItem1.Name = "NoiseToolStripMenuItem1"
        Me.NoiseToolStripMenuItem1.Size = New System.Drawing.Size(149, 22)
        Me.NoiseToolStripMenuItem1.Text = "Noise"
        '
        'ColoredNoiseToolStripMenuItem
        '
        Me.ColoredNoiseToolStripMenuItem.Name = "ColoredNoiseToolStripMenuItem"
        Me.ColoredNoiseToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.ColoredNoiseToolStripMenuItem.Text = "Colored Noise"
        '
        'TilableNoiseToolStripMenuItem
        '
        Me.TilableNoiseToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TilableNoiseToolStripMenuItem1, Me.ColoredNoiseToolStripMenuItem1})
        Me.TilableNoiseToolStripMenuItem.Name = "TilableNoiseToolStripMenuItem"
        Me.TilableNoiseToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.TilableNoiseToolStripMenuItem.Text = "Tilable Noise"
        '
        'TilableNoiseToolStripMenuItem1
        '
        Me.TilableNoiseToolStripMenuItem1.Name = "TilableNoiseToolStripMenuItem1"
        Me.TilableNoiseToolStripMenuItem1.Size = New System.Drawing.Size(149, 22)
        Me.TilableNoiseToolStripMenuItem1.Text = "Noise"
        '
        'ColoredNoiseToolStripMenuItem1
        '
        Me.ColoredNoiseToolStripMenuItem1.Name = "ColoredNoiseToolStripMenuItem1"
        Me.ColoredNoiseToolStripMenuItem1.Size = New System.Drawing.Size(149, 22)
        Me.ColoredNoiseToolStripMenuItem1.Text = "Colored Noise"
        '
        'TurbulenceToolStripMenuItem
        '
        Me.TurbulenceToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TurbulenceToolStripMenuItem1, Me.ColoredTurbulenceToolStripMenuItem})
        Me.TurbulenceToolStripMenuItem.Name = "TurbulenceToolStripMenuItem"
        Me.TurbulenceToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.TurbulenceToolStripMenuItem.Text = "Turbulence"
        '
        'TurbulenceToolStripMenuItem1
        '
        Me.TurbulenceToolStripMenuItem1.Name = "TurbulenceToolStripMenuItem1"
        Me.TurbulenceToolStripMenuItem1.Size = New System.Drawing.Size(179, 22)
        Me.TurbulenceToolStripMenuItem1.Text = "Turbulence"
        '
        'ColoredTurbulenceToolStripMenuItem
        '
        Me.ColoredTurbulenceToolStripMenuItem.Name = "ColoredTurbulenceToolStripMenuItem"
        Me.ColoredTurbulenceToolStripMenuItem.Size = New System.Drawing.Size(179, 22)
        Me.ColoredTurbulenceToolStripMenuItem.Text = "Colored Turbulence"
        '
        'TilableTurbulenceToolStripMenuItem
        '
        Me.TilableTurbulenceToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TurbulenceToolStripMenuItem2, Me.ColoredTurbulenceToolStripMenuItem1})
        Me.TilableTurbulenceToolStripMenuItem.Name = "TilableTurbulenceToolStripMenuItem"
        Me.TilableTurbulenceToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.TilableTurbulenceToolStripMenuItem.Text = "Tilable Turbulence"
        '
        'TurbulenceToolStripMenuItem2
        '
        Me.TurbulenceToolStripMenuItem2.Name = "TurbulenceToolStripMenuItem2"
        Me.TurbulenceToolStripMenuItem2.Size = New System.Drawing.Size(179, 22)
        Me.TurbulenceToolStripMenuItem2.Text = "Turbulence"
        '
        'ColoredTurbulenceToolStripMenuItem1
        '
        Me.ColoredTurbulenceToolStripMenuItem1.Name = "ColoredTurbulenceToolStripMenuItem1"
        Me.ColoredTurbulenceToolStripMenuItem1.Size = New System.Drawing.Size(179, 22)
        Me.ColoredTurbulenceToolStripMenuItem1.Text = "Colored Turbulence"
        '
        'SolidColorToolStripMenuItem
        '
        Me.SolidColorToolStripMenuItem.Name = "SolidColorToolStripMenuItem"
        Me.SolidColorToolStripMenuItem.Size = New System.Drawing.Size(172, 22)
        Me.SolidColorToolStripMenuItem.Text = "Solid Color"
        '
        'DTextureVolumeToolStripMenuItem
        '
        Me.DTextureVolumeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DTextureToolStripMenuItem1, Me.HLSL3DVirtualMachineToolStripMenuItem, Me.ToolStripMenuItem2})
        Me.DTextureVolumeToolStripMenuItem.Name = "DTextureVolumeToolStripMenuItem"
        Me.DTextureVolumeToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.DTextureVolumeToolStripMenuItem.Text = "3D Texture (Volume)"
        '
        'DTextureToolStripMenuItem1
        '
        Me.DTextureToolStripMenuItem1.Name = "DTextureToolStripMenuItem1"
        Me.DTextureToolStripMenuItem1.Size = New System.Drawing.Size(254, 22)
        Me.DTextureToolStripMenuItem1.Text = "3D Texture"
        '
        'HLSL3DVirtualMachineToolStripMenuItem
        '
        Me.HLSL3DVirtualMachineToolStripMenuItem.Name = "HLSL3DVirtualMachineToolStripMenuItem"
        Me.HLSL3DVirtualMachineToolStripMenuItem.Size = New System.Drawing.Size(254, 22)
        Me.HLSL3DVirtualMachineToolStripMenuItem.Text = "HLSL 3D Virtual Machine Function"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItem3, Me.ToolStripMenuItem4, Me.ToolStripMenuItem5, Me.ToolStripMenuItem6, Me.ToolStripMenuItem7})
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(254, 22)
        Me.ToolStripMenuItem2.Text = "Nimbus Generated Function"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(172, 22)
        Me.ToolStripMenuItem3.Text = "Noise"
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(172, 22)
        Me.ToolStripMenuItem4.Text = "Tilable Noise"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(172, 22)
        Me.ToolStripMenuItem5.Text = "Turbulence"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(172, 22)
        Me.ToolStripMenuItem6.Text = "Tilable Turbulence"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(172, 22)
        Me.ToolStripMenuItem7.Text = "Solid Color"
        '
        'CubeTexutreToolStripMenuItem
        '
        Me.CubeTexutreToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CubeTextureToolStripMenuItem})
        Me.CubeTexutreToolStripMenuItem.Name = "CubeTexutreToolStripMenuItem"
        Me.CubeTexutreToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.CubeTexutreToolStripMenuItem.Text = "Cube Texutre"
        '
        'CubeTextureToolStripMenuItem
        '
        Me.CubeTextureToolStripMenuItem.Name = "CubeTextureToolStripMenuItem"
        Me.CubeTextureToolStripMenuItem.Size = New System.Drawing.Size(144, 22)
        Me.CubeTextureToolStripMenuItem.Text = "Cube Texture"
        '
        'TextureFunction2DToolStripMenuItem
        '
        Me.TextureFunction2DToolStripMenuItem.Name = "TextureFunction2DToolStripMenuItem"
        Me.TextureFunction2DToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.TextureFunction2DToolStripMenuItem.Text = "Texture Function 2D"
        '
        'TextureFunction3DToolStripMenuItem
        '
        Me.TextureFunction3DToolStripMenuItem.Name = "TextureFunction3DToolStripMenuItem"
        Me.TextureFunction3DToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.TextureFunction3DToolStripMenuItem.Text = "Texture Function 3D"
        '
        'VertexToolStripMenuItem
        '
        Me.VertexToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PositionOnlyToolStripMenuItem, Me.PositionNormalToolStripMenuItem, Me.PositionNormalTexturedToolStripMenuItem, Me.PositionNormalTangentBinormalTextureToolStripMenuItem})
        Me.VertexToolStripMenuItem.Name = "VertexToolStripMenuItem"
        Me.VertexToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.VertexToolStripMenuItem.Text = "Vertex"
        '
        'PositionOnlyToolStripMenuItem
        '
        Me.PositionOnlyToolStripMenuItem.Name = "PositionOnlyToolStripMenuItem"
        Me.PositionOnlyToolStripMenuItem.Size = New System.Drawing.Size(300, 22)
        Me.PositionOnlyToolStripMenuItem.Text = "Position Only"
        '
        'PositionNormalToolStripMenuItem
        '
        Me.PositionNormalToolStripMenuItem.Name = "PositionNormalToolStripMenuItem"
        Me.PositionNormalToolStripMenuItem.Size = New System.Drawing.Size(300, 22)
        Me.PositionNormalToolStripMenuItem.Text = "Position Normal"
        '
        'PositionNormalTexturedToolStripMenuItem
        '
        Me.PositionNormalTexturedToolStripMenuItem.Name = "PositionNormalTexturedToolStripMenuItem"
        Me.PositionNormalTexturedToolStripMenuItem.Size = New System.Drawing.Size(300, 22)
        Me.PositionNormalTexturedToolStripMenuItem.Text = "Position Normal Textured"
        '
        'PositionNormalTangentBinormalTextureToolStripMenuItem
        '
        Me.PositionNormalTangentBinormalTextureToolStripMenuItem.Name = "PositionNormalTangentBinormalTextureToolStripMenuItem"
        Me.PositionNormalTangentBinormalTextureToolStripMenuItem.Size = New System.Drawing.Size(300, 22)
        Me.PositionNormalTangentBinormalTextureToolStripMenuItem.Text = "Position Normal Tangent Binormal Texture"
        '
        'LightToolStripMenuItem
        '
        Me.LightToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LightPositionToolStripMenuItem, Me.DirectionalLightToolStripMenuItem, Me.SpotLightToolStripMenuItem})
        Me.LightToolStripMenuItem.Name = "LightToolStripMenuItem"
        Me.LightToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.LightToolStripMenuItem.Text = "Light"
        '
        'LightPositionToolStripMenuItem
        '
        Me.LightPositionToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LightStructureToolStripMenuItem, Me.LightPositionToolStripMenuItem1, Me.LightDiffuseColorToolStripMenuItem, Me.LightAmbientColorToolStripMenuItem, Me.LightSpecularColorToolStripMenuItem})
        Me.LightPositionToolStripMenuItem.Name = "LightPositionToolStripMenuItem"
        Me.LightPositionToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.LightPositionToolStripMenuItem.Text = "Point Light"
        '
        'LightStructureToolStripMenuItem
        '
        Me.LightStructureToolStripMenuItem.Name = "LightStructureToolStripMenuItem"
        Me.LightStructureToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.LightStructureToolStripMenuItem.Text = "Light Structure"
        '
        'LightPositionToolStripMenuItem1
        '
        Me.LightPositionToolStripMenuItem1.Name = "LightPositionToolStripMenuItem1"
        Me.LightPositionToolStripMenuItem1.Size = New System.Drawing.Size(182, 22)
        Me.LightPositionToolStripMenuItem1.Text = "Light Position"
        '
        'LightDiffuseColorToolStripMenuItem
        '
        Me.LightDiffuseColorToolStripMenuItem.Name = "LightDiffuseColorToolStripMenuItem"
        Me.LightDiffuseColorToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.LightDiffuseColorToolStripMenuItem.Text = "Light Diffuse Color"
        '
        'LightAmbientColorToolStripMenuItem
        '
        Me.LightAmbientColorToolStripMenuItem.Name = "LightAmbientColorToolStripMenuItem"
        Me.LightAmbientColorToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.LightAmbientColorToolStripMenuItem.Text = "Light Ambient Color"
        '
        'LightSpecularColorToolStripMenuItem
        '
        Me.LightSpecularColorToolStripMenuItem.Name = "LightSpecularColorToolStripMenuItem"
        Me.LightSpecularColorToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.LightSpecularColorToolStripMenuItem.Text = "Light Specular Color"
        '
        'DirectionalLightToolStripMenuItem
        '
        Me.DirectionalLightToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LightStructureToolStripMenuItem1, Me.LightDirectionToolStripMenuItem, Me.LightDiffuseColorToolStripMenuItem1, Me.LightAmbientColorToolStripMenuItem1, Me.LightSpecularColorToolStripMenuItem1})
        Me.DirectionalLightToolStripMenuItem.Name = "DirectionalLightToolStripMenuItem"
        Me.DirectionalLightToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.DirectionalLightToolStripMenuItem.Text = "Directional Light"
        '
        'LightStructureToolStripMenuItem1
        '
        Me.LightStructureToolStripMenuItem1.Name = "LightStructureToolStripMenuItem1"
        Me.LightStructureToolStripMenuItem1.Size = New System.Drawing.Size(182, 22)
        Me.LightStructureToolStripMenuItem1.Text = "Light Structure"
        '
        'LightDirectionToolStripMenuItem
        '
        Me.LightDirectionToolStripMenuItem.Name = "LightDirectionToolStripMenuItem"
        Me.LightDirectionToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.LightDirectionToolStripMenuItem.Text = "Light Direction"
        '
        'LightDiffuseColorToolStripMenuItem1
        '
        Me.LightDiffuseColorToolStripMenuItem1.Name = "LightDiffuseColorToolStripMenuItem1"
        Me.LightDiffuseColorToolStripMenuItem1.Size = New System.Drawing.Size(182, 22)
        Me.LightDiffuseColorToolStripMenuItem1.Text = "Light Diffuse Color"
        '
        'LightAmbientColorToolStripMenuItem1
        '
        Me.LightAmbientColorToolStripMenuItem1.Name = "LightAmbientColorToolStripMenuItem1"
        Me.LightAmbientColorToolStripMenuItem1.Size = New System.Drawing.Size(182, 22)
        Me.LightAmbientColorToolStripMenuItem1.Text = "Light Ambient Color"
        '
        'LightSpecularColorToolStripMenuItem1
        '
        Me.LightSpecularColorToolStripMenuItem1.Name = "LightSpecularColorToolStripMenuItem1"
        Me.LightSpecularColorToolStripMenuItem1.Size = New System.Drawing.Size(182, 22)
        Me.LightSpecularColorToolStripMenuItem1.Text = "Light Specular Color"
        '
        'SpotLightToolStripMenuItem
        '
        Me.SpotLightToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LightStructureToolStripMenuItem2, Me.LightPositionToolStripMenuItem2, Me.LightDirectionToolStripMenuItem1, Me.InnerConeAngleToolStripMenuItem, Me.OutterConeAngleToolStripMenuItem, Me.LightDiffuseColorToolStripMenuItem2, Me.LightAmbientColorToolStripMenuItem2, Me.LightSpecularColorToolStripMenuItem2})
        Me.SpotLightToolStripMenuItem.Name = "SpotLightToolStripMenuItem"
        Me.SpotLightToolStripMenuItem.Size = New System.Drawing.Size(161, 22)
        Me.SpotLightToolStripMenuItem.Text = "Spot Light"
        '
        'LightStructureToolStripMenuItem2
        '
        Me.LightStructureToolStripMenuItem2.Name = "LightStructureToolStripMenuItem2"
        Me.LightStructureToolStripMenuItem2.Size = New System.Drawing.Size(182, 22)
        Me.LightStructureToolStripMenuItem2.Text = "Light Structure"
        '
        'LightPositionToolStripMenuItem2
        '
        Me.LightPositionToolStripMenuItem2.Name = "LightPositionToolStripMenuItem2"
        Me.LightPositionToolStripMenuItem2.Size = New System.Drawing.Size(182, 22)
        Me.LightPositionToolStripMenuItem2.Text = "Light Position"
        '
        'LightDirectionToolStripMenuItem1
        '
        Me.LightDirectionToolStripMenuItem1.Name = "LightDirectionToolStripMenuItem1"
        Me.LightDirectionToolStripMenuItem1.Size = New System.Drawing.Size(182, 22)
        Me.LightDirectionToolStripMenuItem1.Text = "Light Direction"
        '
        'InnerConeAngleToolStripMenuItem
        '
        Me.InnerConeAngleToolStripMenuItem.Name = "InnerConeAngleToolStripMenuItem"
        Me.InnerConeAngleToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.InnerConeAngleToolStripMenuItem.Text = "Inner Cone Angle"
        '
        'OutterConeAngleToolStripMenuItem
        '
        Me.OutterConeAngleToolStripMenuItem.Name = "OutterConeAngleToolStripMenuItem"
        Me.OutterConeAngleToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.OutterConeAngleToolStripMenuItem.Text = "Outter Cone Angle"
        '
        'LightDiffuseColorToolStripMenuItem2
        '
        Me.LightDiffuseColorToolStripMenuItem2.Name = "LightDiffuseColorToolStripMenuItem2"
        Me.LightDiffuseColorToolStripMenuItem2.Size = New System.Drawing.Size(182, 22)
        Me.LightDiffuseColorToolStripMenuItem2.Text = "Light Diffuse Color"
        '
        'LightAmbientColorToolStripMenuItem2
        '
        Me.LightAmbientColorToolStripMenuItem2.Name = "LightAmbientColorToolStripMenuItem2"
        Me.LightAmbientColorToolStripMenuItem2.Size = New System.Drawing.Size(182, 22)
        Me.LightAmbientColorToolStripMenuItem2.Text = "Light Ambient Color"
        '
        'LightSpecularColorToolStripMenuItem2
        '
        Me.LightSpecularColorToolStripMenuItem2.Name = "LightSpecularColorToolStripMenuItem2"
        Me.LightSpecularColorToolStripMenuItem2.Size = New System.Drawing.Size(182, 22)
        Me.LightSpecularColorToolStripMenuItem2.Text = "Light Specular Color"
        '
        'CameraToolStripMenuItem
        '
        Me.CameraToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CameraWorldPositionToolStripMenuItem})
        Me.CameraToolStripMenuItem.Name = "CameraToolStripMenuItem"
        Me.CameraToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.CameraToolStripMenuItem.Text = "Camera"
        '
        'CameraWorldPositionToolStripMenuItem
        '
        Me.CameraWorldPositionToolStripMenuItem.Name = "CameraWorldPositionToolStripMenuItem"
        Me.CameraWorldPositionToolStripMenuItem.Size = New System.Drawing.Size(196, 22)
        Me.CameraWorldPositionToolStripMenuItem.Text = "Camera World Position"
        '
        'MaterialToolStripMenuItem
        '
        Me.MaterialToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MaterialAmbientColorToolStripMenuItem, Me.DiffuseColorToolStripMenuItem, Me.SpecularColorToolStripMenuItem, Me.EmmisiveColorToolStripMenuItem, Me.SpecularPowerToolStripMenuItem})
        Me.MaterialToolStripMenuItem.Name = "MaterialToolStripMenuItem"
        Me.MaterialToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.MaterialToolStripMenuItem.Text = "Material"
        '
        'MaterialAmbientColorToolStripMenuItem
        '
        Me.MaterialAmbientColorToolStripMenuItem.Name = "MaterialAmbientColorToolStripMenuItem"
        Me.MaterialAmbientColorToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.MaterialAmbientColorToolStripMenuItem.Text = "Ambient Color"
        '
        'DiffuseColorToolStripMenuItem
        '
        Me.DiffuseColorToolStripMenuItem.Name = "DiffuseColorToolStripMenuItem"
        Me.DiffuseColorToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.DiffuseColorToolStripMenuItem.Text = "Diffuse Color"
        '
        'SpecularColorToolStripMenuItem
        '
        Me.SpecularColorToolStripMenuItem.Name = "SpecularColorToolStripMenuItem"
        Me.SpecularColorToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.SpecularColorToolStripMenuItem.Text = "Specular Color"
        '
        'EmmisiveColorToolStripMenuItem
        '
        Me.EmmisiveColorToolStripMenuItem.Name = "EmmisiveColorToolStripMenuItem"
        Me.EmmisiveColorToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.EmmisiveColorToolStripMenuItem.Text = "Emmisive Color"
        '
        'SpecularPowerToolStripMenuItem
        '
        Me.SpecularPowerToolStripMenuItem.Name = "SpecularPowerToolStripMenuItem"
        Me.SpecularPowerToolStripMenuItem.Size = New System.Drawing.Size(157, 22)
        Me.SpecularPowerToolStripMenuItem.Text = "Specular Power"
        '
        'TransformationToolStripMenuItem
        '
        Me.TransformationToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.WorldMatrixToolStripMenuItem, Me.ViewMatrixToolStripMenuItem, Me.ProjectionMatrixToolStripMenuItem, Me.WorldViewMatrixToolStripMenuItem, Me.WorldViewProjectionMatrixToolStripMenuItem})
        Me.TransformationToolStripMenuItem.Name = "TransformationToolStripMenuItem"
        Me.TransformationToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.TransformationToolStripMenuItem.Text = "Transformation"
        '
        'WorldMatrixToolStripMenuItem
        '
        Me.WorldMatrixToolStripMenuItem.Name = "WorldMatrixToolStripMenuItem"
        Me.WorldMatrixToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.WorldMatrixToolStripMenuItem.Text = "World"
        '
        'ViewMatrixToolStripMenuItem
        '
        Me.ViewMatrixToolStripMenuItem.Name = "ViewMatrixToolStripMenuItem"
        Me.ViewMatrixToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.ViewMatrixToolStripMenuItem.Text = "View"
        '
        'ProjectionMatrixToolStripMenuItem
        '
        Me.ProjectionMatrixToolStripMenuItem.Name = "ProjectionMatrixToolStripMenuItem"
        Me.ProjectionMatrixToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.ProjectionMatrixToolStripMenuItem.Text = "Projection"
        '
        'WorldViewMatrixToolStripMenuItem
        '
        Me.WorldViewMatrixToolStripMenuItem.Name = "WorldViewMatrixToolStripMenuItem"
        Me.WorldViewMatrixToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.WorldViewMatrixToolStripMenuItem.Text = "World View"
        '
        'WorldViewProjectionMatrixToolStripMenuItem
        '
        Me.WorldViewProjectionMatrixToolStripMenuItem.Name = "WorldViewProjectionMatrixToolStripMenuItem"
        Me.WorldViewProjectionMatrixToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.WorldViewProjectionMatrixToolStripMenuItem.Text = "World View Projection"
        '
        'TechniquePassToolStripMenuItem
        '
        Me.TechniquePassToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TechniqueToolStripMenuItem1, Me.EmptyPassToolStripMenuItem})
        Me.TechniquePassToolStripMenuItem.Name = "TechniquePassToolStripMenuItem"
        Me.TechniquePassToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.TechniquePassToolStripMenuItem.Text = "Technique/Pass"
        '
        'TechniqueToolStripMenuItem1
        '
        Me.TechniqueToolStripMenuItem1.Name = "TechniqueToolStripMenuItem1"
        Me.TechniqueToolStripMenuItem1.Size = New System.Drawing.Size(167, 22)
        Me.TechniqueToolStripMenuItem1.Text = "Empty Technique"
        '
        'EmptyPassToolStripMenuItem
        '
        Me.EmptyPassToolStripMenuItem.Name = "EmptyPassToolStripMenuItem"
        Me.EmptyPassToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.EmptyPassToolStripMenuItem.Text = "Empty Pass"
        '
        'TimeToolStripMenuItem
        '
        Me.TimeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AbsoluteTimeToolStripMenuItem, Me.ElapsedTimeToolStripMenuItem})
        Me.TimeToolStripMenuItem.Name = "TimeToolStripMenuItem"
        Me.TimeToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.TimeToolStripMenuItem.Text = "Time"
        '
        'AbsoluteTimeToolStripMenuItem
        '
        Me.AbsoluteTimeToolStripMenuItem.Name = "AbsoluteTimeToolStripMenuItem"
        Me.AbsoluteTimeToolStripMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.AbsoluteTimeToolStripMenuItem.Text = "Absolute Time"
        '
        'ElapsedTimeToolStripMenuItem
        '
        Me.ElapsedTimeToolStripMenuItem.Name = "ElapsedTimeToolStripMenuItem"
        Me.ElapsedTimeToolStripMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.ElapsedTimeToolStripMenuItem.Text = "Elapsed Time"
        '
        'VariableToolStripMenuItem
        '
        Me.VariableToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FloatToolStripMenuItem, Me.BoolToolStripMenuItem, Me.IntegerToolStripMenuItem})
        Me.VariableToolStripMenuItem.Name = "VariableToolStripMenuItem"
        Me.VariableToolStripMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.VariableToolStripMenuItem.Text = "Variable"
        '
        'FloatToolStripMenuItem
        '
        Me.FloatToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FloatSliderWidgetToolStripMenuItem, Me.FloatNumericUpDownWidgetToolStripMenuItem, Me.Float3VectorWidgetToolStripMenuItem, Me.Float3ColorWidgetToolStripMenuItem, Me.Float4VectorWidgetToolStripMenuItem, Me.Float4ColorWidgetToolStripMenuItem})
        Me.FloatToolStripMenuItem.Name = "FloatToolStripMenuItem"
        Me.FloatToolStripMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.FloatToolStripMenuItem.Text = "Float"
        '
        'FloatSliderWidgetToolStripMenuItem
        '
        Me.FloatSliderWidgetToolStripMenuItem.Name = "FloatSliderWidgetToolStripMenuItem"
        Me.FloatSliderWidgetToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
        Me.FloatSliderWidgetToolStripMenuItem.Text = "Float - Slider Widget"
        '
        'FloatNumericUpDownWidgetToolStripMenuItem
        '
        Me.FloatNumericUpDownWidgetToolStripMenuItem.Name = "FloatNumericUpDownWidgetToolStripMenuItem"
        Me.FloatNumericUpDownWidgetToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
        Me.FloatNumericUpDownWidgetToolStripMenuItem.Text = "Float - Numeric UpDown Widget"
        '
        'Float3VectorWidgetToolStripMenuItem
        '
        Me.Float3VectorWidgetToolStripMenuItem.Name = "Float3VectorWidgetToolStripMenuItem"
        Me.Float3VectorWidgetToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
        Me.Float3VectorWidgetToolStripMenuItem.Text = "Float3 - Vector Widget"
        '
        'Float3ColorWidgetToolStripMenuItem
        '
        Me.Float3ColorWidgetToolStripMenuItem.Name = "Float3ColorWidgetToolStripMenuItem"
        Me.Float3ColorWidgetToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
        Me.Float3ColorWidgetToolStripMenuItem.Text = "Float3 - Color Widget"
        '
        'Float4VectorWidgetToolStripMenuItem
        '
        Me.Float4VectorWidgetToolStripMenuItem.Name = "Float4VectorWidgetToolStripMenuItem"
        Me.Float4VectorWidgetToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
        Me.Float4VectorWidgetToolStripMenuItem.Text = "Float4 - Vector Widget"
        '
        'Float4ColorWidgetToolStripMenuItem
        '
        Me.Float4ColorWidgetToolStripMenuItem.Name = "Float4ColorWidgetToolStripMenuItem"
        Me.Float4ColorWidgetToolStripMenuItem.Size = New System.Drawing.Size(247, 22)
        Me.Float4ColorWidgetToolStripMenuItem.Text = "Float4 - Color Widget"
        '
        'BoolToolStripMenuItem
        '
        Me.BoolToolStripMenuItem.Name = "BoolToolStripMenuItem"
        Me.BoolToolStripMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.BoolToolStripMenuItem.Text = "Bool"
        '
        'IntegerToolStripMenuItem
        '
        Me.IntegerToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.IntegerSliderWidgetToolStripMenuItem, Me.IntegerNumericUpDownWidgetToolStripMenuItem})
        Me.IntegerToolStripMenuItem.Name = "IntegerToolStripMenuItem"
        Me.IntegerToolStripMenuItem.Size = New System.Drawing.Size(111, 22)
        Me.IntegerToolStripMenuItem.Text = "Integer"
        '
        'IntegerSliderWidgetToolStripMenuItem
        '
        Me.IntegerSliderWidgetToolStripMenuItem.Name = "IntegerSliderWidgetToolStripMenuItem"
        Me.IntegerSliderWidgetToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.IntegerSliderWidgetToolStripMenuItem.Text = "Integer - Slider Widget"
        '
        'IntegerNumericUpDownWidgetToolStripMenuItem
        '
        Me.IntegerNumericUpDownWidgetToolStripMenuItem.Name = "IntegerNumericUpDownWidgetToolStripMenuItem"
        Me.IntegerNumericUpDownWidgetToolStripMenuItem.Size = New System.Drawing.Size(258, 22)
        Me.IntegerNumericUpDownWidgetToolStripMenuItem.Text = "Integer - Numeric UpDown Widget"
        '
        'InsertFilePathToolStripMenuItem
        '
        Me.InsertFilePathToolStripMenuItem.Image = My.Resources.Resources.OpenSmall
        Me.InsertFilePathToolStripMenuItem.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.InsertFilePathToolStripMenuItem.Name = "InsertFilePathToolStripMenuItem"
        Me.InsertFilePathToolStripMenuItem.Size = New System.Drawing.Size(151, 22)
        Me.InsertFilePathToolStripMenuItem.Text = "Insert File Path"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripProgressBar1})
        Me.StatusStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 716)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(964, 22)
        Me.StatusStrip1.TabIndex = 4
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.AutoSize = False
        Me.ToolStripStatusLabel1.BorderSides = CType(((((System.Windows.Forms.ToolStripStatusLabelBorderSides.Left Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Top) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Right) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.Bottom) _
                    Or System.Windows.Forms.ToolStripStatusLabelBorderSides.None), System.Windows.Forms.ToolStripStatusLabelBorderSides)
        Me.ToolStripStatusLabel1.BorderStyle = System.Windows.Forms.Border3DStyle.SunkenOuter
        Me.ToolStripStatusLabel1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(140, 17)
        '
        'ToolStripProgressBar1
        '
        Me.ToolStripProgressBar1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.ToolStripProgressBar1.Margin = New System.Windows.Forms.Padding(0, 3, 1, 3)
        Me.ToolStripProgressBar1.Name = "ToolStripProgressBar1"
        Me.ToolStripProgressBar1.Size = New System.Drawing.Size(100, 15)
        Me.ToolStripProgressBar1.Visible = False
        '
        'EffectEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(964, 738)
        Me.Controls.Add(Me.EditEffect)
        Me.Controls.Add(Me.TextBox1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Name = "EffectEditor"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Effect Editor"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
