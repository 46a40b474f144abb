' Stand-in for Managed DirectX 9: Microsoft.DirectX.Direct3D.Geometry, the D3DX geometry helpers (bounds of vertex
' positions, ray tests against a triangle and a box), computed for real from the data handed in.
Namespace Microsoft.DirectX.Direct3D

    Partial Public NotInheritable Class Geometry
        Private Sub New()
        End Sub

        Public Shared Function DegreeToRadian(ByVal degree As Single) As Single
            Return CSng(degree * (Math.PI / 180.0))
        End Function

        Public Shared Function RadianToDegree(ByVal radian As Single) As Single
            Return CSng(radian * (180.0 / Math.PI))
        End Function

        ' The byte size of one vertex of a flexible vertex format (D3DXGetFVFVertexSize).
        Friend Shared Function FormatSize(ByVal vertexFormat As VertexFormats) As Integer
            Dim f As Integer = CInt(vertexFormat), size As Integer = 0
            Select Case f And &H400E
                Case &H2 : size = 12
                Case &H4, &H6, &H4002 : size = 16
                Case &H8 : size = 20
                Case &HA : size = 24
                Case &HC : size = 28
                Case &HE : size = 32
            End Select
            If (f And &H10) <> 0 Then size += 12
            If (f And &H20) <> 0 Then size += 4
            If (f And &H40) <> 0 Then size += 4
            If (f And &H80) <> 0 Then size += 4
            Dim textures As Integer = (f >> 8) And &HF
            For i As Integer = 0 To textures - 1
                ' D3DFVF_TEXCOORDSIZEn: 0 = two floats, 1 = three, 2 = four, 3 = one.
                Select Case (f >> (16 + i * 2)) And 3
                    Case 0 : size += 8
                    Case 1 : size += 12
                    Case 2 : size += 16
                    Case 3 : size += 4
                End Select
            Next
            Return size
        End Function

        ' The positions (the first three Singles of each vertex) of count vertices, stride bytes apart.
        Private Shared Function Positions(ByVal data As Byte(), ByVal count As Integer, ByVal stride As Integer) As Vector3()
            count = Math.Max(0, Math.Min(count, If(stride > 0 AndAlso data.Length >= 12, (data.Length - 12) \ stride + 1, 0)))
            Dim result(count - 1) As Vector3
            For i As Integer = 0 To count - 1
                Dim o As Integer = i * stride
                result(i) = New Vector3(BitConverter.ToSingle(data, o), BitConverter.ToSingle(data, o + 4), BitConverter.ToSingle(data, o + 8))
            Next
            Return result
        End Function

        ' The stream's bytes from its start, as the D3DX pointer sees them; the stream's position is kept.
        Private Shared Function Positions(ByVal pointsFvf As GraphicsStream, ByVal numVertices As Integer, ByVal stride As Integer) As Vector3()
            Dim keep As Long = pointsFvf.Position
            Dim data(CInt(pointsFvf.Length) - 1) As Byte
            pointsFvf.Position = 0
            pointsFvf.Read(data, 0, data.Length)
            pointsFvf.Position = keep
            Return Positions(data, numVertices, stride)
        End Function

        ' One vertex per array element, stride bytes apart, as D3DX is handed the array's length and the format's size.
        Private Shared Function Positions(ByVal points As Array, ByVal stride As Integer) As Vector3()
            Dim data(points.Length * StructBytes.SizeOfType(points.GetType().GetElementType()) - 1) As Byte
            StructBytes.CopyFromArray(points, data, 0)
            Return Positions(data, points.Length, stride)
        End Function

        ' D3DXComputeBoundingBox: the smallest and largest coordinates of the positions.
        Private Shared Sub BoundingBox(ByVal points As Vector3(), ByRef min As Vector3, ByRef max As Vector3)
            If points.Length = 0 Then
                min = New Vector3() : max = New Vector3()
                Return
            End If
            min = points(0) : max = points(0)
            For Each p As Vector3 In points
                min = Vector3.Minimize(min, p)
                max = Vector3.Maximize(max, p)
            Next
        End Sub

        Public Shared Sub ComputeBoundingBox(ByVal pointsFvf As GraphicsStream, ByVal numVertices As Integer, ByVal stride As Integer, ByRef min As Vector3, ByRef max As Vector3)
            BoundingBox(Positions(pointsFvf, numVertices, stride), min, max)
        End Sub

        Public Shared Sub ComputeBoundingBox(ByVal points As Array, ByVal vertexFormat As VertexFormats, ByRef min As Vector3, ByRef max As Vector3)
            BoundingBox(Positions(points, FormatSize(vertexFormat)), min, max)
        End Sub

        ' D3DXComputeBoundingSphere: the center is the mean of the positions, the radius the largest distance from it.
        Private Shared Function BoundingSphere(ByVal points As Vector3(), ByRef center As Vector3) As Single
            center = New Vector3()
            If points.Length = 0 Then Return 0
            For Each p As Vector3 In points
                center += p
            Next
            center = center * (1.0F / points.Length)
            Dim radius As Single = 0
            For Each p As Vector3 In points
                radius = Math.Max(radius, (p - center).Length())
            Next
            Return radius
        End Function

        Public Shared Function ComputeBoundingSphere(ByVal pointsFvf As GraphicsStream, ByVal numVertices As Integer, ByVal stride As Integer, ByRef center As Vector3) As Single
            Return BoundingSphere(Positions(pointsFvf, numVertices, stride), center)
        End Function

        Public Shared Function ComputeBoundingSphere(ByVal points As Array, ByVal vertexFormat As VertexFormats, ByRef center As Vector3) As Single
            Return BoundingSphere(Positions(points, FormatSize(vertexFormat)), center)
        End Function

        ' D3DXIntersectTri: the ray pos + t dir meets the triangle at p0 + U (p1 - p0) + V (p2 - p0), t >= 0;
        ' Dist is t (in lengths of rayDirection).
        Public Shared Function IntersectTri(ByVal p0 As Vector3, ByVal p1 As Vector3, ByVal p2 As Vector3, ByVal rayPosition As Vector3, ByVal rayDirection As Vector3, ByRef intersectInfo As IntersectInformation) As Boolean
            Dim e1 As Vector3 = p1 - p0, e2 As Vector3 = p2 - p0
            Dim pv As Vector3 = Vector3.Cross(rayDirection, e2)
            Dim det As Single = Vector3.Dot(e1, pv)
            If det = 0 Then Return False
            Dim inv As Single = 1 / det
            Dim tv As Vector3 = rayPosition - p0
            Dim u As Single = Vector3.Dot(tv, pv) * inv
            If u < 0 OrElse u > 1 Then Return False
            Dim qv As Vector3 = Vector3.Cross(tv, e1)
            Dim v As Single = Vector3.Dot(rayDirection, qv) * inv
            If v < 0 OrElse u + v > 1 Then Return False
            Dim t As Single = Vector3.Dot(e2, qv) * inv
            If t < 0 Then Return False
            intersectInfo.U = u
            intersectInfo.V = v
            intersectInfo.Dist = t
            Return True
        End Function

        ' D3DXBoxBoundProbe: whether the ray from rayPosition along rayDirection meets the axis-aligned box (slab test).
        Public Shared Function BoxBoundProbe(ByVal minVertex As Vector3, ByVal maxVertex As Vector3, ByVal rayPosition As Vector3, ByVal rayDirection As Vector3) As Boolean
            Dim tmin As Double = Double.NegativeInfinity, tmax As Double = Double.PositiveInfinity
            Dim mins() As Single = {minVertex.X, minVertex.Y, minVertex.Z}
            Dim maxs() As Single = {maxVertex.X, maxVertex.Y, maxVertex.Z}
            Dim pos() As Single = {rayPosition.X, rayPosition.Y, rayPosition.Z}
            Dim dir() As Single = {rayDirection.X, rayDirection.Y, rayDirection.Z}
            For i As Integer = 0 To 2
                If dir(i) = 0 Then
                    If pos(i) < mins(i) OrElse pos(i) > maxs(i) Then Return False
                Else
                    Dim t1 As Double = (mins(i) - pos(i)) / dir(i), t2 As Double = (maxs(i) - pos(i)) / dir(i)
                    tmin = Math.Max(tmin, Math.Min(t1, t2))
                    tmax = Math.Min(tmax, Math.Max(t1, t2))
                End If
            Next
            Return tmax >= 0 AndAlso tmin <= tmax
        End Function
    End Class

End Namespace
