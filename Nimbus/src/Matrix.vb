''' <summary>
''' The engine's 4x4 matrix, as Vector3 and Vector4 are its vectors: it converts both ways with the
''' Direct3D matrix, offers the same operations, and reads the parts of a transform (position,
''' rotation, scale, axes) through MatrixAide.
''' </summary>
<System.ComponentModel.Editor(GetType(VectorEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Structure Matrix
    ''' <summary>
    ''' The sixteen elements are public fields named by row and column. A newly declared Matrix is
    ''' therefore all zeros, not the identity. The Position setter uses M41 to M43 as the
    ''' translation.
    ''' </summary>
    Public M11 As Single, M12 As Single, M13 As Single, M14 As Single
    Public M21 As Single, M22 As Single, M23 As Single, M24 As Single
    Public M31 As Single, M32 As Single, M33 As Single, M34 As Single
    Public M41 As Single, M42 As Single, M43 As Single, M44 As Single

#Region "Conversions"
    ''' <summary>
    ''' Copies the sixteen fields one to one. Because it widens, a Matrix can be passed to any
    ''' Direct3D call that takes a Microsoft.DirectX.Matrix with no explicit cast.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal m As Matrix) As Microsoft.DirectX.Matrix
        Dim r As Microsoft.DirectX.Matrix
        r.M11 = m.M11 : r.M12 = m.M12 : r.M13 = m.M13 : r.M14 = m.M14
        r.M21 = m.M21 : r.M22 = m.M22 : r.M23 = m.M23 : r.M24 = m.M24
        r.M31 = m.M31 : r.M32 = m.M32 : r.M33 = m.M33 : r.M34 = m.M34
        r.M41 = m.M41 : r.M42 = m.M42 : r.M43 = m.M43 : r.M44 = m.M44
        Return r
    End Operator
    ''' <summary>
    ''' The reverse copy lets each Shared member below return a Direct3D result directly as a
    ''' Matrix.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal m As Microsoft.DirectX.Matrix) As Matrix
        Dim r As Matrix
        r.M11 = m.M11 : r.M12 = m.M12 : r.M13 = m.M13 : r.M14 = m.M14
        r.M21 = m.M21 : r.M22 = m.M22 : r.M23 = m.M23 : r.M24 = m.M24
        r.M31 = m.M31 : r.M32 = m.M32 : r.M33 = m.M33 : r.M34 = m.M34
        r.M41 = m.M41 : r.M42 = m.M42 : r.M43 = m.M43 : r.M44 = m.M44
        Return r
    End Operator
    ''' <summary>
    ''' The Direct3D matrices of an array, for calls that take them.
    ''' </summary>
    Public Shared Function CTypeArray(ByVal Source() As Matrix) As Microsoft.DirectX.Matrix()
        ' A null array gives null. An empty array gives an empty one: the bound is -1, so the loop
        ' never runs.
        If Source Is Nothing Then Return Nothing
        Dim r(Source.Length - 1) As Microsoft.DirectX.Matrix
        For i As Integer = 0 To Source.Length - 1
            ' Each element goes through the widening operator above.
            r(i) = Source(i)
        Next
        Return r
    End Function
#End Region

#Region "Operators"
    ''' <summary>
    ''' The left operand is applied first. For example, Scaling(2) * Translation(1, 0, 0) takes the
    ''' point (1, 0, 0) to (2, 0, 0) and then to (3, 0, 0). Swapping the operands gives (4, 0, 0)
    ''' instead.
    ''' </summary>
    Public Shared Operator *(ByVal left As Matrix, ByVal right As Matrix) As Matrix
        Return Microsoft.DirectX.Matrix.Multiply(left, right)
    End Operator
    Public Shared Operator +(ByVal left As Matrix, ByVal right As Matrix) As Matrix
        ' Both operands are converted, combined element by element by Direct3D, and converted
        ' back.
        Return CType(left, Microsoft.DirectX.Matrix) + CType(right, Microsoft.DirectX.Matrix)
    End Operator
    Public Shared Operator -(ByVal left As Matrix, ByVal right As Matrix) As Matrix
        Return CType(left, Microsoft.DirectX.Matrix) - CType(right, Microsoft.DirectX.Matrix)
    End Operator
    ''' <summary>
    ''' Equality is whatever Direct3D's operator reports for the two converted values.
    ''' </summary>
    Public Shared Operator =(ByVal left As Matrix, ByVal right As Matrix) As Boolean
        Return CType(left, Microsoft.DirectX.Matrix) = CType(right, Microsoft.DirectX.Matrix)
    End Operator
    Public Shared Operator <>(ByVal left As Matrix, ByVal right As Matrix) As Boolean
        ' Defined as the negation of =, so the two operators can never disagree.
        Return Not left = right
    End Operator
#End Region

#Region "Shared"
    Public Shared ReadOnly Property Identity() As Matrix
        Get
            ' Each read returns a new value. Changing the result leaves Identity itself unchanged.
            Return Microsoft.DirectX.Matrix.Identity
        End Get
    End Property
    Public Shared ReadOnly Property Zero() As Matrix
        Get
            ' The same value as a freshly declared Matrix.
            Return Microsoft.DirectX.Matrix.Zero
        End Get
    End Property
    Public Shared Function Multiply(ByVal left As Matrix, ByVal right As Matrix) As Matrix
        Return Microsoft.DirectX.Matrix.Multiply(left, right)
    End Function
    Public Shared Function Invert(ByVal source As Matrix) As Matrix
        ' The source is passed by value, so the caller's matrix is not changed. The instance
        ' Invert below is the member that inverts in place.
        Return Microsoft.DirectX.Matrix.Invert(source)
    End Function
    Public Shared Function TransposeMatrix(ByVal source As Matrix) As Matrix
        Return Microsoft.DirectX.Matrix.TransposeMatrix(source)
    End Function
    Public Shared Function Translation(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Matrix
        Return Microsoft.DirectX.Matrix.Translation(x, y, z)
    End Function
    Public Shared Function Translation(ByVal offset As Microsoft.DirectX.Vector3) As Matrix
        Return Microsoft.DirectX.Matrix.Translation(offset)
    End Function
    Public Shared Function Scaling(ByVal x As Single, ByVal y As Single, ByVal z As Single) As Matrix
        Return Microsoft.DirectX.Matrix.Scaling(x, y, z)
    End Function
    Public Shared Function Scaling(ByVal v As Microsoft.DirectX.Vector3) As Matrix
        Return Microsoft.DirectX.Matrix.Scaling(v)
    End Function
    ''' <summary>
    ''' The same scale on all three axes.
    ''' </summary>
    Public Shared Function Scaling(ByVal s As Single) As Matrix
        ' Scaling(2) puts 2 in M11, M22 and M33, leaving M44 at 1.
        Return Microsoft.DirectX.Matrix.Scaling(s, s, s)
    End Function
    Public Shared Function RotationX(ByVal angle As Single) As Matrix
        Return Microsoft.DirectX.Matrix.RotationX(angle)
    End Function
    Public Shared Function RotationY(ByVal angle As Single) As Matrix
        Return Microsoft.DirectX.Matrix.RotationY(angle)
    End Function
    Public Shared Function RotationZ(ByVal angle As Single) As Matrix
        Return Microsoft.DirectX.Matrix.RotationZ(angle)
    End Function
    Public Shared Function RotationAxis(ByVal axisRotation As Microsoft.DirectX.Vector3, ByVal angle As Single) As Matrix
        Return Microsoft.DirectX.Matrix.RotationAxis(axisRotation, angle)
    End Function
    Public Shared Function RotationQuaternion(ByVal quat As Microsoft.DirectX.Quaternion) As Matrix
        Return Microsoft.DirectX.Matrix.RotationQuaternion(quat)
    End Function
    Public Shared Function RotationQuaternion(ByVal quat As Quaternion) As Matrix
        ' The engine Quaternion is converted first, so both overloads build the matrix in
        ' Direct3D.
        Return Microsoft.DirectX.Matrix.RotationQuaternion(CType(quat, Microsoft.DirectX.Quaternion))
    End Function
    Public Shared Function RotationYawPitchRoll(ByVal yaw As Single, ByVal pitch As Single, ByVal roll As Single) As Matrix
        Return Microsoft.DirectX.Matrix.RotationYawPitchRoll(yaw, pitch, roll)
    End Function
    Public Shared Function LookAtLH(ByVal cameraPosition As Microsoft.DirectX.Vector3, ByVal cameraTarget As Microsoft.DirectX.Vector3, ByVal cameraUpVector As Microsoft.DirectX.Vector3) As Matrix
        Return Microsoft.DirectX.Matrix.LookAtLH(cameraPosition, cameraTarget, cameraUpVector)
    End Function
    Public Shared Function PerspectiveFovLH(ByVal fieldOfViewY As Single, ByVal aspectRatio As Single, ByVal znearPlane As Single, ByVal zfarPlane As Single) As Matrix
        Return Microsoft.DirectX.Matrix.PerspectiveFovLH(fieldOfViewY, aspectRatio, znearPlane, zfarPlane)
    End Function
    Public Shared Sub MatrixDecompose(ByVal Matrix As Matrix, ByRef Translation As Microsoft.DirectX.Vector3, ByRef Rotation As Microsoft.DirectX.Quaternion, ByRef Scaling As Microsoft.DirectX.Vector3)
        ' The three parts come back through the ByRef arguments. The input matrix is not changed.
        MatrixAide.MatrixDecompose(Matrix, Translation, Rotation, Scaling)
    End Sub
