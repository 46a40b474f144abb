<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TerrainCreationTool
    Inherits NimbusBaseControl

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TerrainCreationTool))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.LoadImage1 = New System.Windows.Forms.Button
        Me.LoadImage2 = New System.Windows.Forms.Button
        Me.Generate1 = New System.Windows.Forms.Button
        Me.Delete2 = New System.Windows.Forms.Button
        Me.Delete1 = New System.Windows.Forms.Button
        Me.Generate2 = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.FractailOptions = New System.Windows.Forms.CheckBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.DeviationOptions = New System.Windows.Forms.NumericUpDown
        Me.Fractail = New System.Windows.Forms.NumericUpDown
        Me.LevelOfDetail = New System.Windows.Forms.NumericUpDown
        Me.LevelLable = New System.Windows.Forms.Label
        Me.DeviationLeble = New System.Windows.Forms.Label
        Me.FractailLable = New System.Windows.Forms.Label
        Me.TileU = New System.Windows.Forms.NumericUpDown
        Me.TileV = New System.Windows.Forms.NumericUpDown
        Me.TileULable = New System.Windows.Forms.Label
        Me.TileVLable = New System.Windows.Forms.Label
        Me.Generate = New System.Windows.Forms.Button
        Me.Cancel = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Label5 = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Button4 = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.Button6 = New System.Windows.Forms.Button
        Me.PictureBox4 = New System.Windows.Forms.PictureBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Button7 = New System.Windows.Forms.Button
        Me.Button8 = New System.Windows.Forms.Button
        Me.Button9 = New System.Windows.Forms.Button
        Me.PictureBox5 = New System.Windows.Forms.PictureBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Button10 = New System.Windows.Forms.Button
        Me.Button11 = New System.Windows.Forms.Button
        Me.Button12 = New System.Windows.Forms.Button
        Me.PictureBox6 = New System.Windows.Forms.PictureBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.Button13 = New System.Windows.Forms.Button
        Me.Button14 = New System.Windows.Forms.Button
        Me.Button15 = New System.Windows.Forms.Button
        Me.PictureBox7 = New System.Windows.Forms.PictureBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Button16 = New System.Windows.Forms.Button
        Me.Button17 = New System.Windows.Forms.Button
        Me.Button18 = New System.Windows.Forms.Button
        Me.PictureBox8 = New System.Windows.Forms.PictureBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DeviationOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Fractail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LevelOfDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TileU, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TileV, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.ErrorImage = CType(resources.GetObject("PictureBox1.ErrorImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(86, 36)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(66, 72)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'PictureBox2
        '
        Me.PictureBox2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox2.ErrorImage = CType(resources.GetObject("PictureBox2.ErrorImage"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(6, 36)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(66, 72)
        Me.PictureBox2.TabIndex = 1
        Me.PictureBox2.TabStop = False
        '
        'LoadImage1
        '
        Me.LoadImage1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.LoadImage1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LoadImage1.Location = New System.Drawing.Point(86, 114)
        Me.LoadImage1.Name = "LoadImage1"
        Me.LoadImage1.Size = New System.Drawing.Size(66, 21)
        Me.LoadImage1.TabIndex = 0
        Me.LoadImage1.Text = "Load"
        Me.ToolTip1.SetToolTip(Me.LoadImage1, resources.GetString("LoadImage1.ToolTip"))
        Me.LoadImage1.UseVisualStyleBackColor = True
        '
        'LoadImage2
        '
        Me.LoadImage2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.LoadImage2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LoadImage2.Location = New System.Drawing.Point(6, 114)
        Me.LoadImage2.Name = "LoadImage2"
        Me.LoadImage2.Size = New System.Drawing.Size(66, 21)
        Me.LoadImage2.TabIndex = 2
        Me.LoadImage2.Text = "Load"
        Me.ToolTip1.SetToolTip(Me.LoadImage2, "Load Height Map Texture/Image from file.")
        Me.LoadImage2.UseVisualStyleBackColor = True
        '
        'Generate1
        '
        Me.Generate1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Generate1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Generate1.Location = New System.Drawing.Point(86, 136)
        Me.Generate1.Name = "Generate1"
        Me.Generate1.Size = New System.Drawing.Size(66, 21)
        Me.Generate1.TabIndex = 1
        Me.Generate1.Text = "Generate"
        Me.ToolTip1.SetToolTip(Me.Generate1, "Opens the texture tool. ")
        Me.Generate1.UseVisualStyleBackColor = True
        '
        'Delete2
        '
        Me.Delete2.BackgroundImage = CType(resources.GetObject("Delete2.BackgroundImage"), System.Drawing.Image)
        Me.Delete2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Delete2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Delete2.Location = New System.Drawing.Point(54, 89)
        Me.Delete2.Name = "Delete2"
        Me.Delete2.Size = New System.Drawing.Size(16, 18)
        Me.Delete2.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.Delete2, "Delete Height Map")
        Me.Delete2.UseVisualStyleBackColor = True
        '
        'Delete1
        '
        Me.Delete1.BackgroundImage = CType(resources.GetObject("Delete1.BackgroundImage"), System.Drawing.Image)
        Me.Delete1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Delete1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Delete1.Location = New System.Drawing.Point(134, 89)
        Me.Delete1.Name = "Delete1"
        Me.Delete1.Size = New System.Drawing.Size(16, 18)
        Me.Delete1.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.Delete1, "Delete Image")
        Me.Delete1.UseVisualStyleBackColor = True
        '
        'Generate2
        '
        Me.Generate2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Generate2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Generate2.Location = New System.Drawing.Point(6, 136)
        Me.Generate2.Name = "Generate2"
        Me.Generate2.Size = New System.Drawing.Size(66, 21)
        Me.Generate2.TabIndex = 3
        Me.Generate2.Text = "Generate"
        Me.ToolTip1.SetToolTip(Me.Generate2, "Opens the texture tool.")
        Me.Generate2.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(83, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Texture"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(3, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Height Map"
        '
        'FractailOptions
        '
        Me.FractailOptions.AutoSize = True
        Me.FractailOptions.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.FractailOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FractailOptions.Location = New System.Drawing.Point(7, 583)
        Me.FractailOptions.Name = "FractailOptions"
        Me.FractailOptions.Size = New System.Drawing.Size(91, 17)
        Me.FractailOptions.TabIndex = 6
        Me.FractailOptions.Text = "Fractail Terrain"
        Me.ToolTip1.SetToolTip(Me.FractailOptions, "Create a Fractail Terrain.")
        Me.FractailOptions.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label3.Location = New System.Drawing.Point(0, 697)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(160, 15)
        Me.Label3.TabIndex = 9
        Me.Label3.Text = "UV Options"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.Label4.Location = New System.Drawing.Point(0, 605)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(160, 15)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Fractail Options"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'DeviationOptions
        '
        Me.DeviationOptions.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DeviationOptions.DecimalPlaces = 4
        Me.DeviationOptions.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.DeviationOptions.Location = New System.Drawing.Point(105, 650)
        Me.DeviationOptions.Name = "DeviationOptions"
        Me.DeviationOptions.Size = New System.Drawing.Size(46, 16)
        Me.DeviationOptions.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.DeviationOptions, "Deviation curvature used when creating the fractail terrain.")
        '
        'Fractail
        '
        Me.Fractail.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Fractail.DecimalPlaces = 4
        Me.Fractail.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.Fractail.Location = New System.Drawing.Point(105, 676)
        Me.Fractail.Name = "Fractail"
        Me.Fractail.Size = New System.Drawing.Size(46, 16)
        Me.Fractail.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.Fractail, "Fractail Size.")
        Me.Fractail.Value = New Decimal(New Integer() {2, 0, 0, 65536})
        '
        'LevelOfDetail
        '
        Me.LevelOfDetail.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LevelOfDetail.Location = New System.Drawing.Point(105, 624)
        Me.LevelOfDetail.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.LevelOfDetail.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.LevelOfDetail.Name = "LevelOfDetail"
        Me.LevelOfDetail.Size = New System.Drawing.Size(46, 16)
        Me.LevelOfDetail.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.LevelOfDetail, "Fractail Terrain Detail Level. ")
        Me.LevelOfDetail.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LevelLable
        '
        Me.LevelLable.AutoSize = True
        Me.LevelLable.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LevelLable.Location = New System.Drawing.Point(2, 626)
        Me.LevelLable.Name = "LevelLable"
        Me.LevelLable.Size = New System.Drawing.Size(77, 13)
        Me.LevelLable.TabIndex = 14
        Me.LevelLable.Text = "Level Of Detail"
        Me.ToolTip1.SetToolTip(Me.LevelLable, "Fractail Level of Detail.")
        '
        'DeviationLeble
        '
        Me.DeviationLeble.AutoSize = True
        Me.DeviationLeble.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DeviationLeble.Location = New System.Drawing.Point(2, 652)
        Me.DeviationLeble.Name = "DeviationLeble"
        Me.DeviationLeble.Size = New System.Drawing.Size(101, 13)
        Me.DeviationLeble.TabIndex = 15
        Me.DeviationLeble.Text = "Deviation Curvature"
        Me.ToolTip1.SetToolTip(Me.DeviationLeble, "Fractail Deviation Curve.")
        '
        'FractailLable
        '
        Me.FractailLable.AutoSize = True
        Me.FractailLable.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FractailLable.Location = New System.Drawing.Point(2, 678)
        Me.FractailLable.Name = "FractailLable"
        Me.FractailLable.Size = New System.Drawing.Size(63, 13)
        Me.FractailLable.TabIndex = 16
        Me.FractailLable.Text = "Fractail Size"
        Me.ToolTip1.SetToolTip(Me.FractailLable, "Fractail size.")
        '
        'TileU
        '
        Me.TileU.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TileU.Location = New System.Drawing.Point(105, 724)
        Me.TileU.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.TileU.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.TileU.Name = "TileU"
        Me.TileU.Size = New System.Drawing.Size(46, 16)
        Me.TileU.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.TileU, "Number of times to repeat the tile in U Coordinates.")
        Me.TileU.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'TileV
        '
        Me.TileV.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TileV.Location = New System.Drawing.Point(105, 750)
        Me.TileV.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.TileV.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.TileV.Name = "TileV"
        Me.TileV.Size = New System.Drawing.Size(46, 16)
        Me.TileV.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.TileV, "Number of times to repeat the tile in V Coordinates.")
        Me.TileV.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'TileULable
        '
        Me.TileULable.AutoSize = True
        Me.TileULable.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TileULable.Location = New System.Drawing.Point(4, 726)
        Me.TileULable.Name = "TileULable"
        Me.TileULable.Size = New System.Drawing.Size(32, 13)
        Me.TileULable.TabIndex = 19
        Me.TileULable.Text = "Tile U"
        Me.ToolTip1.SetToolTip(Me.TileULable, "Number of times to repeat the tile in U Coordinates.")
        '
        'TileVLable
        '
        Me.TileVLable.AutoSize = True
        Me.TileVLable.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TileVLable.Location = New System.Drawing.Point(4, 752)
        Me.TileVLable.Name = "TileVLable"
        Me.TileVLable.Size = New System.Drawing.Size(32, 13)
        Me.TileVLable.TabIndex = 20
        Me.TileVLable.Text = "Tile V"
        Me.ToolTip1.SetToolTip(Me.TileVLable, "Number of times to repeat the tile in V Coordinates.")
        '
        'Generate
        '
        Me.Generate.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Generate.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Generate.Location = New System.Drawing.Point(9, 793)
        Me.Generate.Name = "Generate"
        Me.Generate.Size = New System.Drawing.Size(66, 21)
        Me.Generate.TabIndex = 22
        Me.Generate.Text = "Generate"
        Me.ToolTip1.SetToolTip(Me.Generate, "Generates the Terrain based on the options selected.")
        Me.Generate.UseVisualStyleBackColor = True
        '
        'Cancel
        '
        Me.Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Cancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Cancel.Location = New System.Drawing.Point(81, 793)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(66, 21)
        Me.Cancel.TabIndex = 23
        Me.Cancel.Text = "Cancel"
        Me.ToolTip1.SetToolTip(Me.Cancel, "Cancel This Operation.")
        Me.Cancel.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.BackColor = System.Drawing.SystemColors.ActiveCaption
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(3, 160)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(50, 13)
        Me.Label5.TabIndex = 28
        Me.Label5.Text = "Texture 2"
        Me.ToolTip1.SetToolTip(Me.Label5, "Detailed Textures are only available in Nimbus Standard Edition." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Rea" & _
                "lism to the terrain by adding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        '
        'Button1
        '
        Me.Button1.BackgroundImage = CType(resources.GetObject("Button1.BackgroundImage"), System.Drawing.Image)
        Me.Button1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button1.Location = New System.Drawing.Point(54, 229)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(16, 18)
        Me.Button1.TabIndex = 27
        Me.ToolTip1.SetToolTip(Me.Button1, "Delete Image")
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button2.Location = New System.Drawing.Point(6, 276)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(66, 21)
        Me.Button2.TabIndex = 26
        Me.Button2.Text = "Generate"
        Me.ToolTip1.SetToolTip(Me.Button2, "Opens the texture tool. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Realism to the terrain by ad" & _
                "ding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button3.Location = New System.Drawing.Point(6, 254)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(66, 21)
        Me.Button3.TabIndex = 24
        Me.Button3.Text = "Load"
        Me.ToolTip1.SetToolTip(Me.Button3, resources.GetString("Button3.ToolTip"))
        Me.Button3.UseVisualStyleBackColor = True
        '
        'PictureBox3
        '
        Me.PictureBox3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox3.ErrorImage = CType(resources.GetObject("PictureBox3.ErrorImage"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(6, 176)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(66, 72)
        Me.PictureBox3.TabIndex = 25
        Me.PictureBox3.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBox3, "Detailed Textures are only available in Nimbus Standard Edition." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Rea" & _
                "lism to the terrain by adding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.BackColor = System.Drawing.Color.Transparent
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(83, 160)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(50, 13)
        Me.Label6.TabIndex = 33
        Me.Label6.Text = "Texture 3"
        Me.ToolTip1.SetToolTip(Me.Label6, "Detailed Textures are only available in Nimbus Standard Edition." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Rea" & _
                "lism to the terrain by adding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        '
        'Button4
        '
        Me.Button4.BackgroundImage = CType(resources.GetObject("Button4.BackgroundImage"), System.Drawing.Image)
        Me.Button4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button4.Location = New System.Drawing.Point(131, 229)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(16, 18)
        Me.Button4.TabIndex = 32
        Me.ToolTip1.SetToolTip(Me.Button4, "Delete Image")
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button5.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button5.Location = New System.Drawing.Point(83, 276)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(66, 21)
        Me.Button5.TabIndex = 31
        Me.Button5.Text = "Generate"
        Me.ToolTip1.SetToolTip(Me.Button5, "Opens the texture tool. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Realism to the terrain by ad" & _
                "ding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Button6
        '
        Me.Button6.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button6.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button6.Location = New System.Drawing.Point(83, 254)
        Me.Button6.Name = "Button6"
        Me.Button6.Size = New System.Drawing.Size(66, 21)
        Me.Button6.TabIndex = 29
        Me.Button6.Text = "Load"
        Me.ToolTip1.SetToolTip(Me.Button6, resources.GetString("Button6.ToolTip"))
        Me.Button6.UseVisualStyleBackColor = True
        '
        'PictureBox4
        '
        Me.PictureBox4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox4.ErrorImage = CType(resources.GetObject("PictureBox4.ErrorImage"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(83, 176)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(66, 72)
        Me.PictureBox4.TabIndex = 30
        Me.PictureBox4.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBox4, "Detailed Textures are only available in Nimbus Standard Edition." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Rea" & _
                "lism to the terrain by adding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(5, 300)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(50, 13)
        Me.Label7.TabIndex = 38
        Me.Label7.Text = "Texture 4"
        Me.ToolTip1.SetToolTip(Me.Label7, "Detailed Textures are only available in Nimbus Standard Edition." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Rea" & _
                "lism to the terrain by adding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        '
        'Button7
        '
        Me.Button7.BackgroundImage = CType(resources.GetObject("Button7.BackgroundImage"), System.Drawing.Image)
        Me.Button7.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button7.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button7.Location = New System.Drawing.Point(56, 369)
        Me.Button7.Name = "Button7"
        Me.Button7.Size = New System.Drawing.Size(16, 18)
        Me.Button7.TabIndex = 37
        Me.ToolTip1.SetToolTip(Me.Button7, "Delete Image")
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button8.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button8.Location = New System.Drawing.Point(8, 416)
        Me.Button8.Name = "Button8"
        Me.Button8.Size = New System.Drawing.Size(66, 21)
        Me.Button8.TabIndex = 36
        Me.Button8.Text = "Generate"
        Me.ToolTip1.SetToolTip(Me.Button8, "Opens the texture tool. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Realism to the terrain by ad" & _
                "ding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.Button8.UseVisualStyleBackColor = True
        '
        'Button9
        '
        Me.Button9.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button9.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button9.Location = New System.Drawing.Point(8, 394)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(66, 21)
        Me.Button9.TabIndex = 34
        Me.Button9.Text = "Load"
        Me.ToolTip1.SetToolTip(Me.Button9, resources.GetString("Button9.ToolTip"))
        Me.Button9.UseVisualStyleBackColor = True
        '
        'PictureBox5
        '
        Me.PictureBox5.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox5.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox5.ErrorImage = CType(resources.GetObject("PictureBox5.ErrorImage"), System.Drawing.Image)
        Me.PictureBox5.Location = New System.Drawing.Point(8, 316)
        Me.PictureBox5.Name = "PictureBox5"
        Me.PictureBox5.Size = New System.Drawing.Size(66, 72)
        Me.PictureBox5.TabIndex = 35
        Me.PictureBox5.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBox5, "Detailed Textures are only available in Nimbus Standard Edition." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Rea" & _
                "lism to the terrain by adding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.BackColor = System.Drawing.Color.Transparent
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label8.Location = New System.Drawing.Point(83, 300)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(50, 13)
        Me.Label8.TabIndex = 43
        Me.Label8.Text = "Texture 5"
        Me.ToolTip1.SetToolTip(Me.Label8, "Detailed Textures are only available in Nimbus Standard Edition." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Rea" & _
                "lism to the terrain by adding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        '
        'Button10
        '
        Me.Button10.BackgroundImage = CType(resources.GetObject("Button10.BackgroundImage"), System.Drawing.Image)
        Me.Button10.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button10.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button10.Location = New System.Drawing.Point(131, 369)
        Me.Button10.Name = "Button10"
        Me.Button10.Size = New System.Drawing.Size(16, 18)
        Me.Button10.TabIndex = 42
        Me.ToolTip1.SetToolTip(Me.Button10, "Delete Image")
        Me.Button10.UseVisualStyleBackColor = True
        '
        'Button11
        '
        Me.Button11.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button11.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button11.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button11.Location = New System.Drawing.Point(83, 416)
        Me.Button11.Name = "Button11"
        Me.Button11.Size = New System.Drawing.Size(66, 21)
        Me.Button11.TabIndex = 41
        Me.Button11.Text = "Generate"
        Me.ToolTip1.SetToolTip(Me.Button11, "Opens the texture tool. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Realism to the terrain by ad" & _
                "ding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        Me.Button11.UseVisualStyleBackColor = True
        '
        'Button12
        '
        Me.Button12.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button12.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button12.Location = New System.Drawing.Point(83, 394)
        Me.Button12.Name = "Button12"
        Me.Button12.Size = New System.Drawing.Size(66, 21)
        Me.Button12.TabIndex = 39
        Me.Button12.Text = "Load"
        Me.ToolTip1.SetToolTip(Me.Button12, resources.GetString("Button12.ToolTip"))
        Me.Button12.UseVisualStyleBackColor = True
        '
        'PictureBox6
        '
        Me.PictureBox6.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox6.ErrorImage = CType(resources.GetObject("PictureBox6.ErrorImage"), System.Drawing.Image)
        Me.PictureBox6.Location = New System.Drawing.Point(83, 316)
        Me.PictureBox6.Name = "PictureBox6"
        Me.PictureBox6.Size = New System.Drawing.Size(66, 72)
        Me.PictureBox6.TabIndex = 40
        Me.PictureBox6.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBox6, "Detailed Textures are only available in Nimbus Standard Edition." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Rea" & _
                "lism to the terrain by adding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10))
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(5, 440)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(50, 13)
        Me.Label9.TabIndex = 48
        Me.Label9.Text = "Texture 6"
        Me.ToolTip1.SetToolTip(Me.Label9, "Detailed Textures are only available in Nimbus Standard Edition." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Rea" & _
                "lism to the terrain by adding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc.")
        '
        'Button13
        '
        Me.Button13.BackgroundImage = CType(resources.GetObject("Button13.BackgroundImage"), System.Drawing.Image)
        Me.Button13.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button13.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button13.Location = New System.Drawing.Point(56, 509)
        Me.Button13.Name = "Button13"
        Me.Button13.Size = New System.Drawing.Size(16, 18)
        Me.Button13.TabIndex = 47
        Me.ToolTip1.SetToolTip(Me.Button13, "Delete Image")
        Me.Button13.UseVisualStyleBackColor = True
        '
        'Button14
        '
        Me.Button14.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button14.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button14.Location = New System.Drawing.Point(7, 556)
        Me.Button14.Name = "Button14"
        Me.Button14.Size = New System.Drawing.Size(66, 21)
        Me.Button14.TabIndex = 46
        Me.Button14.Text = "Generate"
        Me.ToolTip1.SetToolTip(Me.Button14, "Opens the texture tool. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Realism to the terrain by ad" & _
                "ding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc.")
        Me.Button14.UseVisualStyleBackColor = True
        '
        'Button15
        '
        Me.Button15.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button15.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button15.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button15.Location = New System.Drawing.Point(7, 534)
        Me.Button15.Name = "Button15"
        Me.Button15.Size = New System.Drawing.Size(66, 21)
        Me.Button15.TabIndex = 44
        Me.Button15.Text = "Load"
        Me.ToolTip1.SetToolTip(Me.Button15, resources.GetString("Button15.ToolTip"))
        Me.Button15.UseVisualStyleBackColor = True
        '
        'PictureBox7
        '
        Me.PictureBox7.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox7.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox7.ErrorImage = CType(resources.GetObject("PictureBox7.ErrorImage"), System.Drawing.Image)
        Me.PictureBox7.Location = New System.Drawing.Point(8, 456)
        Me.PictureBox7.Name = "PictureBox7"
        Me.PictureBox7.Size = New System.Drawing.Size(66, 72)
        Me.PictureBox7.TabIndex = 45
        Me.PictureBox7.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBox7, "Detailed Textures are only available in Nimbus Standard Edition." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Rea" & _
                "lism to the terrain by adding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc.")
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.BackColor = System.Drawing.Color.Transparent
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(83, 440)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(50, 13)
        Me.Label10.TabIndex = 53
        Me.Label10.Text = "Texture 7"
        Me.ToolTip1.SetToolTip(Me.Label10, "Detailed Textures are only available in Nimbus Standard Edition." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Rea" & _
                "lism to the terrain by adding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc.")
        '
        'Button16
        '
        Me.Button16.BackgroundImage = CType(resources.GetObject("Button16.BackgroundImage"), System.Drawing.Image)
        Me.Button16.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button16.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button16.Location = New System.Drawing.Point(131, 509)
        Me.Button16.Name = "Button16"
        Me.Button16.Size = New System.Drawing.Size(16, 18)
        Me.Button16.TabIndex = 52
        Me.ToolTip1.SetToolTip(Me.Button16, "Delete Image")
        Me.Button16.UseVisualStyleBackColor = True
        '
        'Button17
        '
        Me.Button17.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button17.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button17.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button17.Location = New System.Drawing.Point(82, 556)
        Me.Button17.Name = "Button17"
        Me.Button17.Size = New System.Drawing.Size(66, 21)
        Me.Button17.TabIndex = 51
        Me.Button17.Text = "Generate"
        Me.ToolTip1.SetToolTip(Me.Button17, "Opens the texture tool. " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Realism to the terrain by ad" & _
                "ding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc.")
        Me.Button17.UseVisualStyleBackColor = True
        '
        'Button18
        '
        Me.Button18.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button18.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button18.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button18.Location = New System.Drawing.Point(82, 534)
        Me.Button18.Name = "Button18"
        Me.Button18.Size = New System.Drawing.Size(66, 21)
        Me.Button18.TabIndex = 49
        Me.Button18.Text = "Load"
        Me.ToolTip1.SetToolTip(Me.Button18, resources.GetString("Button18.ToolTip"))
        Me.Button18.UseVisualStyleBackColor = True
        '
        'PictureBox8
        '
        Me.PictureBox8.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox8.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox8.ErrorImage = CType(resources.GetObject("PictureBox8.ErrorImage"), System.Drawing.Image)
        Me.PictureBox8.Location = New System.Drawing.Point(83, 456)
        Me.PictureBox8.Name = "PictureBox8"
        Me.PictureBox8.Size = New System.Drawing.Size(66, 72)
        Me.PictureBox8.TabIndex = 50
        Me.PictureBox8.TabStop = False
        Me.ToolTip1.SetToolTip(Me.PictureBox8, "Detailed Textures are only available in Nimbus Standard Edition." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Detailed Textures adds Rea" & _
                "lism to the terrain by adding snow to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "mountains, different mixed textures for grass, sand etc.")
        '
        'TerrainCreationTool
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Caption = "Terrain Tool"
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.Button16)
        Me.Controls.Add(Me.Button17)
        Me.Controls.Add(Me.Button18)
        Me.Controls.Add(Me.PictureBox8)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Button13)
        Me.Controls.Add(Me.Button14)
        Me.Controls.Add(Me.Button15)
        Me.Controls.Add(Me.PictureBox7)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Button10)
        Me.Controls.Add(Me.Button11)
        Me.Controls.Add(Me.Button12)
        Me.Controls.Add(Me.PictureBox6)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Button7)
        Me.Controls.Add(Me.Button8)
        Me.Controls.Add(Me.Button9)
        Me.Controls.Add(Me.PictureBox5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Button6)
        Me.Controls.Add(Me.PictureBox4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.Generate)
        Me.Controls.Add(Me.TileVLable)
        Me.Controls.Add(Me.TileULable)
        Me.Controls.Add(Me.TileV)
        Me.Controls.Add(Me.TileU)
        Me.Controls.Add(Me.FractailLable)
        Me.Controls.Add(Me.DeviationLeble)
        Me.Controls.Add(Me.LevelLable)
        Me.Controls.Add(Me.LevelOfDetail)
        Me.Controls.Add(Me.Fractail)
        Me.Controls.Add(Me.DeviationOptions)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.FractailOptions)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Generate2)
        Me.Controls.Add(Me.Delete1)
        Me.Controls.Add(Me.Delete2)
        Me.Controls.Add(Me.Generate1)
        Me.Controls.Add(Me.LoadImage2)
        Me.Controls.Add(Me.LoadImage1)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Name = "TerrainCreationTool"
        Me.Size = New System.Drawing.Size(157, 818)
        Me.ToolTip1.SetToolTip(Me, "Enables the creation of a terrain using one of two methods: Height Map generated " & _
                "Terrain or a Fractail Generated Terrain.")
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DeviationOptions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Fractail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LevelOfDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TileU, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TileV, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox8, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents LoadImage1 As System.Windows.Forms.Button
    Friend WithEvents LoadImage2 As System.Windows.Forms.Button
    Friend WithEvents Generate1 As System.Windows.Forms.Button
    Friend WithEvents Delete2 As System.Windows.Forms.Button
    Friend WithEvents Delete1 As System.Windows.Forms.Button
    Friend WithEvents Generate2 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents FractailOptions As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents DeviationOptions As System.Windows.Forms.NumericUpDown
    Friend WithEvents Fractail As System.Windows.Forms.NumericUpDown
    Friend WithEvents LevelOfDetail As System.Windows.Forms.NumericUpDown
    Friend WithEvents LevelLable As System.Windows.Forms.Label
    Friend WithEvents DeviationLeble As System.Windows.Forms.Label
    Friend WithEvents FractailLable As System.Windows.Forms.Label
    Friend WithEvents TileU As System.Windows.Forms.NumericUpDown
    Friend WithEvents TileV As System.Windows.Forms.NumericUpDown
    Friend WithEvents TileULable As System.Windows.Forms.Label
    Friend WithEvents TileVLable As System.Windows.Forms.Label
    Friend WithEvents Generate As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents PictureBox5 As System.Windows.Forms.PictureBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents PictureBox6 As System.Windows.Forms.PictureBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Button13 As System.Windows.Forms.Button
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents PictureBox7 As System.Windows.Forms.PictureBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Button16 As System.Windows.Forms.Button
    Friend WithEvents Button17 As System.Windows.Forms.Button
    Friend WithEvents Button18 As System.Windows.Forms.Button
    Friend WithEvents PictureBox8 As System.Windows.Forms.PictureBox

End Class
