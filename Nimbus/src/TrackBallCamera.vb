Imports System.ComponentModel
Imports Microsoft.DirectX

''' <summary>
''' Places the camera on a sphere of the given radius around Target, using the horizontal and
''' vertical angles in radians.
''' </summary>
Public Class TrackBallCamera
    Inherits Camera

#Region "Internal Variables"

    ' A new trackball starts at Restore's radius, 5, so it never sits on its target.
    Friend radius As Single = 5, hRadians, vRadians As Single
    Friend Right As Vector3
    Friend Orbit1, OrbitH, OrbitV As Boolean
    Friend OrbitSpeed As Single
    Private Timer As New DateTime

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Gets/Sets the Trackball radius
    ''' </summary>
    <Category("Transformation"), DisplayName("Trackball Radius")> _
    Public Property TrackBallRadius() As Single
        Get
            Return radius
        End Get
        Set(ByVal Value As Single)
            radius = Value
            Me.Transformed = True
        End Set
    End Property

    ''' <summary>
    ''' Gets a boolean indicating if the current camera has been transformed
    ''' </summary>
    <Browsable(False)> Public Overrides ReadOnly Property IsTransformed() As Boolean
        Get
            ' Orbiting always reports a change, so callers keep calling Update and the orbit
            ' advances.
            Return Orbit1 OrElse MyBase.IsTransformed
        End Get
    End Property

#End Region


    ''' <summary>
    ''' Update Camera state
    ''' </summary>
    Public Overrides Sub Update()
        If Not Me.Animated Then
            'The camera is orbiting
            If Orbit1 Then
                ' Scaling by elapsed time keeps orbit speed independent of call rate: OrbitSpeed
                ' 90 over an elapsed 1 turns π/2 radians.
                Dim elapsed As Single = Timer.GetElapsedTime()

                'Orbit left or right?
                If OrbitH Then
                    Rotate(MathAide.DegreeToRadian(OrbitSpeed) * elapsed, 0)
                    Me.Transformed = True
                End If

                'Orbit up or down?
                If OrbitV Then
                    Rotate(0, MathAide.DegreeToRadian(OrbitSpeed) * elapsed)
                    Me.Transformed = True
                End If
            End If

            ' The position is recomputed only on change, but the view matrix is rebuilt every
            ' call.
            If Me.Transformed Then
                UpdatePosition() 'We need to update the Camera position
            End If
            'The Camera is ready to be updated

            'Now let's generate the view matrix.
            ViewMatrix = Matrix.LookAtLH(Position1, Target1, Up1)
            'Update the view internal property
            StrongInternals.CoreReference.View = ViewMatrix
            Me.Transformed = False

            If Me.LensNeedsUpdate Then ApplyLensChanges()

        Else
            MyBase.Update() 'Inherit behavior
        End If
    End Sub

    ''' <summary>
    ''' Internal method: Constants movement updating
    ''' </summary>
    Friend Sub UpdatePosition()

        ' At both angles 0 the offset is (radius, 0, 0); at vRadians π/2 it is (0, radius, 0).
        Position1.X = CSng(radius * Math.Cos(vRadians) * Math.Cos(hRadians))
        Position1.Y = CSng(radius * Math.Sin(vRadians))
        Position1.Z = CSng(radius * Math.Cos(vRadians) * Math.Sin(hRadians))

        ' One period is removed per call, so angles stay within 0 to 2π only while each step is
        ' smaller than 2π.
        hRadians = CSng(IIf(hRadians > MathAide.TwoPI, hRadians - MathAide.TwoPI, hRadians))
        hRadians = CSng(IIf(hRadians < 0, hRadians + MathAide.TwoPI, hRadians))
        vRadians = CSng(IIf(vRadians > MathAide.TwoPI, vRadians - MathAide.TwoPI, vRadians))
        vRadians = CSng(IIf(vRadians < 0, vRadians + MathAide.TwoPI, vRadians))

        'The up values needs to be flipped.
        Up1 = CType(IIf(vRadians > CSng(Math.PI / 2) AndAlso vRadians < CSng(3 * Math.PI / 2), New Vector3(0, -1, 0), New Vector3(0, 1, 0)), Vector3)

        ' The up vector just above is inverted while vRadians lies past the top of the sphere (π/2
        ' to 3π/2). The target offset is added last, so the sphere is centred on Target.
        Position1 += Target1

        Me.Transformed = True
    End Sub

#Region "Public Functions"

    ''' <summary>
    ''' Zoom in/out according to amount
    ''' </summary>
    Public Sub Zoom(ByVal Amount As Single)
        radius += Amount 'Increase the trackball radius
        ' Keeps the camera from collapsing onto the target.
        If radius < 0.01F Then 'Too small: bounding.
            radius = 0.01F
            Target += (Position - Target)
        End If
        UpdatePosition() 'We apply the change
    End Sub

    ''' <summary>
    ''' Rotate Horizontal/Vertical according to Amount
    ''' </summary>
    ''' <param name="Horizontal">Horizontal (left/right) rotation amount</param>
    ''' <param name="Vertical">Vertical (up/down) rotation amount</param>
    Public Sub Rotate(ByVal Horizontal As Single, ByVal Vertical As Single)
        'Let's add it to our current rotation values.
        hRadians += Horizontal
        ' Vertical is not clamped, so the camera can pass over the pole.
        vRadians += Vertical
        'Then we update our camera
        UpdatePosition()
    End Sub

    ''' <summary>
    ''' Starts camera orbiting
    ''' </summary>
    Public Sub Orbit(ByVal Horizontal As Boolean, ByVal Vertical As Boolean, ByVal Speed As Single)
        ' With both directions off, any current orbit settings are kept.
        If Not Horizontal AndAlso Not Vertical Then Return
        If Not Orbit1 Then Timer.GetElapsedTime()
        Orbit1 = True
        OrbitH = Horizontal
        OrbitV = Vertical
        OrbitSpeed = Speed
    End Sub

    ''' <summary>
    ''' Stops orbiting mode
    ''' </summary>
    Public Sub StopOrbiting()
        ' Direction and speed are kept, and the next Orbit call overwrites them.
        Orbit1 = False
    End Sub

    ''' <summary>
    ''' Restore Camera properties
    ''' </summary>
    Public Overrides Sub Restore()
        ' After restore the camera sits at (5, 0, 0) looking at the origin. Transformed is set
        ' again after Update clears it, so callers still see a change.
        MyBase.Restore()
        ' Reset the rotation angles.
        hRadians = 0
        vRadians = 0
        ' Reset the Position and Target
        MyBase.Position = Vector3.Empty
        MyBase.Target = Vector3.Empty
        TrackBallRadius = 5
        ' Now regenerate the camera.
        UpdatePosition()
        Update()
        Me.Transformed = True
    End Sub

#End Region

End Class
