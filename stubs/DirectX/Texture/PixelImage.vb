' Stand-in for Managed DirectX 9: the texels behind a Surface or a Volume (width x height x depth in one
' format, rows packed with no padding), and the D3DX copy between two of them: format conversion,
' point sampling (Filter.None/Point) or bilinear sampling within a slice (Linear/Triangle/Box), colour key.
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Namespace Microsoft.DirectX.Direct3D

    Friend Class PixelImage
        Friend Store As BufferStore
        Friend Width As Integer
        Friend Height As Integer
        Friend Depth As Integer
        Friend Format As Format

        Friend Sub New(ByVal width As Integer, ByVal height As Integer, ByVal depth As Integer, ByVal format As Format)
            Me.Width = Math.Max(1, width)
            Me.Height = Math.Max(1, height)
            Me.Depth = Math.Max(1, depth)
            Me.Format = format
            Store = New BufferStore(Me.Width * Me.Height * Me.Depth * PixelCodec.BytesPerPixel(format))
        End Sub

        Friend ReadOnly Property RowPitch As Integer
            Get
                Return Width * PixelCodec.BytesPerPixel(Format)
            End Get
        End Property

        Friend ReadOnly Property SlicePitch As Integer
            Get
                Return RowPitch * Height
            End Get
        End Property

        Friend ReadOnly Property Data As Byte()
            Get
                Return Store.Data
            End Get
        End Property

        Friend Function GetTexel(ByVal x As Integer, ByVal y As Integer, ByVal z As Integer) As Texel
            Return PixelCodec.Read(Store.Data, z * SlicePitch + y * RowPitch + x * PixelCodec.BytesPerPixel(Format), Format)
        End Function

        Friend Sub SetTexel(ByVal x As Integer, ByVal y As Integer, ByVal z As Integer, ByVal t As Texel)
            PixelCodec.Write(Store.Data, z * SlicePitch + y * RowPitch + x * PixelCodec.BytesPerPixel(Format), Format, t)
        End Sub

        ''' <summary>Bilinear sample at texel-space coordinates (u, v) of slice z, clamped at the edges.</summary>
        Private Function Sample(ByVal u As Double, ByVal v As Double, ByVal z As Integer) As Texel
            Dim x0 As Integer = CInt(Math.Floor(u)), y0 As Integer = CInt(Math.Floor(v))
            Dim fx As Single = CSng(u - x0), fy As Single = CSng(v - y0)
            Dim x1 As Integer = Math.Min(Width - 1, Math.Max(0, x0 + 1)), y1 As Integer = Math.Min(Height - 1, Math.Max(0, y0 + 1))
            x0 = Math.Min(Width - 1, Math.Max(0, x0)) : y0 = Math.Min(Height - 1, Math.Max(0, y0))
            Dim a As Texel = GetTexel(x0, y0, z), b As Texel = GetTexel(x1, y0, z)
            Dim c As Texel = GetTexel(x0, y1, z), d As Texel = GetTexel(x1, y1, z)
            Dim r As Texel
            r.A = Lerp(Lerp(a.A, b.A, fx), Lerp(c.A, d.A, fx), fy)
            r.R = Lerp(Lerp(a.R, b.R, fx), Lerp(c.R, d.R, fx), fy)
            r.G = Lerp(Lerp(a.G, b.G, fx), Lerp(c.G, d.G, fx), fy)
            r.B = Lerp(Lerp(a.B, b.B, fx), Lerp(c.B, d.B, fx), fy)
            Return r
        End Function

        Private Shared Function Lerp(ByVal a As Single, ByVal b As Single, ByVal t As Single) As Single
            Return a + (b - a) * t
        End Function

        Friend Function FullBox() As Box
            Dim b As Box
            b.Right = Width : b.Bottom = Height : b.Back = Depth
            Return b
        End Function

        Friend Shared Function BoxOf(ByVal r As System.Drawing.Rectangle) As Box
            Dim b As Box
            b.Left = r.Left : b.Top = r.Top : b.Right = r.Right : b.Bottom = r.Bottom : b.Front = 0 : b.Back = 1
            Return b
        End Function

        ''' <summary>Copies srcBox of src into destBox of dest, converting format and scaling as filter says.
        ''' Source texels equal to colorKey (compared as A8R8G8B8; 0 means no key) become transparent black.</summary>
        Friend Shared Sub Copy(ByVal dest As PixelImage, ByVal destBox As Box, ByVal src As PixelImage, ByVal srcBox As Box, ByVal filter As Filter, ByVal colorKey As Integer)
            Dim dw As Integer = destBox.Right - destBox.Left, dh As Integer = destBox.Bottom - destBox.Top, dd As Integer = destBox.Back - destBox.Front
            Dim sw As Integer = srcBox.Right - srcBox.Left, sh As Integer = srcBox.Bottom - srcBox.Top, sd As Integer = srcBox.Back - srcBox.Front
            If dw <= 0 OrElse dh <= 0 OrElse dd <= 0 OrElse sw <= 0 OrElse sh <= 0 OrElse sd <= 0 Then Return
            If dest.Format = src.Format AndAlso dw = sw AndAlso dh = sh AndAlso dd = sd AndAlso colorKey = 0 Then
                ' Same format and size: the rows are copied as they are.
                Dim bpp As Integer = PixelCodec.BytesPerPixel(src.Format)
                For z As Integer = 0 To dd - 1
                    For y As Integer = 0 To dh - 1
                        Buffer.BlockCopy(src.Data, (srcBox.Front + z) * src.SlicePitch + (srcBox.Top + y) * src.RowPitch + srcBox.Left * bpp, _
                                         dest.Data, (destBox.Front + z) * dest.SlicePitch + (destBox.Top + y) * dest.RowPitch + destBox.Left * bpp, dw * bpp)
                    Next
                Next
                Return
            End If
            ' Bits above the low 16 are dropped here, so Filter.Dither and the mirror flags do
            ' nothing, unlike D3DX, where they dither the result and mirror pixels off the edges.
            Dim kind As Integer = CInt(filter) And &HFFFF
            Dim pointOnly As Boolean = (kind = Filter.None OrElse kind = Filter.Point OrElse (dw = sw AndAlso dh = sh))
            Dim result(dw * dh * dd - 1) As Texel
            Dim i As Integer = 0
            For z As Integer = 0 To dd - 1
                Dim sz As Integer
                ' Slices are always point-sampled, even with Linear, Triangle or Box, so volumes
                ' are never filtered across depth as D3DX filters them.
                If kind = Filter.None Then sz = srcBox.Front + z Else sz = srcBox.Front + CInt(Math.Floor((z + 0.5) * sd / dd))
                For y As Integer = 0 To dh - 1
                    For x As Integer = 0 To dw - 1
                        Dim t As Texel
                        If kind = Filter.None Then
                            If x < sw AndAlso y < sh AndAlso z < sd Then t = src.GetTexel(srcBox.Left + x, srcBox.Top + y, sz) Else t = New Texel(0)
                        ElseIf pointOnly Then
                            t = src.GetTexel(srcBox.Left + CInt(Math.Floor((x + 0.5) * sw / dw)), srcBox.Top + CInt(Math.Floor((y + 0.5) * sh / dh)), sz)
                        Else
                            ' Sample clamps coordinates past the edge to the last texel, whereas
                            ' D3DX wraps off-edge pixels unless a mirror flag is given.
                            t = src.Sample(srcBox.Left + (x + 0.5) * sw / dw - 0.5, srcBox.Top + (y + 0.5) * sh / dh - 0.5, sz)
                        End If
                        If colorKey <> 0 AndAlso t.ToArgb() = colorKey Then t = New Texel(0)
                        result(i) = t
                        i += 1
                    Next
                Next
            Next
            i = 0
            For z As Integer = 0 To dd - 1
                For y As Integer = 0 To dh - 1
                    For x As Integer = 0 To dw - 1
                        dest.SetTexel(destBox.Left + x, destBox.Top + y, destBox.Front + z, result(i))
                        i += 1
                    Next
                Next
            Next
        End Sub

        ''' <summary>Slice z as a 32-bit ARGB Bitmap.</summary>
        Friend Function ToBitmap(ByVal z As Integer) As Bitmap
            Dim argb(Width * Height - 1) As Integer
            For y As Integer = 0 To Height - 1
                For x As Integer = 0 To Width - 1
                    argb(y * Width + x) = GetTexel(x, y, z).ToArgb()
                Next
            Next
            Dim bmp As New Bitmap(Width, Height, PixelFormat.Format32bppArgb)
            Dim bd As BitmapData = bmp.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
            For y As Integer = 0 To Height - 1
                Marshal.Copy(argb, y * Width, IntPtr.Add(bd.Scan0, y * bd.Stride), Width)
            Next
            bmp.UnlockBits(bd)
            Return bmp
        End Function

        ''' <summary>An A8R8G8B8 image holding the pixels of a Bitmap.</summary>
        Friend Shared Function FromBitmap(ByVal image As Image) As PixelImage
            Dim bmp As Bitmap = TryCast(image, Bitmap)
            If bmp Is Nothing Then
                bmp = New Bitmap(image.Width, image.Height, PixelFormat.Format32bppArgb)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.CompositingMode = Drawing2D.CompositingMode.SourceCopy
                    g.DrawImage(image, New Rectangle(0, 0, image.Width, image.Height))
                End Using
            End If
            Dim img As New PixelImage(bmp.Width, bmp.Height, 1, Format.A8R8G8B8)
            Dim bd As BitmapData = bmp.LockBits(New Rectangle(0, 0, bmp.Width, bmp.Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppArgb)
            For y As Integer = 0 To bmp.Height - 1
                Marshal.Copy(IntPtr.Add(bd.Scan0, y * bd.Stride), img.Store.Data, y * img.RowPitch, img.RowPitch)
            Next
            bmp.UnlockBits(bd)
            If bmp IsNot image Then bmp.Dispose()
            Return img
        End Function

    End Class

End Namespace
