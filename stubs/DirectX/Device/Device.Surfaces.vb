' Stand-in for Managed DirectX 9: the Device's surfaces. The back buffer, the automatic depth buffer and the
' render targets are Surface objects that keep texels; nothing is rendered into them.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Device

        Private ReadOnly renderTargets(3) As Surface
        Private backBuffer As Surface
        Private depthStencil As Surface

        ''' <summary>Makes the back buffer and, if asked for, the depth buffer from the present parameters.</summary>
        Private Sub CreateDefaultSurfaces()
            backBuffer = New Surface(Me, presentParams.BackBufferWidth, presentParams.BackBufferHeight, presentParams.BackBufferFormat, Usage.RenderTarget, Pool.Default, presentParams.MultiSample, presentParams.MultiSampleQuality)
            renderTargets(0) = backBuffer
            For i As Integer = 1 To renderTargets.Length - 1
                renderTargets(i) = Nothing
            Next
            depthStencil = Nothing
            If presentParams.EnableAutoDepthStencil Then
                depthStencil = New Surface(Me, presentParams.BackBufferWidth, presentParams.BackBufferHeight, CType(presentParams.AutoDepthStencilFormat, Format), Usage.DepthStencil, Pool.Default, presentParams.MultiSample, presentParams.MultiSampleQuality)
            End If
        End Sub

        ''' <summary>
        ''' swapChain, backBufferIndex and type are ignored, and the one back buffer is always
        ''' returned, whereas Direct3D 9 returns the buffer asked for.
        ''' </summary>
        Public Function GetBackBuffer(ByVal swapChain As Integer, ByVal backBufferIndex As Integer, ByVal type As BackBufferType) As Surface
            Return backBuffer
        End Function

        Public Function GetRenderTarget(ByVal renderTargetIndex As Integer) As Surface
            Return renderTargets(renderTargetIndex)
        End Function

        ''' <summary>Sets a render target; setting target 0 also resets the viewport to the whole target, as Direct3D 9 does.</summary>
        Public Sub SetRenderTarget(ByVal renderTargetIndex As Integer, ByVal renderTarget As Surface)
            If renderTargetIndex = 0 AndAlso renderTarget Is Nothing Then Throw New InvalidCallException()
            renderTargets(renderTargetIndex) = renderTarget
            If renderTargetIndex = 0 Then
                Dim d As SurfaceDescription = renderTarget.Description
                viewportValue = New Viewport With {.Width = d.Width, .Height = d.Height, .MaxZ = 1.0F}
            End If
        End Sub

        Public Property DepthStencilSurface As Surface
            Get
                Return depthStencil
            End Get
            Set(ByVal value As Surface)
                depthStencil = value
            End Set
        End Property

        ''' <summary>
        ''' lockable is ignored in this stub.
        ''' </summary>
        Public Function CreateRenderTarget(ByVal width As Integer, ByVal height As Integer, ByVal format As Format, ByVal multiSample As MultiSampleType, ByVal multiSampleQuality As Integer, ByVal lockable As Boolean) As Surface
            Return New Surface(Me, width, height, format, Usage.RenderTarget, Pool.Default, multiSample, multiSampleQuality)
        End Function

        ''' <summary>
        ''' discard is ignored here, whereas in Direct3D 9 it lets the depth contents be dropped
        ''' after Present or a change of depth surface.
        ''' </summary>
        Public Function CreateDepthStencilSurface(ByVal width As Integer, ByVal height As Integer, ByVal format As DepthFormat, ByVal multiSample As MultiSampleType, ByVal multiSampleQuality As Integer, ByVal discard As Boolean) As Surface
            Return New Surface(Me, width, height, CType(format, Format), Usage.DepthStencil, Pool.Default, multiSample, multiSampleQuality)
        End Function

        Public Function CreateOffscreenPlainSurface(ByVal width As Integer, ByVal height As Integer, ByVal format As Format, ByVal pool As Pool) As Surface
            Return New Surface(Me, width, height, format, Usage.None, pool)
        End Function

    End Class

End Namespace
