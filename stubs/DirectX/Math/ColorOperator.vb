' Stand-in for Managed DirectX 9: Direct3D.ColorOperator, the D3DXColor helpers on packed ARGB colours, computed as D3DX does
' (channels taken to 0..1, combined, then clamped and rounded back to 0..255).
Namespace Microsoft.DirectX.Direct3D

    Partial Public NotInheritable Class ColorOperator
        Private Sub New()
        End Sub

        ' D3DXColorAdd: channel by channel, alpha included.
        Public Shared Function Add(ByVal c1 As Integer, ByVal c2 As Integer) As Integer
            Dim a As ColorValue = ColorValue.FromArgb(c1), b As ColorValue = ColorValue.FromArgb(c2)
            Return New ColorValue(a.Red + b.Red, a.Green + b.Green, a.Blue + b.Blue, a.Alpha + b.Alpha).ToArgb()
        End Function

        ' D3DXColorSubtract: c1 - c2 channel by channel, alpha included.
        Public Shared Function Subtract(ByVal c1 As Integer, ByVal c2 As Integer) As Integer
            Dim a As ColorValue = ColorValue.FromArgb(c1), b As ColorValue = ColorValue.FromArgb(c2)
            Return New ColorValue(a.Red - b.Red, a.Green - b.Green, a.Blue - b.Blue, a.Alpha - b.Alpha).ToArgb()
        End Function

        ' D3DXColorLerp: c1 + s (c2 - c1), alpha included.
        Public Shared Function Lerp(ByVal c1 As Integer, ByVal c2 As Integer, ByVal s As Single) As Integer
            Dim a As ColorValue = ColorValue.FromArgb(c1), b As ColorValue = ColorValue.FromArgb(c2)
            Return New ColorValue(a.Red + s * (b.Red - a.Red), a.Green + s * (b.Green - a.Green), a.Blue + s * (b.Blue - a.Blue), a.Alpha + s * (b.Alpha - a.Alpha)).ToArgb()
        End Function

        ' D3DXColorAdjustContrast: 0.5 + s (channel - 0.5); alpha is kept.
        Public Shared Function AdjustContrast(ByVal c As Integer, ByVal s As Single) As Integer
            Dim a As ColorValue = ColorValue.FromArgb(c)
            Return New ColorValue(0.5F + s * (a.Red - 0.5F), 0.5F + s * (a.Green - 0.5F), 0.5F + s * (a.Blue - 0.5F), a.Alpha).ToArgb()
        End Function

        ' D3DXColorAdjustSaturation: grey + s (channel - grey), grey = 0.2125 r + 0.7154 g + 0.0721 b; alpha is kept.
        Public Shared Function AdjustSaturation(ByVal c As Integer, ByVal s As Single) As Integer
            Dim a As ColorValue = ColorValue.FromArgb(c)
            Dim grey As Single = a.Red * 0.2125F + a.Green * 0.7154F + a.Blue * 0.0721F
            Return New ColorValue(grey + s * (a.Red - grey), grey + s * (a.Green - grey), grey + s * (a.Blue - grey), a.Alpha).ToArgb()
        End Function
    End Class

End Namespace
