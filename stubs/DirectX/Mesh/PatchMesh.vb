' Stand-in for Managed DirectX 9: PatchMesh, the patch mesh a mesh container can hold; it keeps the same data
' as a mesh (vertices, indices, options). Nothing here tessellates patches.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class PatchMesh
        Inherits BaseMesh
    End Class

End Namespace
