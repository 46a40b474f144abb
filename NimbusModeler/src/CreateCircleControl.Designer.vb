<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreateCircleControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreateCircleControl))
        Me.Label5 = New System.Windows.Forms.Label
        Me.LoadTexture = New System.Windows.Forms.Button
        Me.CircleSize = New System.Windows.Forms.NumericUpDown
        Me.LABEL1 = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.DelImage = New System.Windows.Forms.Button
        CType(Me.CircleSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!)
        Me.Label5.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label5.Location = New System.Drawing.Point(7, 83)
        Me.Label5.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(29, 13)
        Me.Label5.TabIndex = 52
        Me.Label5.Text = "File: "
        Me.ToolTip1.SetToolTip(Me.Label5, "Texture file path.")
        '
        'LoadTexture
        '
        Me.LoadTexture.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.LoadTexture.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!)
        Me.LoadTexture.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LoadTexture.Location = New System.Drawing.Point(10, 59)
        Me.LoadTexture.Margin = New System.Windows.Forms.Padding(2)
        Me.LoadTexture.Name = "LoadTexture"
        Me.LoadTexture.Size = New System.Drawing.Size(56, 20)
        Me.LoadTexture.TabIndex = 1
        Me.LoadTexture.Text = "Texture"
        Me.ToolTip1.SetToolTip(Me.LoadTexture, "Loads a Texture/Image from file.")
        Me.LoadTexture.UseVisualStyleBackColor = True
        '
        'CircleSize
        '
        Me.CircleSize.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.CircleSize.DecimalPlaces = 5
        Me.CircleSize.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.CircleSize.Location = New System.Drawing.Point(93, 26)
        Me.CircleSize.Margin = New System.Windows.Forms.Padding(2)
        Me.CircleSize.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.CircleSize.Minimum = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.CircleSize.Name = "CircleSize"
        Me.CircleSize.Size = New System.Drawing.Size(64, 16)
        Me.CircleSize.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.CircleSize, "Radius size in units.")
        Me.CircleSize.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LABEL1
        '
        Me.LABEL1.AutoSize = True
        Me.LABEL1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!)
        Me.LABEL1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.LABEL1.Location = New System.Drawing.Point(7, 26)
        Me.LABEL1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.LABEL1.Name = "LABEL1"
        Me.LABEL1.Size = New System.Drawing.Size(62, 13)
        Me.LABEL1.TabIndex = 47
        Me.LABEL1.Text = "Radius Size"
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
        Me.DelImage.Location = New System.Drawing.Point(93, 59)
        Me.DelImage.Margin = New System.Windows.Forms.Padding(2)
        Me.DelImage.Name = "DelImage"
        Me.DelImage.Size = New System.Drawing.Size(22, 20)
        Me.DelImage.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.DelImage, "Deletes the loaded texture.")
        Me.DelImage.UseVisualStyleBackColor = True
        '
        'CreateCircleControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Caption = "Circle Options"
        Me.Controls.Add(Me.DelImage)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.LoadTexture)
        Me.Controls.Add(Me.CircleSize)
        Me.Controls.Add(Me.LABEL1)
        Me.Name = "CreateCircleControl"
        Me.Size = New System.Drawing.Size(165, 111)
        CType(Me.CircleSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DelImage As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LoadTexture As System.Windows.Forms.Button
    Public WithEvents CircleSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents LABEL1 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
