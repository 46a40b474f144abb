' Plain data holders with no behaviour: a set of render-state values (blending, culling, lighting,
' depth bias, z settings) together with a material, a group of four rectangles, and a per-vertex
' record of weights, bone indices, bone names, a weight count, a selection flag and adjacent
' vertices.
Imports Nimbus
Public Class EditModeAssistant
    Public AlphaBlendEnable As Boolean
    Public PointSize As Single

    Public EditAnimationWeightsMaterial As BaseMaterial
    Public Cull As Microsoft.DirectX.Direct3D.Cull
    Public LightsEnabled As Boolean
    Public ColorVertex As Boolean
    Public SourceBlend As Microsoft.DirectX.Direct3D.Blend
    Public DestinationBlend As Microsoft.DirectX.Direct3D.Blend
    Public DiffuseMaterialSource As Microsoft.DirectX.Direct3D.ColorSource
    Public ShadingMode As ShadingMode
    Public DepthBias As Single
    Public SlopeScaleDepthBias As Single
    Public ZWriteEnabled As Boolean
    Public ZEnabled As Boolean
End Class
Public Structure RectangleContainer
    Public DragginRectangle As Rectangle
    Public DragginRectangleScreenSpace As Rectangle
    Public Reconstruct As Rectangle
    Public WeightToolRectangle As Rectangle
End Structure
Public Structure ModifyAnimationVertexWeight
    Public VertexWeights() As Single
    Public VertexBonesIndex() As Integer
    Public VertexBonesNames() As String
    Public NumberOfWeights As Integer
    Public Selected As Boolean
    Public VertexIndex As Integer
    Public AdjacentVertices As List(Of Integer)
End Structure
