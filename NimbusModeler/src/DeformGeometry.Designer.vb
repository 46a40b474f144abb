<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeformGeometry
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
        Me.XDir = New System.Windows.Forms.RadioButton
        Me.YDir = New System.Windows.Forms.RadioButton
        Me.ZDir = New System.Windows.Forms.RadioButton
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown
        Me.Label1 = New System.Windows.Forms.Label
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.CheckBox3 = New System.Windows.Forms.CheckBox
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.CheckBox4 = New System.Windows.Forms.CheckBox
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'XDir
        '
        Me.XDir.AutoSize = True
        Me.XDir.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XDir.Location = New System.Drawing.Point(6, 10)
        Me.XDir.Name = "XDir"
        Me.XDir.Size = New System.Drawing.Size(48, 17)
        Me.XDir.TabIndex = 3
        Me.XDir.Text = "X Dir"
        Me.ToolTip1.SetToolTip(Me.XDir, "X Axis")
        Me.XDir.UseVisualStyleBackColor = True
        '
        'YDir
        '
        Me.YDir.AutoSize = True
        Me.YDir.Checked = True
        Me.YDir.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.YDir.Location = New System.Drawing.Point(60, 10)
        Me.YDir.Name = "YDir"
        Me.YDir.Size = New System.Drawing.Size(48, 17)
        Me.YDir.TabIndex = 4
        Me.YDir.TabStop = True
        Me.YDir.Text = "Y Dir"
        Me.ToolTip1.SetToolTip(Me.YDir, "Y Axis")
        Me.YDir.UseVisualStyleBackColor = True
        '
        'ZDir
        '
        Me.ZDir.AutoSize = True
        Me.ZDir.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ZDir.Location = New System.Drawing.Point(114, 10)
        Me.ZDir.Name = "ZDir"
        Me.ZDir.Size = New System.Drawing.Size(47, 17)
        Me.ZDir.TabIndex = 5
        Me.ZDir.Text = "Z Dir"
        Me.ToolTip1.SetToolTip(Me.ZDir, "Z Axis")
        Me.ZDir.UseVisualStyleBackColor = True
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NumericUpDown1.DecimalPlaces = 4
        Me.NumericUpDown1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NumericUpDown1.Location = New System.Drawing.Point(117, 166)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {360, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {360, 0, 0, -2147483648})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(61, 20)
        Me.NumericUpDown1.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.NumericUpDown1, "Deform Degree")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(11, 173)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.Label1, "Deform Degree")
        '
        'CheckBox1
        '
        Me.CheckBox1.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBox1.BackgroundImage = Global.NimbusModeler.My.Resources.Resources.HeartShape
        Me.CheckBox1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CheckBox1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CheckBox1.Location = New System.Drawing.Point(127, 28)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(42, 42)
        Me.CheckBox1.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.CheckBox1, "Heart")
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.XDir)
        Me.GroupBox1.Controls.Add(Me.YDir)
        Me.GroupBox1.Controls.Add(Me.ZDir)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox1.Location = New System.Drawing.Point(8, 128)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(170, 32)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        '
        'CheckBox2
        '
        Me.CheckBox2.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBox2.BackgroundImage = Global.NimbusModeler.My.Resources.Resources.FlattenSide
        Me.CheckBox2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CheckBox2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CheckBox2.Location = New System.Drawing.Point(68, 28)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(42, 42)
        Me.CheckBox2.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.CheckBox2, "Flat Top")
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        Me.CheckBox3.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBox3.BackgroundImage = Global.NimbusModeler.My.Resources.Resources.Fold1
        Me.CheckBox3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CheckBox3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CheckBox3.Location = New System.Drawing.Point(8, 28)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(42, 42)
        Me.CheckBox3.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.CheckBox3, "Bend")
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.BackColor = System.Drawing.SystemColors.ActiveCaption
        '
        'CheckBox4
        '
        Me.CheckBox4.Appearance = System.Windows.Forms.Appearance.Button
        Me.CheckBox4.BackgroundImage = Global.NimbusModeler.My.Resources.Resources.Twist
        Me.CheckBox4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CheckBox4.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CheckBox4.Location = New System.Drawing.Point(8, 78)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(42, 42)
        Me.CheckBox4.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.CheckBox4, "Twist")
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'DeformGeometry
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Caption = "Deform Tool"
        Me.Controls.Add(Me.CheckBox4)
        Me.Controls.Add(Me.CheckBox3)
        Me.Controls.Add(Me.CheckBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NumericUpDown1)
        Me.Name = "DeformGeometry"
        Me.Size = New System.Drawing.Size(182, 195)
        Me.ToolTip1.SetToolTip(Me, "Deform Tool")
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XDir As System.Windows.Forms.RadioButton
    Friend WithEvents YDir As System.Windows.Forms.RadioButton
    Friend WithEvents ZDir As System.Windows.Forms.RadioButton
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
End Class
