''' <summary>
''' Reads parts of a Direct3D matrix in row-vector layout. Position comes from row 4, while Right,
''' Up and Fordward read columns 1, 2 and 3, as laid out in a view matrix.
''' </summary>
Public Class MatrixAide

    ''' <summary>
    ''' The getter copies M41, M42 and M43 into a new vector, so a matrix built by
    ''' Matrix.Translation(5, 0, -2) returns (5, 0, -2).
    ''' </summary>
    Public Shared Property Position(ByVal Matrix As Microsoft.DirectX.Matrix) As Microsoft.DirectX.Vector3

        Get
            Dim PositionVector As Nimbus.Vector3
            PositionVector.X1 = Matrix.M41
            PositionVector.Y1 = Matrix.M42
            PositionVector.Z1 = Matrix.M43
            Dim Position2 As New Microsoft.DirectX.Vector3
            Position2.X = PositionVector.X1
            Position2.Y = PositionVector.Y1
            Position2.Z = PositionVector.Z1

            Return Position2
        End Get
        Set(ByVal value As Microsoft.DirectX.Vector3)
            Matrix.M41 = value.X
            Matrix.M42 = value.Y
            Matrix.M43 = value.Z
        End Set
    End Property
    ''' <summary>
    ''' The getter converts the rotation part to a quaternion with Quaternion.RotationMatrix.
    ''' MatrixDecompose, and through it Scale, take their rotation from here, while SLerp and
    ''' RotationVector call the same library method themselves.
    ''' </summary>
    Public Shared Property QuaternionRotation(ByVal Matrix As Microsoft.DirectX.Matrix) As Microsoft.DirectX.Quaternion

        Get
            Return Microsoft.DirectX.Quaternion.RotationMatrix(Matrix)
        End Get
        Set(ByVal value As Microsoft.DirectX.Quaternion)
            Matrix = Microsoft.DirectX.Matrix.RotationQuaternion(value)
        End Set
    End Property

    Public Shared Property Fordward(ByVal Matrix As Microsoft.DirectX.Matrix) As Microsoft.DirectX.Vector3

        Get
            ' For Matrix.RotationY of 90 degrees, whose rows are about (0, 0, -1), (0, 1, 0) and
            ' (1, 0, 0), this column reads about (-1, 0, 0).
            Dim ForwardVector As New Microsoft.DirectX.Vector3
            ForwardVector.X = Matrix.M13
            ForwardVector.Y = Matrix.M23
            ForwardVector.Z = Matrix.M33
            Return ForwardVector
        End Get
        Set(ByVal value As Microsoft.DirectX.Vector3)
            Matrix.M13 = value.X
            Matrix.M23 = value.Y
            Matrix.M33 = value.Z
        End Set
    End Property
    Public Shared ReadOnly Property NormalizedForward(ByVal Matrix As Microsoft.DirectX.Matrix) As Microsoft.DirectX.Vector3

        Get
            ' This is the same third column as Fordward, scaled to unit length: for
            ' Matrix.Scaling(1, 1, 2) the column (0, 0, 2) becomes (0, 0, 1).
            Dim Fordward As New Microsoft.DirectX.Vector3
            Fordward.X = Matrix.M13
            Fordward.Y = Matrix.M23
            Fordward.Z = Matrix.M33
            Return Microsoft.DirectX.Vector3.Normalize(Fordward)
        End Get
    End Property
    ''' <summary>
    ''' Removes the rotation by multiplying with its inverse, then reads scale from the diagonal and
    ''' translation from row 4. The scale is exact only when the matrix has no shear.
    ''' </summary>
    Public Shared Sub MatrixDecompose(ByVal Matrix As Microsoft.DirectX.Matrix, ByRef Translation As Microsoft.DirectX.Vector3, ByRef Rotation As Microsoft.DirectX.Quaternion, ByRef Scaling As Microsoft.DirectX.Vector3)
        Dim RotationQuater As Microsoft.DirectX.Quaternion
        RotationQuater = QuaternionRotation(Matrix)
        ' For a unit quaternion the conjugate is its inverse.
        Dim Temp As Microsoft.DirectX.Quaternion = New Microsoft.DirectX.Quaternion(-RotationQuater.X, -RotationQuater.Y, -RotationQuater.Z, RotationQuater.W)
        ' In row-vector layout, the upper 3×3 of a scale-rotate-translate matrix is S·R, and
        ' translation touches only row 4. Multiplying by R's inverse therefore leaves S in that
        ' block.
        Dim PlainMatrix As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.Multiply(Matrix, Microsoft.DirectX.Matrix.RotationQuaternion(Temp))
        ' Only the diagonal of the de-rotated block is kept: Matrix.Scaling(2, 3, 4) with no
        ' rotation gives Scaling (2, 3, 4).
        Dim Scale As Microsoft.DirectX.Vector3 = New Microsoft.DirectX.Vector3(PlainMatrix.M11, PlainMatrix.M22, PlainMatrix.M33)
        ' Translation comes from the original matrix, not PlainMatrix, because the multiply also
        ' rotated row 4.
        Dim Pos As Microsoft.DirectX.Vector3 = New Microsoft.DirectX.Vector3(Matrix.M41, Matrix.M42, Matrix.M43)
        Translation = Pos : Rotation = RotationQuater : Scaling = Scale
    End Sub
    Public Shared Property Right(ByVal Matrix As Microsoft.DirectX.Matrix) As Microsoft.DirectX.Vector3
        Get
            ' For Matrix.RotationZ of 90 degrees, with rows about (0, 1, 0), (-1, 0, 0) and (0, 0,
            ' 1), this column reads about (0, -1, 0).
            Dim RightVector As New Microsoft.DirectX.Vector3
            RightVector.X = Matrix.M11
            RightVector.Y = Matrix.M21
            RightVector.Z = Matrix.M31
            Return RightVector
        End Get
        Set(ByVal value As Microsoft.DirectX.Vector3)
            Matrix.M11 = value.X
            Matrix.M21 = value.Y
            Matrix.M31 = value.Z
        End Set
    End Property

    ''' <summary>
    ''' Returns radians. Atan, not Atan2, limits Y and Z to -π/2..π/2. An Asin argument past ±1
    ''' gives NaN.
    ''' </summary>
    Public Shared ReadOnly Property RotationVector(ByVal Matrix As Microsoft.DirectX.Matrix) As Microsoft.DirectX.Vector3

        Get
            Dim Rot As Microsoft.DirectX.Quaternion
            Rot = Microsoft.DirectX.Quaternion.RotationMatrix(Matrix)
            Dim Rotation As Microsoft.DirectX.Vector3
            ' Worked case: a 90-degree turn about Z, quaternion (0, 0, 0.7071, 0.7071), makes this
            ' denominator 0.5 - 0.5 = 0 and the numerator about 1. Atan(+Infinity) = π/2, so Y =
            ' -π/2, while X and Z below both come out 0; the Z-axis turn lands in Y.
            Rotation.Y = -Math.Atan((2 * ((Rot.X * Rot.Y) + (Rot.W * Rot.Z))) / ((Rot.W ^ 2) + (Rot.X ^ 2) - (Rot.Y ^ 2) - (Rot.Z ^ 2)))
            ' Unlike Y, this result is not negated; the identity quaternion (0, 0, 0, 1) gives 0
            ' on all three axes.
            Rotation.X = Math.Asin(-2 * ((Rot.X * Rot.Z) - (Rot.W * Rot.Y)))
            Rotation.Z = Math.Atan((2 * ((Rot.W * Rot.X) + (Rot.Y * Rot.Z))) / ((Rot.W ^ 2 - Rot.X ^ 2) - (Rot.Y ^ 2) + (Rot.Z ^ 2)))
            Return Rotation
        End Get
    End Property
    Public Shared Property Scale(ByVal Matrix As Microsoft.DirectX.Matrix) As Microsoft.DirectX.Vector3

        Get
            Dim Scalar As New Microsoft.DirectX.Vector3
            ' Translation and rotation results are discarded. Only the scale is kept.
            MatrixDecompose(Matrix, New Microsoft.DirectX.Vector3, New Microsoft.DirectX.Quaternion, Scalar)
            Return Scalar
        End Get
        Set(ByVal value As Microsoft.DirectX.Vector3)
            Matrix.M11 = value.X
            Matrix.M22 = value.Y
            Matrix.M33 = value.Z
        End Set
    End Property
    Public Shared Property Up(ByVal Matrix As Microsoft.DirectX.Matrix) As Microsoft.DirectX.Vector3

        Get
            ' For Matrix.RotationX of 90 degrees, with rows about (1, 0, 0), (0, 0, 1) and (0, -1,
            ' 0), this reads about (0, 0, -1).
            Dim UpVector As New Microsoft.DirectX.Vector3((Matrix.M12), (Matrix.M22), (Matrix.M32))
            Return UpVector
        End Get
        Set(ByVal value As Microsoft.DirectX.Vector3)
            Matrix.M12 = value.X
            Matrix.M22 = value.Y
            Matrix.M32 = value.Z
        End Set
    End Property
    ''' <summary>
    ''' Rotation is slerped and position is lerped. Each input's diagonal excess over its pure
    ''' rotation is lerped and added back. With identity rotations, Left M11 = 2 and Right M11 = 4,
    ''' Interpolator 0.5 gives M11 = 1 + 2 = 3.
    ''' </summary>
    Public Shared Function SLerp(ByVal Left As Microsoft.DirectX.Matrix, ByVal Right As Microsoft.DirectX.Matrix, ByVal Interpolator As Single) As Microsoft.DirectX.Matrix
        ' Equal matrices are returned unchanged, skipping the quaternion round trip.
        If Left = Right Then Return Left
        Dim LeftRotation As Microsoft.DirectX.Quaternion
        Dim RightRotation As Microsoft.DirectX.Quaternion
        ' Each input's rotation is extracted once and used twice: slerped into Result, and rebuilt
        ' below as a pure rotation matrix to measure that input's diagonal excess.
        LeftRotation = Microsoft.DirectX.Quaternion.RotationMatrix(Left)
        RightRotation = Microsoft.DirectX.Quaternion.RotationMatrix(Right)
        Dim Result As Microsoft.DirectX.Matrix

        ' Result starts as a pure rotation with zero translation in row 4. Its translation and
        ' diagonal are patched after the lerps below.
        Result = Microsoft.DirectX.Matrix.RotationQuaternion(Microsoft.DirectX.Quaternion.Slerp(LeftRotation, RightRotation, Interpolator))

        Dim LeftPosition As Microsoft.DirectX.Vector3 = New Microsoft.DirectX.Vector3
        Dim RightPosition As Microsoft.DirectX.Vector3 = New Microsoft.DirectX.Vector3
        LeftPosition.X = Left.M41
        LeftPosition.Y = Left.M42
        LeftPosition.Z = Left.M43
        RightPosition.X = Right.M41
        RightPosition.Y = Right.M42
        RightPosition.Z = Right.M43

        Dim TempVector As Microsoft.DirectX.Vector3
        ' Interpolator 0 gives Left's position and 1 gives Right's; 0.25 between (0, 0, 0) and (8,
        ' 0, 0) gives (2, 0, 0).
        TempVector = Microsoft.DirectX.Vector3.Lerp(LeftPosition, RightPosition, Interpolator)

        Dim TempMatrixL As Microsoft.DirectX.Matrix
        Dim TempMatrixR As Microsoft.DirectX.Matrix
        TempMatrixL = Microsoft.DirectX.Matrix.RotationQuaternion(LeftRotation)
        TempMatrixR = Microsoft.DirectX.Matrix.RotationQuaternion(RightRotation)

        Dim ScalarDifference As Microsoft.DirectX.Vector3 = New Microsoft.DirectX.Vector3
        Dim RightScalar As Microsoft.DirectX.Vector3 = New Microsoft.DirectX.Vector3
        ' For an unscaled matrix these differences are all zero.
        ScalarDifference.X = Left.M11 - TempMatrixL.M11
        ScalarDifference.Y = Left.M22 - TempMatrixL.M22
        ScalarDifference.Z = Left.M33 - TempMatrixL.M33
        RightScalar.X = Right.M11 - TempMatrixR.M11
        RightScalar.Y = Right.M22 - TempMatrixR.M22
        RightScalar.Z = Right.M33 - TempMatrixR.M33

        Dim ScalarLerp As Microsoft.DirectX.Vector3
        ' The two excesses are blended with the same Interpolator as the position, so scale
        ' changes in step with translation.
        ScalarLerp = Microsoft.DirectX.Vector3.Lerp(ScalarDifference, RightScalar, Interpolator)

        Result.M41 = TempVector.X
        Result.M42 = TempVector.Y
        Result.M43 = TempVector.Z

        ' Only the diagonal receives the blended excess; every off-diagonal entry of Result comes
        ' from the slerped rotation alone.
        Result.M11 = Result.M11 + ScalarLerp.X
        Result.M22 = Result.M22 + ScalarLerp.Y
        Result.M33 = Result.M33 + ScalarLerp.Z
        Return Result
    End Function

    ''' <summary>
    ''' Every member is Shared, so the private constructor stops anyone from creating an instance.
    ''' </summary>
    Private Sub New()

    End Sub
End Class
