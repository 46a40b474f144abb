' Wraps a Direct3D mesh container that keeps two meshes: an editable 32-bit system-memory copy
' held in Original, and the mesh that is actually drawn, held in MeshData. Editing methods such as
' SetMesh, SetVertices, SetIndices, SetAttributeBuffer and RemoveMaterial work on Original.
' GenerateSkinnedMesh or RebuildMeshData then derive MeshData from it, so edits appear on screen
' only after one of those runs. Materials are kept in two parallel arrays: Nimbus Material objects
' used for drawing, and Direct3D ExtendedMaterial records handed to the base container. For
' skinned meshes, the bone combinations, offset matrices and Frames array are read together at
' render time, and each bone's matrix is its offset matrix times its frame's combined matrix.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.ComponentModel
Imports System.IO



''' <summary>
''' Derives from Direct3D.MeshContainer. MeshData, SkinInformation, SetAdjacency and SetMaterials
''' below pass through to the base members, and some of them also keep a local copy.
''' </summary>
Public Class GeometryContainerLayer
    Inherits Direct3D.MeshContainer

    ''' <summary>
    ''' Bone combinations from the last skin conversion, one per subset of the drawn mesh.
    ''' AttributeId picks the material for that subset, and BoneId lists the bone for each palette
    ''' slot, with -1 marking an empty slot.
    ''' </summary>
    Dim bones1() As Direct3D.BoneCombination
    ''' <summary>
    ''' Per-bone offset matrices indexed by bone id, the same index used for Frames. The array is
    ''' supplied from outside through SetOffsetMatrices and kept by reference.
    ''' </summary>
    Dim offsetMatrices() As Microsoft.DirectX.Matrix
    ''' <summary>
    ''' Number of subsets that the render loops walk. GenerateSkinnedMesh sets it to the number of
    ''' bone combinations it produced.
    ''' </summary>
    Dim numAttributes As Integer
    ''' <summary>
    ''' Receives the per-vertex influence count written back by GenerateSkinnedMesh.
    ''' RenderPrivateEffect uses it to choose the one-to-four-bone effect technique.
    ''' </summary>
    Dim numInfluences As Integer
    ''' <summary>
    ''' Number of palette slots per subset. It sizes the transforms array, replaces the array-size
    ''' constant in the effect text, and bounds the palette loops in the indexed render paths.
    ''' </summary>
    Dim numPalette As Integer
    ''' <summary>
    ''' Nimbus materials indexed by attribute id. The render paths reach them through each bone
    ''' combination's AttributeId.
    ''' </summary>
    Dim mat2() As Material
    ''' <summary>
    ''' Direct3D extended materials last handed to the base container, kept parallel to mat2 by both
    ''' SetMaterials overloads.
    ''' </summary>
    Dim mat3() As Direct3D.ExtendedMaterial
    Dim Ranges() As AttributeRange
    ''' <summary>
    ''' The editable copy of the geometry, rebuilt by SetMesh and Restore. MeshData is derived from
    ''' it by cloning or skin conversion, so changes made here stay invisible until that happens.
    ''' </summary>
    Dim Original As Direct3D.Mesh
    Friend BackUpMesh As Direct3D.Mesh
    Friend OriginalSkin As SkinInformation
    Friend Adjacency As GraphicsStream
    ''' <summary>
    ''' Frames indexed by bone id. Each frame's combined matrix is multiplied with the matching
    ''' offset matrix to give the bone's current transform.
    ''' </summary>
    Friend Frames() As AnimationFrameLayer
    ''' <summary>
    ''' When False, the Friend Render overload returns without drawing anything.
    ''' </summary>
    Friend Enabled1 As Boolean = True
    ''' <summary>
    ''' Vertex blend mode applied to the render manager before drawing. It stays Disable until
    ''' NumberInfluences is first assigned, which recomputes it.
    ''' </summary>
    Friend Blend As Direct3D.VertexBlend = Direct3D.VertexBlend.Disable
    ''' <summary>
    ''' Blend values compared with Blend. Alpha256 is Direct3D's 256, the zero-weights blend.
    ''' </summary>
    Public Enum GeometryBlendModes
        Alpha256 = 256
    End Enum
    Friend AnimFrameName As String = ""
    ''' <summary>
    ''' Frame whose combined matrix places an unskinned mesh in the world. When it is Nothing,
    ''' picking uses the identity matrix instead.
    ''' </summary>
    Friend AnimFrameLink As AnimationFrameLayer
    Dim NextCont As Direct3D.MeshContainer
    ''' <summary>
    ''' Restore rebuilds Original from these three backup arrays, and it throws while
    ''' OriginalVertices is Nothing.
    ''' </summary>
    Dim OriginalVertices() As Direct3D.CustomVertex.PositionNormalTextured
    Dim OriginalIndices() As Integer
    Dim OriginalAttributes() As Integer
    ''' <summary>
    ''' True when the last skin conversion produced an indexed-blended mesh. It decides between the
    ''' matrix-palette draw paths and the per-stage blend path.
    ''' </summary>
    Friend _isIndexed As Boolean


    'Indexed Blended Mesh render
    Dim FasterEffect As Direct3D.Effect
    ''' <summary>
    ''' Bone matrices uploaded to the effect once per subset. It is sized to numPalette when the
    ''' effect is first built, and a slot whose bone id is -1 keeps whatever it held before.
    ''' </summary>
    Dim transforms() As Microsoft.DirectX.Matrix
    ''' <summary>
    ''' Effect parameter handles, looked up once after the effect compiles and reused on each later
    ''' call.
    ''' </summary>
    Dim WorldArrayHandle As EffectHandle
    Dim ViewProjectionHandle As EffectHandle
    ''' <summary>
    ''' Set once the effect has compiled. It sends later calls of RenderPrivateEffect to the branch
    ''' that reuses the effect instead of building it again.
    ''' </summary>
    Private effectCreated As Boolean


    Public Property NextContainer() As Direct3D.MeshContainer
        Get
            Return NextCont
        End Get
        Set(ByVal value As Direct3D.MeshContainer)
            NextCont = value
        End Set
    End Property

    Public ReadOnly Property ParentFrameName() As String
        Get
            Return AnimFrameName
        End Get
    End Property

    Public Property Enabled() As Boolean
        Get
            Return Enabled1
        End Get
        Set(ByVal value As Boolean)
            Enabled1 = value
        End Set
    End Property

    <Category("Number of Attributes")> Public Property NumberAttributes() As Integer
        Get
            Return numAttributes
        End Get
        Set(ByVal value As Integer)
            numAttributes = value
        End Set
    End Property
    ''' <summary>
    ''' The setter also derives Blend from the count, so setting this property changes how the
    ''' fixed-function renderer blends vertices.
    ''' </summary>
    <Category("Skin Attributes")> Public Property NumberInfluences() As Integer
        Get
            Return numInfluences
        End Get
        Set(ByVal value As Integer)
            numInfluences = value
            ' One influence or fewer means no stored weights. For n influences the blend value is
            ' n - 1, because the last weight is implied; for example, 3 influences give
            ' VertexBlend value 2, TwoWeights.
            If numInfluences <= 1 Then
                Blend = Direct3D.VertexBlend.ZeroWeights
            Else
                Blend = CType(numInfluences - 1, Direct3D.VertexBlend)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reports True for every Blend value other than Disable, including ZeroWeights.
    ''' </summary>
    Public ReadOnly Property BlendingOptions() As Boolean
        Get
            If Blend = Direct3D.VertexBlend.Disable Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    <Category("Skin Attributes")> Public Property NumberPaletteEntries() As Integer
        Get
            Return numPalette
        End Get
        Set(ByVal value As Integer)
            numPalette = value
        End Set
    End Property
    ''' <summary>
    ''' Checks Mesh, then PatchMesh, then ProgressiveMesh; the first one that is set decides the
    ''' result.
    ''' </summary>
    <Category("Mesh Attributes")> Public ReadOnly Property MeshType() As MeshType
        Get
            If MeshData.Mesh IsNot Nothing Then Return Nimbus.MeshType.Mesh
            If MeshData.PatchMesh IsNot Nothing Then Return Nimbus.MeshType.PatchMesh
            If MeshData.ProgressiveMesh IsNot Nothing Then Return Nimbus.MeshType.ProgressiveMesh
        End Get
    End Property

    ''' <summary>
    ''' Reading an index past the end returns Nothing, and writing past the end is ignored without
    ''' error.
    ''' </summary>
    <Browsable(False)> Default Public Property Material(ByVal Index As Integer) As Material
        Get
            If Index < mat2.Length Then
                Return mat2(Index)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Material)
            If Index < mat2.Length Then
                mat2(Index) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the live array, so edits made through it change what the render methods draw.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property Materials() As Material()
        Get
            Return mat2
        End Get
    End Property

    ''' <summary>
    ''' Shadows the base MeshData property at Friend scope. Assigning it replaces the drawn mesh
    ''' without disposing the previous one; GenerateSkinnedMesh does that disposal itself.
    ''' </summary>
    <Browsable(False)> Friend Overloads Property MeshData() As MeshData
        Get
            Return MyBase.MeshData
        End Get
        Set(ByVal value As MeshData)
            MyBase.MeshData = value
        End Set
    End Property
    <Browsable(False)> Friend Overloads Property SkinInformation() As SkinInformation
        Get
            Return MyBase.SkinInformation
        End Get
        Set(ByVal value As SkinInformation)
            MyBase.SkinInformation = value
        End Set
    End Property

    ''' <summary>
    ''' Needs materials to have been set first, because mat2 is Nothing until one of the
    ''' SetMaterials overloads runs.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property NumberOfMaterials() As Integer
        Get
            Return mat2.Length
        End Get
    End Property
    ''' <summary>
    ''' Reads the 32-bit index option from whichever mesh MeshType reports. Any value other than
    ''' Mesh or PatchMesh falls through to the progressive mesh.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property Is32Bit() As Boolean
        Get
            If MeshType = Nimbus.MeshType.Mesh Then
                Return Me.MeshData.Mesh.Options.Use32Bit
            ElseIf MeshType = Nimbus.MeshType.PatchMesh Then
                Return MeshData.PatchMesh.Options.Use32Bit
            Else
                Return Me.MeshData.ProgressiveMesh.Options.Use32Bit
            End If
        End Get
    End Property

    <Browsable(False)> Public ReadOnly Property IsIndexed() As Boolean
        Get
            Return _isIndexed
        End Get
    End Property




