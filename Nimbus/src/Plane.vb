''' <summary>
''' Representes a Plane in 3d Space
''' </summary>
Public Structure Plane


    ''' <summary>
    ''' The wrapped Direct3D plane holds all of the state. A, B, C and D read and write it directly,
    ''' and both conversions below hand it over unchanged.
    ''' </summary>
    Friend h As Microsoft.DirectX.Plane

    Public Property A() As Single
        Get
            Return h.A
        End Get
        Set(ByVal Value As Single)
            h.A = Value
        End Set
    End Property
    Public Property B() As Single
        Get
            Return h.B
        End Get
        Set(ByVal Value As Single)
            h.B = Value
        End Set
    End Property
    Public Property C() As Single
        Get
            Return h.C
        End Get
        Set(ByVal Value As Single)
            h.C = Value
        End Set
    End Property
    Public Property D() As Single
        Get
            Return h.D
        End Get
        Set(ByVal Value As Single)
            h.D = Value
        End Set
    End Property

    ''' <summary>
    ''' Computes the Plane from a Point and normal in 3d Space
    ''' </summary>
    Public Sub New(ByVal Point As Vector3, ByVal Normal As Vector3)
        ' The plane's normal follows the given normal, and the given point lies on the plane.
        h = Microsoft.DirectX.Plane.FromPointNormal(Point, Normal)
    End Sub
    Public Function IntersectLine(ByVal LineStart As Vector3, ByVal LineEnd As Vector3) As Vector3
        Return Microsoft.DirectX.Plane.IntersectLine(h, LineStart, LineEnd)
    End Function

    ''' <summary>
    ''' This returns False only when the point from IntersectLine has zero length and the line
    ''' runs parallel to the plane. Any other returned point counts as an intersection.
    ''' </summary>
    Public Function LineIntersectsPlane(ByVal LineStart As Vector3, ByVal LineEnd As Vector3) As Boolean
        Dim LineVector As Microsoft.DirectX.Vector3 = Microsoft.DirectX.Plane.IntersectLine(h, LineStart, LineEnd)
        Dim Length As Single = LineVector.Length
        Dim Direction As Microsoft.DirectX.Vector3 = Microsoft.DirectX.Vector3.Subtract(LineEnd, LineStart)
        Dim Denominator As Single = h.A * Direction.X + h.B * Direction.Y + h.C * Direction.Z
        If Length = 0 AndAlso Denominator = 0 Then
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Both conversions are widening, so this Plane and the Direct3D plane can stand in for each
    ''' other without a cast.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal Plane As Microsoft.DirectX.Plane) As Plane
        Dim Ret As New Plane
        Ret.h = Plane
        Return Ret
    End Operator
    Public Shared Widening Operator CType(ByVal Plane As Plane) As Microsoft.DirectX.Plane
        Return Plane.h
    End Operator

End Structure
