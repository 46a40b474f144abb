Imports Microsoft
Imports Microsoft.DirectX
Imports System.Drawing
Partial Public Class LineGrid
    Implements IDisposable
    Private Vertices1() As Direct3D.CustomVertex.PositionColored
    Private NumberOfCells1 As Int32
    Private WorldMatrix1 As DirectX.Matrix
    Private Size1 As Single
    Private CellSize1 As Single
    Private CELLSIZE2 As Single
    Friend GridColor1 As Int32
    Friend ColorChanged As Boolean
    Friend GridVB As Direct3D.VertexBuffer
    Friend VISIBLE1 As Boolean
    Friend Grid As Direct3D.Mesh
    Friend GridTexture As Direct3D.Texture
    Friend HighDepth As Boolean
    Friend stage As TextureStage

    Friend mat As Direct3D.Material

#Region "Properties"
    ''' <summary>
    ''' Stored in HighDepth. When false, the grid is pushed back along Z by cells × cell size × 2:
    ''' 40 cells of 0.5 give 40 units. When true, the world is identity.
    ''' </summary>
    Public Property Textured() As Boolean
        Get
            Return HighDepth

        End Get
        Set(ByVal Value As Boolean)
            HighDepth = Value
            If HighDepth = False Then
                WorldMatrix1 = DirectX.Matrix.Identity
                WorldMatrix1 = DirectX.Matrix.Translation(0, 0, -(NumberOfCells1 * CellSize1 * 2))

            Else
                WorldMatrix1 = DirectX.Matrix.Identity

            End If
        End Set
    End Property
    Public Property Enabled() As Boolean
        Get
            Return VISIBLE1
        End Get
        Set(ByVal Value As Boolean)
            VISIBLE1 = Value
        End Set
    End Property
    ''' <summary>
    ''' Stores the ARGB value and sets ColorChanged, and sets both diffuse fields of the material so
    ''' they agree.
    ''' </summary>
    Public Property GridColor() As Color
        Get
            Return Color.FromArgb(GridColor1)
        End Get
        Set(ByVal Value As Color)
            GridColor1 = Value.ToArgb
            ColorChanged = True
            mat.Diffuse = Value
            mat.DiffuseColor = Direct3D.ColorValue.FromColor(Value)
        End Set
    End Property
    Public Property World() As Matrix
        Get
            Return WorldMatrix1
        End Get
        Set(ByVal Value As Matrix)
            WorldMatrix1 = Value
        End Set
    End Property
    ''' <summary>
    ''' Derives the cell sizes as 2.5% and 10% of the size, so 100 gives 2.5 and 10. Create runs on
    ''' every assignment.
    ''' </summary>
    Public Property Size() As Single
        Get
            Return Size1
        End Get
        Set(ByVal Value As Single)
            Size1 = Value
            CellSize1 = Value * 0.025F
            CELLSIZE2 = Value * 0.1F
            Me.Create()
        End Set
    End Property
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean
    ''' <summary>
    ''' Each resource is disposed only if it is not already disposed, then cleared. Later calls skip
    ''' everything through disposedValue.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If GridVB IsNot Nothing Then
                    If Not GridVB.Disposed Then
                        GridVB.Dispose()
                    End If
                    GridVB = Nothing
                End If
                Vertices1 = Nothing
                If Grid IsNot Nothing Then
                    If Not Grid.Disposed Then
                        Grid.Dispose()
                    End If
                    Grid = Nothing
                End If

                If GridTexture IsNot Nothing Then
                    If Not GridTexture.Disposed Then
                        GridTexture.Dispose()
                    End If
                    GridTexture = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
