' Builds this Geometry's Direct3D mesh, materials, texture and bounding volumes, either from a
' Cylinder description or by loading a .x file named by FilePath. Both Create overloads first
' dispose any previous objMesh and then produce a mesh in system memory. Each then locks the
' vertex buffer read-only to compute a bounding sphere and box, calls GenerateTangents and
' UpdateRenderingMesh, and sets Created1 last. For the cylinder, a closed one comes from the
' library's Mesh.Cylinder, while an open one is a hand-built side wall with a single material
' whose ambient is derived from Cylinder.Color. The file path keeps existing materials, searches
' several places for textures, and reports progress through Loading events. Missing textures raise
' TextureNotFound instead of stopping the load.
#Region "  Imports  "
Imports System
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing
Imports Microsoft.DirectX
Imports System.IO
Imports Microsoft.Win32
Imports WindowsMediaLib
#End Region
Partial Public Class Geometry
    Implements IWorldObject

#Region "Members"
        
#End Region

    ''' <summary>
    ''' Replaces the mesh with one shaped by Cylinder and rebuilds material 0 from Cylinder.Color
    ''' before computing bounds. Exceptions from mesh creation or bounds propagate, while texture
    ''' failures only raise TextureNotFound.
    ''' </summary>
    Public Sub Create(ByVal Cylinder As Cylinder) 
        ' Checking Disposed avoids disposing a mesh twice, and objMesh is cleared either way so no
        ' stale reference survives a later failure.
        If objMesh IsNot Nothing Then
            If objMesh.Disposed = False Then
                objMesh.Dispose()
            End If
            objMesh = Nothing
        End If

        If Cylinder.Open = False Then
            objMesh = Microsoft.DirectX.Direct3D.Mesh.Cylinder(StrongInternals.CoreReference.Direct3DDevice, Cylinder.Radius1, Cylinder.Radius2, Cylinder.Length, Cylinder.Slices, Cylinder.Stacks)
            ' The first clone moves the generated mesh to system memory with 32-bit indices and
            ' the RestructuredVertexFormat layout. The second copies it again with the same
            ' options and declaration, and each intermediate is disposed once it has been copied.
            Dim TempoMesh As Mesh = objMesh.Clone(MeshFlags.SystemMemory Or MeshFlags.Use32Bit, RestructuredVertexFormat, StrongInternals.CoreReference.Direct3DDevice)
            objMesh.Dispose()
            objMesh = Nothing

            objMesh = TempoMesh.Clone(TempoMesh.Options.Value, TempoMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
            TempoMesh.Dispose()
            TempoMesh = Nothing

        Else
            'Lets make our cylinder
            'Create our vertices
            Dim Sides As Integer = Cylinder.Slices * 2
            Dim VertexStorageLimit As Integer = Sides - 1
            Dim Vertices(VertexStorageLimit) As CustomVertex.PositionNormalTextured
            ' Slices*6 indices: two triangles of three indices for each slice.
            Dim FaceStorageLimit As Integer = (Sides \ 2) * 6
            ' Divisions is Slices-1, so the loop runs Slices times and Theta goes from 0 to
            ' exactly 2π. With Slices=4 the angles are 0, 2π/3, 4π/3 and 2π, so the last pair sits
            ' on the first pair's seam with Tu 1 instead of 0.
            Dim Divisions As Integer = Sides \ 2 - 1

            For i As Integer = 0 To Divisions
                Dim Theta As Single = CSng(2 * Math.PI * i) / Divisions
                ' Even indices form the bottom ring at -Length/2 with Radius1 and Tv=1, and odd
                ' indices form the top ring at +Length/2 with Radius2 and Tv=0. Both get the same
                ' normal with no vertical part, even when the two radii differ.
                Vertices(2 * i).Position = New Vector3(Math.Sin(Theta) * Cylinder.Radius1, -Cylinder.Length / 2, Math.Cos(Theta) * Cylinder.Radius1)
                Vertices(2 * i).Normal = New Vector3(Math.Sin(Theta), 0, Math.Cos(Theta))
                Vertices(2 * i).Tu = CSng(i) / CSng(Divisions)
                Vertices(2 * i).Tv = 1
                Vertices(2 * i + 1).Position = New Vector3(Math.Sin(Theta) * Cylinder.Radius2, Cylinder.Length / 2, Math.Cos(Theta) * Cylinder.Radius2)
                Vertices(2 * i + 1).Normal = New Vector3(Math.Sin(Theta), 0, Math.Cos(Theta))
                Vertices(2 * i + 1).Tu = CType(i, Single) / CType(Divisions, Single)
                Vertices(2 * i + 1).Tv = 0
            Next i
            'Create the cylinder's faces
            Dim Faces(FaceStorageLimit - 1) As Int32
            Dim FaceIndex As Integer = 0
            Dim VertexIndexStart As Integer = 0
            ' Each pass writes one quad as the triangles (start, start+2, start+1) and (start+2,
            ' start+3, start+1), joining one bottom/top pair to the next pair.
            For Face As Integer = 0 To Faces.Length - 1 Step 6
                ' Wrapping at Sides-3 keeps start+3 within the last vertex index. With Slices=4
                ' (Sides=8) the starts are 0, 2 and 4, then 6 wraps to 0, so the final pass
                ' repeats the first quad.
                If VertexIndexStart >= Sides - 3 Then
                    VertexIndexStart = 0
                End If
                Faces(FaceIndex) = VertexIndexStart + 0
                FaceIndex += 1
                Faces(FaceIndex) = VertexIndexStart + 2
                FaceIndex += 1
                Faces(FaceIndex) = VertexIndexStart + 1
                FaceIndex += 1

                Faces(FaceIndex) = VertexIndexStart + 2
                FaceIndex += 1
                Faces(FaceIndex) = VertexIndexStart + 3
                FaceIndex += 1
                Faces(FaceIndex) = VertexIndexStart + 1
                FaceIndex += 1
                VertexIndexStart += 2
            Next Face

            'Creating the mesh
            objMesh = New Mesh(FaceStorageLimit \ 3, Sides, MeshFlags.SystemMemory Or MeshFlags.Use32Bit, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, StrongInternals.CoreReference.Direct3DDevice)
            ' The mesh was made with FaceStorageLimit\3 faces (two per slice) and Sides vertices,
            ' using 32-bit indices to match the Int32 Faces array and the PositionNormalTextured
            ' vertices written here.
            objMesh.SetVertexBufferData(Vertices, LockFlags.None)
            objMesh.SetIndexBufferData(Faces, LockFlags.None)
            Dim Adjacency() As Integer = objMesh.ConvertPointRepsToAdjacency(New Int32() {})
            Dim OldMesh As Mesh = objMesh
            ' Clean may return a new mesh or the same one, so the old mesh is disposed only when a
            ' different one came back and the live mesh is never freed.
            objMesh = Mesh.Clean(CleanType.BowTies, OldMesh, Adjacency, Adjacency)
            If OldMesh IsNot objMesh Then OldMesh.Dispose()
        End If

        ' After this block material 0 exists whether Mat1 was Nothing or empty; any later entries
        ' are left untouched.
        If Mat1 IsNot Nothing Then
            If Mat1.Length = 0 Then
                ReDim Mat1(0)
                Mat1(0) = New Material
            End If
        Else
            ReDim Mat1(0)
            Mat1(0) = New Material
        End If
        Dim tTempo As BaseMaterial
        tTempo.DiffuseColor = Cylinder.Color
        Dim red As Byte
        Dim green As Byte
        Dim blue As Byte
        red = tTempo.DiffuseColor.R
        green = tTempo.DiffuseColor.G
        blue = tTempo.DiffuseColor.B
        ' Ambient is the diffuse color brightened by 10 per channel, but only when the sum stays
        ' below 255. The Byte is widened to Integer for the sum, so R=200 becomes 210 while R=250
        ' stays 250.
        If tTempo.DiffuseColor.R < 255 AndAlso tTempo.DiffuseColor.R + 10 < 255 Then red += 10
        If tTempo.DiffuseColor.G < 255 AndAlso tTempo.DiffuseColor.G + 10 < 255 Then green += 10
        If tTempo.DiffuseColor.B < 255 AndAlso tTempo.DiffuseColor.B + 10 < 255 Then blue += 10

        ' FromArgb with three values gives an opaque ambient whatever the diffuse alpha is.
        tTempo.AmbientColor = Color.FromArgb(red, green, blue)
        ' Mat1(0)'s whole base material is replaced by tTempo.
        Mat1(0).BaseMaterial1 = tTempo
        ' Blending is switched off only for fully opaque colors; for any other alpha the existing
        ' render state is kept.
        If tTempo.DiffuseColor.A = 255 Then Mat1(0).RenderState1.AlphaBlendEnable = False
        ' An existing texture with its own FileName is created if it isn't yet. Otherwise
        ' FileName1 is copied into it, and when there is no texture at all a new one is made and
        ' loaded from FileName1. Load failures are reported through TextureNotFound, not thrown.
        If Mat1(0).Texture1 IsNot Nothing Then
            If Mat1(0).Texture1.FileName <> "" Then
                If Mat1(0).Texture1.Created = False Then
                    Try
                        Mat1(0).Texture1.Create()
                    Catch ex As Exception
                        RaiseEvent TextureNotFound(Me, Nothing)
                    End Try
                End If
            ElseIf FileName1 <> "" Then
                Mat1(0).Texture1.FilePathCopy = FileName1
                Try
                    Mat1(0).Texture1.Create()
                Catch ex As Exception

                    RaiseEvent TextureNotFound(Me, Nothing)
                End Try
            End If
        Else
            Mat1(0).Texture1 = New Texture
            If FileName1 <> "" Then
                Mat1(0).Texture1.FilePathCopy = FileName1
                Try
                    Mat1(0).Texture1.Create()
                Catch ex As Exception

                    RaiseEvent TextureNotFound(Me, Nothing)
                End Try
            End If
        End If

        ' The read-only lock lets the D3DX helpers scan raw vertex positions, with
        ' NumberBytesPerVertex as the stride. It is unlocked and the stream disposed before
        ' SetConeUV and the later steps.
        Dim GraphicsStream As GraphicsStream = objMesh.VertexBuffer.Lock(0, 0, LockFlags.ReadOnly)


        Dim OBoundingSphere As BoundingSphere = New BoundingSphere
        OBoundingSphere.RadiusVar = Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingSphere(GraphicsStream, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, OBoundingSphere.CenterVar)
        Me.BoundingSphere = OBoundingSphere


        ' The back fields keep copies of the computed center and extents beside the live values.
        BoundingSphere1.centerback = BoundingSphere1.CenterVar
        Dim Max As Microsoft.DirectX.Vector3
        Dim Min As Microsoft.DirectX.Vector3
        Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingBox(GraphicsStream, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, Min, Max)

        BoundingBox1 = New BoundingBox
        BoundingBox1.Min = Min
        BoundingBox1.Max = Max
        ' The box is tied to the World matrix as it is at creation.
        BoundingBox1.ParentMatrix = World
        BoundingBox1._MaxBack = Max

        BoundingBox1._MinBack = Min

        objMesh.VertexBuffer.Unlock()
        GraphicsStream.Dispose()
        GraphicsStream = Nothing

        ' These run after the bounds were taken, so the bounds reflect the mesh as built above.
        SetConeUV()
        GenerateTangents() 'Add Tangents to Vertex Format and Normal Maps'
        UpdateRenderingMesh()

        ' Set last, so Created1 is True only after the whole build ran without an exception.
        Created1 = True

    End Sub

    ''' <summary>
    ''' Loads objMesh from FilePath according to its extension; only .x is handled and any other
    ''' extension throws GeometryException. Created1 is cleared first and set again only at the very
    ''' end.
    ''' </summary>
    Public Sub Create() Implements IResource.Create
            Dim Extension As String
            Extension = Path.GetExtension(FilePath)
            Dim _Materials() As ExtendedMaterial = Nothing
            Created1 = False


            If objMesh IsNot Nothing Then
                If objMesh.Disposed = False Then
                    objMesh.Dispose()
                End If
                objMesh = Nothing
            End If

            Dim Adjacency() As Integer
            Dim ValidateError As String

            Select Case Extension.ToLower()

                Case ".x"
                    ' Loading reports progress with stage numbers rising from 1 to 10.
                    RaiseEvent Loading(1)
                    'Get Geometry
                    Try
                        ' A missing file, denied access and Direct3DX load errors all surface as
                        ' GeometryException. _Materials receives the file's material list for the
                        ' material step below.
                        If System.IO.File.Exists(FilePath) = True Then
                            objMesh = Mesh.FromFile(FilePath, MeshFlags.SystemMemory, StrongInternals.CoreReference.Direct3DDevice, _Materials)
                        Else
                            Throw New GeometryException("File: " & FilePath & "Does Not Exists.")
                        End If
                    Catch ex As UnauthorizedAccessException
                        Throw New GeometryException("Access to the file: " & FilePath & " is decline.")
                    Catch exe As Direct3DXException
                        Throw New GeometryException("Invalid File or File is corrupt: " & FilePath & " is decline.")
                    End Try

                    RaiseEvent Loading(2)

                    Try

                        ' Cloning twice into Position|Normal|Texture1 forces one known vertex
                        ' layout while keeping the mesh options. A layout that cannot be mapped
                        ' becomes a GeometryException.
                        Dim TempoMesh As Mesh = objMesh.Clone(objMesh.Options.Value, VertexFormats.Texture1 Or VertexFormats.Position Or VertexFormats.Normal, StrongInternals.CoreReference.Direct3DDevice)
                        objMesh.Dispose()
                        objMesh = Nothing


                        objMesh = TempoMesh.Clone(TempoMesh.Options.Value, VertexFormats.Texture1 Or VertexFormats.Position Or VertexFormats.Normal, StrongInternals.CoreReference.Direct3DDevice)
                        TempoMesh.Dispose()
                        TempoMesh = Nothing

                    Catch ex As Exception

                        Throw New GeometryException("Unknown Vertex Format. Or format can not be mapped to a known FVF")
                    End Try
                    ' Materials are built from the file only when none exist, so materials set
                    ' before a reload are kept.
                    If Mat1 Is Nothing Then

                        Mat1 = New Material(_Materials.Length - 1) {}



                        For i As Integer = 0 To _Materials.Length - 1


                            Mat1(i) = New Material
                            ' The file's diffuse color seeds both diffuse and ambient. Specular
                            ' color and sharpness are copied only when sharpness is nonzero.
                            Mat1(i).BaseMaterial1.DiffuseColor = System.Drawing.Color.FromArgb(_Materials(i).Material3D.DiffuseColor.ToArgb)

                            Mat1(i).BaseMaterial1.AmbientColor = System.Drawing.Color.FromArgb(_Materials(i).Material3D.DiffuseColor.ToArgb)

                            Mat1(i).BaseMaterial1.EmissiveColor = System.Drawing.Color.FromArgb(_Materials(i).Material3D.EmissiveColor.ToArgb())
                            If _Materials(i).Material3D.SpecularSharpness <> 0 Then
                                Mat1(i).BaseMaterial1.SpecularColor = System.Drawing.Color.FromArgb(_Materials(i).Material3D.SpecularColor.ToArgb)

                                Mat1(i).BaseMaterial1.SpecularSharpness = _Materials(i).Material3D.SpecularSharpness
                            End If

                            If Mat1(i).BaseMaterial1.DiffuseColor.A = 255 Then Mat1(i).RenderState1.AlphaBlendEnable = False


                            Mat1(i).Texture1 = New Texture
                            Dim ResourceDirectory As String = ""
                            If _Materials(i).TextureFilename <> "" Then
                                ' Forward slashes in the stored name become backslashes before any
                                ' existence check.
                                If _Materials(i).TextureFilename.Contains("/") = True Then
                                    _Materials(i).TextureFilename = _Materials(i).TextureFilename.Replace("/", "\")
                                End If
                            End If
                            ' The search order is the name as stored, then FileName1 itself if
                            ' that file exists, then FileName1 prefixed to the name. With
                            ' FileName1 empty, the name inside the .x file's directory is used
                            ' without an existence check. A TextureException on assignment falls
                            ' back to the stored name and raises TextureNotFound.
                            If _Materials(i).TextureFilename <> "" Then
                                Dim TexturePath As String
                                Try
                                    'First search in the texture Directory

                                    If System.IO.File.Exists(_Materials(i).TextureFilename) = True Then
                                        Mat1(i).Texture1 = New Texture
                                        Try
                                            Mat1(i).TexturePath = _Materials(i).TextureFilename
                                        Catch ex As TextureException
                                            Mat1(i).TexturePath = _Materials(i).TextureFilename
                                            If Debugger.IsAttached Then
                                                Debugger.Log(5, "Warning", "Texture File: " & _Materials(i).TextureFilename & " does not exist")
                                            End If
                                            RaiseEvent TextureNotFound(Me, Nothing)
                                        End Try

                                    Else
                                        If FileName1 <> "" Then

                                            If System.IO.File.Exists(FileName1) = True Then
                                                Mat1(i).Texture1 = New Texture
                                                Try

                                                    Mat1(i).TexturePath = FileName1
                                                Catch ex As TextureException
                                                    Mat1(i).TexturePath = _Materials(i).TextureFilename
                                                    If Debugger.IsAttached Then
                                                        Debugger.Log(5, "Warning", "Texture File: " & FileName1 & " does not exist.")

                                                    End If
                                                    RaiseEvent TextureNotFound(Me, Nothing)
                                                End Try
                                                ' Exit Try leaves the search once FileName1 itself
                                                ' has been used, skipping the prefixed path.
                                                Exit Try

                                            End If
                                            'Geometry Texture Default directory
                                            TexturePath = FileName1 & _Materials(i).TextureFilename
                                            ' Here FileName1 is a plain prefix with no separator
                                            ' added, so 'tex\' with 'hull.dds' gives
                                            ' 'tex\hull.dds' but 'tex' would give 'texhull.dds'.
                                            If System.IO.File.Exists(TexturePath) = True Then
                                                Mat1(i).Texture1 = New Texture
                                                Try
                                                    Mat1(i).TexturePath = TexturePath
                                                Catch ex As TextureException
                                                    Mat1(i).TexturePath = _Materials(i).TextureFilename
                                                    If Debugger.IsAttached Then
                                                        Debugger.Log(5, "Warning", "Texture File: " & TexturePath & " does not exist.")


                                                    End If
                                                    RaiseEvent TextureNotFound(Me, Nothing)
                                                End Try

                                            Else

                                                If Debugger.IsAttached Then
                                                    Debugger.Log(5, "Warning", "Texture File: " & TexturePath & " does not exist")


                                                End If
                                                ' No candidate exists, so TexturePath is not set
                                                ' here and TextureNotFound is raised.
                                                RaiseEvent TextureNotFound(Me, Nothing)

                                            End If

                                        Else
                                            'Texture Does not have a default Directory
                                            'Search in the geometry directory

                                            ResourceDirectory = Path.GetDirectoryName(FilePath) & "\"
                                            ' With FilePath 'models\ship.x' and the name
                                            ' 'hull.dds', this gives 'models\hull.dds'.
                                            TexturePath = ResourceDirectory & _Materials(i).TextureFilename

                                            'Geometry Texture Default directory
                                            Mat1(i).Texture1 = New Texture
                                            Try
                                                Mat1(i).TexturePath = TexturePath

                                            Catch ex As TextureException
                                                Mat1(i).TexturePath = _Materials(i).TextureFilename
                                                If Debugger.IsAttached Then
                                                    Debugger.Log(5, "Warning", "Texture File: " & TexturePath & " does not exist")


                                                End If
                                                RaiseEvent TextureNotFound(Me, Nothing)

                                            End Try

                                        End If


                                    End If
                                Catch ex As Exception
                                    ' Any other exception during the search falls back to the
                                    ' stored name.
                                    TexturePath = _Materials(i).TextureFilename

                                    Mat1(i).Texture1 = New Texture
                                    Try

                                        Mat1(i).TexturePath = TexturePath

                                    Catch tex As TextureException
                                        Mat1(i).TexturePath = _Materials(i).TextureFilename
                                        If Debugger.IsAttached Then
                                            Debugger.Log(5, "Warning", "Texture File: " & TexturePath & " does not exist")


                                        End If
                                        RaiseEvent TextureNotFound(Me, Nothing)

                                    End Try

                                End Try
                            Else
                                ' When the file names no texture, FileName1 is used instead. It
                                ' gets the .x directory as a prefix only when FilePath has an
                                ' extension and FileName1 is not found as given, so 'hull.dds'
                                ' next to 'models\ship.x' becomes 'models\hull.dds'.
                                If FileName1 <> "" Then
                                    If Path.HasExtension(FilePath) = True AndAlso System.IO.File.Exists(FileName1) = False Then
                                        ResourceDirectory = Path.GetDirectoryName(FilePath) & "\"
                                    End If
                                    Mat1(i).Texture1 = New Texture
                                    Try

                                        Mat1(i).TexturePath = ResourceDirectory & FileName1
                                    Catch ex As TextureException
                                        Mat1(i).TexturePath = _Materials(i).TextureFilename
                                        If Debugger.IsAttached Then
                                            Debugger.Log(5, "Warning", "Texture File: " & ResourceDirectory & FileName1 & " does not exist")


                                        End If
                                        RaiseEvent TextureNotFound(Me, Nothing)

                                    End Try
                                End If

                            End If
                            ' The texture loads only once a path has been chosen. A load failure
                            ' resets the path to the stored name and raises TextureNotFound
                            ' instead of aborting the mesh load.
                            If Mat1(i).TexturePath <> "" Then
                                Try
                                    Mat1(i).Texture1.Create()
                                Catch ex As TextureException
                                    Mat1(i).TexturePath = _Materials(i).TextureFilename
                                    If Debugger.IsAttached Then
                                        Debugger.Log(5, "Warning", "Texture Loading exeption: " & ex.Message)


                                    End If
                                    RaiseEvent TextureNotFound(Me, Nothing)
                                End Try
                            End If
                        Next
                    End If
                    RaiseEvent Loading(4)
                    ' Bounds come from the cloned mesh's raw vertex stream, locked read-only the
                    ' same way as in the cylinder overload.
                    Dim GraphicsStream As GraphicsStream = objMesh.VertexBuffer.Lock(0, 0, LockFlags.ReadOnly)
                    RaiseEvent Loading(6)
                    BoundingSphere1 = New BoundingSphere
                    BoundingSphere1.RadiusVar = Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingSphere(GraphicsStream, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, BoundingSphere1.CenterVar)
                    RaiseEvent Loading(7)
                    BoundingSphere1.centerback = BoundingSphere1.CenterVar
                    BoundingBox1 = New BoundingBox
                    Dim Min, Max As Microsoft.DirectX.Vector3
                    Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingBox(GraphicsStream, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, Min, Max)

                    ' Here the box fields are written directly and then copied into the back
                    ' fields.
                    BoundingBox1._Max = Max
                    BoundingBox1._Min = Min
                    BoundingBox1._MaxBack = BoundingBox1._Max
                    BoundingBox1._MinBack = BoundingBox1._Min

                    objMesh.VertexBuffer.Unlock()
                    RaiseEvent Loading(8)
                    BoundingBox1.ParentMatrix = World
                    RaiseEvent Loading(9)
                    GraphicsStream.Dispose()


                    GraphicsStream = Nothing
                Case Else
                    'not handle
                    Throw New GeometryException("Unknown File Format: " & FilePath)
            End Select

            ' Adjacency is taken before GenerateTangents and then reused for both Validate and
            ' OptimizeInPlace.
            Adjacency = objMesh.ConvertPointRepsToAdjacency(New Int32() {})
            ValidateError = ""

            Try
                GenerateTangents() ' Add Tangents to Vertex Format and Normal Maps
                ' Validation problems are only logged, and only when a debugger is attached. An
                ' exception from tangents or validation becomes a GeometryException carrying
                ' whatever ValidateError text was set, which may be empty.
                objMesh.Validate(Adjacency, ValidateError)
                If ValidateError <> "" Then
                    If Debugger.IsAttached Then
                        Debugger.Log(10, "Geometry Validation", ValidateError)
                    End If
                End If
            Catch ex As Exception
                Throw New GeometryException(ValidateError)
            End Try

            ' Attribute sort groups faces by attribute id, so each material subset occupies one
            ' contiguous face range.
            objMesh.OptimizeInPlace(MeshFlags.OptimizeAttributeSort, Adjacency)
            Adjacency = Nothing
            ' The rendering mesh is refreshed after optimization, and Created1 is set after that.
            UpdateRenderingMesh()
            RaiseEvent Loading(10)
            Created1 = True

        End Sub
    End Class
