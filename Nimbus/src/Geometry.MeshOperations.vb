Imports Microsoft.DirectX, Microsoft.DirectX.Direct3D

Partial Public Class Geometry : Implements IWorldObject

    ''' <summary>
    ''' The Join method lets you merge 2 geometries or meshes. Including transformations.
    ''' </summary>
    ''' <param name="Geometry">The geometry to be joined with the current geometry.</param>
    ''' <param name="GenerateAttributes">because of the amount of calculations needed between attributes
    ''' and joining of meshes with attributes, Set to false to increase speed, by if you would perform some
    ''' operations ie. Clean, this would fail. So better use it with attributes.</param>
    ''' <param name="ApplyTransformations">Whether to apply the transformations of both geometries into
    ''' the vertices before merging the objects. Generally this should be done to keep integrity of objects.
    ''' set to False to speed up the calculations would be faster. However you should not leave this without
    ''' knowing what you are doing.</param>
    Public Sub Join(ByVal Geometry As Geometry, ByVal ApplyTransformations As Boolean, Optional ByVal GenerateAttributes As Boolean = True)
        ' Checks run in order and stop at the first failure: null argument, argument not
        ' created, this not created, then missing or disposed meshes on either side.
        Dim Error_ As String = ""
        If Geometry Is Nothing = True Then
            Error_ = "Invalid Call, Argument Null Exception. Geometry Object is Null."
        ElseIf Geometry.Created = False Then
            Error_ = "Invalid Call, Geomtry Not Initialized (Created) or is already disposed."
        ElseIf Me.Created1 = False Then
            Error_ = "Invalid Call, This Object has not been Initialized (Created)."
        ElseIf Me.objMesh Is Nothing Then
            Error_ = "Invalid Call, This object does not contain valid resources, the BackUp Core has been lost or this object resources have been free from memory."
        ElseIf Me.objMesh.Disposed = True Then
            Error_ = "Invalid Call, This object does not contain valid resources, free method have been invoked or this geometry is disposed."
        ElseIf Geometry.objMesh Is Nothing Then
            Error_ = "Invalid Call, The Geometry parameter does not contain valid resources, free method have been invoked or this geometry is disposed."
        ElseIf Geometry.objMesh.Disposed = True Then
            Error_ = "Invalid Call, The Geometry parameter does not contain valid resources, free method have been invoked or this geometry is disposed."
        Else
            Dim FaceAdjacency() As Integer
            Dim FaceAdjacency2() As Integer
            Dim IndBuff() As Integer
            Dim IndBuff2() As Integer
            Dim BaseIndex As Integer
            Dim VBCount As Integer
            Dim buffer As GraphicsStream
            Dim buffer2 As GraphicsStream
            Dim buffer3 As GraphicsStream
            Dim IndexBuffer() As Integer
            Dim BaseVertexMultiplo As Integer
            Dim NewObject As Mesh
            Dim clone1 As Mesh
            Dim clone2 As Mesh
            Dim bVertices As Integer
            Dim i, j As Integer
            Dim AttribBuffer1() As Integer
            Dim AttribBuffer2() As Integer
            Dim MaterialOffset As Integer
            Dim AttributeBuffer() As Integer
            Try

                ' The world transforms are passed to TransformVertices before the meshes are
                ' cloned, so the clones read the vertex data left by those calls.
                If ApplyTransformations Then
                    If Geometry.Transformed = True Then
                        Geometry.CalculateTransformation()
                    End If
                    If Transformed = True Then
                        CalculateTransformation()
                    End If
                    Geometry.TransformVertices(Geometry.World, True)
                    TransformVertices(World, True)
                End If


                ' Created1 stays False if any step below throws. A later Join on this object
                ' then fails validation instead of working on a half-merged mesh.
                Created1 = False
                'FOr now We'll Copy the Old Objects in a Seperated Space to avoind corruption of the objects


                NewObject = New Mesh(objMesh.NumberFaces + Geometry.objMesh.NumberFaces, objMesh.NumberVertices + Geometry.objMesh.NumberVertices, MeshFlags.SystemMemory Or MeshFlags.Use32Bit, objMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
                clone1 = objMesh.Clone(MeshFlags.SystemMemory Or MeshFlags.Use32Bit, objMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
                bVertices = clone1.NumberVertices
                ' The second mesh is cloned with the first mesh's declaration, so both clones
                ' and the new mesh have the same bytes per vertex. The raw vertex copy below
                ' depends on that.
                clone2 = Geometry.objMesh.Clone(MeshFlags.SystemMemory Or MeshFlags.Use32Bit, objMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
                FaceAdjacency = clone1.ConvertPointRepsToAdjacency()
                FaceAdjacency2 = clone2.ConvertPointRepsToAdjacency()
                ' The attribute sort reorders faces. The index and attribute buffers are read
                ' only after both sorts, so face N in the index data and face N in the
                ' attribute data still describe the same face.
                clone1.OptimizeInPlace(MeshFlags.OptimizeAttributeSort, FaceAdjacency)
                clone2.OptimizeInPlace(MeshFlags.OptimizeAttributeSort, FaceAdjacency2)
                FaceAdjacency = Nothing 'We don't need it anymore so fastest way to de-allocate memory
                FaceAdjacency2 = Nothing

                IndBuff = CType(clone1.LockIndexBuffer(GetType(Integer), LockFlags.ReadOnly, clone1.NumberFaces * 3), Integer())
                IndBuff2 = CType(clone2.LockIndexBuffer(GetType(Integer), LockFlags.ReadOnly, clone2.NumberFaces * 3), Integer())

                ' The combined index array holds the first mesh's indices followed by the
                ' second's. Example: 36 indices plus 36 indices gives 72 entries, positions 0
                ' to 71.
                ReDim IndexBuffer(IndBuff.Length + IndBuff2.Length - 1)
                BaseIndex = 0
                For i = 0 To IndBuff.Length - 1
                    IndexBuffer(i) = IndBuff(i)
                    BaseIndex += 1
                Next

                'We will need to count not the Faces but the indices this time so its easier to add to the index bufffer
                For i = 0 To IndBuff2.Length - 1
                    ' Each index of the second mesh is shifted by the first mesh's vertex
                    ' count, because its vertices are written after the first mesh's. Example:
                    ' if the first mesh has 24 vertices, index 0 of the second mesh becomes 24
                    ' and index 5 becomes 29.
                    IndexBuffer(i + IndBuff.Length) = IndBuff2(i) + bVertices
                    BaseIndex += 1
                Next
                NewObject.SetIndexBufferData(IndexBuffer, LockFlags.None)
                clone1.UnlockIndexBuffer()
                clone2.UnlockIndexBuffer()
                buffer = clone1.LockVertexBuffer(LockFlags.ReadOnly)
                buffer2 = clone2.LockVertexBuffer(LockFlags.ReadOnly)
                buffer.Position = 0
                buffer2.Position = 0
                buffer3 = NewObject.LockVertexBuffer(LockFlags.None)
                buffer3.Position = 0
                BaseVertexMultiplo = NewObject.NumberBytesPerVertex
                'To avoid Writing Vertices Byte by Byte we make a cross class operation. Much faster
                For VBCount = 0 To clone1.NumberVertices - 1
                    buffer3.Write(buffer.Read(GetType(Byte), BaseVertexMultiplo))
                Next
                For VBCount = 0 To clone2.NumberVertices - 1
                    buffer3.Write(buffer2.Read(GetType(Byte), BaseVertexMultiplo))
                Next

                NewObject.UnlockVertexBuffer()
                clone1.UnlockVertexBuffer()
                clone2.UnlockVertexBuffer()

                buffer.Dispose()
                buffer2.Dispose()
                buffer3.Dispose()

                buffer = Nothing
                buffer2 = Nothing
                buffer3 = Nothing

                If GenerateAttributes Then
                    'Now we need to create the Attribute table, for Full functionality
                    AttributeBuffer = NewObject.LockAttributeBufferArray(LockFlags.Discard)
                    i = 0
                    bVertices = Mat1.Length

                    AttribBuffer1 = clone1.LockAttributeBufferArray(LockFlags.ReadOnly)
                    AttribBuffer2 = clone2.LockAttributeBufferArray(LockFlags.ReadOnly)


                    ' The first block of attributes is copied unchanged, since the first
                    ' mesh's faces come first in the merged index data.
                    Array.Copy(AttribBuffer1, AttributeBuffer, AttribBuffer1.Length)
                    Dim Counter3 As Integer
                    For Counter3 = 0 To AttribBuffer2.Length - 1
                        ' Attribute IDs of the second mesh are shifted by this geometry's
                        ' material count, so they point at the materials appended after this
                        ' geometry's own. Example: with materials 0 and 1 in the first geometry,
                        ' attribute 0 of the second becomes 2. The shift uses Mat1.Length,
                        ' where the materials are appended, so each face reaches its own material.
                        AttributeBuffer(AttribBuffer1.Length + Counter3) = AttribBuffer2(Counter3) + bVertices
                    Next

                    NewObject.UnlockAttributeBuffer(AttributeBuffer)

                    clone1.UnlockAttributeBuffer()
                    clone2.UnlockAttributeBuffer()

                    AttribBuffer1 = Nothing
                    AttribBuffer2 = Nothing

                End If


                FaceAdjacency = NewObject.ConvertPointRepsToAdjacency()

                NewObject.OptimizeInPlace(MeshFlags.OptimizeVertexCache, FaceAdjacency)

                clone1.Dispose()
                clone2.Dispose()

                clone1 = Nothing
                clone2 = Nothing

                If objMesh.Disposed = False Then objMesh.Dispose()
                objMesh = Nothing
                ' The old mesh is disposed before it is replaced by a system-memory clone of
                ' the merged mesh. The intermediate mesh is then disposed too.
                objMesh = NewObject.Clone(MeshFlags.SystemMemory Or MeshFlags.Use32Bit, NewObject.Declaration, StrongInternals.CoreReference.Direct3DDevice)
                NewObject.Dispose()
                NewObject = Nothing
                MaterialOffset = Mat1.Length
                'We Begin to Copy Materials from one object to the Other
                ReDim Preserve Mat1(Mat1.Length + Geometry.Mat1.Length - 1)
                'Since the Attribute manager is in charge of treating each of the materials as the
                'the code for the Object Attributes Applying its only fairly new and FVF modified
                'the declaration to be treated without problems, I feel the need to say that 
                'the Attribute 0 applies only for the defaults materials values of first object 
                'with the that same said, the next values of the Materials would be 1 for the
                'First Material of the Second Object properties, if two objects have each 
                'Just one Material in the case of two mesh boxes. Default the First Object
                'Being a_Mesh, and the second being b_Mesh.
                j = 0
                For i = MaterialOffset To Mat1.Length - 1
                    Mat1(i) = New Material(Geometry.Mat1(j).MaterialName)
                    Mat1(i).RenderState1 = Geometry.Mat1(j).RenderState1
                    Mat1(i).BaseMaterial1 = Geometry.Mat1(j).BaseMaterial
                    If Geometry.Mat1(j).Texture1 IsNot Nothing Then
                        Geometry.Mat1(j).Texture1.CopyTo(Mat1(i).Texture1)
                    Else
                        ' Each appended material always gets a Texture object, even when the
                        ' source has none.
                        Mat1(i).Texture1 = New Texture 'Otherwise some strange behaviour may occur
                    End If

                    If Geometry.Mat1(j).Effect IsNot Nothing Then
                        ' An effect that is already created is cloned. Otherwise a fresh
                        ' Effect is made and its stringbackup, when present, is carried over.
                        ' Every appended material gets a non-null Effect either way.
                        If Geometry.Mat1(j).Effect.Created = True Then
                            Mat1(i).Effect = Geometry.Mat1(j).Effect.Clone()
                        Else
                            Mat1(i).Effect = New Effect()
                            Mat1(i).Effect.Name = "Effect"
                            If Geometry.Mat1(j).Effect.stringbackup IsNot Nothing Then
                                Mat1(i).Effect.stringbackup = Geometry.Mat1(j).Effect.stringbackup
                            End If
                        End If
                    Else
                        Mat1(i).Effect = New Effect()
                        Mat1(i).Effect.Name = "Effect"
                    End If

                    j += 1
                Next

                ' The rendering mesh is refreshed before Created1 is set back to True.
                Me.UpdateRenderingMesh()
                Me.Created1 = True
            Catch ex As Exception
                If clone1 IsNot Nothing Then clone1.Dispose()
                If clone2 IsNot Nothing Then clone2.Dispose()
                If NewObject IsNot Nothing Then NewObject.Dispose()
                ' Any failure during the merge is rethrown as a GeometryException carrying the
                ' full exception text.
                If System.Diagnostics.Debugger.IsAttached = True Then
                    System.Diagnostics.Debugger.Log(1, "NGE Internal: Uknown", ex.ToString)
                    Throw New GeometryException("Exception: " & ex.ToString)
                Else
                    Throw New GeometryException("Exception: " & ex.ToString)
                End If
            End Try
        End If

        ' Error_ holds the first failed precondition in check order. It is thrown only here,
        ' after the merge branch was skipped.
        If Error_ <> "" Then
            If System.Diagnostics.Debugger.IsAttached = True Then
                System.Diagnostics.Debugger.Log(1, "Error: ", Error_)
                Throw New GeometryException(Error_)
            Else
                Throw New GeometryException(Error_)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Optimizes the geometry of type Mesh(Direct3DX).
    ''' </summary>
    Public Function Optimize(ByVal Optimization As MeshFlags) As Boolean
        Dim Errors As String = ""
        Dim adj() As Integer
        ' Adjacency is rebuilt from point representatives on every call. Exceptions are not
        ' caught here, so they reach the caller.
        adj = objMesh.ConvertPointRepsToAdjacency()
        objMesh.OptimizeInPlace(Optimization, adj)
        UpdateRenderingMesh()
        Return True
    End Function
    ''' <summary>
    ''' This function it is used to reduce the total faces number by increasing the face spacing.
    ''' </summary>
    Public Function SimplifyFaces(Optional ByVal Flag As MeshFlags = MeshFlags.SimplifyFace) As Boolean
        Dim Errors As String = ""
        Try
            Dim adj() As Integer
            adj = objMesh.ConvertPointRepsToAdjacency()
            objMesh.Validate(adj, Errors)
            ' The target face count is seven eighths of the current count, using integer
            ' division. Example: 800 faces give a target of 700, while 7 faces give a target
            ' of 7, so nothing is removed.
            Dim oldMesh As Mesh = objMesh
            objMesh = Mesh.Simplify(objMesh, adj, objMesh.NumberFaces - objMesh.NumberFaces \ 8, Flag)
            oldMesh.Dispose()
        Catch ex As Direct3DXException
            ' Errors carries the text filled in by Validate, so the message can be empty if
            ' the failure happened before validation wrote to it.
            Throw New GeometryException(Errors)
        End Try
        UpdateRenderingMesh()
        Return True
    End Function
    ''' <summary>
    ''' This function reaches the same as SimplifyFaces Plus its considered for meshes with high amount of
    ''' vertex duplication like sphere, dodecahedron and other meshes that generate high octave shapes.
    ''' </summary>
    Public Function SimplifyVertices() As Boolean
        Try
            Dim adj() As Integer
            adj = objMesh.ConvertPointRepsToAdjacency()
            objMesh.Validate(adj)
            ' The target vertex count is seven eighths of the current count. Example: 1000
            ' vertices give a target of 875.
            Dim oldMesh As Mesh = objMesh
            objMesh = Mesh.Simplify(objMesh, adj, objMesh.NumberVertices - objMesh.NumberVertices \ 8, MeshFlags.SimplifyVertex)
            oldMesh.Dispose()
        Catch ex As Direct3DXException
            Throw New GeometryException(ex.ToString)
        End Try
        UpdateRenderingMesh()
        Return True
    End Function
    ''' <summary>
    ''' Computes the Vertex Normals of the geometry.
    ''' </summary>
    ''' <param name="UpdateForRendering">Updates the Rendering mesh in case the geometry is used for rendering.</param>
    Public Sub ComputeNormals(Optional ByVal UpdateForRendering As Boolean = True)
        ' Calculates the Normals only if the Mesh Contains No Faces with Invalidd References
        ' Invalid References are referenced by tiny or big indexes that are not equal to no
        ' existing vertices, or they are equal or less than zero.
        Try
            Dim Errors As String = ""
            Dim paradj() As Integer
            Try
                ' The same adjacency array is used for validation and for computing normals.
                paradj = objMesh.ConvertPointRepsToAdjacency()
                objMesh.Validate(paradj, Errors)
                ' Normals are computed only when Validate reports no errors.
                If Errors <> "" Then
                    If Debugger.IsAttached Then Debugger.Log(10, "Warning", Errors)
                    Throw New GeometryException(Errors, New InvalidMeshException(Errors))
                End If
                objMesh.ComputeNormals(paradj)
                If UpdateForRendering Then UpdateRenderingMesh()
            Catch f As InvalidMeshException
                If Debugger.IsAttached Then Debugger.Log(10, _
                "Warning", "Normals could not be computed" & Errors)
            End Try
        Catch ex As Direct3DXException
        End Try
    End Sub
    ''' <summary>
    ''' Writes the geometry to the .x file FileName in Format: its mesh's positions, normals and
    ''' texture coordinates, with World applied when ApplyTransformations, and one material per
    ''' subset. A material's texture is
    ''' named by its file name alone when RelativePath, else by TexturePath and its file name when
    ''' TexturePath is given, else by its full path; a texture loaded from no file is written
    ''' beside the .x file first, as DDS when CompressedTextures, else as PNG. A material's effect
    ''' file is named likewise under EffectPath.
    ''' </summary>
    Public Sub Save(ByVal FileName As String, ByVal Format As XFileFormat, ByVal ApplyTransformations As Boolean, ByVal RelativePath As Boolean, ByVal CompressedTextures As Boolean, ByVal TexturePath As String, ByVal EffectPath As String)
        Dim SaveMesh As Mesh = objMesh.Clone(objMesh.Options.Value, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, StrongInternals.CoreReference.Direct3DDevice)
        If ApplyTransformations Then
            If meshgottransform Then CalculateTransformation()
            Dim Verts() As FVFPositionNormalTextured = DirectCast(SaveMesh.LockVertexBuffer(GetType(FVFPositionNormalTextured), LockFlags.None, SaveMesh.NumberVertices), FVFPositionNormalTextured())
            For i As Integer = 0 To Verts.Length - 1
                Verts(i).Position = Vector3.TransformCoordinate(Verts(i).Position, LocalWorld)
                Verts(i).Normal = Vector3.TransformNormal(Verts(i).Normal, LocalWorld)
                Verts(i).Normal.Normalize()
            Next
            SaveMesh.UnlockVertexBuffer()
            SaveMesh.SetVertexBufferData(Verts, LockFlags.None)
        End If
        Dim Folder As String = IO.Path.GetDirectoryName(FileName)
        Dim Count As Integer = Math.Max(NumberOfMaterials, 1)
        Dim Materials(Count - 1) As ExtendedMaterial
        Dim Effects(Count - 1) As EffectInstance
        For i As Integer = 0 To Count - 1
            If i >= NumberOfMaterials OrElse Mat1(i) Is Nothing Then
                Materials(i).Material3D = New Material().BaseMaterial
                Continue For
            End If
            Materials(i).Material3D = Mat1(i).BaseMaterial
            Dim Tex As Texture = Mat1(i).Texture
            Dim TextureFile As String = Mat1(i).TexturePath
            If (TextureFile Is Nothing OrElse TextureFile = "") AndAlso Tex IsNot Nothing AndAlso Tex.Created Then
                TextureFile = IO.Path.Combine(Folder, Name & "_" & i.ToString & If(CompressedTextures, ".dds", ".png"))
                Tex.Save(TextureFile, If(CompressedTextures, ImageFileFormat.Dds, ImageFileFormat.Png), CompressedTextures)
            End If
            Materials(i).TextureFilename = XFilePath(TextureFile, RelativePath, TexturePath)
            If Mat1(i).Effect IsNot Nothing Then Effects(i).EffectFilename = XFilePath(Mat1(i).Effect.FileName, RelativePath, EffectPath)
        Next
        Dim Adjacency() As Integer = SaveMesh.ConvertPointRepsToAdjacency(New Integer() {})
        SaveMesh.Save(FileName, Adjacency, Materials, Effects, Format)
        SaveMesh.Dispose()
    End Sub

    ''' <summary>
    ''' How Save names a texture or effect file in the .x file.
    ''' </summary>
    Private Shared Function XFilePath(ByVal File As String, ByVal RelativePath As Boolean, ByVal Folder As String) As String
        If File Is Nothing OrElse File = "" Then Return ""
        If RelativePath Then Return IO.Path.GetFileName(File)
        If Folder IsNot Nothing AndAlso Folder <> "" Then Return Folder & IO.Path.GetFileName(File)
        Return File
    End Function

    ''' <summary>
    ''' This function creates a new object of type Mesh and regenerates the old object in
    ''' an optimized mode. Clean also removes duplicate faces in the mesh that share 
    ''' identical vertices with other faces.
    ''' </summary>
    ''' <param name="CleanType">Cleantype Structure | MSDN Library.</param>
    ''' <remarks>Certain operations can generate degenerate meshes or meshes with inconsistent winding orders. 
    ''' The D3DXCleanMesh function produces a cleaned mesh with only valid faces. If cleaning requires the 
    ''' removal of invalid faces, vertices, or texture coordinates, the corresponding adjacency array will change.</remarks>
    Public Sub Clean(ByVal CleanType As CleanType)
        Try
            Dim adj() As Integer
            adj = objMesh.ConvertPointRepsToAdjacency()
            ' The same array is passed as input and output adjacency, so it holds the cleaned
            ' mesh's adjacency afterwards. The cleaned mesh replaces objMesh.
            Dim oldMesh As Mesh = objMesh
            objMesh = Mesh.Clean(CleanType, objMesh, adj, adj)
            If oldMesh IsNot objMesh Then oldMesh.Dispose()
            UpdateRenderingMesh()
        Catch ex As Direct3DXException
            Throw New GeometryException("Clean geometry call returned an invalid operation.", ex)
        End Try

    End Sub
    ''' <summary>
    ''' Returns the vertex stream object
    ''' </summary>
    Public Function LockVertexBuffer() As GraphicsStream
        ' While Drawing is True, this returns Nothing without locking. After a successful
        ' lock, the caller must call UnlockVertexBuffer, which also refreshes the rendering
        ' mesh.
        If Drawing = False Then
            Return objMesh.LockVertexBuffer(LockFlags.None)
        End If
    End Function
    Public Sub UnlockIndexBuffer()
        ' Exceptions from unlocking are discarded, so calling this without a prior lock fails
        ' silently.
        Try
            objMesh.UnlockIndexBuffer()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Free the resources of the vertex stream. Or Unlocks the internal vertex Stream. LockVertexBuffer Function must be called first.
    ''' </summary>
    Public Sub UnlockVertexBuffer()
        objMesh.UnlockVertexBuffer()
        Me.UpdateRenderingMesh()
    End Sub

    ''' <summary>
    ''' Modifies the objMesh Vertex Stream.
    ''' </summary>
    ''' <param name="Vertices">Vertices curently stored by the object.</param>
    ''' <param name="VertexIndices">Vertices indices to be modified.</param>
    ''' <remarks>The most commom use of this function is for skin animation or vertex animation where all the vertices are
    ''' updated base on custom formulaes.</remarks>
    Public Function ModifyPositionNormal(ByVal Vertices() As FVFPositionNormal, ByVal VertexIndices() As Integer) As Boolean
        Dim MeshVertices() As FVFPositionNormal
        Try
            MeshVertices = Nothing
            GetVertices(MeshVertices)
            Dim i As Integer
            ' Vertices(i) is written to the vertex at VertexIndices(i), so Vertices needs at
            ' least as many entries as VertexIndices. Only position and normal change. Index
            ' errors are not Direct3DXException and reach the caller.
            For i = 0 To VertexIndices.Length - 1
                MeshVertices(VertexIndices(i)).Position = Vertices(i).Position
                MeshVertices(VertexIndices(i)).Normal = Vertices(i).Normal
            Next
            SetVertices(MeshVertices)
            UpdateRenderingMesh()
            Return True
        Catch ex As Direct3DXException
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Normalize the Normal of every vertex
    ''' </summary>
    Public Function NormalizeNormals() As Boolean
        Dim MeshVertices() As FVFPositionNormal
        Dim i As Integer
        Try
            MeshVertices = Nothing
            GetVertices(MeshVertices)
            For i = 0 To MeshVertices.Length - 1
                MeshVertices(i).Normal = CType(Microsoft.DirectX.Vector3.Normalize(CType(MeshVertices(i).Normal, Microsoft.DirectX.Vector3)), Vector3)
            Next
            SetVertices(MeshVertices)
            UpdateRenderingMesh()
            Return True
        Catch ex As Direct3DXException
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Negates the Normals of every vertex
    ''' </summary>
    Public Function NegateNormals() As Boolean
        Dim MeshVertices() As FVFPositionNormal
        Dim i As Integer
        Try
            MeshVertices = Nothing
            GetVertices(MeshVertices)
            For i = 0 To MeshVertices.Length - 1
                ' Flipping every normal twice restores the original data.
                MeshVertices(i).Normal = -MeshVertices(i).Normal
            Next
            SetVertices(MeshVertices)
            UpdateRenderingMesh()
            Return True
        Catch ex As Direct3DXException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the Vertex buffer (low level directx command) from a Subset ID.
    ''' </summary>
    ''' <param name="SubsetID">Index to the Material and Subset Array</param>
    ''' <returns>returns the vertex buffer object</returns>
    ''' <remarks>This function is not for rendering, it is for mesh modification, internal use.</remarks>
    Public Function GetSubsetVertexBuffer(ByVal SubsetID As Integer) As Microsoft.DirectX.Direct3D.VertexBuffer
        If VB Is Nothing = False Then
            ' A SubsetID at or beyond VB.Length returns Nothing, and a negative ID is not
            ' checked here.
            If SubsetID >= VB.Length Then Exit Function
            Return VB(SubsetID)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Gets a subset of a geometry from the Material ID
    ''' </summary>
    ''' <param name="SubsetID">Index to the Material and Subset Array</param>
    ''' <returns>If successful returns a geometry object.</returns>
    ''' <remarks>The best use of this function is for specific geometries. However any instance should work to extract information
    ''' out of a mesh generated in a 3D modelling software. A common use of this, is to render different subsets of the object
    ''' with different rendering settings. Like, rendering half of the object with wireframe and the other half textured and shaded.
    ''' The subset is associated with the material collection and the vertex and indexbuffers. Basically the subset like the gemoetry
    ''' to which it belongs also stores the reference to the D3DX Mesh. Note: to reassemble geometry from subsets use the Join Function.
    ''' </remarks>
    Public Function GetSubset(ByVal SubsetID As Integer) As Geometry
        Dim AttributeBuffer1() As AttributeRange
        Dim buffer3 As GraphicsStream
        Dim OptFlag As MeshFlags
        Dim Subset1 As New Geometry
        Dim IndexArray() As Integer
        Dim buffer As GraphicsStream

        ' A 16-bit index mesh is converted to 32 bits by cloning twice. The final mesh keeps
        ' the options of the 32-bit clone, so index buffers can be read as Integer() below.
        If Use32BitIndices = False Then
            Dim objmesh2 As Mesh = objMesh.Clone(MeshFlags.SystemMemory Or MeshFlags.Use32Bit, objMesh.Declaration, StrongInternals.CoreReference.DeviceVar)
            objMesh.Dispose()
            objMesh = Nothing
            objMesh = objmesh2.Clone(objmesh2.Options.Value, objmesh2.Declaration, StrongInternals.CoreReference.DeviceVar)
            objmesh2.Dispose()
            objmesh2 = Nothing
            UpdateRenderingMesh()
        End If

        OptFlag = MeshFlags.SystemMemory Or MeshFlags.Use32Bit
        ' Subsets are split again when no vertex buffers exist or when SubsetID is beyond the
        ' current split.
        If VB Is Nothing = False Then
            If SubsetID >= VB.Length Then
                Call SplitGeometrySubsets()
            End If
        Else
            Call SplitGeometrySubsets()
        End If

        'This Functions requires the Use of D3DXOptimizeInPlace
        AttributeBuffer1 = objMesh.GetAttributeTable()
        ' With no attribute table, an attribute sort builds one before subset data is read.
        If AttributeBuffer1 Is Nothing Then
            Call Optimize(MeshFlags.OptimizeAttributeSort)
            AttributeBuffer1 = objMesh.GetAttributeTable()
        End If
        ' The range check runs after the index conversion and the split, so those changes
        ' happen even for an out-of-range SubsetID. That ID returns Nothing.
        If SubsetID > VB.Length - 1 OrElse SubsetID < 0 Then Return Nothing
        Subset1.objMesh = New Mesh(Me.SubsetNumberOfFaces(SubsetID), Me.SubsetNumberOfVertices(SubsetID), OptFlag, objMesh.Declaration, StrongInternals.CoreReference.DeviceVar)
        buffer = VB(SubsetID).Lock(0, 0, LockFlags.ReadOnly)
        IndexArray = CType(IB(SubsetID).Lock(0, LockFlags.None), Integer())
        Subset1.objMesh.SetIndexBufferData(IndexArray, LockFlags.None)
        IB(SubsetID).Unlock()
        buffer3 = Subset1.objMesh.LockVertexBuffer(LockFlags.None)
        ' The entire subset vertex buffer is copied as raw bytes. The new mesh was sized from
        ' SubsetNumberOfVertices and uses the same declaration.
        buffer3.Write(buffer.Read(GetType(Byte), CInt(buffer.Length)))
        Subset1.objMesh.UnlockVertexBuffer()

        VB(SubsetID).Unlock()
        ReDim Subset1.Mat1(0)
        ' The material is found through the attribute table entry's AttributeId, not by
        ' SubsetID directly, because a subset's position in the table need not equal its
        ' material index.
        Subset1.Mat1(0) = New Material(Mat1(AttributeBuffer1(SubsetID).AttributeId).MaterialName)
        Subset1.Mat1(0).BaseMaterial1 = Mat1(AttributeBuffer1(SubsetID).AttributeId).BaseMaterial1
        Subset1.Mat1(0).MaterialEffect = Mat1(AttributeBuffer1(SubsetID).AttributeId).MaterialEffect
        buffer3.Dispose()
        buffer3 = Nothing
        buffer.Dispose()
        buffer = Nothing

        If Mat1(AttributeBuffer1(SubsetID).AttributeId).RenderState1 IsNot Nothing Then
            Subset1.Mat1(0).RenderState1 = Mat1(AttributeBuffer1(SubsetID).AttributeId).RenderState1
        Else
            Subset1.Mat1(0).RenderState1 = New RenderState()
        End If
        ' A TextRef above -1 is used as an index into Mat1, and that material's texture is
        ' copied instead of this material's own.
        If Mat1(AttributeBuffer1(SubsetID).AttributeId).TextRef > -1 Then
            If Mat1(Mat1(AttributeBuffer1(SubsetID).AttributeId).TextRef).Texture1 IsNot Nothing Then
                Mat1(Mat1(AttributeBuffer1(SubsetID).AttributeId).TextRef).Texture1.CopyTo(Subset1.Mat1(0).Texture1)
            Else
                Subset1.Mat1(0).Texture1 = New Texture()
            End If
        ElseIf Mat1(AttributeBuffer1(SubsetID).AttributeId).Texture1 IsNot Nothing Then
            Mat1(AttributeBuffer1(SubsetID).AttributeId).Texture1.CopyTo(Subset1.Mat1(0).Texture1)
        Else
            Subset1.Mat1(0).Texture1 = New Texture()
        End If
        Subset1.CreationColor = CreationColor
        ' The extracted subset is cleaned of bowties and attribute-sorted before its bounding
        ' volumes are computed.
        Subset1.Clean(CleanType.BowTies)
        Subset1.Optimize(MeshFlags.OptimizeAttributeSort)
        Subset1.UpdateRenderingMesh()
        Subset1.ComputeBoundingBox()
        Subset1.ComputeBoundingSphere()
        CalculateTransformation()
        Subset1.Created1 = True
        Subset1.Name = Mat1(AttributeBuffer1(SubsetID).AttributeId).MaterialName
        Return Subset1
    End Function

    ''' <summary>
    ''' Finalize and discards any Disposable component that the geometry has been holding with an shared or detached reference.
    ''' </summary>
    Public Sub Free() Implements IResource.Free
        ' No need to Check if we have a valid device, Because ATI linux Driver Crashes Here
        If objMesh Is Nothing = False Then
            If objMesh.Disposed = False Then
                objMesh.Dispose()
            End If
        End If
        objMesh = Nothing
        If WriteOnlyMesh Is Nothing = False Then
            If WriteOnlyMesh.Disposed = False Then
                WriteOnlyMesh.Dispose()
            End If
            WriteOnlyMesh = Nothing
        End If

        If Me.VB Is Nothing = False Then
            Dim i As Integer
            For i = 0 To Me.VB.Length - 1
                If Me.VB(i) Is Nothing = False Then
                    If VB(i).Disposed = False Then
                        VB(i).Dispose()
                        VB(i) = Nothing
                    End If
                End If
            Next
        End If
        If Me.IB Is Nothing = False Then
            Dim i As Integer
            For i = 0 To Me.IB.Length - 1
                If Me.IB(i) Is Nothing = False Then
                    If IB(i).Disposed = False Then
                        IB(i).Dispose()
                        IB(i) = Nothing
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Private function that do the real bidding of disposal
    ''' </summary>
    ''' <param name="disposing">Whether the object is disposing. If not called from the finalizer Sub, then is True.</param>
    ''' <remarks>Virtual procedures should test this value to avoid unsafe or unnecessic invocation of dipsosing procedures.</remarks>
    Protected Sub Dispose(ByVal disposing As Boolean)
        ' disposedvalue makes every call after the first a no-op.
        If disposedvalue = False Then
            ' Materials, textures, effects and the backup arrays are released only when
            ' disposing is True. Free runs on both paths.
            If disposing = True Then
                InternalAttributes = Nothing
                InternalVertexBackUp = Nothing
                InternalIndicesBackUp = Nothing
                ' Free managed objects
                If Me.Mat1 Is Nothing = False Then
                    Dim i As Integer
                    For i = 0 To Me.Mat1.Length - 1
                        If Me.Mat1(i) IsNot Nothing Then
                            If Me.Mat1(i).Texture1 IsNot Nothing Then
                                If Mat1(i).Texture1.Disposed = False Then
                                    ' Textures are released through Free and effects through
                                    ' Dispose, each only when not already disposed.
                                    Mat1(i).Texture1.Free()
                                End If
                                Mat1(i).Texture1 = Nothing
                            End If
                            If Me.Mat1(i).Effect IsNot Nothing Then
                                If Mat1(i).Effect.Disposed = False Then
                                    Mat1(i).Effect.Dispose()
                                End If
                                Mat1(i).Effect = Nothing
                            End If
                            Me.Mat1(i) = Nothing
                        End If
                    Next
                End If

            End If
            ' Free unmanaged objects
            Me.Free()
            ' Reset
            disposedvalue = True
        End If
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
    End Sub
    ''' <param name="Vertices">Copies the Vertices of the Geometry as an Array
    ''' of F</param>
    Public Overloads Sub GetVertices(ByRef Vertices() As FVFPositionNormalTextured)
        ' Only Float3 Position and Normal with usage index 0 and Float2 TextureCoordinate with
        ' usage index 0 are read, in declaration order. Other elements are not skipped in
        ' place, only as trailing bytes. Elements that are read must therefore come before any
        ' other element in the vertex layout.
        Dim buffer2 As GraphicsStream = objMesh.LockVertexBuffer(LockFlags.ReadOnly)
        buffer2.Position = 0
        Vertices = Nothing ' We make sure that we are starting a new array 
        ReDim Vertices(objMesh.NumberVertices - 1)
        Dim Declaration1() As VertexElement = objMesh.Declaration
        Dim VertBufferType As Type = GetType(Single)
        Dim bytesPerVertex As Integer = objMesh.NumberBytesPerVertex
        Dim BytesParsed, i, j As Integer
        ' Lets Assume we always have a Pos Textured FVF for Direct Declaration
        For i = 0 To Vertices.Length - 1
            BytesParsed = 0
            For j = 0 To Declaration1.Length - 1
                ' An Unused declaration type marks the end of the declaration array.
                If Declaration1(j).DeclarationType = DeclarationType.Unused Then
                    Exit For
                End If
                If Declaration1(j).DeclarationUsage = DeclarationUsage.Position Then
                    If Declaration1(j).UsageIndex = 0 Then ' Prevents Reading Position 1 if hypothetically feed with upsampled scaned mesh FVFs
                        If Declaration1(j).DeclarationType = DeclarationType.Float3 Then
                            Vertices(i).Position = New Vector3(CSng(buffer2.Read(VertBufferType)), CSng(buffer2.Read(VertBufferType)), CSng(buffer2.Read(VertBufferType)))
                            BytesParsed += 12
                        End If
                    End If
                ElseIf Declaration1(j).DeclarationUsage = DeclarationUsage.Normal Then
                    If Declaration1(j).UsageIndex = 0 Then ' Prevents Reading Normal 1 if hypothetically feed with upsampled scaned mesh FVFs
                        If Declaration1(j).DeclarationType = DeclarationType.Float3 Then ' This Application Expects Only Float3
                            Vertices(i).Normal = New Vector3(CSng(buffer2.Read(VertBufferType)), CSng(buffer2.Read(VertBufferType)), CSng(buffer2.Read(VertBufferType)))
                            BytesParsed += 12
                        End If
                    End If
                ElseIf Declaration1(j).DeclarationUsage = DeclarationUsage.TextureCoordinate Then
                    If Declaration1(j).UsageIndex = 0 Then 'Sets Firts UV Only
                        If Declaration1(j).DeclarationType = DeclarationType.Float2 Then
                            Vertices(i).U = CSng(buffer2.Read(VertBufferType))
                            Vertices(i).V = CSng(buffer2.Read(VertBufferType))
                            BytesParsed += 8
                        End If
                    End If
                End If
            Next j
            ' Bytes left after the parsed elements are skipped so the next vertex starts on
            ' its stride. Example: a 36-byte vertex with position, normal and UV parses 32
            ' bytes and skips 4.
            If BytesParsed < bytesPerVertex Then
                buffer2.Read(GetType(Byte), bytesPerVertex - BytesParsed)
            ElseIf BytesParsed > bytesPerVertex Then
                ' Parsing more bytes than the stride means the declaration and the parsing
                ' disagree, so reading stops here.
                Throw New InvalidOperationException("Building the mesh assistance has fail do to read missmatch, review and debug the conversion process.")
            End If
        Next i
        ' The vertex buffer is unlocked before the stream is closed and disposed.
        objMesh.UnlockVertexBuffer()
        buffer2.Close()
        buffer2.Dispose()
        buffer2 = Nothing
    End Sub

End Class
