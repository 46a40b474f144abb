Imports Microsoft.DirectX.Direct3D

''' <summary>
''' A four-component single-precision vector. VB structures use sequential layout, so W comes first
''' in memory, before X, Y and Z. Convert with CType before handing the vector to code that expects
''' X, Y, Z, W order.
''' </summary>
Public Structure Vector4
#Region "Variables"
    Public W As Single
    Public X As Single
    Public Y As Single
    Public Z As Single
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Primary constructor for a Vector Object
    ''' </summary>
    ''' <param name="valueX">The x-value of the Vector Object</param>
    ''' <param name="valueY">The y-value of the Vector Object</param>
    ''' <param name="valueZ">The z-value of the Vector Object</param>
    ''' <param name="valueW">The w-value of the Vector Object</param>
    Public Sub New(ByVal valueX As Single, ByVal valueY As Single, ByVal valueZ As Single, ByVal valueW As Single)
        ' Me.New() zero-fills the structure first. All four fields are then overwritten.
        Me.New()
        X = valueX
        Y = valueY
        Z = valueZ
        W = valueW
    End Sub
#End Region

#Region "Operators"

#Region "Unary Negative"
    ''' <summary>
    ''' Implements negation operator
    ''' </summary>
    ''' <param name="vec">Vector to negate</param>
    ''' <returns>Negated instance</returns>
    Public Shared Operator -(ByVal vec As Vector4) As Vector4
        ' W is negated as well, so (1, 2, 3, 1) becomes (-1, -2, -3, -1).
        Return New Vector4(-vec.X, -vec.Y, -vec.Z, -vec.W)
    End Operator
    ''' <summary>
    ''' Negates a vector
    ''' </summary>
    ''' <param name="vec">Vector to negate</param>
    ''' <returns>Negated instance</returns>
    Public Shared Function Negate(ByVal vec As Vector4) As Vector4
        Return New Vector4(-vec.X, -vec.Y, -vec.Z, -vec.W)
    End Function

#End Region

#Region "Binary Negative Operator"
    ''' <summary>
    ''' Implements binary substract operator
    ''' </summary>
    ''' <param name="left">First instance</param>
    ''' <param name="right">First instance</param>
    ''' <returns>Result of substraction</returns>
    Public Shared Operator -(ByVal left As Vector4, ByVal right As Vector4) As Vector4
        Return New Vector4(left.X - right.X, left.Y - right.Y, left.Z - right.Z, left.W - right.W)
    End Operator
    ''' <summary>
    ''' Substracts two vectors
    ''' </summary>
    ''' <param name="left">First instance</param>
    ''' <param name="right">Second instance</param>
    ''' <returns>Result of substraction</returns>
    Public Shared Function Subtract(ByVal left As Vector4, ByVal right As Vector4) As Vector4
        Return New Vector4(left.X - right.X, left.Y - right.Y, left.Z - right.Z, left.W - right.W)
    End Function

#End Region

