' Stand-in for Managed DirectX 9: EffectPool, named by the effect factories' signatures (the program passes Nothing).
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class EffectPool
    End Class

End Namespace
