' Provides a collapsible color picker: a hue/saturation wheel with a brightness bar, plus
' RGB/alpha and HSV scroll bars with value labels. The nested ColorWheel paints the wheel into a
' given Graphics and turns a mouse point, an HSV value or an RGB value into a selected color. It
' then raises ColorChanged with both RGB and HSV, and the control's handler copies them onto the
' bars and labels, keeping the current alpha bar value. ColorHandler converts between the 0–255
' HSV scale and RGB, and ColorChangedEventArgs carries both results. The paint handler picks a
' Draw overload from changeType, and two buttons toggle among three stored sizes.
Imports System.Drawing.Drawing2D

Public Class ColorControl

    ''' <summary>
    ''' The three layout sizes chosen by ColorControl_Resize, which keeps all three widths equal to
    ''' the control's current width.
    ''' </summary>
    Private SmallSize As Size
    Private MediumSize As Size
    Private BigSize As Size
    ''' <summary>
    ''' Decides which Draw overload the paint handler uses: HSV or RGB redraw from the stored
    ''' values, while MouseMove and None use selectedPoint.
    ''' </summary>
    Private changeType As ChangeStyle
    ''' <summary>
    ''' Last mouse point handed to the wheel on paint; an empty point never starts a new click
    ''' classification in ColorWheel.Draw.
    ''' </summary>
    Private selectedPoint As Point


    ''' <summary>
    ''' WithEvents lets myColorWheel_ColorChanged receive the wheel's ColorChanged notifications.
    ''' </summary>
    Private WithEvents myColorWheel As ColorWheel

    Private Enum ChangeStyle
        MouseMove
        RGB
        HSV
        None
    End Enum
    ''' <summary>
    ''' Values drawn when changeType is RGB or HSV.
    ''' </summary>
    Private RGB As ColorHandler.RGB
    Private HSV As ColorHandler.HSV

    Public Sub New()
        InitializeComponent()
        ' Scroll fires only when the user moves a bar, so SetHSV writing HueBar and the others
        ' does not re-enter HandleHSVScroll; ValueChanged fires for programmatic changes too, so
        ' SetRGB also triggers ABar_ValueChanged.
        AddHandler HueBar.Scroll, AddressOf HandleHSVScroll
        AddHandler SaturationBar.Scroll, AddressOf HandleHSVScroll
        AddHandler BrightnessBar.Scroll, AddressOf HandleHSVScroll
        AddHandler RBar.ValueChanged, AddressOf ABar_ValueChanged
        AddHandler BBar.ValueChanged, AddressOf ABar_ValueChanged
        AddHandler GBar.ValueChanged, AddressOf ABar_ValueChanged
        AddHandler ABar.ValueChanged, AddressOf ABar_ValueChanged
    End Sub

    ReadOnly Property ExpandedSize() As Size
        Get
            EnsureColorWheel()
            Return BigSize
        End Get
    End Property
    ReadOnly Property PartialExpandedSize() As Size
        Get
            Return MediumSize
        End Get
    End Property

    Private Sub SetRGBLabels(ByVal pRGB As ColorHandler.RGB)
        RefreshText(ALabel, "A: " & pRGB.Alpha.ToString)
        RefreshText(RLabel, "R: " & pRGB.Red.ToString)
        RefreshText(GLabel, "G: " & pRGB.Green.ToString)
        RefreshText(BLabel, "B: " & pRGB.Blue.ToString)
    End Sub

    Private Sub SetHSVLabels(ByVal pHSV As ColorHandler.HSV)
        RefreshText(HueLabel, "H: " & pHSV.Hue.ToString)
        RefreshText(SaturationLabel, "S: " & pHSV.Saturation.ToString)
        RefreshText(BrightnessLabel, "B: " & pHSV.Value.ToString)
    End Sub

    ''' <summary>
    ''' Each assignment goes through HScrollBar.Value, which throws if the number is outside the
    ''' bar's Minimum–Maximum range; the labels then show the same values as text.
    ''' </summary>
    Private Sub SetRGB(ByVal pRGB As ColorHandler.RGB)
        RefreshValue(ABar, pRGB.Alpha)
        RefreshValue(RBar, pRGB.Red)
        RefreshValue(BBar, pRGB.Blue)
        RefreshValue(GBar, pRGB.Green)
        SetRGBLabels(pRGB)
    End Sub

    Private Sub SetHSV(ByVal pHSV As ColorHandler.HSV)
        RefreshValue(HueBar, pHSV.Hue)
        RefreshValue(SaturationBar, pHSV.Saturation)
        RefreshValue(BrightnessBar, pHSV.Value)
        SetHSVLabels(pHSV)
    End Sub

    Private Shared Sub RefreshValue(ByVal hsb As HScrollBar, ByVal Value As Integer)
        hsb.Value = Value
    End Sub

    Private Shared Sub RefreshText(ByVal lbl As Label, ByVal Value As String)
        lbl.Text = Value.ToString
    End Sub

    ''' <summary>
    ''' Reads the wheel's selectedColor, which carries the alpha applied in UpdateDisplay; setting
    ''' goes through SetColor.
    ''' </summary>
    Public Property Color() As Color
        Get
            Return myColorWheel.Color
        End Get
        Set(ByVal value As Color)
            SetColor(value)
        End Set
    End Property

    ''' <summary>
    ''' ColorHandler always reports Alpha 255, so the alpha is taken from ABar instead; the RGB
    ''' bars' ValueChanged fires as these values are written.
    ''' </summary>
    Private Sub myColorWheel_ColorChanged(ByVal sender As Object, ByVal e As ColorChangedEventArgs) Handles myColorWheel.ColorChanged
        Dim eventRGB As ColorHandler.RGB = e.RGB
        eventRGB.Alpha = ABar.Value
        SetRGB(eventRGB)
        SetHSV(e.HSV)
    End Sub


    ''' <summary>
    ''' Every paint redraws the whole wheel; the point overload also raises ColorChanged, so a
    ''' repaint can refresh the bars and labels.
    ''' </summary>
    Private Sub ColorControl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        EnsureColorWheel()

        Select Case changeType
            Case ChangeStyle.HSV
                myColorWheel.Draw(e.Graphics, HSV)

            Case ChangeStyle.RGB
                myColorWheel.Draw(e.Graphics, RGB)

            Case ChangeStyle.MouseMove
                myColorWheel.Draw(e.Graphics, selectedPoint)

            Case ChangeStyle.None
                myColorWheel.Draw(e.Graphics, selectedPoint)

        End Select

    End Sub


    ''' <summary>
    ''' The image index doubles as the collapsed/expanded flag read by ColorControl_Resize, which is
    ''' called right after to apply the new size.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Button1.ImageIndex = 0 Then
            Button1.ImageIndex = 1
        Else
            Button1.ImageIndex = 0

        End If
        ColorControl_Resize(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Picks SmallSize while Button1 shows image 0; otherwise it picks MediumSize or BigSize from
    ''' Button2's image index. Both buttons' Click handlers call it directly.
    ''' </summary>
    Private Sub ColorControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs)


        ' Syncing the widths first means switching modes never changes the width, only the height
        ' that each stored size carries.
        If Me.Width <> SmallSize.Width Then
            SmallSize.Width = Me.Width
            MediumSize.Width = Me.Width
            BigSize.Width = Me.Width
        End If

        If Button1.ImageIndex = 0 Then
            Me.Size = SmallSize
        Else
            If Button2.ImageIndex = 0 Then
                Me.Size = MediumSize
            Else
                Me.Size = BigSize
            End If
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button2.Click
        If Button2.ImageIndex = 0 Then
            Button2.ImageIndex = 1
        Else
            Button2.ImageIndex = 0

        End If
        ColorControl_Resize(Me, New EventArgs)
    End Sub

    ''' <summary>
    ''' Fits the control 2 pixels narrower than its parent; with no parent the designer width stays.
    ''' </summary>
    Private Sub ColorControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Me.Parent IsNot Nothing Then
            Me.Width = Me.Parent.Width - 2
        End If
    End Sub

    ''' <summary>
    ''' Goes through the Color property, so Color.Empty reaches SetColor like any other value.
    ''' </summary>
    Private Sub DelImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelImage.Click
        Color = Drawing.Color.Empty
    End Sub

    Partial Private Class ColorWheel : Implements IDisposable

        ''' <summary>
        ''' Drawing target for the helpers; each Draw overload replaces it with the Graphics it is
        ''' given.
        ''' </summary>
        Private g As Graphics
        ''' <summary>
        ''' Hit-test areas used by the point overload of Draw to classify a new click.
        ''' </summary>
        Private colorRegion As Region
        Private brightnessRegion As Region

        ''' <summary>
        ''' Pre-rendered hue/saturation disc from CreateGradient, drawn into colorRectangle on every
        ''' UpdateDisplay.
        ''' </summary>
        Private colorImage As Bitmap

        ''' <summary>
        ''' Alpha applied to selectedColor in UpdateDisplay; the HSV math itself produces opaque
        ''' colors.
        ''' </summary>
        Private AlphaValue As Byte


        Event ColorChanged(ByVal sender As Object, ByVal e As ColorChangedEventArgs)

        ''' <summary>
        ''' RGB and HSV are structures, so handlers receive copies and cannot alter the wheel's own
        ''' values.
        ''' </summary>
        Protected Overridable Sub OnColorChanged(ByVal pRGB As ColorHandler.RGB, ByVal pHSV As ColorHandler.HSV)
            Dim ByValDataEventArgs As New ColorChangedEventArgs(pRGB, pHSV)
            RaiseEvent ColorChanged(Me, ByValDataEventArgs)

        End Sub

