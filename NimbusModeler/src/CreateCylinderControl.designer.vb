<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreateCylinderControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreateCylinderControl))
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.DelImage = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LoadTexture = New System.Windows.Forms.Button()
        Me.Slices = New System.Windows.Forms.NumericUpDown()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ConeHeight = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.InnerRadius = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Slices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConeHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InnerRadius, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.NumericUpDown1.Location = New System.Drawing.Point(97, 99)
        Me.NumericUpDown1.Margin = New System.Windows.Forms.Padding(2)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(64, 16)
        Me.NumericUpDown1.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.NumericUpDown1, "Number of stacks.")
        Me.NumericUpDown1.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(6, 99)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(38, 13)
        Me.Label6.TabIndex = 33
        Me.Label6.Text = "Stacks"
        '
        'DelImage
        '
        Me.DelImage.BackgroundImage = CType(resources.GetObject("DelImage.BackgroundImage"), System.Drawing.Image)
        Me.DelImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DelImage.Enabled = False
        Me.DelImage.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.DelImage.Location = New System.Drawing.Point(97, 147)
        Me.DelImage.Margin = New System.Windows.Forms.Padding(2)
        Me.DelImage.Name = "DelImage"
        Me.DelImage.Size = New System.Drawing.Size(19, 19)
        Me.DelImage.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.DelImage, "Delete the loaded texture.")
        Me.DelImage.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(6, 171)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(29, 13)
        Me.Label5.TabIndex = 31
        Me.Label5.Text = "File: "
        Me.ToolTip1.SetToolTip(Me.Label5, "Texture file path.")
        '
        'LoadTexture
        '
        Me.LoadTexture.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.LoadTexture.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LoadTexture.Location = New System.Drawing.Point(9, 146)
        Me.LoadTexture.Margin = New System.Windows.Forms.Padding(2)
        Me.LoadTexture.Name = "LoadTexture"
        Me.LoadTexture.Size = New System.Drawing.Size(56, 20)
        Me.LoadTexture.TabIndex = 6
        Me.LoadTexture.Text = "Texture"
        Me.ToolTip1.SetToolTip(Me.LoadTexture, "Loads a Texture/Image from file.")
        Me.LoadTexture.UseVisualStyleBackColor = True
        '
        'Slices
        '
        Me.Slices.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Slices.Location = New System.Drawing.Point(97, 80)
        Me.Slices.Margin = New System.Windows.Forms.Padding(2)
        Me.Slices.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.Slices.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Slices.Name = "Slices"
        Me.Slices.Size = New System.Drawing.Size(64, 16)
        Me.Slices.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.Slices, "Number of slices.")
        Me.Slices.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 80)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(34, 13)
        Me.Label4.TabIndex = 28
        Me.Label4.Text = "Slices"
        '
        'ConeHeight
        '
        Me.ConeHeight.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ConeHeight.DecimalPlaces = 5
        Me.ConeHeight.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.ConeHeight.Location = New System.Drawing.Point(97, 61)
        Me.ConeHeight.Margin = New System.Windows.Forms.Padding(2)
        Me.ConeHeight.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.ConeHeight.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ConeHeight.Name = "ConeHeight"
        Me.ConeHeight.Size = New System.Drawing.Size(64, 16)
        Me.ConeHeight.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.ConeHeight, "Cylinder Height in units.")
        Me.ConeHeight.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 61)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(37, 13)
        Me.Label3.TabIndex = 26
        Me.Label3.Text = "Height"
        '
        'InnerRadius
        '
        Me.InnerRadius.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.InnerRadius.DecimalPlaces = 5
        Me.InnerRadius.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.InnerRadius.Location = New System.Drawing.Point(97, 23)
        Me.InnerRadius.Margin = New System.Windows.Forms.Padding(2)
        Me.InnerRadius.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.InnerRadius.Minimum = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.InnerRadius.Name = "InnerRadius"
        Me.InnerRadius.Size = New System.Drawing.Size(64, 16)
        Me.InnerRadius.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.InnerRadius, "Left Side radius in units.")
        Me.InnerRadius.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 23)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(84, 13)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Left Side Radius"
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.NumericUpDown2.DecimalPlaces = 5
        Me.NumericUpDown2.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.NumericUpDown2.Location = New System.Drawing.Point(97, 42)
        Me.NumericUpDown2.Margin = New System.Windows.Forms.Padding(2)
        Me.NumericUpDown2.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericUpDown2.Minimum = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.NumericUpDown2.Name = "NumericUpDown2"
        Me.NumericUpDown2.Size = New System.Drawing.Size(64, 16)
        Me.NumericUpDown2.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.NumericUpDown2, "Right side Radius in units.")
        Me.NumericUpDown2.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(6, 42)
        Me.Label7.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(90, 13)
        Me.Label7.TabIndex = 35
        Me.Label7.Text = "Right Side Radius"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CheckBox1.Location = New System.Drawing.Point(97, 120)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(13, 12)
        Me.CheckBox1.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.CheckBox1, "Select this option to avoid cylinder closure.")
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.Location = New System.Drawing.Point(6, 119)
        Me.Label8.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(33, 13)
        Me.Label8.TabIndex = 38
        Me.Label8.Text = "Open"
        '
        'ToolTip1
        '
        Me.ToolTip1.BackColor = System.Drawing.SystemColors.ActiveCaption
        '
        'CreateCylinderControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Caption = "Cylinder Options"
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.NumericUpDown2)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.NumericUpDown1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.DelImage)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.LoadTexture)
        Me.Controls.Add(Me.Slices)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.ConeHeight)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.InnerRadius)
        Me.Controls.Add(Me.Label1)
        Me.Name = "CreateCylinderControl"
        Me.Size = New System.Drawing.Size(201, 213)
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Slices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConeHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InnerRadius, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents DelImage As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LoadTexture As System.Windows.Forms.Button
    Friend WithEvents Slices As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ConeHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents InnerRadius As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
