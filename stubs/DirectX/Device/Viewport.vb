' Stand-in for Managed DirectX 9: Viewport, the render area and depth range, kept as set.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Structure Viewport
        Public X As Integer
        Public Y As Integer
        Public Width As Integer
        Public Height As Integer
        Public MinZ As Single
        Public MaxZ As Single
    End Structure

End Namespace
