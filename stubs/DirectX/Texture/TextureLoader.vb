' Stand-in for Managed DirectX 9: TextureLoader (D3DX texture load, save, normal map). Images are read and
' written by ImageFile; a size of 0 or less, or Format.Unknown, takes the file's own; mip levels missing
' from the file are built from the level above with mipFilter. Unlike D3DX, sizes are not rounded up to
' powers of two, and a cube texture loaded from a flat image gets that image on all six faces.
' FillTexture does not run the texture shader (no HLSL is executed here): the texels stay as they are.
Imports System.IO

Namespace Microsoft.DirectX.Direct3D

    Partial Public NotInheritable Class TextureLoader

        Private Sub New()
        End Sub

        ''' <summary>The bytes from the stream's position to its end; the position is put back after.</summary>
        Private Shared Function ReadAll(ByVal stream As Stream) As Byte()
            Dim start As Long = If(stream.CanSeek, stream.Position, 0)
            Dim ms As New MemoryStream()
            stream.CopyTo(ms)
            If stream.CanSeek Then stream.Position = start
            Return ms.ToArray()
        End Function

        Private Shared Function Pick(ByVal asked As Integer, ByVal own As Integer) As Integer
            Return If(asked <= 0, own, asked)
        End Function

        ''' <summary>Fills every face and level of tex from the image file.</summary>
        Private Shared Sub Fill(ByVal tex As BaseTexture, ByVal file As ImageFile, ByVal filter As Filter, ByVal mipFilter As Filter, ByVal colorKey As Integer)
            For f As Integer = 0 To tex.Faces.Length - 1
                Dim src As PixelImage() = file.Faces(Math.Min(f, file.Faces.Length - 1))
                Dim dest As PixelImage() = tex.Faces(f)
                PixelImage.Copy(dest(0), dest(0).FullBox(), src(0), src(0).FullBox(), filter, colorKey)
                For l As Integer = 1 To dest.Length - 1
                    If l < src.Length AndAlso src(l).Width = dest(l).Width AndAlso src(l).Height = dest(l).Height AndAlso src(l).Depth = dest(l).Depth Then
                        PixelImage.Copy(dest(l), dest(l).FullBox(), src(l), src(l).FullBox(), Filter.None, colorKey)
                    Else
                        PixelImage.Copy(dest(l), dest(l).FullBox(), dest(l - 1), dest(l - 1).FullBox(), mipFilter, 0)
                    End If
                Next
            Next
        End Sub

        Private Shared Function Make2D(ByVal device As Device, ByVal file As ImageFile, ByVal width As Integer, ByVal height As Integer, ByVal mipLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool, ByVal filter As Filter, ByVal mipFilter As Filter, ByVal colorKey As Integer) As Texture
            Dim tex As New Texture(device, Pick(width, file.Top.Width), Pick(height, file.Top.Height), mipLevels, usage, If(format = Format.Unknown, file.Top.Format, format), pool)
            Fill(tex, file, filter, mipFilter, colorKey)
            Return tex
        End Function

        Public Shared Function FromFile(ByVal device As Device, ByVal srcFile As String, ByVal width As Integer, ByVal height As Integer, ByVal mipLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool, ByVal filter As Filter, ByVal mipFilter As Filter, ByVal colorKey As Integer) As Texture
            Return Make2D(device, ImageFile.Decode(File.ReadAllBytes(srcFile)), width, height, mipLevels, usage, format, pool, filter, mipFilter, colorKey)
        End Function

        Public Shared Function FromStream(ByVal device As Device, ByVal stream As Stream, ByVal width As Integer, ByVal height As Integer, ByVal mipLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool, ByVal filter As Filter, ByVal mipFilter As Filter, ByVal colorKey As Integer) As Texture
            Return Make2D(device, ImageFile.Decode(ReadAll(stream)), width, height, mipLevels, usage, format, pool, filter, mipFilter, colorKey)
        End Function

        Public Shared Function FromCubeFile(ByVal device As Device, ByVal srcFile As String, ByVal size As Integer, ByVal mipLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool, ByVal filter As Filter, ByVal mipFilter As Filter, ByVal colorKey As Integer, ByRef srcInformation As ImageInformation) As CubeTexture
            Dim file As ImageFile = ImageFile.Decode(IO.File.ReadAllBytes(srcFile))
            srcInformation = file.Information()
            Dim tex As New CubeTexture(device, Pick(size, file.Top.Width), mipLevels, usage, If(format = Format.Unknown, file.Top.Format, format), pool)
            Fill(tex, file, filter, mipFilter, colorKey)
            Return tex
        End Function

        Private Shared Function Make3D(ByVal device As Device, ByVal file As ImageFile, ByVal width As Integer, ByVal height As Integer, ByVal depth As Integer, ByVal mipLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool, ByVal filter As Filter, ByVal mipFilter As Filter, ByVal colorKey As Integer) As VolumeTexture
            Dim tex As New VolumeTexture(device, Pick(width, file.Top.Width), Pick(height, file.Top.Height), Pick(depth, file.Top.Depth), mipLevels, usage, If(format = Format.Unknown, file.Top.Format, format), pool)
            Fill(tex, file, filter, mipFilter, colorKey)
            Return tex
        End Function

        Public Shared Function FromVolumeFile(ByVal device As Device, ByVal srcFile As String) As VolumeTexture
            Return Make3D(device, ImageFile.Decode(File.ReadAllBytes(srcFile)), 0, 0, 0, 0, Usage.None, Format.Unknown, Pool.Managed, Filter.Triangle Or Filter.Dither, Filter.Box, 0)
        End Function

        Public Shared Function FromVolumeFile(ByVal device As Device, ByVal srcFile As String, ByVal width As Integer, ByVal height As Integer, ByVal depth As Integer, ByVal mipLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool, ByVal filter As Filter, ByVal mipFilter As Filter, ByVal colorKey As Integer) As VolumeTexture
            Return Make3D(device, ImageFile.Decode(File.ReadAllBytes(srcFile)), width, height, depth, mipLevels, usage, format, pool, filter, mipFilter, colorKey)
        End Function

        Public Shared Function FromVolumeFile(ByVal device As Device, ByVal srcFile As String, ByVal width As Integer, ByVal height As Integer, ByVal depth As Integer, ByVal mipLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool, ByVal filter As Filter, ByVal mipFilter As Filter, ByVal colorKey As Integer, ByRef srcInformation As ImageInformation) As VolumeTexture
            Dim file As ImageFile = ImageFile.Decode(IO.File.ReadAllBytes(srcFile))
            srcInformation = file.Information()
            Return Make3D(device, file, width, height, depth, mipLevels, usage, format, pool, filter, mipFilter, colorKey)
        End Function

        Public Shared Function FromVolumeStream(ByVal device As Device, ByVal stream As Stream, ByVal width As Integer, ByVal height As Integer, ByVal depth As Integer, ByVal mipLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool, ByVal filter As Filter, ByVal mipFilter As Filter, ByVal colorKey As Integer) As VolumeTexture
            Return Make3D(device, ImageFile.Decode(ReadAll(stream)), width, height, depth, mipLevels, usage, format, pool, filter, mipFilter, colorKey)
        End Function

        Public Shared Sub Save(ByVal destFile As String, ByVal destFormat As ImageFileFormat, ByVal srcTexture As BaseTexture)
            File.WriteAllBytes(destFile, ImageFile.Encode(destFormat, srcTexture.Faces, TypeOf srcTexture Is CubeTexture))
        End Sub

        Public Shared Function SaveToStream(ByVal destFormat As ImageFileFormat, ByVal srcTexture As BaseTexture) As GraphicsStream
            Return New GraphicsStream(ImageFile.Encode(destFormat, srcTexture.Faces, TypeOf srcTexture Is CubeTexture))
        End Function

        ''' <summary>Stand-in: the texture shader is not run, so the texels are left as they are.</summary>
        Public Shared Sub FillTexture(ByVal texture As BaseTexture, ByVal textureShader As TextureShader)
        End Sub

        ''' <summary>Normals from the height in channel (central differences, wrapping at the edges unless
        ''' mirrored), scaled by amplitude and packed as colour (n * 0.5 + 0.5); alpha keeps the height.</summary>
        Public Shared Sub ComputeNormalMap(ByVal texture As Texture, ByVal srcTexture As Texture, ByVal flags As NormalMap, ByVal channel As Channel, ByVal amplitude As Single)
            Dim src As PixelImage = srcTexture.Faces(0)(0)
            Dim w As Integer = src.Width, h As Integer = src.Height
            Dim hgt(w - 1, h - 1) As Single
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    Dim t As Texel = src.GetTexel(x, y, 0)
                    Select Case channel
                        Case Channel.Red : hgt(x, y) = t.R
                        Case Channel.Green : hgt(x, y) = t.G
                        Case Channel.Blue : hgt(x, y) = t.B
                        Case Channel.Alpha : hgt(x, y) = t.A
                        Case Else : hgt(x, y) = 0.2125F * t.R + 0.7154F * t.G + 0.0721F * t.B
                    End Select
                Next
            Next
            ' NormalMap.PreserveSign and NormalMap.ComputeOcclusion are not read here. The 0.5
            ' bias is always applied, and alpha always holds the height, whereas D3DX keeps signed
            ' values or writes occlusion into alpha when those flags are given.
            Dim sign As Single = If((flags And NormalMap.InvertSign) <> 0, -1.0F, 1.0F)
            Dim result As New PixelImage(w, h, 1, Format.A32B32G32R32F)
            For y As Integer = 0 To h - 1
                For x As Integer = 0 To w - 1
                    Dim dx As Single = (hgt(Edge(x + 1, w, (flags And NormalMap.MirrorU) <> 0), y) - hgt(Edge(x - 1, w, (flags And NormalMap.MirrorU) <> 0), y)) * amplitude * sign
                    Dim dy As Single = (hgt(x, Edge(y + 1, h, (flags And NormalMap.MirrorV) <> 0)) - hgt(x, Edge(y - 1, h, (flags And NormalMap.MirrorV) <> 0))) * amplitude * sign
                    Dim len As Single = CSng(Math.Sqrt(dx * dx + dy * dy + 1))
                    Dim t As Texel
                    t.R = -dx / len * 0.5F + 0.5F : t.G = -dy / len * 0.5F + 0.5F : t.B = 1 / len * 0.5F + 0.5F : t.A = hgt(x, y)
                    result.SetTexel(x, y, 0, t)
                Next
            Next
            Dim dest As PixelImage = texture.Faces(0)(0)
            PixelImage.Copy(dest, dest.FullBox(), result, result.FullBox(), Filter.Linear, 0)
        End Sub

        Private Shared Function Edge(ByVal i As Integer, ByVal n As Integer, ByVal mirror As Boolean) As Integer
            If i >= 0 AndAlso i < n Then Return i
            If mirror Then Return If(i < 0, Math.Min(n - 1, -i), Math.Max(0, 2 * n - 2 - i))
            Return (i + n) Mod n
        End Function

    End Class

End Namespace
