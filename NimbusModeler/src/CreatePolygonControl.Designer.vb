<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CreatePolygonControl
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CreatePolygonControl))
        Me.DelImage = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.LoadTexture = New System.Windows.Forms.Button
        Me.NSize = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.NSides = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.NSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NSides, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DelImage
        '
        Me.DelImage.BackgroundImage = CType(resources.GetObject("DelImage.BackgroundImage"), System.Drawing.Image)
        Me.DelImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DelImage.Enabled = False
        Me.DelImage.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.DelImage.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DelImage.Location = New System.Drawing.Point(94, 72)
        Me.DelImage.Margin = New System.Windows.Forms.Padding(2)
        Me.DelImage.Name = "DelImage"
        Me.DelImage.Size = New System.Drawing.Size(22, 19)
        Me.DelImage.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.DelImage, "Deletes the loaded texture.")
        Me.DelImage.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(6, 102)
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
        Me.LoadTexture.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LoadTexture.Location = New System.Drawing.Point(6, 71)
        Me.LoadTexture.Margin = New System.Windows.Forms.Padding(2)
        Me.LoadTexture.Name = "LoadTexture"
        Me.LoadTexture.Size = New System.Drawing.Size(56, 20)
        Me.LoadTexture.TabIndex = 2
        Me.LoadTexture.Text = "Texture"
        Me.ToolTip1.SetToolTip(Me.LoadTexture, "Loads a Texture/Image from file.")
        Me.LoadTexture.UseVisualStyleBackColor = True
        '
        'NSize
        '
        Me.NSize.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.NSize.DecimalPlaces = 5
        Me.NSize.Increment = New Decimal(New Integer() {1, 0, 0, 65536})
        Me.NSize.Location = New System.Drawing.Point(94, 46)
        Me.NSize.Margin = New System.Windows.Forms.Padding(2)
        Me.NSize.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NSize.Minimum = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.NSize.Name = "NSize"
        Me.NSize.Size = New System.Drawing.Size(64, 16)
        Me.NSize.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.NSize, "Size of each side.")
        Me.NSize.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(3, 46)
        Me.Label3.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(27, 13)
        Me.Label3.TabIndex = 47
        Me.Label3.Text = "Size"
        '
        'NSides
        '
        Me.NSides.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.NSides.Location = New System.Drawing.Point(94, 28)
        Me.NSides.Margin = New System.Windows.Forms.Padding(2)
        Me.NSides.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.NSides.Minimum = New Decimal(New Integer() {5, 0, 0, 0})
        Me.NSides.Name = "NSides"
        Me.NSides.Size = New System.Drawing.Size(64, 16)
        Me.NSides.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.NSides, "Number of sided for this polygon.")
        Me.NSides.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 28)
        Me.Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(52, 13)
        Me.Label1.TabIndex = 45
        Me.Label1.Text = "No. Sides"
        '
        'ToolTip1
        '
        Me.ToolTip1.BackColor = System.Drawing.SystemColors.ActiveCaption
        '
        'CreatePolygonControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Caption = "Polygon Options"
        Me.Controls.Add(Me.DelImage)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.LoadTexture)
        Me.Controls.Add(Me.NSize)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.NSides)
        Me.Controls.Add(Me.Label1)
        Me.Name = "CreatePolygonControl"
        Me.Size = New System.Drawing.Size(165, 144)
        CType(Me.NSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NSides, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DelImage As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LoadTexture As System.Windows.Forms.Button
    Friend WithEvents NSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents NSides As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
