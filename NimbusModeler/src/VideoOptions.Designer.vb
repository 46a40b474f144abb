<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VideoOptions
    Inherits System.Windows.Forms.Form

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
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown
        Me.Label2 = New System.Windows.Forms.Label
        Me.RegularSize = New System.Windows.Forms.RadioButton
        Me.CustomSize = New System.Windows.Forms.RadioButton
        Me.SizeWidth = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.SizeHeight = New System.Windows.Forms.NumericUpDown
        Me.StreshImage = New System.Windows.Forms.CheckBox
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SizeWidth, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SizeHeight, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Items.AddRange(New Object() {"320X240", "640X480", "720X480", "720X576", "800X600", "1024X768", "1152X864", "1280X720", "1280X768", "1280X800", "1280X960", "1280X1024", "1360X768", "1440X900", "1680X1050"})
        Me.ComboBox1.Location = New System.Drawing.Point(46, 76)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(97, 21)
        Me.ComboBox1.TabIndex = 0
        Me.ComboBox1.Text = "1024X768"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(43, 60)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Video Size"
        '
        'Button1
        '
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.Location = New System.Drawing.Point(301, 220)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(80, 25)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Ok"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.Location = New System.Drawing.Point(383, 220)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(80, 25)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "Cancel"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CheckBox1.Checked = True
        Me.CheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox1.Location = New System.Drawing.Point(213, 82)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(224, 17)
        Me.CheckBox1.TabIndex = 4
        Me.CheckBox1.Text = "Check to select the current Scene Length"
        Me.CheckBox1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.DecimalPlaces = 2
        Me.NumericUpDown1.Location = New System.Drawing.Point(328, 56)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(109, 20)
        Me.NumericUpDown1.TabIndex = 5
        Me.NumericUpDown1.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(325, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(122, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Time Length in Seconds"
        '
        'RegularSize
        '
        Me.RegularSize.AutoSize = True
        Me.RegularSize.Checked = True
        Me.RegularSize.Location = New System.Drawing.Point(3, 40)
        Me.RegularSize.Name = "RegularSize"
        Me.RegularSize.Size = New System.Drawing.Size(90, 17)
        Me.RegularSize.TabIndex = 7
        Me.RegularSize.TabStop = True
        Me.RegularSize.Text = "Regular Sizes"
        Me.RegularSize.UseVisualStyleBackColor = True
        '
        'CustomSize
        '
        Me.CustomSize.AutoSize = True
        Me.CustomSize.Location = New System.Drawing.Point(5, 113)
        Me.CustomSize.Name = "CustomSize"
        Me.CustomSize.Size = New System.Drawing.Size(83, 17)
        Me.CustomSize.TabIndex = 8
        Me.CustomSize.Text = "Custom Size"
        Me.CustomSize.UseVisualStyleBackColor = True
        '
        'SizeWidth
        '
        Me.SizeWidth.Enabled = False
        Me.SizeWidth.Increment = New Decimal(New Integer() {2, 0, 0, 0})
        Me.SizeWidth.Location = New System.Drawing.Point(76, 136)
        Me.SizeWidth.Maximum = New Decimal(New Integer() {1680, 0, 0, 0})
        Me.SizeWidth.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.SizeWidth.Name = "SizeWidth"
        Me.SizeWidth.Size = New System.Drawing.Size(67, 20)
        Me.SizeWidth.TabIndex = 9
        Me.SizeWidth.Value = New Decimal(New Integer() {1024, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(28, 168)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(38, 13)
        Me.Label3.TabIndex = 10
        Me.Label3.Text = "Height"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(28, 139)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(35, 13)
        Me.Label4.TabIndex = 11
        Me.Label4.Text = "Width"
        '
        'SizeHeight
        '
        Me.SizeHeight.Enabled = False
        Me.SizeHeight.Increment = New Decimal(New Integer() {2, 0, 0, 0})
        Me.SizeHeight.Location = New System.Drawing.Point(76, 166)
        Me.SizeHeight.Maximum = New Decimal(New Integer() {1050, 0, 0, 0})
        Me.SizeHeight.Minimum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.SizeHeight.Name = "SizeHeight"
        Me.SizeHeight.Size = New System.Drawing.Size(67, 20)
        Me.SizeHeight.TabIndex = 12
        Me.SizeHeight.Value = New Decimal(New Integer() {768, 0, 0, 0})
        '
        'StreshImage
        '
        Me.StreshImage.AutoSize = True
        Me.StreshImage.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.StreshImage.Checked = True
        Me.StreshImage.CheckState = System.Windows.Forms.CheckState.Checked
        Me.StreshImage.Location = New System.Drawing.Point(271, 113)
        Me.StreshImage.Name = "StreshImage"
        Me.StreshImage.Size = New System.Drawing.Size(166, 17)
        Me.StreshImage.TabIndex = 13
        Me.StreshImage.Text = "Stretch video output if scaling"
        Me.StreshImage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.StreshImage.UseVisualStyleBackColor = True
        '
        'VideoOptions
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(472, 257)
        Me.Controls.Add(Me.StreshImage)
        Me.Controls.Add(Me.SizeHeight)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.SizeWidth)
        Me.Controls.Add(Me.CustomSize)
        Me.Controls.Add(Me.RegularSize)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.NumericUpDown1)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ComboBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.Name = "VideoOptions"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "Video Options"
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SizeWidth, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SizeHeight, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents RegularSize As System.Windows.Forms.RadioButton
    Friend WithEvents CustomSize As System.Windows.Forms.RadioButton
    Friend WithEvents SizeWidth As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents SizeHeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents StreshImage As System.Windows.Forms.CheckBox
End Class
