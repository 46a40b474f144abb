' Stand-in for Managed DirectX 9: Microsoft.DirectX.Vector2, computing what D3DX documents (row vectors, v * M).
Namespace Microsoft.DirectX

    <Serializable()> Partial Public Structure Vector2
        Public X As Single
        Public Y As Single

        Public Sub New(ByVal valueX As Single, ByVal valueY As Single)
            X = valueX : Y = valueY
        End Sub

        Public Shared Operator +(ByVal left As Vector2, ByVal right As Vector2) As Vector2
            Return New Vector2(left.X + right.X, left.Y + right.Y)
        End Operator

        Public Shared Operator -(ByVal left As Vector2, ByVal right As Vector2) As Vector2
            Return New Vector2(left.X - right.X, left.Y - right.Y)
        End Operator

        Public Shared Operator -(ByVal vec As Vector2) As Vector2
            Return New Vector2(-vec.X, -vec.Y)
        End Operator

        Public Shared Operator *(ByVal left As Vector2, ByVal right As Single) As Vector2
            Return New Vector2(left.X * right, left.Y * right)
        End Operator

        Public Shared Operator *(ByVal left As Single, ByVal right As Vector2) As Vector2
            Return right * left
        End Operator

        Public Shared Operator =(ByVal left As Vector2, ByVal right As Vector2) As Boolean
            Return left.X = right.X AndAlso left.Y = right.Y
        End Operator

        Public Shared Operator <>(ByVal left As Vector2, ByVal right As Vector2) As Boolean
            Return Not left = right
        End Operator

        Public Overrides Function Equals(ByVal compare As Object) As Boolean
            Return TypeOf compare Is Vector2 AndAlso Me = DirectCast(compare, Vector2)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return X.GetHashCode() Xor Y.GetHashCode()
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("X: {0} Y: {1}", X, Y)
        End Function

        Public Function Length() As Single
            Return CSng(Math.Sqrt(X * X + Y * Y))
        End Function

        Public Function LengthSq() As Single
            Return X * X + Y * Y
        End Function

        Public Shared Function Dot(ByVal left As Vector2, ByVal right As Vector2) As Single
            Return left.X * right.X + left.Y * right.Y
        End Function

        ' D3DXVec2CCW: the z component of the cross product of the two vectors.
        Public Shared Function Ccw(ByVal left As Vector2, ByVal right As Vector2) As Single
            Return left.X * right.Y - left.Y * right.X
        End Function

        Public Shared Function Normalize(ByVal source As Vector2) As Vector2
            Dim l As Single = source.Length()
            If l = 0 Then Return New Vector2()
            Return New Vector2(source.X / l, source.Y / l)
        End Function

        Public Sub Normalize()
            Assign(Normalize(Me))
        End Sub

        Public Shared Function Lerp(ByVal left As Vector2, ByVal right As Vector2, ByVal interpolater As Single) As Vector2
            Return left + (right - left) * interpolater
        End Function

        Public Shared Function BaryCentric(ByVal v1 As Vector2, ByVal v2 As Vector2, ByVal v3 As Vector2, ByVal f As Single, ByVal g As Single) As Vector2
            Return v1 + (v2 - v1) * f + (v3 - v1) * g
        End Function

        Public Shared Function Hermite(ByVal position As Vector2, ByVal tangent As Vector2, ByVal position2 As Vector2, ByVal tangent2 As Vector2, ByVal weightingFactor As Single) As Vector2
            Dim s As Single = weightingFactor, s2 As Single = s * s, s3 As Single = s2 * s
            Return position * (2 * s3 - 3 * s2 + 1) + position2 * (-2 * s3 + 3 * s2) + tangent * (s3 - 2 * s2 + s) + tangent2 * (s3 - s2)
        End Function

        Public Shared Function CatmullRom(ByVal position1 As Vector2, ByVal position2 As Vector2, ByVal position3 As Vector2, ByVal position4 As Vector2, ByVal weightingFactor As Single) As Vector2
            Dim s As Single = weightingFactor, s2 As Single = s * s, s3 As Single = s2 * s
            Return (position1 * (-s3 + 2 * s2 - s) + position2 * (3 * s3 - 5 * s2 + 2) + position3 * (-3 * s3 + 4 * s2 + s) + position4 * (s3 - s2)) * 0.5F
        End Function

        ' D3DXVec2TransformCoord: (x, y, 0, 1) * M, divided by w.
        Public Shared Function TransformCoordinate(ByVal source As Vector2, ByVal sourceMatrix As Matrix) As Vector2
            Dim m As Matrix = sourceMatrix
            Dim w As Single = source.X * m.M14 + source.Y * m.M24 + m.M44
            Dim r As New Vector2(source.X * m.M11 + source.Y * m.M21 + m.M41, source.X * m.M12 + source.Y * m.M22 + m.M42)
            Return New Vector2(r.X / w, r.Y / w)
        End Function

        Private Sub Assign(ByVal v As Vector2)
            X = v.X : Y = v.Y
        End Sub
    End Structure

End Namespace
