' Stand-in for Managed DirectX 9: PresentParameters and its enumerations, kept as set.
Namespace Microsoft.DirectX.Direct3D

    Public Enum SwapEffect
        Discard = 1
        Flip = 2
        Copy = 3
    End Enum

    <Flags()> Public Enum PresentFlag
        None = 0
        LockableBackBuffer = 1
        DiscardDepthStencil = 2
        DeviceClip = 4
        Video = &H10
    End Enum

    <Flags()> Public Enum PresentInterval
        [Default] = 0
        One = 1
        Two = 2
        Three = 4
        Four = 8
        Immediate = &H80000000
    End Enum

    Partial Public Class PresentParameters
        Public BackBufferWidth As Integer
        Public BackBufferHeight As Integer
        Public BackBufferFormat As Format
        Public BackBufferCount As Integer
        Public MultiSample As MultiSampleType
        Public MultiSampleQuality As Integer
        Public SwapEffect As SwapEffect = SwapEffect.Discard
        Public DeviceWindowHandle As IntPtr
        Public Windowed As Boolean
        Public EnableAutoDepthStencil As Boolean
        Public AutoDepthStencilFormat As DepthFormat
        Public PresentFlag As PresentFlag
        Public PresentationInterval As PresentInterval

        Public Function Clone() As PresentParameters
            Return DirectCast(MemberwiseClone(), PresentParameters)
        End Function
    End Class

End Namespace
