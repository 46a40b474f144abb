<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TrackMixer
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
        Me.ListBox1 = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.AnimationBlendPriority = New System.Windows.Forms.ListBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.AnimationTrackWeight = New System.Windows.Forms.NumericUpDown
        Me.Label2 = New System.Windows.Forms.Label
        Me.AnimationTrackSpeed = New System.Windows.Forms.NumericUpDown
        Me.AnimationTrackEnabled = New System.Windows.Forms.CheckBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.Panel1.SuspendLayout()
        CType(Me.AnimationTrackWeight, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.AnimationTrackSpeed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ListBox1
        '
        Me.ListBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ListBox1.FormattingEnabled = True
        Me.ListBox1.Location = New System.Drawing.Point(3, 34)
        Me.ListBox1.Name = "ListBox1"
        Me.ListBox1.Size = New System.Drawing.Size(205, 197)
        Me.ListBox1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(5, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(104, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Available Animations"
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Button2)
        Me.Panel1.Controls.Add(Me.Button1)
        Me.Panel1.Controls.Add(Me.Label4)
        Me.Panel1.Controls.Add(Me.AnimationBlendPriority)
        Me.Panel1.Controls.Add(Me.Label3)
        Me.Panel1.Controls.Add(Me.AnimationTrackWeight)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.AnimationTrackSpeed)
        Me.Panel1.Controls.Add(Me.AnimationTrackEnabled)
        Me.Panel1.Location = New System.Drawing.Point(214, 34)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(295, 196)
        Me.Panel1.TabIndex = 2
        '
        'Button2
        '
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button2.Location = New System.Drawing.Point(225, 165)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(63, 25)
        Me.Button2.TabIndex = 9
        Me.Button2.Text = "Cancel"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button1.Location = New System.Drawing.Point(156, 165)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(63, 25)
        Me.Button1.TabIndex = 8
        Me.Button1.Text = "Apply"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(19, 91)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(84, 26)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Priority"
        '
        'AnimationBlendPriority
        '
        Me.AnimationBlendPriority.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AnimationBlendPriority.FormattingEnabled = True
        Me.AnimationBlendPriority.Items.AddRange(New Object() {"Low", "High"})
        Me.AnimationBlendPriority.Location = New System.Drawing.Point(144, 90)
        Me.AnimationBlendPriority.Name = "AnimationBlendPriority"
        Me.AnimationBlendPriority.Size = New System.Drawing.Size(144, 41)
        Me.AnimationBlendPriority.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(19, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(119, 20)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Track Weight"
        '
        'AnimationTrackWeight
        '
        Me.AnimationTrackWeight.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AnimationTrackWeight.DecimalPlaces = 5
        Me.AnimationTrackWeight.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.AnimationTrackWeight.Location = New System.Drawing.Point(144, 66)
        Me.AnimationTrackWeight.Maximum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.AnimationTrackWeight.Name = "AnimationTrackWeight"
        Me.AnimationTrackWeight.Size = New System.Drawing.Size(144, 20)
        Me.AnimationTrackWeight.TabIndex = 3
        Me.AnimationTrackWeight.Value = New Decimal(New Integer() {10, 0, 0, 65536})
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(19, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(119, 20)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Track Speed"
        '
        'AnimationTrackSpeed
        '
        Me.AnimationTrackSpeed.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AnimationTrackSpeed.DecimalPlaces = 5
        Me.AnimationTrackSpeed.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.AnimationTrackSpeed.Location = New System.Drawing.Point(144, 40)
        Me.AnimationTrackSpeed.Name = "AnimationTrackSpeed"
        Me.AnimationTrackSpeed.Size = New System.Drawing.Size(144, 20)
        Me.AnimationTrackSpeed.TabIndex = 1
        Me.AnimationTrackSpeed.Value = New Decimal(New Integer() {10, 0, 0, 65536})
        '
        'AnimationTrackEnabled
        '
        Me.AnimationTrackEnabled.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.AnimationTrackEnabled.Location = New System.Drawing.Point(19, 14)
        Me.AnimationTrackEnabled.Name = "AnimationTrackEnabled"
        Me.AnimationTrackEnabled.Size = New System.Drawing.Size(269, 21)
        Me.AnimationTrackEnabled.TabIndex = 0
        Me.AnimationTrackEnabled.Text = "Enabled"
        Me.AnimationTrackEnabled.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(215, 18)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(107, 13)
        Me.Label6.TabIndex = 3
        Me.Label6.Text = "Track Mixing Options"
        '
        'TrackMixer
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(514, 237)
        Me.ControlBox = False
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ListBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = "TrackMixer"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "TrackMixer"
        Me.Panel1.ResumeLayout(False)
        CType(Me.AnimationTrackWeight, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.AnimationTrackSpeed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents AnimationTrackEnabled As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents AnimationTrackWeight As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents AnimationTrackSpeed As System.Windows.Forms.NumericUpDown
    Friend WithEvents AnimationBlendPriority As System.Windows.Forms.ListBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
End Class
