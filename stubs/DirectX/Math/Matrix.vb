' Stand-in for Managed DirectX 9: Microsoft.DirectX.Matrix, computing what D3DX documents (row vectors, v * M;
' left-handed view and projection). Instance methods such as Translate or Scale replace the matrix, as D3DX's out parameter does.
Namespace Microsoft.DirectX

    <Serializable()> Partial Public Structure Matrix
        Public M11 As Single, M12 As Single, M13 As Single, M14 As Single
        Public M21 As Single, M22 As Single, M23 As Single, M24 As Single
        Public M31 As Single, M32 As Single, M33 As Single, M34 As Single
        Public M41 As Single, M42 As Single, M43 As Single, M44 As Single

        Public Shared ReadOnly Property Identity() As Matrix
            Get
                Dim m As New Matrix()
                m.M11 = 1 : m.M22 = 1 : m.M33 = 1 : m.M44 = 1
                Return m
            End Get
        End Property

        Public Shared ReadOnly Property Zero() As Matrix
            Get
                Return New Matrix()
            End Get
        End Property

        ' Element access by row and column (0 to 3).
        Private Property Item(ByVal row As Integer, ByVal column As Integer) As Single
            Get
                Select Case row * 4 + column
                    Case 0 : Return M11
                    Case 1 : Return M12
                    Case 2 : Return M13
                    Case 3 : Return M14
                    Case 4 : Return M21
                    Case 5 : Return M22
                    Case 6 : Return M23
                    Case 7 : Return M24
                    Case 8 : Return M31
                    Case 9 : Return M32
                    Case 10 : Return M33
                    Case 11 : Return M34
                    Case 12 : Return M41
                    Case 13 : Return M42
                    Case 14 : Return M43
                    Case Else : Return M44
                End Select
            End Get
            Set(ByVal value As Single)
                Select Case row * 4 + column
                    Case 0 : M11 = value
                    Case 1 : M12 = value
                    Case 2 : M13 = value
                    Case 3 : M14 = value
                    Case 4 : M21 = value
                    Case 5 : M22 = value
                    Case 6 : M23 = value
                    Case 7 : M24 = value
                    Case 8 : M31 = value
                    Case 9 : M32 = value
                    Case 10 : M33 = value
                    Case 11 : M34 = value
                    Case 12 : M41 = value
                    Case 13 : M42 = value
                    Case 14 : M43 = value
                    Case Else : M44 = value
                End Select
            End Set
        End Property

        Private Sub Assign(ByVal m As Matrix)
            M11 = m.M11 : M12 = m.M12 : M13 = m.M13 : M14 = m.M14
            M21 = m.M21 : M22 = m.M22 : M23 = m.M23 : M24 = m.M24
            M31 = m.M31 : M32 = m.M32 : M33 = m.M33 : M34 = m.M34
            M41 = m.M41 : M42 = m.M42 : M43 = m.M43 : M44 = m.M44
        End Sub

        Public Shared Operator *(ByVal a As Matrix, ByVal b As Matrix) As Matrix
            Dim r As Matrix
            r.M11 = a.M11 * b.M11 + a.M12 * b.M21 + a.M13 * b.M31 + a.M14 * b.M41
            r.M12 = a.M11 * b.M12 + a.M12 * b.M22 + a.M13 * b.M32 + a.M14 * b.M42
            r.M13 = a.M11 * b.M13 + a.M12 * b.M23 + a.M13 * b.M33 + a.M14 * b.M43
            r.M14 = a.M11 * b.M14 + a.M12 * b.M24 + a.M13 * b.M34 + a.M14 * b.M44
            r.M21 = a.M21 * b.M11 + a.M22 * b.M21 + a.M23 * b.M31 + a.M24 * b.M41
            r.M22 = a.M21 * b.M12 + a.M22 * b.M22 + a.M23 * b.M32 + a.M24 * b.M42
            r.M23 = a.M21 * b.M13 + a.M22 * b.M23 + a.M23 * b.M33 + a.M24 * b.M43
            r.M24 = a.M21 * b.M14 + a.M22 * b.M24 + a.M23 * b.M34 + a.M24 * b.M44
            r.M31 = a.M31 * b.M11 + a.M32 * b.M21 + a.M33 * b.M31 + a.M34 * b.M41
            r.M32 = a.M31 * b.M12 + a.M32 * b.M22 + a.M33 * b.M32 + a.M34 * b.M42
            r.M33 = a.M31 * b.M13 + a.M32 * b.M23 + a.M33 * b.M33 + a.M34 * b.M43
            r.M34 = a.M31 * b.M14 + a.M32 * b.M24 + a.M33 * b.M34 + a.M34 * b.M44
            r.M41 = a.M41 * b.M11 + a.M42 * b.M21 + a.M43 * b.M31 + a.M44 * b.M41
            r.M42 = a.M41 * b.M12 + a.M42 * b.M22 + a.M43 * b.M32 + a.M44 * b.M42
            r.M43 = a.M41 * b.M13 + a.M42 * b.M23 + a.M43 * b.M33 + a.M44 * b.M43
            r.M44 = a.M41 * b.M14 + a.M42 * b.M24 + a.M43 * b.M34 + a.M44 * b.M44
            Return r
        End Operator

        Public Shared Operator +(ByVal left As Matrix, ByVal right As Matrix) As Matrix
            Dim r As New Matrix()
            For i As Integer = 0 To 15
                r.Item(i \ 4, i Mod 4) = left.Item(i \ 4, i Mod 4) + right.Item(i \ 4, i Mod 4)
            Next
            Return r
        End Operator

        Public Shared Operator -(ByVal left As Matrix, ByVal right As Matrix) As Matrix
            Dim r As New Matrix()
            For i As Integer = 0 To 15
                r.Item(i \ 4, i Mod 4) = left.Item(i \ 4, i Mod 4) - right.Item(i \ 4, i Mod 4)
            Next
            Return r
        End Operator

        Public Shared Operator =(ByVal left As Matrix, ByVal right As Matrix) As Boolean
            For i As Integer = 0 To 15
                If left.Item(i \ 4, i Mod 4) <> right.Item(i \ 4, i Mod 4) Then Return False
            Next
            Return True
        End Operator

        Public Shared Operator <>(ByVal left As Matrix, ByVal right As Matrix) As Boolean
            Return Not left = right
        End Operator

        Public Overrides Function Equals(ByVal compare As Object) As Boolean
            Return TypeOf compare Is Matrix AndAlso Me = DirectCast(compare, Matrix)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Dim h As Integer = 0
            For i As Integer = 0 To 15
                h = h Xor Item(i \ 4, i Mod 4).GetHashCode()
            Next
            Return h
        End Function

        Public Overrides Function ToString() As String
            Return String.Format("[{0} {1} {2} {3}] [{4} {5} {6} {7}] [{8} {9} {10} {11}] [{12} {13} {14} {15}]", M11, M12, M13, M14, M21, M22, M23, M24, M31, M32, M33, M34, M41, M42, M43, M44)
        End Function

        Public Shared Function Multiply(ByVal left As Matrix, ByVal right As Matrix) As Matrix
            Return left * right
        End Function

        Public Sub Multiply(ByVal source As Matrix)
            Assign(Me * source)
        End Sub

        Public Shared Function TransposeMatrix(ByVal source As Matrix) As Matrix
            Dim r As New Matrix()
            For i As Integer = 0 To 3
                For j As Integer = 0 To 3
                    r.Item(i, j) = source.Item(j, i)
                Next
            Next
            Return r
        End Function

        Public Sub Transpose(ByVal source As Matrix)
            Assign(TransposeMatrix(source))
        End Sub

        ' D3DXMatrixInverse by cofactors; a singular matrix (determinant 0) gives Matrix.Zero, as D3DX writes no result then.
        Public Shared Function Invert(ByVal source As Matrix) As Matrix
            Dim a(15) As Double, inv(15) As Double
            For i As Integer = 0 To 15
                a(i) = source.Item(i \ 4, i Mod 4)
            Next
            inv(0) = a(5) * a(10) * a(15) - a(5) * a(11) * a(14) - a(9) * a(6) * a(15) + a(9) * a(7) * a(14) + a(13) * a(6) * a(11) - a(13) * a(7) * a(10)
            inv(4) = -a(4) * a(10) * a(15) + a(4) * a(11) * a(14) + a(8) * a(6) * a(15) - a(8) * a(7) * a(14) - a(12) * a(6) * a(11) + a(12) * a(7) * a(10)
            inv(8) = a(4) * a(9) * a(15) - a(4) * a(11) * a(13) - a(8) * a(5) * a(15) + a(8) * a(7) * a(13) + a(12) * a(5) * a(11) - a(12) * a(7) * a(9)
            inv(12) = -a(4) * a(9) * a(14) + a(4) * a(10) * a(13) + a(8) * a(5) * a(14) - a(8) * a(6) * a(13) - a(12) * a(5) * a(10) + a(12) * a(6) * a(9)
            inv(1) = -a(1) * a(10) * a(15) + a(1) * a(11) * a(14) + a(9) * a(2) * a(15) - a(9) * a(3) * a(14) - a(13) * a(2) * a(11) + a(13) * a(3) * a(10)
            inv(5) = a(0) * a(10) * a(15) - a(0) * a(11) * a(14) - a(8) * a(2) * a(15) + a(8) * a(3) * a(14) + a(12) * a(2) * a(11) - a(12) * a(3) * a(10)
            inv(9) = -a(0) * a(9) * a(15) + a(0) * a(11) * a(13) + a(8) * a(1) * a(15) - a(8) * a(3) * a(13) - a(12) * a(1) * a(11) + a(12) * a(3) * a(9)
            inv(13) = a(0) * a(9) * a(14) - a(0) * a(10) * a(13) - a(8) * a(1) * a(14) + a(8) * a(2) * a(13) + a(12) * a(1) * a(10) - a(12) * a(2) * a(9)
            inv(2) = a(1) * a(6) * a(15) - a(1) * a(7) * a(14) - a(5) * a(2) * a(15) + a(5) * a(3) * a(14) + a(13) * a(2) * a(7) - a(13) * a(3) * a(6)
            inv(6) = -a(0) * a(6) * a(15) + a(0) * a(7) * a(14) + a(4) * a(2) * a(15) - a(4) * a(3) * a(14) - a(12) * a(2) * a(7) + a(12) * a(3) * a(6)
            inv(10) = a(0) * a(5) * a(15) - a(0) * a(7) * a(13) - a(4) * a(1) * a(15) + a(4) * a(3) * a(13) + a(12) * a(1) * a(7) - a(12) * a(3) * a(5)
            inv(14) = -a(0) * a(5) * a(14) + a(0) * a(6) * a(13) + a(4) * a(1) * a(14) - a(4) * a(2) * a(13) - a(12) * a(1) * a(6) + a(12) * a(2) * a(5)
            inv(3) = -a(1) * a(6) * a(11) + a(1) * a(7) * a(10) + a(5) * a(2) * a(11) - a(5) * a(3) * a(10) - a(9) * a(2) * a(7) + a(9) * a(3) * a(6)
            inv(7) = a(0) * a(6) * a(11) - a(0) * a(7) * a(10) - a(4) * a(2) * a(11) + a(4) * a(3) * a(10) + a(8) * a(2) * a(7) - a(8) * a(3) * a(6)
            inv(11) = -a(0) * a(5) * a(11) + a(0) * a(7) * a(9) + a(4) * a(1) * a(11) - a(4) * a(3) * a(9) - a(8) * a(1) * a(7) + a(8) * a(3) * a(5)
            inv(15) = a(0) * a(5) * a(10) - a(0) * a(6) * a(9) - a(4) * a(1) * a(10) + a(4) * a(2) * a(9) + a(8) * a(1) * a(6) - a(8) * a(2) * a(5)
            Dim det As Double = a(0) * inv(0) + a(1) * inv(4) + a(2) * inv(8) + a(3) * inv(12)
            Dim r As New Matrix()
            If det = 0 Then Return r
            For i As Integer = 0 To 15
                r.Item(i \ 4, i Mod 4) = CSng(inv(i) / det)
            Next
            Return r
        End Function

        Public Sub Invert()
            Assign(Invert(Me))
        End Sub

        Public Shared Function Translation(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Matrix
            Dim m As Matrix = Identity
            m.M41 = x : m.M42 = y : m.M43 = z
            Return m
        End Function

        Public Shared Function Translation(ByVal offset As Vector3) As Matrix
            Return Translation(offset.X, offset.Y, offset.Z)
        End Function

        Public Sub Translate(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Assign(Translation(x, y, z))
        End Sub

        Public Sub Translate(ByVal v As Vector3)
            Assign(Translation(v))
        End Sub

        Public Shared Function Scaling(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Matrix
            Dim m As Matrix = Identity
            m.M11 = x : m.M22 = y : m.M33 = z
            Return m
        End Function

        Public Shared Function Scaling(ByVal v As Vector3) As Matrix
            Return Scaling(v.X, v.Y, v.Z)
        End Function

        Public Sub Scale(ByVal x As Single, ByVal y As Single, ByVal z As Single)
            Assign(Scaling(x, y, z))
        End Sub

        Public Sub Scale(ByVal v As Vector3)
            Assign(Scaling(v))
        End Sub

        Public Shared Function RotationX(ByVal angle As Single) As Matrix
            Dim c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle))
            Dim m As Matrix = Identity
            m.M22 = c : m.M23 = s : m.M32 = -s : m.M33 = c
            Return m
        End Function

        Public Shared Function RotationY(ByVal angle As Single) As Matrix
            Dim c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle))
            Dim m As Matrix = Identity
            m.M11 = c : m.M13 = -s : m.M31 = s : m.M33 = c
            Return m
        End Function

        Public Shared Function RotationZ(ByVal angle As Single) As Matrix
            Dim c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle))
            Dim m As Matrix = Identity
            m.M11 = c : m.M12 = s : m.M21 = -s : m.M22 = c
            Return m
        End Function

        ' D3DXMatrixRotationAxis: rotation by angle about the normalized axis.
        Public Shared Function RotationAxis(ByVal axisRotation As Vector3, ByVal angle As Single) As Matrix
            Dim v As Vector3 = Vector3.Normalize(axisRotation)
            Dim c As Single = CSng(Math.Cos(angle)), s As Single = CSng(Math.Sin(angle)), t As Single = 1 - c
            Dim m As Matrix = Identity
            m.M11 = t * v.X * v.X + c : m.M12 = t * v.X * v.Y + s * v.Z : m.M13 = t * v.X * v.Z - s * v.Y
            m.M21 = t * v.X * v.Y - s * v.Z : m.M22 = t * v.Y * v.Y + c : m.M23 = t * v.Y * v.Z + s * v.X
            m.M31 = t * v.X * v.Z + s * v.Y : m.M32 = t * v.Y * v.Z - s * v.X : m.M33 = t * v.Z * v.Z + c
            Return m
        End Function

        Public Shared Function RotationQuaternion(ByVal quat As Quaternion) As Matrix
            Dim q As Quaternion = quat
            Dim m As Matrix = Identity
            m.M11 = 1 - 2 * (q.Y * q.Y + q.Z * q.Z) : m.M12 = 2 * (q.X * q.Y + q.Z * q.W) : m.M13 = 2 * (q.X * q.Z - q.Y * q.W)
            m.M21 = 2 * (q.X * q.Y - q.Z * q.W) : m.M22 = 1 - 2 * (q.X * q.X + q.Z * q.Z) : m.M23 = 2 * (q.Y * q.Z + q.X * q.W)
            m.M31 = 2 * (q.X * q.Z + q.Y * q.W) : m.M32 = 2 * (q.Y * q.Z - q.X * q.W) : m.M33 = 1 - 2 * (q.X * q.X + q.Y * q.Y)
            Return m
        End Function

        ' D3DXMatrixRotationYawPitchRoll: roll about Z, then pitch about X, then yaw about Y.
        Public Shared Function RotationYawPitchRoll(ByVal yaw As Single, ByVal pitch As Single, ByVal roll As Single) As Matrix
            Return RotationZ(roll) * RotationX(pitch) * RotationY(yaw)
        End Function

        Public Sub RotateYawPitchRoll(ByVal yaw As Single, ByVal pitch As Single, ByVal roll As Single)
            Assign(RotationYawPitchRoll(yaw, pitch, roll))
        End Sub

        ' D3DXMatrixLookAtLH: the view from cameraPosition towards cameraTarget, with +z forward.
        Public Shared Function LookAtLH(ByVal cameraPosition As Vector3, ByVal cameraTarget As Vector3, ByVal cameraUpVector As Vector3) As Matrix
            Dim zaxis As Vector3 = Vector3.Normalize(cameraTarget - cameraPosition)
            Dim xaxis As Vector3 = Vector3.Normalize(Vector3.Cross(cameraUpVector, zaxis))
            Dim yaxis As Vector3 = Vector3.Cross(zaxis, xaxis)
            Dim m As Matrix = Identity
            m.M11 = xaxis.X : m.M12 = yaxis.X : m.M13 = zaxis.X
            m.M21 = xaxis.Y : m.M22 = yaxis.Y : m.M23 = zaxis.Y
            m.M31 = xaxis.Z : m.M32 = yaxis.Z : m.M33 = zaxis.Z
            m.M41 = -Vector3.Dot(xaxis, cameraPosition) : m.M42 = -Vector3.Dot(yaxis, cameraPosition) : m.M43 = -Vector3.Dot(zaxis, cameraPosition)
            Return m
        End Function

        ' D3DXMatrixPerspectiveFovLH: depth 0 at the near plane and 1 at the far plane, w = view z.
        Public Shared Function PerspectiveFovLH(ByVal fieldOfViewY As Single, ByVal aspectRatio As Single, ByVal znearPlane As Single, ByVal zfarPlane As Single) As Matrix
            Dim yScale As Single = CSng(1 / Math.Tan(fieldOfViewY / 2))
            Dim m As New Matrix()
            m.M11 = yScale / aspectRatio : m.M22 = yScale
            m.M33 = zfarPlane / (zfarPlane - znearPlane) : m.M34 = 1
            m.M43 = -znearPlane * zfarPlane / (zfarPlane - znearPlane)
            Return m
        End Function
    End Structure

End Namespace