#Region "Not Equal Operator"
    ''' <summary>
    ''' Implements not equal operator
    ''' </summary>
    Public Shared Operator <>(ByVal left As Vector4, ByVal right As Vector4) As Boolean
        ' Each component is compared exactly, with no tolerance. A NaN component makes a vector
        ' unequal to itself.
        If left.X <> right.X OrElse left.Y <> right.Y OrElse left.Z <> right.Z OrElse left.W <> right.W Then
            Return True
        End If

        Return False
    End Operator

#End Region

#Region "Scalar Multiply Operator"
    ''' <summary>
    ''' Implements Scalar Multiply operator
    ''' </summary>
    ''' <param name="right">First Instance</param>
    ''' <param name="left">Second Instance</param>
    ''' <returns>Result of Multiply</returns>
    Public Shared Operator *(ByVal right As Single, ByVal left As Vector4) As Vector4
        ' Here "right" is the scalar. This overload and the one below allow the scalar on either
        ' side, so 2 * (1, 2, 3, 4) and (1, 2, 3, 4) * 2 both give (2, 4, 6, 8).
        Return New Vector4(left.X * right, left.Y * right, left.Z * right, left.W * right)
    End Operator
    ''' <summary>
    ''' Multiplies a vector by a scalar
    ''' </summary>
    ''' <param name="right">First Instance</param>
    ''' <param name="left">Second Instance</param>
    ''' <returns>Result of Multiply</returns>
    Public Shared Function Multiply(ByVal right As Single, ByVal left As Vector4) As Vector4
        Return New Vector4(left.X * right, left.Y * right, left.Z * right, left.W * right)
    End Function

#End Region

#Region "Multiply Operator"
    ''' <summary>
    ''' Implements Multiply operator
    ''' </summary>
    ''' <param name="left">First Instance</param>
    ''' <param name="right">Second Instance</param>
    ''' <returns>Result of Multiply</returns>
    Public Shared Operator *(ByVal left As Vector4, ByVal right As Single) As Vector4
        Return New Vector4(left.X * right, left.Y * right, left.Z * right, left.W * right)
    End Operator
    ''' <summary>
    ''' Multiplies a vector by a scalar
    ''' </summary>
    ''' <param name="left">First Instance</param>
    ''' <param name="right">Second Instance</param>
    ''' <returns>Result of Multiply</returns>
    Public Shared Function Multiply(ByVal left As Vector4, ByVal right As Single) As Vector4
        Return New Vector4(left.X * right, left.Y * right, left.Z * right, left.W * right)
    End Function

#End Region

#Region "Addition Operator"
    ''' <summary>
    ''' Implement Addition operator
    ''' </summary>
    ''' <param name="left">First instance</param>
    ''' <param name="right">Second instance</param>
    ''' <returns>Result of addition</returns>
    Public Shared Operator +(ByVal left As Vector4, ByVal right As Vector4) As Vector4
        Return New Vector4(left.X + right.X, left.Y + right.Y, left.Z + right.Z, left.W + right.W)
    End Operator
    ''' <summary>
    ''' Adds two vectors
    ''' </summary>
    ''' <param name="left">First instance</param>
    ''' <param name="right">Second instance</param>
    ''' <returns>Result of addition</returns>
    Public Shared Function Add(ByVal left As Vector4, ByVal right As Vector4) As Vector4
        Return New Vector4(left.X + right.X, left.Y + right.Y, left.Z + right.Z, left.W + right.W)
    End Function

#End Region

#Region "Equality Operator"
    ''' <summary>
    ''' Implements equality
    ''' </summary>
    Public Shared Operator =(ByVal left As Vector4, ByVal right As Vector4) As Boolean
        ' This must stay the exact inverse of the <> operator above, because Equals relies on it.
        If left.X <> right.X OrElse left.Y <> right.Y OrElse left.Z <> right.Z OrElse left.W <> right.W Then
            Return False
        End If

        Return True
    End Operator

#End Region

#Region "Vector4 -> DirectX.Vector4"
    ''' <summary>
    ''' Implements casting to DirectX.Vector4 type
    ''' </summary>
    ''' <param name="Source">Source Object</param>
    ''' <returns>DirectX.Vector4 Object
    ''' </returns>
    ''' <remarks>For use when calling Direct3D functions which accept a DirectX.Vector4 object
    ''' </remarks>
    Public Shared Narrowing Operator CType(ByVal Source As Vector4) As Microsoft.DirectX.Vector4
        ' This conversion and the one from Direct3D are narrowing. The Functions region still
        ' passes and returns vectors without casts, which compiles only while Option Strict is
        ' Off.
        Return New Microsoft.DirectX.Vector4(Source.X, Source.Y, Source.Z, Source.W)
    End Operator

#End Region

#Region "Vector4 + Color"
    ''' <summary>
    ''' Implements casting from Color
    ''' </summary>
    ''' <returns>Vector4 displaying the same color
    ''' </returns>
    Public Shared Widening Operator CType(ByVal Color As Color) As Vector4
        ' Channels become floats from 0 to 1, with X as red, Y as green, Z as blue and W as alpha.
        ' Color.Red gives (1, 0, 0, 1).
        Dim C As ColorValue = ColorValue.FromColor(Color)
        Return New Vector4(C.Red, C.Green, C.Blue, C.Alpha)
    End Operator
    ''' <summary>
    ''' Implements casting to Color
    ''' </summary>
    ''' <returns>System.Drawing.Color Displaying the same color
    ''' </returns>
    Public Shared Widening Operator CType(ByVal value As Vector4) As Color
        ' Both colour conversions are widening, so a Vector4 can be assigned to a Color without a
        ' cast. The trip through ToArgb keeps only 8 bits per channel.
        Dim c As ColorValue = New ColorValue(value.X, value.Y, value.Z, value.W)
        Return Color.FromArgb(c.ToArgb)
    End Operator

#End Region

