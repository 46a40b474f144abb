Imports System.Net
Imports System.Threading
Imports Microsoft.DirectX.Direct3D
Imports Xunit
Imports Nimbus
Imports NimbusModeler

''' <summary>
''' Cameras and their menu, Camera_Assistant and viewport navigation, the View menu's
''' shading and cull modes, the Tools menu and the Help menu, each run through MainForm's items.
''' </summary>
Public Class ViewHelpJobTests

    <Fact>
    Public Sub CameraMenuActivatesSetsLensAndRemovesTheSelectedCamera()
        ' Each test starts the modeler again; Before is how many cameras its scene holds at that
        ' point.
        Dim Main As MainForm = StartModeler()
        Dim Scene = Globals.NimbusScene
        Dim Before As Integer = Scene.CameraCount
        ' Top adds a camera at index Before and the trackball lands at Before + 1. Tree nodes are
        ' taken in the scene's order, which is why the node and Scene.Camera share that index.
        Main.TopCameraToolStripMenuItem.PerformClick()
        Main.TrackBallCameraToolStripMenuItem.PerformClick()

        ' The new trackball chosen in the tree becomes the view; its lens is set and restored, its view restored.
        Main.SelectedObjectTree.SelectedNode = Main.SelectedObjectTree.Nodes("Cameras").Nodes(Before + 1)
        Assert.Equal(NimbusScene.ObjectType.Camera, Scene.SelectedObjectType)
        Main.SetAsCurrentViewToolStripMenuItem.PerformClick()
        Assert.Equal(Before + 1, Scene.SelectedCamera)
        Dim Cam As TrackBallCamera = CType(Scene.Camera(Before + 1), TrackBallCamera)
        Cam.FieldOfView = 1.0F
        Main.UpdateLensChangesToolStripMenuItem.PerformClick()
        ' The assertions read M22 as the cotangent of half the field of view. A lens of 1.0 gives
        ' 1/tan(0.5), about 1.83, and the restored lens is checked against 1/tan(PI/8), about
        ' 2.41, the value for a field of view of PI/4.
        Assert.Equal(1 / Math.Tan(0.5), UIRender.Core.Projection.M22, 3)
        Main.RestoreCameraLensToolStripMenuItem.PerformClick()
        Assert.Equal(1 / Math.Tan(Math.PI / 8), UIRender.Core.Projection.M22, 3)
        ' Zoom changes the trackball's radius, so the next assertion shows Restore Camera putting
        ' the radius back to 5.
        Cam.Zoom(30)
        Main.RestoreCameraToolStripMenuItem.PerformClick()
        Assert.Equal(5.0F, Cam.TrackBallRadius)

        ' Remove asks first: a cancelled question keeps the camera, Delete removes it and the view falls back.
        CloseMessageBoxes(Sub() Main.DeleteCameraToolStripMenuItem.PerformClick())
        ' CloseMessageBoxes only closes the question, without pressing OK, so both added cameras
        ' are still there.
        Assert.Equal(Before + 2, Scene.CameraCount)
        ' Yes presses the modeler's own OK button, which is the Delete answer.
        Answering(Sub() Main.DeleteCameraToolStripMenuItem.PerformClick(), Yes)
        Assert.Equal(Before + 1, Scene.CameraCount)
        Assert.Equal(Scene.CameraCount, Main.SelectedObjectTree.Nodes("Cameras").Nodes.Count)
        ' The deleted view camera was at Before + 1, and the view falls back one place, to the Top
        ' camera at Before.
        Assert.Equal(Before, Scene.SelectedCamera)

        ' A camera below the view's taken out, the view stays on its own camera.
        Main.FrontCameraToolStripMenuItem.PerformClick()
        ' After the deletion the scene holds Before + 1 cameras, so the new Front camera takes
        ' index Before + 1.
        Main.SelectedObjectTree.SelectedNode = Main.SelectedObjectTree.Nodes("Cameras").Nodes(Before + 1)
        Main.SetAsCurrentViewToolStripMenuItem.PerformClick()
        Dim View As Camera = Scene.Camera(Before + 1)
        ' The Top camera below the view is selected and deleted. The view's index then shifts down
        ' by one, so the check compares the camera object with Assert.Same rather than an index.
        Main.SelectedObjectTree.SelectedNode = Main.SelectedObjectTree.Nodes("Cameras").Nodes(Before)
        Answering(Sub() Main.DeleteCameraToolStripMenuItem.PerformClick(), Yes)
        Assert.Same(View, Scene.Camera(Scene.SelectedCamera))
    End Sub

    <Fact>
    Public Sub PresetCamerasLookAlongTheirAxisAndPanInTheirPlane()
        Dim Main As MainForm = StartModeler()
        Dim Scene = Globals.NimbusScene
        ' Items and Sides pair up by index: Sides(i) is where preset i starts, 20 units out along
        ' its axis, from Top at +Y through to Back at +Z.
        Dim Items() As ToolStripMenuItem = {Main.TopCameraToolStripMenuItem, Main.BottomCameraToolStripMenuItem, Main.LeftCameraToolStripMenuItem, Main.RightCameraToolStripMenuItem, Main.FrontCameraToolStripMenuItem, Main.BackCameraToolStripMenuItem}
        Dim Sides() As Vector3 = {New Vector3(0, 20, 0), New Vector3(0, -20, 0), New Vector3(-20, 0, 0), New Vector3(20, 0, 0), New Vector3(0, 0, -20), New Vector3(0, 0, 20)}
        For i As Integer = 0 To Items.Length - 1
            Items(i).PerformClick()
            ' The camera just added is the last node under Cameras.
            Main.SelectedObjectTree.SelectedNode = Main.SelectedObjectTree.Nodes("Cameras").Nodes(Scene.CameraCount - 1)
            Main.SetAsCurrentViewToolStripMenuItem.PerformClick()
            Dim Cam As Camera = Scene.Camera(Scene.SelectedCamera)
            ' The origin lies straight ahead, 20 units away; up on screen is +Z from above or below, +Y from the sides.
            Assert.Equal("0 0 20", Rounded(Microsoft.DirectX.Vector3.TransformCoordinate(New Vector3(0, 0, 0), UIRender.Core.View)))
            ' The first two items, Top and Bottom, look along Y, so screen up for them is +Z. The
            ' side cameras use +Y.
            Dim Up As Vector3 = If(i < 2, New Vector3(0, 0, 1), New Vector3(0, 1, 0))
            ' An up vector one unit above the origin lands at (0, 1, 20) in view space: straight
            ' above the point ahead, at the same depth.
            Assert.Equal("0 1 20", Rounded(Microsoft.DirectX.Vector3.TransformCoordinate(Up, UIRender.Core.View)))

            ' A drag with the space bar held moves position and target together within the view's plane.
            Drag(Main, MouseButtons.Left)
            ' Moved is how far the drag took the camera from its preset position.
            Dim Moved As Vector3 = Cam.Position - Sides(i)
            ' A zero dot product with the axis means the camera stayed in the plane facing it.
            Assert.Equal(0.0F, Vector3.Dot(Moved, Sides(i)), 3)
            ' Exactly two nonzero components show that the diagonal drag moved it along both
            ' screen directions.
            Assert.Equal(2, {Moved.X, Moved.Y, Moved.Z}.Count(Function(c) Math.Abs(c) > 0.001))
            ' Target minus position is still the full 20 units back toward the axis, so the target
            ' moved by the same amount as the position.
            Assert.Equal(Rounded(-Sides(i)), Rounded(Cam.Target - Cam.Position))
        Next
    End Sub

    <Fact>
    Public Sub APresetCameraLooksAlongItsAxisAgainInTheSavedScene()
        Dim Main As MainForm = StartModeler()
        Main.FrontCameraToolStripMenuItem.PerformClick()
        Dim ScenePath As String = IO.Path.Combine(ScratchFolder(), "cameras.ns")
        ' The scene is saved after Front has been added, so the loaded copy's last camera is the
        ' Front camera.
        Globals.NimbusScene.SaveScene(ScenePath)
        Dim Opened As New NimbusScene(UIRender.Core, False, False)
        Opened.LoadScene(ScenePath)
        ' Updating the loaded scene's camera writes its view into the Core that both scenes share.
        Opened.Camera(Opened.CameraCount - 1).Update()
        ' The Front camera looks along Z with +Y up, so the up vector maps to (0, 1, 20) as it did
        ' before saving.
        Assert.Equal("0 1 20", Rounded(Microsoft.DirectX.Vector3.TransformCoordinate(New Vector3(0, 1, 0), UIRender.Core.View)))
        ' Handing the Core back the main scene's view keeps the loaded scene's camera from being
        ' what later code sees.
        Globals.NimbusScene.Camera(Globals.NimbusScene.SelectedCamera).Update()
    End Sub

    ' A diagonal drag in the viewer with the space bar held, as the user steers the active camera.
    Private Shared Sub Drag(ByVal Main As MainForm, ByVal Button As MouseButtons)
        ' Space held down puts the viewer into camera steering for the moves that follow.
        Raise(Main.Viewer, "OnKeyDown", New KeyEventArgs(Keys.Space))
        ' A move with no button gives the starting point and steers nothing.
        Raise(Main.Viewer, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 100, 100, 0))
        ' A 60 by 30 pixel diagonal step with Button held: the left button pans or turns, and the
        ' right walks, depending on the camera.
        Raise(Main.Viewer, "OnMouseMove", New MouseEventArgs(Button, 0, 160, 130, 0))
        Raise(Main.Viewer, "OnKeyUp", New KeyEventArgs(Keys.Space))
    End Sub

    <Fact>
    Public Sub FirstPersonCameraLooksAheadTurnsAndWalksWithTheMouse()
        Dim Main As MainForm = StartModeler()
        Dim Scene = Globals.NimbusScene
        ' Per the check below, the new first person camera stands at (0, 2, 20) looking along -Z.
        Main.FirstPersonCameraToolStripMenuItem.PerformClick()
        Main.SelectedObjectTree.SelectedNode = Main.SelectedObjectTree.Nodes("Cameras").Nodes(Scene.CameraCount - 1)
        Main.SetAsCurrentViewToolStripMenuItem.PerformClick()
        Dim Cam As FirstPersonCamera = CType(Scene.Camera(Scene.SelectedCamera), FirstPersonCamera)
        ' From (0, 2, 20) it looks along -Z, so the point 20 units ahead lies straight in front.
        Assert.Equal("0 0 20", Rounded(Microsoft.DirectX.Vector3.TransformCoordinate(New Vector3(0, 2, 0), UIRender.Core.View)))
        Drag(Main, MouseButtons.Left)
        Dim Ahead As Vector3 = Cam.Target - Cam.Position
        ' The target is kept one unit ahead of the position.
        Assert.Equal(1.0F, Ahead.Length(), 3)
        ' The diagonal drag turns the camera both sideways and up or down.
        Assert.True(Ahead.X <> 0 AndAlso Ahead.Y <> 0)
        Dim Before As Vector3 = Cam.Position
        Drag(Main, MouseButtons.Right)
        ' A zero cross product means the right-button drag walked straight along the direction the
        ' camera was facing.
        Assert.Equal(0.0F, Vector3.Cross(Cam.Position - Before, Ahead).Length(), 3)
        Assert.NotEqual(Before, Cam.Position)
    End Sub

    Private Shared Function Rounded(ByVal V As Microsoft.DirectX.Vector3) As String
        ' Each part is rounded to three places. Adding 0 turns a negative zero into 0, so text
        ' such as "-0" never reaches the comparison.
        Return Math.Round(V.X, 3) + 0 & " " & Math.Round(V.Y, 3) + 0 & " " & Math.Round(V.Z, 3) + 0
    End Function

    <Fact>
    Public Sub RestoreToDefaultLeavesATrackballAroundTheOriginAndAFirstPersonCamera()
        Dim Main As MainForm = StartModeler()
        Dim Scene = Globals.NimbusScene
        ' Top adds a third camera to the start scene's two, so the count before restoring is more
        ' than the two defaults.
        Main.TopCameraToolStripMenuItem.PerformClick()
        ' A closed question keeps every camera; OK leaves the two defaults.
        Dim Count As Integer = Scene.CameraCount
        CloseMessageBoxes(Sub() Main.RestoreToDefaultToolStripMenuItem.PerformClick())
        Assert.Equal(Count, Scene.CameraCount)
        Answering(Sub() Main.RestoreToDefaultToolStripMenuItem.PerformClick(), Yes)
        ' The tree's Cameras branch is rebuilt to match, and the view goes back to the trackball
        ' at index 0.
        Assert.Equal(2, Scene.CameraCount)
        Assert.Equal(2, Main.SelectedObjectTree.Nodes("Cameras").Nodes.Count)
        Assert.Equal(0, Scene.SelectedCamera)
        Dim Track As TrackBallCamera = CType(Scene.Camera(0), TrackBallCamera)
        ' The default trackball sits 5 units from its target, and that target is the origin, as
        ' the view transform puts it 5 ahead.
        Assert.Equal(5.0F, (Track.Position - Track.Target).Length(), 3)
        Assert.Equal("0 0 5", Rounded(Microsoft.DirectX.Vector3.TransformCoordinate(New Vector3(0, 0, 0), UIRender.Core.View)))
        Assert.IsType(Of FirstPersonCamera)(Scene.Camera(1))
    End Sub

    <Fact>
    Public Sub CameraAssistantWheelAndSpaceDragMoveTheActiveCamera()
        Dim Main As MainForm = StartModeler()
        Dim Scene = Globals.NimbusScene
        ' The camera is chosen directly on the scene, without going through the tree or the menu.
        Scene.SelectedCamera = 0 ' the start scene's trackball
        Dim Cam As TrackBallCamera = CType(Scene.Camera(0), TrackBallCamera)
        Dim Distance = Function() (Cam.Position - Cam.Target).Length()

        Dim Start As Single = Distance()
        Main.Camera_Assistant1.Controls.OfType(Of Button)().First(Function(b) b.Text = "Zoom In").PerformClick()
        ' Zoom In scales the distance by 0.8, so a distance of 5 becomes 4.
        Assert.Equal(Start * 0.8F, Distance(), 2)

        Dim Radius As Single = Cam.TrackBallRadius
        ' A wheel delta of 120 is one notch.
        Raise(Main.Viewer, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 100, 100, 120))
        Assert.NotEqual(Radius, Cam.TrackBallRadius)

        Dim Before As Vector3 = Cam.Position
        Drag(Main, MouseButtons.Left)
        Assert.NotEqual(Before, Cam.Position)
    End Sub

    <Fact>
    Public Sub ShadingAndCullModesAreSetOnTheDeviceAndKept()
        Dim Main As MainForm = StartModeler()
        Dim Device As Device = UIRender.Core.Direct3DDevice
        ' Each shading item sets the device's render state and stores the mode in My.Settings. The
        ' settings hold numbers, hence the CType to the enums.
        Main.GouraudWireFrameToolStripMenuItem.PerformClick()
        Assert.Equal(FillMode.WireFrame, Device.RenderState.FillMode)
        Assert.Equal(ShadingMode.GouraudWireFrame, CType(NimbusModeler.My.Settings.ShadingMode, ShadingMode))
        Main.PointsToolStripMenuItem.PerformClick()
        Assert.Equal(FillMode.Point, Device.RenderState.FillMode)
        Assert.Equal(ShadingMode.Points, CType(NimbusModeler.My.Settings.ShadingMode, ShadingMode))
        Main.FlatSolidShadingToolStripMenuItem.PerformClick()
        Assert.Equal(ShadeMode.Flat, Device.RenderState.ShadeMode)
        Assert.Equal(FillMode.Solid, Device.RenderState.FillMode)
        Assert.Equal(ShadingMode.Flat, CType(NimbusModeler.My.Settings.ShadingMode, ShadingMode))
        ' Choosing one shading item clears the check on the others.
        Assert.False(Main.PointsToolStripMenuItem.Checked)
        Main.GouraudSolidStripMenuItem.PerformClick()
        Assert.Equal(ShadeMode.Gouraud, Device.RenderState.ShadeMode)

        Main.CullBackFacesToolStripMenuItem.PerformClick()
        ' Culling counterclockwise faces removes back faces under Direct3D's default clockwise
        ' front winding, and it is saved like the shading mode.
        Assert.Equal(Cull.CounterClockwise, Device.RenderState.CullMode)
        Assert.Equal(Cull.CounterClockwise, CType(NimbusModeler.My.Settings.Cull, Cull))
        Main.CullFrontFacesToolStripMenuItem.PerformClick()
        Assert.Equal(Cull.Clockwise, Device.RenderState.CullMode)
        Assert.False(Main.CullBackFacesToolStripMenuItem.Checked)
        Main.DissableToolStripMenuItem.PerformClick()
        Assert.Equal(Cull.None, Device.RenderState.CullMode)
        Assert.Equal(Cull.None, CType(NimbusModeler.My.Settings.Cull, Cull))
    End Sub

    <Fact>
    Public Sub PreviewClearsWithItsSetBackColorAndTheViewKeepsItsOwn()
        Dim Main As MainForm = StartModeler()
        ' Own is the main view's back color, captured so the preview's color can be shown not to
        ' replace it.
        Dim Own As Color = UIRender.Core.BackColor, Cleared As Integer
        Using Chooser As New Preview
            Answering(Sub() Click(Chooser, "SetBackColor1ToolStripMenuItem_Click"),
                      Sub(Box)
                          ' The colour dialog's form keeps its ColorDialog in a private field
                          ' named owner. Setting that dialog's Color before pressing OK is how the
                          ' choice is made.
                          CType(Box.GetType().GetField("owner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box), ColorDialog).Color = Color.FromArgb(0, 128, 255)
                          Box.Controls.OfType(Of Button)().First(Function(B) B.Text = "OK").PerformClick()
                      End Sub)
        End Using
        Answering(Sub() Click(Main, "PreviewSceneToolStripMenuItem_Click"),
                  Sub(Box)
                      ' While the preview is open, the first pixel of the device's back buffer is
                      ' read as a 32-bit integer.
                      Cleared = CType(UIRender.Core.Direct3DDevice.GetBackBuffer(0, 0, BackBufferType.Mono).LockRectangle(GetType(Integer), LockFlags.ReadOnly, 1), Integer())(0)
                      Box.Close()
                  End Sub)
        ' Masking off the top byte drops alpha and leaves RGB: Color.FromArgb(0, 128, 255) gives
        ' 0x0080FF.
        Assert.Equal(&H80FF, Cleared And &HFFFFFF)
        Assert.Equal(Own, UIRender.Core.BackColor)
    End Sub

    <Fact>
    Public Sub PreviewOrbitStartsFromTheSetAngle()
        Dim Main As MainForm = StartModeler()
        Dim Eye As Nimbus.Vector3
        Answering(Sub() Click(Main, "PreviewSceneToolStripMenuItem_Click"),
                  Sub(Box)
                      ' The preview's private camera field is read while the preview is still
                      ' open.
                      Eye = CType(Box.GetType().GetField("camera", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Box), TrackBallCamera).Position
                      Box.Close()
                  End Sub)
        ' The preview sets the camera 20 away at -89.9 degrees round and 5.7 up, then orbits 0.9 degrees a second.
        Assert.Equal(CSng(20 * Math.Sin(Math.PI * 5.7 / 180)), Eye.Y, 2)
        ' The horizontal reach 20·cos(5.7°) is about 19.90 and lies almost wholly along -Z at the
        ' start angle. The bound of -19.8 leaves room for the slow orbit.
        Assert.True(Eye.Z < -19.8F, "Eye.Z = " & Eye.Z)
    End Sub

    <Fact>
    Public Sub ToolsAndHelpWindowsOpen()
        Dim Main As MainForm = StartModeler()
        Main.RadianToDegreeConverterToolStripMenuItem.PerformClick()
        Dim Converter As Form = Application.OpenForms.OfType(Of DegreeTool)().Single()
        Dim Boxes = Converter.Controls.OfType(Of TextBox)().ToList()
        ' The first text box takes degrees and the second shows radians, so 180 becomes PI.
        Boxes(0).Text = "180"
        Assert.Equal(Math.PI, Double.Parse(Boxes(1).Text), 6)
        ' Text that is not a number in the radians box leaves the degrees box as it was.
        Boxes(1).Text = "not a number"
        Assert.Equal("180", Boxes(0).Text)
        Converter.Close()

        Main.AboutToolStripMenuItem.PerformClick()
        ' The About box is the project's default instance from My.Forms, so it is checked and
        ' closed through that same instance.
        Assert.True(NimbusModeler.My.MyProject.Forms.AboutBox1.Visible)
        NimbusModeler.My.MyProject.Forms.AboutBox1.Close()

        ' Options and Help each show a message box rather than a window. Their texts come back in
        ' the order shown.
        Dim Opened = CloseMessageBoxes(Sub()
                                           Main.OptionsToolStripMenuItem.PerformClick()
                                           Main.NimbusHelpToolStripMenuItem.PerformClick()
                                       End Sub)
        Assert.Equal(New String() {"Options", "Nimbus Help"}, Opened.ToArray())
    End Sub

    ''' <summary>
    ''' Check for Updates asks the update host (here, a server on this machine that the hosts entry
    ''' points updates.example at) for ver.info and compares it with the ver.info beside the program.
    ''' </summary>
    <Fact>
    Public Sub CheckForUpdatesComparesTheServersVersionWithTheLocalOne()
        Dim Main As MainForm = StartModeler()
        ' The local ver.info ships beside the program; the test runner loads the program from a shadow copy.
        Dim Beside As String = NimbusModeler.My.MyProject.Application.Info.DirectoryPath & "/ver.info"
        ' The ver.info found beside the test-loaded assembly is copied to the directory the
        ' modeler reads it from, overwriting any copy there.
        IO.File.Copy(IO.Path.Combine(IO.Path.GetDirectoryName(New Uri(GetType(MainForm).Assembly.CodeBase).LocalPath), "ver.info"), Beside, True)
        Dim Remote As String = ""
        Dim Asked As New List(Of String)
        Dim Server As New HttpListener()
        Server.Prefixes.Add("http://updates.example:80/nimbus/update/")
        Server.Start()
        Dim Serving As New Thread(Sub()
                                      Try
                                          ' Each request has its path recorded and gets Remote as
                                          ' ASCII. Any path not ending in /ver.info gets a 404
                                          ' with an empty body.
                                          While Server.IsListening
                                              ' GetContext blocks until a request arrives.
                                              ' Stopping the listener makes it throw, and the two
                                              ' empty Catch blocks then end the thread quietly.
                                              Dim Context = Server.GetContext()
                                              SyncLock Asked : Asked.Add(Context.Request.Url.AbsolutePath) : End SyncLock
                                              Dim Body = Text.Encoding.ASCII.GetBytes(Remote)
                                              If Not Context.Request.Url.AbsolutePath.EndsWith("/ver.info") Then Context.Response.StatusCode = 404 : Body = New Byte() {}
                                              Context.Response.OutputStream.Write(Body, 0, Body.Length)
                                              Context.Response.Close()
                                          End While
                                      Catch ex As HttpListenerException
                                      Catch ex As ObjectDisposedException
                                      End Try
                                  End Sub) With {.IsBackground = True}
        Serving.Start()
        Try
            ' Remote is four newline-separated lines. This first answer leads to a single box
            ' titled Updates rather than an offer.
            Remote = "Nimbus" & vbLf & "1" & vbLf & "0" & vbLf & "0" & vbLf
            Dim Same = CloseMessageBoxes(Sub() Main.CheckForUpdatesToolStripMenuItem.PerformClick())
            Assert.Equal(New String() {"Updates"}, Same.ToArray())

            ' A newer build is offered; the question is answered No, so nothing is downloaded.
            Remote = "Nimbus" & vbLf & "1" & vbLf & "0" & vbLf & "1" & vbLf
            ' Changing only the last line is enough for the check to treat the server's build as
            ' newer and ask.
            Dim Newer = CloseMessageBoxes(Sub() Main.CheckForUpdatesToolStripMenuItem.PerformClick())
            Assert.Single(Newer)
            Assert.StartsWith("There is a new Update available", Newer(0))
            ' Closing the question without Yes leaves the main window open.
            Assert.True(Main.Visible)

            ' Answered Yes, but the update can't be downloaded: nothing is launched and the modeler stays open.
            Answering(Sub() Main.CheckForUpdatesToolStripMenuItem.PerformClick(),
                      Sub(Box) CType(Inside(Box).First(Function(C) TypeOf C Is Button AndAlso C.Text.Replace("&", "") = "Yes"), Button).PerformClick())
            Assert.True(Main.Visible)
        Finally
            ' Stopping and closing the listener ends the serving thread's wait, even when an
            ' assertion has failed.
            Server.Stop()
            Server.Close()
        End Try
        ' Exactly three requests arrived, all for ver.info, one per check. The download tried
        ' after Yes never reached this listener.
        Assert.Equal(New String() {"/nimbus/update/ver.info", "/nimbus/update/ver.info", "/nimbus/update/ver.info"}, Asked.ToArray())
    End Sub
End Class
