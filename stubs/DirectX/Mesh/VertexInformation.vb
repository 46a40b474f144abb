' Stand-in for Managed DirectX 9: VertexInformation (declaration from a flexible vertex format), and the
' layout helpers the mesh stand-ins use to read and write vertex components in the bytes of a vertex buffer.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class VertexInformation

        ''' <summary>The vertex elements that describe an FVF code, ended by VertexElement.VertexDeclarationEnd.</summary>
        Public Shared Function DeclaratorFromFormat(ByVal vertexFormat As VertexFormats) As VertexElement()
            Dim list As New List(Of VertexElement)
            Dim offset As Short = 0
            Dim add = Sub(t As DeclarationType, u As DeclarationUsage, index As Byte)
                          list.Add(New VertexElement(0, offset, t, DeclarationMethod.Default, u, index))
                          offset += CShort(MeshLayout.TypeSize(t))
                      End Sub
            Dim positionKind As Integer = vertexFormat And VertexFormats.PositionMask
            If positionKind = VertexFormats.Transformed Then
                add(DeclarationType.Float4, DeclarationUsage.PositionTransformed, 0)
            ElseIf positionKind = VertexFormats.PositionW Then
                add(DeclarationType.Float4, DeclarationUsage.Position, 0)
            ElseIf positionKind <> 0 Then
                add(DeclarationType.Float3, DeclarationUsage.Position, 0)
                Dim blend As Integer = (positionKind - VertexFormats.Position) \ 2
                If blend > 0 Then
                    Dim lastIsIndices As Boolean = (vertexFormat And (VertexFormats.LastBetaUByte4 Or VertexFormats.LastBetaD3DColor)) <> 0
                    Dim weights As Integer = If(lastIsIndices, blend - 1, blend)
                    If weights > 0 Then add(CType(DeclarationType.Float1 + weights - 1, DeclarationType), DeclarationUsage.BlendWeight, 0)
                    If lastIsIndices Then
                        add(If((vertexFormat And VertexFormats.LastBetaUByte4) <> 0, DeclarationType.Ubyte4, DeclarationType.Color), DeclarationUsage.BlendIndices, 0)
                    End If
                End If
            End If
            If (vertexFormat And VertexFormats.Normal) <> 0 Then add(DeclarationType.Float3, DeclarationUsage.Normal, 0)
            If (vertexFormat And VertexFormats.PointSize) <> 0 Then add(DeclarationType.Float1, DeclarationUsage.PointSize, 0)
            If (vertexFormat And VertexFormats.Diffuse) <> 0 Then add(DeclarationType.Color, DeclarationUsage.Color, 0)
            If (vertexFormat And VertexFormats.Specular) <> 0 Then add(DeclarationType.Color, DeclarationUsage.Color, 1)
            Dim texCount As Integer = (vertexFormat And VertexFormats.TextureCountMask) >> 8
            For i As Integer = 0 To texCount - 1
                Select Case (CInt(vertexFormat) >> (16 + 2 * i)) And 3
                    Case 0 : add(DeclarationType.Float2, DeclarationUsage.TextureCoordinate, CByte(i))
                    Case 1 : add(DeclarationType.Float3, DeclarationUsage.TextureCoordinate, CByte(i))
                    Case 2 : add(DeclarationType.Float4, DeclarationUsage.TextureCoordinate, CByte(i))
                    Case Else : add(DeclarationType.Float1, DeclarationUsage.TextureCoordinate, CByte(i))
                End Select
            Next
            list.Add(VertexElement.VertexDeclarationEnd)
            Return list.ToArray()
        End Function

    End Class

    ''' <summary>Vertex layout helpers of the mesh stand-ins (stream 0 only, as meshes use).</summary>
    Friend Module MeshLayout

        Friend Function TypeSize(ByVal t As DeclarationType) As Integer
            Select Case t
                Case DeclarationType.Float1, DeclarationType.Color, DeclarationType.Ubyte4, DeclarationType.Short2,
                     DeclarationType.Ubyte4N, DeclarationType.Short2N, DeclarationType.UShort2N, DeclarationType.UDec3,
                     DeclarationType.Dec3N, DeclarationType.Float16Two
                    Return 4
                Case DeclarationType.Float2, DeclarationType.Short4, DeclarationType.Short4N, DeclarationType.UShort4N,
                     DeclarationType.Float16Four
                    Return 8
                Case DeclarationType.Float3 : Return 12
                Case DeclarationType.Float4 : Return 16
                Case Else : Return 0
            End Select
        End Function

        ''' <summary>The elements of a declaration without its end marker.</summary>
        Friend Function Elements(ByVal decl As VertexElement()) As List(Of VertexElement)
            Dim list As New List(Of VertexElement)
            If decl Is Nothing Then Return list
            For Each e As VertexElement In decl
                If e.Stream = 255 OrElse e.DeclarationType = DeclarationType.Unused Then Exit For
                list.Add(e)
            Next
            Return list
        End Function

        ''' <summary>The byte size of one vertex of stream 0.</summary>
        Friend Function VertexSize(ByVal decl As VertexElement()) As Integer
            Dim size As Integer = 0
            For Each e As VertexElement In Elements(decl)
                If e.Stream = 0 Then size = Math.Max(size, e.Offset + TypeSize(e.DeclarationType))
            Next
            Return size
        End Function

        ''' <summary>A declaration with its end marker (added when missing).</summary>
        Friend Function Ended(ByVal decl As VertexElement()) As VertexElement()
            Dim list As List(Of VertexElement) = Elements(decl)
            list.Add(VertexElement.VertexDeclarationEnd)
            Return list.ToArray()
        End Function

        ''' <summary>The FVF code that gives exactly this declaration, or 0 when none does.</summary>
        Friend Function FormatFromDeclarator(ByVal decl As VertexElement()) As VertexFormats
            Dim fvf As Integer = 0
            Dim elems As List(Of VertexElement) = Elements(decl)
            Dim texCount As Integer = 0
            Dim weights As Integer = 0
            Dim indices As Integer = 0
            For Each e As VertexElement In elems
                Select Case e.DeclarationUsage
                    Case DeclarationUsage.Position
                        fvf = fvf Or If(e.DeclarationType = DeclarationType.Float4, VertexFormats.PositionW, VertexFormats.Position)
                    Case DeclarationUsage.PositionTransformed : fvf = fvf Or VertexFormats.Transformed
                    Case DeclarationUsage.BlendWeight : weights = e.DeclarationType - DeclarationType.Float1 + 1
                    Case DeclarationUsage.BlendIndices
                        indices = 1
                        fvf = fvf Or If(e.DeclarationType = DeclarationType.Ubyte4, VertexFormats.LastBetaUByte4, VertexFormats.LastBetaD3DColor)
                    Case DeclarationUsage.Normal : fvf = fvf Or VertexFormats.Normal
                    Case DeclarationUsage.PointSize : fvf = fvf Or VertexFormats.PointSize
                    Case DeclarationUsage.Color : fvf = fvf Or If(e.UsageIndex = 0, VertexFormats.Diffuse, VertexFormats.Specular)
                    Case DeclarationUsage.TextureCoordinate
                        texCount = Math.Max(texCount, e.UsageIndex + 1)
                        Dim sizeBits As Integer
                        Select Case e.DeclarationType
                            Case DeclarationType.Float1 : sizeBits = 3
                            Case DeclarationType.Float3 : sizeBits = 1
                            Case DeclarationType.Float4 : sizeBits = 2
                            Case Else : sizeBits = 0
                        End Select
                        fvf = fvf Or (sizeBits << (16 + 2 * e.UsageIndex))
                    Case Else
                        Return VertexFormats.None
                End Select
            Next
            If weights + indices > 0 AndAlso (fvf And VertexFormats.Position) <> 0 Then
                fvf = (fvf And Not VertexFormats.PositionMask) Or (VertexFormats.Position + 2 * (weights + indices))
            End If
            fvf = fvf Or (texCount << 8)
            ' The FVF form must give back the same layout.
            Dim back As List(Of VertexElement) = Elements(VertexInformation.DeclaratorFromFormat(CType(fvf, VertexFormats)))
            If back.Count <> elems.Count Then Return VertexFormats.None
            For i As Integer = 0 To back.Count - 1
                If back(i).Offset <> elems(i).Offset OrElse back(i).DeclarationType <> elems(i).DeclarationType OrElse
                   back(i).DeclarationUsage <> elems(i).DeclarationUsage OrElse back(i).UsageIndex <> elems(i).UsageIndex Then
                    Return VertexFormats.None
                End If
            Next
            Return CType(fvf, VertexFormats)
        End Function

        ''' <summary>The element of stream 0 with this usage and index, or Nothing.</summary>
        Friend Function Find(ByVal decl As VertexElement(), ByVal usage As DeclarationUsage, ByVal index As Integer) As VertexElement?
            For Each e As VertexElement In Elements(decl)
                If e.Stream = 0 AndAlso e.DeclarationUsage = usage AndAlso e.UsageIndex = index Then Return e
            Next
            Return Nothing
        End Function

        ''' <summary>Reads an element as up to four floats (colors as 0..1 in B, G, R, A byte order read as R, G, B, A).</summary>
        Friend Function ReadFloats(ByVal data As Byte(), ByVal at As Integer, ByVal t As DeclarationType) As Single()
            Dim v(3) As Single
            If at < 0 OrElse at + TypeSize(t) > data.Length Then Return v
            ' UDec3, Dec3N, Float16Two and Float16Four have no case here, so they read as four
            ' zeros, although Direct3D decodes them as packed and half-float values.
            Select Case t
                Case DeclarationType.Float1, DeclarationType.Float2, DeclarationType.Float3, DeclarationType.Float4
                    For i As Integer = 0 To t - DeclarationType.Float1
                        v(i) = BitConverter.ToSingle(data, at + 4 * i)
                    Next
                Case DeclarationType.Color
                    v(0) = data(at + 2) / 255.0F : v(1) = data(at + 1) / 255.0F : v(2) = data(at) / 255.0F : v(3) = data(at + 3) / 255.0F
                Case DeclarationType.Ubyte4
                    For i As Integer = 0 To 3 : v(i) = data(at + i) : Next
                Case DeclarationType.Ubyte4N
                    For i As Integer = 0 To 3 : v(i) = data(at + i) / 255.0F : Next
                Case DeclarationType.Short2, DeclarationType.Short4
                    For i As Integer = 0 To If(t = DeclarationType.Short2, 1, 3) : v(i) = BitConverter.ToInt16(data, at + 2 * i) : Next
                Case DeclarationType.Short2N, DeclarationType.Short4N
                    For i As Integer = 0 To If(t = DeclarationType.Short2N, 1, 3) : v(i) = BitConverter.ToInt16(data, at + 2 * i) / 32767.0F : Next
                Case DeclarationType.UShort2N, DeclarationType.UShort4N
                    For i As Integer = 0 To If(t = DeclarationType.UShort2N, 1, 3) : v(i) = BitConverter.ToUInt16(data, at + 2 * i) / 65535.0F : Next
            End Select
            Return v
        End Function

        ''' <summary>Writes up to four floats as an element of type t.</summary>
        Friend Sub WriteFloats(ByVal data As Byte(), ByVal at As Integer, ByVal t As DeclarationType, ByVal v As Single())
            If at < 0 OrElse at + TypeSize(t) > data.Length Then Return
            ' The same four types (UDec3, Dec3N, Float16Two, Float16Four) have no case here
            ' either, so their bytes in the buffer are left unchanged.
            Select Case t
                Case DeclarationType.Float1, DeclarationType.Float2, DeclarationType.Float3, DeclarationType.Float4
                    For i As Integer = 0 To t - DeclarationType.Float1
                        Buffer.BlockCopy(BitConverter.GetBytes(v(i)), 0, data, at + 4 * i, 4)
                    Next
                Case DeclarationType.Color
                    data(at + 2) = ToByte(v(0) * 255) : data(at + 1) = ToByte(v(1) * 255) : data(at) = ToByte(v(2) * 255) : data(at + 3) = ToByte(v(3) * 255)
                Case DeclarationType.Ubyte4
                    For i As Integer = 0 To 3 : data(at + i) = ToByte(v(i)) : Next
                Case DeclarationType.Ubyte4N
                    For i As Integer = 0 To 3 : data(at + i) = ToByte(v(i) * 255) : Next
                Case DeclarationType.Short2, DeclarationType.Short4
                    For i As Integer = 0 To If(t = DeclarationType.Short2, 1, 3)
                        Buffer.BlockCopy(BitConverter.GetBytes(CShort(Math.Max(-32768, Math.Min(32767, Math.Round(v(i)))))), 0, data, at + 2 * i, 2)
                    Next
                Case DeclarationType.Short2N, DeclarationType.Short4N
                    For i As Integer = 0 To If(t = DeclarationType.Short2N, 1, 3)
                        Buffer.BlockCopy(BitConverter.GetBytes(CShort(Math.Max(-32767, Math.Min(32767, Math.Round(v(i) * 32767))))), 0, data, at + 2 * i, 2)
                    Next
                Case DeclarationType.UShort2N, DeclarationType.UShort4N
                    For i As Integer = 0 To If(t = DeclarationType.UShort2N, 1, 3)
                        Buffer.BlockCopy(BitConverter.GetBytes(CUShort(Math.Max(0, Math.Min(65535, Math.Round(v(i) * 65535))))), 0, data, at + 2 * i, 2)
                    Next
            End Select
        End Sub

        Private Function ToByte(ByVal f As Single) As Byte
            Return CByte(Math.Max(0, Math.Min(255, Math.Round(f))))
        End Function

        Friend Function ReadVector3(ByVal data As Byte(), ByVal at As Integer) As Vector3
            If at < 0 OrElse at + 12 > data.Length Then Return New Vector3()
            Return New Vector3(BitConverter.ToSingle(data, at), BitConverter.ToSingle(data, at + 4), BitConverter.ToSingle(data, at + 8))
        End Function

        Friend Sub WriteVector3(ByVal data As Byte(), ByVal at As Integer, ByVal v As Vector3)
            If at < 0 OrElse at + 12 > data.Length Then Return
            Buffer.BlockCopy(BitConverter.GetBytes(v.X), 0, data, at, 4)
            Buffer.BlockCopy(BitConverter.GetBytes(v.Y), 0, data, at + 4, 4)
            Buffer.BlockCopy(BitConverter.GetBytes(v.Z), 0, data, at + 8, 4)
        End Sub

    End Module

End Namespace
