Imports Microsoft.DirectX.Direct3D
Imports Xunit
Imports Nimbus

''' <summary>
''' The engine's own jobs, on the Core that the modeler's UIRender starts.
''' </summary>
Public Class EngineTests

    Private Shared Function MakeBox(ByVal Width As Single, ByVal Height As Single, ByVal Depth As Single) As Geometry
        Dim Shape As New Box
        Shape.Width = Width : Shape.Height = Height : Shape.Depth = Depth
        Shape.Subdivisions = 1 : Shape.TextureTile = 1 : Shape.Color = Color.Green
        Dim Geom As New Geometry
        Geom.Create(Shape)
        Return Geom
    End Function

    <Fact>
    Public Sub BoxAddedToSceneKeepsItsVerticesAndBounds()
        Dim Core As Core = StartCore()
        Assert.True(Core.Initialized)
        Dim Scene As New NimbusScene(Core)
        Scene.AddGeometry(MakeBox(2, 4, 6))
        Dim Geom As Geometry = Scene.Geometry(0)
        Assert.Equal(1, Scene.GeometryCount)
        Assert.Equal(12, Geom.NumberOfFaces)
        Dim Vertices() As CustomVertex.PositionNormalTextured = Nothing
        Geom.GetVertices(Vertices)
        Assert.Equal(Geom.NumberOfVertices, Vertices.Length)
        ' Every vertex is a corner of the box.
        For Each Vertex As CustomVertex.PositionNormalTextured In Vertices
            Assert.Equal(1.0F, Math.Abs(Vertex.X), 3)
            Assert.Equal(2.0F, Math.Abs(Vertex.Y), 3)
            Assert.Equal(3.0F, Math.Abs(Vertex.Z), 3)
        Next
        Assert.Equal(-2.0F, Geom.BoundingBox.Min.Y, 3)
        Assert.Equal(3.0F, Geom.BoundingBox.Max.Z, 3)
    End Sub

    <Fact>
    Public Sub PositionScaleAndRotationComposeTheWorld()
        StartCore()
        Dim Geom As Geometry = MakeBox(2, 2, 2)
        Geom.Position = New Vector3(1, 2, 3)
        Geom.Scale = New Vector3(2, 2, 2)
        Geom.Rotation = New Vector3(0, CSng(Math.PI / 2), 0)
        Geom.Update()
        ' Turned a quarter about Y, (1, 0, 0) goes to (0, 0, -1), then is doubled and moved.
        Dim Moved As Microsoft.DirectX.Vector3 = Microsoft.DirectX.Vector3.TransformCoordinate(New Microsoft.DirectX.Vector3(1, 0, 0), Geom.World)
        Assert.Equal(1.0F, Moved.X, 3)
        Assert.Equal(2.0F, Moved.Y, 3)
        Assert.Equal(1.0F, Moved.Z, 3)
    End Sub

    <Fact>
    Public Sub MouseOverTheBoxPicksIt()
        Dim Core As Core = StartCore()
        Dim Geom As Geometry = MakeBox(2, 2, 2)
        Geom.Position = New Vector3(0, 0, 0)
        Geom.Scale = New Vector3(1, 1, 1)
        Geom.Update()
        ' The default camera looks from (0, 0, 10) at the origin, so the screen's centre is on the box.
        Assert.True(Geom.MouseIntersectsGeometry(New Vector3(Core.BackBufferWidth / 2.0F, Core.BackBufferHeight / 2.0F, 0), Core))
        Assert.False(Geom.MouseIntersectsGeometry(New Vector3(1, 1, 0), Core))
    End Sub
End Class
