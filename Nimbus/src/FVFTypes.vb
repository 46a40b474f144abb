' Wraps the Managed DirectX quaternion in a value type that adds Euler-angle properties, and
' defines vertex structures whose memory layouts match Direct3D vertex formats. Every quaternion
' operation forwards to Microsoft.DirectX.Quaternion on the private Quat field and rewraps the
' result through the narrowing CType operator. Each vertex structure pairs a VertexFormats
' constant with explicit conversions to and from the CustomVertex types. Four of them also build a
' shared VertexDeclaration once, against the device held by StrongInternals.CoreReference. In
' those conversions, fields that one side lacks are left zero or set to a default colour. The two
' transformed types carry screen-space positions with a reciprocal-W component and have no
' declaration.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Structure Quaternion

#Region "FPL"
    ''' <summary>
    ''' The only state in the structure: every property, operator and wrapper reads or writes this
    ''' field. Because it is a field rather than a property, instance calls on it run against the
    ''' stored value, not a temporary copy. Microsoft.DirectX.Quaternion is written out in full
    ''' throughout, because inside this structure the bare name Quaternion means the wrapper itself.
    ''' </summary>
    Private Quat As Microsoft.DirectX.Quaternion

    ''' <summary>
    ''' Components go straight to the DirectX constructor with no normalisation, so a non-unit
    ''' quaternion can be built here; the Pitch getter's NaN check exists for such values.
    ''' </summary>
    Public Sub New(ByVal X As Single, ByVal Y As Single, ByVal Z As Single, ByVal W As Single)
        Quat = New Microsoft.DirectX.Quaternion(X, Y, Z, W)
    End Sub

#Region "Properties"
    Public Property Yaw() As Single
        Get
            ' Yaw is taken from the components with Atan2, whose Double result is narrowed to
            ' Single. Worked example: a rotation of θ about Y is (0, s, 0, c) with s = sin(θ/2)
            ' and c = cos(θ/2). The first argument is then 2*(0 + c*s) = sin θ and the second is
            ' c² − 0 − s² + 0 = cos θ, so the result is θ.
            Dim TempFloat As Single = System.Math.Atan2(2 * (Quat.X * Quat.Z + Quat.W * Quat.Y), System.Math.Pow(Quat.W, 2) - System.Math.Pow(Quat.X, 2) - System.Math.Pow(Quat.Y, 2) + System.Math.Pow(Quat.Z, 2))

            ' Somehow, some times over flow can occure, this counter that 
            ' overflow.
            If Single.IsNaN(TempFloat) Then Return 0.0F
            Return TempFloat
        End Get
        Set(ByVal Value As Single)
            ' Rebuilds the whole quaternion from three angles. Pitch and Roll are read through
            ' their getters before the assignment, so those two angles come from the old value.
            ' Any length other than one, set earlier through X, Y, Z or W, is not kept.
            Me.Quat = Microsoft.DirectX.Quaternion.RotationYawPitchRoll(Value, Me.Pitch, Me.Roll)
        End Set
    End Property

    Public Property Pitch() As Single
        Get
            ' Asin returns NaN when its argument leaves the range −1 to 1, which only a non-unit
            ' quaternion can cause. For example, W = X = 1 gives 2*(1 − 0) = 2, and the next line
            ' turns that NaN into 0. For a rotation of θ about X, (s, 0, 0, c), the argument is
            ' sin θ, so θ is returned while it lies within ±90°.
            Dim TempFloat As Single = System.Math.Asin(2.0F * (Me.Quat.W * Me.Quat.X - Me.Quat.Y * Me.Quat.Z))
            If Single.IsNaN(TempFloat) Then Return 0.0F
            Return TempFloat
        End Get
        Set(ByVal Value As Single)
            ' Same rebuild as the Yaw setter, keeping the current Yaw and Roll.
            Me.Quat = Microsoft.DirectX.Quaternion.RotationYawPitchRoll(Me.Yaw, Value, Me.Roll)
        End Set
    End Property

    Public Property Roll() As Single
        Get
            ' Worked example for a rotation of θ about Z, (0, 0, s, c): the first argument is
            ' 2*c*s = sin θ and the second is c² − s² = cos θ. At 90°, s = c ≈ 0.7071, so Atan2(1,
            ' 0) = π/2.
            Dim TempFloat As Single = System.Math.Atan2(2 * (Me.Quat.X * Me.Quat.Y + Me.Quat.W * Me.Quat.Z), System.Math.Pow(Me.Quat.W, 2) - System.Math.Pow(Me.Quat.X, 2) + System.Math.Pow(Me.Quat.Y, 2) - System.Math.Pow(Me.Quat.Z, 2))
            If Single.IsNaN(TempFloat) Then Return 0.0F
            Return TempFloat
        End Get
        Set(ByVal Value As Single)
            ' Same rebuild as the Yaw setter, keeping the current Yaw and Pitch.
            Me.Quat = Microsoft.DirectX.Quaternion.RotationYawPitchRoll(Me.Yaw, Me.Pitch, Value)
        End Set
    End Property

    ''' <summary>
    ''' Raw component access, writing directly into the field with no renormalisation. After one
    ''' component changes, Length may no longer be one until Normalize is called.
    ''' </summary>
    Public Property X() As Single
        Get
            Return Me.Quat.X
        End Get
        Set(ByVal Value As Single)
            Me.Quat.X = Value
        End Set
    End Property

    Public Property Y() As Single
        Get
            Return Me.Quat.Y
        End Get
        Set(ByVal Value As Single)
            Me.Quat.Y = Value
        End Set
    End Property

    Public Property Z() As Single
        Get
            Return Me.Quat.Z
        End Get
        Set(ByVal Value As Single)
            Me.Quat.Z = Value
        End Set
    End Property

    Public Property W() As Single
        Get
            Return Me.Quat.W
        End Get
        Set(ByVal Value As Single)
            Me.Quat.W = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds a fresh (0, 0, 0, 1) on each read, the quaternion for no rotation; its Yaw, Pitch and
    ''' Roll all read as 0.
    ''' </summary>
    Public Shared ReadOnly Property Identity() As Quaternion
        Get
            Dim Result As New Quaternion(0.0F, 0.0F, 0.0F, 1.0F)
            Return Result
        End Get
    End Property

