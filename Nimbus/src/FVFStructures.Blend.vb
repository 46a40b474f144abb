Imports System.Drawing.Design
Imports System.ComponentModel
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D


''' <summary>
''' Vertex with one blend weight and a diffuse color. Direct3D reads FVF parts in a fixed order
''' (position, blend weights, normal, diffuse, texture coordinates), and a VB structure keeps
''' its declaration order, so the fields must follow that order. Stride is 12 + 4 + 4 = 20
''' bytes.
''' </summary>
Public Structure FVFPositionColoredBlend1 'CustomVertex.TransformedColored
#Region "Fields"
    Public Position As Vector3   'Transformed incoming Position
    ''' <summary>
    ''' With one stored weight Direct3D blends two matrices and derives the second factor as 1 -
    ''' W1; for example, W1 = 0.25 gives 0.75.
    ''' </summary>
    Public W1 As Single          'Weight 1
    Public Color As Int32        'ARGB (alpha, red, green, blue) color value
#End Region

#Region "Methods"
    ''' <summary>
    ''' Constant that holds this FVF format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Format As VertexFormats = (VertexFormats.Diffuse Or VertexFormats.PositionBlend1)
#End Region
End Structure

''' <summary>
''' Two weights, so the stride is 12 + 2 x 4 + 4 = 24 bytes.
''' </summary>
Public Structure FVFPositionColoredBlend2 'CustomVertex.TransformedColored
#Region "Fields"
    Public Position As Vector3   'Transformed incoming Position
    Public W1 As Single          'Weight 1
    Public W2 As Single          'Weight 2
    Public Color As Int32        'ARGB (alpha, red, green, blue) color value
#End Region

#Region "Methods"
    ''' <summary>
    ''' Constant that holds this FVF format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Format As VertexFormats = (VertexFormats.Diffuse Or VertexFormats.PositionBlend2)
#End Region
End Structure

''' <summary>
''' Three weights, so the stride is 12 + 12 + 4 = 28 bytes.
''' </summary>
Public Structure FVFPositionColoredBlend3 'CustomVertex.TransformedColored
#Region "Fields"
    Public Position As Vector3   'Transformed incoming Position
    Public W1 As Single          'Weight 1
    Public W2 As Single          'Weight 2
    Public W3 As Single          'Weight 3
    Public Color As Int32        'ARGB (alpha, red, green, blue) color value
#End Region

#Region "Methods"
    ''' <summary>
    ''' Constant that holds this FVF format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Format As VertexFormats = (VertexFormats.Diffuse Or VertexFormats.PositionBlend3)
#End Region
End Structure

''' <summary>
''' Four weights, so the stride is 12 + 16 + 4 = 32 bytes.
''' </summary>
Public Structure FVFPositionColoredBlend4 'CustomVertex.TransformedColored
#Region "Fields"
    Public Position As Vector3   'Transformed incoming Position
    Public W1 As Single          'Weight 1
    Public W2 As Single          'Weight 2
    Public W3 As Single          'Weight 3
    Public W4 As Single          'Weight 4
    Public Color As Int32        'ARGB (alpha, red, green, blue) color value
#End Region

#Region "Methods"
    ''' <summary>
    ''' Constant that holds this FVF format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Format As VertexFormats = (VertexFormats.Diffuse Or VertexFormats.PositionBlend4)
#End Region
End Structure

''' <summary>
''' The normal follows the weights, as the FVF order requires. Stride is 12 + 4 + 12 = 28 bytes.
''' Position Or PositionBlend1 equals PositionBlend1, because the blend value already contains
''' the Position bit.
''' </summary>
Public Structure FVFPositionNormalBlend1 'CustomVertex.PositionNormal
#Region "Fields"
    Public Position As Vector3   'Transformed incoming Position
    Public W1 As Single          'Weight 1
    Public Normal As Vector3      'Normal of the polygon
#End Region

#Region "Methods"
    ''' <summary>
    ''' Constant that holds this FVF format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Format As VertexFormats = (VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend1)
#End Region
End Structure

''' <summary>
''' Stride is 12 + 8 + 12 = 32 bytes. Or-ing Position into PositionBlend2 would give the
''' PositionBlend3 value and change the layout Direct3D expects, so Position stays out of this
''' format.
''' </summary>
Public Structure FVFPositionNormalBlend2 'CustomVertex.PositionNormal
#Region "Fields"
    Public Position As Vector3   'Transformed incoming Position
    Public W1 As Single          'Weight 1
    Public W2 As Single          'Weight 2
    Public Normal As Vector3      'Normal of the polygon
#End Region

#Region "Methods"
    ''' <summary>
    ''' Constant that holds this FVF format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Format As VertexFormats = (VertexFormats.Normal Or VertexFormats.PositionBlend2)
#End Region
End Structure

''' <summary>
''' Stride is 12 + 12 + 12 = 36 bytes. Position Or PositionBlend3 is still PositionBlend3.
''' </summary>
Public Structure FVFPositionNormalBlend3 'CustomVertex.PositionNormal
#Region "Fields"
    Public Position As Vector3   'Transformed incoming Position
    Public W1 As Single          'Weight 1
    Public W2 As Single          'Weight 2
    Public W3 As Single          'Weight 3
    Public Normal As Vector3      'Normal of the polygon
