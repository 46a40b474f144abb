' Stand-in for Managed DirectX 9: Device. Creation succeeds on any window; drawing and presenting draw nothing,
' but every state, transform, light, material, viewport, stream, texture and render target set on it is kept
' and read back as set. The device is never lost.
Imports System.ComponentModel

Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Device
        Implements IDisposable

        Friend Const TextureStageCount As Integer = 8
        Friend Const SamplerCount As Integer = 16

        Friend RenderStateValues(255) As Integer
        Friend TextureStageValues(TextureStageCount - 1, 32) As Integer
        Friend SamplerValues(SamplerCount - 1, 13) As Integer

        Private ReadOnly adapterOrdinal As Integer
        Private ReadOnly deviceTypeValue As DeviceType
        Private ReadOnly windowHandle As IntPtr
        Private presentParams As PresentParameters
        Private ReadOnly renderStateManager As RenderStateManager
        Private ReadOnly textureStates As TextureStateManagerCollection
        Private ReadOnly samplerStates As SamplerStateManagerCollection
        Private ReadOnly transforms As New Transforms
        Private ReadOnly lightList As New LightsCollection(New Caps().MaxActiveLights)
        Private ReadOnly textures(SamplerCount - 1) As BaseTexture
        Private ReadOnly streams(15) As VertexBuffer
        Private ReadOnly streamOffsets(15) As Integer
        Private ReadOnly streamStrides(15) As Integer
        Private materialValue As Material
        Private viewportValue As Viewport
        Private vertexFormatValue As VertexFormats
        Private declaration As VertexDeclaration
        Private indexBufferValue As IndexBuffer
        Private inScene As Boolean
        Private isDisposed As Boolean
        Private resizeWindow As Control

        Public Event DeviceLost As EventHandler
        Public Event DeviceResizing As CancelEventHandler
        Public Event Disposing As EventHandler

        ''' <summary>
        ''' behaviorFlags is ignored and any deviceType is accepted, whereas Direct3D 9 fails
        ''' creation for flags or device types the adapter cannot support.
        ''' </summary>
        Public Sub New(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal renderWindowHandle As IntPtr, ByVal behaviorFlags As CreateFlags, ByVal ParamArray presentationParameters As PresentParameters())
            If presentationParameters Is Nothing OrElse presentationParameters.Length = 0 OrElse presentationParameters(0) Is Nothing Then
                Throw New InvalidCallException()
            End If
            If adapter < 0 OrElse adapter >= Manager.Adapters.Count Then Throw New InvalidCallException()
            adapterOrdinal = adapter
            deviceTypeValue = deviceType
            windowHandle = renderWindowHandle
            renderStateManager = New RenderStateManager(Me)
            textureStates = New TextureStateManagerCollection(Me)
            samplerStates = New SamplerStateManagerCollection(Me)
            SetDefaultStates()
            ApplyPresentParameters(presentationParameters(0))
            resizeWindow = Control.FromHandle(renderWindowHandle)
            If resizeWindow IsNot Nothing Then AddHandler resizeWindow.Resize, AddressOf OnWindowResize
        End Sub

        ''' <summary>The Direct3D 9 default of every render, texture stage and sampler state.</summary>
        Private Sub SetDefaultStates()
            Dim one As Integer = BitConverter.ToInt32(BitConverter.GetBytes(1.0F), 0)
            RenderStateValues(RenderStates.FillMode) = FillMode.Solid
            RenderStateValues(RenderStates.ShadeMode) = ShadeMode.Gouraud
            RenderStateValues(RenderStates.ZBufferWriteEnable) = 1
            RenderStateValues(RenderStates.LastPixel) = 1
            RenderStateValues(RenderStates.SourceBlend) = Blend.One
            RenderStateValues(RenderStates.DestinationBlend) = Blend.Zero
            RenderStateValues(RenderStates.CullMode) = Cull.CounterClockwise
            RenderStateValues(RenderStates.ZBufferFunction) = Compare.LessEqual
            RenderStateValues(RenderStates.AlphaFunction) = Compare.Always
            RenderStateValues(RenderStates.FogEnd) = one
            RenderStateValues(RenderStates.FogDensity) = one
            RenderStateValues(RenderStates.StencilFail) = StencilOperation.Keep
            RenderStateValues(RenderStates.StencilZBufferFail) = StencilOperation.Keep
            RenderStateValues(RenderStates.StencilPass) = StencilOperation.Keep
            RenderStateValues(RenderStates.StencilFunction) = Compare.Always
            RenderStateValues(RenderStates.StencilMask) = -1
            RenderStateValues(RenderStates.StencilWriteMask) = -1
            RenderStateValues(RenderStates.TextureFactor) = -1
            RenderStateValues(RenderStates.Clipping) = 1
            RenderStateValues(RenderStates.Lighting) = 1
            RenderStateValues(RenderStates.ColorVertex) = 1
            RenderStateValues(RenderStates.LocalViewer) = 1
            RenderStateValues(RenderStates.DiffuseMaterialSource) = ColorSource.Color1
            RenderStateValues(RenderStates.SpecularMaterialSource) = ColorSource.Color2
            RenderStateValues(RenderStates.PointSize) = one
            RenderStateValues(RenderStates.PointSizeMin) = one
            RenderStateValues(RenderStates.PointScaleA) = one
            RenderStateValues(RenderStates.MultisampleAntialias) = 1
            RenderStateValues(RenderStates.MultisampleMask) = -1
            RenderStateValues(RenderStates.PointSizeMax) = BitConverter.ToInt32(BitConverter.GetBytes(64.0F), 0)
            RenderStateValues(RenderStates.ColorWriteEnable) = ColorWriteEnable.RedGreenBlueAlpha
            RenderStateValues(RenderStates.ColorWriteEnable1) = ColorWriteEnable.RedGreenBlueAlpha
            RenderStateValues(RenderStates.ColorWriteEnable2) = ColorWriteEnable.RedGreenBlueAlpha
            RenderStateValues(RenderStates.ColorWriteEnable3) = ColorWriteEnable.RedGreenBlueAlpha
            RenderStateValues(RenderStates.BlendOperation) = BlendOperation.Add
            RenderStateValues(RenderStates.MinTessellationLevel) = one
            RenderStateValues(RenderStates.MaxTessellationLevel) = one
            RenderStateValues(RenderStates.CounterClockwiseStencilFail) = StencilOperation.Keep
            RenderStateValues(RenderStates.CounterClockwiseStencilZBufferFail) = StencilOperation.Keep
            RenderStateValues(RenderStates.CounterClockwiseStencilPass) = StencilOperation.Keep
            RenderStateValues(RenderStates.CounterClockwiseStencilFunction) = Compare.Always
            RenderStateValues(RenderStates.BlendFactor) = -1
            RenderStateValues(RenderStates.SourceBlendAlpha) = Blend.One
            RenderStateValues(RenderStates.DestinationBlendAlpha) = Blend.Zero
            RenderStateValues(RenderStates.BlendOperationAlpha) = BlendOperation.Add
            For stage As Integer = 0 To TextureStageCount - 1
                TextureStageValues(stage, TextureStageStates.ColorOperation) = If(stage = 0, TextureOperation.Modulate, TextureOperation.Disable)
                TextureStageValues(stage, TextureStageStates.AlphaOperation) = If(stage = 0, TextureOperation.SelectArg1, TextureOperation.Disable)
                TextureStageValues(stage, TextureStageStates.ColorArgument1) = TextureArgument.TextureColor
                TextureStageValues(stage, TextureStageStates.ColorArgument2) = TextureArgument.Current
                TextureStageValues(stage, TextureStageStates.AlphaArgument1) = TextureArgument.TextureColor
                TextureStageValues(stage, TextureStageStates.AlphaArgument2) = TextureArgument.Current
                TextureStageValues(stage, TextureStageStates.ColorArgument0) = TextureArgument.Current
                TextureStageValues(stage, TextureStageStates.AlphaArgument0) = TextureArgument.Current
                TextureStageValues(stage, TextureStageStates.ResultArgument) = TextureArgument.Current
                TextureStageValues(stage, TextureStageStates.TexCoordIndex) = stage
            Next
            For sampler As Integer = 0 To SamplerCount - 1
                SamplerValues(sampler, SamplerStageStates.AddressU) = TextureAddress.Wrap
                SamplerValues(sampler, SamplerStageStates.AddressV) = TextureAddress.Wrap
                SamplerValues(sampler, SamplerStageStates.AddressW) = TextureAddress.Wrap
                SamplerValues(sampler, SamplerStageStates.MagFilter) = TextureFilter.Point
                SamplerValues(sampler, SamplerStageStates.MinFilter) = TextureFilter.Point
                SamplerValues(sampler, SamplerStageStates.MaxAnisotropy) = 1
            Next
        End Sub

        ''' <summary>Keeps a copy of the parameters, sizes the back buffer from the window where it is 0, and
        ''' sets the viewport to the whole back buffer and the depth buffer state to match.</summary>
        Private Sub ApplyPresentParameters(ByVal parameters As PresentParameters)
            presentParams = parameters.Clone()
            If presentParams.BackBufferWidth <= 0 OrElse presentParams.BackBufferHeight <= 0 Then
                Dim window As Control = Control.FromHandle(If(presentParams.DeviceWindowHandle <> IntPtr.Zero, presentParams.DeviceWindowHandle, windowHandle))
                Dim size As Size = If(window IsNot Nothing, window.ClientSize, New Size(640, 480))
                If presentParams.BackBufferWidth <= 0 Then presentParams.BackBufferWidth = Math.Max(1, size.Width)
                If presentParams.BackBufferHeight <= 0 Then presentParams.BackBufferHeight = Math.Max(1, size.Height)
            End If
            If presentParams.BackBufferFormat = Format.Unknown Then presentParams.BackBufferFormat = Manager.Adapters(adapterOrdinal).CurrentDisplayMode.Format
            RenderStateValues(RenderStates.ZEnable) = If(presentParams.EnableAutoDepthStencil, 1, 0)
            viewportValue = New Viewport With {.Width = presentParams.BackBufferWidth, .Height = presentParams.BackBufferHeight, .MaxZ = 1.0F}
            CreateDefaultSurfaces()
        End Sub

        Private Sub OnWindowResize(ByVal sender As Object, ByVal e As EventArgs)
            If isDisposed OrElse resizeWindow.ClientSize.Width <= 0 OrElse resizeWindow.ClientSize.Height <= 0 Then Return
            Dim cancel As New CancelEventArgs()
            RaiseEvent DeviceResizing(Me, cancel)
            If cancel.Cancel OrElse Not presentParams.Windowed Then Return
            Dim resized As PresentParameters = presentParams.Clone()
            resized.BackBufferWidth = resizeWindow.ClientSize.Width
            resized.BackBufferHeight = resizeWindow.ClientSize.Height
            Reset(resized)
        End Sub

        Public ReadOnly Property RenderState As RenderStateManager
            Get
                Return renderStateManager
            End Get
        End Property

        Public ReadOnly Property TextureState As TextureStateManagerCollection
            Get
                Return textureStates
            End Get
        End Property

        Public ReadOnly Property SamplerState As SamplerStateManagerCollection
            Get
                Return samplerStates
            End Get
        End Property

        Public ReadOnly Property Transform As Transforms
            Get
                Return transforms
            End Get
        End Property

        Public ReadOnly Property Lights As LightsCollection
            Get
                Return lightList
            End Get
        End Property

        Public Property Material As Material
            Get
                Return materialValue
            End Get
            Set(ByVal value As Material)
                materialValue = value
            End Set
        End Property

        Public Property Viewport As Viewport
            Get
                Return viewportValue
            End Get
            Set(ByVal value As Viewport)
                viewportValue = value
            End Set
        End Property

        Public Property VertexFormat As VertexFormats
            Get
                Return vertexFormatValue
            End Get
            Set(ByVal value As VertexFormats)
                vertexFormatValue = value
                declaration = Nothing
            End Set
        End Property

        Public Property VertexDeclaration As VertexDeclaration
            Get
                Return declaration
            End Get
            Set(ByVal value As VertexDeclaration)
                declaration = value
            End Set
        End Property

        Public Property Indices As IndexBuffer
            Get
                Return indexBufferValue
            End Get
            Set(ByVal value As IndexBuffer)
                indexBufferValue = value
            End Set
        End Property

        ''' <summary>A copy of the parameters the device was created or last reset with.</summary>
        Public ReadOnly Property PresentationParameters As PresentParameters
            Get
                Return presentParams
            End Get
        End Property

        Public ReadOnly Property DeviceCaps As Caps
            Get
                Return Manager.GetDeviceCaps(adapterOrdinal, deviceTypeValue)
            End Get
        End Property

        ''' <summary>The texture memory of the stand-in adapter, 256 MB (there is no video memory to use up).</summary>
        Public ReadOnly Property AvailableTextureMemory As Integer
            Get
                Return 256 * 1024 * 1024
            End Get
        End Property

        Public ReadOnly Property Disposed As Boolean
            Get
                Return isDisposed
            End Get
        End Property

        Public Sub SetRenderState(ByVal state As RenderStates, ByVal value As Integer)
            RenderStateValues(state) = value
        End Sub

        Public Sub SetRenderState(ByVal state As RenderStates, ByVal value As Boolean)
            RenderStateValues(state) = If(value, 1, 0)
        End Sub

        Public Sub SetRenderState(ByVal state As RenderStates, ByVal value As Single)
            RenderStateValues(state) = BitConverter.ToInt32(BitConverter.GetBytes(value), 0)
        End Sub

        Public Sub SetTextureStageState(ByVal stage As Integer, ByVal state As TextureStageStates, ByVal value As Integer)
            TextureStageValues(stage, state) = value
        End Sub

        Public Sub SetTextureStageState(ByVal stage As Integer, ByVal state As TextureStageStates, ByVal value As Single)
            TextureStageValues(stage, state) = BitConverter.ToInt32(BitConverter.GetBytes(value), 0)
        End Sub

        Public Sub SetSamplerState(ByVal sampler As Integer, ByVal state As SamplerStageStates, ByVal value As Integer)
            SamplerValues(sampler, state) = value
        End Sub

        Public Sub SetTransform(ByVal state As TransformType, ByVal matrix As Matrix)
            transforms.SetMatrix(state, matrix)
        End Sub

        ''' <summary>
        ''' Stages past 15 throw IndexOutOfRangeException here, while Direct3D 9 also accepts the
        ''' displacement-map and vertex-texture sampler indices from 256 up.
        ''' </summary>
        Public Sub SetTexture(ByVal stage As Integer, ByVal texture As BaseTexture)
            textures(stage) = texture
        End Sub

        Public Sub SetStreamSource(ByVal streamNumber As Integer, ByVal streamData As VertexBuffer, ByVal offsetInBytes As Integer)
            SetStreamSource(streamNumber, streamData, offsetInBytes, 0)
        End Sub

        Public Sub SetStreamSource(ByVal streamNumber As Integer, ByVal streamData As VertexBuffer, ByVal offsetInBytes As Integer, ByVal stride As Integer)
            streams(streamNumber) = streamData
            streamOffsets(streamNumber) = offsetInBytes
            streamStrides(streamNumber) = stride
        End Sub

        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Color, ByVal zdepth As Single, ByVal stencil As Integer)
            Clear(flags, color.ToArgb(), zdepth, stencil)
        End Sub

        ''' <summary>Fills the viewport of render target 0 with the colour when Target is asked; depth and stencil hold no values.</summary>
        Public Sub Clear(ByVal flags As ClearFlags, ByVal color As Integer, ByVal zdepth As Single, ByVal stencil As Integer)
            ' Unlike Direct3D 9, asking for ZBuffer or Stencil with no depth-stencil surface set
            ' does not throw InvalidCallException, and those flags have no effect at all.
            If (flags And ClearFlags.Target) = 0 OrElse renderTargets(0) Is Nothing Then Return
            Dim image As PixelImage = renderTargets(0).Image
            Dim x0 As Integer = Math.Max(0, viewportValue.X)
            Dim y0 As Integer = Math.Max(0, viewportValue.Y)
            Dim x1 As Integer = Math.Min(image.Width, viewportValue.X + viewportValue.Width)
            Dim y1 As Integer = Math.Min(image.Height, viewportValue.Y + viewportValue.Height)
            If x1 <= x0 OrElse y1 <= y0 Then Return
            ' One texel is encoded, then its bytes are copied along the first row and the row down the rest.
            image.SetTexel(x0, y0, 0, New Texel(color))
            Dim bpp As Integer = PixelCodec.BytesPerPixel(image.Format)
            Dim first As Integer = y0 * image.RowPitch + x0 * bpp
            Dim rowBytes As Integer = (x1 - x0) * bpp
            For x As Integer = bpp To rowBytes - 1 Step bpp
                Buffer.BlockCopy(image.Data, first, image.Data, first + x, bpp)
            Next
            For y As Integer = y0 + 1 To y1 - 1
                Buffer.BlockCopy(image.Data, first, image.Data, y * image.RowPitch + x0 * bpp, rowBytes)
            Next
        End Sub

        Public Sub BeginScene()
            If inScene Then Throw New InvalidCallException()
            inScene = True
        End Sub

        Public Sub EndScene()
            If Not inScene Then Throw New InvalidCallException()
            inScene = False
        End Sub

        Public Sub Present()
        End Sub

        Public Sub Present(ByVal overrideWindow As Control)
        End Sub

        Public Sub DrawPrimitives(ByVal primitiveType As PrimitiveType, ByVal startVertex As Integer, ByVal primitiveCount As Integer)
        End Sub

        Public Sub DrawIndexedPrimitives(ByVal primitiveType As PrimitiveType, ByVal baseVertex As Integer, ByVal minVertexIndex As Integer, ByVal numVertices As Integer, ByVal startIndex As Integer, ByVal primCount As Integer)
        End Sub

        Public Sub DrawUserPrimitives(ByVal primitiveType As PrimitiveType, ByVal primitiveCount As Integer, ByVal vertexStreamZeroData As Object)
        End Sub

        Public Sub DrawIndexedUserPrimitives(ByVal primitiveType As PrimitiveType, ByVal minVertexIndex As Integer, ByVal numVertexIndices As Integer, ByVal primitiveCount As Integer, ByVal indexData As Object, ByVal sixteenBitIndices As Boolean, ByVal vertexStreamZeroData As Object)
        End Sub

        ''' <summary>Always cooperative: result is 0 (success) and the call returns True.</summary>
        Public Function CheckCooperativeLevel(ByRef result As Integer) As Boolean
            result = ResultCode.Success
            Return True
        End Function

        ''' <summary>Takes the new parameters and rebuilds the back buffer and depth buffer.</summary>
        Public Sub Reset(ByVal ParamArray presentationParameters As PresentParameters())
            If presentationParameters Is Nothing OrElse presentationParameters.Length = 0 OrElse presentationParameters(0) Is Nothing Then
                Throw New InvalidCallException()
            End If
            ' No check is made for resources still held in Pool.Default, which make Reset fail in
            ' Direct3D 9.
            ApplyPresentParameters(presentationParameters(0))
        End Sub

        ''' <summary>
        ''' Empty here, whereas Direct3D 9 shows or hides the cursor image set with
        ''' SetCursorProperties.
        ''' </summary>
        Public Sub ShowCursor(ByVal show As Boolean)
        End Sub

        Public Sub EvictManagedResources()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If isDisposed Then Return
            RaiseEvent Disposing(Me, EventArgs.Empty)
            If resizeWindow IsNot Nothing Then RemoveHandler resizeWindow.Resize, AddressOf OnWindowResize
            isDisposed = True
        End Sub

    End Class

    Public Enum BackBufferType
        Mono = 0
        Left = 1
        Right = 2
    End Enum

End Namespace
