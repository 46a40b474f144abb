' Stand-in for Managed DirectX 9: Microsoft.DirectX.Vector4, computing what D3DX documents.
Namespace Microsoft.DirectX

    <Serializable()> Partial Public Structure Vector4
        Public X As Single
        Public Y As Single
        Public Z As Single
        Public W As Single

        Public Sub New(ByVal valueX As Single, ByVal valueY As Single, ByVal valueZ As Single, ByVal valueW As Single)
            X = valueX : Y = valueY : Z = valueZ : W = valueW
        End Sub

        Public Shared Operator +(ByVal left As Vector4, ByVal right As Vector4) As Vector4
            Return New Vector4(left.X + right.X, left.Y + right.Y, left.Z + right.Z, left.W + right.W)
        End Operator

        Public Shared Operator -(ByVal left As Vector4, ByVal right As Vector4) As Vector4
            Return New Vector4(left.X - right.X, left.Y - right.Y, left.Z - right.Z, left.W - right.W)
        End Operator

        Public Shared Operator -(ByVal vec As Vector4) As Vector4
            Return New Vector4(-vec.X, -vec.Y, -vec.Z, -vec.W)
        End Operator

        Public Shared Operator *(ByVal left As Vector4, ByVal right As Single) As Vector4
            Return New Vector4(left.X * right, left.Y * right, left.Z * right, left.W * right)
        End Operator

        Public Shared Operator *(ByVal left As Single, ByVal right As Vector4) As Vector4
            Return right * left
        End Operator

        Public Shared Operator =(ByVal left As Vector4, ByVal right As Vector4) As Boolean
            Return left.X = right.X AndAlso left.Y = right.Y AndAlso left.Z = right.Z AndAlso left.W = right.W
        End Operator

        Public Shared Operator <>(ByVal left As Vector4, ByVal right As Vector4) As Boolean
            Return Not left = right
        End Operator

        Public Overrides Function Equals(ByVal compare As Object) As Boolean
            Return TypeOf compare Is Vector4 AndAlso Me = DirectCast(compare, Vector4)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return X.GetHashCode() Xor Y.GetHashCode() Xor Z.GetHashCode() Xor W.GetHashCode()
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("X: {0} Y: {1} Z: {2} W: {3}", X, Y, Z, W)
        End Function

        Public Function Length() As Single
            Return CSng(Math.Sqrt(X * X + Y * Y + Z * Z + W * W))
        End Function

        Public Function LengthSq() As Single
            Return X * X + Y * Y + Z * Z + W * W
        End Function

        Public Shared Function Dot(ByVal left As Vector4, ByVal right As Vector4) As Single
            Return left.X * right.X + left.Y * right.Y + left.Z * right.Z + left.W * right.W
        End Function

        ' D3DXVec4Cross: the four-dimensional cross product of three vectors.
        Public Shared Function Cross(ByVal v1 As Vector4, ByVal v2 As Vector4, ByVal v3 As Vector4) As Vector4
            Dim a As Single = v2.X * v3.Y - v2.Y * v3.X
            Dim b As Single = v2.X * v3.Z - v2.Z * v3.X
            Dim c As Single = v2.X * v3.W - v2.W * v3.X
            Dim d As Single = v2.Y * v3.Z - v2.Z * v3.Y
            Dim e As Single = v2.Y * v3.W - v2.W * v3.Y
            Dim f As Single = v2.Z * v3.W - v2.W * v3.Z
            Return New Vector4(v1.Y * f - v1.Z * e + v1.W * d, -(v1.X * f) + v1.Z * c - v1.W * b, v1.X * e - v1.Y * c + v1.W * a, -(v1.X * d) + v1.Y * b - v1.Z * a)
        End Function

        Public Shared Function Normalize(ByVal source As Vector4) As Vector4
            Dim l As Single = source.Length()
            If l = 0 Then Return New Vector4()
            Return source * (1 / l)
        End Function

        Public Sub Normalize()
            Assign(Normalize(Me))
        End Sub

        Public Shared Function Lerp(ByVal left As Vector4, ByVal right As Vector4, ByVal interpolater As Single) As Vector4
            Return left + (right - left) * interpolater
        End Function

        Public Shared Function BaryCentric(ByVal v1 As Vector4, ByVal v2 As Vector4, ByVal v3 As Vector4, ByVal f As Single, ByVal g As Single) As Vector4
            Return v1 + (v2 - v1) * f + (v3 - v1) * g
        End Function

        Public Shared Function Hermite(ByVal position As Vector4, ByVal tangent As Vector4, ByVal position2 As Vector4, ByVal tangent2 As Vector4, ByVal weightingFactor As Single) As Vector4
            Dim s As Single = weightingFactor, s2 As Single = s * s, s3 As Single = s2 * s
            Return position * (2 * s3 - 3 * s2 + 1) + position2 * (-2 * s3 + 3 * s2) + tangent * (s3 - 2 * s2 + s) + tangent2 * (s3 - s2)
        End Function

        Public Shared Function CatmullRom(ByVal position1 As Vector4, ByVal position2 As Vector4, ByVal position3 As Vector4, ByVal position4 As Vector4, ByVal weightingFactor As Single) As Vector4
            Dim s As Single = weightingFactor, s2 As Single = s * s, s3 As Single = s2 * s
            Return (position1 * (-s3 + 2 * s2 - s) + position2 * (3 * s3 - 5 * s2 + 2) + position3 * (-3 * s3 + 4 * s2 + s) + position4 * (s3 - s2)) * 0.5F
        End Function

        Private Sub Assign(ByVal v As Vector4)
            X = v.X : Y = v.Y : Z = v.Z : W = v.W
        End Sub
    End Structure

End Namespace
