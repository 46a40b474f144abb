' Stand-in for Managed DirectX 9: the keys of a keyframed animation set (time in the set's source ticks).
Namespace Microsoft.DirectX.Direct3D

    Partial Public Structure KeyVector3
        Public Time As Single
        Public Value As Vector3
    End Structure

    Partial Public Structure KeyQuaternion
        Public Time As Single
        Public Value As Quaternion
    End Structure

    Partial Public Structure CallbackKey
        Public Time As Single
    End Structure

End Namespace
