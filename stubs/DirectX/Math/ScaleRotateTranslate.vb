' Stand-in for Managed DirectX 9: Direct3D.ScaleRotateTranslate, a scale, rotation and translation (an animation key's transform).
Namespace Microsoft.DirectX.Direct3D

    Partial Public Structure ScaleRotateTranslate
        Public Scaling As Vector3
        Public Rotation As Quaternion
        Public Translation As Vector3
    End Structure

End Namespace
