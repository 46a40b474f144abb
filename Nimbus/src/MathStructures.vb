Imports System.ComponentModel

''' <summary>
''' Holds a lower and an upper bound. Neither setter compares them, so Min can be set above Max and
''' callers have to keep the order themselves. The Category attribute groups both properties under
''' Range in a PropertyGrid.
''' </summary>
Public Structure Range
    Private Min1 As Single
    Private Max1 As Single

    <Category("Range")> Public Property Min() As Single
        Get
            Return Min1
        End Get
        Set(ByVal value As Single)
            Min1 = value
        End Set
    End Property

    <Category("Range")> Public Property Max() As Single
        Get
            Return Max1
        End Get
        Set(ByVal value As Single)
            Max1 = value
        End Set
    End Property
End Structure


''' <summary>
''' The public fields X and Y are the storage, and Tu and Tv are aliases for those same fields.
''' Every operator builds a new value instead of changing an operand.
''' </summary>
Public Structure Vector2


    Public X As Single
    Public Y As Single

    Public Sub New(ByVal valueX As Single, ByVal valueY As Single)

        'X and Y values are assigned to the Now structure.
        X = valueX
        Y = valueY

    End Sub

    ''' <summary>
    ''' Represends the X variable for quick access.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Tu() As Single
        Get
            Return X
        End Get

        Set(ByVal value As Single)
            X = value
        End Set
    End Property


    ''' <summary>
    ''' Represends the Y variable for quick access.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Tv() As Single
        Get
            Return Y
        End Get

        Set(ByVal value As Single)
            Y = value
        End Set
    End Property


    ''' <summary>
    ''' Transforms a Coordinate Point by a given Matrix
    ''' </summary>
    ''' <param name="Vec"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function TransformCoordinate(ByVal Vec As Vector2, ByVal Matrix As Matrix) As Vector2

        ' Runs through the DirectX version, which treats the point as (x, y, 0, 1) and divides the
        ' result by its w, so a projective matrix gives a perspective-divided point. The result
        ' comes back through the narrowing CType below.
        Return CType(Microsoft.DirectX.Vector2.TransformCoordinate(Vec, Matrix), Vector2)

    End Function

    ''' <summary>
    ''' Inverts the current Vector2 X and Y values.
    ''' </summary>
    ''' <param name="vec"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator -(ByVal vec As Vector2) As Vector2
        Dim result As New Vector2(-vec.X, -vec.Y)
        Return result
    End Operator

    ''' <summary>
    ''' Gets the inverse direction of a vector2
    ''' </summary>
    ''' <param name="vec"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Negate(ByVal vec As Vector2) As Vector2
        Dim result As New Vector2(-vec.X, -vec.Y)
        Return result
    End Function

    ''' <summary>
    ''' Returns a Vector2 structure that represends the
    ''' difference between two vectors (left vector - right vector)
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator -(ByVal left As Vector2, ByVal right As Vector2) As Vector2
        Dim result As New Vector2(left.X - right.X, left.Y - right.Y)
        Return result
    End Operator

    ''' <summary>
    ''' Retrieves the difference between two vectors (left vector - right vector)
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Subtract(ByVal left As Vector2, ByVal right As Vector2) As Vector2
        Dim result As New Vector2(left.X - right.X, left.Y - right.Y)
        Return result
    End Function


    ''' <summary>
    ''' Compares left and right to see if any value
    ''' differs.
    ''' (Example: If the X values are not the same, then
    ''' the Vectors are not equal.)
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator <>(ByVal left As Vector2, ByVal right As Vector2) As Boolean

        ' The comparison is exact, with no tolerance. A NaN component never equals itself, so a
        ' vector containing NaN is unequal even to itself.
        If Not left.X = right.X Then Return True
        If Not left.Y = right.Y Then Return True

        Return False

    End Operator

    ''' <summary>
    ''' Defines the behavior of the global Multiplication (*) operator
    ''' with relation to a Vector2
    ''' Multiplication is applied to both X and Y components.
    ''' Essentially, the multiplication operator shall scale all sides
    ''' of the component by the right value given.
    ''' </summary>
    ''' <param name="right"></param>
    ''' <param name="left"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' X = left.X * right, 
    ''' Y = left.Y * right
    ''' </remarks>
    Public Shared Operator *(ByVal right As Single, ByVal left As Vector2) As Vector2
        ' This is the scalar-first form and gives the same result as the vector-first operator,
        ' for example 2 * (3, 4) = (6, 8).
        Dim result As New Vector2(left.X * right, left.Y * right)
        Return result
    End Operator

    ''' <summary>
    ''' Returns a multiplied value of the specified vector2
    ''' </summary>
    ''' <param name="right"></param>
    ''' <param name="left"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Multiply(ByVal right As Single, ByVal left As Vector2) As Vector2
        Dim result As New Vector2(left.X * right, left.Y * right)
        Return result
    End Function

    ''' <summary>
    ''' Defines the behavior of the global Multiplication (*) operator
    ''' with relation to a Vector2
    ''' Multiplication is applied to both X and Y components.
    ''' Essentially, the multiplication operator shall scale all sides
    ''' of the component by the right value given.
    ''' </summary>
    ''' <param name="right"></param>
    ''' <param name="left"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' X = left.X * right, 
    ''' Y = left.Y * right</remarks>
    Public Shared Operator *(ByVal left As Vector2, ByVal right As Single) As Vector2
        Dim result As New Vector2(left.X * right, left.Y * right)
        Return result
    End Operator


    ''' <summary>
    ''' Multiplies a Vector2 by a single value
    ''' </summary>
    ''' <param name="right"></param>
    ''' <returns>The resulting Vector2 after performing operation</returns>
    ''' <remarks></remarks>
    Public Shared Function Multiply(ByVal left As Vector2, ByVal right As Single) As Vector2
        Dim result As New Vector2(left.X * right, left.Y * right)
        Return result
    End Function

    ''' <summary>
    ''' Multiples a left Vector2 by a Right Vector2
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns>result X = left.X * Right.X,
    ''' result Y = left.Y * Right.Y
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Operator *(ByVal left As Vector2, ByVal right As Vector2) As Vector2
        ' This is a component-wise product, not a dot product: (2, 3) * (4, 5) = (8, 15). Dot
        ' returns the scalar instead.
        Dim result As New Vector2(left.X * right.X, left.Y * right.Y)
        Return result
    End Operator


    ''' <summary>
    ''' Multiples a left Vector2 by a Right Vector2
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns>result X = left.X * Right.X,
    ''' result Y = left.Y * Right.Y
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function Multiply(ByVal left As Vector2, ByVal right As Vector2) As Vector2
        Dim result As New Vector2(left.X * right.X, left.Y * right.Y)
        Return result
    End Function

    ''' <summary>
    ''' Divides a Vector2 by a regulating integer right 
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator /(ByVal left As Vector2, ByVal right As Integer) As Vector2

        ' VB's / always divides in floating point, so the integer divisor does not truncate: (5,
        ' 3) / 2 = (2.5, 1.5). A divisor of 0 yields infinities or NaN rather than an exception.
        Dim result As New Vector2(left.X / right, left.Y / right)
        Return result
    End Operator


    ''' <summary>
    ''' Performs a left divided by right Vector2 dimension operation and returns the resulting Vector2.
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator /(ByVal left As Vector2, ByVal right As Vector2) As Vector2
        ' Each component is divided by its partner. A zero component in right gives infinity or
        ' NaN for that component only.
        Dim result As New Vector2(left.X / right.X, left.Y / right.Y)
        Return result
    End Operator

    ''' <summary>
    ''' The global plus (+) operator returns an added Vector
    ''' to a left Vector2 from the Vector2 right
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns>returns a new Vector2 structure resulting from the operation: 
    ''' Vector.X = left.X + right.X,
    ''' Vector.Y = left.Y + right.Y.
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Operator +(ByVal left As Vector2, ByVal right As Vector2) As Vector2
        Dim result As New Vector2(left.X + right.X, left.Y + right.Y)
        Return result
    End Operator

    ''' <summary>
    ''' Adds a Left single value to each of the vectors components
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator +(ByVal left As Single, ByVal right As Vector2) As Vector2
        Dim result As New Vector2(left + right.X, left + right.Y)
        Return result
    End Operator


    ''' <summary>
    ''' Adds a single value to each of the vectors components
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator +(ByVal right As Vector2, ByVal left As Single) As Vector2
        Dim result As New Vector2(right.X + left, right.Y + left)
        Return result
    End Operator

    ''' <summary>
    ''' Subtracts each of the vectors components from a Left single value
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator -(ByVal left As Single, ByVal right As Vector2) As Vector2
        ' The scalar minus each component, not the reverse: 10 - (3, 4) = (7, 6), while (3, 4) -
        ' 10 = (-7, -6).
        Dim result As New Vector2(left - right.X, left - right.Y)
        Return result
    End Operator


    ''' <summary>
    ''' Subtracts a single value from each of the vector2's components
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns>Returns a Vector2 structure resulting from the operation:
    ''' Vector.X = right.X - left,
    ''' Vector.Y = right.Y - left,
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Operator -(ByVal right As Vector2, ByVal left As Single) As Vector2
        Dim result As New Vector2(right.X - left, right.Y - left)
        Return result
    End Operator

    ''' <summary>
    ''' Operates a divisor function relaitve to a single
    ''' value to a Vector2's components
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns>2 Float dimensions that represend
    ''' left / right.X,
    ''' left / right.Y,
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Operator /(ByVal left As Single, ByVal right As Vector2) As Vector2
        ' The scalar divided by each component: 1 / (2, 4) = (0.5, 0.25), which gives the
        ' reciprocal when left is 1.
        Dim result As New Vector2(left / right.X, left / right.Y)
        Return result
    End Operator

    ''' <summary>
    ''' Operates a divisor function relative to all components
    ''' of a Vector2 structure
    ''' </summary>
    ''' <param name="right"></param>
    ''' <param name="left"></param>
    ''' <returns>Returns a Vector2 structure that represends the operation
    ''' Vector.X = right.X / left,
    ''' Vector.Y = right.Y / left,
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Operator /(ByVal right As Vector2, ByVal left As Single) As Vector2
        Dim result As New Vector2(right.X / left, right.Y / left)
        Return result
    End Operator

    ''' <summary>
    ''' Add operation that returns an added vector value.
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Add(ByVal left As Vector2, ByVal right As Vector2) As Vector2
        Dim result As New Vector2(left.X + right.X, left.Y + right.Y)
        Return result
    End Function


    ''' <summary>
    ''' The global equals operator compares whether the left and right operands are equal
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns>True if the left and right operands are equal, false if not</returns>
    ''' <remarks></remarks>
    Public Shared Operator =(ByVal left As Vector2, ByVal right As Vector2) As Boolean
        If Not left.X = right.X Then Return False
        If Not left.Y = right.Y Then Return False

        Return True
    End Operator

    ''' <summary>
    ''' Casting
    ''' </summary>
    ''' <param name="Source"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Widening Operator CType(ByVal Source As Vector2) As Microsoft.DirectX.Vector2

        ' Declared Narrowing although no precision is lost, so code under Option Strict needs an
        ' explicit CType in both directions.
        Return New Microsoft.DirectX.Vector2(Source.X, Source.Y)
    End Operator


    ''' <summary>
    ''' Defines value casting (conversion) of a DirectX Vector2 structure to a Vector2 structure.
    ''' </summary>
    ''' <param name="Source"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Widening Operator CType(ByVal Source As Microsoft.DirectX.Vector2) As Vector2
        Return New Vector2(Source.X, Source.Y)
    End Operator

    ''' <summary>
    ''' Defines the operational behavior of converting a defined array of floats to a Vector2
    ''' </summary>
    ''' <param name="Source"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Narrowing Operator CType(ByVal Source() As Single) As Vector2
        ' axis is the highest index read. Any array longer than one element supplies X from index
        ' 0 and Y from index 1, and further elements are ignored, so {1, 2, 3} becomes (1, 2).
        Const axis As Integer = 1

        ' A null array gives Empty. A zero-length array falls through to Nothing, which for this
        ' structure is also (0, 0), and a single element leaves Y at 0.
        If Source Is Nothing Then Return Empty
        If Source.Length > axis Then
            Return New Vector2(Source(0), Source(1))
        ElseIf Source.Length = 1 Then
            Return New Vector2(Source(0), 0)
        End If

        Return Nothing

    End Operator

    ''' <summary>
    ''' Defines the value conversion of an integer array to a Vector2
    ''' </summary>
    ''' <param name="Source"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Narrowing Operator CType(ByVal Source() As Integer) As Vector2
        ' Each Integer is converted to Single, which holds integers exactly only up to 16,777,216,
        ' so 16,777,217 becomes 16,777,216. Length handling matches the Single overload.
        Const axis As Integer = 1

        If Source Is Nothing Then Return Empty
        If Source.Length > axis Then
            Return New Vector2(Source(0), Source(1))
        ElseIf Source.Length = 1 Then
            Return New Vector2(Source(0), 0)
        End If

        Return Nothing

    End Operator


    ''' <summary>
    ''' Returns an empty Vector2 structure.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Empty() As Vector2
        Get
            ' This is a fresh default structure, so X and Y are both 0. Nothing, a zero-length
            ' array and Empty all give this same value.
            Return New Vector2
        End Get
    End Property


    ''' <summary>
    ''' Performs a barycentric coordinate transformation
    ''' </summary>
    ''' <param name="v1"></param>
    ''' <param name="v2"></param>
    ''' <param name="v3"></param>
    ''' <param name="f"></param>
    ''' <param name="g"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function BaryCentric(ByVal v1 As Vector2, ByVal v2 As Vector2, ByVal v3 As Vector2, ByVal f As Single, ByVal g As Single) As Vector2
        ' Returns v1 + f * (v2 - v1) + g * (v3 - v1): f = 0 and g = 0 give v1, f = 1 gives v2, and
        ' g = 1 gives v3.
        Return CType(Microsoft.DirectX.Vector2.BaryCentric(v1, v2, v3, f, g), Vector2)
    End Function


    ''' <summary>
    ''' Performs a Catmull-Rom interpolation using the specified positions.
    ''' </summary>
    ''' <param name="position1">
    ''' Parameter Specifying the first position
    ''' </param>
    ''' <param name="position2">
    ''' Parameter Specifying the second position
    ''' </param>
    ''' <param name="position3">
    ''' Parameter Specifying the third position
    ''' </param>
    ''' <param name="position4">
    ''' Parameter Specifying the fourth position
    ''' </param>
    ''' <param name="weightingFactor">
    ''' Parameter Specifying the linear interpolation from Position2 to Position3</param>
    ''' <returns>Value defining the CatmullRom interpollation between 2 values</returns>
    ''' <remarks></remarks>

    Public Shared Function CatmullRom(ByVal position1 As Vector2, _
      ByVal position2 As Vector2, _
      ByVal position3 As Vector2, _
      ByVal position4 As Vector2, _
      ByVal weightingFactor As Single) _
      As Vector2
        ' A weighting factor of 0 returns position2 and 1 returns position3. Position1 and
        ' position4 only shape the curve between them.
        Return CType(Microsoft.DirectX.Vector2.CatmullRom(position1, _
          position2, position3, position4, weightingFactor), Vector2)
    End Function


    ''' <summary>
    ''' Determines the z-component of the cross product of two Vector2 structures.
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns>the z-component of the cross product</returns>
    ''' <remarks></remarks>
    Public Shared Function ZComponent(ByVal left As Vector2, ByVal right As Vector2) As Single
        ' Ccw returns left.X * right.Y - left.Y * right.X. (1, 0) with (0, 1) gives 1, swapping
        ' them gives -1, and parallel vectors give 0, so the sign tells which way right turns from
        ' left.
        Return Microsoft.DirectX.Vector2.Ccw(left, right)
    End Function


    ''' <summary>
    ''' Returns the Dot product of two Vector2 structures.
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Dot(ByVal left As Vector2, ByVal right As Vector2) As Single
        ' (1, 2) and (3, 4) give 1 * 3 + 2 * 4 = 11. The result is 0 when the vectors are
        ' perpendicular.
        Return Microsoft.DirectX.Vector2.Dot(left, right)
    End Function


    ''' <summary>
    ''' Compares equality between a global compare object(s) and a vector2 structure.
    ''' </summary>
    ''' <param name="compare"></param>
    ''' <returns>True if Vector2 equality is established, false if not</returns>
    ''' <remarks></remarks>
    Public Overloads Overrides Function Equals(ByVal compare As Object) As Boolean
        ' Only a boxed Vector2 of this type can match. A DirectX Vector2 with the same values, or
        ' Nothing, returns False, and matching uses the exact = operator.
        If TypeOf compare Is Vector2 Then

            Dim Vec As Vector2 = DirectCast(compare, Vector2)
            If Vec = Me Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Performs a smooth interpolation to a 'Hermite spline'
    ''' </summary>
    ''' <param name="position"> 
    ''' Parameter Specifying the XY source coordinate
    ''' </param>
    ''' <param name="tangent">Parameter Specifying the XY coordinates for the source tangent</param>
    ''' <param name="position2">Parameter Specifying the XY coodinates for the end point</param>
    ''' <param name="tangent2">Parameter Specifying the XY coordinates for the end's tangent</param>
    ''' <param name="weightingFactor">Parameter Specifying the Blend factor that takes effect between the two points.</param>
    ''' <returns>A Vector2 structure interpolated between
    ''' the two defined points</returns>
    ''' <remarks></remarks>
    Public Shared Function Hermite(ByVal position As Vector2, _
      ByVal tangent As Vector2, _
      ByVal position2 As Vector2, _
      ByVal tangent2 As Vector2, _
      ByVal weightingFactor As Single) As Vector2

        ' A weighting factor of 0 returns position and 1 returns position2. The tangents steer the
        ' path in between.
        Return CType(Microsoft.DirectX.Vector2.Hermite(position, _
          tangent, position2, tangent2, weightingFactor), Vector2)
    End Function


    ''' <summary>
    ''' Returns the length of a source Vector2
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Length() As Single
        ' For example, (3, 4) has length 5.
        Return New Microsoft.DirectX.Vector2(Me.X, Me.Y).Length()
    End Function

    ''' <summary>
    ''' Returns the length of a source Vector2
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Length(ByVal source As Vector2) As Single
        Return New Microsoft.DirectX.Vector2(source.X, source.Y).Length()
    End Function

    ''' <summary>
    ''' Obtains the length of this structure's X and Y
    ''' components squared.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LengthSq() As Single
        ' (3, 4) gives 25. Comparing squared lengths avoids the square root when only the order of
        ' lengths matters.
        Return New Microsoft.DirectX.Vector2(Me.X, Me.Y).LengthSq()
    End Function

    ''' <summary>
    '''  Obtains the length of this structure's X and Y
    ''' components squared.
    ''' </summary>
    ''' <param name="source"></param>
    ''' <returns>the squared Length value of the source Vector2</returns>
    ''' <remarks></remarks>
    Public Shared Function LengthSq(ByVal source As Vector2) As Single
        Return New Microsoft.DirectX.Vector2(source.X, source.Y).LengthSq()
    End Function

    ''' <summary>
    ''' Performs a Vector2 linear interpolation
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <param name="interpolater"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Lerp(ByVal left As Vector2, ByVal right As Vector2, ByVal interpolater As Single) As Vector2
        ' Returns left + (right - left) * interpolater: 0 gives left, 1 gives right, 0.5 gives the
        ' midpoint, and values outside 0 to 1 extrapolate.
        Return CType(Microsoft.DirectX.Vector2.Lerp(left, right, interpolater), Vector2)
    End Function


    ''' <summary>
    ''' Normalizes a Calling Vector2.
    ''' (Causes the structure to have a length of 1.)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Normalize()
        ' Changes this instance in place, so (3, 4) becomes (0.6, 0.8). Called on a copy, such as
        ' a Vector2 returned by a property, only that temporary copy is normalized.
        Dim vec As New Microsoft.DirectX.Vector2(Me.X, Me.Y)
        vec.Normalize()
        Me.X = vec.X
        Me.Y = vec.Y
    End Sub


    ''' <summary>
    ''' Returns a normalized Vector2 structure from the source Vector2 structure.
    ''' </summary>
    ''' <param name="source"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Normalize(ByVal source As Vector2) As Vector2
        ' Returns a new normalized value and leaves source unchanged.
        Return CType(Microsoft.DirectX.Vector2.Normalize(source), Vector2)
    End Function


    Public Overrides Function ToString() As String
        ToString = "X: " + X.ToString + " Y: " + Y.ToString
    End Function
End Structure

''' <summary>
''' A double-precision three-component vector with public fields. Conversion to and from DirectX
''' Vector3 is declared Widening, so it happens implicitly.
''' </summary>
Public Structure Vector3Dbl
    Public X As Double
    Public Y As Double
    Public Z As Double

    Public Sub New(ByVal _X As Double, ByVal _Y As Double, ByVal _Z As Double)
        X = _X
        Y = _Y
        Z = _Z
    End Sub


    ''' <summary>
    ''' Returns the DotProduct value of two Vector3Dbl structres
    ''' </summary>
    ''' <param name="Left"></param>
    ''' <param name="Right"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Dot(ByVal Left As Vector3Dbl, ByVal Right As Vector3Dbl) As Double
        ' (1, 2, 3) and (4, 5, 6) give 4 + 10 + 18 = 32.
        Return (Left.X * Right.X) + (Left.Y * Right.Y) + (Left.Z * Right.Z)
    End Function

    ''' <summary>
    ''' Returns the CrossProduct of two Vector3Dbl Structures.
    ''' </summary>
    ''' <param name="Left"></param>
    ''' <param name="Right"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Cross(ByVal Left As Vector3Dbl, ByVal Right As Vector3Dbl) As Vector3Dbl

        ' (1, 0, 0) x (0, 1, 0) = (0, 0, 1). Swapping the operands negates the result.
        Dim Vector As New Vector3Dbl(Left.Y * Right.Z - Left.Z * Right.Y, _
                                   Left.Z * Right.X - Left.X * Right.Z, _
                                   Left.X * Right.Y - Left.Y * Right.X)
        Return Vector
    End Function

    ''' <summary>
    ''' Obtains a linear interpolation of two Vector3Dbl Vectors components 
    ''' </summary>
    ''' <param name="Left"></param>
    ''' <param name="Right"></param>
    ''' <param name="Interpolater"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Lerp(ByVal Left As Vector3Dbl, ByVal Right As Vector3Dbl, _
                                    ByVal Interpolater As Double) As Vector3Dbl

        Dim Vec As New Vector3Dbl(Left.X + Interpolater * (Right.X - Left.X), _
                                    Left.Y + Interpolater * (Right.Y - Left.Y), _
                                    Left.Z + Interpolater * (Right.Z - Left.Z))
        Return Vec
    End Function

    ''' <summary>
    ''' Obtains the minimal value of each element component of two
    ''' vectors.
    ''' </summary>
    ''' <param name="Left"></param>
    ''' <param name="Right"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Min(ByVal Left As Vector3Dbl, ByVal _
Right As Vector3Dbl) As Vector3Dbl


        ' Works per component, so (1, 5, 3) and (4, 2, 6) give (1, 2, 3). Math.Min returns NaN for
        ' a component where either input is NaN.
        Dim Vec As New Vector3Dbl(Math.Min(Left.X, Right.X), _
                            Math.Min(Left.Y, Right.Y), Math.Min(Left.Z, Right.Z))

        Return Vec
    End Function


    ''' <summary>
    ''' Obtains the maximum value of each element component of two
    ''' vectors.
    ''' </summary>
    ''' <param name="Left"></param>
    ''' <param name="Right"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Max(ByVal Left As Vector3Dbl, ByVal _
Right As Vector3Dbl) As Vector3Dbl

        ' Works per component, so (1, 5, 3) and (4, 2, 6) give (4, 5, 6).
        Dim Vec As New Vector3Dbl(Math.Max(Left.X, Right.X), _
                            Math.Max(Left.Y, Right.Y), _
                            Math.Max(Left.Z, Right.Z))
        Return Vec

    End Function


    ''' <summary>
    ''' The global negative (-) operator inverts the orientation
    ''' of the current Vector3Dbl's directional coordinates(up becomes
    ''' down,and left becomes right.)
    ''' </summary>
    ''' <param name="vec"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator -(ByVal Vec As Vector3Dbl) As Vector3Dbl
        Dim Vect As New Vector3Dbl(-Vec.X, -Vec.Y, -Vec.Z)
        Return Vect
    End Operator


    ''' <summary>
    ''' Returns the inverse direction of a vector3Dbl
    ''' </summary>
    ''' <param name="vec"></param>
    ''' <returns>Returns the negative values of the passed vector3Dbl's xyz components</returns>
    ''' <remarks></remarks>
    Public Shared Function Negate(ByVal vec As Vector3Dbl) As Vector3Dbl
        Dim vect As New Vector3Dbl(-vec.X, -vec.Y, -vec.Z)
        Return vect
    End Function

    ''' <summary>
    ''' Subtracts the right components from the respective left components (XXYYZZ).
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns>The result of subtracting the right values from the left values</returns>
    ''' <remarks></remarks>
    Public Shared Operator -(ByVal left As Vector3Dbl, ByVal right As Vector3Dbl) As Vector3Dbl

        Dim result As New Vector3Dbl(left.X - right.X, left.Y - right.Y, left.Z - right.Z)
        Return result
    End Operator

    ''' <summary>
    ''' Operates a subtract function between two values.
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns>Result of two values to subtract</returns>
    ''' <remarks></remarks>
    Public Shared Function Subtract(ByVal left As Vector3Dbl, ByVal right As Vector3Dbl) As Vector3Dbl
        ' Returns a new vector and leaves both operands unchanged, unlike the instance Subtract
        ' below.
        Return left - right
    End Function


    ''' <summary>
    ''' Subtracts the specified vector from this vector.
    ''' </summary>
    ''' <param name="Vector"></param>
    ''' <remarks></remarks>
    Public Sub Subtract(ByVal Vector As Vector3Dbl)
        ' Changes this instance in place. On a copy returned by a property, the change is lost.
        X -= Vector.X
        Y -= Vector.Y
        Z -= Vector.Z
    End Sub

    ''' <summary>
    ''' Subtracts the right value from each of the left components (XXYYZZ).
    ''' </summary>
    ''' <param name="right"></param>
    ''' <param name="left"></param>
    ''' <returns>The result of subtracting the right value from the left values</returns>
    ''' <remarks></remarks>
    Public Shared Operator -(ByVal left As Vector3Dbl, ByVal right As Double) As Vector3Dbl

        ' The scalar is subtracted from every component: (5, 6, 7) - 1 = (4, 5, 6).
        Dim result As New Vector3Dbl(left.X - right, left.Y - right, left.Z - right)
        Return result
    End Operator

    ''' <summary>
    ''' Defines the conversion cast to a DirectX Vector3
    ''' </summary>
    ''' <param name="vec"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Widening Operator CType(ByVal vec As Vector3Dbl) As Microsoft.DirectX.Vector3
        ' This conversion is declared Widening, so it is applied silently, but each Double is
        ' rounded to Single. About seven significant digits survive, and magnitudes beyond Single
        ' range become infinity.
        Dim Vec1 As New Microsoft.DirectX.Vector3(CSng(vec.X), CSng(vec.Y), CSng(vec.Z))
        Return Vec1
    End Operator

    ''' <summary>
    ''' Defines the conversion cast of a DirectX Vector3 to a Vector3Dbl structure
    ''' </summary>
    ''' <param name="vec"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Widening Operator CType(ByVal vec As Microsoft.DirectX.Vector3) As Vector3Dbl
        ' Single to Double is exact, so this direction loses nothing.
        Dim Vec1 As New Vector3Dbl(vec.X, vec.Y, vec.Z)
        Return Vec1
    End Operator

    ''' <summary>
    ''' Defines the conversion cast of a Vector3 to a Vector3Dbl structure
    ''' </summary>
    ''' <param name="vec"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Widening Operator CType(ByVal vec As Vector3) As Vector3Dbl
        Dim Vec1 As New Vector3Dbl(vec.X, vec.Y, vec.Z)
        Return Vec1
    End Operator


    ''' <summary>
    ''' The global non-equals operator compares whether the left and right operands are not equal
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns>True if the left and right operands are not equal, false if they are equal</returns>
    ''' <remarks></remarks>
    Public Shared Operator <>(ByVal left As Vector3Dbl, ByVal right As Vector3Dbl) As Boolean

        ' The comparison is exact, with no tolerance, and a NaN component makes a vector unequal
        ' even to itself. The = operator is defined as the negation of this one, so the two always
        ' agree.
        If Not left.X = right.X Then Return True
        If Not left.Y = right.Y Then Return True
        If Not left.Z = right.Z Then Return True

        Return False

    End Operator

    ''' <summary>
    ''' Returns a multiplied value of the specified vector3Dbl
    ''' </summary>
    ''' <param name="right"></param>
    ''' <param name="left"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator *(ByVal right As Double, ByVal left As Vector3Dbl) As Vector3Dbl
        Dim result As New Vector3Dbl(left.X * right, left.Y * right, left.Z * right)
        Return result
    End Operator

    ''' <summary>
    ''' Defines the global multiplication of a Left Vector3Dbl structure with a right double value.
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns>Returns a new multiplied Vector3Dbl structure</returns>
    ''' <remarks></remarks>
    Public Shared Operator *(ByVal left As Vector3Dbl, ByVal right As Double) As Vector3Dbl
        Dim result As New Vector3Dbl(left.X * right, left.Y * right, left.Z * right)
        Return result
    End Operator


    ''' <summary>
    ''' Returns a multiplied value of both Vector3Dbl structures
    ''' </summary>
    ''' <param name="right"></param>
    ''' <param name="left"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator *(ByVal left As Vector3Dbl, ByVal right As Vector3Dbl) As Vector3Dbl
        ' This is a component-wise product: (1, 2, 3) * (4, 5, 6) = (4, 10, 18). Dot and Cross
        ' give the vector products.
        Dim result As New Vector3Dbl(left.X * right.X, left.Y * right.Y, left.Z * right.Z)
        Return result
    End Operator


    ''' <summary>
    ''' Divides the values of the left Vector3Dbl by the right vector3Dbl values in 
    ''' respect to their orientation (XXYYZZ).
    ''' </summary>
    ''' <param name="left">The left Vector3DBl to be divided by the right Vector3DBl</param>
    ''' <param name="right">The right vector3Dbl that divides the left Vector3Dbl</param>
    ''' <returns>A resulting vector3Dbl structure to represend the divisor of two vector3Dbl values</returns>
    ''' <remarks></remarks>
    Public Shared Operator /(ByVal left As Vector3Dbl, ByVal right As Vector3Dbl) As Vector3Dbl
        ' Divides per component. A zero component in right gives infinity, or NaN when the
        ' matching left component is also 0, with no exception.
        Dim result As New Vector3Dbl(left.X / right.X, left.Y / right.Y, left.Z / right.Z)
        Return result
    End Operator


    ''' <summary>
    ''' Divides the values of the left Vector3Dbl by the right double value in 
    ''' respect to their orientation (XXYYZZ).
    ''' </summary>
    ''' <param name="left">The left Vector3DBl to be divided</param>
    ''' <param name="right">The double value that divides the left Vector3Dbl</param>
    ''' <returns>A resulting vector3Dbl structure</returns>
    ''' <remarks></remarks>
    Public Shared Operator /(ByVal left As vector3Dbl, ByVal right As Double) As Vector3Dbl
        ' Dividing by 0 gives infinities, or NaN for zero components, rather than an exception.
        Dim result As New Vector3Dbl(left.X / right, left.Y / right, left.Z / right)
        Return result
    End Operator

    ''' <summary>
    ''' The global plus (+) operator returns an added Vector
    ''' to the both Vector3Dbl structure values in the left and right 
    ''' Vector3Dbls
    ''' </summary>
    ''' <param name="left">The left Vector3Dbl to be added to the right Vector3Dbl</param>
    ''' <param name="right">The right Vector3Dbl to be added to the left Vector3Dbl value</param>
    ''' <returns>returns a new Vector3Dbl structure resulting from the operation: 
    ''' Vector.X = left.X + right.X,
    ''' Vector.Y = left.Y + right.Y,
    ''' Vector.Z = left.Z + right.Z.
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Operator +(ByVal left As Vector3Dbl, ByVal right As Vector3Dbl) As Vector3Dbl

        Dim result As New Vector3Dbl(left.X + right.X, left.Y + right.Y, left.Z + right.Z)
        Return result

    End Operator

    ''' <summary>
    ''' Adds the double right value to all positional values of this Vector3Dbl 
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right">The value to be added to the left Vector3Dbl</param>
    ''' <returns>A Vector3Dbl structure that represends the value of the left Vector3Dbl with the added double.
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Operator +(ByVal left As Vector3Dbl, ByVal right As Double) As Vector3Dbl
        ' For example, (1, 2, 3) + 1 = (2, 3, 4).
        Dim result As New Vector3Dbl(left.X + right, left.Y + right, left.Z + right)
        Return result
    End Operator

    ''' <summary>
    ''' Adds the double value to all vector components
    ''' </summary>
    ''' <param name="right"></param>
    ''' <param name="left"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Operator +(ByVal right As Double, ByVal left As Vector3Dbl) As Vector3Dbl
        Dim result As New Vector3Dbl(left.X + right, left.Y + right, left.Z + right)
        Return result
    End Operator

    ''' <summary>
    ''' The global equals operator compares whether the left and right operands are equal
    ''' </summary>
    ''' <param name="left"></param>
    ''' <param name="right"></param>
    ''' <returns>True if the left and right operands are equal, false if not</returns>
    ''' <remarks></remarks>
    Public Shared Operator =(ByVal left As vector3Dbl, ByVal right As vector3Dbl) As Boolean

        ' Defined through <>, so both operators follow the same rules, including the NaN case.
        Dim result As Boolean = left <> right
        Return Not result

    End Operator


    ''' <summary>
    ''' Returns an empty Vector3Dbl structure.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Empty() As Vector3Dbl
        Get
            ' All three components are 0.
            Return New Vector3Dbl
        End Get
    End Property


    ''' <summary>
    ''' Returns the length of a source Vector3Dbl
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Length() As Double
        ' (2, 3, 6) has length 7. Components above about 1e154 overflow when squared and give
        ' infinity.
        Return Math.Sqrt((X * X) + (Y * Y) + (Z * Z))

    End Function

    ''' <summary>
    ''' Normalizes the specified Vector3Dbl structre
    ''' </summary>
    ''' <param name="Vector"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Normalize(ByVal Vector As Vector3Dbl) As Vector3Dbl
        Dim length As Double = Vector.Length()

        ' (0, 3, 4) becomes (0, 0.6, 0.8). A zero vector gives 0 / 0 in each component, so the
        ' result is all NaN.
        Return New Vector3Dbl(Vector.X / length, Vector.Y / length, Vector.Z / length)

    End Function


End Structure
