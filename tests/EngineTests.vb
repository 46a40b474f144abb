Imports Xunit
Imports Nimbus

''' <summary>
''' The engine's transform and picking, on a quad it builds and the Core that UIRender starts.
''' </summary>
Public Class EngineTests

    ''' <summary>
    ''' A 2 x 2 quad in the XY plane, facing the default camera.
    ''' </summary>
    Private Shared Function MakeQuad() As Geometry
        Dim Shape As New Quad
        Shape.Width = 2 : Shape.Height = 2 : Shape.Divisions = 1 : Shape.TextureTile = 1
        Shape.Vertical = True : Shape.Color = Color.Green
        Dim Geom As New Geometry
        Geom.Create(Shape)
        Return Geom
    End Function

    <Fact>
    Public Sub PositionScaleAndRotationComposeTheWorld()
        StartCore()
        Dim Geom As Geometry = MakeQuad()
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
    Public Sub MouseOverTheQuadPicksIt()
        Dim Core As Core = StartCore()
        Dim Geom As Geometry = MakeQuad()
        Geom.Scale = New Vector3(1, 1, 1)
        Geom.Update()
        ' The default camera looks from (0, 0, 10) at the origin, so the screen's centre is on the quad.
        Assert.True(Geom.MouseIntersectsGeometry(New Vector3(Core.BackBufferWidth / 2.0F, Core.BackBufferHeight / 2.0F, 0), Core))
        Assert.False(Geom.MouseIntersectsGeometry(New Vector3(1, 1, 0), Core))
    End Sub
End Class