#Region "DirectX.Vector4 -> Vector4"
    ''' <summary>
    ''' Implements casting from DirectX.Vector4 type
    ''' </summary>
    ''' <param name="Source">Source Object</param>
    ''' <returns>Vector4 Object
    ''' </returns>
    Public Shared Narrowing Operator CType(ByVal Source As Microsoft.DirectX.Vector4) As Vector4
        Return New Vector4(Source.X, Source.Y, Source.Z, Source.W)
    End Operator

#End Region

#Region "Vector4([]) --> Vector4"
    ''' <summary>
    ''' Converts DirectX.Vector4 array to Vector4 Array
    ''' </summary>
    ''' <param name="Source">Source Array of DirectX.Vector</param>
    ''' <returns>
    ''' Vector4 Array
    ''' </returns>
    Public Shared Function FromDirectXVector4Array(ByVal Source As Microsoft.DirectX.Vector4()) As Vector4()
        ' A Nothing array throws NullReferenceException. An empty array gives an empty result,
        ' because Ret(-1) has no elements.
        Dim Ret(Source.Length - 1) As Vector4
        For i As Integer = 0 To Source.Length - 1
            Ret(i) = Source(i)
        Next
        Return Ret
    End Function
    ''' <summary>
    ''' Converts DirectX.Vector3 Array to Vector4 array
    ''' </summary>
    ''' <param name="Source">Source Array of directX.Vector3</param>
    ''' <param name="W">W value of the converted Structures</param>
    Public Shared Function FromDirectXVector4Array(ByVal Source As Microsoft.DirectX.Vector3(), Optional ByVal W As Single = 0) As Vector4()
        Dim Ret(Source.Length - 1) As Vector4
        For i As Integer = 0 To Source.Length - 1
            Ret(i).X = Source(i).X
            Ret(i).Y = Source(i).Y
            Ret(i).Z = Source(i).Z
            Ret(i).W = W
        Next
        Return Ret
    End Function
#End Region

#Region "Vector4 <-> Vector3"
    ''' <summary>
    ''' Implements casting to Vector3
    ''' </summary>
    ''' <param name="Source">Source Object</param>
    ''' <returns>Vector3
    ''' </returns>
    Public Shared Narrowing Operator CType(ByVal Source As Vector4) As Vector3
        ' W is dropped without dividing by it, so (2, 4, 6, 2) becomes (2, 4, 6).
        Return New Vector3(Source.X, Source.Y, Source.Z)
    End Operator
    ''' <summary>
    ''' Implements casting to Vector4
    ''' </summary>
    ''' <param name="Source">Source Object</param>
    ''' <returns>Vector4. The W component is set as 0
    ''' </returns>
    Public Shared Narrowing Operator CType(ByVal Source As Vector3) As Vector4
        Return New Vector4(Source.X, Source.Y, Source.Z, 0)
    End Operator

#End Region

#Region "Float() --> Vector4"
    ''' <summary>
    ''' Casting from Float() to Vector4
    ''' </summary>
    ''' <param name="Source">Source Array</param>
    ''' <returns>Vector4 object</returns>
    ''' <remarks>
    ''' If an item in the array does not exist, a default value of 0 is returned
    ''' </remarks>
    Public Shared Narrowing Operator CType(ByVal Source As Single()) As Vector4
        ' Nothing gives the zero vector. Elements past the fourth are ignored. An empty array
        ' matches no branch, so the default, all-zero structure is returned.
        If Source Is Nothing Then Return Vector4.Empty
        If Source.Length > 3 Then
            Return New Vector4(Source(0), Source(1), Source(2), Source(3))
        ElseIf Source.Length = 3 Then
            Return New Vector4(Source(0), Source(1), Source(2), 0)
        ElseIf Source.Length = 2 Then
            Return New Vector4(Source(0), Source(1), 0, 0)
        ElseIf Source.Length = 1 Then
            Return New Vector4(Source(0), 0, 0, 0)
        End If
    End Operator

#End Region

