' Draws a square reference grid of coloured line segments on the X-Z plane, optionally over a
' plane textured with the Grid bitmap. Create fills a managed vertex buffer and the quad; it needs
' the device and must run before Render draws anything, since Render exits while GridVB is
' Nothing. Changing GridColor only sets a flag, and the next Render calls Create again to bake the
' new colour into the vertices, whereas setting Size calls Create at once. Render turns lighting
' off for its draws and restores it afterwards.
Imports Microsoft
Imports Microsoft.DirectX
Imports System.Drawing
Partial Public Class LineGrid
    Implements IDisposable
    ''' <summary>
    ''' Four vertices per grid index: the two ends of a line parallel to Z, then the two ends of a
    ''' line parallel to X.
    ''' </summary>
    Private Vertices1() As Direct3D.CustomVertex.PositionColored
    Private NumberOfCells1 As Int32
    Private WorldMatrix1 As DirectX.Matrix
    Private Size1 As Single
    Private CellSize1 As Single
    Private CELLSIZE2 As Single
    ''' <summary>
    ''' ARGB value that Create writes into every vertex.
    ''' </summary>
    Friend GridColor1 As Int32
    ''' <summary>
    ''' Set by the GridColor setter and cleared by Create; Render rebuilds the grid while it is set.
    ''' </summary>
    Friend ColorChanged As Boolean
    Friend GridVB As Direct3D.VertexBuffer
    Friend VISIBLE1 As Boolean
    Friend Grid As Direct3D.Mesh
    Friend GridTexture As Direct3D.Texture
    ''' <summary>
    ''' Backing flag of Textured. Render draws the textured quad only when this is True and a
    ''' texture exists.
    ''' </summary>
    Friend HighDepth As Boolean
    Friend stage As TextureStage

    Friend mat As Direct3D.Material

#Region "Properties"
    Public Property Textured() As Boolean
        Get
            Return HighDepth

        End Get
        Set(ByVal Value As Boolean)
            HighDepth = Value
            ' Turning texturing off moves the grid back along −Z by twice its full extent; for
            ' example, 10 cells of 1 give a translation of (0, 0, −20). Turning it on restores
            ' identity. Either way, a matrix set through World is replaced.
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
    Public Property GridColor() As Color
        Get
            Return Color.FromArgb(GridColor1)
        End Get
        Set(ByVal Value As Color)
            ' The material diffuse is updated as well because Render puts mat on the device. The
            ' vertex colours change only when Create runs again.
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
    Public Property Size() As Single
        Get
            Return Size1
        End Get
        Set(ByVal Value As Single)
            Size1 = Value
            ' Cell size is 2.5% of Size, so Size 400 gives cells of 10. Create runs immediately,
            ' so the device must already exist.
            CellSize1 = Value * 0.025F
            CELLSIZE2 = Value * 0.1F
            Me.Create()
        End Set
    End Property
#End Region

