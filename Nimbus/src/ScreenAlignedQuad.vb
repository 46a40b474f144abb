' Holds a full-screen textured quad in two vertex forms and draws one of them: untransformed
' corners spanning -1 to 1, and pretransformed corners in back-buffer pixels. ScreenSpaceVertices
' picks which array Render submits, and each corner property writes the same position into both
' arrays. Render reads a set of render states, turns off depth writes, lighting, clipping, fog,
' vertex color and texture wrapping, draws two indexed triangles, then writes the saved states
' back. The constructor reads the back-buffer size once, so the pixel quad does not follow later
' size changes.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Public Class ScreenAlignedQuad
    Implements IDisposable

    Public Sub New()
        ' Without a core the arrays keep their default zeroed vertices, so the quad is degenerate
        ' until its corners are set.
        If StrongInternals.CoreReference Is Nothing Then Exit Sub
        Dim w, h As Single
        w = StrongInternals.CoreReference.BackBufferWidth
        h = StrongInternals.CoreReference.BackBufferHeight
        ' Texture v runs opposite to y: the corner at y = -1 pairs with v = 1 and y = 1 pairs with
        ' v = 0, so texture row 0 maps to y = 1.
        Quad(0) = New FVFPositionTextured8(New Vector3(-1, -1, 0.0F), 0, 1)
        Quad(1) = New FVFPositionTextured8(New Vector3(-1, 1, 0.0F), 0, 0)
        Quad(2) = New FVFPositionTextured8(New Vector3(1, 1, 0.0F), 1, 0)
        Quad(3) = New FVFPositionTextured8(New Vector3(1, -1, 0.0F), 1, 1)

        ' Shifting every corner by half a pixel lines texel centers up with pixel centers under
        ' Direct3D 9 rasterization; for a 640-wide buffer, x spans -0.5 to 639.5.
        Quad2(0) = New FVFTransformedTextured(New Vector4(-0.5, -0.5, 0, 1), 0, 0)
        Quad2(1) = New FVFTransformedTextured(New Vector4(w - 0.5, -0.5, 0, 1), 1, 0)
        Quad2(2) = New FVFTransformedTextured(New Vector4(-0.5, h - 0.5, 0, 1), 0, 1)
        Quad2(3) = New FVFTransformedTextured(New Vector4(w - 0.5, h - 0.5, 0, 1), 1, 1)
    End Sub

    Public Property ScreenSpaceVertices() As Boolean
        Get
            Return TransformedVertices
        End Get
        Set(ByVal value As Boolean)
            TransformedVertices = value
        End Set
    End Property
    Public Property TopLeft() As Vector3
        Get
            Return Quad(0).Position
        End Get
        Set(ByVal value As Vector3)
            ' The pixel-space copy keeps its existing W, which is 1 from the constructor, so only
            ' X, Y and Z change in both arrays.
            Quad(0).Position = value
            Quad2(0).Position = New Vector4(value.X, value.Y, value.Z, Quad2(0).Position.W)
        End Set
    End Property
    Public Property TopRight() As Vector3
        Get
            Return Quad(1).Position
        End Get
        Set(ByVal value As Vector3)
            Quad(1).Position = value
            Quad2(1).Position = New Vector4(value.X, value.Y, value.Z, Quad2(1).Position.W)
        End Set
    End Property
    Public Property BottomLeft() As Vector3
        Get
            Return Quad(2).Position
        End Get
        Set(ByVal value As Vector3)
            Quad(2).Position = value
            Quad2(2).Position = New Vector4(value.X, value.Y, value.Z, Quad2(2).Position.W)
        End Set
    End Property
    Public Property BottomRight() As Vector3
        Get
            Return Quad(3).Position
        End Get
        Set(ByVal value As Vector3)
            Quad(3).Position = value
            Quad2(3).Position = New Vector4(value.X, value.Y, value.Z, Quad2(3).Position.W)
        End Set
    End Property

    Public Sub Render()
        ' Each state changed below is read first so the same value can be written back after the
        ' draw; alpha blending is only saved and restored, not changed, so the caller's blend
        ' setting applies to the quad.
        Dim zw As Boolean = StrongInternals.CoreReference.RenderManager.ZWriteEnable
        Dim lit As Boolean = StrongInternals.CoreReference.RenderManager.Lighting
        Dim ab As Boolean = StrongInternals.CoreReference.RenderManager.AlphaBlendEnable
        Dim pv As Boolean = StrongInternals.CoreReference.RenderManager.ColorVertex
        StrongInternals.CoreReference.RenderManager.ColorVertex = False
        StrongInternals.CoreReference.RenderManager.ZWriteEnable = False
        ' A fresh default Material replaces the device's current one and is not put back
        ' afterwards.
        StrongInternals.CoreReference.Direct3DDevice.Material = New Direct3D.Material
        StrongInternals.CoreReference.RenderManager.Lighting = False
        Dim clip As Boolean = StrongInternals.CoreReference.RenderManager.Clipping
        StrongInternals.CoreReference.RenderManager.Clipping = False
        Dim fog As Boolean = StrongInternals.CoreReference.RenderManager.FogEnabled
        StrongInternals.CoreReference.RenderManager.FogEnabled = False
        Dim os As WrapCoordinates = StrongInternals.CoreReference.RenderManager.Wrap0
        StrongInternals.CoreReference.RenderManager.Wrap0 = WrapCoordinates.Disabled

        If TransformedVertices Then
            ' Transformed marks the coordinates as already in pixels, so no matrices apply; the
            ' flags must match the FVFTransformedTextured layout of Quad2.
            StrongInternals.CoreReference.DeviceVar.VertexFormat = VertexFormats.Transformed Or VertexFormats.Texture1
            ' Arguments are lowest vertex index 0, four vertices, two triangles and 16-bit
            ' indices.
            StrongInternals.CoreReference.DeviceVar.DrawIndexedUserPrimitives(PrimitiveType.TriangleList, 0, Quad2.Length, 2, QuadIndices2, True, Quad2)
        Else
            StrongInternals.CoreReference.DeviceVar.VertexFormat = VertexFormats.Position Or VertexFormats.Texture8
            StrongInternals.CoreReference.DeviceVar.DrawIndexedUserPrimitives(PrimitiveType.TriangleList, 0, Quad.Length, 2, QuadIndices, True, Quad)
        End If
        StrongInternals.CoreReference.RenderManager.ZWriteEnable = zw
        StrongInternals.CoreReference.RenderManager.Clipping = clip
        StrongInternals.CoreReference.RenderManager.Lighting = lit
        StrongInternals.CoreReference.RenderManager.AlphaBlendEnable = ab
        StrongInternals.CoreReference.RenderManager.FogEnabled = fog
        StrongInternals.CoreReference.RenderManager.Wrap0 = os
        StrongInternals.CoreReference.RenderManager.ColorVertex = pv
    End Sub

    Private disposedValue As Boolean        ' To detect redundant calls
    ''' <summary>
    ''' An upper bound of 3 gives each array four vertices, and Friend lets other types in the
    ''' assembly write vertices directly.
    ''' </summary>
    Friend Quad(3) As FVFPositionTextured8
    Friend Quad2(3) As FVFTransformedTextured
    ''' <summary>
    ''' Triangles (0,1,2) and (3,0,2) share the diagonal from vertex 0 at (-1,-1) to vertex 2 at
    ''' (1,1).
    ''' </summary>
    Private QuadIndices() As Short = {0, 1, 2, 3, 0, 2}
    ' Quad2 is ordered top-left, top-right, bottom-left, bottom-right, so its triangles
    ' share the top-right to bottom-left diagonal.
    Private QuadIndices2() As Short = {0, 1, 2, 2, 1, 3}
    ''' <summary>
    ''' False by default, so Render uses the untransformed Quad until ScreenSpaceVertices is set.
    ''' </summary>
    Private TransformedVertices As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Only the Quad reference is dropped; Quad2 and both index arrays stay, and
                ' disposedValue becomes True even when disposing is False.
                Quad = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
