' Wraps a Direct3D mesh as a world object that can be placed in a scene. The mesh is built from a
' polygon or from extruded text, given one material and texture, restructured to a fixed vertex
' layout, and measured for bounds. Each Create overload runs in the same order: dispose the old
' mesh, build the new one, prepare material 0 and its texture, clone to the restructured layout,
' read the bounding sphere and box from the locked vertex buffer, then unlock, build tangents,
' refresh the rendering mesh and mark the object created. The position, rotation, outer-rotation,
' scale and size setters store their values and raise a shared flag, read back through
' Transformed. The World matrix itself is only stored and returned here.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.ComponentModel
Imports System.Drawing
Imports System.Threading

Partial Public Class Geometry
    Implements IWorldObject, IGeometry

    ''' <summary>
    ''' Backs Created. Both Create overloads set it as their last step, and the D3DMesh setter sets
    ''' it when a live mesh is assigned. Nothing shown here clears it.
    ''' </summary>
    Private Created1 As Boolean
    ''' <summary>
    ''' Backs Enabled. The constructor sets it to True, so new geometries start enabled.
    ''' </summary>
    Private Visible1 As Boolean

    ''' <summary>
    ''' Set only by the file-name constructor and returned by FileName. The Create overloads shown
    ''' here never read it.
    ''' </summary>
    Private FilePath As String

    'Mesh Abstraction
    Friend Mat1() As Material

    ''' <summary>
    ''' Exposed as TextureFilePath. Create copies it into material 0's texture when that texture has
    ''' no file name of its own, so it acts as a fallback texture path.
    ''' </summary>
    Friend FileName1 As String
    Friend VB() As Microsoft.DirectX.Direct3D.VertexBuffer
    Friend IB() As Microsoft.DirectX.Direct3D.IndexBuffer
    ''' <summary>
    ''' Read by SubsetNumberOfVertices and SubsetNumberOfFaces, indexed by subset id. It must hold
    ''' an entry for each subset before those properties are read, or the array access throws.
    ''' </summary>
    Friend Ranges() As Microsoft.DirectX.Direct3D.AttributeRange


    'Bounding Volumes
    Private SubsetsBoundingSpheres1 As Generic.List(Of BoundingSphere)

    ''' <summary>
    ''' Returned as the same list instance by SubsetsBoundingBoxes, so callers that change that list
    ''' change this field.
    ''' </summary>
    Private SubsetsBoundingBoxes1 As Generic.List(Of BoundingBox)


    ''' <summary>
    ''' Backs IsRendering and is only read in this code.
    ''' </summary>
    Private Drawing As Boolean

    ''' <summary>
    ''' The constructor fixes this to position, normal and one texture coordinate set. Each Create
    ''' overload clones its fresh mesh into this layout before computing bounds.
    ''' </summary>
    Friend RestructuredVertexFormat As VertexFormats

    Private CreationColor As Color


    Friend objMesh As Microsoft.DirectX.Direct3D.Mesh

    Private InternalVertexBackUp() As CustomVertex.PositionNormalTextured
    Private InternalIndicesBackUp() As Integer

    Private InternalAttributes() As Integer
    ''' <summary>
    ''' Starts as identity and changes only through the World setter. The transform setters do not
    ''' rebuild it.
    ''' </summary>
    Private LocalWorld As Microsoft.DirectX.Matrix


    Private xyzRot As Vector3
    Private xyzloc As Vector3
    Private xyzScale1 As Vector3

    ''' <summary>
    ''' Kept apart from xyzRot. It is written by ORX, ORY, ORZ and OuterRotation, and each of those
    ''' raises meshgottransform.
    ''' </summary>
    Private outerrot As Vector3

    Private BoundingSphere1 As BoundingSphere
    Private BoundingBox1 As BoundingBox

    ''' <summary>
    ''' Raised by every position, rotation, outer-rotation, scale and size setter and read through
    ''' Transformed. The World setter leaves it alone, and no code shown here lowers it.
    ''' </summary>
    Private meshgottransform As Boolean

    Friend WriteOnlyMesh As Microsoft.DirectX.Direct3D.Mesh


    ''' <summary>
    ''' A geometry with no mesh yet, enabled, at unit scale and with an identity world matrix. Its
    ''' meshes are restructured to positions, normals and one set of texture coordinates.
    ''' </summary>
    Public Sub New()
        xyzScale1 = New Vector3(1, 1, 1)
        LocalWorld = Microsoft.DirectX.Matrix.Identity
        Visible1 = True
        RestructuredVertexFormat = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1
    End Sub
    ''' <summary>
    ''' As New(), to be loaded by Create from the mesh file FileName; its textures are looked up beside it.
    ''' </summary>
    Public Sub New(ByVal FileName As String)
        Me.New()
        FilePath = FileName
    End Sub

    'Implement functions, properties and events from IWorldObject

    <Category("Transformation")> _
    <DisplayName("Outer Width")> _
    Public Property Width() As Decimal
        Get
            Dim Length As Decimal


            ' Returns half the box's X extent, not the full width. For example, a box from X = -2
            ' to X = 2 has extent 4, so the getter returns 2.
            Length = New Vector3(BoundingBox1.Max.X - BoundingBox1.Min.X, 0, 0).Length / 2
            ' Rounds half to even at four decimals, so the getter and setter agree on the same
            ' precision.
            Length = Math.Round(Length, 4, MidpointRounding.ToEven)

            Return Length

        End Get
        Set(ByVal value As Decimal)
            Dim VNot As Vector3

            'Create an original not scaled vector
            VNot = New Vector3(BoundingBox1.Max.X - BoundingBox1.Min.X, 0, 0)


            ' The new X scale is the rounded value divided by the box's half extent. For a box
            ' from -2 to 2 (half extent 2), setting 3 gives a scale of 1.5. The divisor is a
            ' Single, so a box of zero width gives infinity rather than an exception.
            xyzScale1.X1 = Math.Round(value, 4, MidpointRounding.ToEven) / (VNot.Length / 2)


            ' Only the scale changes here. The bounding box keeps its extent, so the getter still
            ' reads the box's own half width, not the scaled one.
            meshgottransform = True

        End Set
    End Property

    <Category("Transformation")> _
    <DisplayName("Outer Height")> _
    Public Property Height() As Decimal
        Get
            Dim Length As Decimal


            ' Same half-extent rule as Width, along Y. For example, Min.Y = 0 and Max.Y = 5 gives
            ' 2.5.
            Length = New Vector3(0, BoundingBox1.Max.Y - BoundingBox1.Min.Y, 0).Length / 2
            Length = Math.Round(Length, 4, MidpointRounding.ToEven)

            Return Length

        End Get
        Set(ByVal value As Decimal)
            Dim VNot As Vector3

            'Create an original not scaled vector
            VNot = New Vector3(0, BoundingBox1.Max.Y - BoundingBox1.Min.Y, 0)


            ' The Y scale becomes the rounded value over the half Y extent. With Min.Y = 0, Max.Y
            ' = 5 and a value of 5, the scale is 2.
            xyzScale1.Y1 = Math.Round(value, 4, MidpointRounding.ToEven) / (VNot.Length / 2)


            meshgottransform = True

        End Set
    End Property

    <Category("Transformation")> _
    <DisplayName("Outer Depth")> _
    Public Property Depth() As Decimal
        Get
            Dim Length As Decimal


            ' Same half-extent rule as Width, along Z.
            Length = New Vector3(0, 0, BoundingBox1.Max.Z - BoundingBox1.Min.Z).Length / 2
            Length = Math.Round(Length, 4, MidpointRounding.ToEven)

            Return Length

        End Get
        Set(ByVal value As Decimal)

            Dim VNot As Vector3

            'Create an original not scaled vector
            VNot = New Vector3(0, 0, BoundingBox1.Max.Z - BoundingBox1.Min.Z)

            ' The Z scale becomes the rounded value over the half Z extent, which gives infinity
            ' when the box is flat in Z.
            xyzScale1.Z1 = Math.Round(value, 4, MidpointRounding.ToEven) / (VNot.Length / 2)

            meshgottransform = True

        End Set
    End Property


    Private GeometryName1 As String

    ''' <summary>
    ''' Backs Disposed. It is only read in this code.
    ''' </summary>
    Dim disposedvalue As Boolean

    'Events
    Public Event Loading As IResource.LoadingEventHandler Implements IResource.Loading

    Public Event Progress As ProgressEventHandler

    Public Event GeometryModified As GeometryModifiedEventHandler

    Public Event TextureNotFound As TextureNotFoundEventHandler


    <Browsable(False)> _
    ReadOnly Property Disposed() As Boolean Implements IResource.Disposed
        Get
            Return disposedvalue
        End Get
    End Property

    Public Property Name() As String Implements IDXObject.Name
        Get
            Return GeometryName1
        End Get
        Set(ByVal value As String)
            GeometryName1 = value
        End Set
    End Property


    <Browsable(False)> _
    Public Property Use32BitIndices() As Boolean
        Get
            ' Reports False when there is no mesh. Otherwise it reports the live mesh's own 32-bit
            ' flag.
            If objMesh Is Nothing = False Then Return objMesh.Options.Use32Bit Else Return False

        End Get
        Set(ByVal value As Boolean)

            ' The assigned value is not consulted. Any assignment converts a 16-bit-index mesh to
            ' 32-bit indices, provided both a mesh and CoreReference exist. A mesh that already
            ' uses 32-bit indices is left as it is.
            If objMesh Is Nothing = False Then
                If objMesh.Options.Use32Bit = True Then Exit Property
                If CoreReference Is Nothing = True Then Exit Property

                Dim CloneUsing32Bit As Mesh

                ' Keeps the existing declaration, so only the index size changes. The new mesh
                ' lives in system memory.
                CloneUsing32Bit = objMesh.Clone(MeshFlags.SystemMemory Or MeshFlags.Use32Bit, objMesh.Declaration, CoreReference.DeviceVar)

                ' The old mesh is disposed only after the clone has succeeded, so a failed clone
                ' leaves objMesh intact.
                objMesh.Dispose()

                objMesh = CloneUsing32Bit

                ' Called after the swap so that the rendering copy follows the new index format.
                UpdateRenderingMesh()

            End If
        End Set
    End Property


    <Browsable(False)> _
    ReadOnly Property Transformed() As Boolean Implements IWorldObject.Transformed
        Get
            Return meshgottransform
        End Get
    End Property


    <Category("Vertex Properties")> _
    <DisplayName("Tangent Data")> _
    ReadOnly Property HasTangentData() As Boolean
        Get

            If objMesh Is Nothing = False Then
                ' Checks the live vertex declaration, so the answer reflects the mesh's actual
                ' layout. It returns False when there is no mesh.
                Return FVFPositionNormalTexturedBinormalTangent.ContainsTangent(objMesh.Declaration)
            Else : Return False
            End If

        End Get
    End Property

    <Category("Vertex Properties")> _
    <DisplayName("Binormal Data")> _
    ReadOnly Property HasBinormalData() As Boolean
        Get

            If objMesh Is Nothing = False Then
                Return FVFPositionNormalTexturedBinormalTangent.ContainsBinormal(objMesh.Declaration)
            Else : Return False
            End If


        End Get
    End Property

    <Category("Vertex Properties")> _
    <DisplayName("Normal Data")> _
    ReadOnly Property HasNormalData() As Boolean
        Get

            If objMesh Is Nothing = False Then
                Return FVFPositionNormalTexturedBinormalTangent.ContainsNormal(objMesh.Declaration)
            Else : Return False
            End If

        End Get
    End Property

    <Category("Vertex Properties")> _
    <DisplayName("Texture Coordinates")> _
    ReadOnly Property HasTextureCoordinate() As Boolean
        Get

            If objMesh Is Nothing = False Then
                Return FVFPositionNormalTexturedBinormalTangent.ContainsTexture(objMesh.Declaration)
            Else : Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' Replaces the whole box. Width, Height and Depth read their extents from whatever box is
    ''' stored here.
    ''' </summary>
    Public Property BoundingBox() As BoundingBox Implements IWorldObject.BoundingBox
        Get
            Return BoundingBox1
        End Get
        Set(ByVal value As BoundingBox)
            BoundingBox1 = value
        End Set
    End Property

    Public Property BoundingSphere() As BoundingSphere Implements IWorldObject.BoundingSphere
        Get
            Return BoundingSphere1
        End Get
        Set(ByVal value As BoundingSphere)
            BoundingSphere1 = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property Position() As Vector3 Implements IWorldObject.Position
        Get
            Return xyzloc
        End Get
        Set(ByVal value As Vector3)
            xyzloc = value

            meshgottransform = True

        End Set
    End Property


    Property Rotation() As Vector3 Implements IWorldObject.Rotation
        Get
            Return xyzRot
        End Get
        Set(ByVal value As Vector3)
            xyzRot = value

            meshgottransform = True

        End Set
    End Property

    <Category("Transformation")> _
    <DisplayName("Rotation X")> _
    Public Property RX() As Single
        Get
            Return xyzRot.X
        End Get
        Set(ByVal value As Single)
            xyzRot.X = value

            meshgottransform = True

        End Set
    End Property

    <Category("Transformation")> _
    <DisplayName("Rotation Y")> _
    Public Property RY() As Single
        Get
            Return xyzRot.Y
        End Get
        Set(ByVal value As Single)
            xyzRot.Y = value

            meshgottransform = True

        End Set
    End Property

    <Category("Transformation")> _
    <DisplayName("Rotation Z")> _
    Public Property RZ() As Single
        Get
            Return xyzRot.Z
        End Get
        Set(ByVal value As Single)
            xyzRot.Z = value

            meshgottransform = True

        End Set
    End Property

    Property Scale() As Vector3 Implements IWorldObject.Scale
        Get
            Return xyzScale1
        End Get
        Set(ByVal value As Vector3)
            xyzScale1 = value

            meshgottransform = True

        End Set
    End Property


    Property SX() As Single Implements IWorldObject.SX
        Get
            Return xyzScale1.X
        End Get
        Set(ByVal value As Single)
            xyzScale1.X = value

            meshgottransform = True

        End Set
    End Property

    Property SY() As Single Implements IWorldObject.SY
        Get
            Return xyzScale1.Y
        End Get
        Set(ByVal value As Single)
            xyzScale1.Y = value

            meshgottransform = True

        End Set
    End Property


    <Category("Transformation")> _
    <DisplayName("Scale Z")> _
    Public Property SZ() As Single Implements IWorldObject.SZ
        Get
            Return xyzScale1.Z
        End Get
        Set(ByVal value As Single)
            xyzScale1.Z = value

            meshgottransform = True

        End Set
    End Property


    <Category("Transformation")> _
    <DisplayName("Outer Rotation X")> _
    Public Property ORX() As Single Implements IWorldObject.ORX
        Get
            Return outerrot.X
        End Get
        Set(ByVal value As Single)
            outerrot.X = value
            meshgottransform = True
        End Set
    End Property

    <Category("Transformation")> _
    <DisplayName("Outer Rotation Y")> _
    Public Property ORY() As Single Implements IWorldObject.ORY
        Get
            Return outerrot.Y
        End Get
        Set(ByVal value As Single)
            outerrot.Y = value
            meshgottransform = True
        End Set
    End Property

    <Category("Transformation")> _
    <DisplayName("Outer Rotation Z")> _
    Public Property ORZ() As Single Implements IWorldObject.ORZ
        Get
            Return outerrot.Z
        End Get
        Set(ByVal value As Single)
            outerrot.Z = value
            meshgottransform = True
        End Set
    End Property

    <Browsable(False)> _
    Public Property OuterRotation() As Vector3 Implements IWorldObject.OuterRotation
        Get
            Return outerrot
        End Get
        Set(ByVal value As Vector3)
            outerrot = value
            meshgottransform = True
        End Set
    End Property


    <Browsable(False)> _
    Public Property World() As Matrix Implements IWorldObject.World
        Get
            Return LocalWorld
        End Get
        Set(ByVal value As Matrix)
            LocalWorld = value
        End Set
    End Property


    <Category("Transformation")> _
    <DisplayName("Position X")> _
    Public Property X() As Single Implements IWorldObject.X
        Get
            Return xyzloc.X
        End Get
        Set(ByVal value As Single)
            xyzloc.X = value

            meshgottransform = True

        End Set
    End Property

    <Category("Transformation")> _
    <DisplayName("Position Y")> _
    Public Property Y() As Single Implements IWorldObject.Y
        Get
            Return xyzloc.Y
        End Get
        Set(ByVal value As Single)
            xyzloc.Y = value

            meshgottransform = True

        End Set
    End Property

    <Category("Transformation")> _
    <DisplayName("Position Z")> _
    Public Property Z() As Single Implements IWorldObject.Z
        Get
            Return xyzloc.Z
        End Get
        Set(ByVal value As Single)
            xyzloc.Z = value

            meshgottransform = True

        End Set
    End Property

    <Browsable(False)> _
    ReadOnly Property FileName() As String
        Get

            Return FilePath

        End Get

    End Property

    <Browsable(False)> _
    Public Property TextureFilePath() As String
        Get

            Return FileName1

        End Get
        Set(ByVal value As String)

            FileName1 = value

        End Set
    End Property

    <Browsable(False)> _
    ReadOnly Property IsRendering() As Boolean
        Get
            Return Drawing
        End Get
    End Property


    <Browsable(False)> _
    ReadOnly Property SubsetsBoundingSpheres() As Generic.List(Of BoundingSphere)
        Get
            Return SubsetsBoundingSpheres1
        End Get
    End Property

    <Browsable(False)> _
    ReadOnly Property SubsetsBoundingBoxes() As Generic.List(Of BoundingBox)
        Get
            Return SubsetsBoundingBoxes1
        End Get
    End Property

    <Browsable(False)> _
    Default Public Property Material(ByVal Index As Integer) As Material
        Get
            ' Out-of-range indices on either side return Nothing instead of throwing.
            If Index > Mat1.Length - 1 Then Return Nothing
            If Index < 0 Then Return Nothing

            Return Mat1(Index)

        End Get
        Set(ByVal value As Material)
            ' The setter has no range guard, so an index outside Mat1 raises the array's own
            ' exception.
            Mat1(Index) = value
        End Set
    End Property

    <Browsable(False)> _
    ReadOnly Property NumberOfMaterials() As Integer
        Get
            ' With no material array, the property returns the Integer default of 0.
            If Mat1 Is Nothing = False Then
                Return Mat1.Length
            End If
        End Get
    End Property

    <Browsable(False)> _
    ReadOnly Property VertexBuffer() As VertexBuffer
        Get

            ' Dereferences objMesh directly, so a mesh must exist first.
            Return objMesh.VertexBuffer

        End Get
    End Property

    <Category("Attributes")> _
    <DisplayName("Viertices")> _
    ReadOnly Overridable Property NumberOfVertices() As Integer Implements IGeometry.NumberOfVertices
        Get

            ' Returning Nothing from an Integer property yields 0, so 0 means either no mesh or no
            ' vertices.
            If objMesh Is Nothing = False Then Return objMesh.NumberVertices

            Return Nothing
        End Get
    End Property


    <Browsable(False)> _
    ReadOnly Property NumberOfBytesPerVertex() As Integer
        Get
            If objMesh Is Nothing = False Then Return objMesh.NumberBytesPerVertex

            ' Yields 0 when there is no mesh.
            Return Nothing
        End Get
    End Property


    <Category("Attributes")> _
    <DisplayName("Faces")> _
    ReadOnly Property NumberOfFaces() As Integer Implements IGeometry.NumberOfFaces
        Get

            ' Yields 0 when there is no mesh.
            If objMesh Is Nothing = False Then Return objMesh.NumberFaces

            Return Nothing
        End Get
    End Property

    <Category("Behavior")> _
    Public Property Enabled() As Boolean Implements IResource.Enabled
        Get
            Return Visible1
        End Get
        Set(ByVal value As Boolean)
            Visible1 = value
        End Set
    End Property

    <Browsable(False)> _
    ReadOnly Property Created() As Boolean Implements IResource.Created
        Get
            Return Created1
        End Get
    End Property


    <Browsable(False)> _
    Public Property D3DMesh() As Mesh
        Get
            Return objMesh
        End Get
        Set(ByVal value As Mesh)
            ' The mesh is stored before any checks, so even a disposed mesh or Nothing replaces
            ' the current one.
            objMesh = value


            If objMesh Is Nothing = False Then
                If objMesh.Disposed = False Then
                    ' Tangents are generated for any live mesh unless its vertex format is exactly
                    ' position, normal and three texture sets.
                    If objMesh.VertexFormat <> (VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture3) Then
                        GenerateTangents()
                    End If
                    ' Only a live mesh marks the geometry as created. Assigning Nothing or a
                    ' disposed mesh leaves Created unchanged.
                    If Created1 = False Then
                        Created1 = True
                    End If

                End If

            End If

            ' The bounds and rendering-mesh refresh run for every assignment, including Nothing.
            ComputeBoundingSphere()
            ComputeBoundingBox()

            UpdateRenderingMesh()


        End Set
    End Property

    <Category("Attributes")> _
    <DisplayName("Subsets")> _
    ReadOnly Property SubsetCount() As Integer
        Get


            ' Requires a mesh. The count is the mesh's attribute count, not the length of Ranges.
            Return objMesh.NumberAttributes
        End Get
    End Property


    ReadOnly Property SubsetNumberOfVertices(ByVal SubsetID As Integer) As Integer
        Get

            ' Reads from Ranges, not from the mesh, so SubsetID must be a valid index into that
            ' array.
            Return Ranges(SubsetID).VertexCount

        End Get
    End Property

    ReadOnly Property SubsetNumberOfFaces(ByVal SubsetID As Integer) As Integer
        Get

            Return Ranges(SubsetID).FaceCount

        End Get
    End Property


    <Browsable(False)> _
    ReadOnly Property VertexFormat() As VertexFormats
        Get
            ' Requires a mesh.
            Return objMesh.VertexFormat
        End Get
    End Property


    <Browsable(False)> _
    ReadOnly Property IndexBuffer() As Microsoft.DirectX.Direct3D.IndexBuffer
        Get

            ' Requires a mesh.
            Return objMesh.IndexBuffer

        End Get
    End Property

    Public Sub Create(ByVal Polygon As Polygon)

        'if a reference exists, dispose it
        If objMesh Is Nothing = False Then
            ' A mesh that is already disposed is dropped without disposing it again.
            If objMesh.Disposed = False Then objMesh.Dispose()
            objMesh = Nothing
        End If


        'if a reference exists, dispose it
        If objMesh Is Nothing = False Then
            If objMesh.Disposed = False Then objMesh.Dispose()
            objMesh = Nothing
        End If


        ' The second argument is Polygon.Length / Polygon.Sides * 6. For example, Length 12 with 6
        ' sides gives 12, and Length 12 with 4 sides gives 18.
        objMesh = Mesh.Polygon(CoreReference.Direct3DDevice, Polygon.Length / Polygon.Sides * 6, Polygon.Sides)

        ' Ensures that Mat1(0) exists. A non-empty material array is kept as it is, and only its
        ' first entry is overwritten below.
        If Mat1 Is Nothing = False Then
            If Mat1.Length = 0 Then
                ReDim Mat1(0)
                Mat1(0) = New Material
            End If
        Else
            ReDim Mat1(0)
            Mat1(0) = New Material
        End If


        Dim TexMat As New BaseMaterial

        TexMat.DiffuseColor = Polygon.Color


        'Brighten up the ambient color by 10
        Dim R1 As Byte = TexMat.DiffuseColor.R
        Dim G1 As Byte = TexMat.DiffuseColor.G
        Dim B1 As Byte = TexMat.DiffuseColor.B
        ' Each channel gains 10 only if the result stays below 255. For example, 240 becomes 250,
        ' 244 becomes 254, and 245 stays 245. The ambient colour is built without alpha.
        If TexMat.DiffuseColor.R < 255 Then
            If TexMat.DiffuseColor.R + 10 < 255 Then R1 = R1 + 10
        End If

        If TexMat.DiffuseColor.G < 255 Then
            If TexMat.DiffuseColor.G + 10 < 255 Then G1 = G1 + 10
        End If

        If TexMat.DiffuseColor.B < 255 Then
            If TexMat.DiffuseColor.B + 10 < 255 Then B1 = B1 + 10
        End If
        TexMat.AmbientColor = Color.FromArgb(R1, G1, B1)
        '#############################################

        Mat1(0).BaseMaterial1 = TexMat

        ' Only a fully opaque diffuse colour switches alpha blending off. Any other alpha leaves
        ' the existing render state as it was.
        If TexMat.DiffuseColor.A = 255 Then
            Mat1(0).RenderState1.AlphaBlendEnable = False
        End If


        ' There are three cases. A texture with its own file name is created only if it is not
        ' created yet. A texture without a name takes FileName1, if one is set. A missing texture
        ' is replaced by a new one, which then takes FileName1 the same way.
        If Mat1(0).Texture1 Is Nothing = False Then

            If Mat1(0).Texture1.FileName <> "" Then

                If Mat1(0).Texture1.Created = False Then
                    Try
                        Mat1(0).Texture1.Create()
                    Catch ex As Exception
                        ' The failure is reported with material index 0 and swallowed, so mesh
                        ' creation goes on without the texture.
                        RaiseEvent TextureNotFound(Me, 0)
                    End Try

                End If

            Else

                ' When FileName1 is empty as well, the nameless texture is left uncreated.
                If FileName1 <> "" Then
                    Mat1(0).Texture1.FilePathCopy = FileName1

                    Try
                        Mat1(0).Texture1.Create()
                    Catch ex As Exception
                        RaiseEvent TextureNotFound(Me, 0)
                    End Try


                End If

            End If

        Else
            ' A new texture is attached even when FileName1 is empty, so Mat1(0).Texture1 is never
            ' Nothing after this block.
            Mat1(0).Texture1 = New Texture

            If FileName1 <> "" Then
                Mat1(0).Texture1.FilePathCopy = FileName1

                Try
                    Mat1(0).Texture1.Create()
                Catch ex As Exception
                    RaiseEvent TextureNotFound(Me, 0)
                End Try

            End If

        End If


        ' Use mesh.Clone to add the vertex normal data to the mesh
        Dim tempMesh As Mesh = objMesh.Clone(MeshFlags.SystemMemory Or MeshFlags.Use32Bit, RestructuredVertexFormat, CoreReference.Direct3DDevice)

        ' Dispose the Mesh
        objMesh.Dispose()
        objMesh = Nothing

        ' The second clone keeps the options and declaration of the restructured copy. objMesh
        ' therefore ends in the new layout with 32-bit indices, and the temporary mesh is disposed
        ' right after.
        objMesh = tempMesh.Clone(tempMesh.Options.Value, tempMesh.Declaration, CoreReference.Direct3DDevice)

        ' Dispose the temporary Mesh.
        tempMesh.Dispose()
        tempMesh = Nothing

        ' A lock with offset and size 0 covers the whole vertex buffer. It stays locked while both
        ' bounds are read from the same stream.
        Dim VB As GraphicsStream = objMesh.VertexBuffer.Lock(0, 0, LockFlags.None)

        Dim objBoundingSphere As BoundingSphere

        'Get the bounding sphere
        '-----------------------

        objBoundingSphere = New BoundingSphere

        Dim radius As Single
        ' Fills the sphere's centre in place and returns the radius. Both are measured in the
        ' mesh's own untransformed vertex space.
        radius = Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingSphere(VB, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, objBoundingSphere.CenterVar)
        objBoundingSphere.RadiusVar = radius

        ' Assigned through the property, so BoundingSphere1 now holds this sphere.
        BoundingSphere = objBoundingSphere

        ' centerback keeps a copy of the untransformed centre alongside the live centre.
        BoundingSphere1.centerback = BoundingSphere1.CenterVar

        'Get the bounding box
        '-----------------------

        'Create Vars
        Dim Min As Microsoft.DirectX.Vector3
        Dim Max As Microsoft.DirectX.Vector3


        ' Min and Max receive the smallest and largest coordinates over all vertices. Width,
        ' Height and Depth later halve these extents.
        Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingBox(VB, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, Min, Max)

        BoundingBox1 = New BoundingBox
        BoundingBox1.Min = Min
        BoundingBox1.Max = Max
        ' The box records the world matrix that is current at creation time. Later changes to
        ' World do not update it here.
        BoundingBox1.ParentMatrix = World

        '############################
        objMesh.VertexBuffer.Unlock()
        ' The stream is disposed only after Unlock. The steps below then work on the unlocked
        ' buffer.
        VB.Dispose()
        VB = Nothing
        ' Only the polygon path sets cone texture coordinates. It runs after the bounds are known
        ' and before tangents are built.
        SetConeUV()
        GenerateTangents()
        UpdateRenderingMesh()
        ' Set last, so Created turns True only once every step above has finished. An exception
        ' earlier leaves it as it was.
        Created1 = True

    End Sub
    Public Sub Create(ByVal Text As TextMesh)


        ' The check runs before the current mesh is disposed, so an empty string leaves the
        ' existing geometry untouched.
        If Text.Text = "" Then Throw New GeometryException("An empty string can not be converted to a geometry. Please reevaluate your Text object to contain a valid string")


        'if a reference exists, dispose it
        If objMesh Is Nothing = False Then
            If objMesh.Disposed = False Then objMesh.Dispose()
            objMesh = Nothing
        End If


        ' Text.Deviation and Text.Depth are passed as the font outline deviation and the extrusion
        ' depth for the text mesh.
        objMesh = Mesh.TextFromFont(CoreReference.Direct3DDevice, Text.Font, Text.Text, Text.Deviation, Text.Depth)

        ' Same material setup as the polygon overload: the array is ensured to have entry 0, and
        ' existing entries are kept.
        If Mat1 Is Nothing = False Then
            If Mat1.Length = 0 Then
                ReDim Mat1(0)
                Mat1(0) = New Material
            End If
        Else
            ReDim Mat1(0)
            Mat1(0) = New Material
        End If


        Dim TexMat As New BaseMaterial

        TexMat.DiffuseColor = Text.Color


        'Brighten up the ambient color by 10
        Dim R1 As Byte = TexMat.DiffuseColor.R
        Dim G1 As Byte = TexMat.DiffuseColor.G
        Dim B1 As Byte = TexMat.DiffuseColor.B
        ' Same brightening rule: a channel gains 10 only while the result stays below 255.
        If TexMat.DiffuseColor.R < 255 Then
            If TexMat.DiffuseColor.R + 10 < 255 Then R1 = R1 + 10
        End If

        If TexMat.DiffuseColor.G < 255 Then
            If TexMat.DiffuseColor.G + 10 < 255 Then G1 = G1 + 10
        End If

        If TexMat.DiffuseColor.B < 255 Then
            If TexMat.DiffuseColor.B + 10 < 255 Then B1 = B1 + 10
        End If
        TexMat.AmbientColor = Color.FromArgb(R1, G1, B1)
        '#############################################

        Mat1(0).BaseMaterial1 = TexMat

        If TexMat.DiffuseColor.A = 255 Then
            Mat1(0).RenderState1.AlphaBlendEnable = False
        End If


        ' Same three texture cases as the polygon overload. Failures raise TextureNotFound for
        ' index 0 and do not stop creation.
        If Mat1(0).Texture1 Is Nothing = False Then

            If Mat1(0).Texture1.FileName <> "" Then

                If Mat1(0).Texture1.Created = False Then
                    Try
                        Mat1(0).Texture1.Create()
                    Catch ex As Exception
                        RaiseEvent TextureNotFound(Me, 0)
                    End Try

                End If

            Else

                If FileName1 <> "" Then
                    Mat1(0).Texture1.FilePathCopy = FileName1

                    Try
                        Mat1(0).Texture1.Create()
                    Catch ex As Exception
                        RaiseEvent TextureNotFound(Me, 0)
                    End Try


                End If

            End If

        Else
            Mat1(0).Texture1 = New Texture

            If FileName1 <> "" Then
                Mat1(0).Texture1.FilePathCopy = FileName1

                Try
                    Mat1(0).Texture1.Create()
                Catch ex As Exception
                    RaiseEvent TextureNotFound(Me, 0)
                End Try

            End If

        End If


        ' Unlike the polygon overload, this clone does not request 32-bit indices. The index size
        ' therefore follows whatever the text mesh's options carry.
        Dim tempMesh As Mesh = objMesh.Clone(MeshFlags.SystemMemory, RestructuredVertexFormat, CoreReference.Direct3DDevice)


        objMesh.Dispose()
        objMesh = Nothing

        ' The second clone keeps the restructured declaration. The temporary mesh is released
        ' right after.
        objMesh = tempMesh.Clone(tempMesh.Options.Value, tempMesh.Declaration, CoreReference.Direct3DDevice)


        tempMesh.Dispose()
        tempMesh = Nothing

        ' Locked read-only, because this path only reads vertices for the bounds before unlocking.
        Dim VB As GraphicsStream = objMesh.VertexBuffer.Lock(0, 0, LockFlags.ReadOnly)

        Dim objBoundingSphere As BoundingSphere

        'Get the bounding sphere
        '-----------------------

        objBoundingSphere = New BoundingSphere

        Dim radius As Single
        radius = Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingSphere(VB, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, objBoundingSphere.CenterVar)
        objBoundingSphere.RadiusVar = radius

        ' Stored through the property. centerback then keeps the untransformed centre, as in the
        ' polygon overload.
        BoundingSphere = objBoundingSphere

        BoundingSphere1.centerback = BoundingSphere1.CenterVar

        'Get the bounding box
        '-----------------------

        'Create Vars
        Dim Min As Microsoft.DirectX.Vector3
        Dim Max As Microsoft.DirectX.Vector3


        Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingBox(VB, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, Min, Max)

        BoundingBox1 = New BoundingBox
        BoundingBox1.Min = Min
        BoundingBox1.Max = Max
        BoundingBox1.ParentMatrix = World
        ' The text path also stores back copies of Max and Min, keeping the untransformed extent
        ' next to the live one.
        BoundingBox1._MaxBack = Max
        BoundingBox1._MinBack = Min


        '############################

        objMesh.VertexBuffer.Unlock()
        VB.Dispose()
        VB = Nothing

        ' Tangents are generated straight after unlocking. This path has no cone
        ' texture-coordinate step.
        GenerateTangents()

        UpdateRenderingMesh()
        ' As in the polygon overload, Created is set only after the rendering mesh has been
        ' refreshed.
        Created1 = True


    End Sub


End Class
