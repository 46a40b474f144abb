<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreateConeControl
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreateConeControl))
        Me.Label5 = New System.Windows.Forms.Label
        Me.LoadTexture = New System.Windows.Forms.Button
        Me.Slices = New System.Windows.Forms.NumericUpDown
        Me.Label4 = New System.Windows.Forms.Label
        Me.ConeHeight = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.InnerRadius = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.DelImage = New System.Windows.Forms.Button
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown
        Me.Label6 = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.Slices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ConeHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.InnerRadius, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(6, 133)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(29, 13)
        Me.Label5.TabIndex = 19
        Me.Label5.Text = "File: "
        '
        'LoadTexture
        '
        Me.LoadTexture.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.LoadTexture.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LoadTexture.Location = New System.Drawing.Point(9, 108)
        Me.LoadTexture.Margin = New System.Windows.Forms.Padding(2)
        Me.LoadTexture.Name = "LoadTexture"
        Me.LoadTexture.Size = New System.Drawing.Size(56, 20)
        Me.LoadTexture.TabIndex = 4
        Me.LoadTexture.Text = "Texture"
        Me.LoadTexture.UseVisualStyleBackColor = True
        '
        'Slices
        '
        Me.Slices.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Slices.Location = New System.Drawing.Point(96, 63)
        Me.Slices.Margin = New System.Windows.Forms.Padding(2)
        Me.Slices.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.Slices.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Slices.Name = "Slices"
        Me.Slices.Size = New System.Drawing.Size(64, 16)
        Me.Slices.TabIndex = 2
        Me.Slices.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(6, 63)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(34, 13)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Slices"
        '
        'ConeHeight
        '
        Me.ConeHeight.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ConeHeight.DecimalPlaces = 5
        Me.ConeHeight.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.ConeHeight.Location = New System.Drawing.Point(96, 44)
        Me.ConeHeight.Margin = New System.Windows.Forms.Padding(2)
        Me.ConeHeight.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.ConeHeight.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ConeHeight.Name = "ConeHeight"
        Me.ConeHeight.Size = New System.Drawing.Size(64, 16)
        Me.ConeHeight.TabIndex = 1
        Me.ConeHeight.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(6, 44)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(65, 13)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "Cone Height"
        '
        'InnerRadius
        '
        Me.InnerRadius.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.InnerRadius.DecimalPlaces = 5
        Me.InnerRadius.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.InnerRadius.Location = New System.Drawing.Point(96, 25)
        Me.InnerRadius.Margin = New System.Windows.Forms.Padding(2)
        Me.InnerRadius.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.InnerRadius.Minimum = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.InnerRadius.Name = "InnerRadius"
        Me.InnerRadius.Size = New System.Drawing.Size(64, 16)
        Me.InnerRadius.TabIndex = 0
        Me.InnerRadius.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 25)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 13)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "Cone Radius"
        '
        'DelImage
        '
        Me.DelImage.BackgroundImage = CType(resources.GetObject("DelImage.BackgroundImage"), System.Drawing.Image)
        Me.DelImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DelImage.Enabled = False
        Me.DelImage.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.DelImage.Location = New System.Drawing.Point(94, 109)
        Me.DelImage.Margin = New System.Windows.Forms.Padding(2)
        Me.DelImage.Name = "DelImage"
        Me.DelImage.Size = New System.Drawing.Size(19, 19)
        Me.DelImage.TabIndex = 5
        Me.DelImage.UseVisualStyleBackColor = True
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.NumericUpDown1.Location = New System.Drawing.Point(96, 82)
        Me.NumericUpDown1.Margin = New System.Windows.Forms.Padding(2)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(64, 16)
        Me.NumericUpDown1.TabIndex = 3
        Me.NumericUpDown1.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(6, 82)
        Me.Label6.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(38, 13)
        Me.Label6.TabIndex = 21
        Me.Label6.Text = "Stacks"
        '
        'ToolTip1
        '
        Me.ToolTip1.BackColor = System.Drawing.SystemColors.ActiveCaption
        '
        'CreateConeControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Caption = "Cone Options"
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
        Me.Name = "CreateConeControl"
        Me.Size = New System.Drawing.Size(168, 176)
        CType(Me.Slices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ConeHeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.InnerRadius, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DelImage As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LoadTexture As System.Windows.Forms.Button
    Friend WithEvents Slices As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ConeHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents InnerRadius As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
