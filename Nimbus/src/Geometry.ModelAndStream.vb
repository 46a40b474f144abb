' Builds the Direct3D mesh behind a Geometry object from one of four sources: a TransitionMesh
' model, a mesh stream with its extended materials, or vertex arrays with 32-bit or 16-bit
' indices. Every Create overload first disposes any previous objMesh and then fills the vertex,
' index and attribute data. The first two overloads also set up Mat1 materials and textures. Each
' overload then locks the vertex buffer to compute the bounding sphere and box, calls
' GenerateTangents and UpdateRenderingMesh, and sets Created1 last. Progress goes out through
' Loading events with rising step numbers, and most texture load failures are reported through
' TextureNotFound instead of stopping the load.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Runtime.InteropServices
Partial Public Class Geometry
    Implements IWorldObject

    ''' <summary>
    ''' Builds the mesh from an in-memory TransitionMesh. Order matters here: vertex data is
    ''' converted before it is copied into the buffer, and bounds are computed from the filled
    ''' buffer. Tangents and validation use the finished mesh, and the attribute sort comes last
    ''' because it reorders faces. Materials are taken from the model, or a single gray default is
    ''' made when it has none.
    ''' </summary>
    Public Sub Create(ByVal HistoryModel As TransitionMesh, Optional ByVal FromRightHanded As Boolean = False)
        ' Releases any mesh from an earlier Create before a new one replaces it, so reloading the
        ' same Geometry does not leak the old buffers.
        If Not objMesh Is Nothing Then
            If Not objMesh.Disposed Then objMesh.Dispose()
            objMesh = Nothing
        End If
        ' The index count (faces times 3) decides the index width. For example, 11000 faces give
        ' 33000 indices, which is above 32767, so a 32-bit index buffer is used. 10000 faces give
        ' 30000 indices, so 16-bit indices are used.
        If (HistoryModel.NumberOfFaces * 3 > Short.MaxValue) Then
            objMesh = New Mesh(HistoryModel.NumberOfFaces, HistoryModel.Numberofvertices, MeshFlags.Use32Bit Or MeshFlags.SystemMemory, HistoryModel.Format, StrongInternals.CoreReference.Direct3DDevice)
        Else
            objMesh = New Mesh(HistoryModel.NumberOfFaces, HistoryModel.Numberofvertices, MeshFlags.SystemMemory, HistoryModel.Format, StrongInternals.CoreReference.Direct3DDevice)
        End If
        RaiseEvent Loading(3)

        ' Converts from right-handed coordinates by mapping (x, y, z) to (x, z, -y) and negating
        ' both texture coordinates. For example, position (1, 2, 3) becomes (1, 3, -2). This runs
        ' on HistoryModel's own vertex array before SetVertexBufferData, so the converted values
        ' are the ones that reach the mesh.
        If FromRightHanded Then
            For i As Integer = 0 To HistoryModel.MeshVertices_PNT.Length - 1
                Dim ytemp As Single = HistoryModel.MeshVertices_PNT(i).Y
                HistoryModel.MeshVertices_PNT(i).Y = HistoryModel.MeshVertices_PNT(i).Z
                HistoryModel.MeshVertices_PNT(i).Z = -ytemp
                HistoryModel.MeshVertices_PNT(i).Tu = -HistoryModel.MeshVertices_PNT(i).Tu
                HistoryModel.MeshVertices_PNT(i).Tv = -HistoryModel.MeshVertices_PNT(i).Tv
            Next
        End If
        RaiseEvent Loading(4)
        ' The index data must match the width chosen when the mesh was created. A 32-bit mesh
        ' takes the Integer array directly. A 16-bit mesh needs a narrowed copy.
        If objMesh.Options.Use32Bit Then
            objMesh.SetIndexBufferData(HistoryModel.Indices, LockFlags.None)
        Else
            Dim indices16() As Int16 = New Int16(HistoryModel.Indices.Length - 1) {}
            For i As Integer = 0 To HistoryModel.Indices.Length - 1
                ' CShort throws an OverflowException for any index above 32767.
                indices16(i) = CShort(HistoryModel.Indices(i))
            Next
            objMesh.SetIndexBufferData(indices16, LockFlags.None)
        End If

        RaiseEvent Loading(5)
        objMesh.SetVertexBufferData(HistoryModel.MeshVertices_PNT, LockFlags.None)

        ' Attributes2 holds per-face attribute ids and is written through the locked attribute
        ' buffer. Only when it is Nothing does the code fall back to Attributes, which is applied
        ' as an attribute table. A non-zero Length is treated as True.
        If HistoryModel.Attributes2 IsNot Nothing Then
            Dim Temp() As Integer = objMesh.LockAttributeBufferArray(LockFlags.Discard)
            Temp = HistoryModel.Attributes2
            objMesh.UnlockAttributeBuffer(Temp)
        Else
            If HistoryModel.Attributes IsNot Nothing Then
                If HistoryModel.Attributes.Length Then
                    objMesh.SetAttributeTable(HistoryModel.Attributes)
                End If
            End If
        End If

        If HistoryModel.Materials Is Nothing Then
            ' With no materials in the model, a single opaque light-gray material with gray
            ' ambient colour is made. It has its own render state and alpha blending turned off.
            ReDim Mat1(0)
            Mat1(0) = New Material
            Dim tempBaseMaterial1 As New BaseMaterial(System.Drawing.Color.LightGray)
            tempBaseMaterial1.AmbientColor = System.Drawing.Color.Gray
            Mat1(0).BaseMaterial = tempBaseMaterial1
            Mat1(0).UseMaterialRenderState = True
            Mat1(0).RenderState1.AlphaBlendEnable = False
            RaiseEvent Loading(7)
        Else
            Mat1 = HistoryModel.Materials
            ' Empty slots are filled first, so the second loop below can dereference every Mat1
            ' entry without null checks.
            For i As Integer = 0 To Mat1.Length - 1
                If Mat1(i) Is Nothing Then Mat1(i) = New Material("Default# " & CStr(i))
            Next
            For i As Integer = 0 To Mat1.Length - 1
                ' Every material ends up with a Texture object and a non-Nothing FilePathCopy.
                ' Only a non-empty path leads to a texture load.
                If Mat1(i).Texture1 Is Nothing Then Mat1(i).Texture1 = New Texture
                If Mat1(i).Texture1.FilePathCopy Is Nothing Then Mat1(i).Texture1.FilePathCopy = ""
                If Mat1(i).Texture1.FilePathCopy <> "" Then
                    Dim tempFilePathCopy As String = Mat1(i).Texture1.FilePathCopy
                    Mat1(i).Texture1.FilePathCopy = ""
                    ' Rebuilds the texture path keeping only letters, digits, punctuation,
                    ' whitespace and symbols. Control characters are dropped, so "tex.bmp"
                    ' followed by Chr(0) becomes "tex.bmp".
                    For character As Integer = 0 To tempFilePathCopy.Length - 1
                        If Char.IsLetterOrDigit(tempFilePathCopy(character)) _
                        OrElse Char.IsPunctuation(tempFilePathCopy(character)) _
                        OrElse Char.IsWhiteSpace(tempFilePathCopy(character)) _
                        OrElse Char.IsSymbol(tempFilePathCopy(character)) Then
                            Mat1(i).Texture1.FilePathCopy &= tempFilePathCopy(character)
                        End If
                    Next
                    ' The cleaned name is always placed under the folder of this Geometry's
                    ' FilePath. For example, FilePath "C:\m\a.x" and name "t.bmp" give
                    ' "C:\m\t.bmp".
                    Mat1(i).Texture1.FilePathCopy = IO.Path.GetDirectoryName(FilePath) & "\" & Mat1(i).Texture1.FilePathCopy
                    Try
                        Mat1(i).Texture1.Create()
                    Catch ex As TextureException
                        ' A missing or unreadable texture only raises TextureNotFound. The
                        ' material keeps its Texture object and loading goes on with the next
                        ' material.
                        RaiseEvent TextureNotFound(Me, 0)
                    End Try
                End If
                ' An empty diffuse colour becomes gray. A fully opaque diffuse alpha (255) turns
                ' alpha blending off. A specular sharpness of 0 clears the specular colour.
                If Mat1(i).BaseMaterial1.DiffuseColor = System.Drawing.Color.Empty Then
                    Mat1(i).BaseMaterial1.DiffuseColor = System.Drawing.Color.Gray
                End If
                If Mat1(i).BaseMaterial1.DiffuseColor.A = 255 Then Mat1(i).RenderState1.AlphaBlendEnable = False
                If Mat1(i).BaseMaterial1.SpecularSharpness = 0 Then Mat1(i).BaseMaterial1.SpecularColor = System.Drawing.Color.Empty
            Next
        End If
        RaiseEvent Loading(8)
        ' Offset 0 and size 0 lock the whole vertex buffer. The same stream feeds both the sphere
        ' and the box computation, so the buffer has to stay locked until both are done.
        Dim gs As GraphicsStream = objMesh.VertexBuffer.Lock(0, 0, LockFlags.None)
        BoundingBox1 = New BoundingBox
        Dim BoundingVolume As New BoundingSphere
        ' ComputeBoundingSphere returns the radius and writes the center back through CenterVar.
        ' centerback then keeps a second copy of that center, just as _MaxBack and _MinBack keep
        ' copies of the box corners.
        BoundingVolume.RadiusVar = Direct3D.Geometry.ComputeBoundingSphere(gs, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, BoundingVolume.CenterVar)
        BoundingVolume.centerback = BoundingVolume.CenterVar
        Me.BoundingSphere = BoundingVolume
        Dim max As Microsoft.DirectX.Vector3
        Dim min As Microsoft.DirectX.Vector3
        Direct3D.Geometry.ComputeBoundingBox(gs, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, min, max)
        BoundingBox1._Max = max
        BoundingBox1._Min = min
        BoundingBox1._MaxBack = BoundingBox1._Max
        BoundingBox1._MinBack = BoundingBox1._Min
        BoundingBox1.ParentMatrix = World
        objMesh.VertexBuffer.Unlock()
        RaiseEvent Loading(9)
        gs.Dispose()
        gs = Nothing
        ' The adjacency array built here is shared by Validate and by OptimizeInPlace below.
        Dim Adj() As Integer = objMesh.ConvertPointRepsToAdjacency(New Integer() {})
        Dim strerror As String = ""
        ' GenerateTangents and Validate share one handler. Validation messages are only logged
        ' when a debugger is attached. Any exception from either call is rethrown as a
        ' GeometryException carrying strerror, which is still empty if the failure came from
        ' GenerateTangents.
        Try
            Me.GenerateTangents()
            objMesh.Validate(Adj, strerror)
            If strerror <> "" Then
                If Diagnostics.Debugger.IsAttached Then Diagnostics.Debugger.Log(10, "Geometry Validation", strerror)
            End If
        Catch ex As Exception
            Throw New GeometryException(strerror)
        End Try
        ' Sorting by attribute groups faces of the same material together, using the adjacency
        ' from above. UpdateRenderingMesh runs after this, so it sees the reordered faces.
        objMesh.OptimizeInPlace(MeshFlags.OptimizeAttributeSort, Adj)
        Adj = Nothing
        UpdateRenderingMesh()
        RaiseEvent Loading(10)

        ' Created1 is only reached when every step above succeeded.
        Created1 = True
    End Sub

    ''' <summary>
    ''' Loads a mesh from a stream and closes that stream once the mesh is read. Materials are built
    ''' from the stream's ExtendedMaterial data only when Mat1 is still Nothing, so materials
    ''' already set on this object survive a reload. The mesh is then cloned into
    ''' RestructuredVertexFormat before bounds and tangents are computed. Unlike the model overload,
    ''' this one runs no validation or attribute sort.
    ''' </summary>
    Public Sub Create(ByVal _stream As IO.Stream)
        Dim mas() As ExtendedMaterial = Nothing
        If Not objMesh Is Nothing Then
            If Not objMesh.Disposed Then objMesh.Dispose()
            objMesh = Nothing
        End If
        ' FromStream fills mas with one ExtendedMaterial per attribute group of the loaded mesh.
        objMesh = Direct3D.Mesh.FromStream(_stream, MeshFlags.SystemMemory, StrongInternals.CoreReference.Direct3DDevice, mas)

        RaiseEvent Loading(2)
        _stream.Close()
        RaiseEvent Loading(3)
        If Mat1 Is Nothing Then
            ReDim Mat1(mas.Length - 1)

            For atr As Integer = 0 To mas.Length - 1
                Mat1(atr) = New Material
                Mat1(atr).BaseMaterial1.DiffuseColor = System.Drawing.Color.FromArgb(mas(atr).Material3D.DiffuseColor.ToArgb())
                ' The ambient colour is copied from the stream material's diffuse colour, not from
                ' its ambient colour.
                Mat1(atr).BaseMaterial1.AmbientColor = System.Drawing.Color.FromArgb(mas(atr).Material3D.DiffuseColor.ToArgb())
                Mat1(atr).BaseMaterial1.EmissiveColor = System.Drawing.Color.FromArgb(mas(atr).Material3D.EmissiveColor.ToArgb())
                Mat1(atr).BaseMaterial1.SpecularColor = System.Drawing.Color.FromArgb(mas(atr).Material3D.SpecularColor.ToArgb())
                Mat1(atr).BaseMaterial1.SpecularSharpness = mas(atr).Material3D.SpecularSharpness
                If Mat1(atr).BaseMaterial1.DiffuseColor.A = 255 Then Mat1(atr).RenderState1.AlphaBlendEnable = False
                Mat1(atr).Texture1 = New Texture
                ' Path1 starts as the full FilePath. The branches below may replace it with
                ' FilePath's folder or with an empty string.
                Dim Path1 As String = FilePath
                ' The texture path is resolved in this order. First, the name from the stream is
                ' used if it exists as given. Otherwise, if FileName1 is set, FileName1 itself is
                ' tried when it exists, else FileName1 joined directly to the name. If FileName1
                ' is empty, FilePath's folder joined to the name is used. Any other exception
                ' falls back to the bare name.
                If mas(atr).TextureFilename <> "" Then
                    Try
                        If IO.File.Exists(mas(atr).TextureFilename) Then
                            Mat1(atr).Texture1 = New Texture
                            Try
                                Mat1(atr).TexturePath = mas(atr).TextureFilename
                            Catch ex As TextureException
                                Mat1(atr).TexturePath = mas(atr).TextureFilename
                                If Diagnostics.Debugger.IsAttached Then
                                    Diagnostics.Debugger.Log(5, "Warning", "Texture File: " & mas(atr).TextureFilename & " does not exist")
                                End If
                                RaiseEvent TextureNotFound(Me, 0)
                            End Try
                        ElseIf FileName1 <> "" Then
                            If IO.File.Exists(FileName1) Then
                                Mat1(atr).Texture1 = New Texture
                                Try
                                    Mat1(atr).TexturePath = FileName1
                                Catch ex As TextureException
                                    Mat1(atr).TexturePath = mas(atr).TextureFilename
                                    If Diagnostics.Debugger.IsAttached Then
                                        Diagnostics.Debugger.Log(5, "Warning", "Texture File: " & FileName1 & " does not exist.")
                                    End If
                                    RaiseEvent TextureNotFound(Me, 0)
                                End Try
                            Else
                                ' The two strings are joined with no separator. For example,
                                ' "C:\tex\" and "wood.bmp" give "C:\tex\wood.bmp".
                                Dim Path As String = FileName1 & mas(atr).TextureFilename
                                If IO.File.Exists(Path) Then
                                    Mat1(atr).Texture1 = New Texture
                                    Try
                                        Mat1(atr).TexturePath = Path
                                    Catch ex As TextureException
                                        Mat1(atr).TexturePath = mas(atr).TextureFilename
                                        If Diagnostics.Debugger.IsAttached Then
                                            Diagnostics.Debugger.Log(5, "Warning", "Texture File: " & Path & " does not exist.")
                                        End If
                                        RaiseEvent TextureNotFound(Me, 0)
                                    End Try
                                Else
                                    ' When none of these paths exists, only a debug log is
                                    ' written. TexturePath stays unset, so no texture is created
                                    ' for this material.
                                    If Diagnostics.Debugger.IsAttached Then
                                        Diagnostics.Debugger.Log(5, "Warning", "Texture File: " & Path & " does not exist")
                                    End If
                                End If
                            End If
                        Else
                            Path1 = IO.Path.GetDirectoryName(FilePath) & "\"
                            Dim path As String = Path1 & mas(atr).TextureFilename
                            Mat1(atr).Texture1 = New Texture
                            Try
                                Mat1(atr).TexturePath = path
                            Catch ex As TextureException
                                Mat1(atr).TexturePath = mas(atr).TextureFilename
                                If Diagnostics.Debugger.IsAttached Then
                                    Diagnostics.Debugger.Log(5, "Warning", "Texture File: " & path & " does not exist")
                                End If
                                RaiseEvent TextureNotFound(Me, 0)
                            End Try
                        End If
                    Catch ex As Exception
                        Dim path As String = mas(atr).TextureFilename
                        Mat1(atr).Texture1 = New Texture
                        Try
                            Mat1(atr).TexturePath = path
                        Catch ex2 As TextureException
                            Mat1(atr).TexturePath = mas(atr).TextureFilename
                            If Diagnostics.Debugger.IsAttached Then
                                Diagnostics.Debugger.Log(5, "Warning", "Texture File: " & path & " does not exist")
                            End If
                            RaiseEvent TextureNotFound(Me, 0)
                        End Try
                    End Try
                ElseIf Not FileName1 = "" Then
                    ' If FilePath has no extension, Path1 keeps the whole FilePath as its prefix.
                    ' If it has one, the prefix becomes FilePath's folder when FileName1 does not
                    ' exist as given, and empty when it does. For example, FilePath "C:\m\a.x"
                    ' with a missing "t.bmp" gives "C:\m\t.bmp".
                    If IO.Path.HasExtension(FilePath) Then
                        If Not IO.File.Exists(FileName1) Then
                            Path1 = IO.Path.GetDirectoryName(FilePath) & "\"
                        Else
                            Path1 = ""
                        End If
                    End If
                    Mat1(atr).Texture1 = New Texture
                    Try
                        Mat1(atr).TexturePath = Path1 & FileName1
                    Catch ex As TextureException
                        Mat1(atr).TexturePath = mas(atr).TextureFilename
                        If Diagnostics.Debugger.IsAttached Then
                            Diagnostics.Debugger.Log(5, "Warning", "Texture File: " & Path1 & FileName1 & " does not exist")
                        End If
                        RaiseEvent TextureNotFound(Me, 0)
                    End Try
                End If
                ' Setting TexturePath alone does not load anything. The texture is only created
                ' here, and only for materials whose path ended up non-empty.
                If Mat1(atr).TexturePath <> "" Then
                    Try
                        Mat1(atr).Texture1.Create()
                    Catch ex As TextureException
                        Mat1(atr).TexturePath = mas(atr).TextureFilename
                        If Diagnostics.Debugger.IsAttached Then
                            Diagnostics.Debugger.Log(5, "Warning", "Texture Loading exeption: " & ex.Message)
                        End If
                        RaiseEvent TextureNotFound(Me, 0)
                    End Try
                End If
            Next
        End If
        RaiseEvent Loading(4)
        ' Clones the mesh into RestructuredVertexFormat, keeping 32-bit indices when the loaded
        ' mesh had them. The second clone copies mesh2 with its own declaration into a fresh mesh,
        ' so mesh2 can be disposed. The 32-bit branch passes all of mesh2's options, while the
        ' 16-bit branch passes only SystemMemory.
        If objMesh.Options.Use32Bit Then
            Dim mesh2 As Mesh = objMesh.Clone(MeshFlags.Use32Bit Or MeshFlags.SystemMemory, RestructuredVertexFormat, StrongInternals.CoreReference.Direct3DDevice)
            RaiseEvent Loading(5)
            objMesh.Dispose()
            objMesh = Nothing
            objMesh = mesh2.Clone(mesh2.Options.Value, mesh2.Declaration, StrongInternals.CoreReference.Direct3DDevice)
            mesh2.Dispose()
            mesh2 = Nothing
        Else
            Dim mesh2 As Mesh = objMesh.Clone(MeshFlags.SystemMemory, RestructuredVertexFormat, StrongInternals.CoreReference.Direct3DDevice)
            RaiseEvent Loading(5)
            objMesh.Dispose()
            objMesh = Nothing
            objMesh = mesh2.Clone(MeshFlags.SystemMemory, mesh2.Declaration, StrongInternals.CoreReference.Direct3DDevice)
            mesh2.Dispose()
            mesh2 = Nothing
        End If
        RaiseEvent Loading(6)

        ' The buffer is locked read-only because it is only read here for the bounds. It is
        ' unlocked before GenerateTangents runs on the mesh.
        Dim gs As GraphicsStream = objMesh.VertexBuffer.Lock(0, 0, LockFlags.ReadOnly)
        RaiseEvent Loading(7)

        BoundingSphere1 = New BoundingSphere
        With BoundingSphere1
            ' Inside With, .CenterVar is passed by reference, so the computed center is written
            ' directly into BoundingSphere1.
            .RadiusVar = Direct3D.Geometry.ComputeBoundingSphere(gs, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, .CenterVar)
            RaiseEvent Loading(8)
            .centerback = .CenterVar
            BoundingBox1 = New BoundingBox
            Dim min As Microsoft.DirectX.Vector3
            Dim max As Microsoft.DirectX.Vector3
            Direct3D.Geometry.ComputeBoundingBox(gs, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, min, max)
            BoundingBox1._Min = min
            BoundingBox1._Max = max
            RaiseEvent Loading(9)
            BoundingBox1._MaxBack = BoundingBox1._Max
            BoundingBox1._MinBack = BoundingBox1._Min
            BoundingBox1.ParentMatrix = World
        End With
        objMesh.VertexBuffer.Unlock()
        gs.Dispose()
        gs = Nothing
        GenerateTangents()
        UpdateRenderingMesh()
        RaiseEvent Loading(10)
        Created1 = True
    End Sub

    ''' <summary>
    ''' Builds a mesh with 32-bit indices from position, normal and texture vertices. Validation
    ''' failure is handled by removing bow ties. The Finally block runs GenerateTangents and
    ''' UpdateRenderingMesh whether validation, cleaning or neither succeeds. Created1 is cleared
    ''' first, so it stays False if a GeometryException escapes.
    ''' </summary>
    Public Sub Create(ByVal Vertices() As FVFPositionNormalTextured, ByVal Indices() As Integer, ByVal Attributes() As Integer)
        Created1 = False
        If Not objMesh Is Nothing Then
            If Not objMesh.Disposed Then objMesh.Dispose()
            objMesh = Nothing
        End If
        ' The face count is the index count divided with integer division. For example, 36 indices
        ' give 12 faces.
        objMesh = New Mesh(Indices.Length \ 3, Vertices.Length, MeshFlags.SystemMemory Or MeshFlags.Use32Bit, VertexFormats.Normal Or VertexFormats.Texture1 Or VertexFormats.Position, StrongInternals.CoreReference.Direct3DDevice)
        objMesh.SetVertexBufferData(Vertices, LockFlags.None)
        objMesh.SetIndexBufferData(Indices, LockFlags.None)
        Dim TempAttributes() As Integer = objMesh.LockAttributeBufferArray(LockFlags.Discard)
        ' Per-face attributes are used only when their count equals the face count. Otherwise the
        ' locked buffer's own contents are written back unchanged.
        If Attributes.Length = TempAttributes.Length Then TempAttributes = Attributes
        objMesh.UnlockAttributeBuffer(TempAttributes)
        Dim gs As GraphicsStream = objMesh.LockVertexBuffer(LockFlags.ReadOnly)
        RaiseEvent Loading(6)

        Dim BoundingVolume As New BoundingSphere
        BoundingVolume.RadiusVar = Direct3D.Geometry.ComputeBoundingSphere(gs, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, BoundingVolume.CenterVar)
        RaiseEvent Loading(7)
        Me.BoundingSphere = BoundingVolume
        BoundingSphere1.centerback = BoundingSphere1.CenterVar
        Dim max As Microsoft.DirectX.Vector3
        Dim min As Microsoft.DirectX.Vector3
        Direct3D.Geometry.ComputeBoundingBox(gs, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, min, max)
        objMesh.UnlockVertexBuffer()
        gs.Dispose()
        gs = Nothing
        RaiseEvent Loading(8)
        BoundingBox1 = New BoundingBox
        BoundingBox1.Min = min : BoundingBox1.Max = max
        BoundingBox1._MaxBack = max : BoundingBox1._MinBack = min
        BoundingBox1.ParentMatrix = World
        ' The adjacency is passed to Validate and, on failure, is both input and output of
        ' Mesh.Clean.
        Dim Adjacency() As Integer = objMesh.ConvertPointRepsToAdjacency(New Integer() {})
        Try
            objMesh.Validate(Adjacency)
        Catch ex As InvalidMeshException
            Try
                ' Clean may return a different mesh object. The old mesh is disposed only when it
                ' was actually replaced, so the mesh still in use is never disposed.
                Dim cleanedMesh As Mesh = Mesh.Clean(CleanType.BowTies, objMesh, Adjacency, Adjacency)
                If cleanedMesh IsNot objMesh Then objMesh.Dispose()
                objMesh = cleanedMesh
            Catch ex2 As Exception
                Throw New GeometryException("Invalid Mesh")
            End Try
        Finally
            GenerateTangents()
            UpdateRenderingMesh()
        End Try
        Created1 = True
    End Sub
    ''' <summary>
    ''' Builds a 16-bit indexed mesh from the same vertex format. Attributes are applied with the
    ''' same face-count rule as the 32-bit overload. This overload runs no validation and no
    ''' cleaning before tangents are generated.
    ''' </summary>
    Public Sub Create(ByVal Vertices() As FVFPositionNormalTextured, ByVal Indices() As Int16, ByVal Attributes() As Integer)
        Created1 = False
        If Not objMesh Is Nothing Then
            If Not objMesh.Disposed Then objMesh.Dispose()
            objMesh = Nothing
        End If
        objMesh = New Mesh(Indices.Length \ 3, Vertices.Length, MeshFlags.SystemMemory, VertexFormats.Position Or VertexFormats.Texture1 Or VertexFormats.Normal, StrongInternals.CoreReference.Direct3DDevice)
        objMesh.SetVertexBufferData(Vertices, LockFlags.None)
        objMesh.SetIndexBufferData(Indices, LockFlags.None)

        ' The array sized here is replaced at once by the locked buffer's array. The length check
        ' below therefore compares Attributes with the mesh's face count.
        Dim TempAttributes(objMesh.NumberFaces) As Integer
        TempAttributes = objMesh.LockAttributeBufferArray(LockFlags.Discard)
        If Attributes.Length = TempAttributes.Length Then TempAttributes = Attributes
        objMesh.UnlockAttributeBuffer(TempAttributes)
        Dim gs As GraphicsStream = objMesh.VertexBuffer.Lock(0, 0, LockFlags.ReadOnly)
        RaiseEvent Loading(6)

        Dim BoundingVolume As New BoundingSphere
        BoundingVolume.RadiusVar = Direct3D.Geometry.ComputeBoundingSphere(gs, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, BoundingVolume.CenterVar)
        RaiseEvent Loading(7)
        Me.BoundingSphere = BoundingVolume
        BoundingSphere1.centerback = BoundingSphere1.CenterVar
        Dim max As Microsoft.DirectX.Vector3
        Dim min As Microsoft.DirectX.Vector3

        Direct3D.Geometry.ComputeBoundingBox(gs, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, min, max)
        ' The buffer is unlocked before GenerateTangents and UpdateRenderingMesh work on the mesh.
        objMesh.VertexBuffer.Unlock()
        RaiseEvent Loading(8)

        BoundingBox1 = New BoundingBox
        BoundingBox1.Min = min : BoundingBox1.Max = max : BoundingBox1.ParentMatrix = World
        BoundingBox1._MaxBack = max : BoundingBox1._MinBack = min
        GenerateTangents()
        UpdateRenderingMesh()
        Created1 = True
    End Sub
End Class