#End Region

#Region "Methods"
    ''' <summary>
    ''' Constant that holds this FVF format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Format As VertexFormats = (VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend3)
#End Region
End Structure

''' <summary>
''' Stride is 12 + 16 + 12 = 40 bytes.
''' </summary>
Public Structure FVFPositionNormalBlend4 'CustomVertex.PositionNormal
#Region "Fields"
    Public Position As Vector3   'Transformed incoming Position
    Public W1 As Single          'Weight 1
    Public W2 As Single          'Weight 2
    Public W3 As Single          'Weight 3
    Public W4 As Single          'Weight 4
    Public Normal As Vector3      'Normal of the polygon
#End Region

#Region "Methods"
    ''' <summary>
    ''' Constant that holds this FVF format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Format As VertexFormats = (VertexFormats.Normal Or VertexFormats.PositionBlend4)
#End Region
End Structure

''' <summary>
''' Textured vertex with one weight. Stride is 12 + 4 + 12 + 8 = 36 bytes. The Editor attribute
''' sends property-grid edits to VertexEditor.
''' </summary>
<Editor(GetType(VertexEditor), GetType(UITypeEditor))> _
<Browsable(True)> _
Public Structure FVFPositionNormalTexturedBlend1    'CustomVertex.PositionNormalTextured
#Region "Fields"
    Public Position As Vector3   'Transformed incoming Position
    Public W1 As Single          'Weight 1
    Public Normal As Vector3      'Normal of the polygon
    ''' <summary>
    ''' Tu and Tv are the single coordinate set declared by Texture1, and they must stay after
    ''' Normal.
    ''' </summary>
    Public Tu As Single
    Public Tv As Single
#End Region

#Region "Methods"
    ''' <summary>
    ''' Constant that holds this FVF format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Format As VertexFormats = (VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1 Or VertexFormats.PositionBlend1)
#End Region
End Structure

''' <summary>
''' Stride is 12 + 8 + 12 + 8 = 40 bytes.
''' </summary>
<Editor(GetType(VertexEditor), GetType(UITypeEditor))> _
<Browsable(True)> _
Public Structure FVFPositionNormalTexturedBlend2   'CustomVertex.PositionNormalTextured
#Region "Fields"
    Public Position As Vector3   'Transformed incoming Position
    Public W1 As Single          'Weight 1
    Public W2 As Single          'Weight 2
    Public Normal As Vector3      'Normal of the polygon
    Public Tu As Single
    Public Tv As Single
#End Region

#Region "Methods"
    ''' <summary>
    ''' Constant that holds this FVF format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Format As VertexFormats = (VertexFormats.Normal Or VertexFormats.Texture1 Or VertexFormats.PositionBlend2)
#End Region
End Structure

''' <summary>
''' Under LastBetaUByte4, Direct3D reads the last blend slot as four unsigned byte matrix
''' indices instead of a weight. Here PositionBlend2 therefore means W1 plus Indices. Stride is
''' 12 + 4 + 4 + 12 + 8 = 40 bytes.
''' </summary>
<Editor(GetType(VertexEditor), GetType(UITypeEditor))> _
<Browsable(True)> _
Public Structure FVFPositionNormalTexturedBlend2Indexed   'FVF.PositionNormalTextured2
#Region "Fields"
    Public Position As Vector3   'Transformed incoming Position
    Public W1 As Single          'Weight 1
    ''' <summary>
    ''' The slot must be 4 bytes wide, so it is Int32. It packs four byte indices with the first
    ''' in the lowest byte; for example, indices 1 and 2 give &amp;H0201.
    ''' </summary>
    Public Indices As Int32          'Number of indices
    Public Normal As Vector3      'Normal of the polygon
    Public Tu As Single
    Public Tv As Single
#End Region

#Region "Methods"
    ''' <summary>
    ''' Constant that holds this FVF format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Format As VertexFormats = (VertexFormats.Normal Or VertexFormats.Texture1 Or VertexFormats.PositionBlend2 Or VertexFormats.LastBetaUByte4)
#End Region
End Structure

''' <summary>
''' Stride is 12 + 12 + 12 + 8 = 44 bytes.
''' </summary>
<Editor(GetType(VertexEditor), GetType(UITypeEditor))> _
<Browsable(True)> _
Public Structure FVFPositionNormalTexturedBlend3   'CustomVertex.PositionNormalTextured
#Region "Fields"
    Public Position As Vector3   'Transformed incoming Position
    Public W1 As Single          'Weight 1
    Public W2 As Single          'Weight 2
    Public W3 As Single          'Weight 3
    Public Normal As Vector3      'Normal of the polygon
    Public Tu As Single
    Public Tv As Single