#Region "Variables that control drawing"


        ''' <summary>
        ''' Tracks click versus drag; once a click is classified, that mode holds until SetMouseUp,
        ''' so dragging outside the wheel still edits hue and saturation.
        ''' </summary>
        Private currentState As MouseState
        Private Const DEGREES_PER_RADIAN As Double = 180 / Math.PI
        ''' <summary>
        ''' Number of rim points and matching surround colors used to build the wheel gradient.
        ''' </summary>
        Private Const COLOR_COUNT As Integer = 1536

        ' Data that changes when the control is resized. 
        Private centerPoint As Point
        Private radius As Integer
        Private colorRectangle As Rectangle
        Private brightnessRectangle As Rectangle
        Private selectedColorRectangle As Rectangle
        Private brightnessX As Integer
        ''' <summary>
        ''' Converts pixels above brightnessMax into a brightness value; CalcBrightnessPoint divides
        ''' by it to go back.
        ''' </summary>
        Private brightnessScaling As Double

        ' Data that changes as the cursor moves.
        Private selectedColor, fullColor As Color
        Private RGB As ColorHandler.RGB
        Private HSV As ColorHandler.HSV
        Private colorPoint, brightnessPoint As Point
        Private brightness As Integer
        Private brightnessMin, brightnessMax As Integer

#End Region

        Public Enum MouseState
            MouseUp
            ClickOnColor            ' Mouse clicked in color wheel.
            DragInColor             ' Clicked in color wheel, now dragging.
            ClickOnBrightness       ' Mouse clicked in brightness bar.
            DragInBrightness        ' Clicked in brightness bar, now dragging.
            ClickOutsideRegion      ' Clicked outside color or brightness regions.
            DragOutsideRegion       ' Clicked outside region, now dragging.
        End Enum

        Public ReadOnly Property Color() As Color
            Get
                Return selectedColor
            End Get
        End Property

        ''' <summary>
        ''' Returns the state machine to MouseUp; until then the point overload of Draw treats each
        ''' new point as a drag in the area first clicked.
        ''' </summary>
        Public Sub SetMouseUp()
            currentState = MouseState.MouseUp
        End Sub

        Private Sub Dispose() Implements System.IDisposable.Dispose
            If colorImage IsNot Nothing Then colorImage.Dispose()
            If colorRegion IsNot Nothing Then colorRegion.Dispose()
            If brightnessRegion IsNot Nothing Then brightnessRegion.Dispose()
            If g IsNot Nothing Then g.Dispose()
        End Sub


        ''' <summary>
        ''' Both pointers are positioned from the HSV value before drawing, so they match the value
        ''' handed in.
        ''' </summary>
        Public Sub Draw(ByVal graph As Graphics, ByVal pHSV As ColorHandler.HSV)
            g = graph
            HSV = pHSV

            CalcCoordsAndUpdate(HSV)
            UpdateDisplay()
        End Sub

        Public Sub Draw(ByVal graph As Graphics, ByVal pRGB As ColorHandler.RGB)
            g = graph
            ' The alpha of pRGB is ignored; only red, green and blue feed the conversion.
            HSV = ColorHandler.RGBtoHSV(pRGB)
            CalcCoordsAndUpdate(HSV)
            UpdateDisplay()
        End Sub
        ''' <summary>
        ''' Classifies a fresh click, updates HSV from the clamped point, raises ColorChanged, and
        ''' only then moves the pointers and redraws.
        ''' </summary>
        Public Sub Draw(ByVal graph As Graphics, ByVal mousePoint As Point)

            Dim degrees As Integer
            Dim vector As Point
            Dim dist As Double

            ' The new pointer positions, committed only after ColorChanged has been raised.
            Dim newColorPoint As Point = colorPoint
            Dim newBrightnessPoint As Point = brightnessPoint
            g = graph
            ' A click is classified only from MouseUp with a non-empty point; later calls reuse
            ' the stored state, so an empty point neither starts nor ends a drag.
            If currentState = MouseState.MouseUp AndAlso Not mousePoint.IsEmpty Then
                If colorRegion.IsVisible(mousePoint) Then
                    currentState = MouseState.ClickOnColor
                ElseIf brightnessRegion.IsVisible(mousePoint) Then
                    currentState = MouseState.ClickOnBrightness
                Else
                    currentState = MouseState.ClickOutsideRegion
                End If
            End If

            ' Outside-region states match neither case: HSV stays unchanged, but ColorChanged is
            ' still raised with the current values.
            Select Case currentState
                Case MouseState.ClickOnBrightness, MouseState.DragInBrightness
                    Dim pt As Point = mousePoint


                    ' Clamping keeps the pointer on the bar, so brightness ranges from 0 at
                    ' brightnessMax up to its largest value at brightnessMin.
                    If pt.Y < brightnessMin Then
                        pt.Y = brightnessMin
                    ElseIf pt.Y > brightnessMax Then
                        pt.Y = brightnessMax
                    End If

                    newBrightnessPoint = New Point(brightnessX, pt.Y)
                    ' Pixels above the bar's bottom times brightnessScaling; the bottom of the bar
                    ' gives 0.
                    brightness = CInt((brightnessMax - pt.Y) * brightnessScaling)

                    HSV.Value = brightness
                    RGB = ColorHandler.HSVtoRGB(HSV)

                Case MouseState.ClickOnColor, MouseState.DragInColor
                    newColorPoint = mousePoint 'where to draw the next cursor

                    ' Offset from the wheel center in screen coordinates, where Y grows downward;
                    ' CalcDegrees flips this so angles increase counterclockwise.
                    vector = New Point(mousePoint.X - centerPoint.X, mousePoint.Y - centerPoint.Y)
                    degrees = CalcDegrees(vector)

                    ' Distance as a fraction of the radius, e.g. 25 pixels on a 50-pixel radius
                    ' gives 0.5, so saturation becomes CInt(127.5) = 128 under banker's rounding.
                    dist = Math.Sqrt(vector.X * vector.X + vector.Y * vector.Y) / radius

                    ' A drag, or a click on colorRegion's edge pixels, can land past the rim:
                    ' there saturation is held at 255 and the pointer is pinned to the edge.
                    If dist > 1 Then
                        dist = 1
                        newColorPoint = GetPoint(degrees, radius, centerPoint)
                    End If

                    ' Maps 0–360 degrees onto the 0–255 hue scale, e.g. 180 degrees gives 127.5,
                    ' which rounds to 128.
                    HSV.Hue = CInt(degrees * 255 / 360)
                    HSV.Saturation = CInt(dist * 255)
                    HSV.Value = brightness

                    RGB = ColorHandler.HSVtoRGB(HSV)
                    ' Same hue and saturation at full value, used as the top color of the
                    ' brightness gradient.
                    fullColor = ColorHandler.HSVtoColor(HSV.Hue, HSV.Saturation, 255)
            End Select

            ' Opaque at this point; UpdateDisplay adds AlphaValue.
            selectedColor = ColorHandler.HSVtoColor(HSV)


            OnColorChanged(RGB, HSV)

            ' Moving from Click to Drag after the event means the region test runs only once per
            ' press.
            Select Case currentState
                Case MouseState.ClickOnBrightness
                    currentState = MouseState.DragInBrightness
                Case MouseState.ClickOnColor
                    currentState = MouseState.DragInColor
                Case MouseState.ClickOutsideRegion
                    currentState = MouseState.DragOutsideRegion
            End Select
            colorPoint = newColorPoint
            brightnessPoint = newBrightnessPoint
            UpdateDisplay()

        End Sub

        ''' <summary>
        ''' Inverse of the brightness formula in Draw: value 0 lands on brightnessMax, and higher
        ''' values move the pointer up.
        ''' </summary>
        Private Function CalcBrightnessPoint(ByVal colorbrightness As Integer) As Point
            Return New Point(brightnessX, CInt(brightnessMax - colorbrightness / brightnessScaling))
        End Function
        Public Sub SetAlpha(ByVal Alpha As Byte)
            AlphaValue = Alpha
        End Sub


        ''' <summary>
        ''' The wheel image, swatch and gradient are drawn before the pointers, so the pointers stay
        ''' on top.
        ''' </summary>
        Private Sub UpdateDisplay()
            Dim br As Brush = Nothing

            Try

                ' Rebuilds the color with AlphaValue, so the swatch and the Color property both
                ' carry the alpha.
                selectedColor = Color.FromArgb(AlphaValue, selectedColor.R, selectedColor.G, selectedColor.B)

                br = New SolidBrush(selectedColor)

                g.DrawImage(colorImage, colorRectangle)

                g.FillRectangle(br, selectedColorRectangle)
                DrawLinearGradient(fullColor)

                DrawColorPointer(colorPoint)
                DrawBrightnessPointer(brightnessPoint)
            Finally
                If br IsNot Nothing Then br.Dispose()
            End Try

        End Sub

        ''' <summary>
        ''' Reverse of the mouse mapping: hue 128 becomes about 180.7 degrees, and saturation 255
        ''' puts the pointer on the rim.
        ''' </summary>
        Private Sub CalcCoordsAndUpdate(ByVal pHSV As ColorHandler.HSV)
            colorPoint = GetPoint(pHSV.Hue / 255 * 360, pHSV.Saturation / 255 * radius, centerPoint)
            brightnessPoint = CalcBrightnessPoint(pHSV.Value)
            brightness = pHSV.Value
            selectedColor = ColorHandler.HSVtoColor(pHSV)
            RGB = ColorHandler.HSVtoRGB(pHSV)
            fullColor = ColorHandler.HSVtoColor(pHSV.Hue, pHSV.Saturation, 255)
        End Sub

        Private Sub DrawLinearGradient(ByVal TopColor As Color)
            Dim br As LinearGradientBrush = Nothing

            Try
                br = New LinearGradientBrush(brightnessRectangle, TopColor, Color.Black, LinearGradientMode.Vertical)

                g.FillRectangle(br, brightnessRectangle)
            Finally
                If br IsNot Nothing Then br.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Angle counterclockwise from the positive X axis with Y pointing down, e.g. (10,-10)
        ''' gives 45 and (-10,-10) gives 135; when X is zero it returns 270 below the center and 90
        ''' otherwise, including at the center itself.
        ''' </summary>
        Private Shared Function CalcDegrees(ByVal pt As Point) As Integer
            Dim degrees As Integer

            If pt.X = 0 Then
                If pt.Y > 0 Then
                    degrees = 270
                Else
                    degrees = 90
                End If
            Else
                ' Atan covers only -90 to 90, so a negative X adds 180, and the final Mod folds
                ' negatives into 0–359, e.g. (10,10) gives -45, then 315.
                degrees = CInt(-Math.Atan(pt.Y / pt.X) * DEGREES_PER_RADIAN)
                If pt.X < 0 Then
                    degrees = degrees + 180
                End If
                degrees = (degrees + 360) Mod 360
            End If
            Return degrees
        End Function

        ''' <summary>
        ''' Renders the wheel once into colorImage as a path gradient through COLOR_COUNT rim points
        ''' with white at the center, so saturation grows with distance and hue follows angle.
        ''' </summary>
        Private Sub CreateGradient()
            Dim br As PathGradientBrush = Nothing
            ' A local Graphics on the bitmap that shadows the field, so disposing it here leaves
            ' the target set by Draw untouched.
            Dim g As Graphics = Nothing

            Try
                ' Points are centered at (radius, radius) in bitmap coordinates, because the
                ' bitmap is later drawn into colorRectangle.
                br = New PathGradientBrush(GetPoints(radius, New Point(radius, radius)))
                br.CenterColor = Color.White
                br.CenterPoint = New PointF(radius, radius)
                br.SurroundColors = GetColors()

                colorImage = New Bitmap(colorRectangle.Width, colorRectangle.Height,
                    Imaging.PixelFormat.Format32bppArgb)

                g = Graphics.FromImage(colorImage)
                ' The ellipse clips the gradient to a disc; the corners of the new 32bpp ARGB
                ' bitmap stay transparent.
                g.FillEllipse(br, 0, 0, colorRectangle.Width, colorRectangle.Height)

            Finally
                If br IsNot Nothing Then br.Dispose()
                If g IsNot Nothing Then g.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Integer division gives each hue byte about six neighbouring entries, e.g. indices 0–6
        ''' give 0, index 7 gives 1, and index 1535 gives 254.
        ''' </summary>
        Private Shared Function GetColors() As Color()
            Dim colors(COLOR_COUNT - 1) As Color

            For index As Integer = 0 To COLOR_COUNT - 1
                colors(index) = ColorHandler.HSVtoColor(index * 255 \ COLOR_COUNT, 255, 255)
            Next
            Return colors
        End Function

        ''' <summary>
        ''' Points step 360/1536 = 0.234375 degrees in the same order as GetColors, pairing each rim
        ''' point with its hue; CalcDegrees uses the same orientation, so a click reads back the hue
        ''' painted there.
        ''' </summary>
        Private Shared Function GetPoints(ByVal pradius As Double, ByVal pcenterPoint As Point) As Point()
            Dim points(COLOR_COUNT - 1) As Point
            For index As Integer = 0 To COLOR_COUNT - 1
                points(index) = GetPoint(index * 360 / COLOR_COUNT, pradius, pcenterPoint)
            Next
            Return points
        End Function

        ' Given a vector with an angle, returns the point along that vector that touches the edge of the circle.
        Private Shared Function GetPoint(ByVal degrees As Double, ByVal pradius As Double, ByVal pcenterPoint As Point) As Point
            ' Floor rounds toward negative infinity before CInt; e.g. 90 degrees on radius 50
            ' around (50,50) gives (50,0), the top of the wheel.
            Dim radians As Double = degrees / DEGREES_PER_RADIAN
            Dim pt As Point = New Point(CInt(pcenterPoint.X + Math.Floor(pradius * Math.Cos(radians))), _
                                        CInt(pcenterPoint.Y - Math.Floor(pradius * Math.Sin(radians))))

            Return pt
        End Function


        Private Sub DrawColorPointer(ByVal pt As Point)
            ' Outlines a 7-pixel square centered on the point.
            g.DrawRectangle(Pens.Black, pt.X - 3, pt.Y - 3, 6, 6)
        End Sub

    End Class

    ''' <summary>
    ''' Static conversions between the 0–255 HSV scale and 0–255 RGB, computed in Decimal.
    ''' </summary>
    Private Class ColorHandler
        Public Structure RGB
            Public Red As Integer
            Public Green As Integer
            Public Blue As Integer
            Public Alpha As Integer

            Public Sub New(ByVal A As Integer, ByVal R As Integer, ByVal G As Integer, ByVal B As Integer)
                Alpha = A
                Red = R
                Green = G
                Blue = B
            End Sub

            Public Overrides Function ToString() As String
                Return String.Format("({0}, {1}, {2}, {3})", Alpha, Red, Green, Blue)
            End Function

        End Structure

        ''' <summary>
        ''' All three fields use 0–255, hue included, rather than degrees or fractions.
        ''' </summary>
        Public Structure HSV
            Public Hue As Integer
            Public Saturation As Integer
            Public Value As Integer

            Public Sub New(ByVal H As Integer, ByVal S As Integer, ByVal V As Integer)
                Hue = H
                Saturation = S
                Value = V
            End Sub

            Public Overrides Function ToString() As String
                Return String.Format("({0}, {1}, {2})", Hue, Saturation, Value)
            End Function

        End Structure

        ''' <summary>
        ''' Drops alpha, because Color.FromArgb with three arguments yields an opaque color.
        ''' </summary>
        Public Shared Function HSVtoColor(ByVal HSV As HSV) As Color
            Dim RGB As RGB = HSVtoRGB(HSV)

            Return Color.FromArgb(RGB.Red, RGB.Green, RGB.Blue)
        End Function

        Public Shared Function HSVtoColor(ByVal H As Integer, ByVal S As Integer, ByVal V As Integer) As Color
            Return HSVtoColor(New HSV(H, S, V))

        End Function

        Public Shared Function HSVtoRGB(ByVal HSV As HSV) As RGB

            Dim pH, pS, pV As Decimal
            Dim hueSeg, p, q, t As Decimal
            Dim red, green, blue As Decimal
            Dim aRBG As RGB

            ' Converts the hue byte to degrees, with 255 wrapping to 0, so the top of the scale is
            ' red again.
            pH = (CDec(HSV.Hue) / 255 * 360) Mod 360
            pS = CDec(HSV.Saturation) / 255
            pV = CDec(HSV.Value) / 255

            If pS = 0 Then
                red = pV
                green = pV
                blue = pV
            Else
                Dim i As Integer
                Dim f As Decimal

                ' h = [0,360]
                hueSeg = pH / 60
                ' Finds the sector (0–5) of the hue circle, with f as the position within it, e.g.
                ' hue 43 gives 60.7 degrees, sector 1, and f about 0.012.
                i = CInt(Math.Floor(hueSeg))
                f = hueSeg - i
                p = pV * (1 - pS)
                q = pV * (1 - pS * f)
                t = pV * (1 - pS * (1 - f))

                ' With full saturation and value, hue 43 takes case 1: red is q*255, about 252,
                ' green is 255 and blue is 0.
                Select Case i
                    Case 0
                        red = pV
                        green = t
                        blue = p
                    Case 1
                        red = q
                        green = pV
                        blue = p
                    Case 2
                        red = p
                        green = pV
                        blue = t
                    Case 3
                        red = p
                        green = q
                        blue = pV
                    Case 4
                        red = t
                        green = p
                        blue = pV
                    Case 5
                        red = pV
                        green = p
                        blue = q
                End Select
            End If
            ' Alpha is fixed at 255; myColorWheel_ColorChanged replaces it with the alpha bar's
            ' value.
            aRBG.Alpha = 255
            aRBG.Red = CInt(red * 255)
            aRBG.Green = CInt(green * 255)
            aRBG.Blue = CInt(blue * 255)

            If aRBG.Red < 0 Then
                aRBG.Red = 0
            End If

            If aRBG.Green < 0 Then
                aRBG.Green = 0
            End If
            If aRBG.Blue < 0 Then
                aRBG.Blue = 0
            End If
            Return aRBG
        End Function

        ''' <summary>
        ''' Grey and black inputs give hue 0 and saturation 0; e.g. (255,128,0) gives 30.1 degrees,
        ''' stored as hue 21, with saturation and value 255.
        ''' </summary>
        Public Shared Function RGBtoHSV(ByVal RGB As RGB) As HSV
            Dim red, green, blue, hue, saturation, value, min, max, delta As Decimal

            red = CDec(RGB.Red) / 255
            green = CDec(RGB.Green) / 255
            blue = CDec(RGB.Blue) / 255

            min = Math.Min(Math.Min(red, green), blue)
            max = Math.Max(Math.Max(red, green), blue)
            value = max
            delta = max - min

            If max = 0 Or delta = 0 Then
                saturation = 0
                hue = 0
            Else
                saturation = delta / max

                If red = max Then
                    hue = (green - blue) / delta            ' Yellow/magenta
                ElseIf green = max Then
                    hue = 2 + (blue - red) / delta          ' Cyan/yellow
                Else
                    hue = 4 + (red - green) / delta         ' Magenta/yellow
                End If
            End If

            ' Converts sector units to degrees; negative results from the red sector wrap around
            ' by adding 360.
            hue = hue * 60

            If hue < 0 Then
                hue = hue + 360
            End If
            Dim HSV As New HSV(CInt(hue / 360 * 255), CInt(saturation * 255), CInt(value * 255))

            RGBtoHSV = HSV
        End Function


    End Class
    ''' <summary>
    ''' Carries one ColorChanged notification, exposing both color forms through read-only
    ''' properties.
    ''' </summary>
    Private Class ColorChangedEventArgs
        Inherits EventArgs
        Private mRGB As ColorHandler.RGB
        Private mHSV As ColorHandler.HSV
        Public Sub New(ByVal RGB As ColorHandler.RGB, ByVal HSV As ColorHandler.HSV)
            mRGB = RGB
            mHSV = HSV
        End Sub

        Public ReadOnly Property RGB() As ColorHandler.RGB
            Get
                Return mRGB
            End Get
        End Property

        Public ReadOnly Property HSV() As ColorHandler.HSV
            Get
                Return mHSV
            End Get
        End Property

    End Class

End Class
