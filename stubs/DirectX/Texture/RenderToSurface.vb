' Stand-in for Managed DirectX 9: RenderToSurface (D3DX). BeginScene makes the surface the device's render
' target (and its own depth buffer the depth surface), EndScene puts the old ones back. Nothing is drawn.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class RenderToSurface
        Implements IDisposable

        Private ReadOnly device As Device
        Private ReadOnly depthBuffer As Surface
        Private oldTarget As Surface
        Private oldDepth As Surface
        Private isDisposed As Boolean

        Public Sub New(ByVal device As Device, ByVal width As Integer, ByVal height As Integer, ByVal format As Format, ByVal depthStencil As Boolean, ByVal depthStencilFormat As DepthFormat)
            Me.device = device
            If depthStencil Then depthBuffer = New Surface(device, width, height, CType(depthStencilFormat, Format), Usage.DepthStencil, Pool.Default)
        End Sub

        Public Sub BeginScene(ByVal surface As Surface)
            oldTarget = device.GetRenderTarget(0)
            oldDepth = device.DepthStencilSurface
            device.SetRenderTarget(0, surface)
            If depthBuffer IsNot Nothing Then device.DepthStencilSurface = depthBuffer
        End Sub

        ''' <summary>
        ''' mipFilter is ignored and no mip levels are rebuilt, whereas D3DX EndScene uses it to
        ''' filter the target's mipmap chain.
        ''' </summary>
        Public Sub EndScene(ByVal mipFilter As Filter)
            If oldTarget IsNot Nothing Then device.SetRenderTarget(0, oldTarget)
            device.DepthStencilSurface = oldDepth
            oldTarget = Nothing
            oldDepth = Nothing
        End Sub

        Public ReadOnly Property Disposed As Boolean
            Get
                Return isDisposed
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            isDisposed = True
        End Sub

    End Class

End Namespace
