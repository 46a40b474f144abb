' Builds a textured terrain mesh from a height-map image and exposes its bounds and statistics.
' Create is the entry point: it loads the surface texture, then LoadHeightMapfromImage resamples
' the image to a square, samples every fourth pixel into an elevation grid, smooths it and hands
' it to LoadVertexBuffer, which fills the vertex and index arrays and calls CreateNormals. Create
' then copies those arrays into a managed Direct3D mesh, recomputes normals, optimizes it, derives
' the bounding box and sphere and drops the arrays. The grid sizes, counts and index-width flag
' are shared fields set during loading, so these helpers only work in that order. Dispose releases
' the textures and the mesh, and Create can rebuild afterwards.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports StrongInternals.CoreReference
Public Class Scanner
    Implements IDisposable
    Private _disposed As Boolean

    ''' <summary>
    ''' Grid size in samples along X and Z, set by ComputeValues. They are equal because the image
    ''' is made square first, which is why row offsets below use _numberOfVerticesZ as the stride
    ''' even when stepping along X.
    ''' </summary>
    Private _numberOfVerticesX As Integer
    Private _numberOfVerticesZ As Integer
    Private CollisionMap As List(Of RectangleF)
    Private CollisionHeight As List(Of Single)
    Private _totalNumberOfVertices As Integer
    Friend objMesh As Mesh 'DirectX Mesh Object Representing the terrain
    Friend Name1 As String
    Private Created1 As Boolean
    Private _totalNumberOfTriangles As Integer
    Private _totalNumberOfIndicies As Integer

#Region "Variables"

    ''' <summary>
    ''' Row-major elevation grid with one value per sample, indexed row * _numberOfVerticesZ +
    ''' column. It only holds data between loading and the end of Create, which sets it to Nothing.
    ''' </summary>
    Private _elevations() As Single
    Private _vertices() As CustomVertex.PositionNormalTextured
    ''' <summary>
    ''' Both index arrays are allocated in LoadVertexBuffer, but only the one matching flag is
    ''' filled and copied to the mesh: _indices for 32-bit, _indices16 otherwise.
    ''' </summary>
    Private _indices() As Int32
    Private _indices16() As Int16
    ''' <summary>
    ''' Set to Use32Bit during loading when the device supports 32-bit indices. Otherwise it keeps
    ''' its default, which selects the 16-bit path in both LoadVertexBuffer and Create.
    ''' </summary>
    Private flag As MeshFlags
    Private TextureFileName As String
    Friend Texture1 As Texture
    Friend HeightMapTexture1 As Texture 'Used to maintain a refrence to the heightMap image file
    Friend HeightMapPath As String
    Private PlainPartisionCount As Integer
    Friend BoundingBox1 As BoundingBox
    Friend Boundingsphere1 As BoundingSphere
    ''' <summary>
    ''' Multiplier on elevations. A value of 0 leaves heights in the raw 0 to 3 range produced from
    ''' pixel colors.
    ''' </summary>
    Friend ScaleHeight As Single
    ''' <summary>
    ''' Texture repeat counts along U and V. They start at 1,1 in the constructor and are baked into
    ''' the vertex texture coordinates, so a change only shows after the next Create.
    ''' </summary>
    Private Tile As Vector2

#End Region

#Region "        Properties        "


    ''' <summary>
    ''' Gets or sets the Texture from the terrain.
    ''' </summary>
    Public Property Texture() As Texture
        Get
            Return Texture1
        End Get
        Set(ByVal Value As Texture)
            Texture1 = Value
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the path of the Texture file of the terrain.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public Property TexturePath() As String
        Get
            Return TextureFileName
        End Get
        Set(ByVal value As String)
            TextureFileName = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the number of times the Texture is tiled Horizontaly.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public Property TileU() As Integer
        Get
            Return Tile.X
        End Get
        Set(ByVal value As Integer)
            ' Values below 1 are ignored and the previous count stays.
            If value >= 1 Then Tile.X = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the number of times the Texture is tiled Vertically.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public Property TileV() As Integer
        Get
            Return Tile.Y
        End Get
        Set(ByVal value As Integer)
            If value >= 1 Then Tile.Y = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the Name of this Terrain.
    ''' </summary>
    <System.ComponentModel.Category("Misc")> _
    Public Property Name() As String
        Get
            Return Name1
        End Get
        Set(ByVal value As String)
            ' An empty name is ignored, so the name is never blank after construction.
            If Not value = "" Then Name1 = value
        End Set
    End Property
    ''' <summary>
    ''' Determine wether the terrain is created or not.
    ''' </summary>
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property Created() As Boolean
        Get
            Return Created1
        End Get
    End Property

    ''' <summary>
    ''' Gets the total number of vertices of the terrain.
    ''' </summary>
    <System.ComponentModel.Category("Terrain Attributes")> _
    <ComponentModel.DisplayName("Number Of Vertices")> _
    Public ReadOnly Property NumberofVertices() As Integer
        Get
            ' Reads from the mesh, so it is only valid after Create has run; before that objMesh
            ' is Nothing.
            Return objMesh.NumberVertices
        End Get
    End Property


    ''' <summary>
    ''' Gets the total number of triangulated faces of the terrain.
    ''' </summary>
    <System.ComponentModel.Category("Terrain Attributes")> _
        <ComponentModel.DisplayName("Number Of Faces")> _
    Public ReadOnly Property NumberofFaces() As Integer
        Get
            ' Like NumberofVertices, this needs a created mesh. It equals the triangle count
            ' computed from the grid, two per cell.
            Return objMesh.NumberFaces
        End Get
    End Property

    ''' <summary>
    ''' Gets or Sets Height Map Image path.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property HeightMapFilePath() As String
        Get
            Return HeightMapPath
        End Get
        Set(ByVal value As String)
            HeightMapPath = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Height Map Image.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property HeightMap() As Texture
        Get
            Return HeightMapTexture1
        End Get
        Set(ByVal value As Texture)
            HeightMapTexture1 = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Bounding Box.
    ''' </summary>
    Public Property BoundingBox() As BoundingBox
        Get
            Return BoundingBox1
        End Get
        Set(ByVal Value As BoundingBox)
            BoundingBox1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the BoundingSphere.
    ''' </summary>
    Public Property BoundingSphere() As BoundingSphere
        Get
            Return Boundingsphere1
        End Get
        Set(ByVal Value As BoundingSphere)
            Boundingsphere1 = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Replaces image with a copy redrawn at the given size. The source is stretched, not cropped,
    ''' so a 300x200 bitmap redrawn at 200x200 keeps all its content, squeezed horizontally. The
    ''' original bitmap is disposed and the ByRef parameter then points at the new one.
    ''' </summary>
    Private Shared Sub AdjustImage(ByRef image As Bitmap, ByVal Width As Integer, ByVal Height As Integer)
        Dim newImage As New Bitmap(Width, Height)
        Dim g As Graphics = Graphics.FromImage(newImage)
        g.DrawImage(image, New Rectangle(0, 0, Width, Height), _
        New Rectangle(0, 0, image.Width, image.Height), _
        GraphicsUnit.Pixel)
        g.Dispose()
        image.Dispose()
        image = newImage
    End Sub

    ''' <summary>
    ''' Creates the terrain object.
    ''' </summary>
    ''' <summary>
    ''' A scanner whose mesh Create builds from a height-map image, textured with the file
    ''' TextureFileName, its heights scaled by ScaleHeight (0 leaves them unscaled).
    ''' </summary>
    Public Sub New(ByVal TextureFileName As String, ByVal ScaleHeight As Single)
        Me.TextureFileName = TextureFileName
        Me.ScaleHeight = ScaleHeight
        ' Tiling starts at one repeat per axis; TileU and TileV never accept anything lower.
        Tile = New Vector2(1, 1)
        Name1 = "Scanner"
    End Sub

    ''' <summary>
    ''' Builds or rebuilds the terrain from the height-map file HeighMap. The first call loads the
    ''' surface texture and wraps a TextureException in a TerrainException. Later calls keep that
    ''' texture and dispose the old mesh instead. The vertex and index arrays are released at the
    ''' end, so afterwards the mesh holds the only copy of the geometry.
    ''' </summary>
    Sub Create(ByVal HeighMap As String)
        ' On a rebuild with a different height-map path, the cached height-map texture is released
        ' so that LoadHeightMapfromImage loads the new file instead of reusing the old image.
        If Created1 AndAlso HeighMap <> HeightMapPath AndAlso HeightMapTexture1 IsNot Nothing Then
            If Not HeightMapTexture1.Disposed Then HeightMapTexture1.Dispose()
            HeightMapTexture1 = Nothing
        End If
        HeightMapPath = HeighMap
        If Created1 = False Then
            Texture1 = Texture.CreateNewTexture(TextureFileName, 0, 0, 0, Usage.None, Pool.Managed, Format.A8R8G8B8, Filter.Linear, "Unknamed")
            Try
                Texture1.Create()
            Catch ex As TextureException
                Throw New TerrainException("Terrain Texture could not be found", ex)
            End Try
        Else
            ' On the rebuild path Created1 is cleared first, so a failure while reloading leaves
            ' the scanner reported as not created.
            Created1 = False
            objMesh.Dispose()
            objMesh = Nothing
            _vertices = Nothing
            _indices16 = Nothing
            _indices = Nothing
            _elevations = Nothing
        End If
        ' Fills _vertices and the index array selected by flag, and sets the vertex, triangle and
        ' index counts that the Mesh constructor below needs.
        LoadHeightMapfromImage(HeighMap, ScaleHeight)

        ' The mesh's index width must match the array passed to SetIndexBufferData, so the branch
        ' follows the flag chosen during loading.
        If flag = MeshFlags.Use32Bit Then
            ' The vertex format of position, normal and one texture coordinate matches the layout
            ' of CustomVertex.PositionNormalTextured held in _vertices.
            objMesh = New Mesh(_totalNumberOfTriangles, _totalNumberOfVertices, MeshFlags.Use32Bit Or MeshFlags.Managed, VertexFormats.PositionNormal Or VertexFormats.Texture1, StrongInternals.CoreReference.Direct3DDevice)
            ' The arrays are set to Nothing at the end of Create, so from then on the mesh buffers
            ' are what hold the geometry.
            objMesh.SetVertexBufferData(_vertices, LockFlags.None)
            objMesh.SetIndexBufferData(_indices, LockFlags.None)
        Else
            objMesh = New Mesh(_totalNumberOfTriangles, _totalNumberOfVertices, MeshFlags.Managed, VertexFormats.PositionNormal Or VertexFormats.Texture1, StrongInternals.CoreReference.Direct3DDevice)
            objMesh.SetVertexBufferData(_vertices, LockFlags.None)
            objMesh.SetIndexBufferData(_indices16, LockFlags.None)
        End If
        ' Adjacency from the mesh's point representatives feeds both ComputeNormals and
        ' OptimizeInPlace, so it is computed once before either.
        Dim adjacency As Integer() = objMesh.ConvertPointRepsToAdjacency()
        objMesh.ComputeNormals(adjacency)
        ' Reorders faces for the vertex cache. The bounds are computed after this step and do not
        ' depend on vertex order.
        objMesh.OptimizeInPlace(Direct3D.MeshFlags.OptimizeVertexCache, adjacency)
        BoundingBox1 = New BoundingBox
        ' Locked read-only so the bounding helpers can read the raw vertex stream. It is unlocked,
        ' and the stream disposed, only after both the box and the sphere are computed.
        Dim vertexData As GraphicsStream = objMesh.LockVertexBuffer(LockFlags.ReadOnly)

        ''Calculate the bounding box for the mesh.
        Dim Max, Min As Microsoft.DirectX.Vector3
        ' Min and Max are the axis-aligned extremes over all vertex positions. Because vertices
        ' were centered on X, Z and mid-height, a 64-sample grid spans -32 to 31 on X and Z.
        Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingBox(vertexData, _
        objMesh.NumberVertices, objMesh.NumberBytesPerVertex, Min, Max)
        BoundingBox1._Min = Min
        BoundingBox1._Max = Max


        Dim BoundingSphere As New BoundingSphere
        Dim center As Microsoft.DirectX.Vector3
        Dim radius As Single

        ' The sphere is computed from the same locked stream as the box, before the buffer is
        ' unlocked.
        radius = Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingSphere(vertexData, _
        objMesh.NumberVertices, objMesh.NumberBytesPerVertex, center)

        BoundingSphere.CenterVar = center
        BoundingSphere.RadiusVar = radius
        Boundingsphere1 = BoundingSphere
        ' The Back fields receive a second copy of the bounds as computed here. The sphere keeps a
        ' copy of its center only, not its radius.
        BoundingBox1._MinBack = BoundingBox1._Min
        BoundingBox1._MaxBack = BoundingBox1._Max
        Boundingsphere1.centerback = Boundingsphere1.CenterVar
        objMesh.UnlockVertexBuffer()

        vertexData.Dispose()
        vertexData = Nothing
        ' Marked created only once the mesh and bounds exist. The CPU arrays are dropped next, so
        ' any later change of geometry needs another Create.
        Created1 = True
        _vertices = Nothing
        _indices = Nothing
        _indices16 = Nothing
        _elevations = Nothing
        ' Clearing _disposed lets a previously disposed scanner be rebuilt by calling Create
        ' again.
        _disposed = False
    End Sub

    ''' <summary>
    ''' Turns the height-map file into a smoothed elevation grid and then into vertex data. It
    ''' throws ArgumentException for an empty name and rethrows a missing file as
    ''' FileNotFoundException carrying the file name.
    ''' </summary>
    Private Sub LoadHeightMapfromImage(ByVal fileName As String, ByVal ScaleHeight As Single)
        If fileName = "" Then
            Throw New ArgumentException("File Name can not be an empty string. You must specify a valid File Name.")
        End If
        Dim image As Bitmap
        Try

            ' An existing height-map texture is reused; Create releases it first when the height
            ' map path changes.
            If HeightMapTexture1 Is Nothing Then
                HeightMapTexture1 = Texture.CreateNewTexture(fileName, 0, 0, 0, Usage.None, Pool.Managed, Format.Unknown, Filter.Linear, "Unknamed")
            End If
            ' A texture that an earlier attempt left uncreated is created here, before it is
            ' converted to a bitmap.
            If HeightMapTexture1.Created = False Then HeightMapTexture1.Create()
            image = HeightMapTexture1.ToBitmap
        Catch ex As System.IO.FileNotFoundException
            Throw New System.IO.FileNotFoundException(fileName + " Not found.")
        End Try

        Dim RemainderH As Integer
        Dim QuotientH As Integer
        Dim RemainderW As Integer
        Dim QuotientW As Integer
        ' Odd dimensions are padded to even by stretching in one extra row or column, then the
        ' longer side is shrunk to the shorter so the grid is square. For example, a 300-wide,
        ' 255-high image becomes 300x256 and then 256x256.
        QuotientH = System.Math.DivRem(image.Height, 2, RemainderH)
        QuotientW = System.Math.DivRem(image.Width, 2, RemainderW)

        If Not RemainderH = 0 Then AdjustImage(image, image.Width, image.Height + 1)
        If Not RemainderW = 0 Then AdjustImage(image, image.Width + 1, image.Height)
        If image.Height > image.Width Then
            AdjustImage(image, image.Width, image.Width)
        ElseIf image.Height < image.Width Then
            AdjustImage(image, image.Height, image.Height)
        End If

        ' One sample is taken per four pixels in each direction, so a 256x256 image gives a 64x64
        ' grid of 4096 vertices.
        ComputeValues(image.Width \ 4, image.Height \ 4)

        Dim i, j, k, l, p As Integer
        Dim pixelColor As Color
        Dim height As Single
        ' With 32-bit indices any size is accepted. Otherwise more than 32767 vertices cannot be
        ' addressed by Short indices, and loading stops with a GeometryException whose message
        ' lists the driver limits.
        If StrongInternals.CoreReference.CoreCapabilities.ODC.CanUse32BitIndices1 = True Then
            flag = MeshFlags.Use32Bit
        ElseIf _totalNumberOfVertices > 32767 Then
            Throw New GeometryException("The mapp supplied generates more vertices than what the current VideoDriver Supports for an index buffer." & vbCrLf & "Please chuse a lower resolution map." & vbCrLf & "Terrain Output information: " & vbCrLf & "The Driver supports only a maximum of: " & StrongInternals.CoreReference.CoreCapabilities.PrimitiveCapabilities.MaxPrimitivesAllowed & " Triangles. " & vbCrLf & "Using int16 indices for rendering due to : Hardware only support 16 bit indices." & vbCrLf & "Number of Vertices generated: " & _totalNumberOfVertices.ToString & vbCrLf & "Int16 (Short) Max value is: " & Int16.MaxValue.ToString & vbCrLf & "The Driver supports only a maximum of: " & StrongInternals.CoreReference.CoreCapabilities.PrimitiveCapabilities.MaxPrimitiveIndices.ToString & " Indices." & vbCrLf & "Number of generated Indices from Image: " & _totalNumberOfIndicies.ToString & " Indices")
        End If
        'Create space to hold the elevation information
        ReDim _elevations(((_numberOfVerticesX * _numberOfVerticesZ)))
        Dim maxHeight As Single
        Dim minHeight As Single
        For i = 0 To _numberOfVerticesZ - 1
            For j = 0 To _numberOfVerticesX - 1
                ' Get the height data value for the current vertex.
                pixelColor = image.GetPixel((j * 4), (i * 4))
                ' Height is the channel sum divided by 255, giving 0 for black and 3 for white;
                ' with ScaleHeight 10, a white pixel becomes 30.
                height = ((CType(pixelColor.R, Integer) _
                            + CType(pixelColor.G, Integer) _
                            + CType(pixelColor.B, Integer)) / 255.0F)
                If ScaleHeight = 0 Then
                    _elevations((i * _numberOfVerticesZ) + j) = height * 1.0F
                Else
                    _elevations((i * _numberOfVerticesZ) + j) = height * ScaleHeight
                End If
            Next j
        Next i

        ' Starting at Single.MaxValue makes the first elevation the minimum; maxHeight starts at
        ' its default of 0.
        minHeight = Single.MaxValue
        'Smoothing


        For k = 0 To _numberOfVerticesZ - 1

            ' Smoothing works in place, row by row. In the first row each value is blended toward
            ' its right and lower neighbors with weight 0.2. Interior rows blend toward all four
            ' neighbors. The last row blends toward its right, left and upper neighbors with
            ' weight 0.3. Because values are overwritten as the loop advances, the left and upper
            ' neighbors used are already smoothed.
            For l = 0 To _numberOfVerticesX - 1
                If k = 0 Then
                    ' The right neighbor is skipped on the last column because l + 1 would reach
                    ' the first sample of the next row.
                    If l < _numberOfVerticesX - 1 Then _elevations((k * _numberOfVerticesZ) + l) = MathAide.LerpCosine(_elevations((k * _numberOfVerticesZ) + l), _elevations((k * _numberOfVerticesZ) + l + 1), 0.2)
                    ' One stride ahead is the sample directly below, in the next row.
                    _elevations((k * _numberOfVerticesZ) + l) = MathAide.LerpCosine(_elevations((k * _numberOfVerticesZ) + l), _elevations((k * _numberOfVerticesZ) + l + _numberOfVerticesZ), 0.2)

                ElseIf k < _numberOfVerticesZ - 1 Then
                    'average out the neighborhood height value for smooth hills instead of
                    ' sharp slopes.
                    If l < _numberOfVerticesX - 1 Then _elevations((k * _numberOfVerticesZ) + l) = MathAide.LerpCosine(_elevations((k * _numberOfVerticesZ) + l), _elevations((k * _numberOfVerticesZ) + l + 1), 0.4)
                    _elevations((k * _numberOfVerticesZ) + l) = MathAide.LerpCosine(_elevations((k * _numberOfVerticesZ) + l), _elevations((k * _numberOfVerticesZ) + l + _numberOfVerticesZ), 0.4)
                    ' A left neighbor exists only past the first column, hence the l > 0 guard.
                    ' The upper neighbor always exists in interior rows.
                    If l > 0 Then _elevations((k * _numberOfVerticesZ) + l) = MathAide.LerpCosine(_elevations((k * _numberOfVerticesZ) + l), _elevations((k * _numberOfVerticesZ) + l - 1), 0.1)
                    _elevations((k * _numberOfVerticesZ) + l) = MathAide.LerpCosine(_elevations((k * _numberOfVerticesZ) + l), _elevations((k * _numberOfVerticesZ) + l - _numberOfVerticesZ), 0.4)
                Else
                    ' The last row has no lower neighbor, so only the right, left and upper
                    ' samples are blended in.
                    If l < _numberOfVerticesX - 1 Then _elevations((k * _numberOfVerticesZ) + l) = MathAide.LerpCosine(_elevations((k * _numberOfVerticesZ) + l), _elevations((k * _numberOfVerticesZ) + l + 1), 0.3)
                    If l > 0 Then _elevations((k * _numberOfVerticesZ) + l) = MathAide.LerpCosine(_elevations((k * _numberOfVerticesZ) + l), _elevations((k * _numberOfVerticesZ) + l - 1), 0.3)
                    _elevations((k * _numberOfVerticesZ) + l) = MathAide.LerpCosine(_elevations((k * _numberOfVerticesZ) + l), _elevations((k * _numberOfVerticesZ) + l - _numberOfVerticesZ), 0.3)

                End If

                ' Get the maximum and minimum height data value from all
                ' the elevation data for the terrain.
                maxHeight = System.Math.Max(maxHeight, _elevations((k * _numberOfVerticesZ) + l))
                ' The extremes are taken after smoothing, so the centering below matches the final
                ' heights.
                minHeight = System.Math.Min(minHeight, _elevations((k * _numberOfVerticesZ) + l))
            Next l
        Next k


        ' Mid-height between the extremes. Subtracting it in LoadVertexBuffer puts the terrain's
        ' vertical center at 0; for example, heights 0.5 to 2.5 become -1 to 1.
        Dim center As Single = CSng(minHeight + maxHeight) / 2.0
        LoadVertexBuffer(center)

        'cleanup
        image.Dispose()
        image = Nothing

    End Sub

    'This method calculates just the number of vertices and indices
    'that are required.
    Private Sub ComputeValues(ByVal width As Integer, ByVal height As Integer)

        _numberOfVerticesX = width
        _numberOfVerticesZ = height
        _totalNumberOfVertices = _numberOfVerticesX * _numberOfVerticesZ

        'Compute indices count
        _totalNumberOfIndicies = (_numberOfVerticesZ - 1) * (_numberOfVerticesX - 1) * 2 * 3
        ' Each cell between four neighboring samples becomes two triangles of three indices. A
        ' 64x64 grid has 63x63 cells, which gives 23814 indices and 7938 triangles.
        _totalNumberOfTriangles = _totalNumberOfIndicies \ 3

    End Sub


    ''' <summary>
    ''' Fills _vertices from the elevation grid and writes two triangles per cell into the index
    ''' array that matches flag. Both branches compute the same data and differ only in index width.
    ''' center is subtracted from every height. The method ends with CreateNormals, which needs
    ''' every position already filled in.
    ''' </summary>
    Private Sub LoadVertexBuffer(ByVal center As Single)

        Dim j, k, p, l As Int32
        ' vertexCount is the row-major index of the current vertex. It advances once per sample,
        ' including the last row and column, which start no triangles.
        Dim vertexCount As Integer
        Dim buildvertex As CustomVertex.PositionNormalTextured
        ReDim _vertices(_totalNumberOfVertices - 1)
        Dim i As Integer = 0
        Dim vertexSet As RectangleF = New RectangleF
        ReDim _indices(_totalNumberOfIndicies - 1)
        ReDim _indices16(_totalNumberOfIndicies - 1)
        If flag = MeshFlags.Use32Bit Then


            'Fill the vertex buffer with the needed information.
            For i = 0 To _numberOfVerticesZ - 1
                j = 0

                For j = 0 To _numberOfVerticesX - 1
                    ' X and Z are centered on the origin: with 64 samples per side, positions run
                    ' from -32 to 31.
                    buildvertex.X = j - (_numberOfVerticesX / 2.0F)
                    buildvertex.Z = i - (_numberOfVerticesZ / 2.0F)
                    buildvertex.Y = _elevations((i * _numberOfVerticesZ) + j) - center
                    ' Texture coordinates step by Tile divided by the sample count; with 64
                    ' samples and Tile 1, the last sample gets 63/64.
                    buildvertex.Tu = 1.0F / _numberOfVerticesX * j * Tile.X
                    buildvertex.Tv = 1.0F / _numberOfVerticesZ * i * Tile.Y
                    _vertices((i * _numberOfVerticesZ) + j) = buildvertex
                    'set up the indice buffer
                    If i < _numberOfVerticesZ - 1 AndAlso j < _numberOfVerticesX - 1 Then
                        ' For the cell starting at vertex v, with X samples per row, the triangles
                        ' are (v+X+1, v+1, v) and (v+X+1, v, v+X). With X = 4 and v = 0 that is
                        ' (5, 1, 0) and (5, 0, 4).
                        _indices(k) = (vertexCount) + (_numberOfVerticesX + 1)
                        k = k + 1
                        _indices(k) = (vertexCount) + 1
                        k = k + 1
                        _indices(k) = (vertexCount)
                        k = k + 1
                        _indices(k) = (vertexCount) + (_numberOfVerticesX + 1)
                        k = k + 1
                        _indices(k) = (vertexCount)
                        k = k + 1
                        _indices(k) = (vertexCount) + _numberOfVerticesX
                        k = k + 1
                        vertexCount = vertexCount + 1
                    Else
                        vertexCount = vertexCount + 1
                    End If
                Next j
            Next i


        Else
            'Fill the vertex buffer with the needed information.
            For i = 0 To _numberOfVerticesZ - 1
                p = 0

                For p = 0 To _numberOfVerticesX - 1
                    buildvertex.X = p - (_numberOfVerticesX / 2.0F)
                    buildvertex.Z = i - (_numberOfVerticesZ / 2.0F)
                    buildvertex.Y = _elevations((i * _numberOfVerticesZ) + p) - center
                    buildvertex.Tu = 1.0F / _numberOfVerticesX * p * Tile.X
                    buildvertex.Tv = 1.0F / _numberOfVerticesZ * i * Tile.Y
                    _vertices((i * _numberOfVerticesZ) + p) = buildvertex
                    'set up the indice buffer
                    If i < _numberOfVerticesZ - 1 AndAlso p < _numberOfVerticesX - 1 Then
                        ' These are the same two triangles as in the 32-bit branch, narrowed to
                        ' Short. The vertex limit checked during loading keeps every index at or
                        ' below 32766.
                        _indices16(l) = CType((vertexCount) + (_numberOfVerticesX + 1), Short)
                        l = l + 1
                        _indices16(l) = CType((vertexCount) + 1, Short)
                        l = l + 1
                        _indices16(l) = CType((vertexCount), Short)
                        l = l + 1
                        _indices16(l) = CType((vertexCount) + (_numberOfVerticesX + 1), Short)
                        l = l + 1
                        _indices16(l) = CType((vertexCount), Short)
                        l = l + 1
                        _indices16(l) = CType((vertexCount) + _numberOfVerticesX, Short)
                        l = l + 1
                        vertexCount = vertexCount + 1
                    Else
                        vertexCount = vertexCount + 1
                    End If
                Next p
            Next i
        End If

        If PlainPartisionCount > 2 Then
            If PlainPartisionCount < 4 Then PlainPartisionCount = 4
            Dim Step1 As Integer = _numberOfVerticesZ \ PlainPartisionCount
            Dim Current As Integer
            For j = 0 To _numberOfVerticesZ - 1 - Step1 Step Step1
                For k = 0 To _numberOfVerticesZ - Step1 Step Step1
                    Current = (j * _numberOfVerticesZ) + k + Step1 + _numberOfVerticesZ * Step1
                    Try
                        vertexSet.X = _vertices((j * _numberOfVerticesZ) + k).X
                        vertexSet.Y = _vertices((j * _numberOfVerticesZ) + k).Z
                        If k = _numberOfVerticesZ - Step1 Then
                            Dim xDecrement As Single = vertexSet.X - _vertices(Current - 1).X
                            Dim yDecrement As Single = vertexSet.Y - _vertices(Current - 1).Z
                            If xDecrement < 0 Then xDecrement = -xDecrement
                            If yDecrement < 0 Then yDecrement = -yDecrement
                            vertexSet.Width = xDecrement
                            vertexSet.Height = yDecrement
                            CollisionHeight.Add(_vertices((j * _numberOfVerticesZ) + k).Y)
                            CollisionHeight.Add(_vertices(Current).Y)
                        Else
                            Dim xDecrement As Single = vertexSet.X - _vertices(Current).X
                            Dim yDecrement As Single = vertexSet.Y - _vertices(Current).Z
                            If xDecrement < 0 Then xDecrement = -xDecrement
                            If yDecrement < 0 Then yDecrement = -yDecrement
                            vertexSet.Width = xDecrement
                            vertexSet.Height = yDecrement
                            CollisionHeight.Add(_vertices((j * _numberOfVerticesZ) + k).Y)
                            CollisionHeight.Add(_vertices(Current).Y)
                        End If

                    Catch ex As System.IndexOutOfRangeException
                        MsgBox(Current)
                        MsgBox(k & "    " & j)

                    End Try
                    CollisionMap.Add(vertexSet)
                Next k
            Next j
        End If
        ' Normals are computed only after all positions exist, because each interior normal reads
        ' its four neighbors.
        CreateNormals()
    End Sub

    ''' <summary>
    ''' Sets a normal on each interior vertex from central differences: the right-minus-left vector
    ''' and the next-row-minus-previous-row vector are crossed and normalized. Border vertices are
    ''' skipped because one of those neighbors would be missing, so they keep the default normal
    ''' they were built with.
    ''' </summary>
    Private Sub CreateNormals()
        Dim a, b As Integer
        Dim Vector1, Vector2, NormalVector As Microsoft.DirectX.Vector3
        For a = 1 To _numberOfVerticesZ - 2
            For b = 1 To _numberOfVerticesX - 2
                Vector1 = Microsoft.DirectX.Vector3.Subtract(_vertices(a * _numberOfVerticesZ + b + 1).Position, _vertices(a * _numberOfVerticesZ + b - 1).Position)
                Vector2 = Microsoft.DirectX.Vector3.Subtract(_vertices((a + 1) * _numberOfVerticesZ + b).Position, _vertices((a - 1) * _numberOfVerticesZ + b).Position)
                ' This operand order makes the normal point along +Y on flat ground: (0,0,2)
                ' crossed with (2,0,0) gives (0,4,0).
                NormalVector = Microsoft.DirectX.Vector3.Cross(Vector2, Vector1)
                NormalVector.Normalize()
                _vertices(a * _numberOfVerticesZ + b).Normal = NormalVector
            Next b
        Next a
    End Sub


#Region "IDisposable Support"
    ''' <summary>
    '''    Determines whether the Scanner object is disposed.
    ''' </summary>
    Public Shadows ReadOnly Property Disposed() As Boolean
        Get
            Return _disposed
        End Get
    End Property
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

    ''' <summary>
    ''' With disposing True it releases the textures and the mesh and drops the geometry arrays;
    ''' Created1 is cleared and _disposed is set in either case. Each resource is checked for
    ''' Nothing and for its own Disposed flag, so a second call finds nothing left to release.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)

        Created1 = False
        If disposing Then
            If Not Texture Is Nothing Then
                If Not Texture1.Disposed Then Texture1.Dispose()
                Texture1 = Nothing
            End If

            If Not HeightMapTexture1 Is Nothing Then
                If Not HeightMapTexture1.Disposed Then HeightMapTexture1.Dispose()
                HeightMapTexture1 = Nothing
            End If

            If Not objMesh Is Nothing Then
                If Not objMesh.Disposed Then objMesh.Dispose()
                objMesh = Nothing
            End If

            _vertices = Nothing
            _indices = Nothing
            _indices16 = Nothing
            _elevations = Nothing
        End If
        _disposed = True
    End Sub
