''' <summary>
''' The camera panel of MainForm's right panel: buttons that move the scene's active camera around
''' its target (orbit left, right, up and down) and toward or away from it (zoom). Each move
''' updates the camera and raises CameraChanged, on which MainForm repaints the viewport.
''' </summary>
Public Class Camera_Assistant
    Inherits NimbusBaseControl

    Public Event CameraChanged()

    ' A button's orbit step, in radians, and its zoom factor on the distance to the target.
    Private Const OrbitStep As Single = CSng(Math.PI / 12)
    Private Const ZoomStep As Single = 0.8F

    Public Sub New()
        MyBase.New()
        AddButton("Orbit Left", 6, 22, -OrbitStep, 0, 1)
        AddButton("Orbit Right", 104, 22, OrbitStep, 0, 1)
        AddButton("Orbit Up", 6, 50, 0, OrbitStep, 1)
        AddButton("Orbit Down", 104, 50, 0, -OrbitStep, 1)
        AddButton("Zoom In", 6, 78, 0, 0, ZoomStep)
        AddButton("Zoom Out", 104, 78, 0, 0, 1 / ZoomStep)
        Me.Size = New Size(205, 174)
    End Sub

    Private Sub AddButton(ByVal Text As String, ByVal X As Integer, ByVal Y As Integer, ByVal Yaw As Single, ByVal Pitch As Single, ByVal Zoom As Single)
        Dim NewButton As New Button
        NewButton.Text = Text
        NewButton.Location = New Point(X, Y)
        NewButton.Size = New Size(94, 23)
        AddHandler NewButton.Click, Sub(sender As Object, e As EventArgs) MoveCamera(Yaw, Pitch, Zoom)
        Me.Controls.Add(NewButton)
    End Sub

    ''' <summary>
    ''' Turns the active camera's position around its target by Yaw (about the vertical axis) and
    ''' Pitch (toward the vertical, kept short of it), and scales its distance by Zoom.
    ''' </summary>
    Private Sub MoveCamera(ByVal Yaw As Single, ByVal Pitch As Single, ByVal Zoom As Single)
        If NimbusScene Is Nothing Then Exit Sub
        Dim Cam As Nimbus.Camera = NimbusScene.Camera(NimbusScene.SelectedCamera)
        If Cam Is Nothing Then Exit Sub
        ' A trackball camera places itself from its radius and angles on Update.
        If TypeOf Cam Is Nimbus.TrackBallCamera Then
            CType(Cam, Nimbus.TrackBallCamera).TrackBallRadius *= Zoom
            CType(Cam, Nimbus.TrackBallCamera).Rotate(Yaw, Pitch)
            Cam.Update()
            RaiseEvent CameraChanged()
            Exit Sub
        End If

        Dim P = Cam.Position
        Dim T = Cam.Target
        Dim OX As Double = P.X - T.X, OY As Double = P.Y - T.Y, OZ As Double = P.Z - T.Z
        Dim Distance As Double = Math.Sqrt(OX * OX + OY * OY + OZ * OZ)
        If Distance <= 0 Then Exit Sub
        Dim Heading As Double = Math.Atan2(OX, OZ) + Yaw
        Dim Elevation As Double = Math.Asin(Math.Max(-1.0, Math.Min(1.0, OY / Distance))) + Pitch
        Elevation = Math.Max(-1.5, Math.Min(1.5, Elevation))
        Distance *= Zoom

        Cam.Position = New Nimbus.Vector3( _
            CSng(T.X + Distance * Math.Cos(Elevation) * Math.Sin(Heading)), _
            CSng(T.Y + Distance * Math.Sin(Elevation)), _
            CSng(T.Z + Distance * Math.Cos(Elevation) * Math.Cos(Heading)))
        Cam.Update()
        RaiseEvent CameraChanged()
    End Sub

End Class
