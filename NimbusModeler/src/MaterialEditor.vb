' A user control for editing one material, either from a plain Geometry mesh or from a container
' of an AnimationEditor, that shows a sphere preview of it. Load builds the MatView preview
' surface, wires most control handlers and only then sets Initialized; every handler and
' SetMaterial do nothing until that flag is set. SetMaterial copies the chosen material into
' Editingmat and fills the controls from it. Most edits change Editingmat, assign it back to
' Geometry.Material(matindex) or Geometry1.Container(containerid1).Material(matindex), raise
' MaterialModified and invalidate, which reaches PaintAll through MatView. PaintAll and PaintAnim
' draw with the shared UIRender.Core and restore its camera and state afterwards, and firstTimemat
' and rotang decide whether a full turn of the sphere plays before the still frame.
Imports Nimbus
Imports D3D = Microsoft.DirectX.Direct3D
Imports System.io
Public Class MaterialEditor
    Inherits NimbusBaseControl
#Region "Delegates"
    ''' <summary>
    ''' Listeners get Editingmat, the material object that was just assigned back into the source
    ''' slot.
    ''' </summary>
    Public Delegate Sub MaterialModifiedEventHandler(ByVal Material As Material)
#End Region
#Region "Events"
    ''' <summary>
    ''' Raised by the colour, sharpness, property grid, effect and texture handlers once they have
    ''' written Editingmat back; the reference selector and the render state checkbox change the
    ''' material without raising it.
    ''' </summary>
    Public Event MaterialModified As MaterialModifiedEventHandler
    Public Delegate Sub EditEffectEventHandler()
    ''' <summary>
    ''' Only EditEffectButton_Click raises this, and the control does no effect editing of its own,
    ''' so the listener does all the work.
    ''' </summary>
    Public Event EditEffect As EditEffectEventHandler
#End Region
#Region "Variables"
    ''' <summary>
    ''' Set True at the end of Load and False in the Disposed handler. Each handler tests it, so
    ''' input that arrives before Load or after disposal is ignored, and PaintAnim checks it after
    ''' DoEvents to stop spinning once the editor is disposed.
    ''' </summary>
    Friend Initialized As Boolean
    ''' <summary>
    ''' Created once in Load; PaintAll and PaintAnim present each frame of the shared core into this
    ''' control.
    ''' </summary>
    Friend MatView As UIRender
    ''' <summary>
    ''' The material being edited, taken from the source slot by SetMaterial. Handlers change it and
    ''' then assign it back to the slot given by matindex, and containerid1 when the source is an
    ''' AnimationEditor.
    ''' </summary>
    Private Editingmat As Material
    ''' <summary>
    ''' Preview mesh, built only the first time SetMaterial runs while UIRender.Core exists, then
    ''' reused for every later material.
    ''' </summary>
    Private sphere As Geometry
    ''' <summary>
    ''' Backing field of DefaultTextureDirectory; no other code in this class reads it.
    ''' </summary>
    Private def As String
    ''' <summary>
    ''' Source mesh for the Geometry overload. The AnimationEditor overload sets it to Nothing, so
    ''' handlers test it first and otherwise fall back to Geometry1.
    ''' </summary>
    Private Geometry As Geometry
    ''' <summary>
    ''' Source for the AnimationEditor overload; it is used only while Geometry is Nothing, together
    ''' with containerid1.
    ''' </summary>
    Private Geometry1 As AnimationEditor
    ''' <summary>
    ''' Index of Editingmat inside the source material list; every write-back goes to this slot.
    ''' </summary>
    Private matindex As Integer
    ''' <summary>
    ''' Replaced by a fresh ColorControl on each colour button click.
    ''' </summary>
    Private MaterialColor As New ColorControl
    Private MaterialColorContainer As New Form
    ''' <summary>
    ''' Container index within Geometry1, set by the AnimationEditor overload and used in every
    ''' Geometry1 lookup.
    ''' </summary>
    Private containerid1 As Integer
