' Stand-in for Managed DirectX 9: the small mesh structures this program uses (AttributeRange,
' IntersectInformation, WeldEpsilons, BoneCombination, EffectInstance).
Namespace Microsoft.DirectX.Direct3D

    ''' <summary>One subset's run of faces and vertices in a mesh's attribute table.</summary>
    Partial Public Structure AttributeRange
        Public AttributeId As Integer
        Public FaceStart As Integer
        Public FaceCount As Integer
        Public VertexStart As Integer
        Public VertexCount As Integer
    End Structure

    ''' <summary>A ray's hit on a mesh: the face, its barycentric U and V, and the distance along the ray.</summary>
    Partial Public Structure IntersectInformation
        Public FaceIndex As Integer
        Public U As Single
        Public V As Single
        Public Dist As Single
    End Structure

    ''' <summary>Tolerances of Mesh.WeldVertices, one per vertex component (0 = exact match).</summary>
    Partial Public Structure WeldEpsilons
        Public Position As Single
        Public BlendWeights As Single
        Public Normal As Single
        Public PointSize As Single
        Public Specular As Single
        Public Diffuse As Single
        Public TextureCoordinate As Single()
        Public Tangent As Single
        Public Binormal As Single
        Public TessellateFactor As Single
    End Structure

    ''' <summary>One attribute group of a blended mesh and the bones (palette) it uses.</summary>
    Partial Public Structure BoneCombination
        Public AttributeId As Integer
        Public FaceStart As Integer
        Public FaceCount As Integer
        Public VertexStart As Integer
        Public VertexCount As Integer
        Public BoneId As Integer()
    End Structure

    ''' <summary>The effect file a mesh subset names in a .x file.</summary>
    Partial Public Structure EffectInstance
        Public EffectFilename As String
    End Structure

End Namespace
