' Holds mesh data as plain public fields: vertices, a flat index list, per-subset names,
' materials, texture paths and attribute ranges, plus keyframe lists for position, rotation, scale
' and rotation angle. The vertex, face and index counts are computed from the arrays, so they
' follow whatever arrays are assigned.
Imports Microsoft.DirectX.Direct3D
Public Class TransitionMesh
    Public Format As VertexFormats = VertexFormats.PositionNormal Or VertexFormats.Texture1
    Public SubsetsNames As String()
    Public MeshVertices_PNT As FVFPositionNormalTextured()
    Public Indices As Integer()
    Public Attributes2 As Integer()
    Public NumberofSubsets As Integer
    Public Materials As Material()
    Public TexturePath As String()
    Public Faces As Vector3()
    Public Attributes As AttributeRange()
    Public OffsetMatrix As Matrix()
    Public NumberOfFrames As Integer
    Public ReadOnly Property Numberofvertices() As Integer
        Get
            Return MeshVertices_PNT.Length
        End Get
    End Property
    Public ReadOnly Property NumberOfFaces() As Integer
        Get
            ' Three indices make one triangle, so 36 indices give 12 faces. All three counts read
            ' Length, so they throw while their array is Nothing.
            Return Indices.Length \ 3
        End Get
    End Property
    Public ReadOnly Property NumberofIndices() As Integer
        Get
            Return Indices.Length
        End Get
    End Property
    Public Pivot As Vector3
    Public positionFrames As Integer
    Public rotationFrames As Integer
    Public scaleFrames As Integer
    Public PositionList As New List(Of Vector3)
    Public RotationList As New List(Of Vector3)
    Public Scale As New List(Of Vector3)
    Public RotationDegree As New List(Of Single)
End Class
