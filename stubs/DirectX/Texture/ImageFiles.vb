' Stand-in for Managed DirectX 9: reads and writes the image files of D3DX. Bmp, Dib, Jpg and Png go
' through System.Drawing; Tga (uncompressed 32-bit), Ppm (P6), Pfm and Hdr (flat RGBE scanlines) are
' written and read in their plainest form. Dds keeps every face and level of a texture uncompressed,
' its format given as a numeric FourCC (DXTn textures are written as A8R8G8B8; no DXT decoding).
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text

Namespace Microsoft.DirectX.Direct3D

    ''' <summary>An image read from a file: Faces(face)(level), one face unless IsCube.</summary>
    Friend Class ImageFile
        Friend Faces As PixelImage()()
        Friend IsCube As Boolean
        Friend FileFormat As ImageFileFormat

        Friend ReadOnly Property Top As PixelImage
            Get
                Return Faces(0)(0)
            End Get
        End Property

        Friend Function Information() As ImageInformation
            Dim info As ImageInformation
            info.Width = Top.Width
            info.Height = Top.Height
            info.Depth = Top.Depth
            info.MipLevels = Faces(0).Length
            info.Format = Top.Format
            info.ImageFileFormat = FileFormat
            If IsCube Then
                info.ResourceType = ResourceType.CubeTexture
            ElseIf Top.Depth > 1 Then
                info.ResourceType = ResourceType.VolumeTexture
            Else
                info.ResourceType = ResourceType.Textures
            End If
            Return info
        End Function

        Private Shared Function Single1(ByVal img As PixelImage, ByVal fmt As ImageFileFormat) As ImageFile
            Dim f As New ImageFile
            f.Faces = New PixelImage()() {New PixelImage() {img}}
            f.FileFormat = fmt
            Return f
        End Function

        ' ---- writing ----

        Friend Shared Function Encode(ByVal fmt As ImageFileFormat, ByVal faces As PixelImage()(), ByVal isCube As Boolean) As Byte()
            If fmt = ImageFileFormat.Dds Then Return EncodeDds(faces, isCube)
            Dim img As PixelImage = faces(0)(0)
            Dim ms As New MemoryStream()
            Select Case fmt
                Case ImageFileFormat.Bmp, ImageFileFormat.Dib
                    Using b As Bitmap = img.ToBitmap(0) : b.Save(ms, Imaging.ImageFormat.Bmp) : End Using
                Case ImageFileFormat.Jpg
                    Using b As Bitmap = img.ToBitmap(0) : b.Save(ms, Imaging.ImageFormat.Jpeg) : End Using
                Case ImageFileFormat.Png
                    Using b As Bitmap = img.ToBitmap(0) : b.Save(ms, Imaging.ImageFormat.Png) : End Using
                Case ImageFileFormat.Tga
                    Dim header(17) As Byte
                    header(2) = 2
                    BitConverter.GetBytes(CShort(img.Width)).CopyTo(header, 12)
                    BitConverter.GetBytes(CShort(img.Height)).CopyTo(header, 14)
                    header(16) = 32 : header(17) = &H28
                    ms.Write(header, 0, 18)
                    For y As Integer = 0 To img.Height - 1
                        For x As Integer = 0 To img.Width - 1
                            ms.Write(BitConverter.GetBytes(img.GetTexel(x, y, 0).ToArgb()), 0, 4)
                        Next
                    Next
                Case ImageFileFormat.Ppm
                    WriteAscii(ms, "P6" & vbLf & img.Width & " " & img.Height & vbLf & "255" & vbLf)
                    For y As Integer = 0 To img.Height - 1
                        For x As Integer = 0 To img.Width - 1
                            Dim c As Integer = img.GetTexel(x, y, 0).ToArgb()
                            ms.WriteByte(CByte((c >> 16) And 255)) : ms.WriteByte(CByte((c >> 8) And 255)) : ms.WriteByte(CByte(c And 255))
                        Next
                    Next
                Case ImageFileFormat.Pfm
                    WriteAscii(ms, "PF" & vbLf & img.Width & " " & img.Height & vbLf & "-1.0" & vbLf)
                    For y As Integer = img.Height - 1 To 0 Step -1
                        For x As Integer = 0 To img.Width - 1
                            Dim t As Texel = img.GetTexel(x, y, 0)
                            ms.Write(BitConverter.GetBytes(t.R), 0, 4) : ms.Write(BitConverter.GetBytes(t.G), 0, 4) : ms.Write(BitConverter.GetBytes(t.B), 0, 4)
                        Next
                    Next
                Case ImageFileFormat.Hdr
                    WriteAscii(ms, "#?RADIANCE" & vbLf & "FORMAT=32-bit_rle_rgbe" & vbLf & vbLf & "-Y " & img.Height & " +X " & img.Width & vbLf)
                    For y As Integer = 0 To img.Height - 1
                        For x As Integer = 0 To img.Width - 1
                            ms.Write(ToRgbe(img.GetTexel(x, y, 0)), 0, 4)
                        Next
                    Next
            End Select
            Return ms.ToArray()
        End Function

        Private Shared Sub WriteAscii(ByVal s As Stream, ByVal text As String)
            Dim b As Byte() = Encoding.ASCII.GetBytes(text)
            s.Write(b, 0, b.Length)
        End Sub

        Private Shared Function ToRgbe(ByVal t As Texel) As Byte()
            Dim m As Single = Math.Max(t.R, Math.Max(t.G, t.B))
            If m < 0.00000000000000000000000000001 Then Return New Byte() {0, 0, 0, 0}
            Dim e As Integer = CInt(Math.Ceiling(Math.Log(m, 2) + 0.0000001))
            Dim scale As Double = 256.0 / Math.Pow(2, e)
            Return New Byte() {CByte(Math.Min(255, Math.Max(0, t.R * scale))), CByte(Math.Min(255, Math.Max(0, t.G * scale))), CByte(Math.Min(255, Math.Max(0, t.B * scale))), CByte(e + 128)}
        End Function

        Private Shared Function EncodeDds(ByVal faces As PixelImage()(), ByVal isCube As Boolean) As Byte()
            Dim top As PixelImage = faces(0)(0)
            Dim fmt As Format = top.Format
            Dim compressed As Boolean = fmt >= Format.Dxt1 AndAlso fmt <= Format.Dxt5
            If compressed OrElse fmt = Format.Unknown Then fmt = Format.A8R8G8B8
            Dim ms As New MemoryStream()
            Dim w As New BinaryWriter(ms)
            w.Write(&H20534444)                        ' "DDS "
            w.Write(124)
            w.Write(&H1 Or &H2 Or &H4 Or &H1000 Or &H20000 Or If(top.Depth > 1, &H800000, 0))
            w.Write(top.Height) : w.Write(top.Width) : w.Write(top.RowPitch) : w.Write(top.Depth) : w.Write(faces(0).Length)
            For i As Integer = 1 To 11 : w.Write(0) : Next
            w.Write(32) : w.Write(&H4) : w.Write(CInt(fmt)) : w.Write(0) : w.Write(0) : w.Write(0) : w.Write(0) : w.Write(0)
            w.Write(&H1000 Or &H400000 Or &H8)
            w.Write(If(isCube, &HFE00, 0) Or If(top.Depth > 1, &H200000, 0))
            w.Write(0) : w.Write(0) : w.Write(0)
            For Each face As PixelImage() In faces
                For Each level As PixelImage In face
                    If level.Format = fmt Then
                        w.Write(level.Data)
                    Else
                        Dim copy As New PixelImage(level.Width, level.Height, level.Depth, fmt)
                        PixelImage.Copy(copy, copy.FullBox(), level, level.FullBox(), Filter.None, 0)
                        w.Write(copy.Data)
                    End If
                Next
            Next
            w.Flush()
            Return ms.ToArray()
        End Function

        ' ---- reading ----

        Friend Shared Function Decode(ByVal bytes As Byte()) As ImageFile
            If bytes.Length >= 128 AndAlso BitConverter.ToInt32(bytes, 0) = &H20534444 Then Return DecodeDds(bytes)
            Dim head As String = Encoding.ASCII.GetString(bytes, 0, Math.Min(bytes.Length, 16))
            If head.StartsWith("P6") Then Return DecodePnm(bytes, False)
            If head.StartsWith("PF") OrElse head.StartsWith("Pf") Then Return DecodePnm(bytes, True)
            If head.StartsWith("#?") Then Return DecodeHdr(bytes)
            Try
                Using ms As New MemoryStream(bytes), img As Image = Image.FromStream(ms)
                    ' Any other format System.Drawing can read, such as GIF or TIFF, is accepted
                    ' and reported as Bmp; D3DX reads none of these.
                    Dim fmt As ImageFileFormat = ImageFileFormat.Bmp
                    If img.RawFormat.Equals(Imaging.ImageFormat.Jpeg) Then fmt = ImageFileFormat.Jpg
                    If img.RawFormat.Equals(Imaging.ImageFormat.Png) Then fmt = ImageFileFormat.Png
                    Dim p As PixelImage = PixelImage.FromBitmap(img)
                    If (img.PixelFormat And PixelFormat.Alpha) = 0 AndAlso (img.PixelFormat And PixelFormat.PAlpha) = 0 Then p.Format = Format.X8R8G8B8
                    Return Single1(p, fmt)
                End Using
            Catch ex As ArgumentException
            Catch ex As OutOfMemoryException
            End Try
            Return DecodeTga(bytes)
        End Function

        Private Shared Function DecodeTga(ByVal b As Byte()) As ImageFile
            ' Only uncompressed true-colour TGA (image type 2, 24 or 32 bits) is read, and
            ' anything else throws InvalidDataException, including run-length-encoded TGA, which
            ' D3DX reads.
            If b.Length < 18 OrElse b(2) <> 2 OrElse (b(16) <> 32 AndAlso b(16) <> 24) Then Throw New System.IO.InvalidDataException("Unsupported image file.")
            Dim width As Integer = BitConverter.ToUInt16(b, 12), height As Integer = BitConverter.ToUInt16(b, 14)
            Dim bpp As Integer = b(16) \ 8, topDown As Boolean = (b(17) And &H20) <> 0
            Dim img As New PixelImage(width, height, 1, If(bpp = 4, Format.A8R8G8B8, Format.X8R8G8B8))
            Dim p As Integer = 18 + b(0)
            For row As Integer = 0 To height - 1
                Dim y As Integer = If(topDown, row, height - 1 - row)
                For x As Integer = 0 To width - 1
                    Dim argb As Integer = If(bpp = 4, CInt(b(p + 3)) << 24, &HFF000000) Or (CInt(b(p + 2)) << 16) Or (CInt(b(p + 1)) << 8) Or b(p)
                    img.SetTexel(x, y, 0, New Texel(argb))
                    p += bpp
                Next
            Next
            Return Single1(img, ImageFileFormat.Tga)
        End Function

        ''' <summary>Reads the whitespace-separated header fields of a PPM/PFM file; returns the data offset.</summary>
        Private Shared Function HeaderFields(ByVal b As Byte(), ByVal count As Integer, ByVal fields As List(Of String)) As Integer
            Dim p As Integer = 0
            Dim current As New StringBuilder()
            While fields.Count < count AndAlso p < b.Length
                Dim c As Char = ChrW(b(p))
                If Char.IsWhiteSpace(c) Then
                    If current.Length > 0 Then fields.Add(current.ToString()) : current.Clear()
                Else
                    current.Append(c)
                End If
                p += 1
            End While
            Return p
        End Function

        Private Shared Function DecodePnm(ByVal b As Byte(), ByVal isFloat As Boolean) As ImageFile
            Dim f As New List(Of String)
            ' The fourth header field is read but never used. P6 samples are always taken as one
            ' byte each, although a maxval above 255 would mean two. PF and Pf floats are always
            ' read little-endian, whatever the sign of the scale.
            Dim p As Integer = HeaderFields(b, 4, f)
            Dim width As Integer = CInt(f(1)), height As Integer = CInt(f(2))
            Dim img As New PixelImage(width, height, 1, If(isFloat, Format.A32B32G32R32F, Format.X8R8G8B8))
            Dim channels As Integer = If(f(0) = "Pf", 1, 3)
            For row As Integer = 0 To height - 1
                For x As Integer = 0 To width - 1
                    Dim t As Texel
                    t.A = 1
                    If isFloat Then
                        Dim y As Integer = height - 1 - row
                        t.R = BitConverter.ToSingle(b, p) : t.G = If(channels = 3, BitConverter.ToSingle(b, p + 4), t.R) : t.B = If(channels = 3, BitConverter.ToSingle(b, p + 8), t.R)
                        p += 4 * channels
                        img.SetTexel(x, y, 0, t)
                    Else
                        t.R = b(p) / 255.0F : t.G = b(p + 1) / 255.0F : t.B = b(p + 2) / 255.0F
                        p += 3
                        img.SetTexel(x, row, 0, t)
                    End If
                Next
            Next
            Return Single1(img, If(isFloat, ImageFileFormat.Pfm, ImageFileFormat.Ppm))
        End Function

        Private Shared Function DecodeHdr(ByVal b As Byte()) As ImageFile
            Dim p As Integer = 0
            Dim line As String = ""
            Dim sizeLine As String = Nothing
            ' Header lines are skipped until one starts with "-Y ". FORMAT and EXPOSURE are
            ' neither checked nor applied, and no other orientation of the size line is
            ' recognised.
            While p < b.Length AndAlso sizeLine Is Nothing
                Dim c As Byte = b(p)
                p += 1
                If c = 10 Then
                    If line.StartsWith("-Y ") Then sizeLine = line
                    line = ""
                Else
                    line &= ChrW(c)
                End If
            End While
            Dim parts As String() = sizeLine.Split(" "c)
            Dim height As Integer = CInt(parts(1)), width As Integer = CInt(parts(3))
            Dim img As New PixelImage(width, height, 1, Format.A32B32G32R32F)
            For y As Integer = 0 To height - 1
                For x As Integer = 0 To width - 1
                    Dim t As Texel
                    t.A = 1
                    If b(p + 3) <> 0 Then
                        Dim scale As Single = CSng(Math.Pow(2, b(p + 3) - 136))
                        t.R = b(p) * scale : t.G = b(p + 1) * scale : t.B = b(p + 2) * scale
                    End If
                    img.SetTexel(x, y, 0, t)
                    p += 4
                Next
            Next
            Return Single1(img, ImageFileFormat.Hdr)
        End Function

        Private Shared Function DecodeDds(ByVal b As Byte()) As ImageFile
            Dim height As Integer = BitConverter.ToInt32(b, 12), width As Integer = BitConverter.ToInt32(b, 16)
            Dim depth As Integer = Math.Max(1, BitConverter.ToInt32(b, 24))
            Dim levels As Integer = Math.Max(1, BitConverter.ToInt32(b, 28))
            Dim pfFlags As Integer = BitConverter.ToInt32(b, 80), fourCC As Integer = BitConverter.ToInt32(b, 84)
            Dim bitCount As Integer = BitConverter.ToInt32(b, 88), alphaMask As Integer = BitConverter.ToInt32(b, 104)
            Dim caps2 As Integer = BitConverter.ToInt32(b, 112)
            If (caps2 And &H200000) = 0 Then depth = 1
            Dim fmt As Format
            If (pfFlags And &H4) <> 0 Then
                fmt = CType(fourCC, Format)
                If fmt >= Format.Dxt1 AndAlso fmt <= Format.Dxt5 Then Throw New System.IO.InvalidDataException("Compressed DDS files are not read by this stand-in.")
            ElseIf bitCount = 32 Then
                fmt = If(alphaMask <> 0, Format.A8R8G8B8, Format.X8R8G8B8)
            ElseIf bitCount = 24 Then
                fmt = Format.R8G8B8
            Else
                ' 16-bit and 8-bit layouts, such as R5G6B5 or L8, throw here, though D3DX reads
                ' them.
                Throw New System.IO.InvalidDataException("Unsupported DDS pixel format.")
            End If
            Dim f As New ImageFile
            f.FileFormat = ImageFileFormat.Dds
            f.IsCube = (caps2 And &H200) <> 0
            Dim faceCount As Integer = If(f.IsCube, 6, 1)
            ReDim f.Faces(faceCount - 1)
            Dim p As Integer = 128
            For face As Integer = 0 To faceCount - 1
                ReDim f.Faces(face)(levels - 1)
                For l As Integer = 0 To levels - 1
                    Dim img As New PixelImage(Math.Max(1, width >> l), Math.Max(1, height >> l), Math.Max(1, depth >> l), fmt)
                    Array.Copy(b, p, img.Data, 0, img.Data.Length)
                    p += img.Data.Length
                    f.Faces(face)(l) = img
                Next
            Next
            Return f
        End Function

    End Class

End Namespace
