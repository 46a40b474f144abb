<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TextureTool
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
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.Save = New System.Windows.Forms.ToolStripButton
        Me.Load2 = New System.Windows.Forms.ToolStripButton
        Me.UndoToolStrip = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ReplaceColor = New System.Windows.Forms.ToolStripButton
        Me.MakeTransparentToolStrip = New System.Windows.Forms.ToolStripButton
        Me.ResizeTextureToolStripButton = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.Noise = New System.Windows.Forms.ToolStripButton
        Me.Turbulence = New System.Windows.Forms.ToolStripButton
        Me.ColoredNoise = New System.Windows.Forms.ToolStripButton
        Me.ColoredTurbulence = New System.Windows.Forms.ToolStripButton
        Me.FillSolid = New System.Windows.Forms.ToolStripButton
        Me.Bump = New System.Windows.Forms.ToolStripButton
        Me.MakeNormal = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripComboBox1 = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripSplitButton1 = New System.Windows.Forms.ToolStripSplitButton
        Me.FrontToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BackToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RightToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.LeftToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TopToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.BottomToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.TextureBitmap = New System.Windows.Forms.PictureBox
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.ToolStrip1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.TextureBitmap, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton1, Me.Save, Me.Load2, Me.UndoToolStrip, Me.ToolStripSeparator1, Me.ReplaceColor, Me.MakeTransparentToolStrip, Me.ResizeTextureToolStripButton, Me.ToolStripSeparator2, Me.Noise, Me.Turbulence, Me.ColoredNoise, Me.ColoredTurbulence, Me.FillSolid, Me.Bump, Me.MakeNormal, Me.ToolStripSeparator3, Me.ToolStripSeparator4, Me.ToolStripComboBox1, Me.ToolStripSplitButton1})
        Me.ToolStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.ToolStrip1.Size = New System.Drawing.Size(918, 39)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = Global.NimbusModeler.My.Resources.Resources.OpenSmall
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(36, 36)
        Me.ToolStripButton1.Text = "ToolStripButton1"
        Me.ToolStripButton1.ToolTipText = "Open Image, Cube Texture or Volume Texture"
        '
        'Save
        '
        Me.Save.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Save.Image = Global.NimbusModeler.My.Resources.Resources.SaveSmall
        Me.Save.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Save.Name = "Save"
        Me.Save.Size = New System.Drawing.Size(36, 36)
        Me.Save.Text = "ToolStripButton6"
        Me.Save.ToolTipText = "Save image to file."
        '
        'Load2
        '
        Me.Load2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Load2.Image = Global.NimbusModeler.My.Resources.Resources.ImportSmall
        Me.Load2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Load2.Name = "Load2"
        Me.Load2.Size = New System.Drawing.Size(36, 36)
        Me.Load2.Text = "ToolStripButton2"
        Me.Load2.ToolTipText = "Import Texture to Cube Face"
        Me.Load2.Visible = False
        '
        'UndoToolStrip
        '
        Me.UndoToolStrip.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.UndoToolStrip.Enabled = False
        Me.UndoToolStrip.Image = Global.NimbusModeler.My.Resources.Resources.Undo
        Me.UndoToolStrip.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.UndoToolStrip.Name = "UndoToolStrip"
        Me.UndoToolStrip.Size = New System.Drawing.Size(36, 36)
        Me.UndoToolStrip.Text = "Undo"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 39)
        '
        'ReplaceColor
        '
        Me.ReplaceColor.CheckOnClick = True
        Me.ReplaceColor.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ReplaceColor.Image = Global.NimbusModeler.My.Resources.Resources.background_colorSmall
        Me.ReplaceColor.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ReplaceColor.Name = "ReplaceColor"
        Me.ReplaceColor.Size = New System.Drawing.Size(36, 36)
        Me.ReplaceColor.Text = "ToolStripButton2"
        '
        'MakeTransparentToolStrip
        '
        Me.MakeTransparentToolStrip.CheckOnClick = True
        Me.MakeTransparentToolStrip.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MakeTransparentToolStrip.Image = Global.NimbusModeler.My.Resources.Resources.TransparentPicker
        Me.MakeTransparentToolStrip.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MakeTransparentToolStrip.Name = "MakeTransparentToolStrip"
        Me.MakeTransparentToolStrip.Size = New System.Drawing.Size(36, 36)
        Me.MakeTransparentToolStrip.Text = "Make Color Transparent"
        '
        'ResizeTextureToolStripButton
        '
        Me.ResizeTextureToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ResizeTextureToolStripButton.Image = Global.NimbusModeler.My.Resources.Resources.ResizeSmall
        Me.ResizeTextureToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ResizeTextureToolStripButton.Name = "ResizeTextureToolStripButton"
        Me.ResizeTextureToolStripButton.Size = New System.Drawing.Size(36, 36)
        Me.ResizeTextureToolStripButton.Text = "Resize Texture"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 39)
        '
        'Noise
        '
        Me.Noise.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Noise.Image = Global.NimbusModeler.My.Resources.Resources.Noise
        Me.Noise.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Noise.Name = "Noise"
        Me.Noise.Size = New System.Drawing.Size(36, 36)
        Me.Noise.Text = "Generate Noise"
        '
        'Turbulence
        '
        Me.Turbulence.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Turbulence.Image = Global.NimbusModeler.My.Resources.Resources.Turbulense
        Me.Turbulence.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Turbulence.Name = "Turbulence"
        Me.Turbulence.Size = New System.Drawing.Size(36, 36)
        Me.Turbulence.Text = "Generate Turbulence"
        '
        'ColoredNoise
        '
        Me.ColoredNoise.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ColoredNoise.Image = Global.NimbusModeler.My.Resources.Resources.PIC1
        Me.ColoredNoise.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ColoredNoise.Name = "ColoredNoise"
        Me.ColoredNoise.Size = New System.Drawing.Size(36, 36)
        Me.ColoredNoise.Text = "ToolStripButton3"
        Me.ColoredNoise.ToolTipText = "Generate Colored Noise Interpolating between two colors."
        '
        'ColoredTurbulence
        '
        Me.ColoredTurbulence.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ColoredTurbulence.Image = Global.NimbusModeler.My.Resources.Resources.PIC2
        Me.ColoredTurbulence.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ColoredTurbulence.Name = "ColoredTurbulence"
        Me.ColoredTurbulence.Size = New System.Drawing.Size(36, 36)
        Me.ColoredTurbulence.Text = "ToolStripButton5"
        Me.ColoredTurbulence.ToolTipText = "Generate Colored Turbulence interpolating between two colors."
        '
        'FillSolid
        '
        Me.FillSolid.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.FillSolid.Image = Global.NimbusModeler.My.Resources.Resources.Solid
        Me.FillSolid.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FillSolid.Name = "FillSolid"
        Me.FillSolid.Size = New System.Drawing.Size(36, 36)
        Me.FillSolid.ToolTipText = "Fills the Texture with a Solid Color"
        '
        'Bump
        '
        Me.Bump.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.Bump.Image = Global.NimbusModeler.My.Resources.Resources.BUMP
        Me.Bump.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.Bump.Name = "Bump"
        Me.Bump.Size = New System.Drawing.Size(36, 36)
        Me.Bump.Text = "ToolStripButton6"
        Me.Bump.ToolTipText = "Computes a Normal Map Optimized for Bump Texture"
        '
        'MakeNormal
        '
        Me.MakeNormal.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.MakeNormal.Image = Global.NimbusModeler.My.Resources.Resources.Normal
        Me.MakeNormal.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.MakeNormal.Name = "MakeNormal"
        Me.MakeNormal.Size = New System.Drawing.Size(36, 36)
        Me.MakeNormal.ToolTipText = "Compute Normal Map"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 39)
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 39)
        '
        'ToolStripComboBox1
        '
        Me.ToolStripComboBox1.AutoSize = False
        Me.ToolStripComboBox1.Name = "ToolStripComboBox1"
        Me.ToolStripComboBox1.Size = New System.Drawing.Size(100, 23)
        Me.ToolStripComboBox1.ToolTipText = "Voume Selector"
        Me.ToolStripComboBox1.Visible = False
        '
        'ToolStripSplitButton1
        '
        Me.ToolStripSplitButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripSplitButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FrontToolStripMenuItem, Me.BackToolStripMenuItem, Me.RightToolStripMenuItem, Me.LeftToolStripMenuItem, Me.TopToolStripMenuItem, Me.BottomToolStripMenuItem})
        Me.ToolStripSplitButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripSplitButton1.Name = "ToolStripSplitButton1"
        Me.ToolStripSplitButton1.Size = New System.Drawing.Size(51, 36)
        Me.ToolStripSplitButton1.Text = "Front"
        Me.ToolStripSplitButton1.Visible = False
        '
        'FrontToolStripMenuItem
        '
        Me.FrontToolStripMenuItem.Checked = True
        Me.FrontToolStripMenuItem.CheckOnClick = True
        Me.FrontToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.FrontToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.FrontToolStripMenuItem.Name = "FrontToolStripMenuItem"
        Me.FrontToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.FrontToolStripMenuItem.Text = "Front"
        Me.FrontToolStripMenuItem.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.FrontToolStripMenuItem.ToolTipText = "Cube Map Front Face"
        '
        'BackToolStripMenuItem
        '
        Me.BackToolStripMenuItem.CheckOnClick = True
        Me.BackToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BackToolStripMenuItem.Name = "BackToolStripMenuItem"
        Me.BackToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.BackToolStripMenuItem.Text = "Back"
        Me.BackToolStripMenuItem.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.BackToolStripMenuItem.ToolTipText = "Cube Map Back Face"
        '
        'RightToolStripMenuItem
        '
        Me.RightToolStripMenuItem.CheckOnClick = True
        Me.RightToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.RightToolStripMenuItem.Name = "RightToolStripMenuItem"
        Me.RightToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.RightToolStripMenuItem.Text = "Right"
        Me.RightToolStripMenuItem.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.RightToolStripMenuItem.ToolTipText = "Cube Map Right Face"
        '
        'LeftToolStripMenuItem
        '
        Me.LeftToolStripMenuItem.CheckOnClick = True
        Me.LeftToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.LeftToolStripMenuItem.Name = "LeftToolStripMenuItem"
        Me.LeftToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.LeftToolStripMenuItem.Text = "Left"
        Me.LeftToolStripMenuItem.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.LeftToolStripMenuItem.ToolTipText = "Cube Map Left Face"
        '
        'TopToolStripMenuItem
        '
        Me.TopToolStripMenuItem.CheckOnClick = True
        Me.TopToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.TopToolStripMenuItem.Name = "TopToolStripMenuItem"
        Me.TopToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.TopToolStripMenuItem.Text = "Top"
        Me.TopToolStripMenuItem.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.TopToolStripMenuItem.ToolTipText = "Cube Map Top Face"
        '
        'BottomToolStripMenuItem
        '
        Me.BottomToolStripMenuItem.CheckOnClick = True
        Me.BottomToolStripMenuItem.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.BottomToolStripMenuItem.Name = "BottomToolStripMenuItem"
        Me.BottomToolStripMenuItem.Size = New System.Drawing.Size(114, 22)
        Me.BottomToolStripMenuItem.Text = "Bottom"
        Me.BottomToolStripMenuItem.TextImageRelation = System.Windows.Forms.TextImageRelation.Overlay
        Me.BottomToolStripMenuItem.ToolTipText = "Cube Map Bottom Face"
        '
        'Panel1
        '
        Me.Panel1.AutoScroll = True
        Me.Panel1.Controls.Add(Me.TextureBitmap)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 39)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(918, 843)
        Me.Panel1.TabIndex = 2
        '
        'TextureBitmap
        '
        Me.TextureBitmap.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.TextureBitmap.Location = New System.Drawing.Point(3, 3)
        Me.TextureBitmap.Margin = New System.Windows.Forms.Padding(0, 0, 3, 3)
        Me.TextureBitmap.Name = "TextureBitmap"
        Me.TextureBitmap.Size = New System.Drawing.Size(455, 420)
        Me.TextureBitmap.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.TextureBitmap.TabIndex = 3
        Me.TextureBitmap.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 882)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(918, 20)
        Me.Panel2.TabIndex = 3
        '
        'Label2
        '
        Me.Label2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label2.Location = New System.Drawing.Point(155, 3)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(30, 14)
        Me.Label2.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(0, 13)
        Me.Label1.TabIndex = 0
        '
        'TextureTool
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(918, 902)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "TextureTool"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Texture Tool"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        CType(Me.TextureBitmap, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents MakeTransparentToolStrip As System.Windows.Forms.ToolStripButton
    Friend WithEvents UndoToolStrip As System.Windows.Forms.ToolStripButton
    Friend WithEvents ResizeTextureToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Noise As System.Windows.Forms.ToolStripButton
    Friend WithEvents Turbulence As System.Windows.Forms.ToolStripButton
    Friend WithEvents Save As System.Windows.Forms.ToolStripButton
    Friend WithEvents ColoredNoise As System.Windows.Forms.ToolStripButton
    Friend WithEvents ColoredTurbulence As System.Windows.Forms.ToolStripButton
    Friend WithEvents FillSolid As System.Windows.Forms.ToolStripButton
    Friend WithEvents Bump As System.Windows.Forms.ToolStripButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TextureBitmap As System.Windows.Forms.PictureBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents MakeNormal As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripComboBox1 As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSplitButton1 As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents TopToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BottomToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FrontToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BackToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LeftToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RightToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Load2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ReplaceColor As System.Windows.Forms.ToolStripButton
End Class
