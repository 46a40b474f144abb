Imports Microsoft.DirectX.Direct3D
Imports Xunit
Imports Nimbus

''' <summary>
''' The engine's Core started as UIRender starts it, and a box the engine builds, kept by a scene.
''' </summary>
Public Class SceneTests

    <Fact>
    Public Sub BoxAddedToSceneKeepsItsVerticesAndBounds()
        Dim Core As Core = StartCore()
        Assert.True(Core.Initialized)
        Dim Shape As New Box
        Shape.Width = 2 : Shape.Height = 4 : Shape.Depth = 6
        Shape.Subdivisions = 1 : Shape.TextureTile = 1 : Shape.Color = Color.Green
        Dim Made As New Geometry
        Made.Create(Shape)
        Dim Scene As New NimbusScene(Core)
        Scene.AddGeometry(Made)
        Assert.Equal(1, Scene.GeometryCount)
        Dim Geom As Geometry = Scene.Geometry(0)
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
End Class
