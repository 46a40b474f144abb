' Stand-in for Managed DirectX 9: the plain value structures of the texture area (surface and volume
' descriptions, boxes, image information, texture requirements).
Namespace Microsoft.DirectX.Direct3D

    Partial Public Structure SurfaceDescription
        Public Format As Format
        Public Type As ResourceType
        Public Usage As Usage
        Public Pool As Pool
        Public MultiSampleType As MultiSampleType
        Public MultiSampleQuality As Integer
        Public Width As Integer
        Public Height As Integer
    End Structure

    Partial Public Structure VolumeDescription
        Public Format As Format
        Public Type As ResourceType
        Public Usage As Usage
        Public Pool As Pool
        Public Width As Integer
        Public Height As Integer
        Public Depth As Integer
    End Structure

    Partial Public Structure Box
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
        Public Front As Integer
        Public Back As Integer
    End Structure

    Partial Public Structure LockedBox
        Public RowPitch As Integer
        Public SlicePitch As Integer
    End Structure

    Partial Public Structure ImageInformation
        Public Width As Integer
        Public Height As Integer
        Public Depth As Integer
        Public MipLevels As Integer
        Public Format As Format
        Public ResourceType As ResourceType
        Public ImageFileFormat As ImageFileFormat
    End Structure

    Partial Public Structure CubeTextureRequirements
        Public Size As Integer
        Public NumberMipLevels As Integer
        Public Format As Format
    End Structure

    Partial Public Structure VolumeTextureRequirements
        Public Width As Integer
        Public Height As Integer
        Public Depth As Integer
        Public NumberMipLevels As Integer
        Public Format As Format
    End Structure

End Namespace
