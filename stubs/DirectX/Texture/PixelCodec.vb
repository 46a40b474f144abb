' Stand-in for Managed DirectX 9: reads and writes one texel of a Direct3D format as four floats
' (A, R, G, B in 0..1), so that surfaces of different formats can be copied into each other.
' Compressed (DXTn) and unknown formats are kept as 32-bit A8R8G8B8 texels; palettes are not kept.
Namespace Microsoft.DirectX.Direct3D

    Friend Structure Texel
        Public A As Single
        Public R As Single
        Public G As Single
        Public B As Single

        Public Sub New(ByVal argb As Integer)
            A = ((argb >> 24) And 255) / 255.0F
            R = ((argb >> 16) And 255) / 255.0F
            G = ((argb >> 8) And 255) / 255.0F
            B = (argb And 255) / 255.0F
        End Sub

        Public Function ToArgb() As Integer
            Return (Byte8(A) << 24) Or (Byte8(R) << 16) Or (Byte8(G) << 8) Or Byte8(B)
        End Function

        Private Shared Function Byte8(ByVal v As Single) As Integer
            Return PixelCodec.Unorm(v, 255)
        End Function
    End Structure

    Friend Module PixelCodec

        Public Function BytesPerPixel(ByVal f As Format) As Integer
            Select Case f
                Case Format.R3G3B2, Format.A8, Format.P8, Format.L8, Format.A4L4
                    Return 1
                Case Format.R5G6B5, Format.X1R5G5B5, Format.A1R5G5B5, Format.A4R4G4B4, Format.X4R4G4B4, _
                     Format.A8R3G3B2, Format.A8P8, Format.A8L8, Format.V8U8, Format.L6V5U5, Format.L16, _
                     Format.R16F, Format.D16, Format.D16Lockable, Format.D15S1, Format.CxV8U8
                    Return 2
                Case Format.R8G8B8
                    Return 3
                Case Format.A16B16G16R16, Format.A16B16G16R16F, Format.G32R32F, Format.Q16W16V16U16
                    Return 8
                Case Format.A32B32G32R32F
                    Return 16
                Case Else
                    Return 4
            End Select
        End Function

        Public Function Unorm(ByVal v As Single, ByVal max As Integer) As Integer
            If Single.IsNaN(v) OrElse v <= 0 Then Return 0
            If v >= 1 Then Return max
            Return CInt(Math.Round(v * max))
        End Function

        Private Function Bits(ByVal value As Long, ByVal shift As Integer, ByVal count As Integer) As Single
            Dim max As Long = (1L << count) - 1
            Return CSng(((value >> shift) And max) / max)
        End Function

        Private Function Pack(ByVal v As Single, ByVal shift As Integer, ByVal count As Integer) As Long
            Return CLng(Unorm(v, CInt((1L << count) - 1))) << shift
        End Function

        Private Function ReadUInt(ByVal data As Byte(), ByVal offset As Integer, ByVal size As Integer) As Long
            Dim v As Long = 0
            For i As Integer = size - 1 To 0 Step -1
                v = (v << 8) Or data(offset + i)
            Next
            Return v
        End Function

        Private Sub WriteUInt(ByVal data As Byte(), ByVal offset As Integer, ByVal size As Integer, ByVal v As Long)
            For i As Integer = 0 To size - 1
                data(offset + i) = CByte((v >> (8 * i)) And 255)
            Next
        End Sub

        Public Function HalfToSingle(ByVal h As Integer) As Single
            Dim sign As Integer = (h >> 15) And 1
            Dim exp As Integer = (h >> 10) And 31
            Dim mant As Integer = h And 1023
            Dim v As Single
            If exp = 0 Then
                v = CSng(mant / 1024.0 * Math.Pow(2, -14))
            ElseIf exp = 31 Then
                v = If(mant = 0, Single.PositiveInfinity, Single.NaN)
            Else
                v = CSng((1 + mant / 1024.0) * Math.Pow(2, exp - 15))
            End If
            Return If(sign = 1, -v, v)
        End Function

        Public Function SingleToHalf(ByVal f As Single) As Integer
            Dim bitsF As Integer = BitConverter.ToInt32(BitConverter.GetBytes(f), 0)
            Dim sign As Integer = (bitsF >> 16) And &H8000
            Dim exp As Integer = ((bitsF >> 23) And 255) - 127 + 15
            Dim mant As Integer = bitsF And &H7FFFFF
            If ((bitsF >> 23) And 255) = 255 Then Return sign Or &H7C00 Or If(mant <> 0, &H200, 0)
            If exp >= 31 Then Return sign Or &H7C00
            If exp <= 0 Then
                If exp < -10 Then Return sign
                mant = mant Or &H800000
                Return sign Or (mant >> (14 - exp))
            End If
            Return sign Or (exp << 10) Or (mant >> 13)
        End Function

        Private Function ReadFloat(ByVal data As Byte(), ByVal offset As Integer) As Single
            Return BitConverter.ToSingle(data, offset)
        End Function

        Private Sub WriteFloat(ByVal data As Byte(), ByVal offset As Integer, ByVal v As Single)
            Array.Copy(BitConverter.GetBytes(v), 0, data, offset, 4)
        End Sub

        Private Function ReadHalf(ByVal data As Byte(), ByVal offset As Integer) As Single
            Return HalfToSingle(CInt(ReadUInt(data, offset, 2)))
        End Function

        Private Sub WriteHalf(ByVal data As Byte(), ByVal offset As Integer, ByVal v As Single)
            WriteUInt(data, offset, 2, SingleToHalf(v))
        End Sub

        ''' <summary>Reads the texel at offset; channels a format lacks read as 1.</summary>
        Public Function Read(ByVal data As Byte(), ByVal offset As Integer, ByVal f As Format) As Texel
            Dim t As Texel
            t.A = 1 : t.R = 1 : t.G = 1 : t.B = 1
            Dim v As Long = ReadUInt(data, offset, Math.Min(BytesPerPixel(f), 4))
            Select Case f
                Case Format.X8R8G8B8, Format.R8G8B8
                    t.R = Bits(v, 16, 8) : t.G = Bits(v, 8, 8) : t.B = Bits(v, 0, 8)
                Case Format.A8B8G8R8
                    t.A = Bits(v, 24, 8) : t.B = Bits(v, 16, 8) : t.G = Bits(v, 8, 8) : t.R = Bits(v, 0, 8)
                Case Format.X8B8G8R8
                    t.B = Bits(v, 16, 8) : t.G = Bits(v, 8, 8) : t.R = Bits(v, 0, 8)
                Case Format.R5G6B5
                    t.R = Bits(v, 11, 5) : t.G = Bits(v, 5, 6) : t.B = Bits(v, 0, 5)
                Case Format.X1R5G5B5, Format.A1R5G5B5
                    If f = Format.A1R5G5B5 Then t.A = Bits(v, 15, 1)
                    t.R = Bits(v, 10, 5) : t.G = Bits(v, 5, 5) : t.B = Bits(v, 0, 5)
                Case Format.A4R4G4B4, Format.X4R4G4B4
                    If f = Format.A4R4G4B4 Then t.A = Bits(v, 12, 4)
                    t.R = Bits(v, 8, 4) : t.G = Bits(v, 4, 4) : t.B = Bits(v, 0, 4)
                Case Format.R3G3B2, Format.A8R3G3B2
                    If f = Format.A8R3G3B2 Then t.A = Bits(v, 8, 8)
                    t.R = Bits(v, 5, 3) : t.G = Bits(v, 2, 3) : t.B = Bits(v, 0, 2)
                Case Format.A2R10G10B10
                    t.A = Bits(v, 30, 2) : t.R = Bits(v, 20, 10) : t.G = Bits(v, 10, 10) : t.B = Bits(v, 0, 10)
                Case Format.A2B10G10R10
                    t.A = Bits(v, 30, 2) : t.B = Bits(v, 20, 10) : t.G = Bits(v, 10, 10) : t.R = Bits(v, 0, 10)
                Case Format.G16R16
                    t.G = Bits(v, 16, 16) : t.R = Bits(v, 0, 16)
                Case Format.A16B16G16R16
                    t.R = Bits(ReadUInt(data, offset, 2), 0, 16) : t.G = Bits(ReadUInt(data, offset + 2, 2), 0, 16)
                    t.B = Bits(ReadUInt(data, offset + 4, 2), 0, 16) : t.A = Bits(ReadUInt(data, offset + 6, 2), 0, 16)
                Case Format.A8
                    t.A = Bits(v, 0, 8) : t.R = 0 : t.G = 0 : t.B = 0
                Case Format.L8, Format.L16, Format.A8L8, Format.A4L4
                    Dim l As Single
                    Select Case f
                        Case Format.L8 : l = Bits(v, 0, 8)
                        Case Format.L16 : l = Bits(v, 0, 16)
                        Case Format.A8L8 : l = Bits(v, 0, 8) : t.A = Bits(v, 8, 8)
                        Case Else : l = Bits(v, 0, 4) : t.A = Bits(v, 4, 4)
                    End Select
                    t.R = l : t.G = l : t.B = l
                Case Format.R16F
                    t.R = ReadHalf(data, offset)
                Case Format.G16R16F
                    t.R = ReadHalf(data, offset) : t.G = ReadHalf(data, offset + 2)
                Case Format.A16B16G16R16F
                    t.R = ReadHalf(data, offset) : t.G = ReadHalf(data, offset + 2)
                    t.B = ReadHalf(data, offset + 4) : t.A = ReadHalf(data, offset + 6)
                Case Format.R32F
                    t.R = ReadFloat(data, offset)
                Case Format.G32R32F
                    t.R = ReadFloat(data, offset) : t.G = ReadFloat(data, offset + 4)
                Case Format.A32B32G32R32F
                    t.R = ReadFloat(data, offset) : t.G = ReadFloat(data, offset + 4)
                    t.B = ReadFloat(data, offset + 8) : t.A = ReadFloat(data, offset + 12)
                ' Formats without a case of their own are read as A8R8G8B8 bits from at most their
                ' first four bytes. These include the signed V8U8, L6V5U5, CxV8U8 and
                ' Q16W16V16U16. D3DX, by contrast, decodes signed formats as signed values.
                Case Else
                    t.A = Bits(v, 24, 8) : t.R = Bits(v, 16, 8) : t.G = Bits(v, 8, 8) : t.B = Bits(v, 0, 8)
            End Select
            Return t
        End Function

        Public Sub Write(ByVal data As Byte(), ByVal offset As Integer, ByVal f As Format, ByVal t As Texel)
            Dim v As Long
            Select Case f
                Case Format.X8R8G8B8
                    v = Pack(1, 24, 8) Or Pack(t.R, 16, 8) Or Pack(t.G, 8, 8) Or Pack(t.B, 0, 8)
                Case Format.R8G8B8
                    v = Pack(t.R, 16, 8) Or Pack(t.G, 8, 8) Or Pack(t.B, 0, 8)
                Case Format.A8B8G8R8, Format.X8B8G8R8
                    v = Pack(If(f = Format.A8B8G8R8, t.A, 1), 24, 8) Or Pack(t.B, 16, 8) Or Pack(t.G, 8, 8) Or Pack(t.R, 0, 8)
                Case Format.R5G6B5
                    v = Pack(t.R, 11, 5) Or Pack(t.G, 5, 6) Or Pack(t.B, 0, 5)
                Case Format.X1R5G5B5, Format.A1R5G5B5
                    v = Pack(If(f = Format.A1R5G5B5, t.A, 1), 15, 1) Or Pack(t.R, 10, 5) Or Pack(t.G, 5, 5) Or Pack(t.B, 0, 5)
                Case Format.A4R4G4B4, Format.X4R4G4B4
                    v = Pack(If(f = Format.A4R4G4B4, t.A, 1), 12, 4) Or Pack(t.R, 8, 4) Or Pack(t.G, 4, 4) Or Pack(t.B, 0, 4)
                Case Format.R3G3B2, Format.A8R3G3B2
                    v = Pack(t.R, 5, 3) Or Pack(t.G, 2, 3) Or Pack(t.B, 0, 2)
                    If f = Format.A8R3G3B2 Then v = v Or Pack(t.A, 8, 8)
                Case Format.A2R10G10B10
                    v = Pack(t.A, 30, 2) Or Pack(t.R, 20, 10) Or Pack(t.G, 10, 10) Or Pack(t.B, 0, 10)
                Case Format.A2B10G10R10
                    v = Pack(t.A, 30, 2) Or Pack(t.B, 20, 10) Or Pack(t.G, 10, 10) Or Pack(t.R, 0, 10)
                Case Format.G16R16
                    v = Pack(t.G, 16, 16) Or Pack(t.R, 0, 16)
                Case Format.A16B16G16R16
                    WriteUInt(data, offset, 2, Pack(t.R, 0, 16)) : WriteUInt(data, offset + 2, 2, Pack(t.G, 0, 16))
                    WriteUInt(data, offset + 4, 2, Pack(t.B, 0, 16)) : WriteUInt(data, offset + 6, 2, Pack(t.A, 0, 16))
                    Return
                Case Format.A8
                    v = Pack(t.A, 0, 8)
                Case Format.L8, Format.L16, Format.A8L8, Format.A4L4
                    Dim l As Single = 0.2125F * t.R + 0.7154F * t.G + 0.0721F * t.B
                    Select Case f
                        Case Format.L8 : v = Pack(l, 0, 8)
                        Case Format.L16 : v = Pack(l, 0, 16)
                        Case Format.A8L8 : v = Pack(l, 0, 8) Or Pack(t.A, 8, 8)
                        Case Else : v = Pack(l, 0, 4) Or Pack(t.A, 4, 4)
                    End Select
                Case Format.R16F
                    WriteHalf(data, offset, t.R) : Return
                Case Format.G16R16F
                    WriteHalf(data, offset, t.R) : WriteHalf(data, offset + 2, t.G) : Return
                Case Format.A16B16G16R16F
                    WriteHalf(data, offset, t.R) : WriteHalf(data, offset + 2, t.G)
                    WriteHalf(data, offset + 4, t.B) : WriteHalf(data, offset + 6, t.A) : Return
                Case Format.R32F
                    WriteFloat(data, offset, t.R) : Return
                Case Format.G32R32F
                    WriteFloat(data, offset, t.R) : WriteFloat(data, offset + 4, t.G) : Return
                Case Format.A32B32G32R32F
                    WriteFloat(data, offset, t.R) : WriteFloat(data, offset + 4, t.G)
                    WriteFloat(data, offset + 8, t.B) : WriteFloat(data, offset + 12, t.A) : Return
                ' The same formats, signed ones included, get A8R8G8B8 bits in at most their first
                ' four bytes, and any further bytes of a wider texel keep their old contents.
                Case Else
                    v = Pack(t.A, 24, 8) Or Pack(t.R, 16, 8) Or Pack(t.G, 8, 8) Or Pack(t.B, 0, 8)
            End Select
            WriteUInt(data, offset, Math.Min(BytesPerPixel(f), 4), v)
        End Sub

    End Module

End Namespace
