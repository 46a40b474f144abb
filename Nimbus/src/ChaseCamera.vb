' Keeps a camera aimed at a chased object that implements ITransformable. LookLeftRight and Move
' change the eye point, then re-aim at the object's current position through setTarget, which also
' refreshes the Forward and Right directions. Update places the target Distance units along
' Forward and builds the view.
Imports System.Math
Partial Public Class ChaseCamera
    Inherits Camera
    Friend Right As Vector3
    Friend Forward As Vector3
    ''' <summary>
    ''' Distance from the eye along Forward at which Update places the target.
    ''' </summary>
    Friend PosTarDist As Single = 2.5F
    Friend ChasedObject As Object
    ''' <summary>
    ''' Nothing is accepted and leaves no chased object; after that, LookLeftRight, Move and setting
    ''' Target throw when they read its position.
    ''' </summary>
    Public Sub New(ByVal [Object] As Object)
        MyBase.New(CameraType.Chase)
        If [Object] Is Nothing = False Then
            If TypeOf [Object] Is ITransformable = False Then
                Throw New InvalidCastException("[Object] not inherited from BaseObject.")
            End If
            RestoreCamera()
            ChasedObject = [Object]
        End If
    End Sub

    ''' <summary>
    ''' Hides Camera.Target: through a ChaseCamera reference, Target is the chased object. Setting
    ''' it aims once at the object's present position; later movement of the object is picked up
    ''' only by LookLeftRight or Move.
    ''' </summary>
    <System.ComponentModel.Category("Transformation")> _
    Public Property Target() As Object
        Get
            Return ChasedObject
        End Get
        Set(ByVal value As Object)
            ChasedObject = value
            setTarget(CType(value, ITransformable).Position)
        End Set
    End Property

    <System.ComponentModel.Category("Behavior")> _
    Public Property Distance() As Single
        Get
            Return PosTarDist
        End Get
        Set(ByVal value As Single)
            PosTarDist = value
        End Set
    End Property

    Public Sub LookLeftRight(ByVal angle As Single)
        Dim c As Single
        Dim s As Single
        ' Orbits the eye about the vertical axis through the target. Example: with the eye 10
        ' units along +X from the target and an angle of π/2 (s 1, c 0), X becomes 0 and Z becomes
        ' -10.
        s = CSng(Sin(angle))
        c = CSng(Cos(angle))

        Dim oldx As Single
        Dim oldz As Single

        Position1 -= Target1

        oldx = Position1.X
        oldz = Position1.Z
        Position1.X = oldx * c + oldz * s
        Position1.Z = oldx * -s + oldz * c

        Position1 += Target1
        setTarget(CType(ChasedObject, ITransformable).Position)
        Transformed = True
    End Sub

    Public Sub Move(ByVal LeftRight As Single, ByVal ForwardBackward As Single)
        ' A nonzero Single counts as True, so a zero amount skips that axis. Steps use the Forward
        ' and Right from the last setTarget.
        If ForwardBackward Then
            Position1 += Forward * ForwardBackward
            Transformed = True
        End If
        If LeftRight Then
            Position1 += Right * LeftRight
            Transformed = True
        End If
        setTarget(CType(ChasedObject, ITransformable).Position)
    End Sub

    ''' <summary>
    ''' Rotates vec by angle about axis, which must have unit length. Example: axis (0,1,0), angle
    ''' π/2 and vec (1,0,0) give (0,0,1).
    ''' </summary>
    Private Function RotateAroundAxis(ByVal vec As Vector3, ByVal axis As Vector3, ByVal angle As Single) As Vector3
        Dim x As Single = axis.X
        Dim y As Single = axis.Y
        Dim z As Single = axis.Z
        Dim s As Single = CSng(Sin(angle))
        Dim c As Single = CSng(Cos(angle))

        Dim M11 As Single
        M11 = x * x * (1 - c) _
             + c
        Dim M21 As Single
        M21 = x * y * (1 - c) _
             - z * s
        Dim M31 As Single
        M31 = x * z * (1 - c) _
             + y * s

        Dim M12 As Single
        M12 = x * y * (1 - c) _
             + z * s
        Dim M22 As Single
        M22 = y * y * (1 - c) _
             + c
        Dim M32 As Single
        M32 = y * z * (1 - c) _
             - x * s

        Dim M13 As Single
        M13 = x * z * (1 - c) _
             - y * s
        Dim M23 As Single
        M23 = y * z * (1 - c) _
             + x * s
        Dim M33 As Single
        M33 = z * z * (1 - c) _
             + c
        Dim nx As Single = M11 * vec.X _
        + M12 * vec.Y _
        + M13 * vec.Z
        Dim ny As Single = M21 * vec.X _
                 + M22 * vec.Y _
                 + M23 * vec.Z
        Dim nz As Single = M31 * vec.X _
                 + M32 * vec.Y _
                 + M33 * vec.Z
        Dim Ret As New Vector3(nx, ny, nz)
        Return Ret
    End Function

    Public Overrides Sub Update()
        ' Unlike the base Update, this does not rebuild the lens.
        If Animated = False Then
            Target1 = Position1 + (Forward * PosTarDist)
            ViewMatrix = Matrix.LookAtLH( _
                                        Position1, _
                                        Target1, _
                                        Up1)
            StrongInternals.CoreReference.View = ViewMatrix
            Transformed = False
        Else
            MyBase.Update()
        End If
    End Sub

    Private Sub setTarget(ByVal target2 As Vector3)
        Target1 = target2
        ' Forward points from the eye to the target, and Right is Up crossed with Forward. For
        ' example, Up (0,1,0) and Forward (0,0,1) give Right (1,0,0).
        Forward = Target1 - Position1
        Forward.Normalize()
        Right = Vector3.Cross(Up, Forward)
        Right.Normalize()
    End Sub
End Class
