' Stand-in for Managed DirectX 9: the enumerations of sprites and fonts that this program uses.
Namespace Microsoft.DirectX.Direct3D

    <Flags()> Public Enum SpriteFlags
        None = 0
        AlphaBlend = 16
    End Enum

    <Flags()> Public Enum DrawTextFormat
        None = 0
    End Enum

End Namespace
