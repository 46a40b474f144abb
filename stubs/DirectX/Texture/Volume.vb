' Stand-in for Managed DirectX 9: Volume, one level of a VolumeTexture, over the texels the texture keeps.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Volume
        Friend Image As PixelImage
        Private container As VolumeTexture

        Friend Sub New(ByVal container As VolumeTexture, ByVal image As PixelImage)
            Me.container = container
            Me.Image = image
        End Sub

        Public ReadOnly Property Description As VolumeDescription
            Get
                Dim d As VolumeDescription
                d.Format = Image.Format
                d.Type = ResourceType.Volume
                d.Usage = container.UsageValue
                d.Pool = container.PoolValue
                d.Width = Image.Width
                d.Height = Image.Height
                d.Depth = Image.Depth
                Return d
            End Get
        End Property

    End Class

End Namespace