#End Region

#Region "Type Conversions"
    ''' <summary>
    ''' Both conversions are Narrowing, so under Option Strict they need an explicit CType; that is
    ''' why the wrappers below spell out CType around every DirectX result.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal Left As Quaternion) As Microsoft.DirectX.Quaternion
        Return Left.Quat
    End Operator

    Public Shared Narrowing Operator CType(ByVal Left As Microsoft.DirectX.Quaternion) As Quaternion
        ' Starts from the all-zero default structure and replaces Quat with the DirectX value
        ' unchanged.
        Return New Quaternion() With {.Quat = Left}
    End Operator
#End Region

#End Region

#Region "Shared Functions"
    Public Shared Function BaryCentric(ByVal pQuat1 As Quaternion, ByVal pQuat2 As Quaternion, ByVal pQuat3 As Quaternion, ByVal f As Single, ByVal g As Single) As Quaternion
        ' Like the other shared functions here, this unwraps the arguments, calls the DirectX
        ' static of the same purpose and rewraps the result. Argument order and results therefore
        ' follow DirectX; here f and g weight pQuat2 and pQuat3 against pQuat1.
        Return CType(Microsoft.DirectX.Quaternion.BaryCentric(pQuat1.Quat, pQuat2.Quat, pQuat3.Quat, f, g), Quaternion)
    End Function

    Public Shared Function Add(ByVal m1 As Quaternion, ByVal m2 As Quaternion) As Quaternion
        Return CType(Microsoft.DirectX.Quaternion.Add(m1.Quat, m2.Quat), Quaternion)
    End Function

    Public Shared Function Conjugate(ByVal q As Quaternion) As Quaternion
        Return CType(Microsoft.DirectX.Quaternion.Conjugate(q.Quat), Quaternion)
    End Function

    Public Shared Function Dot(ByVal v1 As Quaternion, ByVal v2 As Quaternion) As Single
        Return Microsoft.DirectX.Quaternion.Dot(v1.Quat, v2.Quat)
    End Function

    Public Shared Function Exponential(ByVal q As Quaternion) As Quaternion
        Return CType(Microsoft.DirectX.Quaternion.Exp(q.Quat), Quaternion)
    End Function

    Public Sub Exponential()
        ' The instance forms in this region act on this value's own Quat field instead of
        ' returning a new quaternion. Called on a value read from a property or a collection of
        ' structures, they change only that copy.
        Me.Quat.Exp()
    End Sub

    Public Shared Function Invert(ByVal q As Quaternion) As Quaternion
        Return CType(Microsoft.DirectX.Quaternion.Invert(q.Quat), Quaternion)
    End Function

    Public Sub Invert()
        Me.Quat.Invert()
    End Sub

    Public Function Length() As Single
        Return Me.Quat.Length
    End Function

    Public Shared Function Length(ByVal v As Quaternion) As Single
        Return Microsoft.DirectX.Quaternion.Length(v.Quat)
    End Function

    Public Function LengthSq() As Single
        Return Me.Quat.LengthSq
    End Function

    Public Shared Function LengthSq(ByVal V As Quaternion) As Single
        ' Reads the instance LengthSq of the argument's field; V is passed ByVal, so the caller's
        ' value is untouched.
        Return V.Quat.LengthSq
    End Function

    Public Shared Function NaturalLogarithm(ByVal Q As Quaternion) As Quaternion
        Return CType(Microsoft.DirectX.Quaternion.Ln(Q.Quat), Quaternion)
    End Function

    Public Sub NaturalLogarithm()
        Me.Quat.Ln()
    End Sub

    Public Sub Multiply(ByVal q As Quaternion)
        ' Combines q into this value through the DirectX instance Multiply; the shared Multiply
        ' and the * operator leave both operands unchanged and return a new value.
        Me.Quat.Multiply(q.Quat)
    End Sub

    Public Shared Function Multiply(ByVal m1 As Quaternion, ByVal m2 As Quaternion) As Quaternion
        Return CType(Microsoft.DirectX.Quaternion.Multiply(m1.Quat, m2.Quat), Quaternion)
    End Function

    Public Shared Function Normalize(ByVal q As Quaternion) As Quaternion
        Return CType(Microsoft.DirectX.Quaternion.Normalize(q.Quat), Quaternion)
    End Function

    Public Sub Normalize()
        Me.Quat.Normalize()
    End Sub
#End Region

#Region "Operators"
    Public Shared Operator +(ByVal Left As Quaternion, ByVal Right As Quaternion) As Quaternion
        ' The arithmetic operators apply the DirectX operators to the wrapped fields and rewrap
        ' the result.
        Return CType(Left.Quat + Right.Quat, Quaternion)
    End Operator

    Public Shared Operator -(ByVal Left As Quaternion, ByVal right As Quaternion) As Quaternion
        Return CType(Left.Quat - right.Quat, Quaternion)
    End Operator

    Public Shared Operator *(ByVal Left As Quaternion, ByVal Right As Quaternion) As Quaternion
        Return CType(Left.Quat * Right.Quat, Quaternion)
    End Operator

    Public Shared Operator =(ByVal left As Quaternion, ByVal right As Quaternion) As Boolean
        ' Compares exact components with no tolerance, so values that differ only by rounding, for
        ' example after Normalize, compare unequal. So do q and −q, even though they describe the
        ' same rotation. A NaN component makes = return False and <> return True, since NaN never
        ' equals itself.
        If Not left.X = right.X Then Return False
        If Not left.Y = right.Y Then Return False
        If Not left.Z = right.Z Then Return False
        If Not left.W = right.W Then Return False
        Return True
    End Operator

    Public Shared Operator <>(ByVal left As Quaternion, ByVal right As Quaternion) As Boolean
        ' Mirror of =, returning True at the first component that differs.
        If Not left.X = right.X Then Return True
        If Not left.Y = right.Y Then Return True
        If Not left.Z = right.Z Then Return True
        If Not left.W = right.W Then Return True
        Return False
    End Operator

#End Region

#Region "Methods"
    Public Sub RotateAxis(ByVal v As Vector3, ByVal angle As Single)
        ' The Rotate* instance methods replace this value, while the shared Rotation* functions
        ' return a new one. The axis is a DirectX Vector3 and the angle is in radians, as in
        ' Direct3D.
        Me.Quat.RotateAxis(v, angle)
    End Sub

    Public Shared Function RotationAxis(ByVal v As Vector3, ByVal angle As Single) As Quaternion
        Return CType(Microsoft.DirectX.Quaternion.RotationAxis(v, angle), Quaternion)
    End Function

    Public Sub RotateMatrix(ByVal m As Matrix)
        Me.Quat.RotateMatrix(m)
    End Sub

    Public Shared Function RotationMatrix(ByVal m As Matrix) As Quaternion
        Return CType(Microsoft.DirectX.Quaternion.RotationMatrix(m), Quaternion)
    End Function

    Public Sub RotateYawPitchRoll(ByVal yaw As Single, ByVal pitch As Single, ByVal roll As Single)
        Me.Quat.RotateYawPitchRoll(yaw, pitch, roll)
    End Sub

    Public Shared Function RotationYawPitchRoll(ByVal yaw As Single, ByVal pitch As Single, ByVal roll As Single) As Quaternion
        Return CType(Microsoft.DirectX.Quaternion.RotationYawPitchRoll(yaw, pitch, roll), Quaternion)
    End Function

    Public Shared Function Slerp(ByVal q1 As Quaternion, ByVal q2 As Quaternion, ByVal t As Single) As Quaternion
        Return CType(Microsoft.DirectX.Quaternion.Slerp(q1.Quat, q2.Quat, t), Quaternion)
    End Function

    Public Shared Function Squad(ByVal q1 As Quaternion, ByVal a As Quaternion, ByVal b As Quaternion, ByVal c As Quaternion, ByVal t As Single) As Quaternion
        Return CType(Microsoft.DirectX.Quaternion.Squad(q1.Quat, a.Quat, b.Quat, c.Quat, t), Quaternion)
    End Function

    Public Shared Sub SquadSetup(ByRef outA As Quaternion, ByRef outB As Quaternion, ByRef outC As Quaternion, ByVal q0 As Quaternion, ByVal q1 As Quaternion, ByVal q2 As Quaternion, ByVal q3 As Quaternion)
        ' outA, outB and outC are ByRef, and their Quat fields are passed on by reference, so the
        ' control points computed by DirectX land in the caller's variables. They are meant to be
        ' passed as a, b and c to Squad, with q1 as its first argument.
        Microsoft.DirectX.Quaternion.SquadSetup(outA.Quat, outB.Quat, outC.Quat, q0.Quat, q1.Quat, q2.Quat, q3.Quat)
    End Sub

    Public Shared Sub ToAxisAngle(ByVal q As Quaternion, ByRef axis As Vector3, ByRef angle As Single)
        ' axis and angle are ByRef and receive the axis and rotation angle that DirectX extracts
        ' from q.
        Microsoft.DirectX.Quaternion.ToAxisAngle(q.Quat, axis, angle)
    End Sub
#End Region
End Structure


#Region "Beginning of the vertex types"

''' <summary>
''' Browsable, with VertexEditor registered as the design-time UITypeEditor used when this type is
''' edited in a property grid.
''' </summary>
<System.ComponentModel.Browsable(True), System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor))> Public Structure FVFPosition

#Region "Fields and Properties."
    ''' <summary>
    ''' The only instance field, so the structure's memory is the 12-byte Float3 that Declaration
    ''' describes at offset 0.
    ''' </summary>
    Friend P As Microsoft.DirectX.Vector3
    Public Shared Declaration As VertexDeclaration

    ''' <summary>
    ''' Runs once, when the type is first used, and binds the declaration to whatever device
    ''' StrongInternals.CoreReference holds at that moment, so that device must already exist. The
    ''' element reads stream 0, offset 0, three floats, usage Position, index 0.
    ''' VertexDeclarationEnd terminates the array as Direct3D requires.
    ''' </summary>
    Shared Sub New()
        Declaration = New VertexDeclaration( _
            StrongInternals.CoreReference.Direct3DDevice, _
            New VertexElement() { _
                New VertexElement(CShort(0), CShort(0), DeclarationType.Float3, DeclarationMethod.Default, DeclarationUsage.Position, CByte(0)), _
                 VertexElement.VertexDeclarationEnd})
    End Sub

    ''' <summary>
    ''' The fixed-function equivalent of Declaration, for draw paths that take a VertexFormats code
    ''' instead of a declaration.
    ''' </summary>
    Public Const Format As VertexFormats = VertexFormats.Position

    Public ReadOnly Property StrideSize() As Integer
        Get
            ' An instance property, although the size depends only on the type; it passes the type
            ' to DXHelp.
            Return DXHelp.GetTypeSize(GetType(FVFPosition))
        End Get
    End Property
#End Region
    Public Sub New(ByVal Position As Vector3)
        P = Position
    End Sub

    Public Property Position() As Vector3
        Get
            Return P
        End Get
        Set(ByVal Value As Vector3)
            P = Value
        End Set
    End Property

#Region "Type Conversions"

    ''' <summary>
    ''' Converting from a richer CustomVertex type keeps only the position; the normal and texture
    ''' coordinates are dropped.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal From As CustomVertex.PositionOnly) As FVFPosition
        Dim Result As New FVFPosition
        Result.P.X = From.X
        Result.P.Y = From.Y
        Result.P.Z = From.Z
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As CustomVertex.PositionNormal) As FVFPosition
        Dim Result As New FVFPosition
        Result.P.X = From.X
        Result.P.Y = From.Y
        Result.P.Z = From.Z
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As CustomVertex.PositionNormalTextured) As FVFPosition
        Dim Result As New FVFPosition
        Result.P.X = From.X
        Result.P.Y = From.Y
        Result.P.Z = From.Z
        Return Result
    End Operator


    Public Shared Narrowing Operator CType(ByVal From As FVFPosition) As CustomVertex.PositionOnly
        Dim Result As CustomVertex.PositionOnly
        Result.X = From.P.X
        Result.Y = From.P.Y
        Result.Z = From.P.Z
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As FVFPosition) As CustomVertex.PositionNormal
        ' The target's normal (and, below, its texture coordinates) stays zero, so the result has
        ' a zero-length normal.
        Dim Result As New CustomVertex.PositionNormal
        Result.X = From.P.X
        Result.Y = From.P.Y
        Result.Z = From.P.Z
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As FVFPosition) As CustomVertex.PositionNormalTextured
        Dim Result As New CustomVertex.PositionNormalTextured
        Result.X = From.P.X
        Result.Y = From.P.Y
        Result.Z = From.P.Z
        Return Result
    End Operator

