' Stand-in for Managed DirectX 9: MeshData (the mesh of a mesh container) and ExtendedMaterial (a material
' with the texture file it names), as a .x file and the frame hierarchy hand them over.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Structure MeshData
        Public Property Mesh As Mesh
        Public Property PatchMesh As PatchMesh
        Public Property ProgressiveMesh As ProgressiveMesh
    End Structure

    Partial Public Structure ExtendedMaterial
        Public Property Material3D As Material
        Public Property TextureFilename As String
    End Structure

End Namespace