#End Region

#Region "Instance"
    ' As in Direct3D, Multiply and Invert change this matrix, while Translate, Scale and
    ' RotateYawPitchRoll replace it.
    Private Sub SetTo(ByVal m As Matrix)
        ' Copies field by field into this value, which is how each in-place method below stores
        ' its result.
        M11 = m.M11 : M12 = m.M12 : M13 = m.M13 : M14 = m.M14
        M21 = m.M21 : M22 = m.M22 : M23 = m.M23 : M24 = m.M24
        M31 = m.M31 : M32 = m.M32 : M33 = m.M33 : M34 = m.M34
        M41 = m.M41 : M42 = m.M42 : M43 = m.M43 : M44 = m.M44
    End Sub
    Public Sub Multiply(ByVal source As Matrix)
        ' This matrix is applied before source. Like the other in-place methods, the change sticks
        ' only when the call is made on a variable or field. Called on a copy, such as a
        ' property's returned value, the result is lost.
        SetTo(Multiply(Me, source))
    End Sub
    Public Sub Invert()
        SetTo(Invert(Me))
    End Sub
    Public Sub RotateYawPitchRoll(ByVal yaw As Single, ByVal pitch As Single, ByVal roll As Single)
        ' The whole matrix is replaced, so any earlier translation or scale is discarded.
        SetTo(RotationYawPitchRoll(yaw, pitch, roll))
    End Sub
    Public Sub Translate(ByVal v As Microsoft.DirectX.Vector3)
        ' After Scale(2, 2, 2), a call to Translate(1, 0, 0) leaves the scale back at 1. Multiply
        ' by Translation instead to keep the scale.
        SetTo(Translation(v))
    End Sub
    Public Sub Scale(ByVal v As Microsoft.DirectX.Vector3)
        SetTo(Scaling(v))
    End Sub
    Public Sub Scale(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        SetTo(Scaling(x, y, z))
    End Sub
    Public Sub Translate(ByVal x As Single, ByVal y As Single, ByVal z As Single)
        SetTo(Translation(x, y, z))
    End Sub

    ''' <summary>
    ''' The translation, row 4.
    ''' </summary>
    Public Property Position() As Vector3
        Get
            ' Delegates to MatrixAide. The setter below writes only the three translation fields.
            Return MatrixAide.Position(Me)
        End Get
        Set(ByVal value As Vector3)
            ' Setting (5, 0, 2) puts 5, 0 and 2 into M41 to M43 and leaves rotation, scale and M44
            ' as they were.
            M41 = value.X1 : M42 = value.Y1 : M43 = value.Z1
        End Set
    End Property
    Public ReadOnly Property QuaternionRotation() As Quaternion
        Get
            ' MatrixAide's result is converted to the engine Quaternion type.
            Return CType(MatrixAide.QuaternionRotation(Me), Quaternion)
        End Get
    End Property
    ''' <summary>
    ''' The rotation as angles in radians, as MatrixAide.RotationVector.
    ''' </summary>
    Public ReadOnly Property RotationVector() As Vector3
        Get
            Return MatrixAide.RotationVector(Me)
        End Get
    End Property
    ''' <summary>
    ''' The scale of each axis; setting it writes the diagonal, as MatrixAide.Scale does.
    ''' </summary>
    Public Property ScaleComponents() As Vector3
        Get
            Return MatrixAide.Scale(Me)
        End Get
        Set(ByVal value As Vector3)
            ' Only M11, M22 and M33 are written, and the off-diagonal elements keep their values.
            ' On the identity, setting (2, 3, 4) gives the same matrix as Scaling(2, 3, 4).
            M11 = value.X1 : M22 = value.Y1 : M33 = value.Z1
        End Set
    End Property
    Public ReadOnly Property Forward() As Vector3
        Get
            ' Forward, Right and Up each pass this matrix to MatrixAide and read it without
            ' changing it.
            Return MatrixAide.Fordward(Me)
        End Get
    End Property
    Public ReadOnly Property Right() As Vector3
        Get
            Return MatrixAide.Right(Me)
        End Get
    End Property
    Public ReadOnly Property Up() As Vector3
        Get
            Return MatrixAide.Up(Me)
        End Get
    End Property
#End Region
End Structure
