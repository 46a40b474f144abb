' Stand-in for Managed DirectX 9: the enumerations of the texture area (D3DX image formats and filters,
' cube faces, resource types, normal-map flags), with the D3D9/D3DX numeric values.
Namespace Microsoft.DirectX.Direct3D

    Public Enum ImageFileFormat
        Bmp = 0
        Jpg = 1
        Tga = 2
        Png = 3
        Dds = 4
        Ppm = 5
        Dib = 6
        Hdr = 7
        Pfm = 8
    End Enum

    Public Enum Filter
        None = 1
        Point = 2
        Linear = 3
        Triangle = 4
        Box = 5
        MirrorU = &H10000
        MirrorV = &H20000
        MirrorW = &H40000
        Mirror = &H70000
        Dither = &H80000
    End Enum

    Public Enum CubeMapFace
        PositiveX = 0
        NegativeX = 1
        PositiveY = 2
        NegativeY = 3
        PositiveZ = 4
        NegativeZ = 5
    End Enum

    Public Enum ResourceType
        Surface = 1
        Volume = 2
        Textures = 3
        VolumeTexture = 4
        CubeTexture = 5
        VertexBuffer = 6
        IndexBuffer = 7
    End Enum

    <Flags()> Public Enum NormalMap
        None = 0
        MirrorU = &H10000
        MirrorV = &H20000
        Mirror = &H30000
        InvertSign = &H80000
        ComputeOcclusion = &H100000
    End Enum

    <Flags()> Public Enum Channel
        Red = 1
        Blue = 2
        Green = 4
        Alpha = 8
        Luminance = 16
    End Enum

End Namespace
