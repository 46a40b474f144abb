' Supplies shared math helpers that need no instance: clamping and cleanup of Single values,
' degree and radian conversion, distances across Nimbus.Vector3 and Microsoft.DirectX.Vector3,
' interpolation curves and trigonometric identities. ClassifyTriangle is the one chained path. It
' measures interior angles with AngleFromVectors, converts them through RadianToDegree and folds
' the result into TriangleType flags.
Imports Microsoft.DirectX.Direct3D

Public Class MathAide
    Public Const TwoPI As Single = 6.2831855F
    Public Const TwoPI_D As Double = 6.283185307179586
    Public Const DoubleEpsilong As Double = 4.0E-12
    Public Const FloatEpsilong As Single = 0.000004
#Region "Enums"
    ''' <summary>
    ''' Each value is a bit of its own, so an angle class and a side class combine with Or.
    ''' </summary>
    Public Enum TriangleType
        Isosceles = 16
        Acute = 1
        Equilateral = 32
        Scalene = 2
        Right = 4
        Obtuse = 8
    End Enum
#End Region

    ''' <summary>
    ''' A private constructor keeps the class from being created; every member is Shared or
    ''' constant.
    ''' </summary>
    Private Sub New()

    End Sub

    ''' <summary>
    ''' Maps -1..1 linearly onto 0..255. -1 gives 0 and 1 gives 255, while 0 gives 127.5, which
    ''' Math.Round's round-to-even turns into 128. Input outside -1..1 yields a number beyond the
    ''' Byte range, and the narrowing conversion rejects it with an OverflowException.
    ''' </summary>
    Public Shared Function PackFloatInByte(ByVal Param As Single) As Byte
        Return Math.Round(((Param + 1) / 2) * 255)
    End Function
    Public Shared Function SizeOf(ByVal Value As Object) As Integer
        Return System.Runtime.InteropServices.Marshal.SizeOf(Value)
    End Function
    Public Shared Function SizeOf(ByVal Value As Type) As Integer
        Return System.Runtime.InteropServices.Marshal.SizeOf(Value)
    End Function
    ''' <summary>
    ''' AngleOfRotation is converted to radians when InRadias is False, since Matrix.RotationAxis takes radians.
    ''' TransformCoordinate divides by w, which stays 1 for a pure rotation.
    ''' </summary>
    Public Shared Function RotateVector(ByVal Vector As Nimbus.Vector3, ByVal RotationAxis As Nimbus.Vector3, ByVal AngleOfRotation As Single, Optional ByVal InRadias As Boolean = True) As Nimbus.Vector3
        Dim Axis As New Microsoft.DirectX.Vector3(RotationAxis.X1, RotationAxis.Y1, RotationAxis.Z1)
        Dim Rotation As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.RotationAxis(Axis, If(InRadias, AngleOfRotation, DegreeToRadian(AngleOfRotation)))
        Dim Passed As New Microsoft.DirectX.Vector3(Vector.X1, Vector.Y1, Vector.Z1)
        Return Microsoft.DirectX.Vector3.TransformCoordinate(Passed, Rotation)
    End Function
    ''' <summary>
    ''' Bounds are inclusive. A Value outside range0..range1 is replaced by result rather than
    ''' pinned to the edge, so RangeValue(5, 0, 3, -1) gives -1. A NaN Value fails both comparisons
    ''' and comes back unchanged.
    ''' </summary>
    Public Shared Function RangeValue(ByVal Value As Single, ByVal range0 As Single, ByVal range1 As Single, ByVal result As Single) As Single
        If Value < range0 Then
            Return result
        End If
        If Value > range1 Then
            Return result
        End If
        Return Value
    End Function
    ''' <summary>
    ''' NaN and both infinities become 0, so the output is always finite.
    ''' </summary>
    Public Shared Function FixSng(ByVal num As Single) As Single
        If Single.IsNaN(num) = True Then
            Return 0
        End If
        If Single.IsInfinity(num) = True Then
            Return 0.0F
        End If
        Return num
    End Function
    Public Shared Function Clamp(ByVal Clamped As Single, ByVal Min As Single, ByVal Max As Single) As Single
        ' NaN becomes 0 even when 0 lies outside Min..Max, so Clamp(NaN, 1, 2) returns 0.
        If Single.IsNaN(Clamped) Then Return 0.0F
        If Clamped < Min Then Return Min
        If Clamped > Max Then Return Max
        Return Clamped
    End Function

    Public Shared Function DegreeToRadian(ByVal Angle As Single) As Single
        ' Infinity is mapped to 0 before conversion; NaN passes through.
        If Single.IsInfinity(Angle) Then Angle = 0.0F
        Return Direct3D.Geometry.DegreeToRadian(Angle)
    End Function
    Public Shared Function RadianToDegree(ByVal Angle As Single) As Single
        Return Direct3D.Geometry.RadianToDegree(Angle)
    End Function
    Public Shared Function Distance(ByVal Point1 As Vector3, ByVal Point2 As Vector3) As Single
        Dim delta As Vector3
        delta = Point2 - Point1
        Return Math.Sqrt((delta.X1 * delta.X1) + (delta.Y1 * delta.Y1) + (delta.Z1 * delta.Z1))
    End Function
    Public Shared Function Distance(ByVal Point1 As Microsoft.DirectX.Vector3, ByVal Point2 As Microsoft.DirectX.Vector3) As Single
        Dim delta As Microsoft.DirectX.Vector3
        delta = Microsoft.DirectX.Vector3.Subtract(Point2, Point1)
        Return Math.Sqrt((delta.X * delta.X) + (delta.Y * delta.Y) + (delta.Z * delta.Z))
    End Function
    ''' <summary>
    ''' The mixed overloads accept either vector type on either side. The Nimbus argument is
    ''' converted for Subtract, and the result is the same Euclidean distance.
    ''' </summary>
    Public Shared Function Distance(ByVal Point1 As Vector3, ByVal Point2 As Microsoft.DirectX.Vector3) As Single
        Dim delta As Microsoft.DirectX.Vector3
        delta = Microsoft.DirectX.Vector3.Subtract(Point2, Point1)
        Return Math.Sqrt((delta.X * delta.X) + (delta.Y * delta.Y) + (delta.Z * delta.Z))
    End Function
    Public Shared Function Distance(ByVal Point1 As Microsoft.DirectX.Vector3, ByVal Point2 As Vector3) As Single
        Dim delta As Microsoft.DirectX.Vector3
        delta = Microsoft.DirectX.Vector3.Subtract(Point2, Point1)
        Return Math.Sqrt((delta.X * delta.X) + (delta.Y * delta.Y) + (delta.Z * delta.Z))
    End Function

    ''' <summary>
    ''' Returns the signed difference of the two lengths from the origin, not the gap between the
    ''' points. (3,4,0) and (1,0,0) give 5 - 1 = 4, and swapping them gives -4.
    ''' </summary>
    Public Shared Function DistanceL(ByVal Point1 As Vector3, ByVal Point2 As Vector3) As Single
        Dim L1 As Single = Point1.Length
        Dim L2 As Single = Point2.Length
        Return L1 - L2
    End Function
    Public Shared Function MidPoint(ByVal Point1 As Vector3, ByVal Point2 As Vector3) As Vector3
        Return (Point1 + Point2) / 2
    End Function
    ''' <summary>
    ''' Angles are the interior angles at the three vertices. Assigning them
    ''' to Integer rounds them to whole degrees, so Right needs a rounded angle of exactly 90.
    ''' </summary>
    Public Shared Function ClassifyTriangle(ByVal V1 As Vector3, ByVal V2 As Vector3, ByVal V3 As Vector3) As TriangleType
        Dim Result As TriangleType
        Dim Angle1 As Integer, Angle2 As Integer, Angle3 As Integer
        Dim dot1 As Single, dot2 As Single, dot3 As Single
        Dim Point1 As Vector3 = V1, Point2 As Vector3 = V2, Point3 As Vector3 = V3
        dot1 = Nimbus.Vector3.Dot(Point1, Point2) : dot2 = Nimbus.Vector3.Dot(Point2, Point3) : dot3 = Nimbus.Vector3.Dot(Point3, Point1)
        ' Adding 1 to every X shifts the whole triangle, which leaves its interior angles
        ' unchanged.
        If dot1 = 0 OrElse dot2 = 0 OrElse dot3 = 0 Then
            Point1.X1 += 1 : Point2.X1 += 1 : Point3.X1 += 1
            dot1 = Nimbus.Vector3.Dot(Point1, Point2) : dot2 = Nimbus.Vector3.Dot(Point2, Point3) : dot3 = Nimbus.Vector3.Dot(Point3, Point1)
        End If
        ' Two coinciding vertices make the divisor zero.
        Angle1 = RadianToDegree(AngleFromVectors(Point2 - Point1, Point3 - Point1))
        Angle2 = RadianToDegree(AngleFromVectors(Point3 - Point2, Point1 - Point2))
        Angle3 = RadianToDegree(AngleFromVectors(Point1 - Point3, Point2 - Point3))
        ' Right is checked first, so it wins over the other angle classes. For (0,0,0), (1,0,0),
        ' (0,1,0) the angles are 90, 45 and 45, so the result is Right Or Isosceles, 4 Or 16 = 20.
        If Angle1 = 90 OrElse Angle2 = 90 OrElse Angle3 = 90 Then
            Result = TriangleType.Right
        ElseIf Angle1 > 90 OrElse Angle2 > 90 OrElse Angle3 > 90 Then
            Result = TriangleType.Obtuse
        ElseIf Angle1 < 90 AndAlso Angle2 < 90 AndAlso Angle3 < 90 Then
            Result = TriangleType.Acute
        End If
        ' Equality is tested on rounded degrees, so angles of 60.2, 59.9 and 59.9 still count as
        ' Equilateral.
        If Angle1 = Angle2 AndAlso Angle2 = Angle3 Then
            Result = Result Or TriangleType.Equilateral
        ElseIf Angle1 = Angle2 OrElse Angle2 = Angle3 OrElse Angle3 = Angle1 Then
            Result = Result Or TriangleType.Isosceles
        ElseIf Angle1 <> Angle2 AndAlso Angle2 <> Angle3 AndAlso Angle3 <> Angle1 Then
            Result = Result Or TriangleType.Scalene
        End If
        Return Result
    End Function
    '##################################################################################################################
    '#  IMPORTANT:  IF V2 IS SCALER MULTIPLIED FROM NEGATIVE AXIS(look AtNeg) THE THE ANGLE WILL BE MEASURED FROM OPOSIT
    '#                  DIRECTION WHICH MAY NOT BE WHAT YOUR LOOKING FOR INSTEAD NEGATE YOUR VECTOR AND USE THAT
    '##################################################################################################################
    Public Shared Function AngleFromVectors(ByVal V1 As Vector3, ByVal V2 As Vector3) As Double
        ' Dividing the dot product by both lengths gives the cosine, so the result runs from 0 to
        ' PI radians whatever the lengths; (1,0,0) and (0,2,0) give PI/2.
        Return Math.Acos(Vector3.Dot(V1, V2) / (V1.Length * V2.Length))
    End Function

    Public Shared Function SCurve(ByVal P As Single) As Single
        ' Evaluates 3P² - 2P³: 0 maps to 0, 0.5 to 0.5 and 1 to 1, with zero slope at both ends.
        Return P * P * (3 - (2 * P))
    End Function
    Public Shared Function Lerp(ByVal Right As Single, ByVal Left As Single, ByVal Interpolater As Single) As Single
        ' Interpolater 0 returns Right and 1 returns Left, so Lerp(10, 20, 0.25) gives 12.5.
        ' Values outside 0..1 extrapolate.
        Return Right + Interpolater * (Left - Right)
    End Function
    Public Shared Function LerpCosine(ByVal Right As Single, ByVal Left As Single, ByVal Interpolater As Single) As Single
        ' The weight (1 - cos(PI t)) / 2 rises from 0 to 1, slowly at both ends. At t = 0.25 it is
        ' about 0.146, so LerpCosine(10, 20, 0.25) gives about 11.46.
        Dim Theta As Single = Interpolater * CSng(Math.PI)
        Dim Weight As Single = (1 - CSng(Math.Cos(Theta))) * 0.5F
        Return Right * (1 - Weight) + Left * Weight
    End Function
    Public Shared Function ArcCosine(ByVal X As Double) As Double
        ' Uses acos(x) = atan(-x / sqrt(1 - x²)) + PI/2, where 2 * Atan(1) is PI/2, so x = 0 gives
        ' PI/2. At x = 1 the quotient is negative infinity, whose Atan of -PI/2 brings the sum to
        ' 0. For |x| > 1, Sqrt of a negative number gives NaN.
        Return Math.Atan(-X / Math.Sqrt(-X * X + 1)) + 2 * Math.Atan(1)
    End Function
    Public Shared Function ArcCosine(ByVal X As Single) As Single
        Dim X_D As Double = X
        Return (Math.Atan(-X_D / Math.Sqrt(-X_D * X_D + 1)) + 2 * Math.Atan(1))
    End Function
    Public Shared Function Secant(ByVal X As Double) As Double
        ' Reciprocal of Cos; a zero divisor gives infinity rather than an exception.
        Return 1 / Math.Cos(X)
    End Function
    Public Shared Function Secant(ByVal X As Single) As Single
        Return 1 / CSng(Math.Cos(X))
    End Function
    Public Shared Function [ArcSine](ByVal X As Double) As Double
        ' Uses asin(x) = atan(x / sqrt(1 - x²)); at x = 1 the quotient is positive infinity and
        ' Atan returns PI/2.
        Return Math.Atan(X / Math.Sqrt(-X * X + 1))
    End Function
    Public Shared Function [ArcSine](ByVal X As Single) As Single
        Dim X_D As Double = X
        Return (Math.Atan(X_D / Math.Sqrt(-X_D * X_D + 1)))
    End Function
    Public Shared Function CoSecant(ByVal X As Double) As Double
        ' Reciprocal of Sin, so CoSecant(0) is positive infinity.
        Return 1 / Math.Sin(X)
    End Function
    Public Shared Function CoSecant(ByVal X As Single) As Single
        Return 1 / CSng(Math.Sin(X))
    End Function
    Public Shared Function CoTangent(ByVal X As Double) As Double
        ' Reciprocal of Tan, so CoTangent(0) is positive infinity.
        Return 1 / Math.Tan(X)
    End Function
    Public Shared Function CoTangent(ByVal X As Single) As Single
        Return 1 / CSng(Math.Tan(X))
    End Function
End Class
