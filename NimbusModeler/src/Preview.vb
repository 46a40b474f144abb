' Shows the shared Nimbus scene in its own window and lets the user steer a trackball camera with
' the keyboard, a mouse drag and the wheel. The input handlers only change the camera. The Shown
' handler runs the frame loop, calling Organize only when the camera has moved since the last
' frame. Render is hooked onto the core's Render event, so RenderOnDemand calls back into this
' form to draw the scene and the text overlay. The loop ends only when FormClosing sets closing1,
' and the scene is then handed back to the main form.
Imports NimbusModeler.Globals
Imports Nimbus
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX

Public Class Preview


    ''' <summary>
    ''' Set by FormClosing to end the loop in Preview_Shown, and reset on Load so a new loop can
    ''' run.
    ''' </summary>
    Private closing1 As Boolean
    ''' <summary>
    ''' Appended to the overlay text on every frame; F1 switches it between the instructions and
    ''' nothing.
    ''' </summary>
    Friend helptext As String
    Private flips As Integer
    Private camera As New TrackBallCamera
    Private previewSize1 As Size
    Private previewsize2 As Size
    ''' <summary>
    ''' Last mouse position seen, so a drag is measured from the previous move event.
    ''' </summary>
    Private pos As Point
    ''' <summary>
    ''' Pixel offset from pos to the current cursor position.
    ''' </summary>
    Private dif As Point
    
    Public Property FlipsXSecond() As Integer
        Get
            Return flips
        End Get
        Set(ByVal value As Integer)
            flips = value
        End Set
    End Property


    Private Sub Preview_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        closing1 = True
    End Sub

    Private Sub Preview_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = System.Windows.Forms.Keys.Add Then
            camera.Zoom(0.1F)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.Subtract Then
            camera.Zoom(-0.1F)
        End If
        ' This runs for every key, so zooming, arrows and F1 all halt the automatic orbit; F5
        ' restarts it below, after this call.
        camera.StopOrbiting()
        If e.KeyCode = System.Windows.Forms.Keys.Left Then
            camera.Rotate(MathAide.DegreeToRadian(1), 0)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.Right Then
            camera.Rotate(MathAide.DegreeToRadian(-1), 0)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.Up Then
            camera.Rotate(0, MathAide.DegreeToRadian(-1))
        ElseIf e.KeyCode = System.Windows.Forms.Keys.Down Then
            camera.Rotate(0, MathAide.DegreeToRadian(1))
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F5 Then
            ' Restarts the orbit begun in Preview_Shown, passing -0.8 where Preview_Shown passes
            ' -0.9.
            camera.Orbit(True, False, -0.8F)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F1 Then
            If helptext = "" Then
                ' The leading line break makes the instructions start on their own line after the
                ' "Press F1" line of the overlay.
                helptext = vbCrLf + _
                                "To rotate the camera use the arrow keys." + vbCrLf + _
                            "You can zoom in or out using the add or substract keys." + vbCrLf + _
                            "To move forward/bacward use the mouse wheel."
            Else
                helptext = ""
            End If
        End If
    End Sub

    Private Sub Preview_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        closing1 = False
    End Sub

    Private Sub Preview_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        If e.Button = System.Windows.Forms.MouseButtons.Left Then
            camera.StopOrbiting()
            ' Example: dragging 40 px to the left gives dif.X = 40.
            dif = pos - e.Location
            ' The angle in degrees is pixels divided by TrackBallRadius, so with the radius of 20
            ' set in Preview_Shown the 40 px drag rotates by -2 degrees, or one degree for every
            ' 20 px.
            camera.Rotate(-MathAide.DegreeToRadian(dif.X / camera.TrackBallRadius), MathAide.DegreeToRadian(dif.Y / camera.TrackBallRadius))
        End If
        ' Updated even when no button is held, so a new drag does not jump by the distance moved
        ' since the last drag.
        pos = e.Location
    End Sub

    Private Sub Preview_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel
        If e.Delta <> 0 Then
            camera.StopOrbiting()
            ' The target moves along the view direction by Delta/100 units, so a wheel step of 120
            ' moves it 1.2 units, forward for positive Delta.
            camera.Target += camera.CameraView.Forward * (e.Delta * 0.01F)
        End If
    End Sub

    Private Sub Preview_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps the lens ratio matched to the client area; as in Preview_Shown, it is applied
        ' through ApplyLensChanges.
        camera.AspectRatio = Me.ClientRectangle.Width / Me.ClientRectangle.Height
        camera.ApplyLensChanges()
    End Sub

    ''' <summary>
    ''' Runs its own render loop inside the Shown handler and returns only after the form starts
    ''' closing. The core view, projection, shading and cull mode, back colour and the line grid are
    ''' shared with the main scene. They are saved here and restored after the loop, so anything
    ''' else changed here must be restored as well. The preview clears with PreviewBackColor.
    ''' </summary>
    Private Sub Preview_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        ' Stays False for the whole render loop and is set back to True only after the shared
        ' state is restored.
        MainForm.Created1 = False
        Me.Focus()

        Dim SaveView As Nimbus.Matrix = Globals.NimbusScene.Core.View
        Dim SaveProjection As Nimbus.Matrix = Globals.NimbusScene.Core.Projection
        Dim SaveShadingMode As ShadingMode = Globals.NimbusScene.Core.ShadingMode
        Dim SaveCullMode As Cull = Globals.NimbusScene.Core.CullMode
        Dim SaveBackColor As Color = Globals.NimbusScene.Core.BackColor

        ' Hidden only while previewing; the loop's end turns it back on.
        Globals.NimbusScene.LineGrid(0).Enabled = False

        camera.AspectRatio = Me.ClientRectangle.Width / Me.ClientRectangle.Height
        camera.FieldOfView = MathAide.DegreeToRadian(45)
        camera.NearView = 0.5
        camera.FarView = 20000
        camera.TrackBallRadius = 20
        ' Starting angles of -89.9 and 5.7 degrees, applied before the lens and the first Update.
        camera.Rotate(MathAide.DegreeToRadian(-89.9), MathAide.DegreeToRadian(5.7))
        camera.ApplyLensChanges()
        camera.Update()
        ' The automatic orbit starts straight away; Update is called again so the first frame
        ' reflects it.
        camera.Orbit(True, False, -0.9F)
        camera.Update()

        ' Culling is changed for the preview only; the value saved above is restored after the
        ' loop.
        Globals.NimbusScene.Core.CullMode = Microsoft.DirectX.Direct3D.Cull.Counterclockwise
        ' Removed after the loop, so this form's Render is called only while the preview is
        ' running.
        AddHandler Globals.NimbusScene.Core.Render, AddressOf Render
        Dim TimeElapsed As Single
        While Not closing1
            TimeElapsed = Globals.NimbusScene.Core.GetElapsedTime()
            ' Reapplied every frame, so a colour picked from the menu shows on the next frame.
            Globals.NimbusScene.Core.BackColor = My.Settings.PreviewBackColor
            If camera.IsTransformed Then
                camera.Update()
                Globals.NimbusScene.Organize(camera)
            End If
            Globals.NimbusScene.Core.RenderOnDemand(Me, TimeElapsed)
            ' Pumps window messages, so input handlers and FormClosing can run inside this loop;
            ' closing1 is set only this way.
            Application.DoEvents()
        End While
        Globals.NimbusScene.LineGrid(0).Enabled = True
        RemoveHandler Globals.NimbusScene.Core.Render, AddressOf Render
        Globals.NimbusScene.Core.View = SaveView
        Globals.NimbusScene.Core.Projection = SaveProjection
        Globals.NimbusScene.Core.ShadingMode = SaveShadingMode
        Globals.NimbusScene.Core.CullMode = SaveCullMode
        Globals.NimbusScene.Core.BackColor = SaveBackColor

        MainForm.Created1 = True

    End Sub

    Public Sub Render(ByVal ElapsedTime As Double)

        Globals.NimbusScene.Render(camera, ElapsedTime)

        ' The overlay is drawn in black at (10, 10) after the scene, with the help text at its
        ' end.
        Globals.NimbusScene.Core.WriteLine("Preset Render Rate: " + Globals.NimbusScene.Core.GetRenderingFPS.ToString + _
                            vbCrLf + "Back Buffer Weidth and Height: " + Nimbus.UIRender.Core.BackBufferWidth.ToString + " X " + Nimbus.UIRender.Core.BackBufferHeight.ToString + _
                            vbCrLf + "Press F1 For Keyboard Instruccions." + helptext, _
                            10, _
                            10, _
                            Color.Black)
    End Sub

    Private Sub SetBackColor1ToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetBackColorToolStripMenuItem.Click
        Dim colorDialog As ColorDialog = New ColorDialog()
        ' The dialog opens on the current colour, and the setting is changed and saved only when
        ' OK is chosen.
        colorDialog.Color = My.Settings.PreviewBackColor
        Dim dresult As DialogResult = colorDialog.ShowDialog()
        If dresult = DialogResult.OK Then
            My.Settings.PreviewBackColor = colorDialog.Color
            My.Settings.Save()
        End If
        colorDialog.Dispose()
        colorDialog = Nothing
    End Sub

End Class
