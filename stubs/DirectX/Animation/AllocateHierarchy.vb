' Stand-in for Managed DirectX 9: AllocateHierarchy, the program's factory for the frames and mesh containers of a
' loaded frame hierarchy (Mesh.LoadHierarchyFromFile calls it back for each).
Namespace Microsoft.DirectX.Direct3D

    Partial Public MustInherit Class AllocateHierarchy
        Public MustOverride Function CreateFrame(ByVal name As String) As Frame
        Public MustOverride Function CreateMeshContainer(ByVal name As String, ByVal meshData As MeshData, ByVal materials As ExtendedMaterial(), ByVal effectInstances As EffectInstance(), ByVal adjacency As GraphicsStream, ByVal skinInfo As SkinInformation) As MeshContainer
    End Class

End Namespace
