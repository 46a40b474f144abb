Imports Nimbus.Nimbus2D
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UVEditor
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UVEditor))
        Me.ComboBox1 = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Selector = New System.Windows.Forms.RadioButton
        Me.scale1 = New System.Windows.Forms.RadioButton
        Me.RenderTarget = New System.Windows.Forms.Panel
        Me.Translate = New System.Windows.Forms.RadioButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.DataGrid1 = New System.Windows.Forms.DataGridView
        Me.Button4 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.CheckBox2 = New System.Windows.Forms.CheckBox
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.ROTATE = New System.Windows.Forms.RadioButton
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.VertexID = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.VU = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.VV = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.Panel1.SuspendLayout()
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(11, 199)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(183, 21)
        Me.ComboBox1.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 182)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(86, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Select a Material"
        '
        'Selector
        '
        Me.Selector.Appearance = System.Windows.Forms.Appearance.Button
        Me.Selector.BackgroundImage = CType(resources.GetObject("Selector.BackgroundImage"), System.Drawing.Image)
        Me.Selector.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Selector.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Selector.Location = New System.Drawing.Point(19, 12)
        Me.Selector.Name = "Selector"
        Me.Selector.Size = New System.Drawing.Size(40, 41)
        Me.Selector.TabIndex = 0
        Me.Selector.TabStop = True
        Me.Selector.UseVisualStyleBackColor = True
        '
        'scale1
        '
        Me.scale1.Appearance = System.Windows.Forms.Appearance.Button
        Me.scale1.BackgroundImage = CType(resources.GetObject("scale1.BackgroundImage"), System.Drawing.Image)
        Me.scale1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.scale1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.scale1.Location = New System.Drawing.Point(142, 12)
        Me.scale1.Name = "scale1"
        Me.scale1.Size = New System.Drawing.Size(40, 41)
        Me.scale1.TabIndex = 1
        Me.scale1.TabStop = True
        Me.scale1.UseVisualStyleBackColor = True
        '
        'RenderTarget
        '
        Me.RenderTarget.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RenderTarget.Location = New System.Drawing.Point(-1, 0)
        Me.RenderTarget.Name = "RenderTarget"
        Me.RenderTarget.Size = New System.Drawing.Size(770, 644)
        Me.RenderTarget.TabIndex = 4
        '
        'Translate
        '
        Me.Translate.Appearance = System.Windows.Forms.Appearance.Button
        Me.Translate.BackgroundImage = CType(resources.GetObject("Translate.BackgroundImage"), System.Drawing.Image)
        Me.Translate.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Translate.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Translate.Location = New System.Drawing.Point(60, 12)
        Me.Translate.Name = "Translate"
        Me.Translate.Size = New System.Drawing.Size(40, 41)
        Me.Translate.TabIndex = 5
        Me.Translate.TabStop = True
        Me.Translate.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.DataGrid1)
        Me.Panel1.Controls.Add(Me.Button4)
        Me.Panel1.Controls.Add(Me.Button3)
        Me.Panel1.Controls.Add(Me.CheckBox2)
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.ROTATE)
        Me.Panel1.Controls.Add(Me.CheckBox1)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.scale1)
        Me.Panel1.Controls.Add(Me.Translate)
        Me.Panel1.Controls.Add(Me.ComboBox1)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Selector)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(764, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(199, 644)
        Me.Panel1.TabIndex = 6
        '
        'DataGrid1
        '
        Me.DataGrid1.AllowUserToAddRows = False
        Me.DataGrid1.AllowUserToDeleteRows = False
        Me.DataGrid1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGrid1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.VertexID, Me.VU, Me.VV})
        Me.DataGrid1.Location = New System.Drawing.Point(7, 329)
        Me.DataGrid1.MultiSelect = False
        Me.DataGrid1.Name = "DataGrid1"
        Me.DataGrid1.ShowCellErrors = False
        Me.DataGrid1.ShowEditingIcon = False
        Me.DataGrid1.ShowRowErrors = False
        Me.DataGrid1.Size = New System.Drawing.Size(187, 243)
        Me.DataGrid1.TabIndex = 16
        '
        'Button4
        '
        Me.Button4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button4.Location = New System.Drawing.Point(11, 246)
        Me.Button4.Margin = New System.Windows.Forms.Padding(2)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(85, 19)
        Me.Button4.TabIndex = 14
        Me.Button4.Text = "Normalize"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.BackgroundImage = CType(resources.GetObject("Button3.BackgroundImage"), System.Drawing.Image)
        Me.Button3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button3.Location = New System.Drawing.Point(106, 59)
        Me.Button3.Margin = New System.Windows.Forms.Padding(2)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(42, 42)
        Me.Button3.TabIndex = 13
        Me.Button3.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CheckBox2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CheckBox2.Location = New System.Drawing.Point(7, 154)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(187, 19)
        Me.CheckBox2.TabIndex = 12
        Me.CheckBox2.Text = "Draw Faces"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.BackgroundImage = CType(resources.GetObject("Button2.BackgroundImage"), System.Drawing.Image)
        Me.Button2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button2.Location = New System.Drawing.Point(62, 59)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(42, 42)
        Me.Button2.TabIndex = 11
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.BackgroundImage = CType(resources.GetObject("Button1.BackgroundImage"), System.Drawing.Image)
        Me.Button1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button1.Location = New System.Drawing.Point(19, 59)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(42, 42)
        Me.Button1.TabIndex = 10
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ROTATE
        '
        Me.ROTATE.Appearance = System.Windows.Forms.Appearance.Button
        Me.ROTATE.BackgroundImage = CType(resources.GetObject("ROTATE.BackgroundImage"), System.Drawing.Image)
        Me.ROTATE.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ROTATE.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ROTATE.Location = New System.Drawing.Point(101, 12)
        Me.ROTATE.Name = "ROTATE"
        Me.ROTATE.Size = New System.Drawing.Size(40, 41)
        Me.ROTATE.TabIndex = 9
        Me.ROTATE.TabStop = True
        Me.ROTATE.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CheckBox1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CheckBox1.Location = New System.Drawing.Point(7, 127)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(187, 24)
        Me.CheckBox1.TabIndex = 8
        Me.CheckBox1.Text = "Show Selected Only"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(10, 276)
        Me.Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(180, 16)
        Me.Label2.TabIndex = 7
        '
        'VertexID
        '
        Me.VertexID.HeaderText = "ID"
        Me.VertexID.MaxInputLength = 2147483647
        Me.VertexID.Name = "VertexID"
        Me.VertexID.ReadOnly = True
        Me.VertexID.Width = 60
        '
        'VU
        '
        Me.VU.HeaderText = "Tu"
        Me.VU.MaxInputLength = 2147483647
        Me.VU.Name = "VU"
        Me.VU.Width = 60
        '
        'VV
        '
        Me.VV.HeaderText = "Tv"
        Me.VV.MaxInputLength = 2147483647
        Me.VV.Name = "VV"
        '
        'UVEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(963, 644)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.RenderTarget)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Name = "UVEditor"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "UVEditor"
        Me.TopMost = True
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.DataGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents scale1 As System.Windows.Forms.RadioButton
    Friend WithEvents Selector As System.Windows.Forms.RadioButton
    Friend WithEvents RenderTarget As System.Windows.Forms.Panel
    Friend WithEvents Translate As System.Windows.Forms.RadioButton
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents ROTATE As System.Windows.Forms.RadioButton
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents DataGrid1 As System.Windows.Forms.DataGridView
    Friend WithEvents VertexID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VU As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VV As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