#End Region

End Structure

<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormal

#Region "Fields and Properties."
    ''' <summary>
    ''' P and N must stay in this order: their offsets 0 and 12 are the ones the declaration below
    ''' names, and reordering them would make the shader inputs read the wrong bytes.
    ''' </summary>
    Friend P As Microsoft.DirectX.Vector3
    Friend N As Microsoft.DirectX.Vector3
    Public Shared Declaration As VertexDeclaration

    Shared Sub New()
        ' Position at byte 0 and normal at byte 12, the size of one Float3 (3 × 4 bytes), giving a
        ' 24-byte vertex.
        Declaration = New VertexDeclaration( _
            StrongInternals.CoreReference.Direct3DDevice, _
            New VertexElement() { _
                New VertexElement(CShort(0), CShort(0), DeclarationType.Float3, DeclarationMethod.Default, DeclarationUsage.Position, CByte(0)), _
                New VertexElement(CShort(0), CShort(12), DeclarationType.Float3, DeclarationMethod.Default, DeclarationUsage.Normal, CByte(0)), _
                 VertexElement.VertexDeclarationEnd})
    End Sub

    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal

    Public ReadOnly Property StrideSize() As Integer
        Get
            Return DXHelp.GetTypeSize(GetType(FVFPositionNormal))
        End Get
    End Property

