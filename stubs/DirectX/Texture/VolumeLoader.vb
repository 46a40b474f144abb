' Stand-in for Managed DirectX 9: VolumeLoader (D3DX volume copy), converting formats and scaling as
' PixelImage.Copy does (nearest slice in depth).
Namespace Microsoft.DirectX.Direct3D

    Partial Public NotInheritable Class VolumeLoader

        Private Sub New()
        End Sub

        Public Shared Sub FromVolume(ByVal destVolume As Volume, ByVal destBox As Box, ByVal srcVolume As Volume, ByVal srcBox As Box, ByVal filter As Filter, ByVal colorKey As Integer)
            PixelImage.Copy(destVolume.Image, destBox, srcVolume.Image, srcBox, filter, colorKey)
        End Sub

    End Class

End Namespace
