' Builds Direct3D meshes for the Geometry class from two shape descriptions: a flat subdivided
' quad and a six-sided box. The quad path writes a grid of position-normal-texture vertices and a
' triangle index list straight into a new 32-bit system-memory mesh. The box path runs that quad
' path once per face on throwaway Geometry objects, joins them, and copies the joined buffers into
' this object's mesh. Both paths then give the first material a diffuse colour and a slightly
' brighter ambient colour, and load its texture if a file is known. They then compute a bounding
' sphere and box from the vertex buffer, and finish with GenerateTangents, UpdateRenderingMesh and
' setting Created1.
Imports System.Drawing
Imports Microsoft.DirectX
Imports WindowsMediaLib
Partial Public Class Geometry
    Implements IWorldObject
#Region "Variables"

#End Region

#Region "Create"
    ''' <summary>
    ''' Rebuilds objMesh as a flat grid of Divisions by Divisions cells, sized Width by Height and
    ''' centred on Position. The grid lies in the XZ plane, or in the XY plane when Vertical is set.
    ''' Any previous mesh is disposed first. Rotation is only copied onto this object; vertex
    ''' positions are not rotated here.
    ''' </summary>
    Public Sub Create(ByVal Quad As Quad)

        Dim CLR As BaseMaterial

        Quad = Quad
        If Not (objMesh Is Nothing) Then
            If objMesh.Disposed = False Then
                objMesh.Dispose()
            End If
            objMesh = Nothing
        End If
        Me.Rotation = Quad.Rotation

        ' Grid counts: a grid of D cells per side has D+1 vertices per side and two triangles per
        ' cell. For Divisions 4 that gives 25 vertices, 96 indices and 32 faces.
        Quad.NumVertices = (Quad.Divisions + 1) * (Quad.Divisions + 1)
        Quad.NumIndices = Quad.Divisions * Quad.Divisions * 2 * 3
        Quad.NumFaces = Quad.NumIndices \ 3

        ' Allocate memory for vertices
        Dim v(Quad.NumVertices - 1) As Direct3D.CustomVertex.PositionNormalTextured
        Dim i(Quad.NumIndices - 1) As Integer

        Dim Options As Direct3D.MeshFlags = Direct3D.MeshFlags.SystemMemory
        Options = Options Or Direct3D.MeshFlags.Use32Bit
        ' 32-bit indices are requested so the Integer index array written later matches the index
        ' buffer element size, and the vertex format matches the PositionNormalTextured layout of
        ' v.
        objMesh = New Direct3D.Mesh(Quad.NumFaces, Quad.NumVertices, Options, Direct3D.VertexFormats.Position Or Direct3D.VertexFormats.Normal Or Direct3D.VertexFormats.Texture1, CoreReference.Direct3DDevice)

        ' Recovers the division count from the index count: Divisions 4 gives 96 / 6 = 16, whose
        ' square root is 4. That value is used below as the number of cells per side.
        Dim sqrtVertices As Integer = CInt(Math.Sqrt(Quad.NumIndices / 6))

        ' Wid and Hei are the size of one cell; a Width of 10 with 4 divisions gives cells 2.5
        ' wide.
        Dim Wid As Single = Quad.Width / sqrtVertices
        Dim Hei As Single = Quad.Height / sqrtVertices
        Try
            Dim VertIndex As Integer = 0

            ' Both branches walk z and x from 0 to the division count inclusive, so VertIndex ends
            ' at (D+1)^2 and fills v exactly. A count below 1 that gets this far reaches the Else
            ' and throws a GeometryException. The Direct3DXException handler below does not catch
            ' it, so it reaches the caller.
            If sqrtVertices > 1 Then
                For z As Integer = 0 To sqrtVertices
                    For x As Integer = 0 To sqrtVertices
                        Try

                            ' The array starts zeroed, so += acts as assignment here. X always
                            ' spans the width: for width 10, 4 divisions and position 0, x steps
                            ' through -5, -2.5, 0, 2.5 and 5. The z index drives Y when Vertical
                            ' is set and Z otherwise, and the other axis stays at the Position
                            ' value.
                            v(VertIndex).X += (-(Quad.Width / 2) + x * Wid + Quad.Position.X)
                            v(VertIndex).Y += CSng(IIf(Quad.Vertical, -(Quad.Height / 2) + z * Hei + Quad.Position.Y, 0.0F + Quad.Position.Y))
                            v(VertIndex).Z += CSng(IIf(Quad.Vertical = False, -(Quad.Height / 2) + z * Hei + Quad.Position.Z, 0.0F + Quad.Position.Z))

                            ' Each normal component is the sign of the matching position component
                            ' (-1, 0 or 1), read back from the vertex just written. A vertex at
                            ' (-5, 0, 2.5) gets the normal (-1, 0, 1).
                            v(VertIndex).Nx = CSng(IIf(v(VertIndex).Position.X = 0, 0.0F, IIf(v(VertIndex).Position.X < 0, -1.0F, 1.0F)))
                            v(VertIndex).Ny = CSng(IIf(v(VertIndex).Position.Y = 0, 0.0F, IIf(v(VertIndex).Position.Y < 0, -1.0F, 1.0F)))
                            v(VertIndex).Nz = CSng(IIf(v(VertIndex).Position.Z = 0, 0.0F, IIf(v(VertIndex).Position.Z < 0, -1.0F, 1.0F)))

                            ' Texture coordinates spread from 0 to TextureTile across the grid,
                            ' with Tu following the z row and Tv the x column. With 4 divisions
                            ' and a tile of 2, row z = 2 gets Tu = 1.
                            v(VertIndex).Tu = (1.0F / sqrtVertices * z) * Quad.TextureTile
                            v(VertIndex).Tv = (1.0F / sqrtVertices * x) * Quad.TextureTile
                            VertIndex += 1
                        Catch ex As Exception
                            MsgBox(ex.ToString)
                        End Try
                    Next
                Next
            ElseIf sqrtVertices = 1 Then
                For z As Integer = 0 To sqrtVertices
                    For x As Integer = 0 To sqrtVertices
                        v(VertIndex).X += (-(Quad.Width / 2) + x * Wid + Quad.Position.X)
                        v(VertIndex).Y += CSng(IIf(Quad.Vertical, -(Quad.Height / 2) + z * Hei + Quad.Position.Y, 0.0F + Quad.Position.Y))
                        v(VertIndex).Z += CSng(IIf(Quad.Vertical = False, -(Quad.Height / 2) + z * Hei + Quad.Position.Z, 0.0F + Quad.Position.Z))

                        v(VertIndex).Nx = CSng(IIf(v(VertIndex).Position.X = 0, 0.0F, IIf(v(VertIndex).Position.X < 0, -1.0F, 1.0F)))
                        v(VertIndex).Ny = CSng(IIf(v(VertIndex).Position.Y = 0, 0.0F, IIf(v(VertIndex).Position.Y < 0, -1.0F, 1.0F)))
                        v(VertIndex).Nz = CSng(IIf(v(VertIndex).Position.Z = 0, 0.0F, IIf(v(VertIndex).Position.Z < 0, -1.0F, 1.0F)))

                        ' With a single division the four corners take texture coordinates of 0 or
                        ' 1 directly, and TextureTile is not applied.
                        v(VertIndex).Tu = z
                        v(VertIndex).Tv = x
                        VertIndex += 1
                    Next
                Next

            Else
                Throw New GeometryException("Invalid Number of Divisions. A plane needs one or more divisions to be created.")

            End If

        Catch ex As Direct3D.Direct3DXException
        End Try


        objMesh.SetVertexBufferData(v, 0)

        Dim num As Integer = 0
        Dim pos As Integer

        ' Each cell emits two triangles that share the edge from pos+1 to pos+D+1, with a row
        ' stride of D+1. For 2 divisions, cell z=0, x=1 has pos 1 and gives the triangles (1, 4,
        ' 2) and (2, 4, 5).
        For z As Integer = 0 To sqrtVertices - 1
            For x As Integer = 0 To sqrtVertices - 1
                pos = z * (sqrtVertices + 1) + x
                i(num) = pos : num += 1
                i(num) = pos + sqrtVertices + 1 : num += 1
                i(num) = pos + 1 : num += 1

                i(num) = pos + 1 : num += 1
                i(num) = pos + sqrtVertices + 1 : num += 1
                i(num) = pos + sqrtVertices + 2 : num += 1
            Next
        Next
        objMesh.SetIndexBufferData(i, 0)

        ' If the material array was not allocated, then we 
        ' have no default material.  Allocate the array and 
        ' set the default material
        If Not (Mat1 Is Nothing) Then
            If (Mat1.Length = 0) Then
                ReDim Mat1(0)
                Mat1(0) = New Material
            End If
        Else
            ReDim Mat1(0)
            Mat1(0) = New Material
        End If


        ' Set the color
        CLR.DiffuseColor = Quad.Color
        ' Ambient colour is the diffuse colour raised by 10 per channel, but only while the raised
        ' value stays below 255. Red 100 becomes 110 and 244 becomes 254, while 245 stays 245. The
        ' ambient colour is built from RGB only, so it is opaque.
        Dim Color1 As Byte
        Dim Color2 As Byte
        Dim Color3 As Byte

        Color1 = CLR.DiffuseColor.R
        Color2 = CLR.DiffuseColor.G
        Color3 = CLR.DiffuseColor.B
        If (CLR.DiffuseColor.R < 255) Then
            If CLR.DiffuseColor.R + 10 < 255 Then
                Color1 += CByte(10)
            End If
        End If
        If (CLR.DiffuseColor.G < 255) Then
            If CLR.DiffuseColor.G + 10 < 255 Then
                Color2 += CByte(10)
            End If
        End If
        If (CLR.DiffuseColor.B < 255) Then
            If CLR.DiffuseColor.B + 10 < 255 Then
                Color3 += CByte(10)
            End If
        End If

        CLR.AmbientColor = Color.FromArgb(Color1, Color2, Color3)
        Mat1(0).BaseMaterial1 = CLR

        ' A fully opaque diffuse colour switches alpha blending off for this material; any other
        ' alpha leaves the render state as it was.
        If CLR.DiffuseColor.A = 255 Then
            Mat1(0).RenderState1.AlphaBlendEnable = False
        End If

        ' Texture loading has three cases. An existing texture with its own file name is created
        ' only if not yet created, and an existing texture without a file name takes FileName1.
        ' With no texture at all, a new Texture is made and takes FileName1. A failed Create
        ' raises TextureNotFound instead of passing the exception on, and an empty FileName1 means
        ' no load is tried.
        If Mat1(0).Texture1 IsNot Nothing Then
            If Mat1(0).Texture1.FileName <> "" Then
                If Mat1(0).Texture1.Created = False Then
                    Try
                        Mat1(0).Texture1.Create()
                    Catch ex As Exception
                        RaiseEvent TextureNotFound(Me, Nothing)
                    End Try
                End If
            Else
                If FileName1 <> "" Then
                    Mat1(0).Texture1.FilePathCopy = FileName1
                    Try
                        Mat1(0).Texture1.Create()
                    Catch ex As Exception
                        RaiseEvent TextureNotFound(Me, Nothing)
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
                    RaiseEvent TextureNotFound(Me, Nothing)
                End Try
            End If
        End If

        ' The vertex buffer is locked read-only so both bounds are computed from the same
        ' untransformed vertices. It is unlocked before GenerateTangents and UpdateRenderingMesh
        ' run.
        Dim ptrVertexData As GraphicsStream = objMesh.VertexBuffer.Lock(0, 0, Direct3D.LockFlags.[ReadOnly])

        Dim BS1 As BoundingSphere
        BS1 = New BoundingSphere
        Dim RadiusOut As Single

        RadiusOut = Direct3D.Geometry.ComputeBoundingSphere(ptrVertexData, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, BS1.CenterVar) 'out BoundingSphere.Center, out BoundingSphere.Radius
        BS1.RadiusVar = RadiusOut
        BoundingSphere = BS1
        ' Copies of the centre and of the box corners, as computed from the raw vertices, are kept
        ' in centerback, _MinBack and _MaxBack.
        BoundingSphere1.centerback = BoundingSphere1.CenterVar
        Dim max As Microsoft.DirectX.Vector3
        Dim min As Microsoft.DirectX.Vector3

        Direct3D.Geometry.ComputeBoundingBox(ptrVertexData, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, min, max)
        BoundingBox1 = New BoundingBox
        BoundingBox1.Min = min
        BoundingBox1.Max = max
        BoundingBox1.ParentMatrix = World
        BoundingBox1._MaxBack = max
        BoundingBox1._MinBack = min
        objMesh.VertexBuffer.Unlock()
        ptrVertexData.Dispose()
        ptrVertexData = Nothing
        GenerateTangents()

        UpdateRenderingMesh()

        ' Created1 is set only after the mesh, material, bounds, tangents and rendering mesh are
        ' all in place; an exception earlier leaves it unchanged.
        Created1 = True
    End Sub


    ''' <summary>
    ''' Builds a box centred on the origin from six quads that share the same Color, Subdivisions
    ''' and TextureTile. Each face is made on a separate Geometry and joined into TempGeom, and the
    ''' result is then copied into this object's own mesh.
    ''' </summary>
    Public Sub Create(ByVal Box As Box)
        If Not (objMesh Is Nothing) Then
            If objMesh.Disposed = False Then
                objMesh.Dispose()
            End If
            objMesh = Nothing
        End If

        ' One Quad is reused for every face and changed between faces, so each face inherits
        ' whatever the previous one set. Vertical stays True from the left face onward, and Height
        ' and Width change meaning from face to face.
        Dim Quad As Quad
        Quad = New Quad
        Quad.Height = Box.Depth
        Quad.Width = Box.Width
        Quad.TextureTile = 1
        Quad.Color = Box.Color


        ' Top face: horizontal, Width by Depth, raised by half the box height. TextureTile is
        ' first set to 1 and then replaced by Box.TextureTile.
        Quad.Position = New Vector3(0, (Box.Height / 2), 0)
        Quad.Divisions = Box.Subdivisions
        Quad.TextureTile = Box.TextureTile

        Dim Geom2 As New Geometry

        Dim TempGeom As New Geometry
        TempGeom.Create(Quad)

        ' Bottom face: same size, lowered by half the height and given a 180 degree rotation about
        ' X. Create only records the rotation on Geom2.
        Quad.Position = New Vector3(0, -(Box.Height / 2), 0)
        Quad.Rotation = New Vector3(MathAide.DegreeToRadian(180), 0, 0)
        Geom2.Create(Quad)

        ' Join is called with the same two True flags for every face. After each join, Geom2 is
        ' disposed and replaced so the next face starts from a fresh Geometry.
        TempGeom.Join(Geom2, True, True)

        Geom2.Dispose()
        Geom2 = New Geometry


        ' Left and right faces are vertical quads Depth wide and Height tall, offset by half the
        ' width along X and turned 90 and -90 degrees about Y.
        Quad.Position = New Vector3(-(Box.Width / 2), 0, 0)
        Quad.Rotation = New Vector3(0, MathAide.DegreeToRadian(90), 0)
        Quad.Height = Box.Height
        Quad.Width = Box.Depth
        Quad.Vertical = True
        Geom2.Create(Quad)

        TempGeom.Join(Geom2, True, True)
        Geom2.Dispose()

        Geom2 = New Geometry


        Quad.Position = New Vector3((Box.Width / 2), 0, 0)
        Quad.Rotation = New Vector3(0, MathAide.DegreeToRadian(-90), 0)
        Geom2.Create(Quad)

        TempGeom.Join(Geom2, True, True)
        Geom2.Dispose()

        Geom2 = New Geometry


        ' Back and front faces are vertical quads Width wide and Height tall, offset by half the
        ' depth along Z. The back face is turned 180 degrees about Y and the front face keeps a
        ' zero rotation.
        Quad.Height = Box.Height
        Quad.Width = Box.Width
        Quad.Position = New Vector3(0, 0, Box.Depth / 2)
        Quad.Rotation = New Vector3(0, MathAide.DegreeToRadian(180), 0)
        Geom2.Create(Quad)

        TempGeom.Join(Geom2, True, True)
        Geom2.Dispose()

        Geom2 = New Geometry


        Quad.Position = New Vector3(0, 0, -(Box.Depth / 2))
        Quad.Rotation = New Vector3(0, 0, 0)
        Geom2.Create(Quad)

        TempGeom.Join(Geom2, True, True)
        Geom2.Dispose()


        ' The final mesh takes TempGeom's face count, vertex count and declaration, so the raw
        ' byte copies below line up vertex for vertex and index for index.
        objMesh = New Direct3D.Mesh(TempGeom.D3DMesh.NumberFaces, TempGeom.D3DMesh.NumberVertices, Direct3D.MeshFlags.SystemMemory Or Direct3D.MeshFlags.Use32Bit, TempGeom.objMesh.Declaration, CoreReference.DeviceVar)

        Dim ptrVertices As GraphicsStream
        Dim ptrTempVertices As GraphicsStream
        ptrVertices = objMesh.LockVertexBuffer(0)
        ptrTempVertices = TempGeom.D3DMesh.LockVertexBuffer(Direct3D.LockFlags.[ReadOnly])
        ptrVertices.Position = 0
        ptrTempVertices.Position = 0
        ' The whole locked stream is read as bytes and written at position 0 of the new buffer;
        ' each buffer is unlocked before its stream is disposed.
        ptrVertices.Write(ptrTempVertices.Read(GetType(Byte), CInt(ptrTempVertices.Length)))
        objMesh.UnlockVertexBuffer()
        TempGeom.D3DMesh.UnlockVertexBuffer()
        ptrVertices.Dispose()
        ptrTempVertices.Dispose()
        ptrVertices = Nothing
        ptrTempVertices = Nothing

        ' The same byte copy is repeated for the index buffer.
        ptrVertices = objMesh.LockIndexBuffer(0)
        ptrTempVertices = TempGeom.D3DMesh.LockIndexBuffer(Direct3D.LockFlags.[ReadOnly])
        ptrVertices.Position = 0
        ptrTempVertices.Position = 0
        ptrVertices.Write(ptrTempVertices.Read(GetType(Byte), CInt(ptrTempVertices.Length)))
        objMesh.UnlockIndexBuffer()
        TempGeom.D3DMesh.UnlockIndexBuffer()
        ptrVertices.Dispose()
        ptrTempVertices.Dispose()
        ptrVertices = Nothing
        ptrTempVertices = Nothing

        ' TempGeom is disposed only after both buffers have been copied out of it.
        TempGeom.Dispose()
        TempGeom = Nothing
        Geom2 = Nothing

        ' If the material array was not allocated, then we 
        ' have no default material.  Allocate the array and 
        ' set the default material
        If Not (Mat1 Is Nothing) Then
            If (Mat1.Length = 0) Then
                ReDim Mat1(0)
                Mat1(0) = New Material
            End If
        Else
            ReDim Mat1(0)
            Mat1(0) = New Material
        End If

        Dim CLR As BaseMaterial

        ' Set the color
        CLR.DiffuseColor = Box.Color
        Dim Color1 As Byte
        Dim Color2 As Byte
        Dim Color3 As Byte

        Color1 = CLR.DiffuseColor.R
        Color2 = CLR.DiffuseColor.G
        Color3 = CLR.DiffuseColor.B
        If (CLR.DiffuseColor.R < 255) Then
            If CLR.DiffuseColor.R + 10 < 255 Then
                Color1 += CByte(10)
            End If
        End If
        If (CLR.DiffuseColor.G < 255) Then
            If CLR.DiffuseColor.G + 10 < 255 Then
                Color2 += CByte(10)
            End If
        End If
        If (CLR.DiffuseColor.B < 255) Then
            If CLR.DiffuseColor.B + 10 < 255 Then
                Color3 += CByte(10)
            End If
        End If

        CLR.AmbientColor = Color.FromArgb(Color1, Color2, Color3)
        Mat1(0).BaseMaterial1 = CLR

        If CLR.DiffuseColor.A = 255 Then
            Mat1(0).RenderState1.AlphaBlendEnable = False
        End If

        If Mat1(0).Texture1 IsNot Nothing Then
            If Mat1(0).Texture1.FileName <> "" Then
                If Mat1(0).Texture1.Created = False Then
                    Try
                        Mat1(0).Texture1.Create()
                    Catch ex As Exception
                        RaiseEvent TextureNotFound(Me, Nothing)
                    End Try
                End If
            Else
                If FileName1 <> "" Then
                    Mat1(0).Texture1.FilePathCopy = FileName1
                    Try
                        Mat1(0).Texture1.Create()
                    Catch ex As Exception
                        RaiseEvent TextureNotFound(Me, Nothing)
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
                    RaiseEvent TextureNotFound(Me, Nothing)
                End Try
            End If
        End If


        Dim Options As Direct3D.MeshFlags
        Options = Direct3D.MeshFlags.SoftwareProcessing


        ' The mesh is cloned into RestructuredVertexFormat. Under software vertex processing the
        ' clone also asks for SoftwareProcessing with system memory and 32-bit indices; otherwise
        ' it keeps the current options. A second clone with the same options and declaration then
        ' becomes objMesh, and each intermediate mesh is disposed.
        If CoreReference.CoreCaps.VertexProcessing = CreateFlags.SoftwareVertexProcessing Then
            Dim TempMesh As Direct3D.Mesh
            TempMesh = objMesh.Clone(Direct3D.MeshFlags.SystemMemory Or Options Or Direct3D.MeshFlags.Use32Bit, RestructuredVertexFormat, CoreReference.Direct3DDevice)

            objMesh.Dispose()
            objMesh = Nothing

            objMesh = TempMesh.Clone(TempMesh.Options.Value, TempMesh.Declaration, CoreReference.Direct3DDevice)

            TempMesh.Dispose()
            TempMesh = Nothing
        Else
            Dim TempMesh As Direct3D.Mesh
            TempMesh = objMesh.Clone(objMesh.Options.Value, RestructuredVertexFormat, CoreReference.Direct3DDevice)

            objMesh.Dispose()
            objMesh = Nothing

            objMesh = TempMesh.Clone(TempMesh.Options.Value, TempMesh.Declaration, CoreReference.Direct3DDevice)

            TempMesh.Dispose()
            TempMesh = Nothing
        End If

        Dim obj As Direct3D.VertexBuffer

        obj = objMesh.VertexBuffer

        ' Bounds are computed after the restructuring clone, so they read the final vertex layout
        ' and its byte stride.
        Dim ptrVertexData As GraphicsStream = obj.Lock(0, 0, Direct3D.LockFlags.None)

        Dim BS1 As BoundingSphere
        BS1 = New BoundingSphere
        Dim RadiusOut As Single


        RadiusOut = Direct3D.Geometry.ComputeBoundingSphere(ptrVertexData, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, BS1.CenterVar) 'out BoundingSphere.Center, out BoundingSphere.Radius
        BS1.RadiusVar = RadiusOut
        BoundingSphere = BS1
        BoundingSphere1.centerback = BoundingSphere1.CenterVar
        Dim max As Microsoft.DirectX.Vector3
        Dim min As Microsoft.DirectX.Vector3


        Direct3D.Geometry.ComputeBoundingBox(ptrVertexData, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, min, max)

        ' The new box gets the computed corners, World as its ParentMatrix, and backup copies of
        ' both corners, the same setup as the quad path.
        Me.BoundingBox = New BoundingBox
        BoundingBox1.Min = min
        BoundingBox1.Max = max
        BoundingBox1.ParentMatrix = World
        BoundingBox1._MaxBack = max
        BoundingBox1._MinBack = min
        obj.Unlock()
        obj.Dispose()
        ptrVertexData.Dispose()

        ' Tangents and the rendering mesh are produced last, from the restructured mesh.
        GenerateTangents()

        UpdateRenderingMesh()

        Created1 = True
    End Sub

#End Region

End Class
