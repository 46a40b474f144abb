<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ColorControl
    Inherits NimbusModeler.NimbusBaseControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer. 
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ColorControl))
        Me.ColorPickerPanel = New System.Windows.Forms.Panel
        Me.BrightnessPanel = New System.Windows.Forms.Panel
        Me.SelectedColorPanel = New System.Windows.Forms.Panel
        Me.DelImage = New System.Windows.Forms.Button
        Me.HueBar = New System.Windows.Forms.HScrollBar
        Me.SaturationBar = New System.Windows.Forms.HScrollBar
        Me.BrightnessBar = New System.Windows.Forms.HScrollBar
        Me.RBar = New System.Windows.Forms.HScrollBar
        Me.BBar = New System.Windows.Forms.HScrollBar
        Me.GBar = New System.Windows.Forms.HScrollBar
        Me.ABar = New System.Windows.Forms.HScrollBar
        Me.HueLabel = New System.Windows.Forms.Label
        Me.SaturationLabel = New System.Windows.Forms.Label
        Me.BrightnessLabel = New System.Windows.Forms.Label
        Me.RLabel = New System.Windows.Forms.Label
        Me.GLabel = New System.Windows.Forms.Label
        Me.BLabel = New System.Windows.Forms.Label
        Me.ALabel = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'ColorPickerPanel
        '
        Me.ColorPickerPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ColorPickerPanel.Location = New System.Drawing.Point(11, 142)
        Me.ColorPickerPanel.Name = "ColorPickerPanel"
        Me.ColorPickerPanel.Size = New System.Drawing.Size(100, 100)
        Me.ColorPickerPanel.TabIndex = 0
        '
        'BrightnessPanel
        '
        Me.BrightnessPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BrightnessPanel.Location = New System.Drawing.Point(122, 142)
        Me.BrightnessPanel.Name = "BrightnessPanel"
        Me.BrightnessPanel.Size = New System.Drawing.Size(12, 100)
        Me.BrightnessPanel.TabIndex = 1
        '
        'SelectedColorPanel
        '
        Me.SelectedColorPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SelectedColorPanel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SelectedColorPanel.Location = New System.Drawing.Point(67, 17)
        Me.SelectedColorPanel.Name = "SelectedColorPanel"
        Me.SelectedColorPanel.Size = New System.Drawing.Size(48, 39)
        Me.SelectedColorPanel.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.SelectedColorPanel, "Resulting Color")
        '
        'DelImage
        '
        Me.DelImage.BackColor = System.Drawing.Color.Transparent
        Me.DelImage.BackgroundImage = CType(resources.GetObject("DelImage.BackgroundImage"), System.Drawing.Image)
        Me.DelImage.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DelImage.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.DelImage.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.DelImage.Location = New System.Drawing.Point(116, 17)
        Me.DelImage.Margin = New System.Windows.Forms.Padding(2)
        Me.DelImage.Name = "DelImage"
        Me.DelImage.Size = New System.Drawing.Size(15, 15)
        Me.DelImage.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.DelImage, "Replaces the current collor with a Transparent black color")
        Me.DelImage.UseVisualStyleBackColor = False
        '
        'HueBar
        '
        Me.HueBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HueBar.CausesValidation = False
        Me.HueBar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.HueBar.LargeChange = 1
        Me.HueBar.Location = New System.Drawing.Point(36, 271)
        Me.HueBar.Maximum = 255
        Me.HueBar.Name = "HueBar"
        Me.HueBar.Size = New System.Drawing.Size(97, 12)
        Me.HueBar.TabIndex = 3
        '
        'SaturationBar
        '
        Me.SaturationBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SaturationBar.CausesValidation = False
        Me.SaturationBar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.SaturationBar.LargeChange = 1
        Me.SaturationBar.Location = New System.Drawing.Point(36, 285)
        Me.SaturationBar.Maximum = 255
        Me.SaturationBar.Name = "SaturationBar"
        Me.SaturationBar.Size = New System.Drawing.Size(97, 12)
        Me.SaturationBar.TabIndex = 4
        '
        'BrightnessBar
        '
        Me.BrightnessBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BrightnessBar.CausesValidation = False
        Me.BrightnessBar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BrightnessBar.LargeChange = 1
        Me.BrightnessBar.Location = New System.Drawing.Point(36, 299)
        Me.BrightnessBar.Maximum = 255
        Me.BrightnessBar.Name = "BrightnessBar"
        Me.BrightnessBar.Size = New System.Drawing.Size(97, 12)
        Me.BrightnessBar.TabIndex = 5
        '
        'RBar
        '
        Me.RBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RBar.CausesValidation = False
        Me.RBar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.RBar.LargeChange = 1
        Me.RBar.Location = New System.Drawing.Point(36, 74)
        Me.RBar.Maximum = 255
        Me.RBar.Name = "RBar"
        Me.RBar.Size = New System.Drawing.Size(97, 12)
        Me.RBar.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.RBar, "Red")
        '
        'BBar
        '
        Me.BBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BBar.CausesValidation = False
        Me.BBar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BBar.LargeChange = 1
        Me.BBar.Location = New System.Drawing.Point(36, 102)
        Me.BBar.Maximum = 255
        Me.BBar.Name = "BBar"
        Me.BBar.Size = New System.Drawing.Size(97, 12)
        Me.BBar.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.BBar, "Blue")
        '
        'GBar
        '
        Me.GBar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GBar.CausesValidation = False
        Me.GBar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.GBar.LargeChange = 1
        Me.GBar.Location = New System.Drawing.Point(36, 88)
        Me.GBar.Maximum = 255
        Me.GBar.Name = "GBar"
        Me.GBar.Size = New System.Drawing.Size(97, 12)
        Me.GBar.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.GBar, "Green")
        '
        'ABar
        '
        Me.ABar.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ABar.CausesValidation = False
        Me.ABar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ABar.LargeChange = 1
        Me.ABar.Location = New System.Drawing.Point(36, 60)
        Me.ABar.Maximum = 255
        Me.ABar.Name = "ABar"
        Me.ABar.Size = New System.Drawing.Size(97, 12)
        Me.ABar.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.ABar, "Alpha Transparency.")
        Me.ABar.Value = 255
        '
        'HueLabel
        '
        Me.HueLabel.AutoSize = True
        Me.HueLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!)
        Me.HueLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.HueLabel.Location = New System.Drawing.Point(3, 270)
        Me.HueLabel.Name = "HueLabel"
        Me.HueLabel.Size = New System.Drawing.Size(14, 13)
        Me.HueLabel.TabIndex = 10
        Me.HueLabel.Text = "H"
        '
        'SaturationLabel
        '
        Me.SaturationLabel.AutoSize = True
        Me.SaturationLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!)
        Me.SaturationLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.SaturationLabel.Location = New System.Drawing.Point(3, 284)
        Me.SaturationLabel.Name = "SaturationLabel"
        Me.SaturationLabel.Size = New System.Drawing.Size(14, 13)
        Me.SaturationLabel.TabIndex = 11
        Me.SaturationLabel.Text = "S"
        '
        'BrightnessLabel
        '
        Me.BrightnessLabel.AutoSize = True
        Me.BrightnessLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!)
        Me.BrightnessLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BrightnessLabel.Location = New System.Drawing.Point(3, 298)
        Me.BrightnessLabel.Name = "BrightnessLabel"
        Me.BrightnessLabel.Size = New System.Drawing.Size(14, 13)
        Me.BrightnessLabel.TabIndex = 12
        Me.BrightnessLabel.Text = "B"
        '
        'RLabel
        '
        Me.RLabel.AutoSize = True
        Me.RLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!)
        Me.RLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.RLabel.Location = New System.Drawing.Point(3, 74)
        Me.RLabel.Name = "RLabel"
        Me.RLabel.Size = New System.Drawing.Size(14, 13)
        Me.RLabel.TabIndex = 13
        Me.RLabel.Text = "R"
        Me.ToolTip1.SetToolTip(Me.RLabel, "Red")
        '
        'GLabel
        '
        Me.GLabel.AutoSize = True
        Me.GLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!)
        Me.GLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.GLabel.Location = New System.Drawing.Point(3, 89)
        Me.GLabel.Name = "GLabel"
        Me.GLabel.Size = New System.Drawing.Size(15, 13)
        Me.GLabel.TabIndex = 14
        Me.GLabel.Text = "G"
        Me.ToolTip1.SetToolTip(Me.GLabel, "Green")
        '
        'BLabel
        '
        Me.BLabel.AutoSize = True
        Me.BLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!)
        Me.BLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BLabel.Location = New System.Drawing.Point(3, 103)
        Me.BLabel.Name = "BLabel"
        Me.BLabel.Size = New System.Drawing.Size(14, 13)
        Me.BLabel.TabIndex = 15
        Me.BLabel.Text = "B"
        Me.ToolTip1.SetToolTip(Me.BLabel, "Blue")
        '
        'ALabel
        '
        Me.ALabel.AutoSize = True
        Me.ALabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!)
        Me.ALabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ALabel.Location = New System.Drawing.Point(3, 60)
        Me.ALabel.Name = "ALabel"
        Me.ALabel.Size = New System.Drawing.Size(14, 13)
        Me.ALabel.TabIndex = 16
        Me.ALabel.Text = "A"
        Me.ToolTip1.SetToolTip(Me.ALabel, "Alpha Transparency")
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!)
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(8, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(31, 13)
        Me.Label1.TabIndex = 17
        Me.Label1.Text = "Color"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "edit_add.png")
        Me.ImageList1.Images.SetKeyName(1, "edit_remove.png")
        '
        'Button2
        '
        Me.Button2.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.Button2.FlatAppearance.BorderSize = 0
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.ImageIndex = 0
        Me.Button2.ImageList = Me.ImageList1
        Me.Button2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Button2.Location = New System.Drawing.Point(3, 245)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(21, 17)
        Me.Button2.TabIndex = 19
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
        Me.Button1.FlatAppearance.BorderSize = 0
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.ImageIndex = 0
        Me.Button1.ImageList = Me.ImageList1
        Me.Button1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Button1.Location = New System.Drawing.Point(3, 119)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(21, 17)
        Me.Button1.TabIndex = 18
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ToolTip1
        '
        Me.ToolTip1.BackColor = System.Drawing.SystemColors.ActiveCaption
        '
        'ColorControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Caption = "Color Selector"
        Me.Controls.Add(Me.DelImage)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.ColorPickerPanel)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.BrightnessPanel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ABar)
        Me.Controls.Add(Me.GBar)
        Me.Controls.Add(Me.ALabel)
        Me.Controls.Add(Me.HueLabel)
        Me.Controls.Add(Me.SelectedColorPanel)
        Me.Controls.Add(Me.BBar)
        Me.Controls.Add(Me.BLabel)
        Me.Controls.Add(Me.SaturationLabel)
        Me.Controls.Add(Me.HueBar)
        Me.Controls.Add(Me.RBar)
        Me.Controls.Add(Me.GLabel)
        Me.Controls.Add(Me.BrightnessLabel)
        Me.Controls.Add(Me.SaturationBar)
        Me.Controls.Add(Me.BrightnessBar)
        Me.Controls.Add(Me.RLabel)
        Me.Name = "ColorControl"
        Me.Size = New System.Drawing.Size(145, 317)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ColorPickerPanel As System.Windows.Forms.Panel
    Friend WithEvents BrightnessPanel As System.Windows.Forms.Panel
    Friend WithEvents SelectedColorPanel As System.Windows.Forms.Panel
    Friend WithEvents HueBar As System.Windows.Forms.HScrollBar
    Friend WithEvents SaturationBar As System.Windows.Forms.HScrollBar
    Friend WithEvents BrightnessBar As System.Windows.Forms.HScrollBar
    Friend WithEvents RBar As System.Windows.Forms.HScrollBar
    Friend WithEvents BBar As System.Windows.Forms.HScrollBar
    Friend WithEvents GBar As System.Windows.Forms.HScrollBar
    Friend WithEvents ABar As System.Windows.Forms.HScrollBar
    Friend WithEvents HueLabel As System.Windows.Forms.Label
    Friend WithEvents SaturationLabel As System.Windows.Forms.Label
    Friend WithEvents BrightnessLabel As System.Windows.Forms.Label
    Friend WithEvents RLabel As System.Windows.Forms.Label
    Friend WithEvents GLabel As System.Windows.Forms.Label
    Friend WithEvents BLabel As System.Windows.Forms.Label
    Friend WithEvents ALabel As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents DelImage As System.Windows.Forms.Button
End Class
