' Stand-in for Managed DirectX 9: SurfaceLoader (D3DX surface copy and save). Copies convert formats and
' scale as PixelImage.Copy does; saving writes the image files of ImageFile.
Namespace Microsoft.DirectX.Direct3D

    Partial Public NotInheritable Class SurfaceLoader

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Every FromSurface overload goes through PixelImage.Copy, so Box and Triangle act as
        ''' bilinear and Dither and the mirror flags have no effect, unlike D3DX.
        ''' </summary>
        Public Shared Sub FromSurface(ByVal destSurface As Surface, ByVal srcSurface As Surface, ByVal filter As Filter, ByVal colorKey As Integer)
            PixelImage.Copy(destSurface.Image, destSurface.Image.FullBox(), srcSurface.Image, srcSurface.Image.FullBox(), filter, colorKey)
        End Sub

        Public Shared Sub FromSurface(ByVal destSurface As Surface, ByVal destRectangle As Rectangle, ByVal srcSurface As Surface, ByVal filter As Filter, ByVal colorKey As Integer)
            PixelImage.Copy(destSurface.Image, PixelImage.BoxOf(destRectangle), srcSurface.Image, srcSurface.Image.FullBox(), filter, colorKey)
        End Sub

        Public Shared Sub FromSurface(ByVal destSurface As Surface, ByVal srcSurface As Surface, ByVal srcRectangle As Rectangle, ByVal filter As Filter, ByVal colorKey As Integer)
            PixelImage.Copy(destSurface.Image, destSurface.Image.FullBox(), srcSurface.Image, PixelImage.BoxOf(srcRectangle), filter, colorKey)
        End Sub

        Public Shared Sub FromSurface(ByVal destSurface As Surface, ByVal destRectangle As Rectangle, ByVal srcSurface As Surface, ByVal srcRectangle As Rectangle, ByVal filter As Filter, ByVal colorKey As Integer)
            PixelImage.Copy(destSurface.Image, PixelImage.BoxOf(destRectangle), srcSurface.Image, PixelImage.BoxOf(srcRectangle), filter, colorKey)
        End Sub

        Public Shared Sub Save(ByVal destFile As String, ByVal destFormat As ImageFileFormat, ByVal srcSurface As Surface)
            IO.File.WriteAllBytes(destFile, ImageFile.Encode(destFormat, New PixelImage()() {New PixelImage() {srcSurface.Image}}, False))
        End Sub

        Public Shared Function SaveToStream(ByVal destFormat As ImageFileFormat, ByVal srcSurface As Surface) As GraphicsStream
            Return New GraphicsStream(ImageFile.Encode(destFormat, New PixelImage()() {New PixelImage() {srcSurface.Image}}, False))
        End Function

    End Class

End Namespace
