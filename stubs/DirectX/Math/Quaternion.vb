' Stand-in for Managed DirectX 9: Microsoft.DirectX.Quaternion, computing what D3DX documents
' (Multiply(q1, q2) is the rotation q1 followed by q2, that is q2 * q1 in Hamilton's order).
Namespace Microsoft.DirectX

    <Serializable()> Partial Public Structure Quaternion
        Public X As Single
        Public Y As Single
        Public Z As Single
        Public W As Single

        Public Sub New(ByVal valueX As Single, ByVal valueY As Single, ByVal valueZ As Single, ByVal valueW As Single)
            X = valueX : Y = valueY : Z = valueZ : W = valueW
        End Sub

        Public Shared ReadOnly Property Identity() As Quaternion
            Get
                Return New Quaternion(0, 0, 0, 1)
            End Get
        End Property

        Public Shared Operator +(ByVal left As Quaternion, ByVal right As Quaternion) As Quaternion
            Return New Quaternion(left.X + right.X, left.Y + right.Y, left.Z + right.Z, left.W + right.W)
        End Operator

        Public Shared Operator -(ByVal left As Quaternion, ByVal right As Quaternion) As Quaternion
            Return New Quaternion(left.X - right.X, left.Y - right.Y, left.Z - right.Z, left.W - right.W)
        End Operator

        Public Shared Operator *(ByVal left As Quaternion, ByVal right As Quaternion) As Quaternion
            Return Multiply(left, right)
        End Operator

        Private Shared Function Scaled(ByVal q As Quaternion, ByVal s As Single) As Quaternion
            Return New Quaternion(q.X * s, q.Y * s, q.Z * s, q.W * s)
        End Function

        Public Shared Operator =(ByVal left As Quaternion, ByVal right As Quaternion) As Boolean
            Return left.X = right.X AndAlso left.Y = right.Y AndAlso left.Z = right.Z AndAlso left.W = right.W
        End Operator

        Public Shared Operator <>(ByVal left As Quaternion, ByVal right As Quaternion) As Boolean
            Return Not left = right
        End Operator

        Public Overrides Function Equals(ByVal compare As Object) As Boolean
            Return TypeOf compare Is Quaternion AndAlso Me = DirectCast(compare, Quaternion)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return X.GetHashCode() Xor Y.GetHashCode() Xor Z.GetHashCode() Xor W.GetHashCode()
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("X: {0} Y: {1} Z: {2} W: {3}", X, Y, Z, W)
        End Function

        Public Shared Function Add(ByVal m1 As Quaternion, ByVal m2 As Quaternion) As Quaternion
            Return m1 + m2
        End Function

        Public Shared Function Dot(ByVal v1 As Quaternion, ByVal v2 As Quaternion) As Single
            Return v1.X * v2.X + v1.Y * v2.Y + v1.Z * v2.Z + v1.W * v2.W
        End Function

        Public Shared Function LengthSq(ByVal v As Quaternion) As Single
            Return Dot(v, v)
        End Function

        Public Shared Function Length(ByVal v As Quaternion) As Single
            Return CSng(Math.Sqrt(Dot(v, v)))
        End Function

        Public Shared Function Conjugate(ByVal q As Quaternion) As Quaternion
            Return New Quaternion(-q.X, -q.Y, -q.Z, q.W)
        End Function

        Public Shared Function Normalize(ByVal q As Quaternion) As Quaternion
            Dim l As Single = Length(q)
            If l = 0 Then Return New Quaternion()
            Return Scaled(q, 1 / l)
        End Function

        Public Sub Normalize()
            Assign(Normalize(Me))
        End Sub

        ' D3DXQuaternionInverse: the conjugate divided by the squared length.
        Public Shared Function Invert(ByVal q As Quaternion) As Quaternion
            Dim n As Single = LengthSq(q)
            If n = 0 Then Return New Quaternion()
            Return Scaled(Conjugate(q), 1 / n)
        End Function

        ' D3DXQuaternionMultiply(q1, q2) = q2 * q1.
        Public Shared Function Multiply(ByVal m1 As Quaternion, ByVal m2 As Quaternion) As Quaternion
            Return New Quaternion(m2.W * m1.X + m2.X * m1.W + m2.Y * m1.Z - m2.Z * m1.Y,
                                  m2.W * m1.Y - m2.X * m1.Z + m2.Y * m1.W + m2.Z * m1.X,
                                  m2.W * m1.Z + m2.X * m1.Y - m2.Y * m1.X + m2.Z * m1.W,
                                  m2.W * m1.W - m2.X * m1.X - m2.Y * m1.Y - m2.Z * m1.Z)
        End Function

        ' Exp of a pure quaternion (0, v): (sin|v| v/|v|, cos|v|).
        Public Shared Function Exp(ByVal q As Quaternion) As Quaternion
            Dim n As Double = Math.Sqrt(q.X * q.X + q.Y * q.Y + q.Z * q.Z)
            If n = 0 Then Return Identity
            Dim s As Single = CSng(Math.Sin(n) / n)
            Return New Quaternion(q.X * s, q.Y * s, q.Z * s, CSng(Math.Cos(n)))
        End Function

        ' Ln of a unit quaternion (sin t v, cos t): (t v, 0).
        Public Shared Function Ln(ByVal q As Quaternion) As Quaternion
            Dim n As Double = Math.Sqrt(q.X * q.X + q.Y * q.Y + q.Z * q.Z)
            If n = 0 Then Return New Quaternion()
            Dim s As Single = CSng(Math.Atan2(n, q.W) / n)
            Return New Quaternion(q.X * s, q.Y * s, q.Z * s, 0)
        End Function

        Public Shared Function RotationAxis(ByVal v As Vector3, ByVal angle As Single) As Quaternion
            Dim a As Vector3 = Vector3.Normalize(v)
            Dim s As Single = CSng(Math.Sin(angle / 2))
            Return New Quaternion(a.X * s, a.Y * s, a.Z * s, CSng(Math.Cos(angle / 2)))
        End Function

        ' D3DXQuaternionRotationYawPitchRoll: the rotation of Matrix.RotationYawPitchRoll.
        Public Shared Function RotationYawPitchRoll(ByVal yaw As Single, ByVal pitch As Single, ByVal roll As Single) As Quaternion
            Dim sy As Double = Math.Sin(yaw / 2), cy As Double = Math.Cos(yaw / 2)
            Dim sp As Double = Math.Sin(pitch / 2), cp As Double = Math.Cos(pitch / 2)
            Dim sr As Double = Math.Sin(roll / 2), cr As Double = Math.Cos(roll / 2)
            Return New Quaternion(CSng(sy * cp * sr + cy * sp * cr), CSng(sy * cp * cr - cy * sp * sr), CSng(cy * cp * sr - sy * sp * cr), CSng(cy * cp * cr + sy * sp * sr))
        End Function

        ' D3DXQuaternionRotationMatrix: the rotation held in the upper 3x3 of the matrix.
        Public Shared Function RotationMatrix(ByVal m As Matrix) As Quaternion
            Dim trace As Double = m.M11 + m.M22 + m.M33
            Dim s As Double
            If trace > 0 Then
                s = 2 * Math.Sqrt(trace + 1)
                Return New Quaternion(CSng((m.M23 - m.M32) / s), CSng((m.M31 - m.M13) / s), CSng((m.M12 - m.M21) / s), CSng(0.25 * s))
            ElseIf m.M11 >= m.M22 AndAlso m.M11 >= m.M33 Then
                s = 2 * Math.Sqrt(1 + m.M11 - m.M22 - m.M33)
                Return New Quaternion(CSng(0.25 * s), CSng((m.M12 + m.M21) / s), CSng((m.M13 + m.M31) / s), CSng((m.M23 - m.M32) / s))
            ElseIf m.M22 >= m.M33 Then
                s = 2 * Math.Sqrt(1 + m.M22 - m.M11 - m.M33)
                Return New Quaternion(CSng((m.M12 + m.M21) / s), CSng(0.25 * s), CSng((m.M23 + m.M32) / s), CSng((m.M31 - m.M13) / s))
            Else
                s = 2 * Math.Sqrt(1 + m.M33 - m.M11 - m.M22)
                Return New Quaternion(CSng((m.M13 + m.M31) / s), CSng((m.M23 + m.M32) / s), CSng(0.25 * s), CSng((m.M12 - m.M21) / s))
            End If
        End Function

        ' D3DXQuaternionSlerp: along the shorter arc.
        Public Shared Function Slerp(ByVal q1 As Quaternion, ByVal q2 As Quaternion, ByVal t As Single) As Quaternion
            Dim d As Double = Dot(q1, q2), sign As Double = 1
            If d < 0 Then sign = -1 : d = -d
            Dim a As Double = 1 - t, b As Double = t
            If 1 - d > 0.001 Then
                Dim theta As Double = Math.Acos(d)
                a = Math.Sin(theta * (1 - t)) / Math.Sin(theta)
                b = Math.Sin(theta * t) / Math.Sin(theta)
            End If
            b *= sign
            Return New Quaternion(CSng(a * q1.X + b * q2.X), CSng(a * q1.Y + b * q2.Y), CSng(a * q1.Z + b * q2.Z), CSng(a * q1.W + b * q2.W))
        End Function

        ' D3DXQuaternionBaryCentric: Slerp(Slerp(q1, q2, f + g), Slerp(q1, q3, f + g), g / (f + g)).
        Public Shared Function BaryCentric(ByVal q1 As Quaternion, ByVal q2 As Quaternion, ByVal q3 As Quaternion, ByVal f As Single, ByVal g As Single) As Quaternion
            If f + g = 0 Then Return q1
            Return Slerp(Slerp(q1, q2, f + g), Slerp(q1, q3, f + g), g / (f + g))
        End Function

        ' D3DXQuaternionSquad: Slerp(Slerp(q1, c, t), Slerp(a, b, t), 2t(1 - t)).
        Public Shared Function Squad(ByVal q1 As Quaternion, ByVal a As Quaternion, ByVal b As Quaternion, ByVal c As Quaternion, ByVal t As Single) As Quaternion
            Return Slerp(Slerp(q1, c, t), Slerp(a, b, t), 2 * t * (1 - t))
        End Function

        ' D3DXQuaternionSquadSetup: the control points of a Squad between q1 and q2.
        Public Shared Sub SquadSetup(ByRef outA As Quaternion, ByRef outB As Quaternion, ByRef outC As Quaternion, ByVal q0 As Quaternion, ByVal q1 As Quaternion, ByVal q2 As Quaternion, ByVal q3 As Quaternion)
            If Dot(q0, q1) < 0 Then q0 = Scaled(q0, -1)
            If Dot(q1, q2) < 0 Then q2 = Scaled(q2, -1)
            If Dot(q2, q3) < 0 Then q3 = Scaled(q3, -1)
            Dim i1 As Quaternion = Invert(q1)
            outA = Multiply(q1, Exp(Scaled(Ln(Multiply(i1, q2)) + Ln(Multiply(i1, q0)), -0.25F)))
            Dim i2 As Quaternion = Invert(q2)
            outB = Multiply(q2, Exp(Scaled(Ln(Multiply(i2, q3)) + Ln(Multiply(i2, q1)), -0.25F)))
            outC = q2
        End Sub

        ' D3DXQuaternionToAxisAngle: the axis is (x, y, z), the angle 2 acos(w).
        Public Shared Sub ToAxisAngle(ByVal q As Quaternion, ByRef axis As Vector3, ByRef angle As Single)
            axis = New Vector3(q.X, q.Y, q.Z)
            angle = CSng(2 * Math.Acos(Math.Max(-1, Math.Min(1, q.W))))
        End Sub

        ' The instance forms replace this quaternion with the result, as D3DX's out parameter does.
        Private Sub Assign(ByVal q As Quaternion)
            X = q.X : Y = q.Y : Z = q.Z : W = q.W
        End Sub

        Public Function Length() As Single
            Return Length(Me)
        End Function

        Public Function LengthSq() As Single
            Return LengthSq(Me)
        End Function

        Public Sub Invert()
            Assign(Invert(Me))
        End Sub

        Public Sub Exp()
            Assign(Exp(Me))
        End Sub

        Public Sub Ln()
            Assign(Ln(Me))
        End Sub

        Public Sub Multiply(ByVal q As Quaternion)
            Assign(Multiply(Me, q))
        End Sub

        Public Sub RotateAxis(ByVal v As Vector3, ByVal angle As Single)
            Assign(RotationAxis(v, angle))
        End Sub

        Public Sub RotateMatrix(ByVal m As Matrix)
            Assign(RotationMatrix(m))
        End Sub

        Public Sub RotateYawPitchRoll(ByVal yaw As Single, ByVal pitch As Single, ByVal roll As Single)
            Assign(RotationYawPitchRoll(yaw, pitch, roll))
        End Sub
    End Structure

End Namespace
