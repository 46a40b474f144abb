<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreationPannel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreationPannel))
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.Geometry = New System.Windows.Forms.TabPage
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.CreateTriangleButton = New System.Windows.Forms.ToolStripButton
        Me.CreatePolygonButton = New System.Windows.Forms.ToolStripButton
        Me.CreateCircleButton = New System.Windows.Forms.ToolStripButton
        Me.CreatePlaneButton = New System.Windows.Forms.ToolStripButton
        Me.CreateBoxButton = New System.Windows.Forms.ToolStripButton
        Me.CreateConeButton = New System.Windows.Forms.ToolStripButton
        Me.CreateTorusButton = New System.Windows.Forms.ToolStripButton
        Me.CreateCylinderButton = New System.Windows.Forms.ToolStripButton
        Me.CreateSphereButton = New System.Windows.Forms.ToolStripButton
        Me.CreateTextButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.CreateTerrainToolStrip = New System.Windows.Forms.ToolStripButton
        Me.CreateSkyToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.TextureScanner = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.Effects = New System.Windows.Forms.TabPage
        Me.CreateEffectsToolStrip = New System.Windows.Forms.ToolStrip
        Me.AddFogStripButton2 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.FireEffectToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.FireEffectToolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.FireEffectToolStripButton2 = New System.Windows.Forms.ToolStripButton
        Me.FireEffectToolStripButton3 = New System.Windows.Forms.ToolStripButton
        Me.FireEffectToolStripButton4 = New System.Windows.Forms.ToolStripButton
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.TwoDimensionCreationBar = New System.Windows.Forms.ToolStrip
        Me.CreateSpriteToolTipButton = New System.Windows.Forms.ToolStripButton
        Me.CreateAnimatedSprite = New System.Windows.Forms.ToolStripButton
        Me.CreateBillboard = New System.Windows.Forms.ToolStripButton
        Me.Animation = New System.Windows.Forms.TabPage
        Me.AnimationCreationToolStrep = New System.Windows.Forms.ToolStrip
        Me.BoneTool = New System.Windows.Forms.ToolStripButton
        Me.Materials = New System.Windows.Forms.TabPage
        Me.MaterialsToolStrip = New System.Windows.Forms.ToolStrip
        Me.PostRenderEffects = New System.Windows.Forms.TabPage
        Me.SceneEffectsToolStrip = New System.Windows.Forms.ToolStrip
        Me.TabControl1.SuspendLayout()
        Me.Geometry.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.Effects.SuspendLayout()
        Me.CreateEffectsToolStrip.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TwoDimensionCreationBar.SuspendLayout()
        Me.Animation.SuspendLayout()
        Me.AnimationCreationToolStrep.SuspendLayout()
        Me.Materials.SuspendLayout()
        Me.PostRenderEffects.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.Geometry)
        Me.TabControl1.Controls.Add(Me.Effects)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.Animation)
        Me.TabControl1.Controls.Add(Me.Materials)
        Me.TabControl1.Controls.Add(Me.PostRenderEffects)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(893, 68)
        Me.TabControl1.TabIndex = 0
        '
        'Geometry
        '
        Me.Geometry.Controls.Add(Me.ToolStrip1)
        Me.Geometry.Location = New System.Drawing.Point(4, 22)
        Me.Geometry.Name = "Geometry"
        Me.Geometry.Padding = New System.Windows.Forms.Padding(3)
        Me.Geometry.Size = New System.Drawing.Size(885, 42)
        Me.Geometry.TabIndex = 0
        Me.Geometry.Text = "Geometry"
        Me.Geometry.UseVisualStyleBackColor = True
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CreateTriangleButton, Me.CreatePolygonButton, Me.CreateCircleButton, Me.CreatePlaneButton, Me.CreateBoxButton, Me.CreateConeButton, Me.CreateTorusButton, Me.CreateCylinderButton, Me.CreateSphereButton, Me.CreateTextButton, Me.ToolStripSeparator3, Me.CreateTerrainToolStrip, Me.CreateSkyToolStripButton, Me.TextureScanner, Me.ToolStripSeparator1})
        Me.ToolStrip1.Location = New System.Drawing.Point(3, 3)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(879, 36)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'CreateTriangleButton
        '
        Me.CreateTriangleButton.CheckOnClick = True
        Me.CreateTriangleButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CreateTriangleButton.Image = CType(resources.GetObject("CreateTriangleButton.Image"), System.Drawing.Image)
        Me.CreateTriangleButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CreateTriangleButton.Name = "CreateTriangleButton"
        Me.CreateTriangleButton.Size = New System.Drawing.Size(36, 33)
        Me.CreateTriangleButton.Text = "ToolStripButton1"
        Me.CreateTriangleButton.ToolTipText = "Single triangle mesh creation tool."
        '
        'CreatePolygonButton
        '
        Me.CreatePolygonButton.CheckOnClick = True
        Me.CreatePolygonButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CreatePolygonButton.Image = CType(resources.GetObject("CreatePolygonButton.Image"), System.Drawing.Image)
        Me.CreatePolygonButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CreatePolygonButton.Name = "CreatePolygonButton"
        Me.CreatePolygonButton.Size = New System.Drawing.Size(36, 33)
        Me.CreatePolygonButton.Text = "ToolStripButton3"
        Me.CreatePolygonButton.ToolTipText = "N-sided poligon mesh creation tool."
        '
        'CreateCircleButton
        '
        Me.CreateCircleButton.CheckOnClick = True
        Me.CreateCircleButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CreateCircleButton.Image = CType(resources.GetObject("CreateCircleButton.Image"), System.Drawing.Image)
        Me.CreateCircleButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CreateCircleButton.Name = "CreateCircleButton"
        Me.CreateCircleButton.Size = New System.Drawing.Size(36, 33)
        Me.CreateCircleButton.Text = "ToolStripButton4"
        Me.CreateCircleButton.ToolTipText = "Double-sided circle mesh creation tool."
        '
        'CreatePlaneButton
        '
        Me.CreatePlaneButton.CheckOnClick = True
        Me.CreatePlaneButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CreatePlaneButton.Image = My.Resources.Resources.Plane
        Me.CreatePlaneButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CreatePlaneButton.Name = "CreatePlaneButton"
        Me.CreatePlaneButton.Size = New System.Drawing.Size(36, 33)
        Me.CreatePlaneButton.Text = "ToolStripButton2"
        Me.CreatePlaneButton.ToolTipText = "Quad/Plane Mesh creation tool."
        '
        'CreateBoxButton
        '
        Me.CreateBoxButton.CheckOnClick = True
        Me.CreateBoxButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CreateBoxButton.Image = My.Resources.Resources.Box
        Me.CreateBoxButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CreateBoxButton.Name = "CreateBoxButton"
        Me.CreateBoxButton.Size = New System.Drawing.Size(36, 33)
        Me.CreateBoxButton.Text = "ToolStripButton5"
        Me.CreateBoxButton.ToolTipText = "Box mesh creation tool."
        '
        'CreateConeButton
        '
        Me.CreateConeButton.CheckOnClick = True
        Me.CreateConeButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CreateConeButton.Image = My.Resources.Resources.Cone
        Me.CreateConeButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CreateConeButton.Name = "CreateConeButton"
        Me.CreateConeButton.Size = New System.Drawing.Size(36, 33)
        Me.CreateConeButton.Text = "ToolStripButton6"
        Me.CreateConeButton.ToolTipText = "Cone mesh creation tool."
        '
        'CreateTorusButton
        '
        Me.CreateTorusButton.CheckOnClick = True
        Me.CreateTorusButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CreateTorusButton.Image = My.Resources.Resources.Torus
        Me.CreateTorusButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CreateTorusButton.Name = "CreateTorusButton"
        Me.CreateTorusButton.Size = New System.Drawing.Size(36, 33)
        Me.CreateTorusButton.Text = "ToolStripButton8"
        Me.CreateTorusButton.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.CreateTorusButton.ToolTipText = "Torus mesh creation tool."
        '
        'CreateCylinderButton
        '
        Me.CreateCylinderButton.CheckOnClick = True
        Me.CreateCylinderButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CreateCylinderButton.Image = My.Resources.Resources.Cylinder
        Me.CreateCylinderButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CreateCylinderButton.Name = "CreateCylinderButton"
        Me.CreateCylinderButton.Size = New System.Drawing.Size(36, 33)
        Me.CreateCylinderButton.Text = "ToolStripButton7"
        Me.CreateCylinderButton.ToolTipText = "Cylinder mesh creation tool."
        '
        'CreateSphereButton
        '
        Me.CreateSphereButton.CheckOnClick = True
        Me.CreateSphereButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CreateSphereButton.Image = My.Resources.Resources.Sphere
        Me.CreateSphereButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CreateSphereButton.Name = "CreateSphereButton"
        Me.CreateSphereButton.Size = New System.Drawing.Size(36, 33)
        Me.CreateSphereButton.Text = "ToolStripButton9"
        Me.CreateSphereButton.ToolTipText = "Sphere mesh creation tool."
        '
        'CreateTextButton
        '
        Me.CreateTextButton.CheckOnClick = True
        Me.CreateTextButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CreateTextButton.Image = My.Resources.Resources.Text
        Me.CreateTextButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CreateTextButton.Name = "CreateTextButton"
        Me.CreateTextButton.Size = New System.Drawing.Size(36, 33)
        Me.CreateTextButton.Text = "ToolStripButton10"
        Me.CreateTextButton.ToolTipText = "Text mesh creation tool."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 36)
        '
        'CreateTerrainToolStrip
        '
        Me.CreateTerrainToolStrip.CheckOnClick = True
        Me.CreateTerrainToolStrip.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CreateTerrainToolStrip.Image = CType(resources.GetObject("CreateTerrainToolStrip.Image"), System.Drawing.Image)
        Me.CreateTerrainToolStrip.ImageTransparentColor = System.Drawing.Color.Black
        Me.CreateTerrainToolStrip.Name = "CreateTerrainToolStrip"
        Me.CreateTerrainToolStrip.Size = New System.Drawing.Size(36, 33)
        Me.CreateTerrainToolStrip.Text = "TerrainStripButton1"
        Me.CreateTerrainToolStrip.ToolTipText = "Terrain Mesh Creation tool."
        '
        'CreateSkyToolStripButton
        '
        Me.CreateSkyToolStripButton.CheckOnClick = True
        Me.CreateSkyToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CreateSkyToolStripButton.Image = CType(resources.GetObject("CreateSkyToolStripButton.Image"), System.Drawing.Image)
        Me.CreateSkyToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CreateSkyToolStripButton.Name = "CreateSkyToolStripButton"
        Me.CreateSkyToolStripButton.Size = New System.Drawing.Size(36, 33)
        Me.CreateSkyToolStripButton.Text = "ToolStripButton1"
        Me.CreateSkyToolStripButton.ToolTipText = "Sky dome creation tool"
        '
        'TextureScanner
        '
        Me.TextureScanner.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TextureScanner.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TextureScanner.Name = "TextureScanner"
        Me.TextureScanner.Size = New System.Drawing.Size(23, 33)
        Me.TextureScanner.Text = "ToolStripButton2"
        Me.TextureScanner.Visible = False
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 36)
        '
        'Effects
        '
        Me.Effects.Controls.Add(Me.CreateEffectsToolStrip)
        Me.Effects.Location = New System.Drawing.Point(4, 22)
        Me.Effects.Name = "Effects"
        Me.Effects.Padding = New System.Windows.Forms.Padding(3)
        Me.Effects.Size = New System.Drawing.Size(885, 42)
        Me.Effects.TabIndex = 1
        Me.Effects.Text = "Effects"
        Me.Effects.UseVisualStyleBackColor = True
        '
        'CreateEffectsToolStrip
        '
        Me.CreateEffectsToolStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CreateEffectsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.CreateEffectsToolStrip.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.CreateEffectsToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddFogStripButton2, Me.ToolStripSeparator5, Me.FireEffectToolStripButton, Me.FireEffectToolStripButton1, Me.FireEffectToolStripButton2, Me.FireEffectToolStripButton3, Me.FireEffectToolStripButton4})
        Me.CreateEffectsToolStrip.Location = New System.Drawing.Point(3, 3)
        Me.CreateEffectsToolStrip.Name = "CreateEffectsToolStrip"
        Me.CreateEffectsToolStrip.Padding = New System.Windows.Forms.Padding(3, 0, 1, 0)
        Me.CreateEffectsToolStrip.Size = New System.Drawing.Size(879, 36)
        Me.CreateEffectsToolStrip.TabIndex = 1
        Me.CreateEffectsToolStrip.Text = "ToolStrip1"
        '
        'AddFogStripButton2
        '
        Me.AddFogStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.AddFogStripButton2.Image = CType(resources.GetObject("AddFogStripButton2.Image"), System.Drawing.Image)
        Me.AddFogStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.AddFogStripButton2.Name = "AddFogStripButton2"
        Me.AddFogStripButton2.Size = New System.Drawing.Size(36, 33)
        Me.AddFogStripButton2.Text = "ToolStripButton2"
        Me.AddFogStripButton2.ToolTipText = "Adds a new Fog Effect"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(6, 36)
        '
        'FireEffectToolStripButton
        '
        Me.FireEffectToolStripButton.CheckOnClick = True
        Me.FireEffectToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FireEffectToolStripButton.Image = CType(resources.GetObject("FireEffectToolStripButton.Image"), System.Drawing.Image)
        Me.FireEffectToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FireEffectToolStripButton.Name = "FireEffectToolStripButton"
        Me.FireEffectToolStripButton.Size = New System.Drawing.Size(36, 33)
        Me.FireEffectToolStripButton.Text = "ToolStripButton1"
        Me.FireEffectToolStripButton.ToolTipText = "Adds a New Fire Particle Effect"
        '
        'FireEffectToolStripButton1
        '
        Me.FireEffectToolStripButton1.CheckOnClick = True
        Me.FireEffectToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FireEffectToolStripButton1.Image = CType(resources.GetObject("FireEffectToolStripButton1.Image"), System.Drawing.Image)
        Me.FireEffectToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FireEffectToolStripButton1.Name = "FireEffectToolStripButton1"
        Me.FireEffectToolStripButton1.Size = New System.Drawing.Size(36, 33)
        Me.FireEffectToolStripButton1.Text = "ToolStripButton2"
        Me.FireEffectToolStripButton1.ToolTipText = "Adds a New Spherical Explosion Particle Effect"
        '
        'FireEffectToolStripButton2
        '
        Me.FireEffectToolStripButton2.CheckOnClick = True
        Me.FireEffectToolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FireEffectToolStripButton2.Image = CType(resources.GetObject("FireEffectToolStripButton2.Image"), System.Drawing.Image)
        Me.FireEffectToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FireEffectToolStripButton2.Name = "FireEffectToolStripButton2"
        Me.FireEffectToolStripButton2.Size = New System.Drawing.Size(36, 33)
        Me.FireEffectToolStripButton2.Text = "ToolStripButton2"
        Me.FireEffectToolStripButton2.ToolTipText = "Adds a New Smoke Particle Effect"
        '
        'FireEffectToolStripButton3
        '
        Me.FireEffectToolStripButton3.CheckOnClick = True
        Me.FireEffectToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FireEffectToolStripButton3.Image = CType(resources.GetObject("FireEffectToolStripButton3.Image"), System.Drawing.Image)
        Me.FireEffectToolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FireEffectToolStripButton3.Name = "FireEffectToolStripButton3"
        Me.FireEffectToolStripButton3.Size = New System.Drawing.Size(36, 33)
        Me.FireEffectToolStripButton3.Text = "ToolStripButton2"
        Me.FireEffectToolStripButton3.ToolTipText = "Adds a New Wave Explosion Particle Effect"
        '
        'FireEffectToolStripButton4
        '
        Me.FireEffectToolStripButton4.CheckOnClick = True
        Me.FireEffectToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FireEffectToolStripButton4.Image = CType(resources.GetObject("FireEffectToolStripButton4.Image"), System.Drawing.Image)
        Me.FireEffectToolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FireEffectToolStripButton4.Name = "FireEffectToolStripButton4"
        Me.FireEffectToolStripButton4.Size = New System.Drawing.Size(36, 33)
        Me.FireEffectToolStripButton4.Text = "ToolStripButton2"
        Me.FireEffectToolStripButton4.TextImageRelation = System.Windows.Forms.TextImageRelation.TextBeforeImage
        Me.FireEffectToolStripButton4.ToolTipText = "Adds a New Implosion Particle Effect"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.TwoDimensionCreationBar)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(885, 42)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "2D/2.5D"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TwoDimensionCreationBar
        '
        Me.TwoDimensionCreationBar.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TwoDimensionCreationBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.TwoDimensionCreationBar.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.TwoDimensionCreationBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CreateSpriteToolTipButton, Me.CreateAnimatedSprite, Me.CreateBillboard})
        Me.TwoDimensionCreationBar.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.TwoDimensionCreationBar.Location = New System.Drawing.Point(3, 3)
        Me.TwoDimensionCreationBar.Name = "TwoDimensionCreationBar"
        Me.TwoDimensionCreationBar.Padding = New System.Windows.Forms.Padding(3, 0, 1, 0)
        Me.TwoDimensionCreationBar.Size = New System.Drawing.Size(879, 36)
        Me.TwoDimensionCreationBar.TabIndex = 2
        Me.TwoDimensionCreationBar.Text = "ToolStrip1"
        '
        'CreateSpriteToolTipButton
        '
        Me.CreateSpriteToolTipButton.CheckOnClick = True
        Me.CreateSpriteToolTipButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CreateSpriteToolTipButton.Image = CType(resources.GetObject("CreateSpriteToolTipButton.Image"), System.Drawing.Image)
        Me.CreateSpriteToolTipButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CreateSpriteToolTipButton.Name = "CreateSpriteToolTipButton"
        Me.CreateSpriteToolTipButton.Size = New System.Drawing.Size(36, 33)
        Me.CreateSpriteToolTipButton.Text = "Sprite creation tool."
        '
        'CreateAnimatedSprite
        '
        Me.CreateAnimatedSprite.CheckOnClick = True
        Me.CreateAnimatedSprite.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CreateAnimatedSprite.Image = CType(resources.GetObject("CreateAnimatedSprite.Image"), System.Drawing.Image)
        Me.CreateAnimatedSprite.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CreateAnimatedSprite.Name = "CreateAnimatedSprite"
        Me.CreateAnimatedSprite.Size = New System.Drawing.Size(36, 33)
        Me.CreateAnimatedSprite.Text = "Animated Sprite creation tool."
        '
        'CreateBillboard
        '
        Me.CreateBillboard.CheckOnClick = True
        Me.CreateBillboard.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.CreateBillboard.Image = My.Resources.Resources.Billboard
        Me.CreateBillboard.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.CreateBillboard.Name = "CreateBillboard"
        Me.CreateBillboard.Size = New System.Drawing.Size(36, 33)
        Me.CreateBillboard.Text = "Billboard creation tool."
        '
        'Animation
        '
        Me.Animation.Controls.Add(Me.AnimationCreationToolStrep)
        Me.Animation.Location = New System.Drawing.Point(4, 22)
        Me.Animation.Name = "Animation"
        Me.Animation.Padding = New System.Windows.Forms.Padding(3)
        Me.Animation.Size = New System.Drawing.Size(885, 42)
        Me.Animation.TabIndex = 3
        Me.Animation.Text = "Animation"
        Me.Animation.UseVisualStyleBackColor = True
        '
        'AnimationCreationToolStrep
        '
        Me.AnimationCreationToolStrep.Dock = System.Windows.Forms.DockStyle.Fill
        Me.AnimationCreationToolStrep.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.AnimationCreationToolStrep.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BoneTool})
        Me.AnimationCreationToolStrep.Location = New System.Drawing.Point(3, 3)
        Me.AnimationCreationToolStrep.Name = "AnimationCreationToolStrep"
        Me.AnimationCreationToolStrep.Size = New System.Drawing.Size(879, 36)
        Me.AnimationCreationToolStrep.TabIndex = 1
        Me.AnimationCreationToolStrep.Text = "ToolStrip2"
        '
        'BoneTool
        '
        Me.BoneTool.CheckOnClick = True
        Me.BoneTool.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.BoneTool.Image = My.Resources.Resources.Bone
        Me.BoneTool.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.BoneTool.Name = "BoneTool"
        Me.BoneTool.Size = New System.Drawing.Size(36, 33)
        Me.BoneTool.Text = "ToolStripButton2"
        '
        'Materials
        '
        Me.Materials.Controls.Add(Me.MaterialsToolStrip)
        Me.Materials.Location = New System.Drawing.Point(4, 22)
        Me.Materials.Name = "Materials"
        Me.Materials.Size = New System.Drawing.Size(885, 42)
        Me.Materials.TabIndex = 4
        Me.Materials.Text = "Materials"
        Me.Materials.UseVisualStyleBackColor = True
        '
        'MaterialsToolStrip
        '
        Me.MaterialsToolStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MaterialsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MaterialsToolStrip.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.MaterialsToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.MaterialsToolStrip.Name = "MaterialsToolStrip"
        Me.MaterialsToolStrip.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
        Me.MaterialsToolStrip.Size = New System.Drawing.Size(885, 42)
        Me.MaterialsToolStrip.TabIndex = 0
        Me.MaterialsToolStrip.Text = "ToolStrip2"
        '
        'PostRenderEffects
        '
        Me.PostRenderEffects.Controls.Add(Me.SceneEffectsToolStrip)
        Me.PostRenderEffects.Location = New System.Drawing.Point(4, 22)
        Me.PostRenderEffects.Name = "PostRenderEffects"
        Me.PostRenderEffects.Padding = New System.Windows.Forms.Padding(3)
        Me.PostRenderEffects.Size = New System.Drawing.Size(885, 42)
        Me.PostRenderEffects.TabIndex = 5
        Me.PostRenderEffects.Text = "Scene Effects"
        Me.PostRenderEffects.UseVisualStyleBackColor = True
        '
        'SceneEffectsToolStrip
        '
        Me.SceneEffectsToolStrip.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SceneEffectsToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.SceneEffectsToolStrip.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.SceneEffectsToolStrip.Location = New System.Drawing.Point(3, 3)
        Me.SceneEffectsToolStrip.Name = "SceneEffectsToolStrip"
        Me.SceneEffectsToolStrip.Size = New System.Drawing.Size(879, 36)
        Me.SceneEffectsToolStrip.TabIndex = 0
        Me.SceneEffectsToolStrip.Text = "ToolStrip2"
        '
        'CreationPannel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "CreationPannel"
        Me.Size = New System.Drawing.Size(893, 68)
        Me.TabControl1.ResumeLayout(False)
        Me.Geometry.ResumeLayout(False)
        Me.Geometry.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Effects.ResumeLayout(False)
        Me.Effects.PerformLayout()
        Me.CreateEffectsToolStrip.ResumeLayout(False)
        Me.CreateEffectsToolStrip.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TwoDimensionCreationBar.ResumeLayout(False)
        Me.TwoDimensionCreationBar.PerformLayout()
        Me.Animation.ResumeLayout(False)
        Me.Animation.PerformLayout()
        Me.AnimationCreationToolStrep.ResumeLayout(False)
        Me.AnimationCreationToolStrep.PerformLayout()
        Me.Materials.ResumeLayout(False)
        Me.Materials.PerformLayout()
        Me.PostRenderEffects.ResumeLayout(False)
        Me.PostRenderEffects.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents Geometry As System.Windows.Forms.TabPage
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents Effects As System.Windows.Forms.TabPage
    Friend WithEvents CreateTriangleButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CreatePolygonButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CreateCircleButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CreatePlaneButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CreateBoxButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CreateConeButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CreateTorusButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CreateCylinderButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CreateSphereButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CreateTextButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CreateTerrainToolStrip As System.Windows.Forms.ToolStripButton
    Friend WithEvents CreateSkyToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CreateEffectsToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents AddFogStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents FireEffectToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents FireEffectToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents FireEffectToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents FireEffectToolStripButton3 As System.Windows.Forms.ToolStripButton
    Friend WithEvents FireEffectToolStripButton4 As System.Windows.Forms.ToolStripButton
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents TwoDimensionCreationBar As System.Windows.Forms.ToolStrip
    Friend WithEvents CreateSpriteToolTipButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents CreateAnimatedSprite As System.Windows.Forms.ToolStripButton
    Friend WithEvents CreateBillboard As System.Windows.Forms.ToolStripButton
    Friend WithEvents Animation As System.Windows.Forms.TabPage
    Friend WithEvents AnimationCreationToolStrep As System.Windows.Forms.ToolStrip
    Friend WithEvents BoneTool As System.Windows.Forms.ToolStripButton
    Friend WithEvents TextureScanner As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Materials As System.Windows.Forms.TabPage
    Friend WithEvents MaterialsToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents PostRenderEffects As System.Windows.Forms.TabPage
    Friend WithEvents SceneEffectsToolStrip As System.Windows.Forms.ToolStrip
End Class
