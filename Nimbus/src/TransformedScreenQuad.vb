Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Runtime.InteropServices
Imports Nimbus.Texture
''' <summary>
''' Represents a Transformed Screen Quad used for Rendering Offscreen. Also used in post-processing sections of the pipeline
''' </summary>
Public Class TransformedScreenQuad
  Implements IDisposable
#Region "Enums"
  ''' <summary>
  ''' Enumerates a rendering path in Nimbus
  ''' </summary>
  Public Enum PostProcessingMethod
    ''' <summary>
    ''' Indicates that the Default Nimbus pipeline will be used for rendering/ presenting
    ''' </summary>
    None = 0
    ''' <summary>
    ''' Indicates that the Pipeline goes through Nimbus PostProcessor before presenting the Texture
    ''' </summary>
    UserDefined = 1
  End Enum
#End Region 'Enums
#Region "Private Members"
  Friend Texture As Texture
  Private Declaration As Microsoft.DirectX.Direct3D.VertexDeclaration
  Private Declaration1 As Direct3D.VertexDeclaration
  Friend Quad() As FVFTransformedTextured8AllComponents = New FVFTransformedTextured8AllComponents(3) {}
  ''' <summary>
  ''' Two triangles, (0,1,2) and (1,3,2), share the 1-2 diagonal and have the same winding, so a
  ''' cull mode removes both or neither.
  ''' </summary>
  Private RenderTargetIndices() As Short = New Short() {0, 1, 2, 1, 3, 2}
  Friend AlphaBlend As Boolean
  Friend Clipping As Boolean
  Friend ZEnabled As Boolean
  Friend Zwrite As Boolean
  Friend Lighting As Boolean
  Friend shadingMode As ShadingMode
  Friend Cull As Direct3D.Cull
#End Region 'Private members
#Region "Constructor"
  'An alternative is to use 0 and 1 instead of 0 and BackBufferWidth respectively
  Friend Sub New()
    ' The back buffer size is read only here, so the quad and texture keep their size if the
    ' back buffer later changes.
    Dim Width As Single = StrongInternals.CoreReference.BackBufferWidth
    Dim Height As Single = StrongInternals.CoreReference.BackBufferHeight
    ' Direct3D 9 maps texel centres to pixel centres with a half-pixel offset, so the corners
    ' are shifted by -0.5 for a 1:1 texel-to-pixel match. For an 800x600 back buffer the
    ' top-right corner is (799.5, -0.5). W is 1 because the positions are already transformed.
    Quad = New FVFTransformedTextured8AllComponents() { _
      New FVFTransformedTextured8AllComponents(New Vector4(-0.5F, -0.5F, 0.0F, 1.0F), 0.0F, 0.0F), _
      New FVFTransformedTextured8AllComponents(New Vector4(Width - 0.5F, -0.5F, 0.0F, 1.0F), 1.0F, 0.0F), _
      New FVFTransformedTextured8AllComponents(New Vector4(-0.5F, Height - 0.5F, 0.0F, 1.0F), 0.0F, 1.0F), _
      New FVFTransformedTextured8AllComponents(New Vector4(Width - 0.5F, Height - 0.5F, 0.0F, 1.0F), 1.0F, 1.0F)}

    ' The render target matches the back buffer in format and size and has one level.
    ' Usage.RenderTarget requires Pool.Default, whose resources are lost on a device reset.
    Texture = Nimbus.Texture.InitializeEmptyTexture(StrongInternals.CoreReference.Direct3DDevice.PresentationParameters.BackBufferFormat, StrongInternals.CoreReference.BackBufferWidth, StrongInternals.CoreReference.BackBufferHeight, 1, Direct3D.Usage.RenderTarget, Direct3D.Pool.Default, ("Unknamed"))
    ' Linear filtering matters once the corners are moved or scaled away from a 1:1 pixel
    ' mapping.
    Texture.TextureStage.MinFilter = TextureFilter.Linear
    Texture.TextureStage.MipFilter = TextureFilter.Linear
    Texture.TextureStage.MagFilter = TextureFilter.Linear

    ' The declaration is built once here, and Render binds it on every call because other draws
    ' may replace the device declaration.
    Declaration = New Direct3D.VertexDeclaration(StrongInternals.CoreReference.Direct3DDevice, FVFTransformedTextured8AllComponents.dec)
  End Sub
