<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreatePlaneControl
    Inherits NimbusModeler.NimbusBaseControl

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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreatePlaneControl))
        Me.DelImage = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LoadTexture = New System.Windows.Forms.Button()
        Me.PlaneWidth = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PlaneHeight = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Subdivisions = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TileTexture = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.VerticalPlane = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.PlaneWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PlaneHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Subdivisions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TileTexture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DelImage
        '
        Me.DelImage.BackgroundImage = CType(resources.GetObject("DelImage.BackgroundImage"), System.Drawing.Image)
        Me.DelImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DelImage.Enabled = False
        Me.DelImage.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.DelImage.Location = New System.Drawing.Point(97, 133)
        Me.DelImage.Margin = New System.Windows.Forms.Padding(2)
        Me.DelImage.Name = "DelImage"
        Me.DelImage.Size = New System.Drawing.Size(22, 19)
        Me.DelImage.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.DelImage, "Deletes the loaded texture.")
        Me.DelImage.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(7, 162)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(29, 13)
        Me.Label5.TabIndex = 38
        Me.Label5.Text = "File: "
        Me.ToolTip1.SetToolTip(Me.Label5, "Texture file path.")
        '
        'LoadTexture
        '
        Me.LoadTexture.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.LoadTexture.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LoadTexture.Location = New System.Drawing.Point(6, 132)
        Me.LoadTexture.Margin = New System.Windows.Forms.Padding(2)
        Me.LoadTexture.Name = "LoadTexture"
        Me.LoadTexture.Size = New System.Drawing.Size(56, 20)
        Me.LoadTexture.TabIndex = 5
        Me.LoadTexture.Text = "Texture"
        Me.ToolTip1.SetToolTip(Me.LoadTexture, "Loads a Texture/Image from file.")
        Me.LoadTexture.UseVisualStyleBackColor = True
        '
        'PlaneWidth
        '
        Me.PlaneWidth.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PlaneWidth.DecimalPlaces = 5
        Me.PlaneWidth.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.PlaneWidth.Location = New System.Drawing.Point(94, 66)
        Me.PlaneWidth.Margin = New System.Windows.Forms.Padding(2)
        Me.PlaneWidth.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.PlaneWidth.Minimum = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.PlaneWidth.Name = "PlaneWidth"
        Me.PlaneWidth.Size = New System.Drawing.Size(64, 16)
        Me.PlaneWidth.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.PlaneWidth, "Plane Width.")
        Me.PlaneWidth.Value = New Decimal(New Integer() {10, 0, 0, 65536})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(3, 66)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(33, 13)
        Me.Label4.TabIndex = 35
        Me.Label4.Text = "Width"
        '
        'PlaneHeight
        '
        Me.PlaneHeight.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PlaneHeight.DecimalPlaces = 5
        Me.PlaneHeight.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.PlaneHeight.Location = New System.Drawing.Point(94, 47)
        Me.PlaneHeight.Margin = New System.Windows.Forms.Padding(2)
        Me.PlaneHeight.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.PlaneHeight.Minimum = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.PlaneHeight.Name = "PlaneHeight"
        Me.PlaneHeight.Size = New System.Drawing.Size(64, 16)
        Me.PlaneHeight.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.PlaneHeight, "Plane Height/Depth.")
        Me.PlaneHeight.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(3, 47)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(37, 13)
        Me.Label3.TabIndex = 33
        Me.Label3.Text = "Height"
        '
        'Subdivisions
        '
        Me.Subdivisions.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Subdivisions.Location = New System.Drawing.Point(94, 28)
        Me.Subdivisions.Margin = New System.Windows.Forms.Padding(2)
        Me.Subdivisions.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.Subdivisions.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Subdivisions.Name = "Subdivisions"
        Me.Subdivisions.Size = New System.Drawing.Size(64, 16)
        Me.Subdivisions.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.Subdivisions, "Number of subdivisions for this plane object.")
        Me.Subdivisions.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 28)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(85, 13)
        Me.Label1.TabIndex = 31
        Me.Label1.Text = "No. Subdivisions"
        '
        'TileTexture
        '
        Me.TileTexture.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TileTexture.Location = New System.Drawing.Point(94, 85)
        Me.TileTexture.Margin = New System.Windows.Forms.Padding(2)
        Me.TileTexture.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.TileTexture.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.TileTexture.Name = "TileTexture"
        Me.TileTexture.Size = New System.Drawing.Size(64, 16)
        Me.TileTexture.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.TileTexture, "Number of times for texture uv tile.")
        Me.TileTexture.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(3, 85)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(59, 13)
        Me.Label6.TabIndex = 40
        Me.Label6.Text = "Texture Tile"
        '
        'VerticalPlane
        '
        Me.VerticalPlane.AutoSize = True
        Me.VerticalPlane.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.VerticalPlane.Location = New System.Drawing.Point(94, 106)
        Me.VerticalPlane.Name = "VerticalPlane"
        Me.VerticalPlane.Size = New System.Drawing.Size(13, 12)
        Me.VerticalPlane.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.VerticalPlane, "Select this option to create a vertical Plane.")
        Me.VerticalPlane.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(2, 107)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(41, 13)
        Me.Label7.TabIndex = 43
        Me.Label7.Text = "Vertical"
        '
        'ToolTip1
        '
        Me.ToolTip1.BackColor = System.Drawing.SystemColors.ActiveCaption
        '
        'CreatePlaneControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Caption = "Plane Options"
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.VerticalPlane)
        Me.Controls.Add(Me.TileTexture)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.DelImage)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.LoadTexture)
        Me.Controls.Add(Me.PlaneWidth)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.PlaneHeight)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Subdivisions)
        Me.Controls.Add(Me.Label1)
        Me.Name = "CreatePlaneControl"
        Me.Size = New System.Drawing.Size(178, 199)
        CType(Me.PlaneWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PlaneHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Subdivisions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TileTexture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DelImage As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LoadTexture As System.Windows.Forms.Button
    Friend WithEvents PlaneWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PlaneHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Subdivisions As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TileTexture As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents VerticalPlane As System.Windows.Forms.CheckBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