#End Region

#Region "Constructors"
    Public Sub New(ByVal Position As Vector3, ByVal Normal As Vector3)
        P = Position
        N = Normal
    End Sub
#End Region

#Region "Properties"
    Public Property Position() As Vector3
        Get
            Return P
        End Get
        Set(ByVal Value As Vector3)
            P = Value
        End Set
    End Property

    Public Property Normal() As Vector3
        Get
            Return N
        End Get
        Set(ByVal Value As Vector3)
            N = Value
        End Set
    End Property
#End Region

    Public Shared Narrowing Operator CType(ByVal From As CustomVertex.PositionNormal) As FVFPositionNormal
        Dim Result As New FVFPositionNormal
        Result.P.X = From.X
        Result.P.Y = From.Y
        Result.P.Z = From.Z
        Result.N.X = From.Nx
        Result.N.Y = From.Ny
        Result.N.Z = From.Nz
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As CustomVertex.PositionOnly) As FVFPositionNormal
        ' PositionOnly has no normal, so N stays (0, 0, 0).
        Dim Result As New FVFPositionNormal
        Result.P.X = From.X
        Result.P.Y = From.Y
        Result.P.Z = From.Z
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As CustomVertex.PositionNormalTextured) As FVFPositionNormal
        Dim Result As New FVFPositionNormal
        Result.P.X = From.X
        Result.P.Y = From.Y
        Result.P.Z = From.Z
        Result.N.X = From.Nx
        Result.N.Y = From.Ny
        Result.N.Z = From.Nz
        Return Result
    End Operator


    Public Shared Narrowing Operator CType(ByVal From As FVFPositionNormal) As CustomVertex.PositionNormal
        ' Declared without New, which is harmless because VB zero-initialises structure locals and
        ' every field is assigned below.
        Dim Result As CustomVertex.PositionNormal
        Result.X = From.P.X
        Result.Y = From.P.Y
        Result.Z = From.P.Z
        Result.Nx = From.N.X
        Result.Ny = From.N.Y
        Result.Nz = From.N.Z
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As FVFPositionNormal) As CustomVertex.PositionOnly
        Dim Result As CustomVertex.PositionOnly
        Result.X = From.P.X
        Result.Y = From.P.Y
        Result.Z = From.P.Z
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As FVFPositionNormal) As CustomVertex.PositionNormalTextured
        Dim Result As New CustomVertex.PositionNormalTextured
        Result.X = From.P.X
        Result.Y = From.P.Y
        Result.Z = From.P.Z
        Result.Nx = From.N.X
        Result.Ny = From.N.Y
        Result.Nz = From.N.Z
        Return Result
    End Operator

