Imports System.Drawing.Drawing2D

''' <summary>
''' The parts of ColorControl that its other file calls and does not hold: the colour wheel's
''' construction over the three placeholder panels, the brightness pointer, the bar handlers, the
''' mouse on the wheel, the Color setter's work and the three sizes the expand buttons switch
''' between.
''' </summary>
Partial Public Class ColorControl

    ' True while code, not the user, moves the bars.
    Private UpdatingBars As Boolean

    ''' <summary>
    ''' Makes the wheel over the placeholder panels, which it then paints in their place, and
    ''' works out the collapsed (title and selected colour), partial (with the bars) and expanded
    ''' (with the wheel) sizes. Does nothing once the wheel exists.
    ''' </summary>
    Private Sub EnsureColorWheel()
        If myColorWheel IsNot Nothing Then Exit Sub
        myColorWheel = New ColorWheel(ColorPickerPanel.Bounds, BrightnessPanel.Bounds, SelectedColorPanel.Bounds)
        myColorWheel.SetAlpha(CByte(ABar.Value))
        ColorPickerPanel.Visible = False
        BrightnessPanel.Visible = False
        SelectedColorPanel.Visible = False
        SmallSize = New Size(Me.Width, SelectedColorPanel.Bottom + 4)
        MediumSize = New Size(Me.Width, ColorPickerPanel.Top - 4)
        BigSize = New Size(Me.Width, ColorPickerPanel.Bottom + 8)
    End Sub

    ' What the Color setter does: the bars, the labels and the wheel take the colour.
    Private Sub SetColor(ByVal value As Color)
        EnsureColorWheel()
        RGB = New ColorHandler.RGB(value.A, value.R, value.G, value.B)
        HSV = ColorHandler.RGBtoHSV(RGB)
        UpdatingBars = True
        SetRGB(RGB)
        SetHSV(HSV)
        UpdatingBars = False
        myColorWheel.SetAlpha(value.A)
        myColorWheel.SetColor(HSV)
        changeType = ChangeStyle.RGB
        Me.Invalidate()
    End Sub

    Private Sub HandleHSVScroll(ByVal sender As Object, ByVal e As ScrollEventArgs)
        changeType = ChangeStyle.HSV
        HSV = New ColorHandler.HSV(HueBar.Value, SaturationBar.Value, BrightnessBar.Value)
        RGB = ColorHandler.HSVtoRGB(HSV)
        RGB.Alpha = ABar.Value
        UpdatingBars = True
        SetRGB(RGB)
        UpdatingBars = False
        SetHSVLabels(HSV)
        Me.Invalidate()
    End Sub

    Private Sub ABar_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Bars set by code, or by the wheel while the mouse drags on it, need no reply.
        If UpdatingBars OrElse changeType = ChangeStyle.MouseMove Then Exit Sub
        changeType = ChangeStyle.RGB
        RGB = New ColorHandler.RGB(ABar.Value, RBar.Value, GBar.Value, BBar.Value)
        HSV = ColorHandler.RGBtoHSV(RGB)
        UpdatingBars = True
        SetHSV(HSV)
        UpdatingBars = False
        SetRGBLabels(RGB)
        EnsureColorWheel()
        myColorWheel.SetAlpha(CByte(ABar.Value))
        Me.Invalidate()
    End Sub

    Private Sub ColorControl_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseDown
        If e.Button <> MouseButtons.Left Then Exit Sub
        changeType = ChangeStyle.MouseMove
        selectedPoint = e.Location
        Me.Invalidate()
    End Sub

    Private Sub ColorControl_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseMove
        If e.Button <> MouseButtons.Left OrElse changeType <> ChangeStyle.MouseMove Then Exit Sub
        selectedPoint = e.Location
        Me.Invalidate()
    End Sub

    Private Sub ColorControl_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Me.MouseUp
        If myColorWheel Is Nothing Then Exit Sub
        myColorWheel.SetMouseUp()
        changeType = ChangeStyle.None
    End Sub

    Partial Private Class ColorWheel

        ''' <summary>
        ''' The wheel fills colorRectangle, the brightness bar brightnessRectangle, and the selected
        ''' colour is shown in selectedColorRectangle (all in the control's coordinates).
        ''' </summary>
        Public Sub New(ByVal colorRectangle As Rectangle, ByVal brightnessRectangle As Rectangle, ByVal selectedColorRectangle As Rectangle)
            Me.colorRectangle = colorRectangle
            Me.brightnessRectangle = brightnessRectangle
            Me.selectedColorRectangle = selectedColorRectangle
            radius = Math.Min(colorRectangle.Width, colorRectangle.Height) \ 2
            centerPoint = New Point(colorRectangle.X + radius, colorRectangle.Y + radius)
            colorPoint = centerPoint
            Using Circle As New GraphicsPath
                Circle.AddEllipse(colorRectangle)
                colorRegion = New Region(Circle)
            End Using
            ' The pointer right of the bar can be grabbed too.
            brightnessRegion = New Region(New Rectangle(brightnessRectangle.X, brightnessRectangle.Y, brightnessRectangle.Width + 10, brightnessRectangle.Height))
            brightnessMin = brightnessRectangle.Top
            brightnessMax = brightnessRectangle.Bottom
            brightnessX = brightnessRectangle.Right
            brightnessScaling = 255 / (brightnessMax - brightnessMin)
            brightnessPoint = New Point(brightnessX, brightnessMin)
            brightness = 255
            AlphaValue = 255
            CreateGradient()
        End Sub

        ''' <summary>
        ''' Takes the colour without drawing, so Color returns it before the next paint.
        ''' </summary>
        Public Sub SetColor(ByVal pHSV As ColorHandler.HSV)
            HSV = pHSV
            CalcCoordsAndUpdate(pHSV)
            selectedColor = Color.FromArgb(AlphaValue, selectedColor.R, selectedColor.G, selectedColor.B)
        End Sub

        ' A small triangle right of the brightness bar, pointing at the brightness.
        Private Sub DrawBrightnessPointer(ByVal pt As Point)
            g.FillPolygon(Brushes.Black, New Point() {pt, New Point(pt.X + 7, pt.Y - 5), New Point(pt.X + 7, pt.Y + 5)})
        End Sub

    End Class

End Class
