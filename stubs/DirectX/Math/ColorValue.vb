' Stand-in for Managed DirectX 9: Microsoft.DirectX.Direct3D.ColorValue, a colour of four Single components (0 to 1).
Namespace Microsoft.DirectX.Direct3D

    <Serializable()> Partial Public Structure ColorValue
        Public Red As Single
        Public Green As Single
        Public Blue As Single
        Public Alpha As Single

        Public Sub New(ByVal r As Single, ByVal g As Single, ByVal b As Single)
            Me.New(r, g, b, 1.0F)
        End Sub

        Public Sub New(ByVal r As Single, ByVal g As Single, ByVal b As Single, ByVal a As Single)
            Red = r : Green = g : Blue = b : Alpha = a
        End Sub

        ' Each 0..255 channel of the colour scaled into 0..1.
        Public Shared Function FromColor(ByVal color As System.Drawing.Color) As ColorValue
            Return New ColorValue(color.R / 255.0F, color.G / 255.0F, color.B / 255.0F, color.A / 255.0F)
        End Function

        Public Shared Function FromArgb(ByVal color As Integer) As ColorValue
            Return FromColor(System.Drawing.Color.FromArgb(color))
        End Function

        ' Packs into 32-bit ARGB as D3DXCOLOR does: each channel clamped to 0..1, scaled to 255 and rounded;
        ' a channel that is not a number (a lerp by an infinite amount) packs as 0.
        Public Function ToArgb() As Integer
            Return (CInt(ToByte(Alpha)) << 24) Or (CInt(ToByte(Red)) << 16) Or (CInt(ToByte(Green)) << 8) Or ToByte(Blue)
        End Function

        Private Shared Function ToByte(ByVal value As Single) As Integer
            If value >= 1 Then Return 255
            If Not value > 0 Then Return 0
            Return CInt(Math.Floor(value * 255.0F + 0.5F))
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("Red: {0} Green: {1} Blue: {2} Alpha: {3}", Red, Green, Blue, Alpha)
        End Function
    End Structure

End Namespace