End Structure

''' <summary>
''' Uses separate Single fields instead of Vector3s. Their order X, Y, Z, Nx, Ny, Nz, u, v puts
''' position at 0, normal at 12 and texture coordinates at 24 for a 32-byte vertex, matching the
''' declaration below.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured

#Region "Fields and Properties."
    Public X As Single
    Public Y As Single
    Public Z As Single

    Public Nx As Single
    Public Ny As Single
    Public Nz As Single

    ''' <summary>
    ''' Texture coordinates, reachable from outside the assembly only through Tu and Tv.
    ''' </summary>
    Friend u As Single
    Friend v As Single
    Public Shared Declaration As VertexDeclaration

    Shared Sub New()
        ' Adds a Float2 at offset 24 (12 + 12) for texture-coordinate set 0, following the
        ' position and normal.
        Declaration = New VertexDeclaration( _
            StrongInternals.CoreReference.Direct3DDevice, _
            New VertexElement() { _
                New VertexElement(CShort(0), CShort(0), DeclarationType.Float3, DeclarationMethod.Default, DeclarationUsage.Position, CByte(0)), _
                New VertexElement(CShort(0), CShort(12), _
                DeclarationType.Float3, DeclarationMethod.Default, DeclarationUsage.Normal, CByte(0)), _
                New VertexElement(CShort(0), CShort(24), _
                DeclarationType.Float2, DeclarationMethod.Default, DeclarationUsage.TextureCoordinate, CByte(0)), _
                VertexElement.VertexDeclarationEnd})
    End Sub

    ''' <summary>
    ''' Texture1 means one set of 2D coordinates, matching the Float2 element.
    ''' </summary>
    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1

    Public ReadOnly Property StrideSize() As Integer
        Get
            Return DXHelp.GetTypeSize(GetType(FVFPositionNormalTextured))
        End Get
    End Property

