''' <summary>
''' A three-component single-precision vector, stored in the Friend fields X1, Y1 and Z1 and exposed
''' through X, Y and Z and through the two-axis views XY, XZ and YZ. Plain arithmetic works directly
''' on those fields. Geometric work such as cross, dot, length, normalization, interpolation,
''' projection and transforms converts to Microsoft.DirectX.Vector3 through the widening operators,
''' calls the DirectX routine and converts the result back. Most operations come in pairs: a Shared
''' function that returns a new vector, and an instance Sub that overwrites this vector's own
''' fields.
''' </summary>
<System.ComponentModel.Browsable(True)> _
<System.ComponentModel.Editor(GetType(VectorEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Structure Vector3
    ''' <summary>
    ''' Raw storage behind X, Y and Z. Operators and FromDirectXVector4Array read and write these
    ''' fields directly rather than going through the properties.
    ''' </summary>
    Friend X1 As Single
    Friend Y1 As Single
    Friend Z1 As Single
    ''' <summary>
    ''' Shared instances handed out by Empty, Unit, Up, Forward and Right. Because Vector3 is a
    ''' structure, each getter returns a copy, so a caller that mutates the result (for example with
    ''' Normalize) never changes the shared value.
    ''' </summary>
    Private Shared emptyVector As Vector3
    Private Shared unitVector As Vector3
    Private Shared upVector As Vector3
    Private Shared forwardVector As Vector3
    Private Shared rightVector As Vector3

    ''' <summary>
    ''' Reads and writes X and Y together. Because the type is a structure, setting XY on a vector
    ''' obtained from another property's getter changes only that temporary copy.
    ''' </summary>
    Public Property XY() As Vector2
        Get
            Return New Vector2(X, Y)
        End Get
        Set(ByVal Value As Vector2)
            X = Value.X
            Y = Value.Y
        End Set
    End Property
    ''' <summary>
    ''' The returned Vector2 carries Z in its Y slot, and the setter writes Value.Y back into Z.
    ''' </summary>
    Public Property XZ() As Vector2
        Get
            Return New Vector2(X, Z)
        End Get
        Set(ByVal Value As Vector2)
            X = Value.X
            Z = Value.Y
        End Set
    End Property
    ''' <summary>
    ''' Y maps to the Vector2's X and Z maps to its Y, in both directions.
    ''' </summary>
    Public Property YZ() As Vector2
        Get
            Return New Vector2(Y, Z)
        End Get
        Set(ByVal Value As Vector2)
            Y = Value.X
            Z = Value.Y
        End Set
    End Property

    <System.ComponentModel.Browsable(True)> _
    Public Property X() As Single
        Get
            Return X1
        End Get
        Set(ByVal Value As Single)
            X1 = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(True)> _
    Public Property Y() As Single
        Get
            Return Y1
        End Get
        Set(ByVal Value As Single)
            Y1 = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(True)> _
    Public Property Z() As Single
        Get
            Return Z1
        End Get
        Set(ByVal Value As Single)
            Z1 = Value
        End Set
    End Property

    Public Sub New(ByVal valueX As Single, ByVal valueY As Single, ByVal valueZ As Single)
        X1 = valueX
        Y1 = valueY
        Z1 = valueZ
    End Sub
    ''' <summary>
    ''' Unary minus flips every component; Negate below gives the same result.
    ''' </summary>
    Public Overloads Shared Operator -(ByVal vec As Vector3) As Vector3
        Return New Vector3(-vec.X1, -vec.Y1, -vec.Z1)
    End Operator
    Public Shared Function Negate(ByVal vec As Vector3) As Vector3
        Negate = New Vector3(-vec.X1, -vec.Y1, -vec.Z1)
    End Function
    Public Overloads Shared Operator -(ByVal left As Vector3, ByVal right As Vector3) As Vector3
        Return New Vector3(left.X1 - right.X1, left.Y1 - right.Y1, left.Z1 - right.Z1)
    End Operator
    ''' <summary>
    ''' Gives the same result as the binary minus operator, but goes through the DirectX subtraction
    ''' and two conversions instead of working on the fields directly.
    ''' </summary>
    Public Shared Function Subtract(ByVal left As Vector3, ByVal right As Vector3) As Vector3
        Return CType(Microsoft.DirectX.Vector3.Subtract(CType(left, Microsoft.DirectX.Vector3), CType(right, Microsoft.DirectX.Vector3)), Vector3)
    End Function
    ''' <summary>
    ''' Instance form that subtracts in place. Called on a copy, such as the value returned by
    ''' Empty, it changes only that copy.
    ''' </summary>
    Public Sub Subtract(ByVal Vector As Vector3)
        Me.X1 -= Vector.X1
        Me.Y1 -= Vector.Y1
        Me.Z1 -= Vector.Z1
    End Sub
    ''' <summary>
    ''' Subtracts the scalar from each component, for example (5, 6, 7) - 1 gives (4, 5, 6).
    ''' </summary>
    Public Overloads Shared Operator -(ByVal left As Vector3, ByVal right As Single) As Vector3
        Return New Vector3(left.X1 - right, left.Y1 - right, left.Z1 - right)
    End Operator
    Public Overloads Shared Widening Operator CType(ByVal vec As Vector3) As Microsoft.DirectX.Vector3
        Return New Microsoft.DirectX.Vector3(vec.X1, vec.Y1, vec.Z1)
    End Operator
    Public Overloads Shared Widening Operator CType(ByVal vec As Microsoft.DirectX.Vector3) As Vector3
        Return New Vector3(vec.X, vec.Y, vec.Z)
    End Operator
    ''' <summary>
    ''' Maps array elements to X, Y and Z in order. Missing elements become 0, and any elements past
    ''' the third are ignored. A Nothing array yields Empty, and a zero-length array falls through
    ''' to Return Nothing, which becomes the all-zero default structure.
    ''' </summary>
    Public Overloads Shared Narrowing Operator CType(ByVal Source() As Single) As Vector3
        If Source Is Nothing = True Then
            Return Vector3.Empty
        End If
        If Source.Length > 2 Then
            Return New Vector3(Source(0), Source(1), Source(2))
        ElseIf Source.Length = 2 Then
            Return New Vector3(Source(0), Source(1), 0)
        ElseIf Source.Length = 1 Then
            Return New Vector3(Source(0), 0, 0)
        End If
        Return Nothing
    End Operator
    ''' <summary>
    ''' Same mapping as the Single overload; each Integer is widened to Single when it is passed to
    ''' the constructor.
    ''' </summary>
    Public Overloads Shared Narrowing Operator CType(ByVal Source() As Integer) As Vector3
        If Source Is Nothing = True Then
            Return Vector3.Empty
        End If
        If Source.Length > 2 Then
            Return New Vector3(Source(0), Source(1), Source(2))
        ElseIf Source.Length = 2 Then
            Return New Vector3(Source(0), Source(1), 0)
        ElseIf Source.Length = 1 Then
            Return New Vector3(Source(0), 0, 0)
        End If
        Return Nothing
    End Operator
    ''' <summary>
    ''' Produces "X: 1 Y: 2 Z: 3" for (1, 2, 3). Note that this format has colons and differs from
    ''' ToString, which gives "X 1 Y 2 Z 3".
    ''' </summary>
    Public Overloads Shared Widening Operator CType(ByVal vec As Vector3) As String
        Return "X: " & vec.X.ToString & " Y: " & vec.Y & " Z: " & vec.Z
    End Operator
    ''' <summary>
    ''' Drops Z and keeps X and Y.
    ''' </summary>
    Public Overloads Shared Widening Operator CType(ByVal vec As Vector3) As Microsoft.DirectX.Vector2
        Return New Microsoft.DirectX.Vector2(vec.X1, vec.Y1)
    End Operator
    Public Overloads Shared Widening Operator CType(ByVal vec As Vector3) As Vector2
        Return New Vector2(vec.X1, vec.Y1)
    End Operator
    ''' <summary>
    ''' Builds a DirectX Vector3 with Z = 0, which the widening conversion from
    ''' Microsoft.DirectX.Vector3 then turns into this type.
    ''' </summary>
    Public Overloads Shared Widening Operator CType(ByVal vec As Microsoft.DirectX.Vector2) As Vector3
        Return New Microsoft.DirectX.Vector3(vec.X, vec.Y, 0)
    End Operator
    Public Overloads Shared Widening Operator CType(ByVal vec As Vector2) As Vector3
        Return New Vector3(vec.X, vec.Y, 0)
    End Operator
    ''' <summary>
    ''' W is set to 0. Under a 4x4 matrix a W of 0 ignores the translation row, so the result
    ''' behaves like a direction, not a point.
    ''' </summary>
    Public Overloads Shared Widening Operator CType(ByVal vec As Vector3) As Microsoft.DirectX.Vector4
        Return New Microsoft.DirectX.Vector4(vec.X1, vec.Y1, vec.Z1, 0)
    End Operator
    ''' <summary>
    ''' Discards W without dividing by it.
    ''' </summary>
    Public Overloads Shared Widening Operator CType(ByVal vec As Microsoft.DirectX.Vector4) As Vector3
        Return New Vector3(vec.X, vec.Y, vec.Z)
    End Operator
    Public Overloads Shared Widening Operator CType(ByVal vec As Vector4) As Vector3
        Return New Vector3(vec.X, vec.Y, vec.Z)
    End Operator
    Public Overloads Shared Widening Operator CType(ByVal vec As Vector3) As Vector4
        Return New Vector4(vec.X1, vec.Y1, vec.Z1, 0)
    End Operator
    ''' <summary>
    ''' X, Y and Z become red, green and blue, with alpha 0.
    ''' </summary>
    Public Overloads Shared Widening Operator CType(ByVal vec As Vector3) As Microsoft.DirectX.Direct3D.ColorValue
        Return New Microsoft.DirectX.Direct3D.ColorValue(vec.X1, vec.Y1, vec.Z1, 0)
    End Operator
    Public Overloads Shared Widening Operator CType(ByVal Color As Microsoft.DirectX.Direct3D.ColorValue) As Vector3
        Return New Vector3(Color.Red, Color.Green, Color.Blue)
    End Operator
    ''' <summary>
    ''' Goes through ColorValue.FromColor, so the components come out in the floating-point color
    ''' scale used by ColorValue rather than as 0-255 bytes, and the source alpha is dropped.
    ''' </summary>
    Public Overloads Shared Widening Operator CType(ByVal Color As System.Drawing.Color) As Vector3
        Dim ColorValue As Microsoft.DirectX.Direct3D.ColorValue = Microsoft.DirectX.Direct3D.ColorValue.FromColor(Color)
        Return New Vector3(ColorValue.Red, ColorValue.Green, ColorValue.Blue)
    End Operator
    Public Overloads Shared Widening Operator CType(ByVal value As Vector3) As System.Drawing.Color
        Return System.Drawing.Color.FromArgb(New Microsoft.DirectX.Direct3D.ColorValue(value.X, value.Y, value.Z).ToArgb)
    End Operator
    ''' <summary>
    ''' Compares components exactly, with no tolerance. A NaN component makes this return True even
    ''' when both sides hold the same bits.
    ''' </summary>
    Public Overloads Shared Operator <>(ByVal left As Vector3, ByVal right As Vector3) As Boolean
        If left.X1 <> right.X1 Then Return True
        If left.Y1 <> right.Y1 Then Return True
        If left.Z1 <> right.Z1 Then Return True
        Return False
    End Operator
    ''' <summary>
    ''' Scalar-first form, so both 2 * v and v * 2 compile; each component is scaled, for example 2
    ''' * (1, 2, 3) = (2, 4, 6).
    ''' </summary>
    Public Overloads Shared Operator *(ByVal right As Single, ByVal left As Vector3) As Vector3
        Return New Vector3(left.X1 * right, left.Y1 * right, left.Z1 * right)
    End Operator
    Public Shared Function Multiply(ByVal right As Single, ByVal left As Vector3) As Vector3
        Multiply = New Vector3(left.X1 * right, left.Y1 * right, left.Z1 * right)
    End Function
    Public Overloads Shared Operator *(ByVal left As Vector3, ByVal right As Single) As Vector3
        Return New Vector3(left.X1 * right, left.Y1 * right, left.Z1 * right)
    End Operator
    Public Shared Function Multiply(ByVal left As Vector3, ByVal right As Single) As Vector3
        Multiply = New Vector3(left.X1 * right, left.Y1 * right, left.Z1 * right)
    End Function
    ''' <summary>
    ''' Multiplies component by component rather than taking a dot or cross product; for example (1,
    ''' 2, 3) * (4, 5, 6) = (4, 10, 18).
    ''' </summary>
    Public Overloads Shared Operator *(ByVal left As Vector3, ByVal right As Vector3) As Vector3
        Return New Vector3(left.X1 * right.X1, left.Y1 * right.Y1, left.Z1 * right.Z1)
    End Operator
    Public Shared Function Multiply(ByVal left As Vector3, ByVal right As Vector3) As Vector3
        Multiply = New Vector3(left.X1 * right.X1, left.Y1 * right.Y1, left.Z1 * right.Z1)
    End Function
    ''' <summary>
    ''' Divides component by component. Single division by a zero component gives infinity or NaN in
    ''' that slot instead of raising an exception.
    ''' </summary>
    Public Overloads Shared Operator /(ByVal left As Vector3, ByVal right As Vector3) As Vector3
        Return New Vector3(left.X1 / right.X1, left.Y1 / right.Y1, left.Z1 / right.Z1)
    End Operator
    Public Shared Function Divide(ByVal left As Vector3, ByVal right As Vector3) As Vector3
        Divide = New Vector3(left.X1 / right.X1, left.Y1 / right.Y1, left.Z1 / right.Z1)
    End Function
    ''' <summary>
    ''' Every component is divided by the same scalar; a zero divisor yields infinities or NaN
    ''' rather than an exception.
    ''' </summary>
    Public Overloads Shared Operator /(ByVal left As Vector3, ByVal right As Single) As Vector3
        Return New Vector3(left.X1 / right, left.Y1 / right, left.Z1 / right)
    End Operator
    Public Shared Function Divide(ByVal left As Vector3, ByVal right As Single) As Vector3
        Divide = New Vector3(left.X1 / right, left.Y1 / right, left.Z1 / right)
    End Function
    Public Overloads Shared Operator +(ByVal left As Vector3, ByVal right As Vector3) As Vector3
        Return New Vector3(left.X1 + right.X1, left.Y1 + right.Y1, left.Z1 + right.Z1)
    End Operator
    ''' <summary>
    ''' Unary plus returns an unchanged copy.
    ''' </summary>
    Public Overloads Shared Operator +(ByVal right As Vector3) As Vector3
        Return New Vector3(right.X1, right.Y1, right.Z1)
    End Operator
    ''' <summary>
    ''' Adds the scalar to each component, so (1, 2, 3) + 1 = (2, 3, 4); the next overload accepts
    ''' the scalar on the left.
    ''' </summary>
    Public Overloads Shared Operator +(ByVal left As Vector3, ByVal right As Single) As Vector3
        Return New Vector3(left.X1 + right, left.Y1 + right, left.Z1 + right)
    End Operator
    Public Overloads Shared Operator +(ByVal Left As Single, ByVal Right As Vector3) As Vector3
        Return New Vector3(Right.X1 + Left, Right.Y1 + Left, Right.Z1 + Left)
    End Operator
    ''' <summary>
    ''' Exact component comparison, the counterpart of the &lt;&gt; operator; Equals relies on it.
    ''' </summary>
    Public Overloads Shared Operator =(ByVal left As Vector3, ByVal right As Vector3) As Boolean
        If left.X1 <> right.X1 Then Return False
        If left.Y1 <> right.Y1 Then Return False
        If left.Z1 <> right.Z1 Then Return False
        Return True
    End Operator
    Public Shared ReadOnly Property Empty() As Vector3
        Get
            Return emptyVector
        End Get
    End Property
    Public Shared ReadOnly Property Unit() As Vector3
        Get
            Return unitVector
        End Get
    End Property
    Public Shared ReadOnly Property Up() As Vector3
        Get
            Return upVector
        End Get
    End Property
    Public Shared ReadOnly Property Forward() As Vector3
        Get
            Return forwardVector
        End Get
    End Property
    Public Shared ReadOnly Property Right() As Vector3
        Get
            Return rightVector
        End Get
    End Property
    ''' <summary>
    ''' Adds in place, overwriting this vector's fields; the Shared Add below returns a new vector
    ''' instead.
    ''' </summary>
    Public Sub Add(ByVal source As Vector3)
        X1 += source.X1
        Y1 += source.Y1
        Z1 += source.Z1
    End Sub
    Public Shared Function Add(ByVal left As Vector3, ByVal right As Vector3) As Vector3
        Return New Vector3(left.X1 + right.X1, left.Y1 + right.Y1, left.Z1 + right.Z1)
    End Function
    ''' <summary>
    ''' Copies X, Y and Z from each element and drops W without dividing by it. An empty array gives
    ''' an empty result, because Dim Array(-1) declares zero elements. Source must not be Nothing,
    ''' since its Length is read first.
    ''' </summary>
    Public Shared Function FromDirectXVector4Array(ByVal Source() As Microsoft.DirectX.Vector4) As Vector3()

        Dim Array(Source.Length - 1) As Vector3

        Dim i As Integer

        For i = 0 To Source.Length - 1

            Array(i).X1 = Source(i).X
            Array(i).Y1 = Source(i).Y
            Array(i).Z1 = Source(i).Z

        Next i

        FromDirectXVector4Array = Array

    End Function
    ''' <summary>
    ''' The barycentric point v1 + f*(v2 - v1) + g*(v3 - v1), computed by DirectX; f = g = 0 gives
    ''' v1.
    ''' </summary>
    Public Shared Function BaryCentric(ByVal v1 As Vector3, ByVal v2 As Vector3, ByVal v3 As Vector3, ByVal f As Single, ByVal g As Single) As Vector3
        Return CType(Microsoft.DirectX.Vector3.BaryCentric(v1, v2, v3, f, g), Vector3)
    End Function
    ''' <summary>
    ''' Catmull-Rom spline between position2 and position3, with position1 and position4 shaping the
    ''' curve; a weighting of 0 gives position2 and a weighting of 1 gives position3.
    ''' </summary>
    Public Shared Function CatmullRom(ByVal position1 As Vector3, ByVal position2 As Vector3, ByVal position3 As Vector3, ByVal position4 As Vector3, ByVal weightingFactor As Single) As Vector3
        Return CType(Microsoft.DirectX.Vector3.CatmullRom(position1, position2, position3, position4, weightingFactor), Vector3)
    End Function
    ''' <summary>
    ''' Order matters: Cross(a, b) = -Cross(b, a). For example, Cross((1,0,0), (0,1,0)) = (0,0,1).
    ''' </summary>
    Public Shared Function Cross(ByVal left As Vector3, ByVal right As Vector3) As Vector3
        Return CType(Microsoft.DirectX.Vector3.Cross(left, right), Vector3)
    End Function
    ''' <summary>
    ''' Takes the viewport, projection, view and world matrices from the given Core. When Core is
    ''' Nothing, Return Nothing yields the all-zero vector.
    ''' </summary>
    Public Shared Function Unproject(ByVal Vector As Vector3, ByVal Core As Core) As Vector3
        If Core Is Nothing = False Then
            Return CType(Microsoft.DirectX.Vector3.Unproject(Vector, Core.ViewPort, Core.Projection, Core.View, Core.World), Vector3)
        End If
        Return Nothing
    End Function
    Public Function Unproject(ByVal Viewport As Microsoft.DirectX.Direct3D.Viewport, ByVal Projection As Matrix, ByVal View As Matrix, ByVal World As Matrix) As Vector3
        Return CType(Microsoft.DirectX.Vector3.Unproject(Me, Viewport, Projection, View, World), Vector3)
    End Function
    Public Shared Function Unproject(ByVal Vector As Vector3, ByVal Viewport As Microsoft.DirectX.Direct3D.Viewport, ByVal Projection As Matrix, ByVal View As Matrix, ByVal World As Matrix) As Vector3
        Return CType(Microsoft.DirectX.Vector3.Unproject(Vector, Viewport, Projection, View, World), Vector3)
    End Function
    ''' <summary>
    ''' Uses the viewport of StrongInternals.CoreReference, so that reference must already be set
    ''' before this overload is called.
    ''' </summary>
    Public Shared Function Unproject(ByVal Vector As Vector3, ByVal Projection As Matrix, ByVal View As Matrix, ByVal World As Matrix) As Vector3
        Return CType(Microsoft.DirectX.Vector3.Unproject(Vector, StrongInternals.CoreReference.ViewPort, Projection, View, World), Vector3)
    End Function
    ''' <summary>
    ''' Maps a pixel position to view-space direction components. The pixel is first scaled to the
    ''' -1..1 range and then divided by the projection's scale terms. For example, X = 400 on an
    ''' 800-wide back buffer gives 2*400/800 - 1 = 0. Y is negated because pixel rows grow downward
    ''' while view-space Y grows upward, so Y = 0 on any height gives -(0 - 1) = 1 before the
    ''' division by M22.
    ''' </summary>
    Public Shared Function FromMouseCoordinates(ByVal X As Integer, ByVal Y As Integer, ByVal Core As Core) As Vector3
        Dim Vector As New Vector3

        Vector.X = (2.0F * X / Core.BackBufferWidth - 1) / Core.Projection.M11
        Vector.Y = -(2.0F * Y / Core.BackBufferHeight - 1) / Core.Projection.M22

        ' Point on the near clipping plane.
        Vector.Z = 1.0F

        FromMouseCoordinates = Vector
    End Function
    ''' <summary>
    ''' Dot((1,2,3), (4,5,6)) = 4 + 10 + 18 = 32.
    ''' </summary>
    Public Shared Function Dot(ByVal left As Vector3, ByVal right As Vector3) As Single
        Return Microsoft.DirectX.Vector3.Dot(left, right)
    End Function
    ''' <summary>
    ''' True only for a boxed Vector3 whose components are exactly equal, as decided by the =
    ''' operator. Any other type, including Nothing, gives False.
    ''' </summary>
    Public Overrides Function Equals(ByVal compare As Object) As Boolean
        If TypeOf compare Is Vector3 Then
            Dim Vector As Vector3 = CType(compare, Vector3)
            If Vector = Me Then Return True Else Return False
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Hermite spline from position to position2 using the two tangents; a weighting of 0 gives
    ''' position and a weighting of 1 gives position2.
    ''' </summary>
    Public Shared Function Hermite(ByVal position As Vector3, ByVal tangent As Vector3, ByVal position2 As Vector3, ByVal tangent2 As Vector3, ByVal weightingFactor As Single) As Vector3
        Return CType(Microsoft.DirectX.Vector3.Hermite(position, tangent, position2, tangent2, weightingFactor), Vector3)
    End Function
    ''' <summary>
    ''' Euclidean length; for (3, 4, 0) it is 5.
    ''' </summary>
    Public Function Length() As Single
        Return New Microsoft.DirectX.Vector3(X1, Y1, Z1).Length()
    End Function
    Public Shared Function Length(ByVal source As Vector3) As Single
        Return CType(source, Microsoft.DirectX.Vector3).Length()
    End Function
    ''' <summary>
    ''' Squared length, which skips the square root; for (3, 4, 0) it is 25. This is enough for
    ''' comparing distances.
    ''' </summary>
    Public Function LengthSq() As Single
        Return CType(Me, Microsoft.DirectX.Vector3).LengthSq()
    End Function
    Public Shared Function LengthSq(ByVal source As Vector3) As Single
        Return CType(source, Microsoft.DirectX.Vector3).LengthSq
    End Function
    ''' <summary>
    ''' Linear blend left + (right - left) * interpolater, so 0 gives left and 1 gives right.
    ''' </summary>
    Public Shared Function Lerp(ByVal left As Vector3, ByVal right As Vector3, ByVal interpolater As Single) As Vector3
        Return CType(Microsoft.DirectX.Vector3.Lerp(left, right, interpolater), Vector3)
    End Function
    ''' <summary>
    ''' Eases the blend with a cosine curve, Scale = (1 - cos(t*pi)) / 2. For t = 0 this gives 0 and
    ''' returns Right; for t = 0.5 it gives 0.5, the midpoint; for t = 1 it gives 1 and returns
    ''' Left. Note that the first parameter is the start point.
    ''' </summary>
    Public Shared Function LerpCosine(ByVal Right As Vector3, ByVal Left As Vector3, ByVal Interpolater As Single) As Vector3

        Dim Scale, Angle As Single

        Angle = Interpolater * CSng(Math.PI)
        Scale = (1.0F - CSng(Math.Cos(Angle))) * 0.5F

        Return Right * (1.0F - Scale) + (Left * Scale)

    End Function
    ''' <summary>
    ''' Keeps the larger value in each component. For example, (1, 5, 2) maximized with (3, 0, 2)
    ''' becomes (3, 5, 2).
    ''' </summary>
    Public Sub Maximize(ByVal source As Vector3)
        Dim VectorValue As New Microsoft.DirectX.Vector3(X1, Y1, Z1)
        VectorValue.Maximize(source)
        X1 = VectorValue.X
        Y1 = VectorValue.Y
        Z1 = VectorValue.Z
    End Sub
    ''' <summary>
    ''' Component-wise, unlike Max, which returns one whole input vector chosen by its distance.
    ''' </summary>
    Public Shared Function Maximize(ByVal left As Vector3, ByVal right As Vector3) As Vector3
        Return CType(Microsoft.DirectX.Vector3.Maximize(left, right), Vector3)
    End Function
    ''' <summary>
    ''' Keeps the smaller value in each component, in place.
    ''' </summary>
    Public Sub Minimize(ByVal source As Vector3)
        Dim VectorValue As New Microsoft.DirectX.Vector3(X1, Y1, Z1)
        VectorValue.Minimize(source)
        X1 = VectorValue.X
        Y1 = VectorValue.Y
        Z1 = VectorValue.Z
    End Sub
    Public Shared Function Minimize(ByVal left As Vector3, ByVal right As Vector3) As Vector3
        Return CType(Microsoft.DirectX.Vector3.Minimize(left, right), Vector3)
    End Function
    ''' <summary>
    ''' Scales this vector in place to length 1, for example (3, 4, 0) becomes (0.6, 0.8, 0).
    ''' </summary>
    Public Sub Normalize()
        Dim VectorValue As New Microsoft.DirectX.Vector3(X1, Y1, Z1)
        VectorValue.Normalize()
        X1 = VectorValue.X
        Y1 = VectorValue.Y
        Z1 = VectorValue.Z
    End Sub
    ''' <summary>
    ''' Returns a unit-length copy and leaves source unchanged.
    ''' </summary>
    Public Shared Function Normalize(ByVal source As Vector3) As Vector3
        Dim VectorValue As Microsoft.DirectX.Vector3 = CType(source, Microsoft.DirectX.Vector3)
        VectorValue = Microsoft.DirectX.Vector3.Normalize(VectorValue)
        Return CType(VectorValue, Vector3)
    End Function
    ''' <summary>
    ''' Maps this vector from object space to screen space in place, using the given viewport and
    ''' the world, view and projection matrices.
    ''' </summary>
    Public Sub Project(ByVal viewport As Object, ByVal projection As Matrix, ByVal view As Matrix, ByVal world As Matrix)
        Dim VectorValue As New Microsoft.DirectX.Vector3(X1, Y1, Z1)
        VectorValue.Project(viewport, projection, view, world)
        X1 = VectorValue.X
        Y1 = VectorValue.Y
        Z1 = VectorValue.Z
    End Sub
    Public Shared Function Project(ByVal v As Vector3, ByVal viewport As Microsoft.DirectX.Direct3D.Viewport, ByVal projection As Matrix, ByVal view As Matrix, ByVal world As Matrix) As Vector3
        Return CType(Microsoft.DirectX.Vector3.Project(v, viewport, projection, view, world), Vector3)
    End Function
    ''' <summary>
    ''' Reads the viewport from Core.Direct3DDevice and the projection and view from Core, so Core
    ''' must not be Nothing.
    ''' </summary>
    Public Shared Function Project(ByVal v As Vector3, ByVal Core As Core, ByVal world As Matrix) As Vector3
        Return CType(Microsoft.DirectX.Vector3.Project(v, Core.Direct3DDevice.Viewport, Core.Projection, Core.View, world), Vector3)
    End Function
    ''' <summary>
    ''' Multiplies each component by scalingFactor in place.
    ''' </summary>
    Public Sub Scale(ByVal scalingFactor As Single)
        Dim VectorValue As New Microsoft.DirectX.Vector3(X1, Y1, Z1)
        VectorValue.Scale(scalingFactor)
        X1 = VectorValue.X
        Y1 = VectorValue.Y
        Z1 = VectorValue.Z
    End Sub
    Public Shared Function Scale(ByVal source As Vector3, ByVal scalingFactor As Single) As Vector3
        Return CType(Microsoft.DirectX.Vector3.Scale(source, scalingFactor), Vector3)
    End Function
    Public Overrides Function ToString() As String
        ToString = "X " + X.ToString + " Y " + Y.ToString + " Z " + Z.ToString
    End Function
    ''' <summary>
    ''' Transforms this vector as a point: translation applies, and DirectX divides the result by
    ''' the transformed W.
    ''' </summary>
    Public Sub TransformCoordinate(ByVal sourceMatrix As Matrix)
        Dim SourceVector As New Microsoft.DirectX.Vector3(X1, Y1, Z1)
        Dim SourceMatrixValue As Microsoft.DirectX.Matrix = CType(sourceMatrix, Microsoft.DirectX.Matrix)
        SourceVector = Microsoft.DirectX.Vector3.TransformCoordinate(SourceVector, SourceMatrixValue)
        X1 = SourceVector.X
        Y1 = SourceVector.Y
        Z1 = SourceVector.Z
    End Sub
    ''' <summary>
    ''' Returns the full homogeneous Vector4 with no division by W, unlike TransformCoordinate.
    ''' </summary>
    Public Shared Function Transform(ByVal Source As Vector3, ByVal TransformMatrix As Matrix) As Vector4
        Return CType(Microsoft.DirectX.Vector3.Transform(Source, TransformMatrix), Vector4)
    End Function
    Public Shared Function TransformCoordinate(ByVal source As Vector3, ByVal sourceMatrix As Matrix) As Vector3
        Return CType(Microsoft.DirectX.Vector3.TransformCoordinate(source, sourceMatrix), Vector3)
    End Function
    ''' <summary>
    ''' Transforms this vector as a direction: only the upper 3x3 part of the matrix applies, so
    ''' translation is ignored.
    ''' </summary>
    Public Sub TransformNormal(ByVal sourceMatrix As Matrix)
        Dim VectorValue As New Microsoft.DirectX.Vector3(X1, Y1, Z1)
        VectorValue.TransformNormal(sourceMatrix)
        X1 = VectorValue.X
        Y1 = VectorValue.Y
        Z1 = VectorValue.Z
    End Sub
    ''' <summary>
    ''' Works on a DirectX copy, so SourceVector itself is left unchanged.
    ''' </summary>
    Public Shared Function TransformNormal(ByVal SourceVector As Vector3, ByVal sourceMatrix As Matrix) As Vector3
        Dim VectorValue As New Microsoft.DirectX.Vector3(SourceVector.X1, SourceVector.Y1, SourceVector.Z1)
        VectorValue.TransformNormal(sourceMatrix)
        Return CType(VectorValue, Vector3)
    End Function
    ''' <summary>
    ''' Returns whichever whole input has the smaller value from MathAide.Distance measured against
    ''' a zero vector; it does not take a component-wise minimum. When the two values are equal,
    ''' minDist = D1 holds and Left is returned. IIf yields an Object that is converted back to
    ''' Vector3 on return.
    ''' </summary>
    Public Shared Function Min(ByVal Left As Nimbus.Vector3, ByVal Right As Nimbus.Vector3) As Nimbus.Vector3
        Dim D1 As Single = Nimbus.MathAide.Distance(New Nimbus.Vector3, Left)
        Dim D2 As Single = Nimbus.MathAide.Distance(New Nimbus.Vector3, Right)
        Dim minDist = Math.Min(D1, D2)
        Return IIf(minDist = D1, Left, Right)
    End Function
    ''' <summary>
    ''' Mirror of Min: the input with the larger distance value is returned, and ties also return
    ''' Left.
    ''' </summary>
    Public Shared Function Max(ByVal Left As Nimbus.Vector3, ByVal Right As Nimbus.Vector3) As Nimbus.Vector3
        Dim D1 As Single = Nimbus.MathAide.Distance(New Nimbus.Vector3, Left)
        Dim D2 As Single = Nimbus.MathAide.Distance(New Nimbus.Vector3, Right)
        Dim maxDist = Math.Max(D1, D2)
        Return IIf(maxDist = D1, Left, Right)
    End Function
End Structure
