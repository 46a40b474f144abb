' Stand-in for Managed DirectX 9: Microsoft.DirectX.Plane (ax + by + cz + d = 0), computing what D3DX documents.
Namespace Microsoft.DirectX

    <Serializable()> Partial Public Structure Plane
        Public A As Single
        Public B As Single
        Public C As Single
        Public D As Single

        Public Sub New(ByVal valuePointA As Single, ByVal valuePointB As Single, ByVal valuePointC As Single, ByVal valuePointD As Single)
            A = valuePointA : B = valuePointB : C = valuePointC : D = valuePointD
        End Sub

        ' D3DXPlaneFromPointNormal: the normal gives a, b, c; d = -(point . normal).
        Public Shared Function FromPointNormal(ByVal point As Vector3, ByVal normal As Vector3) As Plane
            Return New Plane(normal.X, normal.Y, normal.Z, -Vector3.Dot(point, normal))
        End Function

        ' D3DXPlaneDotNormal: a x + b y + c z.
        Public Shared Function DotNormal(ByVal p As Plane, ByVal v As Vector3) As Single
            Return p.A * v.X + p.B * v.Y + p.C * v.Z
        End Function

        ' D3DXPlaneDotCoord: a x + b y + c z + d, the signed distance of a point from a normalized plane.
        Public Function Dot(ByVal v As Vector3) As Single
            Return A * v.X + B * v.Y + C * v.Z + D
        End Function

        ' D3DXPlaneDot: a x + b y + c z + d w.
        Public Function Dot(ByVal v As Vector4) As Single
            Return A * v.X + B * v.Y + C * v.Z + D * v.W
        End Function

        ' D3DXPlaneNormalize: a, b, c, d divided by the length of the normal (a, b, c).
        Public Shared Function Normalize(ByVal p As Plane) As Plane
            Dim l As Single = CSng(Math.Sqrt(p.A * p.A + p.B * p.B + p.C * p.C))
            If l = 0 Then Return New Plane()
            Return New Plane(p.A / l, p.B / l, p.C / l, p.D / l)
        End Function

        Public Sub Normalize()
            Dim p As Plane = Normalize(Me)
            A = p.A : B = p.B : C = p.C : D = p.D
        End Sub

        ' D3DXPlaneIntersectLine: the point where the line through v1 and v2 meets the plane;
        ' a line parallel to the plane gives the zero vector, as D3DX writes no result then.
        Public Shared Function IntersectLine(ByVal p As Plane, ByVal v1 As Vector3, ByVal v2 As Vector3) As Vector3
            Dim direction As Vector3 = v2 - v1
            Dim denominator As Single = DotNormal(p, direction)
            If denominator = 0 Then Return New Vector3()
            Return v1 - direction * (p.Dot(v1) / denominator)
        End Function

        Public Shared Operator =(ByVal left As Plane, ByVal right As Plane) As Boolean
            Return left.A = right.A AndAlso left.B = right.B AndAlso left.C = right.C AndAlso left.D = right.D
        End Operator

        Public Shared Operator <>(ByVal left As Plane, ByVal right As Plane) As Boolean
            Return Not left = right
        End Operator

        Public Overrides Function Equals(ByVal compare As Object) As Boolean
            Return TypeOf compare Is Plane AndAlso Me = DirectCast(compare, Plane)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return A.GetHashCode() Xor B.GetHashCode() Xor C.GetHashCode() Xor D.GetHashCode()
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("A: {0} B: {1} C: {2} D: {3}", A, B, C, D)
        End Function
    End Structure

End Namespace