#End Region
#Region "Public Interface"
    ''' <summary>
    ''' Only stores the value; nothing in this class uses it to choose where textures load from.
    ''' </summary>
    Public Property DefaultTextureDirectory() As String
        Get
            Return def
        End Get
        Set(ByVal value As String)
            def = value
        End Set
    End Property

    ''' <summary>
    ''' Designer setup only; the preview surface and the runtime handlers are added later, in Load.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        InitializeComponent()

        MaterialColorContainer = New Form

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Loads material Index of Mesh into the controls. Before Load has run it only resets the spin
    ''' state and returns. Setting firstTimemat and rotang first makes the next PaintAll play a full
    ''' turn of the sphere for the new material.
    ''' </summary>
    Public Sub SetMaterial(ByVal Mesh As Geometry, ByVal Index As Integer)
        firstTimemat = True
        rotang = 0
        If Initialized = True Then
            matindex = Index
            Geometry = Mesh
            Editingmat = Geometry.Material(matindex)
            CheckBox1.Checked = Editingmat.EffectEnabled
            ' The selector spans 0 to NumberOfMaterials - 1, so a mesh with 4 materials allows 0
            ' to 3. A TextureReference of -1 means the material uses its own texture. Setting
            ' Value runs MaterialReferenceID_ValueChanged, which writes the value back into
            ' TextureReference.
            MaterialReferenceID.Maximum = Geometry.NumberOfMaterials - 1
            MaterialReferenceID.Value = Editingmat.TextureReference

            ' Keeps the sharpness inside the control's range. At or above the maximum, the maximum
            ' is raised by 100 first: sharpness 250 with a maximum of 100 gives a maximum of 350
            ' and a value of 250. A negative value is shown as 0, and because setting Value runs
            ' SpecularSharpnessButton_ValueChanged1, that 0 is written back into the material and
            ' MaterialModified is raised during loading.
            If Editingmat.BaseMaterial.SpecularSharpness >= SpecularSharpnessButton.Maximum Then
                SpecularSharpnessButton.Maximum = Editingmat.BaseMaterial.SpecularSharpness + 100
                SpecularSharpnessButton.Value = Editingmat.BaseMaterial.SpecularSharpness
            ElseIf Editingmat.BaseMaterial.SpecularSharpness < 0 Then
                SpecularSharpnessButton.Value = 0
            Else
                SpecularSharpnessButton.Value = Editingmat.BaseMaterial.SpecularSharpness
            End If
            UseRenderStateCheckBox.Checked = Editingmat.UseMaterialRenderState
            ' UIRender.Core is shared and static. Without it no sphere is built and the texture
            ' label is left as it was; the Else branch only syncs the checkbox and hides the grid.
            If Not UIRender.Core Is Nothing Then
                ' The unit radius with generated UVs matches PaintAll's camera at z = -3, and the
                ' UVs let a texture wrap the preview.
                If sphere Is Nothing Then
                    sphere = New Geometry
                    Dim sp As New Sphere
                    sp.Radius = 1.0F
                    sp.Slices = 30
                    sp.Stacks = 30
                    sp.GenerateUV = True
                    sphere.Create(sp)

                End If
                ' A TextureReference above -1 means this material borrows the texture of another
                ' material in the same mesh, so the label shows that material's path. Otherwise it
                ' shows the material's own path. A missing texture or an empty path gives the
                ' placeholder text.
                If Editingmat.TextureReference > -1 Then
                    If Not Geometry.Material(Editingmat.TextureReference).Texture Is Nothing Then
                        If Geometry.Material(Editingmat.TextureReference).TexturePath <> "" Then
                            TexturePath.text = Geometry.Material(Editingmat.TextureReference).TexturePath
                            ToolTip1.SetToolTip(TexturePath, TexturePath.Text)
                        Else
                            TexturePath.text = "None. Click Load to add a Texture"
                        End If
                    Else
                        TexturePath.text = "None. Click Load to add a Texture"
                    End If

                Else
                    If Not Editingmat.Texture Is Nothing Then
                        If Editingmat.TexturePath <> "" Then
                            TexturePath.text = Editingmat.TexturePath
                            ToolTip1.SetToolTip(TexturePath, TexturePath.Text)
                        Else
                            TexturePath.text = "None. Click Load to add a Texture"
                        End If
                    Else
                        TexturePath.text = "None. Click Load to add a Texture"
                    End If

                End If
                ' Shows the render state only when one exists; if RenderState is Nothing, the
                ' radio buttons and grid keep whatever the previous material left.
                If Not Editingmat.RenderState Is Nothing Then
                    RadioButton1.Checked = True
                    PropertyGrid1.Visible = True
                    PropertyGrid1.SelectedObject = Editingmat.RenderState
                End If
            Else
                If Editingmat.UseMaterialRenderState = True Then UseRenderStateCheckBox.Checked = True Else UseRenderStateCheckBox.Checked = False
                PropertyGrid1.Visible = False
                Me.Invalidate(True)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Same as the Geometry overload, but the material comes from a container of an
    ''' AnimationEditor. Geometry is cleared so that every handler's write-back goes to
    ''' Geometry1.Container(containerid1) instead.
    ''' </summary>
    Public Sub SetMaterial(ByRef Mesh As AnimationEditor, ByVal ContainerID As Integer, ByVal Index As Integer)

        firstTimemat = True
        rotang = 0

        If Initialized = True Then

            matindex = Index
            Geometry1 = Mesh
            Geometry = Nothing
            containerid1 = ContainerID
            Editingmat = Geometry1.Container(ContainerID).Material(matindex)
            MaterialReferenceID.Maximum = Geometry1.Container(ContainerID).NumberOfMaterials - 1
            MaterialReferenceID.Value = Editingmat.TextureReference


            If Editingmat.BaseMaterial.SpecularSharpness >= SpecularSharpnessButton.Maximum Then
                SpecularSharpnessButton.Maximum = Editingmat.BaseMaterial.SpecularSharpness + 100
                SpecularSharpnessButton.Value = Editingmat.BaseMaterial.SpecularSharpness
            ElseIf Editingmat.BaseMaterial.SpecularSharpness < 0 Then
                SpecularSharpnessButton.Value = 0
            Else
                SpecularSharpnessButton.Value = Editingmat.BaseMaterial.SpecularSharpness
            End If


            UseRenderStateCheckBox.Checked = Editingmat.UseMaterialRenderState
            If Not UIRender.Core Is Nothing Then

                If sphere Is Nothing Then
                    sphere = New Geometry
                    Dim sp As New Sphere
                    sp.Radius = 1.0F
                    sp.Slices = 30
                    sp.Stacks = 30
                    sp.GenerateUV = True
                    sphere.Create(sp)

                End If

                If Editingmat.TextureReference > -1 Then

                    If Not Geometry1.Container(ContainerID).Material(Editingmat.TextureReference).Texture Is Nothing Then
                        If Geometry1.Container(ContainerID).Material(Editingmat.TextureReference).TexturePath <> "" Then
                            TexturePath.text = Geometry1.Container(ContainerID).Material(Editingmat.TextureReference).TexturePath
                            ToolTip1.SetToolTip(TexturePath, TexturePath.Text)
                        Else
                            TexturePath.Text = "None. Click Load to add a Texture"
                        End If

                    Else
                        TexturePath.text = "None. Click Load to add a Texture"
                    End If
                    ' Selecting the render state in both branches gives the same result as the
                    ' single check in the Geometry overload.
                    If Not Editingmat.RenderState Is Nothing Then
                        RadioButton1.Checked = True
                        PropertyGrid1.Visible = True
                        PropertyGrid1.SelectedObject = Editingmat.RenderState
                    End If
                Else
                    If Not Editingmat.Texture Is Nothing Then
                        If Editingmat.TexturePath <> "" Then
                            TexturePath.text = Editingmat.TexturePath
                            ToolTip1.SetToolTip(TexturePath, TexturePath.Text)
                        Else
                            TexturePath.text = "None. Click Load to add a Texture"
                        End If

                    Else
                        TexturePath.text = "None. Click Load to add a Texture"
                    End If
                    If Not Editingmat.RenderState Is Nothing Then
                        RadioButton1.Checked = True
                        PropertyGrid1.Visible = True
                        PropertyGrid1.SelectedObject = Editingmat.RenderState
                    End If
                End If
            Else
                If Editingmat.UseMaterialRenderState = True Then UseRenderStateCheckBox.Checked = True Else UseRenderStateCheckBox.Checked = False
                PropertyGrid1.Visible = False
                Me.Invalidate(True)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a new colour dialog on each click, seeds it with the current ambient colour and shows
    ''' it modally. The same pattern is repeated for diffuse, emissive and specular.
    ''' </summary>
    Private Sub AmbientButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AmbientButton.Click
        If Initialized = True Then
            MaterialColorContainer = New Form
            MaterialColor = New ColorControl
            MaterialColorContainer.Height = MaterialColor.ExpandedSize.Height + 100
            MaterialColorContainer.Width = MaterialColor.Width + 10
            MaterialColorContainer.ShowIcon = False
            MaterialColorContainer.ShowInTaskbar = False
            MaterialColorContainer.Text = "Color Selector"
            MaterialColorContainer.Controls.Add(MaterialColor)
            MaterialColor.Left = (0)
            MaterialColor.Top = 0
            MaterialColor.Width = (MaterialColorContainer.Width - 2)
            MaterialColor.Visible = True
            MaterialColorContainer.FormBorderStyle = FormBorderStyle.FixedToolWindow
            Dim TempMaterial As BaseMaterial

            MaterialColor.Color = Editingmat.BaseMaterial.AmbientColor
            TempMaterial = Editingmat.BaseMaterial
            MaterialColorContainer.Text = "Ambient Color"
            MaterialColor.Visible = True

            ' The dialog's result is not checked. Closing the window applies whatever colour the
            ' control holds, which is the unchanged seed if the user picked nothing.
            MaterialColorContainer.ShowDialog()

            ' The colour is set on the local BaseMaterial, and the whole BaseMaterial is then
            ' assigned back through Editingmat's property setter.
            TempMaterial.AmbientColor = MaterialColor.Color
            Editingmat.BaseMaterial = TempMaterial

            ' Geometry takes priority when set; otherwise the material goes into the
            ' AnimationEditor container. Me.Invalidate then reaches PaintAll through the Paint
            ' handler and MatView.Invalidated.
            If Not Geometry Is Nothing Then
                Geometry.Material(matindex) = Editingmat
            ElseIf Not Geometry1 Is Nothing Then
                Geometry1.Container(containerid1).Material(matindex) = Editingmat
            End If
            RaiseEvent MaterialModified(Editingmat)
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Diffuse version of the colour dialog; it differs from AmbientButton_Click only in which
    ''' BaseMaterial colour is read and written.
    ''' </summary>
    Private Sub DiffuseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DiffuseButton.Click
        If Initialized = True Then
            MaterialColorContainer = New Form
            MaterialColor = New ColorControl
            MaterialColorContainer.Height = MaterialColor.ExpandedSize.Height + 100
            MaterialColorContainer.Width = MaterialColor.Width + 10
            MaterialColorContainer.ShowIcon = False
            MaterialColorContainer.ShowInTaskbar = False
            MaterialColorContainer.Text = "Color Selector"
            MaterialColorContainer.Controls.Add(MaterialColor)
            MaterialColor.Left = (0)
            MaterialColor.Top = 0
            MaterialColor.Width = (MaterialColorContainer.Width - 2)
            MaterialColor.Visible = True
            MaterialColorContainer.FormBorderStyle = FormBorderStyle.FixedToolWindow
            Dim TempMaterial As BaseMaterial

            MaterialColor.Color = Editingmat.BaseMaterial.DiffuseColor
            TempMaterial = Editingmat.BaseMaterial
            MaterialColorContainer.Text = "Diffuse Color"

            MaterialColorContainer.ShowDialog()

            TempMaterial.DiffuseColor = MaterialColor.Color
            Editingmat.BaseMaterial = TempMaterial

            If Not Geometry Is Nothing Then
                Geometry.Material(matindex) = Editingmat
            ElseIf Not Geometry1 Is Nothing Then
                Geometry1.Container(containerid1).Material(matindex) = Editingmat
            End If
            RaiseEvent MaterialModified(Editingmat)
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Emissive version of the colour dialog, with the same seed, modal show and write-back steps.
    ''' </summary>
    Private Sub EmissiveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EmissiveButton.Click
        If Initialized = True Then
            MaterialColorContainer = New Form
            MaterialColor = New ColorControl
            MaterialColorContainer.Height = MaterialColor.ExpandedSize.Height + 100
            MaterialColorContainer.Width = MaterialColor.Width + 10
            MaterialColorContainer.ShowIcon = False
            MaterialColorContainer.ShowInTaskbar = False
            MaterialColorContainer.Text = "Color Selector"
            MaterialColorContainer.Controls.Add(MaterialColor)
            MaterialColor.Left = (0)
            MaterialColor.Top = 0
            MaterialColor.Width = (MaterialColorContainer.Width - 2)
            MaterialColor.Visible = True
            MaterialColorContainer.FormBorderStyle = FormBorderStyle.FixedToolWindow
            Dim TempMaterial As BaseMaterial

            MaterialColor.Color = Editingmat.BaseMaterial.EmissiveColor
            TempMaterial = Editingmat.BaseMaterial
            MaterialColorContainer.Text = "Emissive Color"

            MaterialColorContainer.ShowDialog()

            TempMaterial.EmissiveColor = MaterialColor.Color
            Editingmat.BaseMaterial = TempMaterial

            If Not Geometry Is Nothing Then
                Geometry.Material(matindex) = Editingmat
            ElseIf Not Geometry1 Is Nothing Then
                Geometry1.Container(containerid1).Material(matindex) = Editingmat
            End If
            RaiseEvent MaterialModified(Editingmat)
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Specular version of the colour dialog; the specular sharpness is edited separately through
    ''' SpecularSharpnessButton.
    ''' </summary>
    Private Sub SpecularButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpecularButton.Click
        If Initialized = True Then
            MaterialColorContainer = New Form
            MaterialColor = New ColorControl
            MaterialColorContainer.Height = MaterialColor.ExpandedSize.Height + 100
            MaterialColorContainer.Width = MaterialColor.Width + 10
            MaterialColorContainer.ShowIcon = False
            MaterialColorContainer.ShowInTaskbar = False
            MaterialColorContainer.Text = "Color Selector"
            MaterialColorContainer.Controls.Add(MaterialColor)
            MaterialColor.Left = (0)
            MaterialColor.Top = 0
            MaterialColor.Width = (MaterialColorContainer.Width - 2)
            MaterialColor.Visible = True
            MaterialColorContainer.FormBorderStyle = FormBorderStyle.FixedToolWindow
            Dim TempMaterial As BaseMaterial

            MaterialColor.Color = Editingmat.BaseMaterial.SpecularColor
            TempMaterial = Editingmat.BaseMaterial
            MaterialColorContainer.Text = "Specular Color"

            MaterialColorContainer.ShowDialog()

            TempMaterial.SpecularColor = MaterialColor.Color
            Editingmat.BaseMaterial = TempMaterial

            If Not Geometry Is Nothing Then
                Geometry.Material(matindex) = Editingmat
            ElseIf Not Geometry1 Is Nothing Then
                Geometry1.Container(containerid1).Material(matindex) = Editingmat
            End If
            RaiseEvent MaterialModified(Editingmat)
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Frees the editor's resources. Besides Editingmat's texture, this disposes the Geometry
    ''' passed to the Geometry overload, so that mesh must not be used after the editor is gone.
    ''' Geometry1 is not disposed.
    ''' </summary>
    Private Sub MaterialEditor_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        If Not Editingmat Is Nothing Then
            If Not Editingmat.Texture Is Nothing Then
                If Editingmat.Texture.Disposed = False Then
                    Editingmat.Texture.Dispose()
                End If
                Editingmat.Texture = Nothing
            End If
        End If


        If Not Geometry Is Nothing Then
            If Geometry.Disposed = False Then
                Geometry.Dispose()
            End If
            Geometry = Nothing
        End If

        If Not sphere Is Nothing Then
            ' The Integer count is converted to Boolean here: any nonzero count is True, and 0
            ' skips the texture release.
            If sphere.NumberOfMaterials Then
                If Not sphere.Material(0) Is Nothing Then
                    If Not sphere.Material(0).Texture Is Nothing Then
                        If sphere.Material(0).Texture.Disposed = False Then
                            sphere.Material(0).Texture.Dispose()
                        End If
                        sphere.Material(0).Texture = Nothing
                    End If
                End If

            End If


        End If
        ' Clearing the flag makes any PaintAnim loop still running under DoEvents exit at its next
        ' check.
        Initialized = False
    End Sub


    ''' <summary>
    ''' Scrolls to the top and creates the preview surface at (4, 20), 100 by 100, only if it does
    ''' not exist yet.
    ''' </summary>
    Private Sub MaterialEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.VScroll = True
        Me.VerticalScroll.Value = 0
        If MatView Is Nothing Then
            MatView = New UIRender
            MatView.AutoValidate = System.Windows.Forms.AutoValidate.Disable
            MatView.BackColor = System.Drawing.SystemColors.AppWorkspace
            MatView.ControlPaintMode = PaintMode.NimbusPaintMode
            MatView.Location = New System.Drawing.Point(4, 20)
            MatView.Margin = New System.Windows.Forms.Padding(2)
            MatView.Size = New System.Drawing.Size(100, 100)
            MatView.TabIndex = 31

            ToolTip1.SetToolTip(MatView, "Displays a preview of the material.")

            Me.Controls.Add(MatView)
        End If
        ' The handlers are attached only after MatView exists, because two of them are MatView's
        ' own events. Value changes made by InitializeComponent happen before this, so they never
        ' reach the handlers.
        AddAppropiateHandlersFix()
        ' Set last, so nothing that fires during setup runs the handlers early.
        Initialized = True
    End Sub

    ''' <summary>
    ''' Invalidating MatView triggers MatView_Invalidated, which calls PaintAll, so any
    ''' Me.Invalidate in this class redraws the preview.
    ''' </summary>
    Private Sub MaterialEditor_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint


        If Initialized = True Then
            If Not MatView Is Nothing Then MatView.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' When True, the next PaintAll first plays PaintAnim's full turn. SetMaterial and the texture
    ''' buttons set it; only a PaintAnim that completes its loop clears it.
    ''' </summary>
    Private firstTimemat As Boolean

    ''' <summary>
    ''' Current spin angle in degrees. Each drawn frame adds 0.5, so a turn from 0 to 360 takes 720
    ''' drawn frames.
    ''' </summary>
    Private rotang As Single = 0
    ''' <summary>
    ''' Redraws the preview when the control is shown or hidden.
    ''' </summary>
    Private Sub MaterialEditor_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Initialized = True Then
            If Not MatView Is Nothing Then
                Me.Invalidate()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Draws one still frame of the sphere with Editingmat into MatView, after playing the spin if
    ''' one is pending. The View, Projection, CullMode and ShadingMode of the shared core are saved
    ''' first and restored after Present, so other views using the same core keep their settings.
    ''' </summary>
    Private Sub PaintAll()


        If Initialized = True AndAlso Me.Visible = True Then
            If Not MatView Is Nothing Then

                If Not UIRender.Core Is Nothing Then

                    If UIRender.Core.Initialized = True And UIRender.Core.Disposed = False Then
                        If firstTimemat = True Then
                            PaintAnim()
                            ' PaintAnim pumps messages, so the editor may have been disposed while
                            ' it ran.
                            If Initialized = False Then Exit Sub
                        End If

                        ' The core is shared; if another view is in the middle of a frame, this
                        ' frame is skipped rather than starting a second Begin.
                        If UIRender.Core.IsRendering = False Then
                            Dim oldmode As ShadingMode = UIRender.Core.ShadingMode
                            Dim oldculling As D3D.Cull = UIRender.Core.CullMode
                            Dim oldview As Matrix = UIRender.Core.View
                            ' The camera sits at z = -3 and looks at the origin with Y up. The
                            ' unit sphere is therefore 2 to 4 units away, inside the 0.1 to 5 near
                            ' and far range set below.
                            UIRender.Core.View = Matrix.LookAtLH(New Vector3(0.0F, 0.0F, -3.0F), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 1.0F, 0.0F))
                            UIRender.Core.CullMode = D3D.Cull.CounterClockwise
                            UIRender.Core.ShadingMode = Nimbus.ShadingMode.NoUserShading
                            Dim oldproj As Matrix = UIRender.Core.Projection

                            ' A field of view of 0.7853982 radians (45 degrees), with the aspect
                            ' ratio taken from MatView; the default 100 by 100 size gives 1.
                            UIRender.Core.Projection = Matrix.PerspectiveFovLH(0.7853982F, CType(MatView.Width / MatView.Height, Single), 0.1F, 5.0F)

                            UIRender.Core.Begin(Me.BackColor)

                            If Not sphere Is Nothing Then

                                ' Update recomputes World when the sphere was transformed, and
                                ' both branches then use World.
                                If sphere.Transformed = True Then
                                    sphere.Update()

                                    UIRender.Core.World = sphere.World
                                Else
                                    UIRender.Core.World = sphere.World
                                End If

                                ' The base material is always applied. The texture bound comes
                                ' from the referenced material when TextureReference is above -1,
                                ' otherwise from Editingmat itself, and only when that texture has
                                ' been created.
                                If Not Editingmat Is Nothing Then
                                    UIRender.Core.Material = Editingmat.BaseMaterial
                                    If Editingmat.TextureReference > -1 Then
                                        If Not Geometry Is Nothing Then
                                            If (Not Geometry.Material(Editingmat.TextureReference).Texture Is Nothing) Then
                                                If Geometry.Material(Editingmat.TextureReference).Texture.Created = True Then
                                                    Geometry.Material(Editingmat.TextureReference).Texture.Render()
                                                End If
                                            End If
                                        ElseIf Not Geometry1 Is Nothing Then
                                            Dim container As Integer = Me.containerid1

                                            If (Not Geometry1.Container(container).Material(Editingmat.TextureReference).Texture Is Nothing) AndAlso Geometry1.Container(container).Material(Editingmat.TextureReference).Texture.Created = True Then


                                                Geometry1.Container(container).Material(Editingmat.TextureReference).Texture.Render()

                                            End If
                                        End If
                                    Else
                                        If Not Editingmat.Texture Is Nothing AndAlso Editingmat.Texture.Created = True Then
                                            Editingmat.Texture.Render()
                                        End If
                                    End If
                                    sphere.Render(0, False)
                                Else
                                    ' With no material loaded, the sphere is still drawn, with the
                                    ' second Render argument set to True.
                                    sphere.Render(0, True)

                                End If
                            End If


                            UIRender.Core.Present(MatView, D3D.Filter.None)


                            ' Resets the core's material and texture after presenting, so the next
                            ' view drawn with the core does not inherit the preview's.
                            UIRender.Core.Material = New BaseMaterial
                            UIRender.Core.Texture = Nothing
                            UIRender.Core.View = oldview
                            UIRender.Core.Projection = oldproj
                            UIRender.Core.CullMode = oldculling
                            UIRender.Core.ShadingMode = oldmode
                        End If

                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Spins the preview through one full turn about Y, drawing with the same steps as PaintAll
    ''' plus the rotation, while pumping messages between iterations. It returns early, without
    ''' clearing firstTimemat, if there is no sphere, the core disappears or the editor is disposed.
    ''' With no sphere, PaintAll goes straight on to the still frame.
    ''' </summary>
    Private Sub PaintAnim()

        If sphere Is Nothing Then Exit Sub
        Dim accumulator As Double = 0.0
        ' 1/60 s, about 0.0167 s. No frame is drawn until the summed elapsed time reaches this
        ' value.
        Dim maxframetime As Double = (1.0 / 60.0)
        ' Ends once rotang reaches 360. A handler run by DoEvents that sets rotang back to 0 makes
        ' the same loop start the turn again.
        Do Until (rotang >= (360))
            If UIRender.Core Is Nothing Then Exit Sub

            If UIRender.Core.IsRendering = False Then
                ' Time reported by the core since its last call; it is added to accumulator.
                Dim ElapsedTime As Double = UIRender.Core.GetElapsedTime()
                accumulator += ElapsedTime
                If accumulator >= maxframetime Then


                    Dim oldmode As ShadingMode = UIRender.Core.ShadingMode
                    Dim oldculling As D3D.Cull = UIRender.Core.CullMode
                    Dim oldview As Matrix = UIRender.Core.View
                    UIRender.Core.View = Matrix.LookAtLH(New Vector3(0.0F, 0.0F, -3.0F), New Vector3(0.0F, 0.0F, 0.0F), New Vector3(0.0F, 1.0F, 0.0F))
                    UIRender.Core.CullMode = D3D.Cull.CounterClockwise
                    UIRender.Core.ShadingMode = Nimbus.ShadingMode.NoUserShading
                    Dim oldproj As Matrix = UIRender.Core.Projection

                    UIRender.Core.Projection = Matrix.PerspectiveFovLH(0.7853982F, CType(MatView.Width / MatView.Height, Single), 0.1F, 5.0F)

                    UIRender.Core.Begin(Me.BackColor)

                    If Not sphere Is Nothing Then
                        ' Converts the angle to radians about Y, so rotang 90 gives a quarter
                        ' turn.
                        sphere.Rotation = New Vector3(0.0F, MathAide.DegreeToRadian(rotang), 0.0F)
                        If sphere.Transformed = True Then
                            sphere.Update()

                            UIRender.Core.World = sphere.World
                        Else
                            UIRender.Core.World = sphere.World
                        End If

                        If Not Editingmat Is Nothing Then
                            UIRender.Core.Material = Editingmat.BaseMaterial
                            If Editingmat.TextureReference > -1 Then
                                If Not Geometry Is Nothing Then
                                    If (Not Geometry.Material(Editingmat.TextureReference).Texture Is Nothing) Then
                                        If Geometry.Material(Editingmat.TextureReference).Texture.Created = True Then

                                            Geometry.Material(Editingmat.TextureReference).Texture.Render()
                                        End If
                                    End If
                                ElseIf Not Geometry1 Is Nothing Then
                                    Dim container As Integer = Me.containerid1

                                    If Not Geometry1.Container(container).Material(Editingmat.TextureReference).Texture Is Nothing AndAlso Geometry1.Container(container).Material(Editingmat.TextureReference).Texture.Created = True Then
                                        Geometry1.Container(container).Material(Editingmat.TextureReference).Texture.Render()

                                    End If
                                End If
                            Else
                                If Not Editingmat.Texture Is Nothing AndAlso Editingmat.Texture.Created = True Then
                                    Editingmat.Texture.Render()

                                End If
                            End If
                            sphere.Render(0, False)
                        Else
                            sphere.Render(0, True)

                        End If
                    End If


                    UIRender.Core.Present(MatView, D3D.Filter.None)


                    UIRender.Core.Material = New BaseMaterial
                    UIRender.Core.Texture = Nothing

                    UIRender.Core.View = oldview

                    UIRender.Core.Projection = oldproj

                    UIRender.Core.CullMode = oldculling
                    UIRender.Core.ShadingMode = oldmode

                    rotang += 0.5F

                End If

                ' DoEvents lets the message loop run while this loop holds the UI thread, so
                ' clicks and paints are handled mid-spin. Those handlers can call SetMaterial,
                ' PaintAll or the texture buttons, which reset rotang and firstTimemat while this
                ' loop is still running. An editor disposed meanwhile ends the spin here.
                Application.DoEvents()
                If Initialized = False Then Exit Sub


            End If
        Loop
        ' Restores the rest orientation, because PaintAll never sets the rotation and would
        ' otherwise show the last angle of the spin.
        sphere.Rotation = New Vector3(0.0F, 0.0F, 0.0F)
        firstTimemat = False
    End Sub

#End Region
#Region "Private Methods"
    ''' <summary>
    ''' Together with MatView_Paint, routes every repaint of the preview surface to PaintAll; in the
    ''' designer nothing is drawn.
    ''' </summary>
    Private Sub MatView_Invalidated(ByVal sender As Object, ByVal e As System.Windows.Forms.InvalidateEventArgs)

        If Initialized = True Then
            If Me.DesignMode = False Then
                PaintAll()

            End If
        End If
    End Sub
    Private Sub MatView_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs)

        If Initialized = True Then
            If Me.DesignMode = False Then
                PaintAll()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps TextureReference inside the source's material list. An index at or past the count
    ''' becomes -1 (own texture): with 3 materials, 3 becomes -1. Setting Value re-enters this
    ''' handler with -1, which passes the check and is stored, and the outer call then stores -1
    ''' again. No write-back or event is raised here.
    ''' </summary>
    Private Sub MaterialReferenceID_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Initialized = True Then
            Try
                If Not MaterialReferenceID Is Nothing AndAlso Not Editingmat Is Nothing Then
                    If Not Geometry Is Nothing Then
                        If MaterialReferenceID.Value >= Geometry.NumberOfMaterials Then
                            MaterialReferenceID.Value = -1
                        End If
                        Editingmat.TextureReference = CInt(MaterialReferenceID.Value)
                    ElseIf Not Geometry1 Is Nothing Then
                        If MaterialReferenceID.Value >= Geometry1.Container(containerid1).NumberOfMaterials Then
                            MaterialReferenceID.Value = -1
                        End If
                        Editingmat.TextureReference = CInt(MaterialReferenceID.Value)
                    End If
                End If
            Catch ex As Exception
                ' Any exception is reported in separate boxes: message, source, the inner
                ' exception if there is one, and the stack trace.
                MsgBox(ex.Message.ToString)
                MsgBox(ex.Source.ToString)
                If Not ex.InnerException Is Nothing Then
                    MsgBox(ex.InnerException.ToString)
                End If
                MsgBox(ex.StackTrace)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Loads one texture file into the effective slot: the referenced material's texture when
    ''' TextureReference is above -1, otherwise Editingmat's own. A texture that is already created
    ''' is disposed before it is replaced.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadTexture.Click
        If Initialized = True Then
            ' Limits the file dialog to a single file, so only Files(0) is used.
            Assistant.MultipleTextures = False
            Dim Files() As String = Assistant.LoadTexture("Load Texture", "")
            ' Nothing is returned when the dialog is cancelled, and the handler stops before
            ' touching the material.
            If Files Is Nothing Then Exit Sub

            If Files.Length > 0 AndAlso Files(0) <> "" Then
                ' The file is loaded before the old texture is released, so one that fails to load
                ' is reported to the user and leaves everything as it was.
                Dim Loaded As Texture = Texture.CreateNewTexture(Files(0), 0, 0, 0, D3D.Usage.None, D3D.Pool.Managed, D3D.Format.Unknown, D3D.Filter.Linear, "Unknamed")
                Try
                    Loaded.Create()
                Catch ex As Exception
                    MsgBox(ex.Message.ToString)
                    Exit Sub
                End Try
                If Editingmat.TextureReference > -1 Then
                    If Not Geometry Is Nothing Then
                        ' A placeholder is created first, so the Created check on the next line
                        ' always has an object to test.
                        If Geometry.Material(Editingmat.TextureReference).Texture Is Nothing Then
                            Geometry.Material(Editingmat.TextureReference).Texture = Texture.CreateNewTexture()
                        End If
                        If Geometry.Material(Editingmat.TextureReference).Texture.Created = True Then
                            Geometry.Material(Editingmat.TextureReference).Texture.Dispose()
                            Geometry.Material(Editingmat.TextureReference).Texture = Nothing
                        End If
                        Geometry.Material(Editingmat.TextureReference).Texture = Loaded
                        ' The label shows the path held by the newly installed texture.
                        TexturePath.Text = Geometry.Material(Editingmat.TextureReference).TexturePath
                        ToolTip1.SetToolTip(TexturePath, TexturePath.Text)
                    Else
                        If Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture Is Nothing Then
                            Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture = Texture.CreateNewTexture()
                        End If
                        If Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture.Created = True Then
                            Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture.Dispose()
                            Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture = Nothing
                        End If
                        Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture = Loaded
                        TexturePath.Text = Geometry1.Container(containerid1).Material(Editingmat.TextureReference).TexturePath
                        ToolTip1.SetToolTip(TexturePath, TexturePath.Text)
                    End If
                Else
                    If Editingmat.Texture Is Nothing Then
                        Editingmat.Texture = Texture.CreateNewTexture()
                    End If
                    If Editingmat.Texture.Created = True Then
                        Editingmat.Texture.Dispose()
                        Editingmat.Texture = Nothing
                    End If
                    Editingmat.Texture = Loaded
                    TexturePath.Text = Editingmat.TexturePath
                    ToolTip1.SetToolTip(TexturePath, TexturePath.Text)
                End If
            End If

            ' Runs even when the first file name was empty and nothing was loaded; the material is
            ' still written back and MaterialModified is raised.
            If Not Geometry Is Nothing Then
                Geometry.Material(matindex) = Editingmat
            Else
                Geometry1.Container(containerid1).Material(matindex) = Editingmat
            End If
            RaiseEvent MaterialModified(Editingmat)

            ' Shows the texture stage of the effective texture in the grid when it was created.
            ' Checking RadioButton2 also runs its handler, which selects the same stage.
            If Not Editingmat.Texture Is Nothing Then
                If Editingmat.Texture.Created = True Then
                    PropertyGrid1.Visible = True
                    If Editingmat.TextureReference > -1 Then
                        If Not Geometry Is Nothing Then
                            PropertyGrid1.SelectedObject = Geometry.Material(Editingmat.TextureReference).Texture.TextureStage
                        Else
                            PropertyGrid1.SelectedObject = Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture.TextureStage
                        End If
                    Else
                        PropertyGrid1.SelectedObject = Editingmat.Texture.TextureStage
                    End If
                    RadioButton2.Checked = True
                Else
                    PropertyGrid1.Visible = False
                End If
            End If
        End If
        ' Runs outside the Initialized test, but PaintAll checks the flag itself. The reset
        ' replays a full turn with the new texture.
        firstTimemat = True
        rotang = 0
        PaintAll()
    End Sub

    ''' <summary>
    ''' When checked, shows the render state in the grid. When unchecked, shows the texture stage of
    ''' the effective texture, or hides the grid if that texture is missing or not created.
    ''' Switching to RadioButton2 therefore runs this and RadioButton2_CheckedChanged, and both
    ''' select the same stage.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If Initialized = True Then
            If PropertyGrid1 Is Nothing Then Exit Sub
            If RadioButton2 Is Nothing Then Exit Sub
            If Not MatView Is Nothing Then
                If Not Editingmat Is Nothing Then
                    If RadioButton1.Checked = True Then
                        If Not Editingmat Is Nothing Then
                            PropertyGrid1.SelectedObject = Editingmat.RenderState
                            PropertyGrid1.Visible = True
                        End If
                    Else
                        If Not Editingmat Is Nothing Then
                            If Editingmat.TextureReference > -1 Then
                                If Not Geometry Is Nothing Then
                                    If Not Geometry.Material(Editingmat.TextureReference).Texture Is Nothing Then
                                        If Geometry.Material(Editingmat.TextureReference).Texture.Created = True Then
                                            PropertyGrid1.SelectedObject = Geometry.Material(Editingmat.TextureReference).Texture.TextureStage
                                            PropertyGrid1.Visible = True
                                        Else
                                            PropertyGrid1.Visible = False
                                        End If
                                    Else
                                        PropertyGrid1.Visible = False
                                    End If
                                ElseIf Not Geometry1 Is Nothing Then

                                    If Not Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture Is Nothing Then
                                        If Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture.Created = True Then
                                            PropertyGrid1.SelectedObject = Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture.TextureStage
                                            PropertyGrid1.Visible = True
                                        Else
                                            PropertyGrid1.Visible = False
                                        End If
                                    Else
                                        PropertyGrid1.Visible = False
                                    End If
                                End If
                            Else
                                If Not Editingmat.Texture Is Nothing Then
                                    If Editingmat.Texture.Created = True Then
                                        PropertyGrid1.SelectedObject = Editingmat.Texture.TextureStage
                                        PropertyGrid1.Visible = True
                                    Else
                                        PropertyGrid1.Visible = False
                                    End If
                                Else
                                    PropertyGrid1.Visible = False
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Acts only when this button becomes checked; the unchecked case is handled by
    ''' RadioButton1_CheckedChanged.
    ''' </summary>
    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Initialized = True Then
            If Not Editingmat Is Nothing Then
                If RadioButton2.Checked = True Then

                    ' The same lookup as everywhere else: the referenced material's texture when
                    ' TextureReference is above -1, otherwise Editingmat's own.
                    If Editingmat.TextureReference > -1 Then
                        If Not Geometry Is Nothing Then
                            If Not Geometry.Material(Editingmat.TextureReference).Texture Is Nothing Then
                                If Geometry.Material(Editingmat.TextureReference).Texture.Created = True Then
                                    PropertyGrid1.SelectedObject = Geometry.Material(Editingmat.TextureReference).Texture.TextureStage
                                    PropertyGrid1.Visible = True
                                Else
                                    PropertyGrid1.Visible = False
                                End If
                            Else
                                PropertyGrid1.Visible = False
                            End If
                        ElseIf Not Geometry1 Is Nothing Then

                            If Not Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture Is Nothing Then
                                If Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture.Created = True Then
                                    PropertyGrid1.SelectedObject = Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture.TextureStage
                                    PropertyGrid1.Visible = True
                                Else
                                    PropertyGrid1.Visible = False
                                End If
                            Else
                                PropertyGrid1.Visible = False
                            End If
                        End If
                    Else
                        If Not Editingmat Is Nothing Then
                            If Not Editingmat.Texture Is Nothing Then
                                If Editingmat.Texture.Created = True Then
                                    PropertyGrid1.SelectedObject = Editingmat.Texture.TextureStage
                                    PropertyGrid1.Visible = True
                                Else
                                    PropertyGrid1.Visible = False
                                End If
                            Else
                                PropertyGrid1.Visible = False

                            End If
                        End If
                    End If

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Attached to UseRenderStateCheckBox in AddAppropiateHandlersFix, despite its name. It sets
    ''' UseMaterialRenderState from the box. Checking the box shows the render state only if one
    ''' exists; unchecking clears and hides the grid. There is no write-back or event here.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Initialized = True Then
            If Not Editingmat Is Nothing Then
                Editingmat.UseMaterialRenderState = UseRenderStateCheckBox.Checked

                If UseRenderStateCheckBox.Checked = True Then
                    If Not Editingmat.RenderState Is Nothing Then
                        PropertyGrid1.Visible = True
                        PropertyGrid1.SelectedObject = Editingmat.RenderState
                        Editingmat.UseMaterialRenderState = True
                        RadioButton1.Checked = True
                    End If
                Else
                    Editingmat.UseMaterialRenderState = False
                    PropertyGrid1.SelectedObject = Nothing
                    PropertyGrid1.Visible = False
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' The grid edits the selected render state or texture stage object directly. This handler only
    ''' stores Editingmat in its slot and notifies listeners.
    ''' </summary>
    Private Sub PropertyGrid1_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)
        If Initialized = True Then

            If Not Geometry Is Nothing Then
                Geometry.Material(matindex) = Editingmat
            ElseIf Not Geometry1 Is Nothing Then
                Geometry1.Container(containerid1).Material(matindex) = Editingmat
            End If
            RaiseEvent MaterialModified(Editingmat)
        End If
    End Sub

    ''' <summary>
    ''' Handles DeleteTexture. The texture is disposed and the material gets a blank one, as a new
    ''' material has.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteTexture.Click
        ' Only a texture that exists is replaced. A referenced material's texture is the one the
        ' referenced index holds, so other materials pointing at that index lose it too.
        If Initialized = True Then


            If Editingmat.TextureReference > -1 Then
                If Not Geometry Is Nothing Then
                    If Not Geometry.Material(Editingmat.TextureReference).Texture Is Nothing Then
                        If Geometry.Material(Editingmat.TextureReference).Texture.Disposed = False Then
                            Geometry.Material(Editingmat.TextureReference).Texture.Dispose()
                        End If
                        Geometry.Material(Editingmat.TextureReference).Texture = Texture.CreateNewTexture()
                    End If
                ElseIf Not Geometry1 Is Nothing Then
                    If Not Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture Is Nothing Then
                        If Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture.Disposed = False Then
                            Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture.Dispose()
                        End If
                        Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture = Texture.CreateNewTexture()
                    End If
                End If
            Else
                If Not Editingmat Is Nothing Then
                    If Not Editingmat.Texture Is Nothing Then
                        If Editingmat.Texture.Disposed = False Then
                            Editingmat.Texture.Dispose()
                        End If
                        Editingmat.Texture = Texture.CreateNewTexture()
                    End If
                End If
            End If
            ' The label is reset even when there was no texture to delete.
            TexturePath.text = "None. Click Load to add a Texture"


            If Not Geometry Is Nothing Then
                Geometry.Material(matindex) = Editingmat
            ElseIf Not Geometry1 Is Nothing Then
                Geometry1.Container(containerid1).Material(matindex) = Editingmat
            End If

            RaiseEvent MaterialModified(Editingmat)
            ' Replays the spin so the preview shows the material without its texture.
            firstTimemat = True
            rotang = 0
            PaintAll()

        End If
    End Sub

    ''' <summary>
    ''' Opens TextureTool on the effective texture. When that texture is missing, not created or has
    ''' no resource, a blank 512 by 512 A8R8G8B8 texture with automatic mipmaps is installed first,
    ''' listeners are told, and CreatedTexture makes the editor ask afterwards whether to keep it.
    ''' While the dialog is open, TextureUpdated events write the tool's texture back through
    ''' TextureUpdatedEventCach.
    ''' </summary>
    Private Sub EditTexture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditTexture.Click
        If Initialized = True Then

            Dim TextureForm As New TextureTool
            AddHandler TextureForm.TextureUpdated, AddressOf TextureUpdatedEventCach
            Dim CreatedTexture As Boolean = False
            If Editingmat.TextureReference > -1 Then

                If Not Geometry Is Nothing Then


                    If Not Geometry.Material(Editingmat.TextureReference).Texture Is Nothing Then
                        If Geometry.Material(Editingmat.TextureReference).Texture.Created = True Then
                            ' A created texture whose handle reports no resource is treated like a
                            ' missing one and gets a blank texture.
                            If Geometry.Material(Editingmat.TextureReference).Texture.TextureHandle.GetResourceType <> TextureType.Noresource Then
                                TextureForm.Texture = Geometry.Material(Editingmat.TextureReference).Texture
                            Else
                                Dim tempt As Texture = Texture.InitializeEmptyTexture(D3D.Format.A8R8G8B8, 512, 512, 0, D3D.Usage.AutoGenerateMipMap, D3D.Pool.Managed, "Unknamed")
                                Geometry.Material(Editingmat.TextureReference).Texture = tempt

                                RaiseEvent MaterialModified(Editingmat)
                                TextureForm.Texture = Geometry.Material(Editingmat.TextureReference).Texture
                                CreatedTexture = True

                            End If
                        Else
                            Dim tempt As Texture = Texture.InitializeEmptyTexture(D3D.Format.A8R8G8B8, 512, 512, 0, D3D.Usage.AutoGenerateMipMap, D3D.Pool.Managed, "Unknamed")

                            Geometry.Material(Editingmat.TextureReference).Texture = tempt
                            RaiseEvent MaterialModified(Editingmat)
                            TextureForm.Texture = Geometry.Material(Editingmat.TextureReference).Texture
                            CreatedTexture = True
                        End If
                    Else
                        Dim tempt As Texture = Texture.InitializeEmptyTexture(D3D.Format.A8R8G8B8, 512, 512, 0, D3D.Usage.AutoGenerateMipMap, D3D.Pool.Managed, "Unknamed")
                        Geometry.Material(Editingmat.TextureReference).Texture = tempt

                        RaiseEvent MaterialModified(Editingmat)
                        ' When the slot had no texture at all, the new blank one is copied into
                        ' the tool's own texture rather than given to it as an instance.
                        Geometry.Material(Editingmat.TextureReference).Texture.CopyTo(TextureForm.Texture)
                        CreatedTexture = True

                    End If




                ElseIf Not Geometry1 Is Nothing Then
                    ' The container index is read once and used for the lookups in this branch.
                    Dim container As Integer = Me.containerid1
                    If Not Geometry1.Container(container).Material(Editingmat.TextureReference).Texture Is Nothing Then
                        If Geometry1.Container(container).Material(Editingmat.TextureReference).Texture.Created = True Then
                            If Geometry1.Container(container).Material(Editingmat.TextureReference).Texture.TextureHandle.GetResourceType <> TextureType.Noresource Then
                                TextureForm.Texture = Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture
                            Else
                                Dim tempt As Texture = Texture.InitializeEmptyTexture(D3D.Format.A8R8G8B8, 512, 512, 0, D3D.Usage.AutoGenerateMipMap, D3D.Pool.Managed, "Unknamed")
                                Geometry1.Container(container).Material(Editingmat.TextureReference).Texture = tempt

                                RaiseEvent MaterialModified(Editingmat)
                                TextureForm.Texture = Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture
                                CreatedTexture = True

                            End If
                        Else
                            Dim tempt As Texture = Texture.InitializeEmptyTexture(D3D.Format.A8R8G8B8, 512, 512, 0, D3D.Usage.AutoGenerateMipMap, D3D.Pool.Managed, "Unknamed")

                            Geometry1.Container(container).Material(Editingmat.TextureReference).Texture = tempt
                            RaiseEvent MaterialModified(Editingmat)
                            TextureForm.Texture = Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture
                            CreatedTexture = True
                        End If
                    Else
                        Dim tempt As Texture = Texture.InitializeEmptyTexture(D3D.Format.A8R8G8B8, 512, 512, 0, D3D.Usage.AutoGenerateMipMap, D3D.Pool.Managed, "Unknamed")
                        Geometry1.Container(container).Material(Editingmat.TextureReference).Texture = tempt

                        RaiseEvent MaterialModified(Editingmat)
                        Geometry1.Container(container).Material(Editingmat.TextureReference).Texture.CopyTo(TextureForm.Texture)
                        CreatedTexture = True

                    End If
                End If

            Else
                If Not Editingmat Is Nothing Then
                    If Not Editingmat.Texture Is Nothing Then
                        If Editingmat.Texture.Created = True Then
                            If Editingmat.Texture.TextureHandle.GetResourceType <> TextureType.Noresource Then
                                TextureForm.Texture = Editingmat.Texture
                            Else
                                Dim tempt As Texture = Texture.InitializeEmptyTexture(D3D.Format.A8R8G8B8, 512, 512, 0, D3D.Usage.AutoGenerateMipMap, D3D.Pool.Managed, "Unknamed")
                                Editingmat.Texture = tempt

                                RaiseEvent MaterialModified(Editingmat)
                                TextureForm.Texture = Editingmat.Texture
                                CreatedTexture = True

                            End If

                        Else
                            Dim tempt As Texture = Texture.InitializeEmptyTexture(D3D.Format.A8R8G8B8, 512, 512, 0, D3D.Usage.AutoGenerateMipMap, D3D.Pool.Managed, "Unknamed")
                            Editingmat.Texture = tempt
                            RaiseEvent MaterialModified(Editingmat)
                            TextureForm.Texture = Editingmat.Texture
                            CreatedTexture = True
                        End If
                    Else
                        Dim tempt As Texture = Texture.InitializeEmptyTexture(D3D.Format.A8R8G8B8, 512, 512, 0, D3D.Usage.AutoGenerateMipMap, D3D.Pool.Managed, "Unknamed")
                        Editingmat.Texture = tempt

                        RaiseEvent MaterialModified(Editingmat)
                        Editingmat.Texture.CopyTo(TextureForm.Texture)
                        CreatedTexture = True
                    End If
                End If
            End If


            TextureForm.ShowDialog()
            ' Removed as soon as the modal dialog closes, so the tool, which is disposed just
            ' after, cannot call back into this editor.
            RemoveHandler TextureForm.TextureUpdated, AddressOf TextureUpdatedEventCach
            If CreatedTexture = True Then
                Dim x As DialogResult = UIMessageBox.MessageBox("Save Texture", _
                "Do you wich to add the new created texture to the geometry?", MessageType.Exclamation, "Ok", "Cancel")
                ' Any answer other than OK disposes the texture created for this session and
                ' raises MaterialModified again.
                If x <> Windows.Forms.DialogResult.OK Then

                    If Editingmat.TextureReference > -1 Then
                        If Not Geometry Is Nothing Then
                            Geometry.Material(Editingmat.TextureReference).Texture.Dispose()
                        Else
                            Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture.Dispose()
                        End If
                    Else
                        Editingmat.Texture.Dispose()

                    End If
                    RaiseEvent MaterialModified(Editingmat)
                End If


            End If
            TextureForm.Dispose()
            TextureForm = Nothing
        End If
        ' Runs outside the Initialized test, like LoadTexture's reset; PaintAll checks the flag
        ' itself.
        firstTimemat = True
        rotang = 0
        PaintAll()
    End Sub
    ''' <summary>
    ''' Stores the tool's current texture in the effective slot and redraws the preview. A sender
    ''' that is not a TextureTool is ignored.
    ''' </summary>
    Private Sub TextureUpdatedEventCach(ByVal Sender As Object, ByVal e As EventArgs)
        Dim TextEditor As TextureTool
        Try
            TextEditor = DirectCast(Sender, TextureTool)
        Catch ex As InvalidCastException
            Exit Sub
        End Try

        If Initialized = True Then
            If Editingmat.TextureReference > -1 Then
                If Not Geometry Is Nothing Then
                    Geometry.Material(Editingmat.TextureReference).Texture = CType(TextEditor.Texture, Texture)
                ElseIf Not Geometry1 Is Nothing Then
                    Geometry1.Container(containerid1).Material(Editingmat.TextureReference).Texture = CType(TextEditor.Texture, Texture)
                End If
            Else
                If Not Editingmat Is Nothing Then
                    Editingmat.Texture = CType(TextEditor.Texture, Texture)
                End If
            End If
            Me.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Writes the control's Decimal value into the specular sharpness as a Single. Because
    ''' SetMaterial sets this control's Value, loading a material can also run this handler and
    ''' raise MaterialModified.
    ''' </summary>
    Private Sub SpecularSharpnessButton_ValueChanged1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Initialized = True Then
            If Not Editingmat Is Nothing Then
                Dim matbase As BaseMaterial
                matbase = Editingmat.BaseMaterial
                matbase.SpecularSharpness = CType(Me.SpecularSharpnessButton.Value, Single)
                Editingmat.BaseMaterial = matbase
                If Not Geometry Is Nothing Then
                    Geometry.Material(matindex) = Editingmat
                ElseIf Not Geometry1 Is Nothing Then
                    Geometry1.Container(containerid1).Material(matindex) = Editingmat
                End If
                RaiseEvent MaterialModified(Editingmat)
                Me.Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads an effect file into Editingmat. An existing effect that was already created is
    ''' disposed and rebuilt from the new file; one not yet created just gets the new file name.
    ''' Create errors and warnings are shown in LogForm and the handler carries on.
    ''' </summary>
    Private Sub LoadEffectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadEffectButton.Click
        If Initialized = True Then


            Dim Dialog As New OpenFileDialog
            Dialog.Filter = "All Files (*.*)|*.*| Effect Files (*.fx)|*.fx| Effect Include (*.fxh)|*.fxh"
            ' Starts in the folder saved by the previous successful load.
            Dialog.InitialDirectory = My.Settings.LastEffectFilePath
            Dialog.Multiselect = False
            Dim l As DialogResult = Dialog.ShowDialog()
            If l = Windows.Forms.DialogResult.OK Then
                If Dialog.FileName <> "" Then
                    If Editingmat.Effect Is Nothing Then
                        Editingmat.Effect = New Effect(Dialog.FileName)
                    End If
                    If Editingmat.Effect.Created = True Then
                        Editingmat.Effect.Dispose()
                        Editingmat.Effect = Nothing
                        Editingmat.Effect = New Effect(Dialog.FileName)
                    Else
                        Editingmat.Effect.FileName = Dialog.FileName
                    End If

                    Try
                        Editingmat.Effect.Create()
                    Catch ex As NimbusEffectException
                        LogForm.AddText(ex.Message)
                        LogForm.ShowDialog()
                        LogForm.Dispose()
                        LogForm = Nothing
                    Catch ex As NimbusEffectWarningException
                        LogForm.AddText(ex.Message)
                        LogForm.ShowDialog()
                        LogForm.Dispose()
                        LogForm = Nothing

                    End Try
                    Dim p As EffectParameter
                    Dim i As Integer
                    ' Marks as Automatic every parameter that has a value and an empty semantic;
                    ' parameters with a semantic keep their setting.
                    For i = 0 To Editingmat.Effect.Parameters.Count - 1
                        p = Editingmat.Effect.Parameters(i)
                        If (p.ParameterValue Is Nothing = False And p.Semantic = "") Then
                            p.Automatic = True
                        End If
                        p = Nothing
                    Next

                    Me.ToolTip1.SetToolTip(EffectLabel, EffectLabel.Text)
                    ' Saves the folder of the chosen file with a trailing backslash, for the next
                    ' dialog's InitialDirectory.
                    My.Settings.LastEffectFilePath = System.IO.Path.GetDirectoryName(Dialog.FileName) + "\"
                    My.Settings.Save()
                End If
            End If
            ' Runs even when the dialog was cancelled, so a cancelled load still writes back and
            ' raises MaterialModified.
            If Not Geometry Is Nothing Then
                Geometry.Material(matindex) = Editingmat
            ElseIf Not Geometry1 Is Nothing Then
                Geometry1.Container(containerid1).Material(matindex) = Editingmat
            End If
            RaiseEvent MaterialModified(Editingmat)

        End If
    End Sub

    ''' <summary>
    ''' Disposes and disables the effect; the material gets a blank one, as a new material has.
    ''' </summary>
    Private Sub DeleteEffectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteEffectButton.Click
        If Initialized = True Then


            ' Nothing is disposed when there is no effect or it was already disposed; the
            ' write-back and the event still follow.
            If Not Editingmat.Effect Is Nothing Then
                If Editingmat.Effect.Disposed = False Then

                    Editingmat.Effect.Dispose()
                    Editingmat.EffectEnabled = False
                    Editingmat.Effect = New Effect
                End If
            End If

            If Not Geometry Is Nothing Then
                Geometry.Material(matindex) = Editingmat
            Else
                Geometry1.Container(containerid1).Material(matindex) = Editingmat
            End If
            RaiseEvent MaterialModified(Editingmat)
            Me.Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' Attached to CheckBox1 in AddAppropiateHandlersFix. It sets EffectEnabled directly on the
    ''' material in the source slot rather than through Editingmat, then notifies listeners with
    ''' Editingmat.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Initialized = True Then
            If Not Geometry Is Nothing Then


                Geometry.Material(matindex).EffectEnabled = CheckBox1.Checked

                RaiseEvent MaterialModified(Editingmat)
                Me.Invalidate()
            ElseIf Not Geometry1 Is Nothing Then
                Geometry1.Container(containerid1).Material(matindex).EffectEnabled = CheckBox1.Checked

                RaiseEvent MaterialModified(Editingmat)
                Me.Invalidate()
            End If

        End If
    End Sub

    Private Sub EditEffectButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditEffectButton.Click
        If Initialized = True Then
            RaiseEvent EditEffect()

        End If
    End Sub
    ''' <summary>
    ''' Attaches at runtime the handlers not declared with Handles; Load calls it once MatView
    ''' exists. Note the cross-named pairing: UseRenderStateCheckBox goes to
    ''' CheckBox1_CheckedChanged, and CheckBox1 goes to CheckBox1_CheckedChanged_1.
    ''' </summary>
    Private Sub AddAppropiateHandlersFix()
        AddHandler MatView.Invalidated, AddressOf MatView_Invalidated
        AddHandler MatView.Paint, AddressOf MatView_Paint
        AddHandler MaterialReferenceID.ValueChanged, AddressOf MaterialReferenceID_ValueChanged
        AddHandler CheckBox1.CheckedChanged, AddressOf CheckBox1_CheckedChanged_1
        AddHandler RadioButton1.CheckedChanged, AddressOf RadioButton1_CheckedChanged
        AddHandler RadioButton2.CheckedChanged, AddressOf RadioButton2_CheckedChanged
        AddHandler UseRenderStateCheckBox.CheckedChanged, AddressOf CheckBox1_CheckedChanged
        AddHandler PropertyGrid1.PropertyValueChanged, AddressOf PropertyGrid1_PropertyValueChanged
        AddHandler SpecularSharpnessButton.ValueChanged, AddressOf SpecularSharpnessButton_ValueChanged1
    End Sub
#End Region

End Class