#Region "Geometry dealing Methods"
    ''' <summary>
    ''' Detect if a Vector3 locate inside the Geometry's boundaries.
    ''' </summary>
    ''' <param name="MousePos"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function MouseIntesectsGeometry(ByVal MousePos As Microsoft.DirectX.Vector3) As Boolean

        Dim has_intersect As Boolean
        Dim interR As Direct3D.IntersectInformation
        Dim stream As GraphicsStream
        Dim bonesMatrix() As Microsoft.DirectX.Matrix

        ' Skinned case: the ray is tested against a freshly skinned copy of Original. Original
        ' holds the undeformed vertices, while the shape on screen depends on the current bone
        ' matrices.
        If SkinInformation IsNot Nothing Then
            ReDim bonesMatrix(SkinInformation.NumberBones - 1)
            For index As Integer = 0 To SkinInformation.NumberBones - 1
                ' Bone i's matrix is offset matrix i times frame i's combined matrix, the same
                ' product the render paths use. offsetMatrices and Frames need at least
                ' NumberBones entries.
                bonesMatrix(index) = Microsoft.DirectX.Matrix.Multiply(offsetMatrices(index), Frames(index).combined)
            Next

            ' Skinning is done on a clone so UpdateSkinnedMesh can overwrite vertex data without
            ' touching Original. The clone is disposed once the test is done.
            Dim msh As Direct3D.Mesh = Original.Clone(Original.Options.Value, Original.Declaration, StrongInternals.CoreReference.Direct3DDevice)
            stream = msh.LockVertexBuffer(LockFlags.None)
            stream.Position = 0

            ' The same stream is passed as both source and destination, so vertices are skinned in
            ' place. No inverse-transpose matrices are given.
            SkinInformation.UpdateSkinnedMesh(bonesMatrix, Nothing, stream, stream)

            stream.Position = 0
            msh.UnlockVertexBuffer()
            stream.Close()
            stream.Dispose()
            stream = Nothing

            Dim vie As Direct3D.Viewport = StrongInternals.CoreReference.Direct3DDevice.Viewport
            Dim proj As Matrix = StrongInternals.CoreReference.Projection
            Dim view As Matrix = StrongInternals.CoreReference.View



            Dim MousePosFar, MousePosNear As Vector3
            ' The screen point is unprojected twice, at depth 0 (near plane) and depth 1 (far
            ' plane). The skinned vertices already carry the bone transforms, so identity is used
            ' as the world matrix.
            MousePosNear = MousePos : MousePosNear.Z = 0
            MousePosNear = Microsoft.DirectX.Vector3.Unproject(MousePosNear, vie, proj, view, Microsoft.DirectX.Matrix.Identity)
            MousePosFar = MousePos : MousePosFar.Z = 1
            MousePosFar = Microsoft.DirectX.Vector3.Unproject(MousePosFar, vie, proj, view, Microsoft.DirectX.Matrix.Identity)

            ' The near and far points go to Intersect. interR receives the hit details, but only
            ' the boolean result leaves this function.
            has_intersect = msh.Intersect(MousePosNear, MousePosFar, interR)


            msh.Dispose()
            msh = Nothing
        Else

            ' Unskinned case: the mesh is not transformed. Instead the ray is unprojected with the
            ' parent frame's matrix as its world matrix, which puts the ray in the mesh's own
            ' space so Original can be tested directly.
            Dim parentMatrix As Microsoft.DirectX.Matrix
            If AnimFrameLink Is Nothing Then
                parentMatrix = Microsoft.DirectX.Matrix.Identity
            Else
                parentMatrix = AnimFrameLink.combined
            End If


            Dim vie As Direct3D.Viewport = StrongInternals.CoreReference.Direct3DDevice.Viewport
            Dim proj As Matrix = StrongInternals.CoreReference.Projection
            Dim view As Matrix = StrongInternals.CoreReference.View
            Dim MousePosFar, MousePosNear As Vector3
            MousePosNear = MousePos : MousePosNear.Z = 0
            MousePosNear = Microsoft.DirectX.Vector3.Unproject(MousePosNear, vie, proj, view, parentMatrix)
            MousePosFar = MousePos : MousePosFar.Z = 1

            MousePosFar = Microsoft.DirectX.Vector3.Unproject(MousePosFar, vie, proj, view, parentMatrix)

            has_intersect = Original.Intersect(MousePosNear, MousePosFar, interR)
        End If

        Return has_intersect

    End Function

    ''' <summary>
    ''' Obsolete.
    ''' </summary>
    ''' <param name="ADJ"></param>
    ''' <remarks></remarks>
    Public Overloads Sub SetAdjacency(ByVal ADJ As GraphicsStream)
        ' Also keeps the stream so that GetAdjacencyStream can hand it back later.
        MyBase.SetAdjacency(ADJ)
        Adjacency = ADJ
    End Sub

    ''' <summary>
    ''' Generates an adjacency buffer in array format which can then be set in a Microsoft DirectX Mesh through IDxMesh.SetAdjacencyBuffer().
    ''' </summary>
    ''' <param name="ADJ">Adjacency array buffer. Array must be three times the number of faces but can be empty.</param>
    ''' <remarks>Adjacencies can be set in the m_dwAdjacency member of a D3DXMESHCONTAINER structure for passing to the ID3DXMesh::Optimize method to be regenerated. This assignment is not required, however, because the m_dwAdjacency member can be set to NULL.</remarks>
    Public Overloads Sub SetAdjacency(ByVal ADJ() As Integer)
        ' This array overload only passes the data to the base container, and GetAdjacency does
        ' not read it back.
        MyBase.SetAdjacency(ADJ)
    End Sub

    Public Function GetAdjacency() As Integer()
        ' Adjacency is recomputed from Original's current geometry on every call, independent of
        ' anything passed to SetAdjacency.
        Return Original.ConvertPointRepsToAdjacency(New Integer() {})
    End Function

    Public Function GetAdjacencyStream() As GraphicsStream
        ' Returns only what the stream overload of SetAdjacency stored, or Nothing if that
        ' overload was never called.
        Return Me.Adjacency
    End Function



    ''' <summary>
    ''' Merges extended materials into mat2. Existing Nimbus materials keep their texture object and
    ''' render state and have their base material refreshed; empty slots receive newly built
    ''' materials.
    ''' </summary>
    Public Overloads Sub SetMaterials(ByVal mat() As Direct3D.ExtendedMaterial)
        mat3 = mat
        If mat2 IsNot Nothing Then
            ' ReDim Preserve grows or trims mat2 to the incoming length. Slots added by growing
            ' are Nothing and take the Else branch below.
            If mat2.Length <> mat.Length Then ReDim Preserve mat2(mat.Length - 1)

            For i As Integer = 0 To mat.Length - 1
                If mat2(i) IsNot Nothing Then
                    mat2(i).BaseMaterial = mat(i).Material3D


                    ' A material that already has a texture object keeps its path. Only a newly
                    ' created texture takes the file name from the extended material.
                    If mat2(i).Texture Is Nothing Then
                        mat2(i).Texture = New Texture
                        mat2(i).TexturePath = mat(i).TextureFilename

                    End If
                    ' A sharpness of 0 rebuilds the base material with the same ambient, diffuse
                    ' and emissive colours, Color.Empty as specular and sharpness 0.
                    If mat2(i).BaseMaterial.SpecularSharpness = 0 Then
                        mat2(i).BaseMaterial = _
                            New BaseMaterial( _
                            mat2(i).BaseMaterial.AmbientColor, mat2(i).BaseMaterial.DiffuseColor, mat2(i).BaseMaterial.EmissiveColor, Color.Empty, 0)
                    End If
                Else
                    mat2(i) = New Material
                    mat2(i).Texture = New Texture
                    mat2(i).BaseMaterial = mat(i).Material3D
                    If mat2(i).RenderState1 Is Nothing Then mat2(i).RenderState1 = New RenderState
                    If mat2(i).UseMaterialRenderState = False Then mat2(i).UseMaterialRenderState = True
                    If mat2(i).BaseMaterial.SpecularSharpness = 0 Then
                        mat2(i).BaseMaterial = _
                            New BaseMaterial( _
                            mat2(i).BaseMaterial.AmbientColor, mat2(i).BaseMaterial.DiffuseColor, mat2(i).BaseMaterial.EmissiveColor, Color.Empty, 0)
                    End If
                    mat2(i).TexturePath = mat(i).TextureFilename
                End If
            Next
        Else
            ' No Nimbus materials exist yet, so each one is built from scratch with an empty
            ' texture, a new render state and material render state switched on.
            ReDim mat2(mat.Length - 1)
            For i As Integer = 0 To mat.Length - 1
                mat2(i) = New Material
                mat2(i).BaseMaterial = CType(mat(i).Material3D, BaseMaterial)
                mat2(i).Texture = New Texture
                mat2(i).TexturePath = mat(i).TextureFilename
                mat2(i).RenderState1 = New RenderState
                mat2(i).UseMaterialRenderState = True
                If mat2(i).BaseMaterial.SpecularSharpness = 0 Then
                    mat2(i).BaseMaterial = _
                        New BaseMaterial( _
                        mat2(i).BaseMaterial.AmbientColor, mat2(i).BaseMaterial.DiffuseColor, mat2(i).BaseMaterial.EmissiveColor, Color.Empty, 0)
                End If
            Next
        End If
        ' The base container receives the same extended materials that were just stored in mat3.
        MyBase.SetMaterials(mat)
    End Sub
    ''' <summary>
    ''' Makes this container hold a copy of Geometry's mesh (as its original mesh too), its
    ''' adjacency, its materials and its name.
    ''' </summary>
    Public Sub SetGeometry(ByVal Geometry As Geometry)
        ' SetMesh first rebuilds Original from the source mesh and disposes the old drawn mesh.
        ' The clone assigned next then becomes the new drawn mesh.
        SetMesh(Geometry.D3DMesh)
        Dim Data As New MeshData
        Data.Mesh = Geometry.D3DMesh.Clone(Geometry.D3DMesh.Options.Value, Geometry.D3DMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
        MeshData = Data
        SetAdjacency(Geometry.GetAdjacency())
        ' The materials come from a clone, so removing or disposing Geometry leaves them intact.
        Dim Copy As Geometry = Geometry.Clone()
        ' The array is sized from Geometry's material count but filled from Copy, so the clone is
        ' expected to carry the same count.
        Dim Mats(Geometry.NumberOfMaterials - 1) As Material
        For i As Integer = 0 To Mats.Length - 1
            Mats(i) = Copy.Material(i)
        Next
        ' Uses the Material overload, which also builds the matching extended materials for the
        ' base container.
        SetMaterials(Mats)
        Name = Geometry.Name
    End Sub
    ''' <summary>
    ''' Makes the given array the live mat2 without copying it. It fills in missing render state,
    ''' texture and effect objects, then derives mat3 from the array and hands that to the base
    ''' container.
    ''' </summary>
    Public Overloads Sub SetMaterials(ByVal mat() As Material)
        If mat3 IsNot Nothing Then mat3 = Nothing
        ReDim mat3(mat.Length - 1)
        mat2 = mat
        For i As Integer = 0 To mat3.Length - 1

            If mat2(i).RenderState Is Nothing Then mat2(i).RenderState1 = New RenderState
            If mat2(i).UseMaterialRenderState = False Then mat2(i).UseMaterialRenderState = True
            If mat2(i).Texture Is Nothing Then mat2(i).Texture = New Texture
            If mat2(i).Effect Is Nothing Then mat2(i).Effect = New Effect
            ' Assigning a Material into an ExtendedMaterial slot depends on a conversion between
            ' the two types. The texture file name is then overwritten with the Nimbus material's
            ' TexturePath.
            mat3(i) = mat(i)
            mat3(i).TextureFilename = mat2(i).TexturePath
        Next
        MyBase.SetMaterials(mat3)
    End Sub
    ''' <summary>
    ''' Passes straight to the base container and leaves mat2 and mat3 unchanged, so those arrays no
    ''' longer describe what the base holds.
    ''' </summary>
    Public Overloads Sub SetMaterialsEX(ByVal Mat() As Direct3D.ExtendedMaterial)
        MyBase.SetMaterials(Mat)
    End Sub
    Public Function GetMaterials() As Direct3D.ExtendedMaterial()
        Return mat3
    End Function

    ''' <summary>
    ''' Returns the live Original rather than a copy, so disposing or locking it affects this
    ''' container.
    ''' </summary>
    Public Function GetOriginalMesh() As Direct3D.Mesh
        Return Original
    End Function
    ''' <summary>
    ''' Copies a Direct3D mesh into a new 32-bit system-memory Original. Vertex bytes, indices
    ''' widened to Integer and per-face attribute ids are read from the source and written into a
    ''' new mesh with the same declaration, which is then sorted by attribute. The drawn mesh is
    ''' disposed here but not replaced.
    ''' </summary>
    Public Sub SetMesh(ByVal Geometry As Direct3D.Mesh)
        If Geometry Is Nothing Then
            Throw New NimbusException("Geometry can not be null.")
        End If
        Dim Flags As Direct3D.MeshFlags = Direct3D.MeshFlags.Use32Bit Or Direct3D.MeshFlags.SystemMemory
        Dim strm As GraphicsStream
        Dim VertexCount, FaceCount As Integer

        Dim VertexBuffer() As Byte
        Dim IndexBuffer() As Integer

        ' Disposes the current drawn mesh if it is still alive, and swallows any
        ' NullReferenceException raised while doing so.
        Try
            If MeshData.Mesh IsNot Nothing Then If Not MeshData.Mesh.Disposed Then MeshData.Mesh.Dispose()
        Catch ex As NullReferenceException
        End Try

        ' A disposed source returns early. The drawn mesh has already been disposed at this point,
        ' and Original is left unchanged.
        If Geometry.Disposed Then Exit Sub


        ' The buffer size is vertex count times stride. For example, 100 vertices with a 32-byte
        ' stride (position, normal and one texture coordinate) need 3200 bytes.
        ReDim VertexBuffer(Geometry.NumberVertices * Geometry.NumberBytesPerVertex - 1)
        IndexBuffer = Nothing
        Dim Declarations() As Direct3D.VertexElement = Geometry.Declaration
        VertexCount = Geometry.NumberVertices
        FaceCount = Geometry.NumberFaces
        ' One attribute id per face is copied out now and written into the new mesh further down.
        ' If the read returns Nothing, the method throws before anything else changes.
        Dim attr() As Integer = Geometry.LockAttributeBufferArray(LockFlags.Discard)
        Geometry.UnlockAttributeBuffer(attr)
        If attr Is Nothing Then Throw New Exception("Attributes have being disposed.")

        strm = Geometry.LockVertexBuffer(LockFlags.ReadOnly)
        strm.Position = 0
        strm.Read(VertexBuffer, 0, Geometry.NumberVertices * Geometry.NumberBytesPerVertex)
        Geometry.UnlockVertexBuffer()
        strm.Close()
        strm.Dispose()
        strm = Nothing

        ' 16-bit indices are widened one by one. Masking with &HFFFF turns Shorts stored as
        ' negatives back into their unsigned values; for example, -1 becomes 65535.
        If Geometry.Options.Use32Bit Then
            IndexBuffer = Geometry.LockIndexBuffer(GetType(Integer), LockFlags.ReadOnly, New Integer() {Geometry.NumberFaces * 3})
        Else
            Dim usBuffer() As Short = Geometry.LockIndexBuffer(GetType(Short), LockFlags.ReadOnly, New Integer() {Geometry.NumberFaces * 3})
            ReDim IndexBuffer(usBuffer.Length - 1)
            For idx As Integer = 0 To usBuffer.Length - 1
                IndexBuffer(idx) = usBuffer(idx) And &HFFFF
            Next
        End If

        Geometry.UnlockIndexBuffer()

        If Original IsNot Nothing Then
            If Not Original.Disposed Then Original.Dispose()
            Original = Nothing
        End If

        ' The new Original is always 32-bit and in system memory, whatever options the source
        ' used, and it takes its face count, vertex count and declaration from the source.
        Original = New Direct3D.Mesh(FaceCount, VertexCount, Flags, Declarations, StrongInternals.CoreReference.DeviceVar)
        strm = Original.LockVertexBuffer(LockFlags.None)

        strm.Position = 0
        strm.Write(VertexBuffer)

        Original.UnlockVertexBuffer()
        strm.Close()
        strm.Dispose()
        strm = Nothing

        Original.SetIndexBufferData(IndexBuffer, LockFlags.None)

        ' Unlocking with attr writes the source's attribute ids into the new mesh. The array
        ' returned by the lock is not used for anything else.
        Dim rangs() As Integer = Original.LockAttributeBufferArray(LockFlags.Discard)

        rangs = attr
        Original.UnlockAttributeBuffer(rangs)
        rangs = Nothing
        attr = Nothing

        Dim _newAdjacency() As Integer = Original.ConvertPointRepsToAdjacency(New Integer() {})
        ' Sorting by attribute groups faces by material id so each subset draws as one range. If
        ' the sort throws, a bowtie Clean is tried instead, and a failure there is ignored,
        ' leaving Original unsorted.
        Try
            Original.OptimizeInPlace(MeshFlags.OptimizeAttributeSort, _newAdjacency)
        Catch ex As Exception
            Try
                Original = Original.Clean(CleanType.Bowties, Original, _newAdjacency, _newAdjacency)
            Catch exx As Exception

            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the drawn mesh with a managed 32-bit clone of Original. This is how edits reach the
    ''' screen for a mesh that GenerateSkinnedMesh would skip because it has no skin.
    ''' </summary>
    Public Sub RebuildMeshData()
        Dim nmd As New MeshData
        nmd.Mesh = Original.Clone(MeshFlags.Use32Bit Or MeshFlags.Managed, Original.Declaration, StrongInternals.CoreReference.DeviceVar)
        MeshData = nmd
    End Sub

    ''' <summary>
    ''' For each material slot with a matching texture, wraps the Direct3D texture as a Nimbus
    ''' Texture and registers it. textures needs at least as many entries as mat2. A Nothing array,
    ''' or a Nothing entry, leaves that slot's texture unchanged.
    ''' </summary>
    Public Sub SetTextures(ByVal textures() As Direct3D.Texture)
        For i As Integer = 0 To mat2.Length - 1
            If textures IsNot Nothing Then
                If textures(i) IsNot Nothing Then
                    mat2(i).Texture = Texture.FromDirect3DTexture(textures(i), "Unknamed")
                    StrongInternals.CoreReference.ResourceManager.RegisterTexture(mat2(i).Texture, "FromDirect3D")
                    ' The second registration, on ResourceManager1, runs only when
                    ' ResourceManager.IsRegistered reports the texture as not registered and the
                    ' texture has been created. Before registering, stage colour operation is set
                    ' to SelectArg1.
                    If Not ResourceManager.IsRegistered(mat2(i).Texture) Then
                        If mat2(i).Texture IsNot Nothing Then
                            If mat2(i).Texture.Created Then
                                mat2(i).Texture.TextureStage.ColorOperation = Direct3D.TextureOperation.SelectArg1
                                Dim name As String
                                ' The registration name is chosen in order: the texture's own
                                ' Name, else its file name without extension, else "Automatic0"
                                ' when the file name is Nothing, empty or rejected by Path.
                                If mat2(i).Texture.Name Is Nothing Then
                                    If mat2(i).Texture.FileName IsNot Nothing Then
                                        If mat2(i).Texture.FileName <> "" Then
                                            Try
                                                name = Path.GetFileNameWithoutExtension(mat2(i).Texture.FileName)
                                            Catch ex As Exception
                                                name = "Automatic0"
                                            End Try
                                        Else
                                            name = "Automatic0"
                                        End If
                                    Else
                                        name = "Automatic0"
                                    End If
                                Else
                                    name = mat2(i).Texture.Name
                                End If

                                StrongInternals.CoreReference.ResourceManager1.RegisterTexture(mat2(i).Texture, name)
                            End If
                        End If
                    End If
                End If
            End If

        Next

    End Sub


    Public Function GetFrames() As AnimationFrameLayer()
        Return Frames
    End Function
    ''' <summary>
    ''' Kept by reference. The array must be indexed by bone id to line up with offsetMatrices and
    ''' the BoneId entries of the bone combinations.
    ''' </summary>
    Public Sub SetFrames(ByVal F() As AnimationFrameLayer)
        Frames = F
    End Sub

    Public Function GetBones() As Direct3D.BoneCombination()
        Return bones1
    End Function

    ''' <summary>
    ''' The render loops index this array by subset number from 0 to NumberAttributes - 1, so
    ''' NumberAttributes must not exceed its length.
    ''' </summary>
    Public Sub SetBones(ByVal b() As Direct3D.BoneCombination)
        bones1 = b
    End Sub

    Public Function GetOffsetMatrices() As Microsoft.DirectX.Matrix()
        Return offsetMatrices
    End Function

    ''' <summary>
    ''' For one vertex, collects the bones that influence it and their weights by searching each
    ''' bone's influence list for the vertex index. When SkinInformation is Nothing, BoneIds and
    ''' Weights are left as the caller passed them.
    ''' </summary>
    Public Shared Sub GetVertexBoneWeightInfo(ByVal VertexIndex As Integer, ByRef BoneIds() As Integer, ByRef Weights() As Single, ByVal SkinInformation As SkinInformation)

        If SkinInformation IsNot Nothing Then
            Dim BonesId As New List(Of Integer)
            Dim Weights1 As New List(Of Single)

            Dim InfluenceList As New List(Of Direct3D.BoneInfluences)

            ' Only bones with at least one influence are gathered into the list searched below.
            For index As Integer = 0 To SkinInformation.NumberBones - 1
                If SkinInformation.GetNumBoneInfluences(index) > 0 Then
                    InfluenceList.Add(SkinInformation.GetBoneInfluence(index))
                End If
            Next

            Dim NumWeights As Integer

            For bone_index As Integer = 0 To InfluenceList.Count - 1
                ' An IndexOutOfRangeException while reading one bone skips that bone, and the loop
                ' goes on with the next one.
                Try
                    With InfluenceList(bone_index)
                        Dim Vertices() As Integer = Nothing
                        Vertices = .GetVertices
                        ' The vertex's position in the bone's vertex list also indexes that bone's
                        ' weight list. For example, if vertex 7 is found at position 2, it takes
                        ' weight 2.
                        Dim WeightIndex As Integer = Array.IndexOf(Vertices, VertexIndex)

                        If WeightIndex >= 0 Then
                            BonesId.Add(bone_index)
                            Weights1.Add(.GetWeights(WeightIndex))
                            NumWeights += 1
                        End If

                    End With
                Catch IndexEx As IndexOutOfRangeException

                End Try
            Next

            BoneIds = BonesId.ToArray
            Weights = Weights1.ToArray

        End If

    End Sub

    ''' <summary>
    ''' Overwrites only the first 12 bytes of each vertex, three Singles, and steps over the rest of
    ''' the stride, so position must be the first element in the declaration. Nothing happens when
    ''' the array length differs from the target's vertex count or when MeshType is not Mesh.
    ''' </summary>
    Public Sub SetVerticesPosition(ByVal Vertices() As Vector3, Optional ByVal UpdateOriginalVertices As Boolean = True)

        If MeshType = Nimbus.MeshType.Mesh Then
            Dim strm As GraphicsStream
            ' True writes to Original, which shows only after a rebuild. False writes the drawn
            ' mesh directly, and a later GenerateSkinnedMesh or RebuildMeshData replaces that
            ' data.
            If UpdateOriginalVertices Then
                If Vertices.Length <> Original.NumberVertices Then Exit Sub

                strm = Original.LockVertexBuffer(LockFlags.None)
            Else
                If Vertices.Length <> MeshData.Mesh.NumberVertices Then Exit Sub

                strm = MeshData.Mesh.LockVertexBuffer(LockFlags.None)
            End If

            strm.Position = 0
            Dim bytesPerVertex As Integer
            If UpdateOriginalVertices Then
                bytesPerVertex = Original.NumberBytesPerVertex
                For idx As Integer = 0 To Original.NumberVertices - 1
                    With Vertices(idx)
                        strm.Write(.X1)
                        strm.Write(.Y1)
                        strm.Write(.Z1)
                        ' Moves past the bytes not written. With a 32-byte stride, the stream
                        ' advances 20 bytes after the 12 just written.
                        strm.Position += bytesPerVertex - 12
                    End With
                Next

                Original.UnlockVertexBuffer()
            Else
                bytesPerVertex = MeshData.Mesh.NumberBytesPerVertex
                For idx As Integer = 0 To MeshData.Mesh.NumberVertices - 1
                    With Vertices(idx)
                        strm.Write(.X1)
                        strm.Write(.Y1)
                        strm.Write(.Z1)
                        strm.Position += bytesPerVertex - 12
                    End With
                Next

                MeshData.Mesh.UnlockVertexBuffer()
            End If

            strm.Dispose()
            strm = Nothing
        End If

    End Sub
    ''' <summary>
    ''' Decodes Original's vertices into PositionNormalTextured by walking the vertex declaration.
    ''' Position and normal as Float3, and texture coordinate as Float2, each with usage index 0,
    ''' are read in declaration order. The decode lines up only when these recognised elements come
    ''' ahead of any others.
    ''' </summary>
    Public Sub GetVertices(ByRef Vertices() As CustomVertex.PositionNormalTextured)

        Dim strm As GraphicsStream = Original.LockVertexBuffer(LockFlags.ReadOnly)
        strm.Position = 0

        ' Vertices is replaced with a new array sized to Original's vertex count, not filled in
        ' place.
        Vertices = Nothing
        ReDim Vertices(Original.NumberVertices - 1)
        Dim declarations() As Direct3D.VertexElement = Original.Declaration
        For idx As Integer = 0 To Vertices.Length - 1
            Dim lapse As Integer = 0
            For prop As Integer = 0 To declarations.Length - 1
                With declarations(prop)
                    ' A vertex declaration ends with an element of type Unused, so the scan stops
                    ' there.
                    If .DeclarationType = DeclarationType.Unused Then Exit For
                    If .DeclarationUsage = DeclarationUsage.Position Then
                        If .UsageIndex = 0 Then
                            If .DeclarationType = DeclarationType.Float3 Then
                                Vertices(idx).Position = New Microsoft.DirectX.Vector3(strm.Read(GetType(Single)), strm.Read(GetType(Single)), strm.Read(GetType(Single)))
                                lapse += 12
                            End If
                        End If
                    ElseIf .DeclarationUsage = DeclarationUsage.Normal Then
                        If .UsageIndex = 0 Then
                            If .DeclarationType = DeclarationType.Float3 Then
                                Vertices(idx).Normal = New Microsoft.DirectX.Vector3(strm.Read(GetType(Single)), strm.Read(GetType(Single)), strm.Read(GetType(Single)))
                                lapse += 12
                            End If
                        End If
                    ElseIf .DeclarationUsage = DeclarationUsage.TextureCoordinate Then
                        If .UsageIndex = 0 Then
                            If .DeclarationType = DeclarationType.Float2 Then
                                Vertices(idx).Tu = strm.Read(GetType(Single))
                                Vertices(idx).Tv = strm.Read(GetType(Single))
                                lapse += 8
                            End If
                        End If
                    End If
                End With
            Next

            ' lapse counts the bytes consumed for this vertex, and the remainder of the stride is
            ' read and discarded. For example, a 44-byte stride with position, normal and UV (32
            ' bytes) skips 12. Reading more than the stride throws.
            If lapse < Original.NumberBytesPerVertex Then
                strm.Read(GetType(Byte), New Integer() {Original.NumberBytesPerVertex - lapse})
            ElseIf lapse > Original.NumberBytesPerVertex Then
                Throw New InvalidOperationException("Building the mesh assistance has fail do to read missmatch, review and debug the conversion process.")
            End If
        Next


        Original.UnlockVertexBuffer()
        strm.Close()
        strm.Dispose()
        strm = Nothing
    End Sub
    ''' <summary>
    ''' Writes position, normal and UV back into Original by the same declaration walk that
    ''' GetVertices uses. Bytes of other elements are stepped over and keep their old values. The
    ''' vertex count comes from the array, so it must not exceed Original's.
    ''' </summary>
    Public Sub SetVertices(ByVal Vertices() As CustomVertex.PositionNormalTextured)

        Dim strm As GraphicsStream = Original.LockVertexBuffer(LockFlags.None)
        Dim declarations() As Direct3D.VertexElement = Original.Declaration
        Dim bytesPerVertex As Integer = Original.NumberBytesPerVertex

        For idx As Integer = 0 To Vertices.Length - 1
            Dim lapse As Integer = 0
            For prop As Integer = 0 To declarations.Length - 1
                With declarations(prop)
                    If .DeclarationType = DeclarationType.Unused Then Exit For
                    If .DeclarationUsage = DeclarationUsage.Position Then
                        If .UsageIndex = 0 Then
                            If .DeclarationType = DeclarationType.Float3 Then
                                strm.Write(Vertices(idx).X)
                                strm.Write(Vertices(idx).Y)
                                strm.Write(Vertices(idx).Z)
                                lapse += 12
                            End If
                        End If
                    ElseIf .DeclarationUsage = DeclarationUsage.Normal Then
                        If .UsageIndex = 0 Then
                            If .DeclarationType = DeclarationType.Float3 Then
                                strm.Write(Vertices(idx).Nx)
                                strm.Write(Vertices(idx).Ny)
                                strm.Write(Vertices(idx).Nz)
                                lapse += 12
                            End If
                        End If
                    ElseIf .DeclarationUsage = DeclarationUsage.TextureCoordinate Then
                        If .UsageIndex = 0 Then
                            If .DeclarationType = DeclarationType.Float2 Then
                                strm.Write(Vertices(idx).Tu)
                                strm.Write(Vertices(idx).Tv)
                                lapse += 8
                            End If
                        End If
                    End If
                End With
            Next

            ' Advancing instead of writing leaves any trailing elements, such as tangents, as they
            ' were.
            If lapse < bytesPerVertex Then
                strm.Position += bytesPerVertex - lapse
            ElseIf lapse > bytesPerVertex Then
                Throw New InvalidOperationException("Building the mesh assistance has fail do to read missmatch, review and debug the conversion process.")
            End If
        Next


        Original.UnlockVertexBuffer()
        strm.Close()
        strm.Dispose()
        strm = Nothing
    End Sub
    ''' <summary>
    ''' Returns Original's indices as Integers. A 16-bit Original is first replaced by a 32-bit
    ''' system-memory copy, so this call can change Original's format as a side effect.
    ''' </summary>
    Public Sub GetIndices(ByRef Indices() As Integer)

        If Not Original.Options.Use32Bit Then
            Dim m32 As Direct3D.Mesh = Original.Clone(MeshFlags.Use32Bit Or MeshFlags.SystemMemory, Original.Declaration, StrongInternals.CoreReference.DeviceVar)
            Original.Dispose()
            Original = Nothing
            Original = m32.Clone(m32.Options.Value, m32.Declaration, StrongInternals.CoreReference.DeviceVar)
            m32.Dispose()
            m32 = Nothing
        End If

        ' Three indices per face, so a 10-face mesh yields 30 Integers.
        Indices = Original.LockIndexBuffer(GetType(Integer), LockFlags.ReadOnly, New Integer() {Original.NumberFaces * 3})
        Original.UnlockIndexBuffer()
    End Sub


    ''' <summary>
    ''' Copies one attribute id per face out of Original. If the lock fails with
    ''' InvalidCallException, a lock left open is released and the read is tried once more.
    ''' </summary>
    Public Sub GetAttributeBuffer(ByRef Attributes() As Integer)

        Attributes = Nothing
        ReDim Attributes(Original.NumberFaces)
        Try
            Attributes = Original.LockAttributeBufferArray(LockFlags.ReadOnly)
        Catch ex As InvalidCallException
            Original.UnlockAttributeBuffer()
            Attributes = Original.LockAttributeBufferArray(LockFlags.ReadOnly)
        End Try

        ' Unlocking with the same array writes the unchanged ids back.
        Original.UnlockAttributeBuffer(Attributes)
    End Sub

    Public Sub SetIndices(ByVal Indices() As Integer, Optional ByVal NewAttributes() As Integer = Nothing)
        'Since the parameter accept NULL then we can not be sure if we reach this point by a legit request for
        ' deleting all indices, or by simply passing a NULL parameter to the function.
        'Thus debugging for errors is very hard for DELETE proposes.
        If Indices IsNot Nothing AndAlso Indices.Length > 0 Then

            ' The face count changes: a new mesh with the same vertices, options and declaration
            ' but Indices.Length \ 3 faces becomes Original, cloned into 32-bit system memory. For
            ' example, 36 indices on a 10-face mesh give 12 faces. The old attribute ids do not
            ' carry over.
            If Indices.Length <> Original.NumberFaces * 3 Then
                Dim newGeom As New Direct3D.Mesh( _
                   Indices.Length \ 3, Original.NumberVertices, _
                   Original.Options.Value, _
                   Original.Declaration, StrongInternals.CoreReference.Direct3DDevice)

                Dim vb As GraphicsStream
                vb = Nothing
                vb = Original.LockVertexBuffer(LockFlags.ReadOnly)
                ' The old vertex buffer is copied whole, byte for byte, so vertex count and layout
                ' stay the same.
                newGeom.SetVertexBufferData(vb.Read(GetType(Byte), _
                   New Integer() {Original.NumberVertices * Original.NumberBytesPerVertex}), _
                   LockFlags.None)
                Original.UnlockVertexBuffer()

                Original.Dispose()
                Original = Nothing
                vb.Dispose()
                vb = Nothing

                Original = newGeom.Clone( _
                  MeshFlags.Use32Bit Or MeshFlags.SystemMemory, _
                  newGeom.Declaration, StrongInternals.CoreReference.Direct3DDevice)
                newGeom.Dispose()
                newGeom = Nothing
            End If

            Original.SetIndexBufferData(Indices, LockFlags.None)

            ' Without new attributes only a debugger warning is logged, and the attribute buffer
            ' stays as the mesh currently has it.
            If NewAttributes Is Nothing Then
                Debugger.Log(10, "Geometry Index Operation:", _
                    "Warning: Since the New Attributes parameter is empty, " & _
                    "all attribute information will be loss when rebuilding " & _
                    "the geometry from new indices size.")
            Else

                ' The comparison uses Indices.Length / 3 as a Double, so an index count that is
                ' not a multiple of 3 never matches. For example, 12 indices need exactly 4
                ' attributes.
                If NewAttributes.Length <> Indices.Length / 3# Then
                    Debugger.Log(10, "Geometry Index Operation:", _
                       "Warning: Invalid Attributes specified, Attributes " & _
                       "length is not equal to the new ammount of faces. " & _
                       "Attributes can not be set.")
                Else
                    ' The locked array is discarded; unlocking with NewAttributes is what writes
                    ' the new ids.
                    Dim AtBuff() As Integer = Original.LockAttributeBufferArray(LockFlags.Discard)
                    AtBuff = NewAttributes
                    Original.UnlockAttributeBuffer(AtBuff)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Writes one material id per face into Original. Once the mesh is sorted and rebuilt, these
    ''' ids decide which subset and material each face belongs to.
    ''' </summary>
    Public Sub SetAttributeBuffer(ByVal Attributes() As Integer)
        Dim AtBuff() As Integer = Original.LockAttributeBufferArray(LockFlags.Discard)
        AtBuff = Attributes
        Original.UnlockAttributeBuffer(AtBuff)
    End Sub

    ''' <summary>
    ''' Rebuilds Original from the backup arrays as a 32-bit Position, Normal and Texture1 mesh,
    ''' then builds tangents on it and regenerates the drawn skinned mesh. SetVertices, SetIndices
    ''' and SetAttributeBuffer all write into the mesh created here, so they must run after it.
    ''' </summary>
    Public Sub Restore()
        If OriginalVertices Is Nothing Then Throw New InvalidCallException("Can not restore becouse there is no BackUp")
        If Original IsNot Nothing Then
            If Not Original.Disposed Then Original.Dispose()
            Original = Nothing
        End If

        Original = New Direct3D.Mesh(OriginalIndices.Length \ 3, OriginalVertices.Length, MeshFlags.Use32Bit Or MeshFlags.SystemMemory, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, StrongInternals.CoreReference.DeviceVar)
        SetVertices(OriginalVertices)
        ' The face count already equals OriginalIndices.Length \ 3, so SetIndices keeps this mesh
        ' instead of rebuilding it.
        SetIndices(OriginalIndices)
        SetAttributeBuffer(OriginalAttributes)

        FVFPositionNormalTexturedBinormalTangent.GenerateTangents(Original)
        ' Does nothing more when SkinInformation is Nothing.
        GenerateSkinnedMesh(Me)
    End Sub

    ''' <summary>
    ''' Deletes one material: it renumbers face attribute ids, shortens mat2 and mat3 through
    ''' SetMaterials, re-sorts Original by attribute and regenerates the skinned mesh. The removed
    ''' material's faces go to MergeWithMaterial when that index is valid, and otherwise shift down
    ''' with the later ids.
    ''' </summary>
    Public Sub RemoveMaterial(ByVal MaterialID As Integer, Optional ByVal MergeWithMaterial As Integer = -1)
        ' A material cannot merge into itself. For material 0 with more materials present, the
        ' target becomes material 1; otherwise no merge is made.
        If MaterialID = MergeWithMaterial Then
            If MaterialID = 0 And NumberOfMaterials > 1 Then
                MergeWithMaterial = MaterialID + 1
            Else
                MergeWithMaterial = -1
            End If
        End If

        ' Nothing is removed for a negative id or when only one material exists, but
        ' GenerateSkinnedMesh at the end still runs.
        If MaterialID >= 0 AndAlso NumberOfMaterials <> 1 Then

            Dim IDBuffer() As Integer = Nothing
            GetAttributeBuffer(IDBuffer)

            ' Example with materials 0 to 3, removing 1 and merging into 3: faces with id 1 become
            ' 3, then drop to 2, which is where old material 3 ends up. Faces with id 2 become 1.
            If MaterialID > 0 Then
                If MergeWithMaterial >= 0 And MergeWithMaterial <= NumberOfMaterials - 1 Then
                    For i As Integer = 0 To IDBuffer.Length - 1
                        If IDBuffer(i) = MaterialID Then IDBuffer(i) = MergeWithMaterial
                        ' The later materials move down one slot, and their faces with them.
                        If IDBuffer(i) > MaterialID Then IDBuffer(i) -= 1
                    Next
                Else
                    ' With no merge, every id at or above MaterialID drops by one. For example,
                    ' removing 2 moves its faces to material 1.
                    For i As Integer = 0 To IDBuffer.Length - 1
                        If IDBuffer(i) >= MaterialID Then IDBuffer(i) -= 1
                    Next
                End If

                ' Later materials move down one slot. The last slot is then left holding a
                ' duplicate, which ReDim Preserve trims.
                For i As Integer = MaterialID To NumberOfMaterials - 2
                    Me.Material(i) = Me.Material(i + 1)
                Next
                ' materials shares mat2's array until ReDim Preserve makes a shorter copy, and
                ' SetMaterials then installs that copy as mat2.
                Dim materials() As Material = mat2
                ReDim Preserve materials(NumberOfMaterials - 2)
                SetMaterials(materials)
            Else
                'Set IDs to materials
                If MergeWithMaterial >= 0 And MergeWithMaterial <= NumberOfMaterials - 1 Then
                    ' Example with three materials, removing 0 and merging into 2: faces with id 0
                    ' go to 2 and then to 1, faces with id 2 go to 1, and faces with id 1 go to 0,
                    ' matching the slots after the shift.
                    For i As Integer = 0 To IDBuffer.Length - 1
                        If IDBuffer(i) = MaterialID Then IDBuffer(i) = MergeWithMaterial
                        ' The later materials move down one slot, and their faces with them.
                        If IDBuffer(i) > MaterialID Then IDBuffer(i) -= 1
                    Next
                Else
                    For i As Integer = 0 To IDBuffer.Length - 1
                        ' There is no id below 0, so the faces of material 0 stay at 0 and go to
                        ' the material that moves into its slot.
                        If IDBuffer(i) > MaterialID Then IDBuffer(i) -= 1
                    Next
                End If

                For i As Integer = 0 To NumberOfMaterials - 2
                    Me.Material(i) = Me.Material(i + 1)
                Next
                Dim materials() As Material = mat2
                ReDim Preserve materials(NumberOfMaterials - 2)
                SetMaterials(materials)
            End If

            ' The renumbered ids are written only after the material arrays have been shortened.
            SetAttributeBuffer(IDBuffer)

            ' Re-sorts faces by attribute using freshly computed adjacency. On failure, a bowtie
            ' Clean runs, its adjacency is stored and the sort is tried again; a second failure is
            ' not caught.
            Try
                Me.Original.OptimizeInPlace(MeshFlags.OptimizeAttributeSort, Me.GetAdjacency())
            Catch ex As Exception
                Dim t() As Integer = Me.GetAdjacency
                Me.Original = Me.Original.Clean(CleanType.Bowties, Me.Original, Me.GetAdjacency, t)
                Me.SetAdjacency(t)
                Me.Original.OptimizeInPlace(MeshFlags.OptimizeAttributeSort, Me.GetAdjacency())
            End Try


        End If

        GenerateSkinnedMesh(Me)
    End Sub

    ''' <summary>
    ''' Converts Original plus its skin data into the drawn mesh. It tries indexed blending first
    ''' and falls back to non-indexed blending, then stores the results in MeshData, bones1,
    ''' NumberAttributes, NumberInfluences, NumberPaletteEntries and _isIndexed. It returns early
    ''' without skin data or when no face has a bone influence.
    ''' </summary>
    Public Shared Sub GenerateSkinnedMesh(ByRef mesh As GeometryContainerLayer)
        If mesh.SkinInformation Is Nothing Then Exit Sub

        Dim flags As Direct3D.MeshFlags = _
            Direct3D.MeshFlags.OptimizeVertexCache

        Dim d3dCaps As Direct3D.Caps = _
            StrongInternals.CoreReference.Direct3DDevice.DeviceCaps

        If d3dCaps.VertexShaderVersion >= New Version(1, 1) Then
            flags = flags Or Direct3D.MeshFlags.Managed
        Else
            flags = flags Or Direct3D.MeshFlags.SystemMemory
        End If


        ' Takes the largest number of bones influencing any single face, capped at 12.
        Dim maxFaceInfl As Integer = mesh.SkinInformation.GetMaxFaceInfluences(mesh.Original.IndexBuffer, mesh.Original.NumberFaces)

        maxFaceInfl = Math.Min(maxFaceInfl, 12)
        If maxFaceInfl <= 0 Then Exit Sub

        ' When the device's blend matrix range covers the face maximum, the palette size is half
        ' the number of blend matrices, limited by bone count. For example, a maximum index of 255
        ' with 40 bones gives min(128, 40) = 40. Otherwise NumberPaletteEntries keeps its earlier
        ' value.
        If d3dCaps.MaxVertexBlendMatrixIndex + 1 >= maxFaceInfl Then
            mesh.NumberPaletteEntries = CInt(Math.Min((d3dCaps.MaxVertexBlendMatrixIndex + 1) / 2, mesh.SkinInformation.NumberBones))
        End If

        Dim _numAttributeGroups As Integer = 0
        Dim _boneCombos() As Direct3D.BoneCombination = Nothing
        ' Conversion works on a clone, so Original stays the unchanged source for later rebuilds.
        Dim _newSkinnedMesh As Direct3D.Mesh = mesh.Original.Clone(mesh.Original.Options.Value, mesh.Original.Declaration, StrongInternals.CoreReference.Direct3DDevice)

        Dim _neighbours() As Integer = _newSkinnedMesh.ConvertPointRepsToAdjacency(New Integer() {})
        ' The indexed path is tried only when the device reports a blend matrix index above 0 and
        ' some face uses more than one bone.
        If StrongInternals.CoreReference.Direct3DDevice.DeviceCaps.MaxVertexBlendMatrixIndex > 0 And maxFaceInfl > 1 Then
            Try
                mesh.SkinInformation.Declaration = _newSkinnedMesh.Declaration

                ' The output integer receives the maximum influences per vertex, which is why it
                ' later goes into NumberInfluences. The bone combination array receives one entry
                ' per subset.
                _newSkinnedMesh = _
                 mesh.SkinInformation.ConvertToIndexedBlendedMesh( _
                 _newSkinnedMesh, _
                 Direct3D.MeshFlags.OptimizeVertexCache Or Direct3D.MeshFlags.Managed, _
                 _neighbours, mesh.NumberPaletteEntries, _
                 _numAttributeGroups, _boneCombos)

                mesh._isIndexed = True
            Catch ex As Direct3D.Direct3DXException
                ' A Direct3DX failure in the indexed conversion falls back to non-indexed blending
                ' on the same clone.
                mesh.SkinInformation.Declaration = _newSkinnedMesh.Declaration
                _newSkinnedMesh = _
                 mesh.SkinInformation.ConvertToBlendedMesh( _
                 _newSkinnedMesh, _
                 Direct3D.MeshFlags.OptimizeVertexCache Or Direct3D.MeshFlags.Managed, _
                 _neighbours, _numAttributeGroups, _boneCombos)

                ' On the non-indexed path, the palette count becomes the number of bone
                ' combinations.
                mesh.NumberPaletteEntries = _boneCombos.Length
                mesh._isIndexed = False
            End Try
        Else
            mesh.SkinInformation.Declaration = _newSkinnedMesh.Declaration
            _newSkinnedMesh = _
             mesh.SkinInformation.ConvertToBlendedMesh( _
             _newSkinnedMesh, _
             Direct3D.MeshFlags.OptimizeVertexCache Or Direct3D.MeshFlags.Managed, _
             _neighbours, _numAttributeGroups, _boneCombos)

            mesh.NumberPaletteEntries = _boneCombos.Length
            mesh._isIndexed = False
        End If

        Dim md As New MeshData
        ' The converted mesh is cloned into new MeshData, and the intermediate mesh is disposed at
        ' the end of the block.
        md.Mesh = _newSkinnedMesh.Clone(_newSkinnedMesh.Options.Value, _newSkinnedMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)

        With mesh
            ' The previous drawn mesh is disposed before the new one replaces it.
            If .MeshData.Mesh IsNot Nothing Then
                .MeshData.Mesh.Dispose()
                .MeshData = Nothing
            End If
            .MeshData = md
            .NumberAttributes = _boneCombos.Length
            .SetBones(_boneCombos)
            ' Going through the property setter also recomputes Blend from the new influence
            ' count.
            .NumberInfluences = _numAttributeGroups
            _newSkinnedMesh.Dispose()
            _newSkinnedMesh = Nothing
        End With
    End Sub
    ''' <summary>
    ''' Performs the same steps as the shared overload, but on this instance. The two are separate
    ''' copies of the logic, so a change to one does not reach the other.
    ''' </summary>
    Public Sub GenerateSkinnedMesh()
        If SkinInformation Is Nothing Then Exit Sub

        Dim flags As Direct3D.MeshFlags = _
            Direct3D.MeshFlags.OptimizeVertexCache

        Dim d3dCaps As Direct3D.Caps = _
            StrongInternals.CoreReference.Direct3DDevice.DeviceCaps

        If d3dCaps.VertexShaderVersion >= New Version(1, 1) Then
            flags = flags Or Direct3D.MeshFlags.Managed
        Else
            flags = flags Or Direct3D.MeshFlags.SystemMemory
        End If


        Dim maxFaceInfl As Integer = SkinInformation.GetMaxFaceInfluences(Original.IndexBuffer, Original.NumberFaces)

        maxFaceInfl = Math.Min(maxFaceInfl, 12)
        If maxFaceInfl <= 0 Then Exit Sub

        If d3dCaps.MaxVertexBlendMatrixIndex + 1 >= maxFaceInfl Then
            NumberPaletteEntries = CInt(Math.Min((d3dCaps.MaxVertexBlendMatrixIndex + 1) / 2, SkinInformation.NumberBones))
        End If

        Dim _numAttributeGroups As Integer = 0
        Dim _boneCombos() As Direct3D.BoneCombination = Nothing
        Dim _newSkinnedMesh As Direct3D.Mesh = Original.Clone(Original.Options.Value, Original.Declaration, StrongInternals.CoreReference.Direct3DDevice)

        Dim _neighbours() As Integer = _newSkinnedMesh.ConvertPointRepsToAdjacency(New Integer() {})
        If StrongInternals.CoreReference.Direct3DDevice.DeviceCaps.MaxVertexBlendMatrixIndex > 0 And maxFaceInfl > 1 Then
            Try
                SkinInformation.Declaration = _newSkinnedMesh.Declaration

                _newSkinnedMesh = _
                 SkinInformation.ConvertToIndexedBlendedMesh( _
                 _newSkinnedMesh, _
                 Direct3D.MeshFlags.OptimizeVertexCache Or Direct3D.MeshFlags.Managed, _
                 _neighbours, NumberPaletteEntries, _
                 _numAttributeGroups, _boneCombos)

                _isIndexed = True
            Catch ex As Direct3D.Direct3DXException
                SkinInformation.Declaration = _newSkinnedMesh.Declaration
                _newSkinnedMesh = _
                 SkinInformation.ConvertToBlendedMesh( _
                 _newSkinnedMesh, _
                 Direct3D.MeshFlags.OptimizeVertexCache Or Direct3D.MeshFlags.Managed, _
                 _neighbours, _numAttributeGroups, _boneCombos)

                NumberPaletteEntries = _boneCombos.Length
                _isIndexed = False
            End Try
        Else
            SkinInformation.Declaration = _newSkinnedMesh.Declaration
            _newSkinnedMesh = _
             SkinInformation.ConvertToBlendedMesh( _
             _newSkinnedMesh, _
             Direct3D.MeshFlags.OptimizeVertexCache Or Direct3D.MeshFlags.Managed, _
             _neighbours, _numAttributeGroups, _boneCombos)

            NumberPaletteEntries = _boneCombos.Length
            _isIndexed = False
        End If

        Dim md As New MeshData
        md.Mesh = _newSkinnedMesh.Clone(_newSkinnedMesh.Options.Value, _newSkinnedMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)

        With MeshData
            If .Mesh IsNot Nothing Then
                .Mesh.Dispose()
                MeshData = Nothing
            End If
            MeshData = md
            NumberAttributes = _boneCombos.Length
            SetBones(_boneCombos)
            NumberInfluences = _numAttributeGroups
            _newSkinnedMesh.Dispose()
            _newSkinnedMesh = Nothing
        End With
    End Sub

    ''' <summary>
    ''' Replaces one bone's influence list with paired vertex indices and weights, then regenerates
    ''' the drawn mesh. It acts only for a plain Mesh that has skin data; the two arrays are
    ''' expected to have the same length.
    ''' </summary>
    Public Sub SetVerticesWeights(ByVal VertexWeights() As Single, ByVal WertexIndices() As Integer, ByVal BoneIndex As Integer)
        If MeshType = Nimbus.MeshType.Mesh AndAlso _
            SkinInformation IsNot Nothing Then

            SkinInformation.SetBoneInfluence( _
                BoneIndex, VertexWeights.Length, WertexIndices, VertexWeights _
            )

            GenerateSkinnedMesh(Me)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the ByRef overload, this reads the drawn mesh in MeshData, not Original. Reading as
    ''' Integer matches a 32-bit index buffer; GetIndices16 is the 16-bit counterpart, and Is32Bit
    ''' tells which one applies.
    ''' </summary>
    Public Function GetIndices() As Integer()
        Dim VertexIndices() As Integer

        If MeshType = Nimbus.MeshType.Mesh Then
            VertexIndices = DirectCast(MeshData.Mesh.IndexBuffer.Lock(0, GetType(Integer), _
                                       LockFlags.ReadOnly, New Integer() {}), Integer())
            MeshData.Mesh.UnlockIndexBuffer()
            Return VertexIndices
        ElseIf MeshType = Nimbus.MeshType.PatchMesh Then
            VertexIndices = DirectCast(MeshData.PatchMesh.IndexBuffer.Lock(0, GetType(Integer), _
                                       LockFlags.ReadOnly, New Integer() {}), Integer())
            MeshData.PatchMesh.UnlockIndexBuffer()
            Return VertexIndices
        Else
            VertexIndices = DirectCast(MeshData.ProgressiveMesh.IndexBuffer.Lock(0, GetType(Integer), _
                                       LockFlags.ReadOnly, New Integer() {}), Integer())
            MeshData.ProgressiveMesh.UnlockIndexBuffer()
            Return VertexIndices
        End If

    End Function
    Public Function GetIndices16() As Short()
        Dim VertexIndices() As Short

        If MeshType = Nimbus.MeshType.Mesh Then
            VertexIndices = DirectCast(MeshData.Mesh.IndexBuffer.Lock(0, GetType(Short), _
                                       LockFlags.ReadOnly, New Integer() {}), Short())
            MeshData.Mesh.UnlockIndexBuffer()
            Return VertexIndices
        ElseIf MeshType = Nimbus.MeshType.PatchMesh Then
            VertexIndices = DirectCast(MeshData.PatchMesh.IndexBuffer.Lock(0, GetType(Short), _
                                       LockFlags.ReadOnly, New Integer() {}), Short())
            MeshData.PatchMesh.UnlockIndexBuffer()
            Return VertexIndices
        Else
            VertexIndices = DirectCast(MeshData.ProgressiveMesh.IndexBuffer.Lock(0, GetType(Short), _
                                       LockFlags.ReadOnly, New Integer() {}), Short())
            MeshData.ProgressiveMesh.UnlockIndexBuffer()
            Return VertexIndices
        End If

    End Function


    ''' <summary>
    ''' Kept by reference and indexed by bone id, like Frames.
    ''' </summary>
    Public Sub SetOffsetMatrices(ByVal matrices() As Microsoft.DirectX.Matrix)
        offsetMatrices = matrices
    End Sub