#End Region

#Region "Methods"
    ''' <summary>
    ''' Constant that holds this FVF format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Format As VertexFormats = (VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1 Or VertexFormats.PositionBlend3)
#End Region
End Structure

''' <summary>
''' PositionBlend3 with LastBetaUByte4 means W1 and W2 are weights and the third slot is
''' Indices. Stride is 44 bytes.
''' </summary>
<Editor(GetType(VertexEditor), GetType(UITypeEditor))> _
<Browsable(True)> _
Public Structure FVFPositionNormalTexturedBlend3Indexed   'FVF.PositionNormalTextured2
#Region "Fields"
    Public Position As Vector3   'Transformed incoming Position
    Public W1 As Single          'Weight 1
    Public W2 As Single          'Weight 2
    Public Indices As Int32          'Number of indices
    Public Normal As Vector3      'Normal of the polygon
    Public Tu As Single
    Public Tv As Single
#End Region

#Region "Methods"
    ''' <summary>
    ''' Constant that holds this FVF format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Format As VertexFormats = (VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1 Or VertexFormats.PositionBlend3 Or VertexFormats.LastBetaUByte4)
#End Region
End Structure

''' <summary>
''' Stride is 12 + 16 + 12 + 8 = 48 bytes. Adding Position to this format would turn the
''' PositionBlend4 value into PositionBlend5.
''' </summary>
<Editor(GetType(VertexEditor), GetType(UITypeEditor))> _
<Browsable(True)> _
Public Structure FVFPositionNormalTexturedBlend4   'CustomVertex.PositionNormalTextured
#Region "Fields"
    Public Position As Vector3   'Transformed incoming Position
    Public W1 As Single          'Weight 1
    Public W2 As Single          'Weight 2
    Public W3 As Single          'Weight 3
    Public W4 As Single          'Weight 4
    Public Normal As Vector3      'Normal of the polygon
    Public Tu As Single
    Public Tv As Single
#End Region

#Region "Methods"
    ''' <summary>
    ''' Constant that holds this FVF format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Format As VertexFormats = (VertexFormats.Normal Or VertexFormats.Texture1 Or VertexFormats.PositionBlend4)
#End Region
End Structure

''' <summary>
''' Four slots: three weights and the packed Indices. Stride is 12 + 12 + 4 + 12 + 8 = 48 bytes.
''' </summary>
<Editor(GetType(VertexEditor), GetType(UITypeEditor))> _
<Browsable(True)> _
Public Structure FVFPositionNormalTexturedBlend4Indexed   'FVF.PositionNormalTextured2
#Region "Fields"
    Public Position As Vector3   'Transformed incoming Position
    Public W1 As Single          'Weight 1
    Public W2 As Single          'Weight 2
    Public W3 As Single          'Weight 3
    Public Indices As Int32          'Indices
    Public Normal As Vector3      'Normal of the polygon
    Public Tu As Single
    Public Tv As Single
#End Region

#Region "Methods"
    ''' <summary>
    ''' Constant that holds this FVF format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Format As VertexFormats = (VertexFormats.Normal Or VertexFormats.Texture1 Or VertexFormats.PositionBlend4 Or VertexFormats.LastBetaUByte4)
#End Region
End Structure

''' <summary>
''' Five slots: four weights, then W5, which LastBetaUByte4 makes Direct3D read as packed byte
''' indices; that is why W5 is Int32. Stride is 12 + 16 + 4 + 12 + 8 = 52 bytes.
''' </summary>
<Editor(GetType(VertexEditor), GetType(UITypeEditor))> _
<Browsable(True)> _
Public Structure FVFPositionNormalTexturedBlend5   'CustomVertex.PositionNormalTextured
#Region "Fields"
    Public Position As Vector3   'Transformed incoming Position
    Public W1 As Single          'Weight 1
    Public W2 As Single          'Weight 2
    Public W3 As Single          'Weight 3
    Public W4 As Single
    Public W5 As Int32
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
#End Region

#Region "Methods"
    ''' <summary>
    ''' Constant that holds this FVF format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Const Format As VertexFormats = (VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1 Or VertexFormats.PositionBlend5 Or VertexFormats.LastBetaUByte4)
#End Region
End Structure
