' Defines a skinned vertex whose fields follow the order of the flexible vertex format in Format:
' position, three blend weights, and Indexes as the last beta holding packed byte indices. Then
' come the normal and one texture coordinate pair.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Friend Structure AnimationVertex
    'The animation Verticies filed used for each vertex
    Dim v As Microsoft.DirectX.Vector3
    Dim Blend1 As Single
    Dim Blend2 As Single
    Dim Blend3 As Single
    Dim Indexes As Integer
    Dim N As Microsoft.DirectX.Vector3
    Dim Tu As Single
    Dim Tv As Single
    ''' <summary>
    ''' Only position, normal and texture coordinates are compared, so two vertices that differ only
    ''' in blend weights or Indexes count as equal.
    ''' </summary>
    Public Shared Operator <>(ByVal Left As AnimationVertex, ByVal Right As AnimationVertex) As Boolean
        If Left.v <> Right.v Then Return True
        If Left.Tv <> Right.Tv Then Return True
        If Left.Tu <> Right.Tu Then Return True
        If Left.N <> Right.N Then Return True
        Return False
    End Operator
    Public Shared Operator =(ByVal Left As AnimationVertex, ByVal Right As AnimationVertex) As Boolean
        Return Not Left <> Right
    End Operator
    Public Const Format As VertexFormats = VertexFormats.PositionBlend4 Or VertexFormats.LastBetaUByte4 Or VertexFormats.Normal Or VertexFormats.Texture1
End Structure