#Region "Int() --> Vector4"
    ''' <summary>
    ''' Casting from Int() to Vector4
    ''' </summary>
    ''' <param name="Source">Source Array</param>
    ''' <returns>Vector4 object</returns>
    ''' <remarks>
    ''' If an item in the array does not exist, a default value of 0 is returned
    ''' </remarks>
    Public Shared Narrowing Operator CType(ByVal Source As Integer()) As Vector4
        ' Integers become Single, which holds whole numbers exactly only up to 16777216. For
        ' example, 16777217 turns into 16777216.
        If Source Is Nothing Then Return Vector4.Empty
        If Source.Length > 3 Then
            Return New Vector4(Source(0), Source(1), Source(2), Source(3))
        ElseIf Source.Length = 3 Then
            Return New Vector4(Source(0), Source(1), Source(2), 0)
        ElseIf Source.Length = 2 Then
            Return New Vector4(Source(0), Source(1), 0, 0)
        ElseIf Source.Length = 1 Then
            Return New Vector4(Source(0), 0, 0, 0)
        End If
    End Operator

#End Region

#Region "Vector2 <-> Vector4"
    ''' <summary>
    ''' Implements casting from Vector2
    ''' </summary>
    ''' <param name="Source">Source Object</param>
    ''' <returns>Vector4 with Z and W components as 0
    ''' </returns>
    Public Shared Narrowing Operator CType(ByVal Source As Vector2) As Vector4
        Return New Vector4(Source.X, Source.Y, 0.0!, 0.0!)
    End Operator
    ''' <summary>
    ''' Implements casting to Vector2
    ''' </summary>
    ''' <param name="Source">Source Object</param>
    ''' <returns>Vector2 object</returns>
    ''' <remarks>Loses additional components</remarks>
    Public Shared Narrowing Operator CType(ByVal Source As Vector4) As Vector2
        Return New Vector2(Source.X, Source.Y)
    End Operator

#End Region

#Region "Point <-> Vector4"
    ''' <summary>
    ''' Implements casting from Point
    ''' </summary>
    ''' <param name="Source">Source Object</param>
    ''' <returns>Vector4</returns>
    Public Shared Narrowing Operator CType(ByVal Source As System.Drawing.Point) As Vector4
        Return New Vector4(Source.X, Source.Y, 0.0!, 0.0!)
    End Operator
    ''' <summary>
    ''' Implements casting to Point
    ''' </summary>
    ''' <param name="Source">Source Object</param>
    ''' <returns>Point object
    ''' </returns>
    Public Shared Narrowing Operator CType(ByVal Source As Vector4) As System.Drawing.Point
        ' X and Y are converted from Single to Integer by rounding to the nearest integer, with
        ' ties going to the even number. So 2.5 gives 2 and 3.5 gives 4.
        Return New Point(Source.X, Source.Y)
    End Operator

#End Region

#Region "Vector4 <-> ColorValue"
    ''' <summary>
    ''' Implements casting from Color Value
    ''' </summary>
    ''' <param name="Source">Source Object</param>
    Public Shared Narrowing Operator CType(ByVal Source As ColorValue) As Vector4
        Return New Vector4(Source.Red, Source.Green, Source.Blue, Source.Alpha)
    End Operator
    ''' <summary>
    ''' Implements casting to Color Value
    ''' </summary>
    ''' <param name="Source">Source Object</param>
    Public Shared Narrowing Operator CType(ByVal Source As Vector4) As ColorValue
        ' X, Y, Z and W map to red, green, blue and alpha, the reverse of the conversion above.
        Return New ColorValue(Source.X, Source.Y, Source.Z, Source.W)
    End Operator

#End Region
#End Region

#Region "Constants"
    ''' <summary>
    ''' A vector4 with ZERO values for all it's elements
    ''' </summary>
    Public Shared ReadOnly Property Empty() As Vector4
        Get
            ' A new zeroed value is returned on each read, so callers cannot change a shared
            ' instance.
            Return New Vector4
        End Get
    End Property
#End Region

#Region "Functions"
#Region "BaryCentric"
    ''' <summary>
    ''' weighted average, whereby the weights sum to 1.
    ''' </summary>
    ''' <param name="v1">Vector V1.</param>
    ''' <param name="v2">Vector V2.</param>
    ''' <param name="v3">Vector V3.</param>
    ''' <param name="f">Weighting factor. Range: [0, 1].</param>
    ''' <param name="g">Weighting factor. Range: [0, 1].</param>
    ''' <returns>The weighted average (V2 - V1)f + (V3 - V1)g + V1</returns>
    ''' <remarks>The barycentric function is used to interpolate vertex attributes of geometric primitives 
    ''' (e.g., positions, texture coordinates, colors, normals, etc.). For example, suppose we have a
    ''' triangle with vertices V1, V2, and V3, and their associated vertex colors C1, C2, and C3. 
    ''' An arbitrary point p inside the triangle has its color interpolated by C = BaryCentric(V1, V2, V3, f, g), 
    ''' where f and g are chosen to reflect the location of p that lies inside the triangle.</remarks>
    Public Shared Function BaryCentric(ByVal v1 As Vector4, ByVal v2 As Vector4, ByVal v3 As Vector4, ByVal f As Single, ByVal g As Single) As Vector4
        ' This and the other wrappers below copy into Direct3D vectors and back, so the results
        ' are exactly those of Direct3DX.
        Return Microsoft.DirectX.Vector4.BaryCentric(v1, v2, v3, f, g)
    End Function