#End Region

#Region "Rendering"

    ''' <summary>
    ''' Draws an indexed-blended skinned mesh through an effect compiled from resource text,
    ''' building the effect on the first call. Non-indexed meshes, devices below vertex shader 1.1
    ''' and failed compiles go to the fixed-function Render, with both opaque and transparent parts
    ''' and no material changes.
    ''' </summary>
    Public Sub RenderPrivateEffect()
        ' Clears the shared texture and material before drawing, because the effect path sets
        ' neither one.
        StrongInternals.CoreReference.Texture = Nothing
        StrongInternals.CoreReference.Material = Nothing

        If _isIndexed Then
            ' A failed compile leaves both FasterEffect and effectCreated unset, so the next call
            ' tries to build the effect again.
            If FasterEffect Is Nothing And Not effectCreated Then
                Dim effectStr As String = My.Resources.IndexedBlendedMesh
                Dim d3dCaps As Direct3D.Caps = _
                                   StrongInternals.CoreReference.Direct3DDevice.DeviceCaps

                Dim oldVS As Boolean


                If d3dCaps.VertexShaderVersion >= New Version(1, 1) Then
                    ' The palette array and the effect's array-size constant are both set to
                    ' numPalette so that the shader and transforms agree. For example, numPalette
                    ' 40 rewrites the line to "MAX_PALLETTES =40;".
                    ReDim transforms(numPalette - 1)
                    effectStr = effectStr.Replace( _
                       "static const int MAX_PALLETTES = 26;", _
                       "static const int MAX_PALLETTES =" & _
                       numPalette.ToString & ";")
                Else
                    oldVS = True
                End If

                If Not oldVS Then
                    ' An effect error sends this call to the fixed-function Render. An effect
                    ' warning is ignored and drawing continues with the effect.
                    Try
                        FasterEffect = _
                          Direct3D.Effect.FromString( _
                                StrongInternals.CoreReference.Direct3DDevice, effectStr, _
                                Nothing, Nothing, Direct3D.ShaderFlags.NotCloneable Or Direct3D.ShaderFlags.PartialPrecision, Nothing)
                        effectCreated = True
                    Catch ex As NimbusEffectException
                        Render(True, True, False)
                        Exit Sub
                    Catch ex As NimbusEffectWarningException
                    End Try

                    ' The technique follows the influence count and shader version: versions 1.1
                    ' up to 2.0 use the _1_1 techniques, and 2.0 or above uses _2_0. Counts
                    ' outside 1 to 4 leave Technique unset here.
                    Select Case numInfluences
                        Case 1
                            If d3dCaps.VertexShaderVersion >= New Version(1, 1) _
                               And d3dCaps.VertexShaderVersion < New Version(2, 0) Then
                                FasterEffect.Technique = FasterEffect.GetTechnique("OneBone_1_1")
                            ElseIf d3dCaps.VertexShaderVersion >= New Version(2, 0) Then
                                FasterEffect.Technique = FasterEffect.GetTechnique("OneBone_2_0")
                            End If
                        Case 2
                            If d3dCaps.VertexShaderVersion >= New Version(1, 1) _
                                And d3dCaps.VertexShaderVersion < New Version(2, 0) Then
                                FasterEffect.Technique = FasterEffect.GetTechnique("TwoBone_1_1")
                            ElseIf d3dCaps.VertexShaderVersion >= New Version(2, 0) Then
                                FasterEffect.Technique = FasterEffect.GetTechnique("TwoBone_2_0")
                            End If
                        Case 3
                            If d3dCaps.VertexShaderVersion >= New Version(1, 1) _
                                And d3dCaps.VertexShaderVersion < New Version(2, 0) Then
                                FasterEffect.Technique = FasterEffect.GetTechnique("ThreeBone_1_1")
                            ElseIf d3dCaps.VertexShaderVersion >= New Version(2, 0) Then
                                FasterEffect.Technique = FasterEffect.GetTechnique("ThreeBone_2_0")
                            End If
                        Case 4
                            If d3dCaps.VertexShaderVersion >= New Version(1, 1) _
                                And d3dCaps.VertexShaderVersion < New Version(2, 0) Then
                                FasterEffect.Technique = FasterEffect.GetTechnique("FourBone_1_1")
                            ElseIf d3dCaps.VertexShaderVersion >= New Version(2, 0) Then
                                FasterEffect.Technique = FasterEffect.GetTechnique("FourBone_2_0")
                            End If
                    End Select

                    WorldArrayHandle = FasterEffect.GetParameter(Nothing, "WorldMatrix")
                    ViewProjectionHandle = FasterEffect.GetParameter(Nothing, "ViewProjection")
                    ' ViewProjection is View times Projection, in that order, computed again on
                    ' each call so camera changes are picked up.
                    FasterEffect.SetValue(Me.ViewProjectionHandle, Microsoft.DirectX.Matrix.Multiply(StrongInternals.CoreReference.View, StrongInternals.CoreReference.Projection))

                    Dim _numPasses As Integer = FasterEffect.Begin(Direct3D.FX.DoNotSaveSamplerState)
                    ' For each pass and each subset, the palette is filled, uploaded, and the
                    ' subset drawn. Exceptions inside the loop are swallowed, and the Finally
                    ' block always ends the effect.
                    Try
                        For _pass As Integer = 0 To _numPasses - 1
                            FasterEffect.BeginPass(_pass)

                            Dim _boneId As Integer
                            For currentAttribGroup As Integer = 0 To numAttributes - 1
                                For _palEntry As Integer = 0 To numPalette - 1
                                    _boneId = bones1(currentAttribGroup).BoneId(_palEntry)
                                    If _boneId <> -1 Then
                                        ' Each palette slot gets its bone's offset matrix times
                                        ' that frame's combined matrix.
                                        transforms(_palEntry) = Microsoft.DirectX.Matrix.Multiply(offsetMatrices(_boneId), Frames(_boneId).combined)
                                    End If
                                Next

                                FasterEffect.SetValue(WorldArrayHandle, transforms)

                                MeshData.Mesh.DrawSubset(currentAttribGroup)
                            Next

                            FasterEffect.EndPass()
                        Next
                    Catch ex As Exception
                    Finally
                        FasterEffect.End()
                    End Try
                Else
                    Render(True, True, False)
                End If

                ' The first call returns here after drawing, so the reuse branch starts from the
                ' second call onward.
                Exit Sub

            Else


                Dim _numPasses As Integer
                ' Later calls reuse the compiled effect and handles. If the effect was never
                ' created, drawing falls back to fixed-function Render.
                If effectCreated Then
                    FasterEffect.SetValue(Me.ViewProjectionHandle, Microsoft.DirectX.Matrix.Multiply(StrongInternals.CoreReference.View, StrongInternals.CoreReference.Projection))
                    _numPasses = FasterEffect.Begin(Direct3D.FX.None)
                    Try
                        For _pass As Integer = 0 To _numPasses - 1
                            FasterEffect.BeginPass(_pass)

                            Dim _boneId As Integer
                            For currentAttribGroup As Integer = 0 To numAttributes - 1
                                For _palEntry As Integer = 0 To numPalette - 1
                                    _boneId = bones1(currentAttribGroup).BoneId(_palEntry)
                                    If _boneId <> -1 Then
                                        transforms(_palEntry) = Microsoft.DirectX.Matrix.Multiply(offsetMatrices(_boneId), Frames(_boneId).combined)
                                    End If
                                Next

                                FasterEffect.SetValue(WorldArrayHandle, transforms)
                                MeshData.Mesh.DrawSubset(currentAttribGroup)
                            Next

                            FasterEffect.EndPass()
                        Next
                    Catch ex As Exception
                    Finally
                        FasterEffect.End()
                    End Try
                Else
                    Render(True, True, False)
                End If

            End If
        Else
            Render(True, True, False)
        End If


    End Sub

    ''' <summary>
    ''' Render the geometry to the GraphicsDevice.
    ''' </summary>
    ''' <param name="Opaque">Boolean, set to true for render only the opaque parts of the geometry.</param>
    ''' <param name="Transparent">Boolean, set to true for render only the semi-transparent parts of the geometry.</param>
    ''' <param name="UseMaterials"></param>
    Friend Sub Render(ByVal Opaque As Boolean, ByVal Transparent As Boolean, Optional ByVal UseMaterials As Boolean = True)
        ' Nothing is drawn while the container is disabled.
        If Enabled1 Then
            ' The blend mode is set before any draw, and both branches put it back to Disable
            ' afterwards.
            StrongInternals.CoreReference.RenderManager.VertexBlend = Blend

            If _isIndexed Then
                ' With indexed blending on, per-vertex indices select world matrices from the
                ' palette slots filled below.
                StrongInternals.CoreReference.Direct3DDevice.RenderState.IndexedVertexBlendEnable = True

                Dim boneId As Integer
                For currentAttribGroup As Integer = 0 To numAttributes - 1

                    ' AttributeId maps this subset to its material in mat2.
                    Dim _attribId As Integer = bones1(currentAttribGroup).AttributeId
                    Dim mtrl As Nimbus.Material = mat2(_attribId)

                    If UseMaterials Then
                        ' Opaque False skips materials without transparency, and Transparent False
                        ' skips those with it, so passing both True draws everything. With
                        ' UseMaterials False, no subset is skipped and no material state is
                        ' touched.
                        If Not Opaque AndAlso Not mtrl.ContainsTransparency Then Continue For
                        If Not Transparent AndAlso mtrl.ContainsTransparency Then Continue For
                        If mtrl._UseMaterialRenderState Then mtrl.RenderState1.ApplyStage()
                        ' A TextRef above -1 borrows another material's texture. A texture that is
                        ' not created clears stage 0 instead.
                        If mtrl.TextRef > -1 Then
                            If Material(mtrl.TextRef).Texture1.Created = True Then
                                Material(mtrl.TextRef).Texture1.Render()
                            Else
                                StrongInternals.CoreReference.Texture(0) = Nothing
                            End If
                        ElseIf mtrl.Texture1.Created = True Then
                            mtrl.Texture1.Render()
                        Else
                            StrongInternals.CoreReference.Texture(0) = Nothing
                        End If
                        StrongInternals.CoreReference.Material = mtrl.BaseMaterial
                    End If

                    'Chunk
                    For palEntry As Integer = 0 To numPalette - 1
                        ' Slots whose BoneId is -1 keep whatever world matrix they held from an
                        ' earlier subset.
                        boneId = bones1(currentAttribGroup).BoneId(palEntry)
                        If boneId <> -1 Then
                            StrongInternals.CoreReference.Direct3DDevice.Transform.SetWorldMatrixByIndex( _
                              palEntry, Microsoft.DirectX.Matrix.Multiply( _
                              offsetMatrices(boneId), _
                              Frames(boneId).combined))
                        End If
                    Next

                    MeshData.Mesh.DrawSubset(currentAttribGroup)
                    '/Chunk

                    mtrl = Nothing
                Next
                ' Indexed blending is switched off again so that later draws by other code are not
                ' affected.
                StrongInternals.CoreReference.Direct3DDevice.RenderState.IndexedVertexBlendEnable = False
                StrongInternals.CoreReference.RenderManager.VertexBlend = Direct3D.VertexBlend.Disable
            Else
                Dim _attribId As Integer
                For currentAttribGroup As Integer = 0 To numAttributes - 1

                    _attribId = bones1(currentAttribGroup).AttributeId
                    Dim mtrl As Nimbus.Material = mat2(_attribId)

                    If UseMaterials Then
                        If Not Opaque AndAlso Not mtrl.ContainsTransparency Then Continue For
                        If Not Transparent AndAlso mtrl.ContainsTransparency Then Continue For
                        If mtrl._UseMaterialRenderState Then mtrl.RenderState1.ApplyStage()
                        If mtrl.TextRef > -1 Then
                            If Material(mtrl.TextRef).Texture1.Created = True Then
                                Material(mtrl.TextRef).Texture1.Render()
                            Else
                                StrongInternals.CoreReference.Texture(0) = Nothing
                            End If
                        ElseIf mtrl.Texture1.Created = True Then
                            mtrl.Texture1.Render()
                        Else
                            StrongInternals.CoreReference.Texture(0) = Nothing
                        End If
                        StrongInternals.CoreReference.Material = mtrl.BaseMaterial
                    End If

                    ' Non-indexed path: blend stage n receives the matrix of bone BoneId(n). The
                    ' loop covers the whole BoneId array, not numPalette.
                    For stageId As Integer = 0 To bones1(currentAttribGroup).BoneId.Length - 1
                        _attribId = bones1(currentAttribGroup).BoneId(stageId)
                        If _attribId > -1 Then
                            StrongInternals.CoreReference.DeviceVar.Transform.SetWorldMatrixByIndex( _
                               stageId, Microsoft.DirectX.Matrix.Multiply( _
                               offsetMatrices(_attribId), Frames(_attribId).combined))
                        End If
                    Next

                    MeshData.Mesh.DrawSubset(currentAttribGroup)
                    mtrl = Nothing
                Next
                StrongInternals.CoreReference.RenderManager.VertexBlend = Direct3D.VertexBlend.Disable
            End If
        End If
    End Sub
    ''' <summary>
    ''' Draws the current drawn mesh with a single world matrix and no skinning. Subset i uses
    ''' material i, so mat2 needs an entry for every attribute id in the mesh.
    ''' </summary>
    Public Sub Render(ByVal World As Matrix, Optional ByVal UseMaterials As Boolean = True)
        StrongInternals.CoreReference.DeviceVar.Transform.World = World
        With MeshData
            For i As Integer = 0 To .Mesh.NumberAttributes - 1
                If UseMaterials Then
                    If Material(i).UseMaterialRenderState = True Then Material(i).RenderState.ApplyStage()

                    ' Same texture choice as the skinned path, except that a missing texture
                    ' releases stage 0 through ResourceManager1.
                    If (Material(i).TextureReference) > -1 Then
                        If Material(Material(i).TextureReference).Texture.Created = True Then
                            Material(Material(i).TextureReference).Texture.Render()
                        Else
                            StrongInternals.CoreReference.ResourceManager1.UnuseStageTexture(0)
                        End If
                    ElseIf Material(i).Texture.Created = True Then
                        Material(i).Texture.Render()
                    Else
                        StrongInternals.CoreReference.ResourceManager1.UnuseStageTexture(0)
                    End If

                    StrongInternals.CoreReference.Direct3DDevice.Material = Material(i).BaseMaterial
                End If

                .Mesh.DrawSubset(i)
            Next
        End With
    End Sub

    Public Sub New()
    End Sub
