<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EditVertexWeightsOptions
    Inherits NimbusBaseControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.addvalue = New System.Windows.Forms.RadioButton
        Me.substract = New System.Windows.Forms.RadioButton
        Me.setvalue = New System.Windows.Forms.RadioButton
        Me.smooth = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.NumericUpDown2 = New System.Windows.Forms.NumericUpDown
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown
        Me.Panel1.SuspendLayout()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'addvalue
        '
        Me.addvalue.AutoSize = True
        Me.addvalue.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.addvalue.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.addvalue.Location = New System.Drawing.Point(70, 26)
        Me.addvalue.Name = "addvalue"
        Me.addvalue.Size = New System.Drawing.Size(43, 17)
        Me.addvalue.TabIndex = 3
        Me.addvalue.Text = "Add"
        Me.addvalue.UseVisualStyleBackColor = True
        '
        'substract
        '
        Me.substract.AutoSize = True
        Me.substract.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.substract.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.substract.Location = New System.Drawing.Point(70, 3)
        Me.substract.Name = "substract"
        Me.substract.Size = New System.Drawing.Size(68, 17)
        Me.substract.TabIndex = 1
        Me.substract.Text = "Substract"
        Me.substract.UseVisualStyleBackColor = True
        '
        'setvalue
        '
        Me.setvalue.AutoSize = True
        Me.setvalue.Checked = True
        Me.setvalue.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.setvalue.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.setvalue.Location = New System.Drawing.Point(3, 26)
        Me.setvalue.Name = "setvalue"
        Me.setvalue.Size = New System.Drawing.Size(40, 17)
        Me.setvalue.TabIndex = 2
        Me.setvalue.TabStop = True
        Me.setvalue.Text = "Set"
        Me.setvalue.UseVisualStyleBackColor = True
        '
        'smooth
        '
        Me.smooth.AutoSize = True
        Me.smooth.Enabled = False
        Me.smooth.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.smooth.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.smooth.Location = New System.Drawing.Point(3, 3)
        Me.smooth.Name = "smooth"
        Me.smooth.Size = New System.Drawing.Size(60, 17)
        Me.smooth.TabIndex = 0
        Me.smooth.Text = "Smooth"
        Me.smooth.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(18, 95)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "Value"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.RadioButton1)
        Me.Panel1.Controls.Add(Me.smooth)
        Me.Panel1.Controls.Add(Me.setvalue)
        Me.Panel1.Controls.Add(Me.addvalue)
        Me.Panel1.Controls.Add(Me.substract)
        Me.Panel1.Location = New System.Drawing.Point(20, 20)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(2)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(148, 68)
        Me.Panel1.TabIndex = 7
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.RadioButton1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton1.Location = New System.Drawing.Point(3, 48)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(71, 17)
        Me.RadioButton1.TabIndex = 4
        Me.RadioButton1.Text = "Re-Assign"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(18, 117)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Selector Size"
        '
        'NumericUpDown2
        '
        Me.NumericUpDown2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.NumericUpDown2.DecimalPlaces = 2
        Me.NumericUpDown2.Location = New System.Drawing.Point(92, 115)
        Me.NumericUpDown2.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.NumericUpDown2.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown2.Name = "NumericUpDown2"
        Me.NumericUpDown2.Size = New System.Drawing.Size(51, 16)
        Me.NumericUpDown2.TabIndex = 5
        Me.NumericUpDown2.Value = New Decimal(New Integer() {50, 0, 0, 0})
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.NumericUpDown1.DecimalPlaces = 4
        Me.NumericUpDown1.Increment = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.NumericUpDown1.Location = New System.Drawing.Point(92, 93)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {10, 0, 0, 65536})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(51, 16)
        Me.NumericUpDown1.TabIndex = 4
        '
        'EditVertexWeightsOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Caption = "Edit Vertex Weight Options"
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.NumericUpDown2)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NumericUpDown1)
        Me.Name = "EditVertexWeightsOptions"
        Me.Size = New System.Drawing.Size(190, 141)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.NumericUpDown2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents addvalue As System.Windows.Forms.RadioButton
    Friend WithEvents substract As System.Windows.Forms.RadioButton
    Friend WithEvents setvalue As System.Windows.Forms.RadioButton
    Friend WithEvents smooth As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown2 As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton

End Class