#Region "Create and Render"
    Private Quad() As Direct3D.CustomVertex.PositionTextured

    ''' <summary>
    ''' A grid of NumberOfCells by NumberOfCells cells of CellSize on the X-Z plane, centred on the
    ''' origin, grey and visible. Create builds it.
    ''' </summary>
    Public Sub New(ByVal NumberOfCells As Integer, ByVal CellSize As Single)
        NumberOfCells1 = NumberOfCells
        CellSize1 = CellSize
        ' Uses the same 0.025 factor in reverse, so cells of 1 give Size 40.
        Size1 = CellSize / 0.025F
        CELLSIZE2 = Size1 * 0.1F
        WorldMatrix1 = DirectX.Matrix.Identity
        VISIBLE1 = True
        GridColor = Color.Gray
    End Sub

    ''' <summary>
    ''' Builds a line along each cell edge in GridColor into GridVB and, for a textured grid, a
    ''' plane under the lines with the Grid image tiled once a cell. Needs the core device.
    ''' </summary>
    Public Sub Create()
        ' Releases the previous buffer and texture first, since Size and colour changes call
        ' Create repeatedly.
        If GridVB IsNot Nothing AndAlso Not GridVB.Disposed Then GridVB.Dispose()
        If GridTexture IsNot Nothing AndAlso Not GridTexture.Disposed Then GridTexture.Dispose()
        ' For example, 2 cells of 1 give half = 1, grid indices at −1, 0 and 1, and 12 vertices
        ' forming 6 lines.
        Dim half As Single = NumberOfCells1 * CellSize1 / 2
        ReDim Vertices1((NumberOfCells1 + 1) * 4 - 1)
        For i As Integer = 0 To NumberOfCells1
            Dim p As Single = -half + i * CellSize1
            Vertices1(i * 4) = New Direct3D.CustomVertex.PositionColored(p, 0, -half, GridColor1)
            Vertices1(i * 4 + 1) = New Direct3D.CustomVertex.PositionColored(p, 0, half, GridColor1)
            Vertices1(i * 4 + 2) = New Direct3D.CustomVertex.PositionColored(-half, 0, p, GridColor1)
            Vertices1(i * 4 + 3) = New Direct3D.CustomVertex.PositionColored(half, 0, p, GridColor1)
        Next
        GridVB = New Direct3D.VertexBuffer(GetType(Direct3D.CustomVertex.PositionColored), Vertices1.Length, StrongInternals.CoreReference.Direct3DDevice, Direct3D.Usage.WriteOnly, Direct3D.CustomVertex.PositionColored.Format, Direct3D.Pool.Managed)
        GridVB.SetData(Vertices1, 0, Direct3D.LockFlags.None)
        ' Corners are ordered for a two-triangle strip covering the square. V runs from
        ' NumberOfCells at −Z to 0 at +Z, and U from 0 at −X to NumberOfCells at +X.
        Quad = New Direct3D.CustomVertex.PositionTextured() { _
            New Direct3D.CustomVertex.PositionTextured(-half, 0, -half, 0, NumberOfCells1), _
            New Direct3D.CustomVertex.PositionTextured(-half, 0, half, 0, 0), _
            New Direct3D.CustomVertex.PositionTextured(half, 0, -half, NumberOfCells1, NumberOfCells1), _
            New Direct3D.CustomVertex.PositionTextured(half, 0, half, NumberOfCells1, 0)}
        GridTexture = Texture.FromBitmapEx(My.Resources.Grid)
        ' The buffer now carries the current colour.
        ColorChanged = False
    End Sub

    ''' <summary>
    ''' Draws the grid unlit at its world matrix; a colour change since Create rebuilds it first.
    ''' </summary>
    Public Sub Render()
        If Not VISIBLE1 OrElse GridVB Is Nothing Then Exit Sub
        If ColorChanged Then Create()
        With StrongInternals.CoreReference
            Dim Lighting As Boolean = .RenderManager.Lighting
            .RenderManager.Lighting = False
            .World = WorldMatrix1
            .DeviceVar.Material = mat
            ' The quad is drawn before the lines so the lines land on top of it.
            If HighDepth AndAlso GridTexture IsNot Nothing Then
                .DeviceVar.SetTexture(0, GridTexture)
                .DeviceVar.VertexFormat = Direct3D.CustomVertex.PositionTextured.Format
                .DeviceVar.DrawUserPrimitives(Direct3D.PrimitiveType.TriangleStrip, 2, Quad)
            End If
            ' Clearing stage 0 keeps the lines untextured, coloured only by their vertices.
            .DeviceVar.SetTexture(0, Nothing)
            .DeviceVar.VertexFormat = Direct3D.CustomVertex.PositionColored.Format
            .DeviceVar.SetStreamSource(0, GridVB, 0)
            ' LineList uses two vertices per primitive, so the count is half the vertex array.
            .DeviceVar.DrawPrimitives(Direct3D.PrimitiveType.LineList, 0, Vertices1.Length \ 2)
            .RenderManager.Lighting = Lighting
        End With
    End Sub
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean
    ''' <summary>
    ''' Releases the vertex buffer, mesh and texture only once; the flag makes later calls do
    ''' nothing.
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