#End Region

#Region "Constructors"
    Public Sub New(ByVal Pos As Vector3, ByVal Nor As Vector3, ByVal TextureU As Single, ByVal TextureV As Single)
        Me.X = Pos.X
        Me.Y = Pos.Y
        Me.Z = Pos.Z
        Me.Nx = Nor.X
        Me.Ny = Nor.Y
        Me.Nz = Nor.Z
        Me.u = TextureU
        Me.v = TextureV
    End Sub
#End Region

#Region "Properties"
    Public Property Position() As Vector3
        Get
            ' A new Vector3 is built on each read, so a change takes effect only by assigning a
            ' whole Vector3 to Position.
            Return New Vector3(X, Y, Z)
        End Get
        Set(ByVal Value As Vector3)
            X = Value.X
            Y = Value.Y
            Z = Value.Z
        End Set
    End Property

    Public Property Normal() As Vector3
        Get
            Return New Vector3(Nx, Ny, Nz)
        End Get
        Set(ByVal Value As Vector3)
            Nx = Value.X
            Ny = Value.Y
            Nz = Value.Z
        End Set
    End Property

    Public Property Tu() As Single
        Get
            Return u
        End Get
        Set(ByVal Value As Single)
            u = Value
        End Set
    End Property

    Public Property Tv() As Single
        Get
            Return v
        End Get
        Set(ByVal Value As Single)
            v = Value
        End Set
    End Property
#End Region

    Public Shared Narrowing Operator CType(ByVal From As CustomVertex.PositionNormalTextured) As FVFPositionNormalTextured
        Dim Result As FVFPositionNormalTextured
        Result.X = From.X
        Result.Y = From.Y
        Result.Z = From.Z
        Result.Nx = From.Nx
        Result.Ny = From.Ny
        Result.Nz = From.Nz
        Result.u = From.Tu
        Result.v = From.Tv
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As CustomVertex.PositionOnly) As FVFPositionNormalTextured
        ' Only the position is copied; the normal is zero and the texture coordinates are (0, 0),
        ' the texture's top-left corner.
        Dim Result As New FVFPositionNormalTextured
        Result.X = From.X
        Result.Y = From.Y
        Result.Z = From.Z
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As CustomVertex.PositionNormal) As FVFPositionNormalTextured
        ' The normal is copied, but the texture coordinates stay (0, 0).
        Dim Result As New FVFPositionNormalTextured
        Result.X = From.X
        Result.Y = From.Y
        Result.Z = From.Z
        Result.Nx = From.Nx
        Result.Ny = From.Ny
        Result.Nz = From.Nz
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As FVFPositionNormalTextured) As CustomVertex.PositionNormalTextured
        Dim Result As CustomVertex.PositionNormalTextured
        Result.X = From.X
        Result.Y = From.Y
        Result.Z = From.Z
        Result.Nx = From.Nx
        Result.Ny = From.Ny
        Result.Nz = From.Nz
        Result.Tu = From.u
        Result.Tv = From.v
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As FVFPositionNormalTextured) As CustomVertex.PositionNormal
        ' The texture coordinates are dropped.
        Dim Result As CustomVertex.PositionNormal
        Result.X = From.X
        Result.Y = From.Y
        Result.Z = From.Z
        Result.Nx = From.Nx
        Result.Ny = From.Ny
        Result.Nz = From.Nz
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As FVFPositionNormalTextured) As CustomVertex.PositionOnly
        Dim Result As CustomVertex.PositionOnly
        Result.X = From.X
        Result.Y = From.Y
        Result.Z = From.Z
        Return Result
    End Operator

    Public Shared Operator =(ByVal left As FVFPositionNormalTextured, ByVal right As FVFPositionNormalTextured) As Boolean
        ' Compares the normal and then the position as Vector3 values, then the two texture
        ' coordinates as exact floats, returning False at the first mismatch; <> below simply
        ' negates this result.
        If Not left.Normal = right.Normal Then Return False
        If Not left.Position = right.Position Then Return False
        If Not left.Tu = right.Tu Then Return False
        If Not left.Tv = right.Tv Then Return False
        Return True
    End Operator

    Public Shared Operator <>(ByVal left As FVFPositionNormalTextured, ByVal right As FVFPositionNormalTextured) As Boolean
        Return Not left = right
    End Operator

End Structure

<System.ComponentModel.Browsable(True), System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Structure FVFPositionNormalColored

