' Builds a captioned screen-space label: a generated gradient sprite as the background, text drawn
' with a one-pixel shadow, and a five-point outline. The Text and Position setters both recompute
' the text offset and the outline from the sprite's position and size, so they have to stay in
' step. Render draws the sprite, then the shadow, then the text, then the border, and draws
' nothing while the text is blank. Dispose releases the engine objects it created.
Imports Nimbus
Imports Nimbus.Nimbus2D

Public Class SelectedObjectInfo
    Implements IDisposable

    Public Sprite As Nimbus.Nimbus2D.Sprite
    Public FontText As Nimbus.Nimbus2D.Text

    Public Color As Color

    ''' <summary>
    ''' Holds the measured text rectangle from the last non-empty Text set; the Position setter
    ''' reads its height to place the text vertically.
    ''' </summary>
    Public DrawingInfo As New Drawing.Rectangle
    Public Border As ScreenSpaceLine
    Private renderstate1 As Nimbus.RenderState

    Public Overloads Property Text() As String
        Get
            Return FontText.Text
        End Get
        Set(ByVal value As String)
            ' An empty value is ignored, so the previous text and layout remain and the label is
            ' never cleared this way.
            If value <> "" Then
                FontText.Text = value

                ' The measured text sets the sprite size: a 40 by 12 text rectangle gives a 45 by
                ' 22 sprite with the text at X+2, Y+1 (12/2-5).
                DrawingInfo = FontText.GetDrawingRectangle

                Sprite.Width = DrawingInfo.Width + 5
                Sprite.Height = DrawingInfo.Height + 10

                ' The outline is a closed loop of five points, with the last repeating the first,
                ' drawn around the sprite's current position.
                Border.LinePoint(0) = New Vector2(Sprite.X, Sprite.Y)
                Border.LinePoint(1) = New Vector2(Sprite.X + Sprite.Width, Sprite.Y)
                Border.LinePoint(2) = New Vector2(Sprite.X + Sprite.Width, Sprite.Y + Sprite.Height)
                Border.LinePoint(3) = New Vector2(Sprite.X, Sprite.Y + Sprite.Height)
                Border.LinePoint(4) = New Vector2(Sprite.X, Sprite.Y)

                ' This is the same offset the Position setter uses; change both together.
                FontText.Position = New Vector2(Sprite.X + 2, Sprite.Y + DrawingInfo.Height / 2 - 5)
            End If
        End Set
    End Property
    Public Property BorderColor() As System.Drawing.Color
        Get
            Return Border.Color
        End Get
        Set(ByVal value As Drawing.Color)
            Border.Color = value
        End Set
    End Property
    ''' <summary>
    ''' The Sprite constructor receives Height before Width, in that order. Col is both the gradient
    ''' colour of the texture and the sprite's transparent colour.
    ''' </summary>
    Public Sub New(ByVal Height As Single, ByVal Width As Single, ByVal Col As Color, ByVal Font As Drawing.Font)
        Color = Col

        Dim t As New Nimbus.TextureGenerator
        t.Color1 = Color
        t.Height = Height
        t.Width = Width
        Dim generatedTexture As Texture = t.GenerateTexture(TextureGeneratorAttributes.EdgesAll, Nimbus.GradientDirection.Down)

        Sprite = New Nimbus.Nimbus2D.Sprite(generatedTexture, Height, Width)
        Sprite.TransparentColor = Color
        Sprite.Create()

        ' ForeColor already holds SystemColors.ControlText here, because field initializers run
        ' before the constructor body.
        FontText = New Nimbus.Nimbus2D.Text(Font, New Nimbus.Vector2, ForeColor)
        FontText.Create()

        Border = New ScreenSpaceLine
        Border.Create()
        Border.ClearLinePoints()
        ' The outline starts relative to the origin; the Text and Position setters later rewrite
        ' its points around the sprite's actual position.
        Border.AddPoints(New Vector2() {New Vector2(Width, 0), New Vector2(Width, Height), New Vector2(0, Height)})
        Border.Color = Col
        Border.Width = 0.5F

        renderstate1 = New Nimbus.RenderState()
    End Sub

    Public Property Position() As Nimbus.Vector2
        Get
            Return Sprite.Position.XY
        End Get
        Set(ByVal value As Nimbus.Vector2)
            ' NaN coordinates are replaced with 0 so the sprite, text and border never receive
            ' NaN.
            If Single.IsNaN(value.X) Then value.X = 0

            If Single.IsNaN(value.Y) Then
                value.Y = 0
            End If

            Sprite.Position = value
            ' Before any text is set, DrawingInfo is an empty rectangle, so the text sits at Y-5
            ' relative to the sprite.
            FontText.Position = New Nimbus.Vector2(value.X + 2, value.Y + DrawingInfo.Height / 2 - 5)

            Border.LinePoint(0) = New Nimbus.Vector2(value.X, value.Y)
            Border.LinePoint(1) = New Nimbus.Vector2(value.X + Sprite.Width, value.Y)
            Border.LinePoint(2) = New Nimbus.Vector2(value.X + Sprite.Width, value.Y + Sprite.Height)
            Border.LinePoint(3) = New Nimbus.Vector2(value.X, value.Y + Sprite.Height)
            Border.LinePoint(4) = New Nimbus.Vector2(value.X, value.Y)
        End Set
    End Property

    Public Sub Render()
        ' With blank text, nothing is drawn, including the sprite and the border.
        If Text = "" Then Exit Sub
        Sprite.Render()
        ' The text is shifted by one, drawn in ColorShadow, shifted back and drawn again in
        ' ForeColor, so the foreground lands on top of its shadow.
        FontText.Position += 1
        FontText.Render(ColorShadow)
        FontText.Position -= 1
        FontText.Render(ForeColor)
        Border.Render()
    End Sub


#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    Public ForeColor As System.Drawing.Color = SystemColors.ControlText

    Public ColorShadow As System.Drawing.Color = SystemColors.ButtonShadow


    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Each engine object is disposed only if it is not already disposed and is then set to
        ' Nothing; a second call does nothing.
        If Not Me.disposedValue Then
            If disposing Then
                If Border IsNot Nothing Then
                    If Not Border.Disposed Then Border.Dispose()
                    Border = Nothing
                End If

                If FontText IsNot Nothing Then
                    If Not FontText.Disposed Then FontText.Dispose()
                    FontText = Nothing
                End If

                If renderstate1 IsNot Nothing Then
                    renderstate1 = Nothing
                End If

                If Sprite IsNot Nothing Then
                    If Not Sprite.Disposed Then Sprite.Dispose()
                    Sprite = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Calls the managed path, which releases the border, text and sprite.
        Dispose(True)
    End Sub

#End Region

End Class
