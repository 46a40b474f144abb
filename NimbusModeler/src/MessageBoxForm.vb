' Shows a custom message dialog with OK and Cancel buttons and an animated 3D icon drawn by the
' shared UIRender.Core device. Once the form is shown, a loop keeps redrawing the icon for the
' chosen MessageType until the form starts closing. Button clicks set DialogResult and close the
' form. Hover events pick which of three materials the Exclamation icon uses.
Imports System
Imports System.Windows.Forms
Imports Nimbus
Partial Public Class MessageBoxForm
    Inherits System.Windows.Forms.Form
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    ''' <summary>
    ''' This is set by the closing handler and ends the render loop started when the form is shown.
    ''' </summary>
    Private closing1 As Boolean
    Private Sub MessageBox_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)
        closing1 = True
        e.Cancel = False
    End Sub
    ''' <summary>
    ''' This selects the icon drawn: Exclamation, Information or Critical.
    ''' </summary>
    Public MessageType As MessageType
    'Declaring display stuffs for display outside the Nimbus Engine to make it work
    Public Color As BaseMaterial
    ''' <summary>
    ''' Color is used with no button hovered, Color2 while OK is hovered and Color3 while Cancel is
    ''' hovered; only the Exclamation icon changes material.
    ''' </summary>
    Public Color2 As BaseMaterial
    Public Color3 As BaseMaterial

    Private Sub MessageBox_Shown(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Without a render core there is nothing to draw, so the dialog stays static.
        If UIRender.Core Is Nothing Then
            Exit Sub
        End If
        UiRender1.Refresh()
        UIRender.Core.Begin(BackColor)
        UIRender.Core.Present(UiRender1, Microsoft.DirectX.Direct3D.Filter.None)
        Dim RunningTime As Double
        ' The shared device's camera, shading and culling are saved here and restored after every
        ' frame, so other views keep their own settings.
        Dim ViewMatrix As Matrix = UIRender.Core.View
        Dim Projection As Matrix = UIRender.Core.Projection
        ' A frame interval of 1/60 s, about 0.0167 s.
        Dim FrameInterval As Double = 1 / 60
        Dim SizeD As Boolean
        Dim elapsedTime As Double = UIRender.Core.GetElapsedTime()
        Dim oldshading As ShadingMode = UIRender.Core.ShadingMode
        Dim oldCullMode As Microsoft.DirectX.Direct3D.Cull = UIRender.Core.CullMode
        ' SizeD starts False, so the icon first shrinks until SX reaches 0.8, then grows until it
        ' reaches 1.5.
        RunningTime += elapsedTime

        ' Each material's ambient colour is set to its diffuse colour, so the icon looks evenly
        ' lit under flat shading.
        Color.AmbientColor = Color.DiffuseColor
        Color2.AmbientColor = Color2.DiffuseColor
        Color3.AmbientColor = Color3.DiffuseColor

        Do Until closing1 = True
            ' Time is accumulated, and a frame is drawn only once at least 1/60 s has passed.
            elapsedTime = UIRender.Core.GetElapsedTime()
            RunningTime += elapsedTime
            If RunningTime >= FrameInterval Then
                UIRender.Core.ShadingMode = ShadingMode.Flat
                UIRender.Core.CullMode = Microsoft.DirectX.Direct3D.Cull.CounterClockwise
                ' The camera sits at (0, 0.5, 1.5) looking toward (0, 0, -2); with a field of view
                ' of 0.7853982 and near and far planes of 1 and 5, only a small region around the
                ' icon shows.
                UIRender.Core.View = Matrix.LookAtLH(New Vector3(0, 0.5, 1.5), New Vector3(0, 0, -2), New Vector3(0, 1, 0))
                UIRender.Core.Projection = Matrix.PerspectiveFovLH(0.7853982F, UiRender1.Width / UiRender1.Height, 1, 5)
                UIRender.Core.Begin(BackColor)
                If Me.MessageType = MessageType.Exclamation Then
                    If SizeD Then
                        ' The step is 0.01 plus the last elapsed time: with 0.017 s elapsed, SX
                        ' and Rotation change by 0.027 in this frame.
                        UIMessageBox.Interrogation.SX += (0.01F + elapsedTime)
                        UIMessageBox.Interrogation.Rotation += CSng(0.01F + elapsedTime)

                    Else
                        UIMessageBox.Interrogation.SX -= (0.01F + elapsedTime)
                        UIMessageBox.Interrogation.Rotation -= CSng(0.01F + elapsedTime)

                    End If
                    If UIMessageBox.Interrogation.SX >= 1.5 Then
                        SizeD = False
                    ElseIf UIMessageBox.Interrogation.SX <= 0.8 Then
                        SizeD = True
                    End If
                    ' The value of entering is set by the button hover handlers below.
                    If entering = 1 Then
                        UIMessageBox.Interrogation.Material(0).BaseMaterial = Color2
                    ElseIf entering = 0 Then
                        UIMessageBox.Interrogation.Material(0).BaseMaterial = Color
                    ElseIf entering = 2 Then
                        UIMessageBox.Interrogation.Material(0).BaseMaterial = Color3
                    End If
                    UIMessageBox.Interrogation.Update()
                    UIRender.Core.World = UIMessageBox.Interrogation.World
                    UIMessageBox.Interrogation.Render()
                ElseIf Me.MessageType = MessageType.Information Then
                    If SizeD Then
                        UIMessageBox.Information.SX += (0.01F + elapsedTime)
                        UIMessageBox.Information.Rotation += CSng(0.01F + elapsedTime)
                    Else
                        UIMessageBox.Information.SX -= (0.01F + elapsedTime)
                        UIMessageBox.Information.Rotation -= CSng(0.01F + elapsedTime)
                    End If
                    If UIMessageBox.Information.SX >= 1.5 Then
                        SizeD = False
                    ElseIf UIMessageBox.Information.SX <= 0.8 Then
                        SizeD = True
                    End If
                    UIMessageBox.Information.Update()
                    UIRender.Core.World = UIMessageBox.Information.World
                    UIMessageBox.Information.Render()
                ElseIf Me.MessageType = MessageType.Critical Then
                    If SizeD Then
                        UIMessageBox.Critical.SX += (0.01F + elapsedTime)
                        UIMessageBox.Critical.Rotation += CSng(0.01F + elapsedTime)
                    Else
                        UIMessageBox.Critical.SX -= (0.01F + elapsedTime)
                        UIMessageBox.Critical.Rotation -= CSng(0.01F + elapsedTime)
                    End If
                    If UIMessageBox.Critical.SX >= 1.5 Then
                        SizeD = False
                    ElseIf UIMessageBox.Critical.SX <= 0.8 Then
                        SizeD = True
                    End If
                    UIMessageBox.Critical.Update()
                    UIRender.Core.World = UIMessageBox.Critical.World
                    UIMessageBox.Critical.Render()
                End If

                UIRender.Core.Present(UiRender1, Microsoft.DirectX.Direct3D.Filter.None)
                UIRender.Core.View = ViewMatrix
                UIRender.Core.Projection = Projection
                UIRender.Core.ShadingMode = oldshading
                UIRender.Core.CullMode = oldCullMode
                ' RunningTime is reset after each drawn frame, so the wait for the next frame
                ' starts again from zero.
                RunningTime = 0
            End If
            ' DoEvents keeps the dialog responsive, so clicks, hovers and the closing event can
            ' run inside this loop.
            Application.DoEvents()
        Loop
    End Sub
    ''' <summary>
    ''' 0 means no button is hovered, 1 means OK and 2 means Cancel; leaving either button resets it
    ''' to 0.
    ''' </summary>
    Dim entering As Integer
    Private Sub OK_Button_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.MouseEnter
        entering = 1
    End Sub

    Private Sub OK_Button_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.MouseLeave
        entering = 0
    End Sub

    Private Sub Cancel_Button_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.MouseEnter
        entering = 2
    End Sub

    Private Sub Cancel_Button_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.MouseLeave
        entering = 0
    End Sub

    Private Sub MessageBoxForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub MessageBoxForm_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs)
    End Sub
End Class