#Region "Fields and Properties."
    ''' <summary>
    ''' The field order P, N, C gives offsets 0, 12 and 24. C is a 4-byte packed colour, so the
    ''' vertex is 28 bytes.
    ''' </summary>
    Friend P As Microsoft.DirectX.Vector3
    Friend N As Microsoft.DirectX.Vector3
    Friend C As Integer

    Public Shared Declaration As VertexDeclaration

    Shared Sub New()
        ' The third element has type Color at offset 24, a 4-byte packed value, which is why C is
        ' an Integer rather than a System.Drawing.Color.
        Declaration = New VertexDeclaration( _
            StrongInternals.CoreReference.Direct3DDevice, _
            New VertexElement() { _
                New VertexElement(CShort(0), CShort(0), DeclarationType.Float3, DeclarationMethod.Default, DeclarationUsage.Position, CByte(0)), _
                New VertexElement(CShort(0), CShort(12), DeclarationType.Float3, DeclarationMethod.Default, DeclarationUsage.Normal, CByte(0)), _
                New VertexElement(CShort(0), CShort(24), DeclarationType.Color, DeclarationMethod.Default, DeclarationUsage.Color, CByte(0)), _
                 VertexElement.VertexDeclarationEnd})
    End Sub

    ''' <summary>
    ''' Diffuse places one packed colour after the position and normal, as the declaration does.
    ''' </summary>
    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse

    Public ReadOnly Property StrideSize() As Integer
        Get
            Return DXHelp.GetTypeSize(GetType(FVFPositionNormalColored))
        End Get
    End Property

#End Region

#Region "Constructors"
    Public Sub New(ByVal Position As Vector3, ByVal Normal As Vector3, ByVal Color As System.Drawing.Color)
        P = Position
        N = Normal
        ' ToArgb packs alpha, red, green and blue into one Integer. For example, opaque red is
        ' &HFFFF0000, which as a signed Integer is −65536.
        C = Color.ToArgb
    End Sub
#End Region

#Region "Properties"
    Public Property Position() As Vector3
        Get
            Return P
        End Get
        Set(ByVal Value As Vector3)
            P = Value
        End Set
    End Property

    Public Property Normal() As Vector3
        Get
            Return N
        End Get
        Set(ByVal Value As Vector3)
            N = Value
        End Set
    End Property

    ''' <summary>
    ''' ARGB and Color are two views of the same field C. FromArgb returns a colour without a name,
    ''' so compare colours read back here by their ToArgb values, because System.Drawing.Color
    ''' equality also compares names.
    ''' </summary>
    Public Property ARGB() As Integer
        Get
            Return C
        End Get
        Set(ByVal Value As Integer)
            C = Value
        End Set
    End Property

    Public Property Color() As System.Drawing.Color
        Get
            Return System.Drawing.Color.FromArgb(C)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            C = Value.ToArgb
        End Set
    End Property
#End Region

#Region "Type Conversions"
    Public Shared Narrowing Operator CType(ByVal From As CustomVertex.PositionNormalColored) As FVFPositionNormalColored
        Dim Result As New FVFPositionNormalColored
        Result.P.X = From.X
        Result.P.Y = From.Y
        Result.P.Z = From.Z
        Result.N.X = From.Nx
        Result.N.Y = From.Ny
        Result.N.Z = From.Nz
        ' CustomVertex.PositionNormalColored already stores its colour as a packed Integer, so it
        ' is copied unchanged.
        Result.C = From.Color
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As CustomVertex.PositionOnly) As FVFPositionNormalColored
        Dim Result As New FVFPositionNormalColored
        Result.P.X = From.X
        Result.P.Y = From.Y
        Result.P.Z = From.Z
        ' −1 has every bit set, so alpha, red, green and blue are all 255, giving opaque white;
        ' the normal stays zero.
        Result.C = -1
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As CustomVertex.PositionNormal) As FVFPositionNormalColored
        Dim Result As New FVFPositionNormalColored
        Result.P.X = From.X
        Result.P.Y = From.Y
        Result.P.Z = From.Z
        Result.N.X = From.Nx
        Result.N.Y = From.Ny
        Result.N.Z = From.Nz
        ' Defaults to opaque white, as for PositionOnly.
        Result.C = -1
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As FVFPositionNormalColored) As CustomVertex.PositionNormalColored
        Dim Result As CustomVertex.PositionNormalColored
        Result.X = From.P.X
        Result.Y = From.P.Y
        Result.Z = From.P.Z
        Result.Nx = From.N.X
        Result.Ny = From.N.Y
        Result.Nz = From.N.Z
        Result.Color = From.C
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As FVFPositionNormalColored) As CustomVertex.PositionNormal
        ' The colour is dropped because the target has no colour field.
        Dim Result As CustomVertex.PositionNormal
        Result.X = From.P.X
        Result.Y = From.P.Y
        Result.Z = From.P.Z
        Result.Nx = From.N.X
        Result.Ny = From.N.Y
        Result.Nz = From.N.Z
        Return Result
    End Operator

    Public Shared Narrowing Operator CType(ByVal From As FVFPositionNormalColored) As CustomVertex.PositionOnly
        Dim Result As CustomVertex.PositionOnly
        Result.X = From.P.X
        Result.Y = From.P.Y
        Result.Z = From.P.Z
        Return Result
    End Operator

