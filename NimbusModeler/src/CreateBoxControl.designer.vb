<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreateBoxControl
    Inherits NimbusModeler.NimbusBaseControl

    'UserControl reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreateBoxControl))
        Me.Label5 = New System.Windows.Forms.Label
        Me.LoadTexture = New System.Windows.Forms.Button
        Me.BoxHeight = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.BoxWidth = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.DelImage = New System.Windows.Forms.Button
        Me.Subdivisions = New System.Windows.Forms.NumericUpDown
        Me.TileTexture = New System.Windows.Forms.NumericUpDown
        Me.BoxDepth = New System.Windows.Forms.NumericUpDown
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        CType(Me.BoxHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BoxWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Subdivisions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TileTexture, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BoxDepth, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!)
        Me.Label5.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label5.Location = New System.Drawing.Point(9, 152)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(29, 13)
        Me.Label5.TabIndex = 19
        Me.Label5.Text = "File: "
        Me.ToolTip1.SetToolTip(Me.Label5, "Texture File Path.")
        '
        'LoadTexture
        '
        Me.LoadTexture.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.LoadTexture.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!)
        Me.LoadTexture.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LoadTexture.Location = New System.Drawing.Point(9, 127)
        Me.LoadTexture.Margin = New System.Windows.Forms.Padding(2)
        Me.LoadTexture.Name = "LoadTexture"
        Me.LoadTexture.Size = New System.Drawing.Size(56, 20)
        Me.LoadTexture.TabIndex = 4
        Me.LoadTexture.Text = "Texture"
        Me.ToolTip1.SetToolTip(Me.LoadTexture, "Loads a Texture from File.")
        Me.LoadTexture.UseVisualStyleBackColor = True
        '
        'BoxHeight
        '
        Me.BoxHeight.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BoxHeight.DecimalPlaces = 5
        Me.BoxHeight.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.BoxHeight.Location = New System.Drawing.Point(97, 24)
        Me.BoxHeight.Margin = New System.Windows.Forms.Padding(2)
        Me.BoxHeight.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.BoxHeight.Minimum = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.BoxHeight.Name = "BoxHeight"
        Me.BoxHeight.Size = New System.Drawing.Size(64, 16)
        Me.BoxHeight.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.BoxHeight, "Box height in units.")
        Me.BoxHeight.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(6, 24)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(37, 13)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Height"
        '
        'BoxWidth
        '
        Me.BoxWidth.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BoxWidth.DecimalPlaces = 5
        Me.BoxWidth.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.BoxWidth.Location = New System.Drawing.Point(97, 43)
        Me.BoxWidth.Margin = New System.Windows.Forms.Padding(2)
        Me.BoxWidth.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.BoxWidth.Minimum = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.BoxWidth.Name = "BoxWidth"
        Me.BoxWidth.Size = New System.Drawing.Size(64, 16)
        Me.BoxWidth.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.BoxWidth, "Box width in units.")
        Me.BoxWidth.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(6, 43)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(33, 13)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "Width"
        '
        'ToolTip1
        '
        Me.ToolTip1.BackColor = System.Drawing.SystemColors.ActiveCaption
        '
        'DelImage
        '
        Me.DelImage.BackgroundImage = CType(resources.GetObject("DelImage.BackgroundImage"), System.Drawing.Image)
        Me.DelImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DelImage.Enabled = False
        Me.DelImage.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.DelImage.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.DelImage.Location = New System.Drawing.Point(100, 127)
        Me.DelImage.Margin = New System.Windows.Forms.Padding(2)
        Me.DelImage.Name = "DelImage"
        Me.DelImage.Size = New System.Drawing.Size(19, 20)
        Me.DelImage.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.DelImage, "Deletes the loaded texture.")
        Me.DelImage.UseVisualStyleBackColor = True
        '
        'Subdivisions
        '
        Me.Subdivisions.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Subdivisions.Location = New System.Drawing.Point(97, 81)
        Me.Subdivisions.Margin = New System.Windows.Forms.Padding(2)
        Me.Subdivisions.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.Subdivisions.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Subdivisions.Name = "Subdivisions"
        Me.Subdivisions.Size = New System.Drawing.Size(64, 16)
        Me.Subdivisions.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.Subdivisions, "Number of subdivisions for each face of the Box.")
        Me.Subdivisions.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'TileTexture
        '
        Me.TileTexture.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TileTexture.Location = New System.Drawing.Point(97, 100)
        Me.TileTexture.Margin = New System.Windows.Forms.Padding(2)
        Me.TileTexture.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.TileTexture.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.TileTexture.Name = "TileTexture"
        Me.TileTexture.Size = New System.Drawing.Size(64, 16)
        Me.TileTexture.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.TileTexture, "Number of times for texture uv tile.")
        Me.TileTexture.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'BoxDepth
        '
        Me.BoxDepth.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.BoxDepth.DecimalPlaces = 5
        Me.BoxDepth.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.BoxDepth.Location = New System.Drawing.Point(97, 62)
        Me.BoxDepth.Margin = New System.Windows.Forms.Padding(2)
        Me.BoxDepth.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.BoxDepth.Minimum = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.BoxDepth.Name = "BoxDepth"
        Me.BoxDepth.Size = New System.Drawing.Size(64, 16)
        Me.BoxDepth.TabIndex = 43
        Me.ToolTip1.SetToolTip(Me.BoxDepth, "Box depth in units.")
        Me.BoxDepth.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(6, 81)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(85, 13)
        Me.Label6.TabIndex = 33
        Me.Label6.Text = "No. Subdivisions"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(6, 100)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(59, 13)
        Me.Label7.TabIndex = 42
        Me.Label7.Text = "Texture Tile"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(6, 62)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(36, 13)
        Me.Label4.TabIndex = 44
        Me.Label4.Text = "Depth"
        '
        'CreateBoxControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Caption = "Box Options"
        Me.Controls.Add(Me.BoxDepth)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TileTexture)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Subdivisions)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.BoxWidth)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.DelImage)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.LoadTexture)
        Me.Controls.Add(Me.BoxHeight)
        Me.Controls.Add(Me.Label1)
        Me.Name = "CreateBoxControl"
        Me.Size = New System.Drawing.Size(171, 235)
        CType(Me.BoxHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BoxWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Subdivisions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TileTexture, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BoxDepth, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DelImage As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LoadTexture As System.Windows.Forms.Button
    Friend WithEvents BoxHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents BoxWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Subdivisions As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TileTexture As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents BoxDepth As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label

End Class
