<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SculptTool
    Inherits NimbusModeler.NimbusBaseControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nella finestra dell'editor di codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PullOption = New System.Windows.Forms.RadioButton
        Me.OperationLabel = New System.Windows.Forms.Label
        Me.PushOption = New System.Windows.Forms.RadioButton
        Me.SmoothOption = New System.Windows.Forms.RadioButton
        Me.Operation = New System.Windows.Forms.Panel
        Me.SetValue = New System.Windows.Forms.RadioButton
        Me.Direction = New System.Windows.Forms.Panel
        Me.z = New System.Windows.Forms.RadioButton
        Me.y = New System.Windows.Forms.RadioButton
        Me.x = New System.Windows.Forms.RadioButton
        Me.CameraForward = New System.Windows.Forms.RadioButton
        Me.Normal = New System.Windows.Forms.RadioButton
        Me.DirectionLabel = New System.Windows.Forms.Label
        Me.Displacement = New System.Windows.Forms.NumericUpDown
        Me.DisplacementLabel = New System.Windows.Forms.Label
        Me.Tolerance = New System.Windows.Forms.NumericUpDown
        Me.ToleranceLabel = New System.Windows.Forms.Label
        Me.ToolSizeLabel = New System.Windows.Forms.Label
        Me.ToolSize = New System.Windows.Forms.NumericUpDown
        Me.BackVertices = New System.Windows.Forms.CheckBox
        Me.Operation.SuspendLayout()
        Me.Direction.SuspendLayout()
        CType(Me.Displacement, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Tolerance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ToolSize, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PullOption
        '
        Me.PullOption.AutoSize = True
        Me.PullOption.Checked = True
        Me.PullOption.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.PullOption.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PullOption.Location = New System.Drawing.Point(6, 28)
        Me.PullOption.Name = "PullOption"
        Me.PullOption.Size = New System.Drawing.Size(41, 17)
        Me.PullOption.TabIndex = 0
        Me.PullOption.TabStop = True
        Me.PullOption.Text = "Pull"
        Me.PullOption.UseVisualStyleBackColor = True
        '
        'OperationLabel
        '
        Me.OperationLabel.AutoSize = True
        Me.OperationLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OperationLabel.Location = New System.Drawing.Point(3, 3)
        Me.OperationLabel.Name = "OperationLabel"
        Me.OperationLabel.Size = New System.Drawing.Size(53, 13)
        Me.OperationLabel.TabIndex = 2
        Me.OperationLabel.Text = "Operation"
        '
        'PushOption
        '
        Me.PushOption.AutoSize = True
        Me.PushOption.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.PushOption.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PushOption.Location = New System.Drawing.Point(49, 28)
        Me.PushOption.Name = "PushOption"
        Me.PushOption.Size = New System.Drawing.Size(48, 17)
        Me.PushOption.TabIndex = 1
        Me.PushOption.Text = "Push"
        Me.PushOption.UseVisualStyleBackColor = True
        '
        'SmoothOption
        '
        Me.SmoothOption.AutoSize = True
        Me.SmoothOption.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.SmoothOption.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SmoothOption.Location = New System.Drawing.Point(101, 28)
        Me.SmoothOption.Name = "SmoothOption"
        Me.SmoothOption.Size = New System.Drawing.Size(64, 17)
        Me.SmoothOption.TabIndex = 2
        Me.SmoothOption.Text = "Average"
        Me.SmoothOption.UseVisualStyleBackColor = True
        '
        'Operation
        '
        Me.Operation.Controls.Add(Me.SetValue)
        Me.Operation.Controls.Add(Me.OperationLabel)
        Me.Operation.Controls.Add(Me.SmoothOption)
        Me.Operation.Controls.Add(Me.PullOption)
        Me.Operation.Controls.Add(Me.PushOption)
        Me.Operation.Location = New System.Drawing.Point(0, 27)
        Me.Operation.Name = "Operation"
        Me.Operation.Size = New System.Drawing.Size(177, 77)
        Me.Operation.TabIndex = 0
        '
        'SetValue
        '
        Me.SetValue.AutoSize = True
        Me.SetValue.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.SetValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SetValue.Location = New System.Drawing.Point(7, 51)
        Me.SetValue.Name = "SetValue"
        Me.SetValue.Size = New System.Drawing.Size(40, 17)
        Me.SetValue.TabIndex = 3
        Me.SetValue.Text = "Set"
        Me.SetValue.UseVisualStyleBackColor = True
        '
        'Direction
        '
        Me.Direction.Controls.Add(Me.z)
        Me.Direction.Controls.Add(Me.y)
        Me.Direction.Controls.Add(Me.x)
        Me.Direction.Controls.Add(Me.CameraForward)
        Me.Direction.Controls.Add(Me.Normal)
        Me.Direction.Controls.Add(Me.DirectionLabel)
        Me.Direction.Location = New System.Drawing.Point(0, 104)
        Me.Direction.Name = "Direction"
        Me.Direction.Size = New System.Drawing.Size(177, 75)
        Me.Direction.TabIndex = 1
        '
        'z
        '
        Me.z.AutoSize = True
        Me.z.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.z.Location = New System.Drawing.Point(82, 51)
        Me.z.Name = "z"
        Me.z.Size = New System.Drawing.Size(31, 17)
        Me.z.TabIndex = 4
        Me.z.Text = "Z"
        Me.z.UseVisualStyleBackColor = True
        '
        'y
        '
        Me.y.AutoSize = True
        Me.y.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.y.Location = New System.Drawing.Point(44, 51)
        Me.y.Name = "y"
        Me.y.Size = New System.Drawing.Size(31, 17)
        Me.y.TabIndex = 3
        Me.y.Text = "Y"
        Me.y.UseVisualStyleBackColor = True
        '
        'x
        '
        Me.x.AutoSize = True
        Me.x.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.x.Location = New System.Drawing.Point(6, 51)
        Me.x.Name = "x"
        Me.x.Size = New System.Drawing.Size(31, 17)
        Me.x.TabIndex = 2
        Me.x.Text = "X"
        Me.x.UseVisualStyleBackColor = True
        '
        'CameraForward
        '
        Me.CameraForward.AutoSize = True
        Me.CameraForward.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.CameraForward.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CameraForward.Location = New System.Drawing.Point(68, 22)
        Me.CameraForward.Name = "CameraForward"
        Me.CameraForward.Size = New System.Drawing.Size(101, 17)
        Me.CameraForward.TabIndex = 1
        Me.CameraForward.Text = "Camera Forward"
        Me.CameraForward.UseVisualStyleBackColor = True
        '
        'Normal
        '
        Me.Normal.AutoSize = True
        Me.Normal.Checked = True
        Me.Normal.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Normal.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Normal.Location = New System.Drawing.Point(6, 23)
        Me.Normal.Name = "Normal"
        Me.Normal.Size = New System.Drawing.Size(56, 17)
        Me.Normal.TabIndex = 0
        Me.Normal.TabStop = True
        Me.Normal.Text = "Normal"
        Me.Normal.UseVisualStyleBackColor = True
        '
        'DirectionLabel
        '
        Me.DirectionLabel.AutoSize = True
        Me.DirectionLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DirectionLabel.Location = New System.Drawing.Point(3, 5)
        Me.DirectionLabel.Name = "DirectionLabel"
        Me.DirectionLabel.Size = New System.Drawing.Size(48, 13)
        Me.DirectionLabel.TabIndex = 0
        Me.DirectionLabel.Text = "Direction"
        '
        'Displacement
        '
        Me.Displacement.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Displacement.DecimalPlaces = 5
        Me.Displacement.Location = New System.Drawing.Point(102, 200)
        Me.Displacement.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.Displacement.Minimum = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.Displacement.Name = "Displacement"
        Me.Displacement.Size = New System.Drawing.Size(66, 16)
        Me.Displacement.TabIndex = 2
        Me.Displacement.Value = New Decimal(New Integer() {6, 0, 0, 65536})
        '
        'DisplacementLabel
        '
        Me.DisplacementLabel.AutoSize = True
        Me.DisplacementLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DisplacementLabel.Location = New System.Drawing.Point(4, 202)
        Me.DisplacementLabel.Name = "DisplacementLabel"
        Me.DisplacementLabel.Size = New System.Drawing.Size(93, 13)
        Me.DisplacementLabel.TabIndex = 8
        Me.DisplacementLabel.Text = "Max Displacement"
        '
        'Tolerance
        '
        Me.Tolerance.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Tolerance.DecimalPlaces = 5
        Me.Tolerance.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.Tolerance.Location = New System.Drawing.Point(102, 222)
        Me.Tolerance.Maximum = New Decimal(New Integer() {10, 0, 0, 65536})
        Me.Tolerance.Name = "Tolerance"
        Me.Tolerance.Size = New System.Drawing.Size(66, 16)
        Me.Tolerance.TabIndex = 3
        Me.Tolerance.Value = New Decimal(New Integer() {5, 0, 0, 131072})
        '
        'ToleranceLabel
        '
        Me.ToleranceLabel.AutoSize = True
        Me.ToleranceLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToleranceLabel.Location = New System.Drawing.Point(4, 224)
        Me.ToleranceLabel.Name = "ToleranceLabel"
        Me.ToleranceLabel.Size = New System.Drawing.Size(52, 13)
        Me.ToleranceLabel.TabIndex = 10
        Me.ToleranceLabel.Text = "Tolerance"
        '
        'ToolSizeLabel
        '
        Me.ToolSizeLabel.AutoSize = True
        Me.ToolSizeLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolSizeLabel.Location = New System.Drawing.Point(4, 246)
        Me.ToolSizeLabel.Name = "ToolSizeLabel"
        Me.ToolSizeLabel.Size = New System.Drawing.Size(49, 13)
        Me.ToolSizeLabel.TabIndex = 11
        Me.ToolSizeLabel.Text = "Tool Size"
        '
        'ToolSize
        '
        Me.ToolSize.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ToolSize.Location = New System.Drawing.Point(101, 244)
        Me.ToolSize.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.ToolSize.Minimum = New Decimal(New Integer() {1, 0, 0, 327680})
        Me.ToolSize.Name = "ToolSize"
        Me.ToolSize.Size = New System.Drawing.Size(67, 16)
        Me.ToolSize.TabIndex = 4
        Me.ToolSize.Value = New Decimal(New Integer() {30, 0, 0, 0})
        '
        'BackVertices
        '
        Me.BackVertices.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BackVertices.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.BackVertices.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BackVertices.Location = New System.Drawing.Point(6, 267)
        Me.BackVertices.Margin = New System.Windows.Forms.Padding(2)
        Me.BackVertices.Name = "BackVertices"
        Me.BackVertices.Size = New System.Drawing.Size(161, 19)
        Me.BackVertices.TabIndex = 5
        Me.BackVertices.Text = "Select Back Vertices"
        Me.BackVertices.UseVisualStyleBackColor = True
        '
        'SculptTool
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Caption = "Sculpt Tool"
        Me.Controls.Add(Me.BackVertices)
        Me.Controls.Add(Me.ToolSize)
        Me.Controls.Add(Me.ToolSizeLabel)
        Me.Controls.Add(Me.ToleranceLabel)
        Me.Controls.Add(Me.Tolerance)
        Me.Controls.Add(Me.DisplacementLabel)
        Me.Controls.Add(Me.Operation)
        Me.Controls.Add(Me.Displacement)
        Me.Controls.Add(Me.Direction)
        Me.Name = "SculptTool"
        Me.Size = New System.Drawing.Size(177, 295)
        Me.Operation.ResumeLayout(False)
        Me.Operation.PerformLayout()
        Me.Direction.ResumeLayout(False)
        Me.Direction.PerformLayout()
        CType(Me.Displacement, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Tolerance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ToolSize, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PullOption As System.Windows.Forms.RadioButton
    Friend WithEvents OperationLabel As System.Windows.Forms.Label
    Friend WithEvents PushOption As System.Windows.Forms.RadioButton
    Friend WithEvents SmoothOption As System.Windows.Forms.RadioButton
    Friend WithEvents Operation As System.Windows.Forms.Panel
    Friend WithEvents Direction As System.Windows.Forms.Panel
    Friend WithEvents z As System.Windows.Forms.RadioButton
    Friend WithEvents y As System.Windows.Forms.RadioButton
    Friend WithEvents x As System.Windows.Forms.RadioButton
    Friend WithEvents CameraForward As System.Windows.Forms.RadioButton
    Friend WithEvents Normal As System.Windows.Forms.RadioButton
    Friend WithEvents DirectionLabel As System.Windows.Forms.Label
    Friend WithEvents Displacement As System.Windows.Forms.NumericUpDown
    Friend WithEvents DisplacementLabel As System.Windows.Forms.Label
    Friend WithEvents Tolerance As System.Windows.Forms.NumericUpDown
    Friend WithEvents ToleranceLabel As System.Windows.Forms.Label
    Friend WithEvents ToolSizeLabel As System.Windows.Forms.Label
    Friend WithEvents ToolSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents BackVertices As System.Windows.Forms.CheckBox
    Friend WithEvents SetValue As System.Windows.Forms.RadioButton

End Class