#End Region

End Structure


''' <summary>
''' Carries no editor attributes or VertexDeclaration, only an FVF code. Its fields are laid out in
''' the order X, Y, Z, W, Tu, Tv.
''' </summary>
Public Structure FVFTransformedTextured

    Public X As Single
    Public Y As Single
    Public Z As Single
    ''' <summary>
    ''' Holds the reciprocal homogeneous W; both conversions below map it to and from CustomVertex's
    ''' Rhw.
    ''' </summary>
    Public W As Single
    Public Tu As Single
    Public Tv As Single

    ''' <summary>
    ''' Transformed marks positions as already in screen space, so Direct3D skips its vertex
    ''' transform and lighting for these vertices.
    ''' </summary>
    Public Const Format As VertexFormats = VertexFormats.Transformed Or VertexFormats.Texture1

    Public Property Position() As Vector4
        Get
            Return New Vector4(X, Y, Z, W)
        End Get
        Set(ByVal Value As Vector4)
            X = Value.X
            Y = Value.Y
            Z = Value.Z
            W = Value.W
        End Set
    End Property

    Public Sub New(ByVal P As Vector4, ByVal U As Single, ByVal V As Single)
        ' Fills X through W through the Position setter. This works in a structure constructor
        ' because the fields start zeroed.
        Position = P
        Tu = U
        Tv = V
    End Sub

    Public Shared ReadOnly Property StrideSize() As Integer
        Get
            ' Shared here, unlike the other types. Marshal.SizeOf measures the unmanaged size of a
            ' default instance: six Singles give 24 bytes.
            Return System.Runtime.InteropServices.Marshal.SizeOf(New FVFTransformedTextured)
        End Get
    End Property

    Public Shared Narrowing Operator CType(ByVal [Object] As CustomVertex.TransformedTextured) As FVFTransformedTextured
        Dim P As New FVFTransformedTextured
        P.X = [Object].X
        P.Y = [Object].Y
        P.Z = [Object].Z
        ' The fourth component comes from Rhw, matching the reverse conversion below.
        P.W = [Object].Rhw
        P.Tu = [Object].Tu
        P.Tv = [Object].Tv
        Return P
    End Operator

    Public Shared Narrowing Operator CType(ByVal [Object] As FVFTransformedTextured) As CustomVertex.TransformedTextured
        Dim CV As New CustomVertex.TransformedTextured
        CV.X = [Object].X
        CV.Y = [Object].Y
        CV.Z = [Object].Z
        CV.Rhw = [Object].W
        CV.Tu = [Object].Tu
        CV.Tv = [Object].Tv
        Return CV
    End Operator

End Structure

''' <summary>
''' Unlike FVFTransformedTextured, this type has no stride property and no CustomVertex conversions.
''' C holds a packed ARGB colour, as in FVFPositionNormalColored.
''' </summary>
Public Structure FVFTransformedColored
    Public X As Single
    Public Y As Single
    Public Z As Single
    Public W As Single
    Public C As Integer

    Public Const Format As VertexFormats = VertexFormats.Transformed Or VertexFormats.Diffuse

    ''' <summary>
    ''' The three constructors differ only in how the colour becomes the packed Integer. This one
    ''' uses System.Drawing's ToArgb, the next stores an already-packed Integer as given, and the
    ''' last converts a Direct3D ColorValue.
    ''' </summary>
    Public Sub New(ByVal Position As Vector4, ByVal Color As System.Drawing.Color)
        X = Position.X
        Y = Position.Y
        Z = Position.Z
        W = Position.W
        C = Color.ToArgb
    End Sub

    Public Sub New(ByVal Position As Vector4, ByVal Color As Integer)
        X = Position.X
        Y = Position.Y
        Z = Position.Z
        W = Position.W
        C = Color
    End Sub

    ''' <summary>
    ''' ColorValue holds floating-point channels; its ToArgb packs them into the same 32-bit layout
    ''' the other constructors produce.
    ''' </summary>
    Public Sub New(ByVal Position As Vector4, ByVal Color As Microsoft.DirectX.Direct3D.ColorValue)
        X = Position.X
        Y = Position.Y
        Z = Position.Z
        W = Position.W
        C = Color.ToArgb
    End Sub

    ''' <summary>
    ''' Same four-component view of X, Y, Z and W as in FVFTransformedTextured, built fresh on each
    ''' read.
    ''' </summary>
    Public Property Position() As Vector4
        Get
            Return New Vector4(X, Y, Z, W)
        End Get
        Set(ByVal Value As Vector4)
            X = Value.X
            Y = Value.Y
            Z = Value.Z
            W = Value.W
        End Set
    End Property
End Structure
#End Region
