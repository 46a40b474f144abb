Partial Class MaterialEditor
    Inherits NimbusBaseControl

    'needed by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If Not Editingmat Is Nothing Then
            If Not Editingmat.Texture Is Nothing Then
                If Editingmat.Texture.Disposed = False Then
                    Editingmat.Texture.Dispose()
                End If
                Editingmat.Texture = Nothing
            End If

            If Not Editingmat.Effect Is Nothing Then
                If Editingmat.Effect.Disposed = False Then
                    Editingmat.Effect.Dispose()
                End If
            End If
        End If

        If Not Geometry Is Nothing Then
            If Geometry.Disposed = False Then
                Geometry.Dispose()
            End If
            Geometry = Nothing
        End If

        If Not Geometry1 Is Nothing Then
            If Geometry1.Disposed = False Then
                Geometry1.Dispose()
            End If
            Geometry1 = Nothing
        End If

        If Not sphere Is Nothing Then
            If sphere.Disposed = False Then
                sphere.Dispose()
            End If
            sphere = Nothing
        End If


        If disposing AndAlso (components IsNot Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MaterialEditor))
        Me.LoadTexture = New System.Windows.Forms.Button
        Me.TexturePath = New System.Windows.Forms.Label
        Me.AmbientButton = New System.Windows.Forms.Button
        Me.DiffuseButton = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.SpecularSharpnessButton = New System.Windows.Forms.NumericUpDown
        Me.EmissiveButton = New System.Windows.Forms.Button
        Me.SpecularButton = New System.Windows.Forms.Button
        Me.Label5 = New System.Windows.Forms.Label
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.EffectLabel = New System.Windows.Forms.Label
        Me.EditEffectButton = New System.Windows.Forms.Button
        Me.DeleteEffectButton = New System.Windows.Forms.Button
        Me.LoadEffectButton = New System.Windows.Forms.Button
        Me.Label3 = New System.Windows.Forms.Label
        Me.MaterialReferenceID = New System.Windows.Forms.NumericUpDown
        Me.EditTexture = New System.Windows.Forms.Button
        Me.DeleteTexture = New System.Windows.Forms.Button
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.RadioButton2 = New System.Windows.Forms.RadioButton
        Me.RadioButton1 = New System.Windows.Forms.RadioButton
        Me.UseRenderStateCheckBox = New System.Windows.Forms.CheckBox
        Me.PropertyGrid1 = New System.Windows.Forms.PropertyGrid
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.SpecularSharpnessButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MaterialReferenceID, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'LoadTexture
        '
        Me.LoadTexture.BackgroundImage = My.Resources.Resources.OpenSmall
        Me.LoadTexture.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.LoadTexture.FlatAppearance.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.LoadTexture.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlDark
        Me.LoadTexture.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.LoadTexture.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LoadTexture.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LoadTexture.Location = New System.Drawing.Point(51, 188)
        Me.LoadTexture.Name = "LoadTexture"
        Me.LoadTexture.Size = New System.Drawing.Size(24, 24)
        Me.LoadTexture.TabIndex = 30
        Me.ToolTip1.SetToolTip(Me.LoadTexture, "Loads a Texture (Image) from file.")
        Me.LoadTexture.UseVisualStyleBackColor = True
        '
        'TexturePath
        '
        Me.TexturePath.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TexturePath.Location = New System.Drawing.Point(67, 151)
        Me.TexturePath.Name = "TexturePath"
        Me.TexturePath.Size = New System.Drawing.Size(118, 34)
        Me.TexturePath.TabIndex = 0
        Me.TexturePath.Text = "None. Click Load to add a Texture"
        Me.TexturePath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'AmbientButton
        '
        Me.AmbientButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.AmbientButton.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlDark
        Me.AmbientButton.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.AmbientButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.AmbientButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AmbientButton.Location = New System.Drawing.Point(106, 23)
        Me.AmbientButton.Name = "AmbientButton"
        Me.AmbientButton.Size = New System.Drawing.Size(79, 23)
        Me.AmbientButton.TabIndex = 23
        Me.AmbientButton.Text = "Ambient"
        Me.ToolTip1.SetToolTip(Me.AmbientButton, resources.GetString("AmbientButton.ToolTip"))
        Me.AmbientButton.UseVisualStyleBackColor = True
        '
        'DiffuseButton
        '
        Me.DiffuseButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.DiffuseButton.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlDark
        Me.DiffuseButton.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.DiffuseButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DiffuseButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DiffuseButton.Location = New System.Drawing.Point(106, 45)
        Me.DiffuseButton.Name = "DiffuseButton"
        Me.DiffuseButton.Size = New System.Drawing.Size(79, 23)
        Me.DiffuseButton.TabIndex = 22
        Me.DiffuseButton.Text = "Diffuse"
        Me.ToolTip1.SetToolTip(Me.DiffuseButton, resources.GetString("DiffuseButton.ToolTip"))
        Me.DiffuseButton.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(107, 113)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 15)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Sharpness"
        Me.ToolTip1.SetToolTip(Me.Label2, "The Specular sharpness of the highlights " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "is set using this proper" & _
                "ty. The higher the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "number, the sharper the highlights will appear.")
        '
        'SpecularSharpnessButton
        '
        Me.SpecularSharpnessButton.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SpecularSharpnessButton.DecimalPlaces = 3
        Me.SpecularSharpnessButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SpecularSharpnessButton.Increment = New Decimal(New Integer() {5, 0, 0, 65536})
        Me.SpecularSharpnessButton.Location = New System.Drawing.Point(110, 127)
        Me.SpecularSharpnessButton.Name = "SpecularSharpnessButton"
        Me.SpecularSharpnessButton.Size = New System.Drawing.Size(74, 18)
        Me.SpecularSharpnessButton.TabIndex = 27
        Me.ToolTip1.SetToolTip(Me.SpecularSharpnessButton, "The Specular sharpness of the highlights " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "is set using this proper" & _
                "ty. The higher the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "number, the sharper the highlights will appear.")
        '
        'EmissiveButton
        '
        Me.EmissiveButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.EmissiveButton.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlDark
        Me.EmissiveButton.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.EmissiveButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.EmissiveButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EmissiveButton.Location = New System.Drawing.Point(106, 67)
        Me.EmissiveButton.Name = "EmissiveButton"
        Me.EmissiveButton.Size = New System.Drawing.Size(79, 23)
        Me.EmissiveButton.TabIndex = 24
        Me.EmissiveButton.Text = "Emissive"
        Me.ToolTip1.SetToolTip(Me.EmissiveButton, " Emissive color is set when is desirable to " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "create the illusion of a" & _
                "n object emitting " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "color without actually reflectin" & _
                "g the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "emission on the rest of the scene’s o" & _
                "bjects. ")
        Me.EmissiveButton.UseVisualStyleBackColor = True
        '
        'SpecularButton
        '
        Me.SpecularButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.SpecularButton.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlDark
        Me.SpecularButton.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.SpecularButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.SpecularButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SpecularButton.Location = New System.Drawing.Point(106, 89)
        Me.SpecularButton.Name = "SpecularButton"
        Me.SpecularButton.Size = New System.Drawing.Size(79, 23)
        Me.SpecularButton.TabIndex = 26
        Me.SpecularButton.Text = "Specular"
        Me.ToolTip1.SetToolTip(Me.SpecularButton, resources.GetString("SpecularButton.ToolTip"))
        Me.SpecularButton.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!)
        Me.Label5.Location = New System.Drawing.Point(3, 274)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(139, 13)
        Me.Label5.TabIndex = 44
        Me.Label5.Text = "Advance Rendering Options"
        '
        'CheckBox1
        '
        Me.CheckBox1.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CheckBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBox1.Location = New System.Drawing.Point(5, 243)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(129, 20)
        Me.CheckBox1.TabIndex = 43
        Me.CheckBox1.Text = "HLSL Effect Enabled"
        Me.ToolTip1.SetToolTip(Me.CheckBox1, resources.GetString("CheckBox1.ToolTip"))
        Me.CheckBox1.UseVisualStyleBackColor = False
        '
        'EffectLabel
        '
        Me.EffectLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EffectLabel.Location = New System.Drawing.Point(5, 224)
        Me.EffectLabel.Name = "EffectLabel"
        Me.EffectLabel.Size = New System.Drawing.Size(41, 13)
        Me.EffectLabel.TabIndex = 42
        Me.EffectLabel.Text = "Effect"
        '
        'EditEffectButton
        '
        Me.EditEffectButton.BackgroundImage = My.Resources.Resources.edit
        Me.EditEffectButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.EditEffectButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.EditEffectButton.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlDark
        Me.EditEffectButton.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.EditEffectButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.EditEffectButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EditEffectButton.Location = New System.Drawing.Point(80, 217)
        Me.EditEffectButton.Name = "EditEffectButton"
        Me.EditEffectButton.Size = New System.Drawing.Size(24, 24)
        Me.EditEffectButton.TabIndex = 41
        Me.ToolTip1.SetToolTip(Me.EditEffectButton, "This button allows you to edit the associated " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "effect, and if no effect is " & _
                "associated with the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "material, will create an empty effect ready to" & _
                " " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "be edited.")
        Me.EditEffectButton.UseVisualStyleBackColor = True
        '
        'DeleteEffectButton
        '
        Me.DeleteEffectButton.BackgroundImage = My.Resources.Resources.editdelete
        Me.DeleteEffectButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DeleteEffectButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.DeleteEffectButton.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlDark
        Me.DeleteEffectButton.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.DeleteEffectButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DeleteEffectButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DeleteEffectButton.Location = New System.Drawing.Point(110, 217)
        Me.DeleteEffectButton.Name = "DeleteEffectButton"
        Me.DeleteEffectButton.Size = New System.Drawing.Size(24, 24)
        Me.DeleteEffectButton.TabIndex = 40
        Me.ToolTip1.SetToolTip(Me.DeleteEffectButton, "Removes the associated Effect.")
        Me.DeleteEffectButton.UseVisualStyleBackColor = True
        '
        'LoadEffectButton
        '
        Me.LoadEffectButton.BackgroundImage = My.Resources.Resources.OpenSmall
        Me.LoadEffectButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.LoadEffectButton.FlatAppearance.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.LoadEffectButton.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlDark
        Me.LoadEffectButton.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.LoadEffectButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LoadEffectButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LoadEffectButton.Location = New System.Drawing.Point(51, 217)
        Me.LoadEffectButton.Name = "LoadEffectButton"
        Me.LoadEffectButton.Size = New System.Drawing.Size(24, 24)
        Me.LoadEffectButton.TabIndex = 39
        Me.ToolTip1.SetToolTip(Me.LoadEffectButton, "Loads an HLSL effect from file.")
        Me.LoadEffectButton.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(4, 135)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(92, 13)
        Me.Label3.TabIndex = 38
        Me.Label3.Text = "Texture Reference"
        '
        'MaterialReferenceID
        '
        Me.MaterialReferenceID.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.MaterialReferenceID.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaterialReferenceID.Location = New System.Drawing.Point(8, 151)
        Me.MaterialReferenceID.Maximum = New Decimal(New Integer() {-1, -1, -1, 0})
        Me.MaterialReferenceID.Minimum = New Decimal(New Integer() {-1, -1, -1, -2147483648})
        Me.MaterialReferenceID.Name = "MaterialReferenceID"
        Me.MaterialReferenceID.Size = New System.Drawing.Size(58, 18)
        Me.MaterialReferenceID.TabIndex = 37
        Me.ToolTip1.SetToolTip(Me.MaterialReferenceID, resources.GetString("MaterialReferenceID.ToolTip"))
        Me.MaterialReferenceID.Value = New Decimal(New Integer() {1, 0, 0, -2147483648})
        '
        'EditTexture
        '
        Me.EditTexture.BackgroundImage = My.Resources.Resources.edit
        Me.EditTexture.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.EditTexture.FlatAppearance.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.EditTexture.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlDark
        Me.EditTexture.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.EditTexture.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.EditTexture.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.EditTexture.Location = New System.Drawing.Point(80, 188)
        Me.EditTexture.Name = "EditTexture"
        Me.EditTexture.Size = New System.Drawing.Size(24, 24)
        Me.EditTexture.TabIndex = 36
        Me.ToolTip1.SetToolTip(Me.EditTexture, "This button allows you to edit the associated " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "texture, and if no texture is" & _
                " associated with the " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "material, will create an empty texture ready t" & _
                "o " & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "be edited.")
        Me.EditTexture.UseVisualStyleBackColor = True
        '
        'DeleteTexture
        '
        Me.DeleteTexture.BackgroundImage = My.Resources.Resources.editdelete
        Me.DeleteTexture.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.DeleteTexture.FlatAppearance.BorderColor = System.Drawing.SystemColors.ButtonShadow
        Me.DeleteTexture.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlDark
        Me.DeleteTexture.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.DeleteTexture.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.DeleteTexture.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DeleteTexture.Location = New System.Drawing.Point(110, 188)
        Me.DeleteTexture.Name = "DeleteTexture"
        Me.DeleteTexture.Size = New System.Drawing.Size(24, 24)
        Me.DeleteTexture.TabIndex = 35
        Me.ToolTip1.SetToolTip(Me.DeleteTexture, "Deletes the associated texture.")
        Me.DeleteTexture.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(3, 192)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(41, 13)
        Me.Label1.TabIndex = 34
        Me.Label1.Text = "Texture"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RadioButton2)
        Me.GroupBox1.Controls.Add(Me.RadioButton1)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox1.Location = New System.Drawing.Point(3, 486)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(183, 30)
        Me.GroupBox1.TabIndex = 33
        Me.GroupBox1.TabStop = False
        '
        'RadioButton2
        '
        Me.RadioButton2.AutoSize = True
        Me.RadioButton2.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.RadioButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton2.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton2.Location = New System.Drawing.Point(95, 10)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(86, 17)
        Me.RadioButton2.TabIndex = 1
        Me.RadioButton2.Text = "Texture State"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Checked = True
        Me.RadioButton1.FlatAppearance.CheckedBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.RadioButton1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.RadioButton1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButton1.Location = New System.Drawing.Point(3, 10)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(86, 17)
        Me.RadioButton1.TabIndex = 0
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "Render State"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'UseRenderStateCheckBox
        '
        Me.UseRenderStateCheckBox.AutoSize = True
        Me.UseRenderStateCheckBox.BackColor = System.Drawing.Color.Transparent
        Me.UseRenderStateCheckBox.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.UseRenderStateCheckBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UseRenderStateCheckBox.Location = New System.Drawing.Point(5, 287)
        Me.UseRenderStateCheckBox.Name = "UseRenderStateCheckBox"
        Me.UseRenderStateCheckBox.Size = New System.Drawing.Size(131, 17)
        Me.UseRenderStateCheckBox.TabIndex = 32
        Me.UseRenderStateCheckBox.Text = "Use Own Render State"
        Me.ToolTip1.SetToolTip(Me.UseRenderStateCheckBox, resources.GetString("UseRenderStateCheckBox.ToolTip"))
        Me.UseRenderStateCheckBox.UseVisualStyleBackColor = False
        '
        'PropertyGrid1
        '
        Me.PropertyGrid1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PropertyGrid1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!)
        Me.PropertyGrid1.HelpVisible = False
        Me.PropertyGrid1.Location = New System.Drawing.Point(3, 306)
        Me.PropertyGrid1.Name = "PropertyGrid1"
        Me.PropertyGrid1.Size = New System.Drawing.Size(181, 178)
        Me.PropertyGrid1.TabIndex = 0
        Me.PropertyGrid1.ToolbarVisible = False
        Me.PropertyGrid1.Visible = False
        '
        'ToolTip1
        '
        Me.ToolTip1.AutomaticDelay = 0
        Me.ToolTip1.AutoPopDelay = 5000
        Me.ToolTip1.BackColor = System.Drawing.SystemColors.ActiveCaption
        Me.ToolTip1.InitialDelay = 500
        Me.ToolTip1.ReshowDelay = 50
        Me.ToolTip1.ShowAlways = True
        '
        'MaterialEditor
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Caption = "Material Editor"
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.CheckBox1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.EffectLabel)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.EditEffectButton)
        Me.Controls.Add(Me.DiffuseButton)
        Me.Controls.Add(Me.DeleteEffectButton)
        Me.Controls.Add(Me.SpecularSharpnessButton)
        Me.Controls.Add(Me.LoadEffectButton)
        Me.Controls.Add(Me.AmbientButton)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.EmissiveButton)
        Me.Controls.Add(Me.MaterialReferenceID)
        Me.Controls.Add(Me.LoadTexture)
        Me.Controls.Add(Me.EditTexture)
        Me.Controls.Add(Me.SpecularButton)
        Me.Controls.Add(Me.DeleteTexture)
        Me.Controls.Add(Me.TexturePath)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PropertyGrid1)
        Me.Controls.Add(Me.UseRenderStateCheckBox)
        Me.Name = "MaterialEditor"
        Me.Size = New System.Drawing.Size(192, 546)
        CType(Me.SpecularSharpnessButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MaterialReferenceID, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LoadTexture As System.Windows.Forms.Button
    Friend WithEvents TexturePath As System.Windows.Forms.Label
    Friend WithEvents AmbientButton As System.Windows.Forms.Button
    Friend WithEvents DiffuseButton As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents SpecularSharpnessButton As System.Windows.Forms.NumericUpDown
    Friend WithEvents EmissiveButton As System.Windows.Forms.Button
    Friend WithEvents SpecularButton As System.Windows.Forms.Button
    Friend WithEvents PropertyGrid1 As System.Windows.Forms.PropertyGrid
    Friend WithEvents UseRenderStateCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents DeleteTexture As System.Windows.Forms.Button
    Friend WithEvents EditTexture As System.Windows.Forms.Button
    Friend WithEvents MaterialReferenceID As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents EffectLabel As System.Windows.Forms.Label
    Friend WithEvents EditEffectButton As System.Windows.Forms.Button
    Friend WithEvents DeleteEffectButton As System.Windows.Forms.Button
    Friend WithEvents LoadEffectButton As System.Windows.Forms.Button
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip

End Class
