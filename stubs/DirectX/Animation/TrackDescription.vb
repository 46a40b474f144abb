' Stand-in for Managed DirectX 9: the state of one track of an AnimationController.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Structure TrackDescription
        Public Property Priority As PriorityType
        Public Property Weight As Single
        Public Property Speed As Single
        Public Property Position As Double
        Public Property Enable As Boolean
    End Structure

End Namespace