#End Region

#Region "CatmullRom"
    ''' <summary>
    ''' Computes the Catmull-Rom interpolation, using the input position vectors.
    ''' </summary>
    ''' <param name="position1">Source position vector.</param>
    ''' <param name="position2">Source position vector.</param>
    ''' <param name="position3">Source position vector.</param>
    ''' <param name="position4">Source position vector.</param>
    ''' <param name="weightingFactor">Weighting factor.</param>
    ''' <returns>The result of the Catmull-Rom interpolation</returns>
    Public Shared Function CatmullRom(ByVal position1 As Vector4, ByVal position2 As Vector4, ByVal position3 As Vector4, ByVal position4 As Vector4, ByVal weightingFactor As Single) As Vector4
        Return Microsoft.DirectX.Vector4.CatmullRom(position1, position2, position3, position4, weightingFactor)
    End Function

#End Region

#Region "Cross"
    ''' <summary>
    ''' Returns the cross-product of two 4D vectors.  In the 4D case we don't
    ''' have a unique vector because there are a continuous set of vectors 
    ''' orthogonal to any given pair of 4D vectors. So instead we returns 
    ''' the vector orthogonal to the given three.
    ''' </summary>
    ''' <param name="v1">Source vector.</param>
    ''' <param name="v2">Source vector.</param>
    ''' <param name="v3">Source vector.</param>
    ''' <returns>The result of the cross-product</returns>
    Public Shared Function Cross(ByVal v1 As Vector4, ByVal v2 As Vector4, ByVal v3 As Vector4) As Vector4
        ' This needs three vectors, and the result is orthogonal to all three.
        Return Microsoft.DirectX.Vector4.Cross(v1, v2, v3)
    End Function

#End Region

#Region "Dot"
    ''' <summary>
    ''' Returns the dot-product of two 4D vectors.
    ''' </summary>
    ''' <param name="left">Source vector in the left hand side.</param>
    ''' <param name="right">Source vector in the right hand side.</param>
    ''' <returns>The dot-product of the source vectors</returns>
    ''' <remarks>The dot-product of two vectors is defined as:
    ''' <formula>dot = x1*x2 + y1*y2 + z1*z2 + w1*w2.</formula>
    ''' </remarks>
    Public Shared Function Dot(ByVal left As Vector4, ByVal right As Vector4) As Single
        Return Microsoft.DirectX.Vector4.Dot(left, right)
    End Function

#End Region

