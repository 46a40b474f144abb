' Stand-in for Managed DirectX 9: Microsoft.DirectX.Vector3, computing what D3DX documents (row vectors, v * M).
Namespace Microsoft.DirectX

    <Serializable()> Partial Public Structure Vector3
        Public X As Single
        Public Y As Single
        Public Z As Single

        Public Sub New(ByVal valueX As Single, ByVal valueY As Single, ByVal valueZ As Single)
            X = valueX : Y = valueY : Z = valueZ
        End Sub

        Public Shared ReadOnly Property Empty() As Vector3
            Get
                Return New Vector3()
            End Get
        End Property

        Public Shared Operator +(ByVal left As Vector3, ByVal right As Vector3) As Vector3
            Return New Vector3(left.X + right.X, left.Y + right.Y, left.Z + right.Z)
        End Operator

        Public Shared Operator -(ByVal left As Vector3, ByVal right As Vector3) As Vector3
            Return New Vector3(left.X - right.X, left.Y - right.Y, left.Z - right.Z)
        End Operator

        Public Shared Operator -(ByVal vec As Vector3) As Vector3
            Return New Vector3(-vec.X, -vec.Y, -vec.Z)
        End Operator

        Public Shared Operator *(ByVal left As Vector3, ByVal right As Single) As Vector3
            Return New Vector3(left.X * right, left.Y * right, left.Z * right)
        End Operator

        Public Shared Operator *(ByVal left As Single, ByVal right As Vector3) As Vector3
            Return right * left
        End Operator

        ' Each component divided by the scalar (the modeler divides terrain positions this way).
        Public Shared Operator /(ByVal left As Vector3, ByVal right As Single) As Vector3
            Return New Vector3(left.X / right, left.Y / right, left.Z / right)
        End Operator

        Public Shared Operator =(ByVal left As Vector3, ByVal right As Vector3) As Boolean
            Return left.X = right.X AndAlso left.Y = right.Y AndAlso left.Z = right.Z
        End Operator

        Public Shared Operator <>(ByVal left As Vector3, ByVal right As Vector3) As Boolean
            Return Not left = right
        End Operator

        Public Overrides Function Equals(ByVal compare As Object) As Boolean
            Return TypeOf compare Is Vector3 AndAlso Me = DirectCast(compare, Vector3)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return X.GetHashCode() Xor Y.GetHashCode() Xor Z.GetHashCode()
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("X: {0} Y: {1} Z: {2}", X, Y, Z)
        End Function

        Public Function Length() As Single
            Return CSng(Math.Sqrt(X * X + Y * Y + Z * Z))
        End Function

        Public Shared Function Length(ByVal source As Vector3) As Single
            Return source.Length()
        End Function

        Public Function LengthSq() As Single
            Return X * X + Y * Y + Z * Z
        End Function

        Public Shared Function Dot(ByVal left As Vector3, ByVal right As Vector3) As Single
            Return left.X * right.X + left.Y * right.Y + left.Z * right.Z
        End Function

        Public Shared Function Cross(ByVal left As Vector3, ByVal right As Vector3) As Vector3
            Return New Vector3(left.Y * right.Z - left.Z * right.Y, left.Z * right.X - left.X * right.Z, left.X * right.Y - left.Y * right.X)
        End Function

        ' D3DXVec3Normalize: a zero vector stays zero.
        Public Shared Function Normalize(ByVal source As Vector3) As Vector3
            Dim l As Single = source.Length()
            If l = 0 Then Return New Vector3()
            Return New Vector3(source.X / l, source.Y / l, source.Z / l)
        End Function

        Public Sub Normalize()
            Assign(Normalize(Me))
        End Sub

        Public Shared Function Subtract(ByVal left As Vector3, ByVal right As Vector3) As Vector3
            Return left - right
        End Function

        Public Sub Subtract(ByVal source As Vector3)
            Assign(Me - source)
        End Sub

        Public Shared Function Multiply(ByVal source As Vector3, ByVal f As Single) As Vector3
            Return source * f
        End Function

        Public Shared Function Scale(ByVal source As Vector3, ByVal scalingFactor As Single) As Vector3
            Return source * scalingFactor
        End Function

        Public Sub Scale(ByVal scalingFactor As Single)
            Assign(Me * scalingFactor)
        End Sub

        Public Shared Function Minimize(ByVal left As Vector3, ByVal right As Vector3) As Vector3
            Return New Vector3(Math.Min(left.X, right.X), Math.Min(left.Y, right.Y), Math.Min(left.Z, right.Z))
        End Function

        Public Sub Minimize(ByVal source As Vector3)
            Assign(Minimize(Me, source))
        End Sub

        Public Shared Function Maximize(ByVal left As Vector3, ByVal right As Vector3) As Vector3
            Return New Vector3(Math.Max(left.X, right.X), Math.Max(left.Y, right.Y), Math.Max(left.Z, right.Z))
        End Function

        Public Sub Maximize(ByVal source As Vector3)
            Assign(Maximize(Me, source))
        End Sub

        Public Shared Function Lerp(ByVal left As Vector3, ByVal right As Vector3, ByVal interpolater As Single) As Vector3
            Return left + (right - left) * interpolater
        End Function

        Public Shared Function BaryCentric(ByVal v1 As Vector3, ByVal v2 As Vector3, ByVal v3 As Vector3, ByVal f As Single, ByVal g As Single) As Vector3
            Return v1 + (v2 - v1) * f + (v3 - v1) * g
        End Function

        Public Shared Function Hermite(ByVal position As Vector3, ByVal tangent As Vector3, ByVal position2 As Vector3, ByVal tangent2 As Vector3, ByVal weightingFactor As Single) As Vector3
            Dim s As Single = weightingFactor, s2 As Single = s * s, s3 As Single = s2 * s
            Return position * (2 * s3 - 3 * s2 + 1) + position2 * (-2 * s3 + 3 * s2) + tangent * (s3 - 2 * s2 + s) + tangent2 * (s3 - s2)
        End Function

        Public Shared Function CatmullRom(ByVal position1 As Vector3, ByVal position2 As Vector3, ByVal position3 As Vector3, ByVal position4 As Vector3, ByVal weightingFactor As Single) As Vector3
            Dim s As Single = weightingFactor, s2 As Single = s * s, s3 As Single = s2 * s
            Return (position1 * (-s3 + 2 * s2 - s) + position2 * (3 * s3 - 5 * s2 + 2) + position3 * (-3 * s3 + 4 * s2 + s) + position4 * (s3 - s2)) * 0.5F
        End Function

        Private Sub Assign(ByVal v As Vector3)
            X = v.X : Y = v.Y : Z = v.Z
        End Sub
    End Structure

End Namespace
