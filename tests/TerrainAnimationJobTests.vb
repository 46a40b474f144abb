Imports System.IO
Imports System.Reflection
Imports Xunit
Imports Nimbus
Imports NimbusModeler

''' <summary>
''' Issues 16 and 17: sculpting a geometry and a terrain with mouse drags, Deform, the bone tool, keys played
''' back through the track bar, and the animation recorded to a video file; each through MainForm's handlers.
''' </summary>
Public Class TerrainAnimationJobTests
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>
    ''' The modeler as My.Application starts it: the panels reach MainForm through its default instance.
    ''' </summary>
    Private Shared Function Modeler() As MainForm
        Dim Main As MainForm = StartModeler()
        NimbusModeler.My.MyProject.Forms.m_MainForm = Main
        Return Main
    End Function

    ''' <summary>Raises a mouse event on the viewer, as the user's mouse does.</summary>
    Private Shared Sub Mouse(ByVal Main As MainForm, ByVal Kind As String, ByVal X As Integer, ByVal Y As Integer, Optional ByVal Button As MouseButtons = MouseButtons.Left)
        GetType(Control).GetMethod("OnMouse" & Kind, Hidden).Invoke(Main.Viewer, New Object() {New MouseEventArgs(Button, 1, X, Y, 0)})
    End Sub

    Private Shared Sub Drag(ByVal Main As MainForm, Optional ByVal Button As MouseButtons = MouseButtons.Left)
        Dim X As Integer = Main.Viewer.ClientRectangle.Width \ 2, Y As Integer = Main.Viewer.ClientRectangle.Height \ 2
        For i As Integer = 0 To 4
            Mouse(Main, "Move", X + i, Y + i, Button)
        Next
    End Sub

    ''' <summary>A sphere made from the creation panel and a click in the viewer, then selected in the tree.</summary>
    Private Shared Function NewSphere(ByVal Main As MainForm) As Nimbus.Geometry
        Main.CreationPannel1.CreateSphereButton.PerformClick()
        Mouse(Main, "Down", Main.Viewer.ClientRectangle.Width \ 2, Main.Viewer.ClientRectangle.Height \ 2)
        Mouse(Main, "Up", Main.Viewer.ClientRectangle.Width \ 2, Main.Viewer.ClientRectangle.Height \ 2)
        Dim Nodes As TreeNodeCollection = Main.SelectedObjectTree.Nodes("Geometries").Nodes
        Main.SelectedObjectTree.SelectedNode = Nodes(Nodes.Count - 1)
        Return Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject)
    End Function

    Private Shared Function Positions(ByVal G As Nimbus.Geometry) As String
        Dim V() As FVFPositionNormalTextured = Nothing
        G.GetVertices(V)
        Return String.Join(";", V.Select(Function(P) P.Position.ToString()))
    End Function

    ''' <summary>
    ''' Runs Work and answers the modal dialogs it opens: a file dialog gets FileName, the video options
    ''' a 64x48 picture of one second.
    ''' </summary>
    Private Shared Sub Answering(ByVal Work As Action, ByVal FileName As String)
        Dim Answer As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler Answer.Tick, Sub()
                                    For Each Box As Form In Application.OpenForms
                                        If Not Box.Modal Then Continue For
                                        Dim Options = TryCast(Box, VideoOptions)
                                        If Options IsNot Nothing Then
                                            Options.CustomSize.Checked = True
                                            Options.SizeWidth.Value = 64
                                            Options.SizeHeight.Value = 48
                                            Options.CheckBox1.Checked = False
                                            Options.NumericUpDown1.Value = 1
                                            Options.Button1.PerformClick()
                                        Else
                                            Dim Controls As New List(Of Control)
                                            Dim Walk As Action(Of Control) = Sub(C)
                                                                                 Controls.Add(C)
                                                                                 For Each Child As Control In C.Controls
                                                                                     Walk(Child)
                                                                                 Next
                                                                             End Sub
                                            Walk(Box)
                                            Controls.First(Function(C) C.GetType() Is GetType(ComboBox) AndAlso Not C.Text.Contains("*")).Text = FileName
                                            Controls.OfType(Of Button)().First(Function(B) B.Text = "Save" OrElse B.Text = "Open").PerformClick()
                                        End If
                                        Exit For
                                    Next
                                End Sub
        Answer.Start()
        Try
            Work()
        Finally
            Answer.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub SculptToolPullsTheGeometryUnderTheDraggedBrush()
        Dim Main As MainForm = Modeler()
        Dim Sphere As Nimbus.Geometry = NewSphere(Main)
        Dim Before As String = Positions(Sphere)
        Main.SculpToolToolStripMenuItem.PerformClick()
        Assert.True(Main.SculptTool.Visible)
        Drag(Main, MouseButtons.None)
        Assert.Equal(Before, Positions(Sphere))
        Drag(Main)
        Assert.NotEqual(Before, Positions(Sphere))
        Main.SculpToolToolStripMenuItem.PerformClick()
        Assert.False(Main.SculptTool.Visible)
        Assert.True(Sphere.Enabled)
    End Sub

    <Fact>
    Public Sub SculptToolRaisesTheTerrainUnderTheDraggedBrush()
        Dim Main As MainForm = Modeler()
        Dim S As MyScene = Globals.NimbusScene
        Main.CreationPannel1.CreateTerrainToolStrip.PerformClick()
        Main.TerrainCreationTool1.FractailOptions.Checked = True
        Dim Picture As String = Path.Combine(ScratchFolder(), "ground.png")
        Using Ground As New Bitmap(8, 8)
            Ground.Save(Picture, Imaging.ImageFormat.Png)
        End Using
        Answering(Sub() Main.TerrainCreationTool1.LoadImage1.PerformClick(), Picture)
        Main.TerrainCreationTool1.Generate.PerformClick()
        Dim Nodes As TreeNodeCollection = Main.SelectedObjectTree.Nodes("Landscapes").Nodes
        Main.SelectedObjectTree.SelectedNode = Nodes(Nodes.Count - 1)
        Dim Land As Nimbus.Terrain = S.Terrain(S.SelectedObject)
        Main.ScoolpTerrainToolStripMenuItem.PerformClick()
        Main.SculptTool.ToolSize.Value = 200
        Drag(Main)
        Main.ScoolpTerrainToolStripMenuItem.PerformClick()
        Dim V = CType(Land.D3DMesh.LockVertexBuffer(GetType(Nimbus.Terrain.TerrainVertices), Microsoft.DirectX.Direct3D.LockFlags.ReadOnly, Land.D3DMesh.NumberVertices), Nimbus.Terrain.TerrainVertices())
        Land.D3DMesh.UnlockVertexBuffer()
        Assert.Contains(V, Function(P) P.Position.Y > 0)
        Assert.False(Main.SculptTool.Visible)
    End Sub

    <Fact>
    Public Sub DeformFoldsTheGeometryFromTheFirstAngleAndZeroRestoresIt()
        Dim Main As MainForm = Modeler()
        Dim Sphere As Nimbus.Geometry = NewSphere(Main)
        Dim Before As String = Positions(Sphere)
        Main.DeformToolStripMenuItem.PerformClick()
        Assert.True(Main.DeformGeometry1.Visible)
        GetType(Control).GetMethod("OnClick", Hidden).Invoke(Main.DeformGeometry1.CheckBox3, New Object() {EventArgs.Empty})
        Main.DeformGeometry1.NumericUpDown1.Value = 30
        Assert.NotEqual(Before, Positions(Sphere))
        Main.DeformGeometry1.NumericUpDown1.Value = 0
        Assert.Equal(Before, Positions(Sphere))
        Main.DeformToolStripMenuItem.PerformClick()
        Assert.False(Main.DeformGeometry1.Visible)
    End Sub

    ''' <summary>A root and two bones made with the bone tool of the creation panel, three clicks in the viewer.</summary>
    Private Shared Sub NewSkeleton(ByVal Main As MainForm)
        Main.CreationPannel1.BoneTool.PerformClick()
        For i As Integer = 0 To 2
            Mouse(Main, "Down", 400 + i * 40, 300)
            Mouse(Main, "Up", 400 + i * 40, 300)
        Next
        Main.CreationPannel1.BoneTool.PerformClick()
    End Sub

    <Fact>
    Public Sub EditSkinWeightsOpensItsOptionsOnTheSkeletonChosenInTheTree()
        Dim Main As MainForm = Modeler()
        NewSkeleton(Main)
        Dim Nodes As TreeNodeCollection = Main.SelectedObjectTree.Nodes("Bones").Nodes
        Main.SelectedObjectTree.SelectedNode = Nodes(Nodes.Count - 1)
        Main.EditAnimationWeightsMenuItem.PerformClick()
        Assert.Equal(CInt(EditingMode.EditAnimationWeights), CInt(Globals.EditMode))
        Assert.True(Main.EditVertexWeightsOptions1.Visible)
        Main.EditAnimationWeightsMenuItem.PerformClick()
        Assert.Equal(CInt(EditingMode.SelectObject), CInt(Globals.EditMode))
    End Sub

    <Fact>
    Public Sub CameraAddKeyStartsTheCameraAnimation()
        Dim Main As MainForm = Modeler()
        Main.SelectedObjectTree.SelectedNode = Main.SelectedObjectTree.Nodes("Cameras").Nodes(0)
        Dim Lens As Nimbus.Camera = Globals.NimbusScene.Camera(Globals.NimbusScene.SelectedObject)
        Main.AddKeyToolStripMenuItem1.PerformClick()
        Assert.Equal("CameraPosition", Lens.Animation.ChildBone.Name)
        Assert.True(Lens.Animation.ChildBone.NumberOfKeys(0) >= 1)
        Assert.Equal(2, Lens.Animation.ChildBone.NumberOfChilds)
    End Sub

    <Fact>
    Public Sub BoneToolMakesASkeletonWhosePositionKeyPlaysBack()
        Dim Main As MainForm = Modeler()
        Dim S As MyScene = Globals.NimbusScene
        Dim Layers As Integer = S.AnimationLayerCount
        NewSkeleton(Main)
        Assert.Equal(Layers + 1, S.AnimationLayerCount)
        Dim Skeleton = CType(S.AnimationLayer(S.AnimationLayerCount - 1), AnimationLayerRoot)
        Assert.Equal(2, Skeleton.ChildBone.NumberOfChilds)
        Assert.Equal(Skeleton.ChildBone.Name, Skeleton.ChildBone.Find("Bone2").Parent.Parent.Name)

        ' The skeleton chosen in the tree, 60 frames at 30 frames a second, the root moved and keyed at frame 30.
        Main.SelectedObjectTree.SelectedNode = Main.SelectedObjectTree.Nodes("Bones").Nodes(Skeleton.Name)
        Main.AnimationController.MaxFrameInput.Text = "60"
        GetType(Control).GetMethod("OnValidating", Hidden).Invoke(Main.AnimationController.MaxFrameInput, New Object() {New ComponentModel.CancelEventArgs()})
        Main.AnimationController.Value = 30
        Dim Root As AnimationFrameLayer = Skeleton.ChildBone
        Dim Start As Nimbus.Vector3 = CType(Root.TransformationMatrix, Nimbus.Matrix).Position
        Root.TransformationMatrix = Microsoft.DirectX.Matrix.Translation(Start.X + 6, Start.Y, Start.Z)
        Main.PositionToolStripMenuItem1.PerformClick()
        Assert.Equal(2, Root.NumberOfKeys(0))
        Assert.False(Root.Key(0, 1).ContainsRotation)

        ' Dragging the track bar to frame 15 plays the root halfway back.
        Main.AnimationController.Value = 15
        GetType(TrackBar).GetMethod("OnScroll", Hidden).Invoke(Main.AnimationController.Track, New Object() {EventArgs.Empty})
        Assert.Equal(0.5, S.CurrentAnimationTime, 3)
        Assert.Equal(Start.X + 3, CType(Root.TransformationMatrix, Nimbus.Matrix).Position.X, 3)
    End Sub

    <Fact>
    Public Sub RecordingWritesOneFrameInEachVideoFpsStepToTheFile()
        Dim Main As MainForm = Modeler()
        Dim Movie As String = Path.Combine(ScratchFolder(), "take.wmv")
        NimbusModeler.My.MySettings.Default.VideoFPS = 5
        ' The save dialog gets the file name, the video options 64x48 and one second.
        Answering(Sub() Main.ToolStripButton1.PerformClick(), Movie)

        Using Reader As New BinaryReader(File.OpenRead(Movie))
            Assert.Equal("WMSTANDIN1", New String(Reader.ReadChars(10)))
            Reader.ReadBytes(16)
            Dim Times As New List(Of Long)
            While Reader.BaseStream.Position < Reader.BaseStream.Length
                Reader.ReadInt32()
                Times.Add(Reader.ReadInt64())
                Reader.ReadInt32()
                Assert.Equal(64 * 48 * 4, Reader.ReadInt32())
                Reader.ReadBytes(64 * 48 * 4)
            End While
            Assert.Equal(New Long() {0, 2000000, 4000000, 6000000, 8000000}, Times.ToArray())
        End Using
    End Sub
End Class