#Region "Equals"
    ''' <summary>
    ''' Compares to object if they contain the same values or not
    ''' </summary>
    Public Overrides Function Equals(ByVal compare As Object) As Boolean
        ' Anything that is not a Vector4, including Nothing, gives False. Otherwise the exact =
        ' operator decides.
        If TypeOf compare Is Vector4 Then
            Dim vec As Vector4 = CType(compare, Vector4)
            If vec = Me Then
                Return True
            End If
            Return False
        End If
        Return False
    End Function

#End Region

#Region "Hermite"
    ''' <summary>
    ''' Interpolates within a cubic spline from a start point to an ending point 
    ''' using the specified tangent vectors.
    ''' </summary>
    ''' <param name="position">Starting position of the interpolation.</param>
    ''' <param name="tangent">Tangents vectors.</param>
    ''' <param name="position2">Ending position of the interpolation.</param>
    ''' <param name="tangent2">Ending tangents vectors.</param>
    ''' <param name="weightingFactor">Weighting factor describing how to interpolate between the points. 
    ''' Assuming that p0 is the start point, p1 is the end point, m0 is the starting tangent, and m1 
    ''' is the ending tangent, the function computes c1 * p0 + c2 * p1 + c3 * m0 + c4 * m1 where 
    ''' c1, c2, c3, and c4 represent the values the function computes with given weightingFactor 
    ''' argument.</param>
    ''' <returns>The interpolated vector.</returns>
    Public Shared Function Hermite(ByVal position As Vector4, ByVal tangent As Vector4, ByVal position2 As Vector4, ByVal tangent2 As Vector4, ByVal weightingFactor As Single) As Vector4
        Return Microsoft.DirectX.Vector4.Hermite(position, tangent, position2, tangent2, weightingFactor)
    End Function

#End Region

#Region "Length"
    ''' <summary>
    ''' Returns the length of the current Vector
    ''' </summary>
    Public Function Length() As Single
        ' W counts toward the length. For example, (1, 2, 2, 4) has length sqrt(1 + 4 + 4 + 16) =
        ' 5.
        Dim x As New Microsoft.DirectX.Vector4(Me.X, Me.Y, Me.Z, Me.W)
        With x
            Return .Length
        End With
    End Function
    ''' <summary>
    ''' Returns the Length of the source Vector
    ''' </summary>
    Public Shared Function Length(ByVal source As Vector4) As Single
        Dim x As New Microsoft.DirectX.Vector4(source.X, source.Y, source.Z, source.W)
        With x
            Return .Length
        End With
    End Function

#End Region

#Region "LengthSq"
    ''' <summary>
    ''' Returns the length of the current Vector, Squared.
    ''' </summary>
    Public Function LengthSq() As Single
        ' This skips the square root, so the same vector gives 25. It is enough for comparing
        ' lengths.
        Dim x As New Microsoft.DirectX.Vector4(Me.X, Me.Y, Me.Z, Me.W)
        With x
            Return .LengthSq
        End With
    End Function
    ''' <summary>
    ''' Gets the length of the source Vector, Squared.
    ''' </summary>
    Public Shared Function LengthSq(ByVal source As Vector4) As Single
        Dim x As New Microsoft.DirectX.Vector4(source.X, source.Y, source.Z, source.W)
        With x
            Return .LengthSq
        End With
    End Function

#End Region

#Region "Lerp"
    ''' <summary>
    ''' Linearly interpolates between two 4D vectors.
    ''' </summary>
    ''' <param name="left">Source left vector.</param>
    ''' <param name="right">Source right vector.</param>
    ''' <param name="interpolater">The amount to interpolate between the two vectors.</param>
    ''' <returns>
    ''' The result of linear interpolation. When interpolater is zero, the return value equals 
    ''' left. When interpolater is one, the return value equals right. Otherwise, the return value 
    ''' is computed as left + (right - left) * interpolater.
    ''' </returns>
    Public Shared Function Lerp(ByVal left As Vector4, ByVal right As Vector4, ByVal interpolater As Single) As Vector4
        ' The interpolater is not clamped. Values outside 0 to 1 extrapolate past the ends: 0.25
        ' from 0 to 10 gives 2.5, and 1.5 gives 15.
        Return Microsoft.DirectX.Vector4.Lerp(left, right, interpolater)
    End Function

#End Region

#Region "Normalize"
    ''' <summary>
    ''' Normalizes the current Vector
    ''' </summary>
    Public Sub Normalize()
        ' W is part of the length, so (3, 0, 0, 4) normalizes to (0.6, 0, 0, 0.8), not to a unit X
        ' axis.
        Dim normedVector As New Microsoft.DirectX.Vector4(Me.X, Me.Y, Me.Z, Me.W)
        ' The result is copied back field by field. Called on a read-only field or a property
        ' result, this changes only a temporary copy.
        normedVector.Normalize()
        Me.X = normedVector.X
        Me.Y = normedVector.Y
        Me.Z = normedVector.Z
        Me.W = normedVector.W
    End Sub
    ''' <summary>
    ''' Returns a normalized 4D vector.
    ''' </summary>
    ''' <param name="source">Source vector.</param>
    ''' <returns>A normalized vector.</returns>
    ''' <remarks>Normalizing a vector is the process of converting it to a unit vector.</remarks>
    Public Shared Function Normalize(ByVal source As Vector4) As Vector4
        Dim v As New Microsoft.DirectX.Vector4(source.X, source.Y, source.Z, source.W)
        Return Microsoft.DirectX.Vector4.Normalize(v)
    End Function

#End Region

#Region "ToString"
    Public Overrides Function ToString() As String
        ' The numbers are formatted with the current culture, so the decimal separator can vary.
        Return "X: " & X & " Y: " & Y & " Z: " & Z & " W: " & W
    End Function

#End Region

#End Region
End Structure
