' Stand-in for Managed DirectX 9: the enumerations of the animation controller that this program uses.
Namespace Microsoft.DirectX.Direct3D

    Public Enum PlaybackType
        [Loop] = 0
        Once = 1
        PingPong = 2
    End Enum

    Public Enum PriorityType
        Low = 0
        High = 1
    End Enum

End Namespace