#End Region 'Constructor
#Region "Public Property"
  ''' <summary>
  ''' Represents the Scene in the Filter
  ''' </summary>
  Public ReadOnly Property Scene() As Texture
    Get
      If Texture Is Nothing Then
        Return Nothing
      Else
        Return Texture
      End If
    End Get
  End Property
  ''' <summary>
  ''' Represents the Top Left Corner of the Quad
  ''' </summary>
  Public Property TopLeft() As Vector4
    Get
      ' Quad is an array of structures, so assigning Position through an index changes the
      ' stored vertex. Texture coordinates stay the same when a corner moves.
      Return Quad(0).Position
    End Get
    Set(ByVal value As Vector4)
      Quad(0).Position = value
    End Set
  End Property
  ''' <summary>
  ''' Represents the Top Right Corner of the Quad
  ''' </summary>
  Public Property TopRight() As Vector4
    Get
      Return Quad(1).Position
    End Get
    Set(ByVal value As Vector4)
      Quad(1).Position = value
    End Set
  End Property
  ''' <summary>
  ''' Represents the Bottom Left Corner of the Quad
  ''' </summary>
  Public Property BottomLeft() As Vector4
    Get
      Return Quad(2).Position
    End Get
    Set(ByVal value As Vector4)
      Quad(2).Position = value
    End Set
  End Property
  ''' <summary>
  ''' Represents the Bottom Right Corner of the Quad
  ''' </summary>
  Public Property BottomRight() As Vector4
    Get
      Return Quad(3).Position
    End Get
    Set(ByVal value As Vector4)
      Quad(3).Position = value
    End Set
  End Property
#End Region 'Public Property
#Region "Public Methods"
  ''' <summary>
  ''' Renders this instance of the TSQ
  ''' </summary>
  ''' <remarks>Probably need to release out the render target for the sake of efficiency</remarks>
  Public Sub Render(ByVal AutoSetRenderStates As Boolean)
    If AutoSetRenderStates Then

      ' Each state changed below is saved first and restored after the draw. If the draw throws,
      ' the saved states are not restored.
      Dim PreviousZWrite As Boolean = StrongInternals.CoreReference.RenderManager.ZWriteEnable
      Dim PreviousLighting As Boolean = StrongInternals.CoreReference.RenderManager.Lighting
      Dim PreviousAlphaBlending As Boolean = StrongInternals.CoreReference.RenderManager.AlphaBlendEnable
      Dim PreviousColorVertex As Boolean = StrongInternals.CoreReference.RenderManager.ColorVertex
      StrongInternals.CoreReference.RenderManager.ColorVertex = False
      ' Depth writes, lighting, clipping, fog and texture wrap are turned off. This stops the
      ' screen-space quad from writing depth, being lit or fogged, being clipped, or wrapping
      ' samples across the 0..1 edges.
      StrongInternals.CoreReference.RenderManager.ZWriteEnable = False
      Dim m As Direct3D.Material
      StrongInternals.CoreReference.Direct3DDevice.Material = m
      StrongInternals.CoreReference.RenderManager.Lighting = False

      Dim PreviousClipping As Boolean = StrongInternals.CoreReference.RenderManager.Clipping
      StrongInternals.CoreReference.RenderManager.Clipping = False

      Dim PreviousFogEnabled As Boolean = StrongInternals.CoreReference.RenderManager.FogEnabled
      StrongInternals.CoreReference.RenderManager.FogEnabled = False
      Dim t As WrapCoordinates = StrongInternals.CoreReference.RenderManager.Wrap0
      StrongInternals.CoreReference.RenderManager.Wrap0 = WrapCoordinates.Disabled

      StrongInternals.CoreReference.Direct3DDevice.VertexDeclaration = Declaration
      ' Draws two triangles from the Short index array. The True flag marks the indices as
      ' 16-bit and must match that array type.
      StrongInternals.CoreReference.Direct3DDevice.DrawIndexedUserPrimitives(Microsoft.DirectX.Direct3D.PrimitiveType.TriangleList, 0, Me.Quad.Length, 2, Me.RenderTargetIndices, True, Me.Quad)
      StrongInternals.CoreReference.RenderManager.ZWriteEnable = PreviousZWrite
      StrongInternals.CoreReference.RenderManager.Clipping = PreviousClipping
      StrongInternals.CoreReference.RenderManager.Lighting = PreviousLighting

      StrongInternals.CoreReference.RenderManager.AlphaBlendEnable = PreviousAlphaBlending
      StrongInternals.CoreReference.RenderManager.FogEnabled = PreviousFogEnabled
      StrongInternals.CoreReference.RenderManager.Wrap0 = t
      StrongInternals.CoreReference.RenderManager.ColorVertex = PreviousColorVertex
    Else

      ' Only the vertex declaration is set here. All other states, and the texture binding, are
      ' left as the caller set them.
      StrongInternals.CoreReference.Direct3DDevice.VertexDeclaration = Declaration
      StrongInternals.CoreReference.Direct3DDevice.DrawIndexedUserPrimitives(Microsoft.DirectX.Direct3D.PrimitiveType.TriangleList, 0, Me.Quad.Length, 2, Me.RenderTargetIndices, True, Me.Quad)

    End If

  End Sub
#End Region 'Public Methods
#Region "IDisposable Support"
  Private disposedValue As Boolean = False        ' To detect redundant calls

  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
        Texture.Dispose()
        Quad = Nothing
        RenderTargetIndices = Nothing
        If Not (Declaration Is Nothing) Then
          ' Checks Disposed first so that a declaration the device has already released is not
          ' disposed twice.
          If Not Declaration.Disposed Then
            Declaration.Dispose()
          End If
          Declaration = Nothing
        End If
        If Not (Declaration1 Is Nothing) Then
          If Not Declaration1.Disposed Then
            Declaration1.Dispose()
          End If
          Declaration1 = Nothing
        End If
      End If

    End If
    ' This is set even when disposing is False, so a later Dispose(True) does not release the
    ' texture or declarations.
    Me.disposedValue = True
  End Sub

#Region " IDisposable Support "
  ' Do not change or add Overridable to these methods.
  ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region
#End Region 'IDisposable Support
End Class
