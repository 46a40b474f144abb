<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SaveVertexFormatOptions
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
        Me.VertexFormatsToSave = New System.Windows.Forms.ListBox()
        Me.VertexFormatsList = New System.Windows.Forms.ListBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.DeclarationUsage = New System.Windows.Forms.ComboBox()
        Me.StreamIndex = New System.Windows.Forms.ComboBox()
        Me.DeclarationMethodCombo = New System.Windows.Forms.ComboBox()
        Me.UsageIndex = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'VertexFormatsToSave
        '
        Me.VertexFormatsToSave.FormattingEnabled = True
        Me.VertexFormatsToSave.Location = New System.Drawing.Point(378, 86)
        Me.VertexFormatsToSave.Name = "VertexFormatsToSave"
        Me.VertexFormatsToSave.Size = New System.Drawing.Size(315, 303)
        Me.VertexFormatsToSave.TabIndex = 0
        '
        'VertexFormatsList
        '
        Me.VertexFormatsList.FormattingEnabled = True
        Me.VertexFormatsList.Location = New System.Drawing.Point(12, 86)
        Me.VertexFormatsList.Name = "VertexFormatsList"
        Me.VertexFormatsList.Size = New System.Drawing.Size(311, 303)
        Me.VertexFormatsList.TabIndex = 1
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(325, 207)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(47, 28)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = ">>"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(325, 241)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(47, 28)
        Me.Button2.TabIndex = 3
        Me.Button2.Text = "<<"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(385, 638)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(92, 31)
        Me.Button3.TabIndex = 4
        Me.Button3.Text = "Validate Format"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(632, 638)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(57, 31)
        Me.Button4.TabIndex = 5
        Me.Button4.Text = "Save"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'DeclarationUsage
        '
        Me.DeclarationUsage.FormattingEnabled = True
        Me.DeclarationUsage.Location = New System.Drawing.Point(207, 439)
        Me.DeclarationUsage.Name = "DeclarationUsage"
        Me.DeclarationUsage.Size = New System.Drawing.Size(116, 21)
        Me.DeclarationUsage.TabIndex = 6
        '
        'StreamIndex
        '
        Me.StreamIndex.FormattingEnabled = True
        Me.StreamIndex.Location = New System.Drawing.Point(251, 506)
        Me.StreamIndex.Name = "StreamIndex"
        Me.StreamIndex.Size = New System.Drawing.Size(178, 21)
        Me.StreamIndex.TabIndex = 7
        '
        'DeclarationMethodCombo
        '
        Me.DeclarationMethodCombo.FormattingEnabled = True
        Me.DeclarationMethodCombo.Location = New System.Drawing.Point(12, 439)
        Me.DeclarationMethodCombo.Name = "DeclarationMethodCombo"
        Me.DeclarationMethodCombo.Size = New System.Drawing.Size(115, 21)
        Me.DeclarationMethodCombo.TabIndex = 8
        '
        'UsageIndex
        '
        Me.UsageIndex.FormattingEnabled = True
        Me.UsageIndex.Location = New System.Drawing.Point(404, 439)
        Me.UsageIndex.Name = "UsageIndex"
        Me.UsageIndex.Size = New System.Drawing.Size(178, 21)
        Me.UsageIndex.TabIndex = 9
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(133, 439)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(48, 21)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Label1"
        '
        'SaveVertexFormatOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(729, 681)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.UsageIndex)
        Me.Controls.Add(Me.DeclarationMethodCombo)
        Me.Controls.Add(Me.StreamIndex)
        Me.Controls.Add(Me.DeclarationUsage)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.VertexFormatsList)
        Me.Controls.Add(Me.VertexFormatsToSave)
        Me.Name = "SaveVertexFormatOptions"
        Me.Text = "Export Options"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents VertexFormatsToSave As System.Windows.Forms.ListBox
    Friend WithEvents VertexFormatsList As System.Windows.Forms.ListBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents DeclarationUsage As System.Windows.Forms.ComboBox
    Friend WithEvents StreamIndex As System.Windows.Forms.ComboBox
    Friend WithEvents DeclarationMethodCombo As System.Windows.Forms.ComboBox
    Friend WithEvents UsageIndex As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