#End Region

    ''' <summary>
    ''' Builds a copy that mixes shared and cloned state. Bones, frames, offset matrices, mat3 and
    ''' Ranges are shared by reference. The drawn mesh, Original and skin information are cloned.
    ''' Materials are rebuilt as new objects.
    ''' </summary>
    Public Function Clone() As GeometryContainerLayer
        Dim x As New GeometryContainerLayer
        x.AnimFrameName = AnimFrameName
        x.AnimFrameLink = AnimFrameLink
        x.Blend = Blend
        ' These arrays are shared, so changing an element through either container affects both,
        ' while calling a setter replaces the reference on one side only.
        x.bones1 = bones1
        x.Enabled1 = Enabled1
        x.Frames = Frames
        x.mat3 = mat3
        Dim nmat As New List(Of Material)
        For i As Integer = 0 To mat2.Length - 1
            Dim temp As Material = New Material
            ' The effect is cloned only when it exists, is not disposed and has been created;
            ' otherwise the new material gets an empty Effect.
            If mat2(i).Effect IsNot Nothing Then
                If Not mat2(i).Effect.Disposed Then
                    If mat2(i).Effect.Created Then
                        temp.Effect = mat2(i).Effect.Clone()
                    Else
                        temp.Effect = New Effect
                    End If
                Else
                    temp.Effect = New Effect
                End If
            Else
                temp.Effect = New Effect
            End If

            ' A created texture is copied into the new material's texture. Otherwise the source
            ' material's own slot receives a new empty Texture.
            If mat2(i).Texture IsNot Nothing Then
                If Not mat2(i).Texture.Disposed Then
                    If mat2(i).Texture.Created Then
                        mat2(i).Texture.CopyTo(temp.Texture)
                    Else
                        mat2(i).Texture = New Texture
                    End If
                Else
                    mat2(i).Texture = New Texture
                End If
            Else
                mat2(i).Texture = New Texture
            End If

            temp.MaterialName = mat2(i).MaterialName

            temp.BaseMaterial = mat2(i).BaseMaterial
            nmat.Add(temp)
        Next
        x.mat2 = nmat.ToArray

        Dim nmd As New MeshData
        nmd.Mesh = MeshData.Mesh.Clone(MeshData.Mesh.Options.Value, MeshData.Mesh.Declaration, MeshData.Mesh.Device)
        x.MeshData = nmd
        x.Name = Name
        x.NumberAttributes = NumberAttributes
        ' Setting NumberInfluences through the property recomputes Blend from the count, replacing
        ' the Blend value copied earlier.
        x.NumberInfluences = NumberInfluences
        x.NumberPaletteEntries = NumberPaletteEntries
        x.offsetMatrices = offsetMatrices
        x.Original = Original.Clone(Original.Options.Value, Original.Declaration, Original.Device)
        ' The copy's OriginalSkin is a clone of this container's OriginalSkin when one exists, and
        ' otherwise a clone of the current SkinInformation.
        If OriginalSkin Is Nothing And SkinInformation IsNot Nothing Then
            x.OriginalSkin = SkinInformation.Clone
        ElseIf OriginalSkin IsNot Nothing Then
            x.OriginalSkin = OriginalSkin.Clone
        End If
        If SkinInformation IsNot Nothing Then x.SkinInformation = SkinInformation.Clone
        x.Ranges = Ranges
        Return x
    End Function


End Class
