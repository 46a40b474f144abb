Imports System.ComponentModel
Imports Microsoft.DirectX

''' <summary>
''' Keeps its own Forward, Right and up2 axes; Update places the target one Forward step ahead of
''' the position.
''' </summary>
Public Class FirstPersonCamera
    Inherits Camera

#Region "Internal Variables"

    ' A new camera turns and walks from the default view: toward -Z, with Y up and -X on its right.
    Friend Right As Vector3 = New Vector3(-1, 0, 0)
    Friend Forward As Vector3 = New Vector3(0, 0, -1)
    Friend up2 As Vector3 = New Vector3(0, 1, 0)

#End Region

#Region "Public Properties"

    <Category("Transformation")> Public Overrides Property Position() As Vector3
        Get
            Return MyBase.Position
        End Get
        Set(ByVal Value As Vector3)
            MyBase.Position = Value
        End Set
    End Property

    <Category("Transformation")> Public Overrides Property Target() As Vector3
        Get
            Return MyBase.Target
        End Get
        Set(ByVal Value As Vector3)
            MyBase.Target = Value
        End Set
    End Property

#End Region


#Region "Public Methods"

    ''' <summary>
    ''' Rotates & Updates Camera Up or Down (Pitch)
    ''' </summary>
    ''' <param name="angle">Angle of rotation in radians</param>
    Public Sub LookUpDown(ByVal angle As Single)
        ' Pitch turns Forward around Right, so Right stays unchanged.
        Forward = rotateAroundAxis(Forward, Right, angle)
        ' Rebuilding up2 from the new Forward keeps it perpendicular to both Forward and Right.
        up2 = Vector3.Cross(Forward, Right)
        Me.Transformed = True
    End Sub

    ''' <summary>
    ''' Rotates & Updates Camera Right or Left (heading)
    ''' </summary>
    ''' <param name="angle">Angle of rotation in radians</param>
    Public Sub LookLeftRight(ByVal angle As Single)
        Dim sin, cos, t As Single

        sin = CSng(Math.Sin(angle))
        cos = CSng(Math.Cos(angle))

        ' Turns each axis around world Y, so Y parts stay unchanged; t keeps the old X because X
        ' is overwritten before Z uses it. With angle π/2, Forward (0,0,1) becomes (1,0,0).
        t = Forward.X
        Forward.X = t * cos + Forward.Z * sin
        Forward.Z = t * -sin + Forward.Z * cos

        t = up2.X
        up2.X = t * cos + up2.Z * sin
        up2.Z = t * -sin + up2.Z * cos

        t = Right.X
        Right.X = t * cos + Right.Z * sin
        Right.Z = t * -sin + Right.Z * cos

        Me.Transformed = True
    End Sub

    ''' <summary>
    ''' Moves the Camera
    ''' </summary>
    ''' <param name="LeftRight">Speed(and direction) to move along the right vector</param>
    ''' <param name="ForwardBackward">Speed(and direction) to move along the forward vector</param>
    ''' <param name="UpDown">Speed(and direction) to move along the up vector</param>
    ''' <remarks>type negative numbers to move the camera in the inverse</remarks>
    Public Sub Move(ByVal LeftRight As Single, ByVal ForwardBackward As Single, ByVal UpDown As Single)
        ' A Single used as a condition is True only when nonzero, so a zero amount neither moves
        ' nor marks the camera transformed.
        If ForwardBackward Then
            Position1 += Forward * ForwardBackward
            Me.Transformed = True
        End If

        If LeftRight Then
            Position1 += Right * LeftRight
            Me.Transformed = True
        End If

        If UpDown Then
            Position1 += up2 * UpDown
            Me.Transformed = True
        End If

    End Sub

#End Region

#Region "Private Helper Methods"

    ''' <summary>
    ''' Rotates a vector around an axis with a given angle
    ''' </summary>
    Private Shared Function rotateAroundAxis(ByVal vec As Vector3, ByVal axis As Vector3, _
                                             ByVal angle As Single) As Vector3

        ' Axis-angle rotation matrix; it assumes a unit-length axis. With angle 0 (cos 1, sin 0)
        ' every off-diagonal term drops and vec comes back unchanged.
        Dim C As Single = axis.X, B As Single = axis.Y, C2 As Single = axis.Z
        Dim sin, cos As Single
        sin = CSng(Math.Sin(angle))
        cos = CSng(Math.Cos(angle))

        Dim qx As Single = (C * C * (1 - cos) + cos) * vec.X + _
                           (C * B * (1 - cos) + C2 * sin) * vec.Y + _
                           (C * C2 * (1 - cos) - B * sin) * vec.Z
        Dim qy As Single = (C * B * (1 - cos) - C2 * sin) * vec.X + _
                           (B * B * (1 - cos) + cos) * vec.Y + _
                           (B * C2 * (1 - cos) + C * sin) * vec.Z
        Dim qz As Single = (C * C2 * (1 - cos) + B * sin) * vec.X + _
                           (B * C2 * (1 - cos) - C * sin) * vec.Y + _
                           (C2 * C2 * (1 - cos) + cos) * vec.Z

        Return New Vector3(qx, qy, qz)
    End Function

#End Region

#Region "Update Method"

    ''' <summary>
    ''' Updates camera properties if needed
    ''' </summary>
    Public Overrides Sub Update()
        If Not Me.Animated Then 'Normal, no animation
            ' The view matrix is rebuilt on every call, whether or not the camera was transformed.
            Me.Target1 = Position1 + Forward
            'Now let's generate the view matrix.
            ViewMatrix = Matrix.LookAtLH(Position1, Target1, Up1)
            'Update the view internal property
            StrongInternals.CoreReference.View = ViewMatrix
            Me.Transformed = False
        Else
            ' While animated, the base class drives the camera and these axes are not used.
            MyBase.Update() 'Inherit behavior
        End If
    End Sub

#End Region

End Class
