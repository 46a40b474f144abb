<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreateSphereControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreateSphereControl))
        Me.Label1 = New System.Windows.Forms.Label
        Me.InnerRadius = New System.Windows.Forms.NumericUpDown
        Me.Slices = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.Stacks = New System.Windows.Forms.NumericUpDown
        Me.Label4 = New System.Windows.Forms.Label
        Me.LoadTexture = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.DelImage = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.InnerRadius, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Slices, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Stacks, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 29)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(76, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Sphere Radius"
        '
        'InnerRadius
        '
        Me.InnerRadius.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.InnerRadius.DecimalPlaces = 5
        Me.InnerRadius.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.InnerRadius.Location = New System.Drawing.Point(93, 29)
        Me.InnerRadius.Margin = New System.Windows.Forms.Padding(2)
        Me.InnerRadius.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.InnerRadius.Name = "InnerRadius"
        Me.InnerRadius.Size = New System.Drawing.Size(64, 16)
        Me.InnerRadius.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.InnerRadius, "Sphere Radius in Units.")
        Me.InnerRadius.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Slices
        '
        Me.Slices.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Slices.Location = New System.Drawing.Point(93, 48)
        Me.Slices.Margin = New System.Windows.Forms.Padding(2)
        Me.Slices.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.Slices.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Slices.Name = "Slices"
        Me.Slices.Size = New System.Drawing.Size(64, 16)
        Me.Slices.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.Slices, "Number of Slices.")
        Me.Slices.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(3, 48)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Slices"
        Me.ToolTip1.SetToolTip(Me.Label3, "Number of Stacks")
        '
        'Stacks
        '
        Me.Stacks.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Stacks.Location = New System.Drawing.Point(93, 67)
        Me.Stacks.Margin = New System.Windows.Forms.Padding(2)
        Me.Stacks.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.Stacks.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.Stacks.Name = "Stacks"
        Me.Stacks.Size = New System.Drawing.Size(64, 16)
        Me.Stacks.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.Stacks, "Number of Stacks.")
        Me.Stacks.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(3, 67)
        Me.Label4.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(38, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Stacks"
        Me.ToolTip1.SetToolTip(Me.Label4, "Number of Stacks.")
        '
        'LoadTexture
        '
        Me.LoadTexture.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.LoadTexture.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LoadTexture.Location = New System.Drawing.Point(5, 96)
        Me.LoadTexture.Margin = New System.Windows.Forms.Padding(2)
        Me.LoadTexture.Name = "LoadTexture"
        Me.LoadTexture.Size = New System.Drawing.Size(56, 20)
        Me.LoadTexture.TabIndex = 3
        Me.LoadTexture.Text = "Texture"
        Me.ToolTip1.SetToolTip(Me.LoadTexture, "Loads a Texture/Image from file.")
        Me.LoadTexture.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(7, 123)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(29, 13)
        Me.Label5.TabIndex = 9
        Me.Label5.Text = "File: "
        Me.ToolTip1.SetToolTip(Me.Label5, "Texture file path.")
        '
        'DelImage
        '
        Me.DelImage.BackgroundImage = CType(resources.GetObject("DelImage.BackgroundImage"), System.Drawing.Image)
        Me.DelImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DelImage.Enabled = False
        Me.DelImage.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.DelImage.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DelImage.Location = New System.Drawing.Point(93, 97)
        Me.DelImage.Margin = New System.Windows.Forms.Padding(2)
        Me.DelImage.Name = "DelImage"
        Me.DelImage.Size = New System.Drawing.Size(19, 19)
        Me.DelImage.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.DelImage, "Deletes the loaded texture.")
        Me.DelImage.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.BackColor = System.Drawing.SystemColors.ActiveCaption
        '
        'CreateSphereControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Caption = "Sphere Options"
        Me.Controls.Add(Me.DelImage)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.LoadTexture)
        Me.Controls.Add(Me.Stacks)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Slices)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.InnerRadius)
        Me.Controls.Add(Me.Label1)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "CreateSphereControl"
        Me.Size = New System.Drawing.Size(165, 167)
        CType(Me.InnerRadius, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Slices, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Stacks, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents InnerRadius As System.Windows.Forms.NumericUpDown
    Friend WithEvents Slices As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Stacks As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LoadTexture As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DelImage As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
