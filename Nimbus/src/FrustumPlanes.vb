''' <summary>
''' Holds six clipping planes taken from a combined view and projection matrix, and tests bounding
''' volumes against them. GetFrustumPlanes builds an instance and by default normalizes each plane's
''' h. The two IsObjectInFustrum overloads then compare the Dot of each plane's h with a point
''' against a negated size. Equals and both operators compare the h of all six planes.
''' </summary>
Public Structure FrustumPlanes
    Dim Top As Plane
    Dim Left As Plane
    Dim Right As Plane
    Dim Bottom As Plane
    Dim Far As Plane
    Dim Near As Plane
    ''' <summary>
    ''' A sphere is outside only when its center lies more than its radius behind some plane, so
    ''' each signed distance is compared with the negated radius. With radius 2, a center 3 units
    ''' behind the Left plane gives -3 &lt; -2 and returns False at once. The distances are in true
    ''' units only when the planes were normalized.
    ''' </summary>
    Public Function IsObjectInFustrum(ByVal BoundingSphereCenter As Nimbus.Vector3, ByVal BoundingSphereRadius As Single) As Boolean
        Dim Distance As Single
        Dim Center As Microsoft.DirectX.Vector3 = BoundingSphereCenter
        Dim Radii As Single = -BoundingSphereRadius

        Distance = Left.h.Dot(Center)
        If Distance < Radii Then Return False
        Distance = Right.h.Dot(Center)
        If Distance < Radii Then Return False
        Distance = Near.h.Dot(Center)
        If Distance < Radii Then Return False
        Distance = Bottom.h.Dot(Center)
        If Distance < Radii Then Return False
        Distance = Top.h.Dot(Center)
        If Distance < Radii Then Return False
        Distance = Far.h.Dot(Center)
        If Distance < Radii Then Return False

        Return True
    End Function
    ''' <summary>
    ''' Only the Min and Max corners are tested, with the negated length of the box diagonal as the
    ''' margin. Planes(Count) becomes 1 when that corner lies farther than the diagonal behind a
    ''' plane, and the Else chain stops at the first such plane. The box counts as visible when at
    ''' least one corner stays unmarked. With Min (0,0,0) and Max (3,4,0) the margin is -5, so a
    ''' corner 6 units behind Near is marked and one 1 unit behind is not.
    ''' </summary>
    Public Function IsObjectInFustrum(ByVal [Object] As Nimbus.BoundingBox) As Boolean
        Dim Points As Microsoft.DirectX.Vector3() = {[Object].Min, [Object].Max}
        Dim Planes(Points.Length - 1) As Integer
        Dim Radii As Single = -(Points(0) - Points(1)).Length
        Dim Distance As Single
        For Count As Integer = 0 To Points.Length - 1
            Distance = Left.h.Dot(Points(Count))
            If Distance < Radii Then
                Planes(Count) = 1
            Else
                Distance = Right.h.Dot(Points(Count))
                If Distance < Radii Then
                    Planes(Count) = 1
                Else
                    Distance = Near.h.Dot(Points(Count))
                    If Distance < Radii Then
                        Planes(Count) = 1
                    Else
                        Distance = Bottom.h.Dot(Points(Count))
                        If Distance < Radii Then
                            Planes(Count) = 1
                        Else
                            Distance = Top.h.Dot(Points(Count))
                            If Distance < Radii Then
                                Planes(Count) = 1
                            Else
                                Distance = Far.h.Dot(Points(Count))
                                If Distance < Radii Then Planes(Count) = 1
                            End If
                        End If
                    End If
                End If
            End If
        Next
        For Count As Integer = 0 To Planes.Length - 1
            If Planes(Count) < 1 Then Return True
        Next
        Return False
    End Function
    ''' <summary>
    ''' Any object that is not a FrustumPlanes, Nothing included, gives False; otherwise the result
    ''' matches the = operator.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If Not TypeOf obj Is FrustumPlanes Then Return False
        Dim Bounds As FrustumPlanes = obj
        If Not (Bounds.Bottom.h = Bottom.h) Then Return False
        If Not (Bounds.Far.h = Far.h) Then Return False
        If Not (Bounds.Left.h = Left.h) Then Return False
        If Not (Bounds.Near.h = Near.h) Then Return False
        If Not (Bounds.Right.h = Right.h) Then Return False
        If Not (Bounds.Top.h = Top.h) Then Return False
        Return True
    End Function
    Overloads Shared Operator =(ByVal Left As FrustumPlanes, ByVal right As FrustumPlanes) As Boolean
        If Not (Left.Bottom.h = right.Bottom.h) Then Return False
        If Not (Left.Far.h = right.Far.h) Then Return False
        If Not (Left.Left.h = right.Left.h) Then Return False
        If Not (Left.Near.h = right.Near.h) Then Return False
        If Not (Left.Right.h = right.Right.h) Then Return False
        If Not (Left.Top.h = right.Top.h) Then Return False
        Return True
    End Operator
    Overloads Shared Operator <>(ByVal Left As FrustumPlanes, ByVal right As FrustumPlanes) As Boolean
        Return Not (Left = right)
    End Operator

    Public Shared Function GetFrustumPlanes(ByVal View As Matrix, ByVal Projection As Matrix, Optional ByVal Normalized As Boolean = True) As FrustumPlanes
        ' The formulas below add and subtract columns of this product, which follows Direct3D's
        ' row-vector order, so View must come first. Each resulting normal points into the
        ' frustum, so points inside give positive Dot values.
        Dim CameraMatrix As Matrix = View * Projection
        Dim Result As FrustumPlanes
        With Result
            With CameraMatrix
                'Left
                Result.Left.A = .M14 + .M11
                Result.Left.B = .M24 + .M21
                Result.Left.C = .M34 + .M31
                Result.Left.D = .M44 + .M41

                ' Right clipping plane 
                Result.Right.A = .M14 - .M11
                Result.Right.B = .M24 - .M21
                Result.Right.C = .M34 - .M31
                Result.Right.D = .M44 - .M41

                ' Top clipping plane 
                Result.Top.A = .M14 - .M12
                Result.Top.B = .M24 - .M22
                Result.Top.C = .M34 - .M32
                Result.Top.D = .M44 - .M42

                ' Bottom clipping plane 
                Result.Bottom.A = .M14 + .M12
                Result.Bottom.B = .M24 + .M22
                Result.Bottom.C = .M34 + .M32
                Result.Bottom.D = .M44 + .M42

                ' Near clipping plane 
                Result.Near.A = .M13
                Result.Near.B = .M23
                Result.Near.C = .M33
                Result.Near.D = .M43

                ' Far clipping plane 
                Result.Far.A = .M14 - .M13
                Result.Far.B = .M24 - .M23
                Result.Far.C = .M34 - .M33
                Result.Far.D = .M44 - .M43
            End With
            ' Returning here skips normalization and leaves each plane scaled by its normal's
            ' length, so sphere-test distances are scaled too.
            If Not Normalized Then Return Result
            .Right.h.Normalize()
            .Left.h.Normalize()
            .Top.h.Normalize()
            .Bottom.h.Normalize()
            .Near.h.Normalize()
            .Far.h.Normalize()
        End With
        Return Result
    End Function
End Structure
