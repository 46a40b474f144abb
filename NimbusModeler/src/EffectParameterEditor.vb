' Shows one effect parameter at a time as a row of WinForms controls, picks an editor suited to it
' and writes the user's edits back to it. SetParameter hides every editor, stores the parameter in
' param1 and reads its type and annotations to choose a numeric box, a slider, a color swatch, a
' property grid or a texture preview. It then calls the matching construct method. The control
' handlers write the new value into param1 and raise ParameterChanged, so every handler relies on
' SetParameter having run first. Load builds the color dialog used by the swatch and wires four of
' the change handlers.
Imports Nimbus

Public Class EffectParameterEditor
    Inherits NimbusBaseControl

    ''' <summary>
    ''' Color picker reused on every swatch click; it lives inside MaterialColorContainer, which
    ''' Label2_Click shows modally.
    ''' </summary>
    Dim MaterialColor As New ColorControl
    Dim MaterialColorContainer As New Form

    ''' <summary>
    ''' Fits the editor one pixel inside its parent at the left, top and right (a 300 pixel wide
    ''' parent gives width 298 at left 1). Sizes the dialog to the picker's expanded height plus 100
    ''' and its width plus 10, then wires the change handlers.
    ''' </summary>
    Private Sub EffectParameterEditor_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.Parent IsNot Nothing Then
            Me.Width = Me.Parent.Width - 2
            Me.Left = 1
            Me.Top = 1
        End If
        MaterialColorContainer.Height = MaterialColor.ExpandedSize.Height + 100
        MaterialColorContainer.Width = MaterialColor.Width + 10
        MaterialColorContainer.ShowIcon = False
        MaterialColorContainer.ShowInTaskbar = False
        MaterialColor.Left = 0
        MaterialColor.Top = 0
        MaterialColor.Visible = True
        MaterialColorContainer.Text = "Color Selector"
        MaterialColorContainer.Controls.Add(MaterialColor)
        MaterialColorContainer.FormBorderStyle = FormBorderStyle.FixedToolWindow
        ' These four handlers are attached here rather than with Handles, so their change events
        ' reach them only once Load has run.
        AddAppropiateHandlersFix()
    End Sub
    ''' <summary>
    ''' Raised with the same parameter object after each handler writes to it, so listeners read the
    ''' new value from the parameter itself.
    ''' </summary>
    Public Event ParameterChanged(ByVal param As EffectParameter)
    ''' <summary>
    ''' Parameter being edited; SetParameter sets it, and every handler below reads or writes it.
    ''' </summary>
    Dim param1 As EffectParameter
    ''' <summary>
    ''' Only reads param and keeps the reference, so later edits change the caller's object
    ''' directly. The editor is chosen in stages: a type or annotation pass sets flags, then the
    ''' flags are checked in a fixed order (unbounded, bounded, color, vector, texture).
    ''' </summary>
    Sub SetParameter(ByRef param As EffectParameter)
        hideeverything()
        param1 = param
        ' Start, end and step come from annotation IDs 2, 3 and 4; the matching flags record
        ' whether each was seen, so the defaults further down are used otherwise.
        Dim startval As Decimal, endval As Decimal, incremento As Decimal
        Dim texturecreated As Boolean = False, colored As Boolean = False
        Dim unboundedNumeric As Boolean = False, bounded As Boolean = False
        Dim vector As Boolean = False
        Dim i As Integer
        Dim end1 As Boolean = False, start1 As Boolean = False, incre As Boolean = False

        ' The parameter name is the default caption; a UI annotation with ID 0 and a non-empty
        ' value replaces it in the loops below.
        Label1.Text = param.Name()
        ' Texture branches only set the caption and Label5. A LoadTextureResource annotation with
        ' an ID below 5 writes the resource name, and the last such annotation wins.
        ' constructTexture at the end then sets Label5 again to the file path or empty.
        If param.ParameterType = EffectParameterType.Texture Or _
        param.ParameterType = EffectParameterType.Texture2D Then
            texturecreated = True
            For i = 0 To param.NumberOfAnnotations - 1
                If (param.Annotation(i).AnnotationType = AnnotationType.UIAnnotations) Then
                    If (param.Annotation(i).AnnotationID = 0) Then
                        If (Not param.Annotation(i).Value Is Nothing) AndAlso (param.Annotation(i).Value <> "") Then
                            Label1.Text = CType(param.Annotation(i).Value, String)
                        End If
                    End If
                ElseIf param.Annotation(i).AnnotationType = AnnotationType.LoadTextureResource Then
                    If param.Annotation(i).AnnotationID < 5 Then
                        If (Not param.Annotation(i).Value Is Nothing) Then
                            Label5.Text = "Resource: " & CType(param.Annotation(i).Value, String)
                        End If
                    End If
                End If
            Next
        ElseIf param.ParameterType = EffectParameterType.Texture3D Then
            texturecreated = True
            For i = 0 To param.NumberOfAnnotations - 1
                If (param.Annotation(i).AnnotationType = AnnotationType.UIAnnotations) Then
                    If (param.Annotation(i).AnnotationID = 0) Then
                        If (Not param.Annotation(i).Value Is Nothing) AndAlso (param.Annotation(i).Value <> "") Then
                            Label1.Text = CType(param.Annotation(i).Value, String)
                        End If
                    End If
                ElseIf param.Annotation(i).AnnotationType = AnnotationType.LoadTextureResource Then
                    If param.Annotation(i).AnnotationID < 5 Then
                        If (Not param.Annotation(i).Value Is Nothing) Then
                            Label5.Text = "Resource: " & CType(param.Annotation(i).Value, String)
                        End If
                    End If
                End If
            Next
        ElseIf param.ParameterType = EffectParameterType.TextureCube Then
            texturecreated = True
            For i = 0 To param.NumberOfAnnotations - 1
                If (param.Annotation(i).AnnotationType = AnnotationType.UIAnnotations) Then
                    If (param.Annotation(i).AnnotationID = 0) Then
                        If (Not param.Annotation(i).Value Is Nothing) AndAlso (param.Annotation(i).Value <> "") Then
                            Label1.Text = CType(param.Annotation(i).Value, String)
                        End If
                    End If
                ElseIf param.Annotation(i).AnnotationType = AnnotationType.LoadTextureResource Then
                    If param.Annotation(i).AnnotationID < 5 Then
                        If (Not param.Annotation(i).Value Is Nothing) Then
                            Label5.Text = "Resource: " & CType(param.Annotation(i).Value, String)
                        End If
                    End If
                End If
            Next
        ElseIf param.ParameterType = EffectParameterType.RenderTarget Then
            If Not param.ParameterValue Is Nothing Then
                Dim tex As Texture = CType(CType(param.ParameterValue, Microsoft.DirectX.Direct3D.Texture), Texture)
                constructTexture(tex, True)
            End If
        ElseIf param.ParameterType = EffectParameterType.Float3x3 Then
            vector = True
            Dim anno As Annotation
            For i = 0 To param.NumberOfAnnotations - 1
                anno = param.Annotation(i)
                If anno.AnnotationType = AnnotationType.UIAnnotations AndAlso anno.AnnotationID = 0 AndAlso _
                        Not (anno.Value Is Nothing) AndAlso anno.Value <> "" Then
                    Label1.Text = CType(anno.Value, String)
                End If
            Next
        Else
            Dim anno As Annotation
            For i = 0 To param.NumberOfAnnotations - 1
                anno = param.Annotation(i)
                If Not anno.AnnotationType = AnnotationType.None Then
                    If anno.AnnotationType = AnnotationType.UIAnnotations Then
                        If anno.AnnotationID = 0 Then
                            If Not (anno.Value Is Nothing) Then
                                If anno.Value <> "" Then
                                    Label1.Text = CType(anno.Value, String)
                                End If
                            End If
                        ElseIf anno.AnnotationID = 1 Then
                            If anno.AnnotationValueType = AnnotationValueType.UINimbusStandardValues Then
                                If anno.AnnotationValueID = 0 Then
                                    vector = True
                                ElseIf anno.AnnotationValueID = 1 Then
                                    unboundedNumeric = True
                                End If
                            ElseIf anno.AnnotationValueType = AnnotationValueType.UIStandardValues Then
                                If anno.AnnotationValueID = 1 Then
                                    bounded = True
                                ElseIf anno.AnnotationValueID = 2 Then
                                    colored = True
                                End If
                            End If
                        ElseIf anno.AnnotationID = 2 Then
                            start1 = True
                            ' CType parses the annotation value, so a non-numeric start, end or
                            ' step throws InvalidCastException out of SetParameter.
                            startval = CType(anno.Value, Decimal)
                        ElseIf anno.AnnotationID = 3 Then
                            end1 = True
                            endval = CType(anno.Value, Decimal)
                        ElseIf anno.AnnotationID = 4 Then
                            incre = True
                            incremento = CType(anno.Value, Decimal)
                        End If
                    End If
                End If
            Next
        End If

        ' Without a color annotation, Float3, Float1x3 and Float4 always get the property grid,
        ' even when no widget annotation is present.
        If Not colored Then
            If param.ParameterType = EffectParameterType.Float3 Then
                vector = True
            ElseIf param.ParameterType = EffectParameterType.Float1x3 Then
                vector = True
            ElseIf param.ParameterType = EffectParameterType.Float4 Then
                vector = True
            End If
        End If

        ' The numeric box wins over every other flag and returns, so nothing else is built. With a
        ' step of 0.5 and no bounds, this calls constructupdown(value, 0.5, -2147483648,
        ' 2147483647).
        If unboundedNumeric Then
            Dim Value As Single
            If param.ParameterValue Is Nothing Then
                Value = 0.0
            Else
                Value = CType(param.ParameterValue, Single)
            End If
            ' With no annotations the step is 0.1 and the range is the Integer range, which the
            ' NumericUpDown's Decimal bounds can hold (the Single range overflows them).
            constructupdown(Value, CType(IIf(incre, incremento, 0.1!), Single), _
            CType(IIf(start1, startval, Integer.MinValue), Single), _
            CType(IIf(end1, endval, Integer.MaxValue), Single))
            Return
        ElseIf bounded Then
            If param.ParameterType = EffectParameterType.Float1 Then
                Dim Value As Single
                If param.ParameterValue Is Nothing Then
                    Value = 0.0
                Else
                    Value = CType(param.ParameterValue, Single)
                End If
                ' The default range is the full Single range; constructSliderDec clamps it to the
                ' Integer range after scaling.
                constructSliderDec(Value, CType(IIf(incre, incremento, 0.1!), Single), _
                    CType(IIf(start1, startval, Single.MinValue), Single), _
                    CType(IIf(end1, endval, Single.MaxValue), Single))
            Else
                Dim Value As Integer
                If param.ParameterValue Is Nothing Then
                    Value = 0
                Else
                    Value = CType(param.ParameterValue, Integer)
                End If
                ' Decimal start, end and step are converted to Integer by CType, which rounds
                ' fractions to the nearest whole number.
                constructSliderInt(Value, CType(IIf(incre, incremento, 1), Integer), _
                    CType(IIf(start1, startval, Integer.MinValue), Integer), _
                    CType(IIf(end1, endval, Integer.MaxValue), Integer))
            End If
            Return
        End If
        ' The stored value may already be a Color, or a vector or ARGB integer that is converted.
        ' A null value shows no swatch. This stage does not return, so a vector flag set alongside
        ' it also shows the grid.
        If colored Then
            If param.ParameterType = EffectParameterType.Float3 Then
                If Not param.ParameterValue Is Nothing Then
                    If Not (TypeOf param.ParameterValue Is Color) Then
                        Dim value1 As Vector3 = CType(param.ParameterValue, Vector3)
                        Dim value2 As Color = CType(value1, Color)
                        constructColor(value2)
                    Else
                        constructColor(CType(param.ParameterValue, Color))
                    End If
                End If
            ElseIf param.ParameterType = EffectParameterType.Float4 Then
                If Not param.ParameterValue Is Nothing Then
                    If Not (TypeOf param.ParameterValue Is Color) Then
                        Dim value1 As Vector4 = CType(param.ParameterValue, Vector4)
                        Dim value2 As Color = CType(value1, Color)
                        constructColor(value2)
                    Else
                        constructColor(CType(param.ParameterValue, Color))
                    End If
                End If
            ElseIf param.ParameterType = EffectParameterType.Bool Then
                If Not param.ParameterValue Is Nothing Then
                    If Not (TypeOf param.ParameterValue Is Color) Then
                        Dim value1 As Integer = CType(param.ParameterValue, Integer)
                        ' The Bool type keeps the color as a packed ARGB integer; &HFFFF0000 gives
                        ' opaque red here.
                        Dim value2 As Color = Color.FromArgb(value1)
                        constructColor(value2)
                    Else
                        constructColor(CType(param.ParameterValue, Color))
                    End If
                End If
            End If
        End If
        ' A null value gives the grid a fresh zero vector or matrix. The parameter stays Nothing
        ' until a grid edit writes that object back.
        If vector Then
            If Not param.ParameterValue Is Nothing Then
                Me.constructvector(param.ParameterValue)
            Else
                If param.ParameterType = EffectParameterType.Float3 Then
                    constructvector(New Vector3)
                ElseIf param.ParameterType = EffectParameterType.Float1x3 Then
                    constructvector(New Vector3)
                ElseIf param.ParameterType = EffectParameterType.Float4 Then
                    constructvector(New Vector4)
                ElseIf param.ParameterType = EffectParameterType.Float3x3 Then
                    constructvector(New Matrix)
                End If
            End If
        End If
        ' The cast picks the overload: Texture and Texture2D are editable, while 3D and cube
        ' values go to their own previews.
        If texturecreated Then
            If param.ParameterType = EffectParameterType.Texture Or _
             param.ParameterType = EffectParameterType.Texture2D Then
                constructTexture(CType(param.ParameterValue, Texture), False)
            ElseIf param.ParameterType = EffectParameterType.Texture3D Then
                constructTexture(CType(param.ParameterValue, VolumeTexture))
            ElseIf param.ParameterType = EffectParameterType.TextureCube Then
                constructTexture(CType(param.ParameterValue, CubeTexture))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Puts the grid right of the caption and fills the remaining width minus 2. With Label1 at
    ''' left 2 and width 80 in a 300 pixel control, the grid gets left 84 and width 214.
    ''' </summary>
    Private Sub constructvector(ByVal value As Object)
        PropertyGrid1.Left = Label1.Left + Label1.Width + 2
        PropertyGrid1.Top = Label1.Top
        PropertyGrid1.Width = Me.Width - PropertyGrid1.Left - 2
        PropertyGrid1.Visible = True
        PropertyGrid1.SelectedObject = value
    End Sub
    ''' <summary>
    ''' Resets the row so only the editor built for the new parameter is visible, and drops the
    ''' previous preview image.
    ''' </summary>
    Private Sub hideeverything()
        PictureBox1.Visible = False
        PictureBox1.BackgroundImage = Nothing
        NumericUpDown1.Visible = False
        TextBox1.Visible = False
        Button1.Visible = False
        CheckBox1.Visible = False
        TrackBar1.Visible = False
        ComboBox1.Visible = False
        PropertyGrid1.Visible = False
        Label2.Visible = False
        Label4.Visible = False
        Label5.Visible = False
        Button2.Visible = False
    End Sub
    ''' <summary>
    ''' In editable mode this shows the preview, the path, the load button and the edit button, and
    ''' a null texture clears the image and path. In read-only mode it only shows the picture, and
    ''' only when a texture exists.
    ''' </summary>
    Private Sub constructTexture(ByVal Texture As Texture, Optional ByVal IsReadonly As Boolean = False)
        If IsReadonly = False Then
            If Not Texture Is Nothing Then
                PictureBox1.BackgroundImage = Texture.ToBitmap
                Label5.Text = Texture.FilePath
            Else
                PictureBox1.BackgroundImage = Nothing
                Label5.Text = ""
            End If
            Label5.Visible = True
            ' Puts the load button right of the picture, aligned to its bottom. A picture at left
            ' 2, width 64, top 20, height 64 with a 23 pixel button puts the button at 67, 61.
            Button1.Left() = PictureBox1.Left + PictureBox1.Width + 1
            Button1.Top() = PictureBox1.Top + PictureBox1.Height - Button1.Height
            PictureBox1.Visible = True
            Button1.Visible = True
            Button2.Visible = True
        Else
            If Not Texture Is Nothing Then
                PictureBox1.BackgroundImage = Texture.ToBitmap
                PictureBox1.Visible = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Previews surface 0 of the volume. The surface is released as soon as the bitmap has been
    ''' taken from it.
    ''' </summary>
    Private Sub constructTexture(ByVal Texture As VolumeTexture)
        Button1.Left() = PictureBox1.Left + PictureBox1.Width + 1
        Button1.Top() = PictureBox1.Top + PictureBox1.Height - Button1.Height
        PictureBox1.Visible = True
        Button1.Visible = True
        Button2.Visible = True
        If Not Texture Is Nothing Then
            Dim surfa = Texture.GetSurface(0)
            PictureBox1.BackgroundImage = surfa.ToBitmap
            surfa.Dispose()
            surfa = Nothing
            Label5.Text = Texture.FilePath
        Else
            PictureBox1.BackgroundImage = Nothing
            Label5.Text = ""
        End If
        Label5.Visible = True
    End Sub
    ''' <summary>
    ''' A cube texture is previewed by its PositiveZ face; the layout matches the other texture
    ''' previews.
    ''' </summary>
    Private Sub constructTexture(ByVal Texture As CubeTexture)
        If Not Texture Is Nothing Then
            Dim surfa = Texture.GetCubeTextureFace(Microsoft.DirectX.Direct3D.CubeMapFace.PositiveZ)
            PictureBox1.BackgroundImage = surfa.ToBitmap
            surfa.Dispose()
            surfa = Nothing
            Label5.Text = Texture.FilePath
        Else
            PictureBox1.BackgroundImage = Nothing
            Label5.Text = ""
        End If
        Label5.Visible = True

        Button1.Left() = PictureBox1.Left + PictureBox1.Width + 1
        Button1.Top() = PictureBox1.Top + PictureBox1.Height - Button1.Height
        PictureBox1.Visible = True
        Button1.Visible = True
        Button2.Visible = True
    End Sub

    ''' <summary>
    ''' The swatch is Label2's back color; clicking it opens the picker. If setting the color
    ''' throws, the previous back color stays.
    ''' </summary>
    Private Sub constructColor(ByVal value As Color)
        Try
            Label2.BackColor = CType(value, Color)
        Catch ex As System.Exception
        End Try
        Label2.Left = Label1.Left + Label1.Width + 2
        Label2.Text = ""
        Label2.Top = Label1.Top
        Label2.Visible = True
    End Sub
    ''' <summary>
    ''' TrackBar holds only integers, so every value is scaled by 1000, which keeps three decimal
    ''' places. For min 0, max 1, step 0.05 and value 0.25: range 0 to 1000, both changes 50,
    ''' position 250, label "0.25".
    ''' </summary>
    Private Sub constructSliderDec(ByVal value As Single, ByVal steps As Single, ByVal min As Single, ByVal max As Single)
        Me.SuspendLayout()
        TrackBar1.Left() = 2
        TrackBar1.Top = Label1.Top + Label1.Height
        ' Scaling is done in Double and clamped, so the default Single.MinValue and MaxValue
        ' become Integer.MinValue and MaxValue instead of overflowing.
        TrackBar1.Minimum = CType(Math.Max(CDbl(min) * 1000, Integer.MinValue), Integer)
        TrackBar1.Maximum = CType(Math.Min(CDbl(max) * 1000, Integer.MaxValue), Integer)
        TrackBar1.Width = Me.ClientRectangle.Width - 4
        Label4.Top() = TrackBar1.Top() + TrackBar1.Height
        Label4.Left = 2
        Label4.BackColor = Color.Transparent
        Label4.Visible = True
        ' A value outside the range throws; it is swallowed, so the slider keeps its old position
        ' and the label keeps its old text.
        Try
            TrackBar1.Value = CType(value * 1000, Integer)
            Label4.Text = value.ToString
        Catch ex As Exception

        End Try
        ' A step of zero or less leaves the slider's previous small and large changes in place.
        If steps > 0 Then
            Try
                TrackBar1.SmallChange = CType(steps * 1000, Integer)
                TrackBar1.LargeChange = CType(steps * 1000, Integer)
            Catch ex As System.Exception
            End Try
        End If
        TrackBar1.Visible = True
        Me.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Same layout as constructSliderDec, without scaling. On success the label shows the slider's
    ''' own position.
    ''' </summary>
    Private Sub constructSliderInt(ByVal value As Integer, ByVal steps As Integer, ByVal min As Integer, ByVal max As Integer)
        Me.SuspendLayout()
        TrackBar1.Left() = 2
        TrackBar1.Top = Label1.Top + Label1.Height
        TrackBar1.Minimum = min
        TrackBar1.Maximum = max
        TrackBar1.Width = Me.ClientRectangle.Width - 4
        Label4.Top() = TrackBar1.Top() + TrackBar1.Height
        Label4.Left = 2
        Label4.BackColor = Color.Transparent
        Label4.Visible = True
        Try
            TrackBar1.Value = value
            Label4.Text = TrackBar1.Value.ToString
        Catch ex As Exception
        End Try

        If steps > 0 Then
            Try
                TrackBar1.SmallChange = steps
                TrackBar1.LargeChange = steps
            Catch ex As System.Exception
            End Try
        End If
        TrackBar1.Visible = True
        Me.ResumeLayout()
    End Sub
    ''' <summary>
    ''' Uses the same placement as the grid: right of the caption, filling the rest of the width
    ''' minus 2.
    ''' </summary>
    Private Sub constructupdown(ByVal value As Single, ByVal steps As Single, ByVal min As Single, ByVal max As Single)
        NumericUpDown1.Left() = Label1.Left + Label1.Width + 2
        NumericUpDown1.Top = Label1.Top
        NumericUpDown1.Width = Me.Width - NumericUpDown1.Left - 2
        ' Decimal covers a narrower range than Single, so a bound beyond it is left at Decimal's
        ' own limit instead of failing the conversion. The Integer defaults, for example
        ' -2147483648, pass through unchanged.
        Dim lo As Decimal = Decimal.MinValue
        Dim hi As Decimal = Decimal.MaxValue
        If min > Decimal.MinValue Then lo = CType(min, Decimal)
        If max < Decimal.MaxValue Then hi = CType(max, Decimal)
        NumericUpDown1.Minimum = lo
        NumericUpDown1.Maximum = hi
        ' Once Load has wired the handler, changing Value (or a new bound that moves it) raises
        ' ValueChanged, so SetParameter itself can write the value back and raise
        ' ParameterChanged. An out-of-range value throws and is swallowed.
        Try
            NumericUpDown1.Value = CType(value, Decimal)
        Catch ex As Exception
        End Try
        ' Four decimal places are shown only when a positive step is given.
        If steps > 0 Then
            NumericUpDown1.DecimalPlaces = 4
            NumericUpDown1.Increment = CType(steps, Decimal)
        End If
        NumericUpDown1.Visible = True
    End Sub
    ''' <summary>
    ''' Loads the picker with the current swatch color and shows it modally. Only a changed color is
    ''' written back. Vector types get 0 to 1 channels from ColorValue.FromColor (a channel of 255
    ''' gives 1.0), and Bool gets the packed ARGB integer. Any other type only changes the swatch,
    ''' but the event is still raised.
    ''' </summary>
    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click
        MaterialColor.Color = Label2.BackColor
        MaterialColorContainer.Text = "Diffuse Color"
        MaterialColorContainer.ShowDialog()
        If Label2.BackColor <> MaterialColor.Color Then
            Label2.BackColor = MaterialColor.Color
            Select Case param1.ParameterType
                Case EffectParameterType.DirectXVector3
                    Dim v As Microsoft.DirectX.Direct3D.ColorValue = Microsoft.DirectX.Direct3D.ColorValue.FromColor(Label2.BackColor)
                    param1.ParameterValue = New Microsoft.DirectX.Vector3(v.Red, v.Green, v.Blue)
                Case EffectParameterType.DirectXVector4
                    Dim v As Microsoft.DirectX.Direct3D.ColorValue = Microsoft.DirectX.Direct3D.ColorValue.FromColor(Label2.BackColor)
                    param1.ParameterValue = New Microsoft.DirectX.Vector4(v.Red, v.Green, v.Blue, v.Alpha)
                Case EffectParameterType.Float3
                    Dim v As Microsoft.DirectX.Direct3D.ColorValue = Microsoft.DirectX.Direct3D.ColorValue.FromColor(Label2.BackColor)
                    param1.ParameterValue = New Vector3(v.Red, v.Green, v.Blue)
                Case EffectParameterType.Float4
                    Dim v As Microsoft.DirectX.Direct3D.ColorValue = Microsoft.DirectX.Direct3D.ColorValue.FromColor(Label2.BackColor)
                    param1.ParameterValue = New Vector4(v.Red, v.Green, v.Blue, v.Alpha)
                Case EffectParameterType.Bool
                    param1.ParameterValue = Label2.BackColor.ToArgb
            End Select
            RaiseEvent ParameterChanged(param1)
        End If
    End Sub
    Private Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        param1.ParameterValue = CheckBox1.Checked
        RaiseEvent ParameterChanged(param1)
    End Sub
    ''' <summary>
    ''' Stores the Decimal from the box as it is, with no conversion back to Single.
    ''' </summary>
    Private Sub NumericUpDown1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        param1.ParameterValue = NumericUpDown1.Value
        RaiseEvent ParameterChanged(param1)
    End Sub
    ''' <summary>
    ''' Scroll fires only for user moves, not for the Value assignments in the construct methods.
    ''' Float1 undoes the scaling by 1000: position 250 stores 0.25. Bool stores the raw position.
    ''' Other types write nothing but still raise the event.
    ''' </summary>
    Private Sub TrackBar1_Scroll(ByVal sender As Object, ByVal e As EventArgs)
        If param1.ParameterType = EffectParameterType.Float1 Then
            If TrackBar1.Value = 0 Then
                param1.ParameterValue = 0.0!
                Label4.Text = 0.0!.ToString
            Else
                param1.ParameterValue = CType((TrackBar1.Value / 1000.0), Single)
                Label4.Text = CType((TrackBar1.Value / 1000.0), Single).ToString
            End If
        ElseIf param1.ParameterType = EffectParameterType.Bool Then
            param1.ParameterValue = TrackBar1.Value
            Label4.Text = TrackBar1.Value.ToString
        End If
        RaiseEvent ParameterChanged(param1)
    End Sub

    ''' <summary>
    ''' Asks Assistant for one file, showing every file type for 2D and only .dds for 3D and cube,
    ''' and uses only the first path. A null, empty or blank result changes nothing, but
    ''' ParameterChanged is still raised at the end.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Assistant.MultipleTextures = False
        If param1.ParameterType = EffectParameterType.Texture Or _
         param1.ParameterType = EffectParameterType.Texture2D Then
            Dim str As String() = Assistant.LoadTexture(Label1.Text, "")
            If Not str Is Nothing Then
                If str.Length > 0 Then
                    If Not str(0) = "" Then
                        Dim tex As Texture = Texture.CreateNewTexture(str(0), 0, 0, 0, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Format.Unknown, Microsoft.DirectX.Direct3D.Filter.Linear, "Unknamed")
                        Try
                            ' Create runs inside the Try, so a file that fails to load clears both
                            ' the value and the preview instead of keeping the old texture.
                            ' Automatic is set only on success.
                            tex.Create()
                            param1.ParameterValue = tex
                            param1.Automatic = True
                            PictureBox1.BackgroundImage = tex.ToBitmap
                            PictureBox1.Invalidate()
                        Catch ex As Exception
                            param1.ParameterValue = Nothing
                            PictureBox1.BackgroundImage = Nothing

                        End Try
                    End If
                End If
            End If
        ElseIf param1.ParameterType = EffectParameterType.Texture3D Then
            Dim str As String() = Assistant.LoadTexture(Label1.Text, "Direct3D Texture (*.dds)|*.dds")
            If Not str Is Nothing Then
                If str.Length > 0 Then
                    If Not str(0) = "" Then
                        Dim tex As New VolumeTexture(str(0), "")

                        Try
                            tex.Create()
                            param1.ParameterValue = tex
                            param1.Automatic = True
                            ' Previews surface 0 and releases it right after taking the bitmap, as
                            ' in constructTexture.
                            Dim surfa = tex.GetSurface(0)
                            PictureBox1.BackgroundImage = surfa.ToBitmap
                            surfa.Dispose()
                            surfa = Nothing
                            PictureBox1.Invalidate()
                        Catch ex As Exception
                            PictureBox1.BackgroundImage = Nothing
                            param1.ParameterValue = Nothing

                        End Try
                    End If
                End If
            End If
        ElseIf param1.ParameterType = EffectParameterType.TextureCube Then
            Dim str As String() = Assistant.LoadTexture(Label1.Text, "Direct3D Texture (*.dds)|*.dds")
            If Not str Is Nothing Then
                If str.Length > 0 Then
                    If Not str(0) = "" Then
                        Dim tex As New CubeTexture(str(0))
                        Try
                            tex.Create()
                            param1.ParameterValue = tex
                            param1.Automatic = True
                            Dim surfa = tex.GetCubeTextureFace(Microsoft.DirectX.Direct3D.CubeMapFace.PositiveZ)
                            PictureBox1.BackgroundImage = surfa.ToBitmap
                            surfa.Dispose()
                            surfa = Nothing
                            PictureBox1.Invalidate()
                        Catch ex As Exception
                            param1.ParameterValue = Nothing
                            PictureBox1.BackgroundImage = Nothing

                        End Try
                    End If
                End If
            End If
        End If
        RaiseEvent ParameterChanged(param1)
    End Sub
    ''' <summary>
    ''' Called by TextureTool whenever its texture changes. It copies the texture into param1 and
    ''' refreshes the preview for the tool's texture type. An InvalidCastException from the sender
    ''' or texture cast is swallowed, so a later step may not run, or the value may already be
    ''' written without the preview or the event.
    ''' </summary>
    Private Sub TextureUpdatedEventCach(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim tool As TextureTool
        Try
            tool = CType(Sender, TextureTool)
            If tool.TextureType = TextureType.Texture2D Then
                param1.ParameterValue = tool.Texture
                PictureBox1.BackgroundImage = DirectCast(tool.Texture, Texture).ToBitmap
                PictureBox1.Refresh()
                RaiseEvent ParameterChanged(param1)
            ElseIf tool.TextureType = TextureType.Texture3D Then
                param1.ParameterValue = tool.Texture
                Dim surfa = DirectCast(tool.Texture, VolumeTexture).GetSurface(0)
                PictureBox1.BackgroundImage = surfa.ToBitmap
                surfa.Dispose()
                surfa = Nothing
                PictureBox1.Refresh()
                RaiseEvent ParameterChanged(param1)
            ElseIf tool.TextureType = TextureType.TextureCube Then
                param1.ParameterValue = tool.Texture
                Dim surfa = DirectCast(tool.Texture, CubeTexture).GetCubeTextureFace(Microsoft.DirectX.Direct3D.CubeMapFace.PositiveZ)
                PictureBox1.BackgroundImage = surfa.ToBitmap
                surfa.Dispose()
                surfa = Nothing
                PictureBox1.Refresh()
                RaiseEvent ParameterChanged(param1)
            End If
        Catch invF As InvalidCastException
        End Try
    End Sub
    ''' <summary>
    ''' Opens the texture tool only for Texture and Texture2D. A missing texture is first replaced
    ''' by a new 512x512 A8R8G8B8 one-level texture stored on the parameter. For other types the
    ''' tool is made and disposed without being shown, and the event is still raised.
    ''' </summary>
    Private Sub PictureBox1_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles PictureBox1.DoubleClick
        Dim TP As New TextureTool
        AddHandler TP.TextureUpdated, AddressOf TextureUpdatedEventCach
        If param1.ParameterType = EffectParameterType.Texture Or _
             param1.ParameterType = EffectParameterType.Texture2D Then
            If Not param1.ParameterValue Is Nothing Then
                TP.Texture = DirectCast(param1.ParameterValue, Texture)
            Else
                param1.ParameterValue = Texture.CreateNewTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Format.Unknown, Microsoft.DirectX.Direct3D.Filter.Linear, "Unknamed")
                TP.Texture = DirectCast(param1.ParameterValue, ITextureResource)
            End If
            TP.ShowDialog()
        End If
        ' The handler is removed before Dispose, so the disposed tool no longer calls back into
        ' this editor.
        RemoveHandler TP.TextureUpdated, AddressOf TextureUpdatedEventCach
        TP.Dispose()
        TP = Nothing
        PictureBox1.Refresh()
        RaiseEvent ParameterChanged(Me.param1)
    End Sub
    ''' <summary>
    ''' Like the double-click, but it also covers 3D, TextureLoader, Texture1D and cube. An empty 2D
    ''' value starts from InitializeEmptyTexture. A 3D or loader type opens only when a value
    ''' exists. A missing cube value gives the tool a new 512 cube texture that reaches param1 only
    ''' through TextureUpdated.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim TP As New TextureTool
        AddHandler TP.TextureUpdated, AddressOf TextureUpdatedEventCach
        If param1.ParameterType = EffectParameterType.Texture Or _
         param1.ParameterType = EffectParameterType.Texture2D Then
            If Not param1.ParameterValue Is Nothing Then
                TP.Texture = DirectCast(param1.ParameterValue, Texture)
            Else
                param1.ParameterValue = Texture.InitializeEmptyTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, "Unknamed")
                TP.Texture = DirectCast(param1.ParameterValue, ITextureResource)
            End If
            TP.ShowDialog()
        ElseIf param1.ParameterType = EffectParameterType.Texture3D Or param1.ParameterType = EffectParameterType.TextureLoader Then
            If Not param1.ParameterValue Is Nothing Then
                TP.Texture = DirectCast(param1.ParameterValue, VolumeTexture)
                TP.ShowDialog()
            End If
        ElseIf param1.ParameterType = EffectParameterType.Texture1D Or param1.ParameterType = EffectParameterType.TextureCube Then
            If Not param1.ParameterValue Is Nothing Then
                TP.Texture = DirectCast(param1.ParameterValue, CubeTexture)
            Else
                TP.Texture = New Nimbus.CubeTexture(Microsoft.DirectX.Direct3D.Format.X8R8G8B8, 512, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed)
            End If
            TP.ShowDialog()
        End If
        RemoveHandler TP.TextureUpdated, AddressOf TextureUpdatedEventCach
        TP.Dispose()
        TP = Nothing
        PictureBox1.Refresh()
        RaiseEvent ParameterChanged(Me.param1)
    End Sub
    ''' <summary>
    ''' Writes the object the grid edited back to the parameter, which is how a null value replaced
    ''' by the grid's fresh vector or matrix becomes the parameter's value.
    ''' </summary>
    Private Sub PropertyGrid1_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)
        param1.ParameterValue = PropertyGrid1.SelectedObject
        RaiseEvent ParameterChanged(param1)
    End Sub
    ''' <summary>
    ''' Attaches the four change handlers; Load calls this, and nothing else does, so each is
    ''' attached once per Load.
    ''' </summary>
    Private Sub AddAppropiateHandlersFix()
        AddHandler PropertyGrid1.PropertyValueChanged, AddressOf PropertyGrid1_PropertyValueChanged
        AddHandler TrackBar1.Scroll, AddressOf TrackBar1_Scroll
        AddHandler NumericUpDown1.ValueChanged, AddressOf NumericUpDown1_ValueChanged
        AddHandler CheckBox1.CheckedChanged, AddressOf CheckBox1_CheckedChanged
    End Sub
End Class