#End Region

    ''' <summary>
    ''' Reorders the mesh with the given flags using freshly computed adjacency, then recomputes
    ''' normals. It needs a mesh, so Create must have run first.
    ''' </summary>
    Public Sub Optimize(ByVal Optimization As Direct3D.MeshFlags)
        Dim Adjacency As Integer() = objMesh.ConvertPointRepsToAdjacency()
        objMesh.OptimizeInPlace(Optimization, Adjacency)
        objMesh.ComputeNormals()
    End Sub


    ''' <summary>
    ''' Returns a Geometry whose mesh is a clone placed in system memory. The Geometry gets this
    ''' scanner's bounds and one white default material, into which the terrain texture is copied
    ''' with CopyTo. The Geometry is then updated and marked created.
    ''' </summary>
    Public Function ToGeometry() As Geometry
        Dim Geometry1 As New Geometry
        Dim OptionsToCreate As MeshFlags = MeshFlags.SystemMemory
        ' The clone keeps the source's index width, since SystemMemory alone would request 16-bit
        ' indices.
        If objMesh.Options.Use32Bit Then OptionsToCreate = OptionsToCreate Or MeshFlags.Use32Bit
        Geometry1.objMesh = objMesh.Clone(OptionsToCreate, objMesh.Declaration, StrongInternals.CoreReference.DeviceVar)
        Geometry1.BoundingBox = BoundingBox
        Geometry1.BoundingSphere = BoundingSphere
        With Geometry1
            ReDim .Mat1(0)
            .Mat1(0) = New Material("Default Material")
            With Geometry1.Mat1(0)
                .BaseMaterial = New BaseMaterial(Color.White)
                Texture1.CopyTo(Geometry1.Mat1(0).Texture1)
                Geometry1.UpdateGeometry()
                Geometry1.SetCreated(True)
            End With
        End With
        Return Geometry1
    End Function


End Class
