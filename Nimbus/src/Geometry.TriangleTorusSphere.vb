' Builds the mesh of a Geometry object from one of three descriptions: a single coloured triangle,
' a Torus or a Sphere. Each Create overload follows the same sequence. It releases the old objMesh
' and builds new vertex data. It makes sure Mat1 holds at least one Material and sets that
' material's colours and texture. It locks the vertex buffer to compute a local bounding sphere
' and box. Finally it calls GenerateTangents and UpdateRenderingMesh and sets Created1. The
' overloads share class state through objMesh, Mat1, FileName1, BoundingSphere1, BoundingBox1 and
' World, so each call replaces what the previous Create left there.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Windows.Forms
Imports System.Drawing

Partial Public Class Geometry : Implements IWorldObject 'A class that contains geometry. can be updated, moved, etc.

#Region " Variable Declarations "
#Region "Critical"

#End Region
#End Region

#Region "MeshGen Functions"
    ''' <summary>
    ''' Builds a one-face mesh from the three positions in the order given. The zero normals written
    ''' below are placeholders that ComputeNormals later replaces using that winding. Every texture
    ''' coordinate is 0, so a texture samples the same point across the whole face.
    ''' </summary>
    Public Sub Create(ByVal Vertex1 As Vector3, ByVal Vertex2 As Vector3, ByVal Vertex3 As Vector3, ByVal Color As Color)
        Dim TriVertices(2) As CustomVertex.PositionNormalTextured
        With TriVertices(0)
            .Position = Vertex1
            .Normal = New Vector3(0, 0, 0)
            .Tu = 0
            .Tv = 0
        End With
        With TriVertices(1)
            .Position = Vertex2
            .Normal = New Vector3(0, 0, 0)
            .Tu = 0
            .Tv = 0
        End With
        With TriVertices(2)
            .Position = Vertex3
            .Normal = New Vector3(0, 0, 0)
            .Tu = 0
            .Tv = 0
        End With
        ' Only this overload records the creation colour in CreationColor; the torus and sphere
        ' overloads leave it as it was.
        CreationColor = Color
        ' The previous mesh is released before a new one replaces it, and the Disposed check keeps
        ' an already released mesh from being disposed again.
        If Not objMesh Is Nothing Then
            If Not objMesh.Disposed Then
                objMesh.Dispose()
            End If
            objMesh = Nothing
        End If
        Dim ProcessingFlags As Microsoft.DirectX.Direct3D.MeshFlags = Direct3D.MeshFlags.SoftwareProcessing
        ' When the device runs software vertex processing, the mesh also gets SoftwareProcessing
        ' so its buffers match that device; otherwise only SystemMemory is set.
        If StrongInternals.CoreReference.CoreCaps.VertexProcessing = CreateFlags.SoftwareVertexProcessing Then
            objMesh = New Direct3D.Mesh(1, 3, Direct3D.MeshFlags.SystemMemory Or ProcessingFlags, Direct3D.VertexFormats.Position Or Direct3D.VertexFormats.Normal Or Direct3D.VertexFormats.Texture1, StrongInternals.CoreReference.Direct3DDevice)
        Else
            objMesh = New Direct3D.Mesh(1, 3, Direct3D.MeshFlags.SystemMemory, Direct3D.VertexFormats.Position Or Direct3D.VertexFormats.Normal Or Direct3D.VertexFormats.Texture1, StrongInternals.CoreReference.Direct3DDevice)
        End If
        objMesh.SetVertexBufferData(TriVertices, LockFlags.None)

        Dim TriIndices() As Integer
        ReDim TriIndices(2)
        TriIndices(0) = 0
        TriIndices(1) = 1
        TriIndices(2) = 2
        objMesh.SetIndexBufferData(TriIndices, LockFlags.None)
        ' A single attribute range covers face 0 and vertices 0 to 2, which puts the whole
        ' triangle in subset 0, matching the one entry made in Mat1 below.
        Dim TriAttribDesc() As AttributeRange
        ReDim TriAttribDesc(0)
        TriAttribDesc(0) = New AttributeRange
        TriAttribDesc(0).AttributeId = 0
        TriAttribDesc(0).FaceCount = 1
        TriAttribDesc(0).FaceStart = 0
        TriAttribDesc(0).VertexCount = 3
        TriAttribDesc(0).VertexStart = 0

        objMesh.SetAttributeTable(TriAttribDesc)

        objMesh.ComputeNormals()

        ' An existing non-empty Mat1 is kept, so its first Material and any texture survive a
        ' rebuild; only a missing or empty array gets one new Material.
        If Not Mat1 Is Nothing Then
            If Mat1.Length = 0 Then
                ReDim Mat1(0)
                Mat1(0) = New Material
            End If
        Else
            ReDim Mat1(0)
            Mat1(0) = New Material
        End If

        Dim ChildMaterial As BaseMaterial
        ChildMaterial.DiffuseColor = Color
        Dim R As Byte = ChildMaterial.DiffuseColor.R
        Dim G As Byte = ChildMaterial.DiffuseColor.G
        Dim B As Byte = ChildMaterial.DiffuseColor.B
        ' The ambient colour is the diffuse colour raised by 10 on each channel whose sum stays
        ' below 255; the sum is an Integer, so the test can't overflow a Byte. For example,
        ' channels 200, 245 and 250 become 210, 245 and 250, because 255 and 260 fail the test.
        ' FromArgb with three arguments gives the ambient colour full alpha.
        If ChildMaterial.DiffuseColor.R < 255 AndAlso ChildMaterial.DiffuseColor.R + 10 < 255 Then
            R += 10
        End If

        If ChildMaterial.DiffuseColor.G < 255 AndAlso ChildMaterial.DiffuseColor.G + 10 < 255 Then
            G += 10
        End If

        If ChildMaterial.DiffuseColor.B < 255 AndAlso ChildMaterial.DiffuseColor.B + 10 < 255 Then
            B += 10
        End If
        With ChildMaterial
            ' make ambient color slightly lighter
            .AmbientColor = System.Drawing.Color.FromArgb(R, G, B)
        End With
        Mat1(0).BaseMaterial = ChildMaterial
        ' An opaque diffuse colour turns alpha blending off; any other alpha leaves
        ' AlphaBlendEnable unchanged rather than turning it on.
        If ChildMaterial.DiffuseColor.A = 255 Then
            Mat1(0).RenderState1.AlphaBlendEnable = False
        End If
        ' There are three texture cases. An existing texture with its own FileName is created only
        ' if it isn't created yet. An existing texture without a FileName is loaded from
        ' FileName1. With no texture, a new one is made and loaded from FileName1 if that is set.
        ' A failed load raises TextureNotFound for material 0 instead of ending Create, so the
        ' mesh is still finished.
        If Not Mat1(0).Texture1 Is Nothing Then
            If Mat1(0).Texture1.FileName <> "" Then
                If Not Mat1(0).Texture1.Created Then

                    Try
                        Mat1(0).Texture1.Create()
                    Catch ex As Exception
                        RaiseEvent TextureNotFound(Me, 0)
                    End Try
                End If
            ElseIf FileName1 <> "" Then

                Mat1(0).Texture1.FilePathCopy = FileName1
                Try
                    Mat1(0).Texture1.Create()
                Catch ex As Exception
                    RaiseEvent TextureNotFound(Me, 0)
                End Try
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

        Dim TempDat As GraphicsStream
        ' The buffer stays locked while both bounding volumes are computed from the local vertex
        ' positions; it is unlocked before the stream is disposed.
        TempDat = objMesh.VertexBuffer.Lock(0, 0, LockFlags.None)
        'Creating Bounding Spheres is pretty important for a lot of reasons


        Dim tempBind As BoundingSphere = New BoundingSphere

        ' ComputeBoundingSphere returns the radius and writes the center into CenterVar through
        ' its ByRef argument.
        tempBind.RadiusVar = Direct3D.Geometry.ComputeBoundingSphere(TempDat, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, tempBind.CenterVar)


        Me.BoundingSphere = tempBind
        Dim Max As Microsoft.DirectX.Vector3
        Dim Min As Microsoft.DirectX.Vector3
        Direct3D.Geometry.ComputeBoundingBox(TempDat, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, Min, Max)
        BoundingBox1 = New BoundingBox
        BoundingBox1.Min = Min
        BoundingBox1.Max = Max
        ' Besides Min and Max, the box keeps second copies in _MaxBack and _MinBack, and the
        ' sphere keeps its center in centerback; all are taken from the untransformed vertex data.
        BoundingBox1.ParentMatrix = World
        BoundingBox1._MaxBack = Max
        BoundingBox1._MinBack = Min
        BoundingSphere1.centerback = BoundingSphere1.CenterVar

        objMesh.VertexBuffer.Unlock()
        TempDat.Dispose()
        ' Tangents and the rendering mesh are derived from objMesh, so they come after its
        ' vertices and bounds are final. Created1 is set last, so an exception earlier leaves it
        ' unchanged.
        GenerateTangents()
        UpdateRenderingMesh()
        Created1 = True
    End Sub
    ''' <summary>
    ''' InnerRadius, OuterRadius, Sides and Rings go straight to Mesh.Torus. The result is then
    ''' reformatted, bounded, sorted by attribute and given UVs through SetConeUV.
    ''' </summary>
    Public Sub Create(ByVal Torus As Torus)
        If Not objMesh Is Nothing Then
            If Not objMesh.Disposed Then
                objMesh.Dispose()
            End If
            objMesh = Nothing
        End If
        objMesh = Direct3D.Mesh.Torus(StrongInternals.CoreReference.Direct3DDevice, Torus.InnerRadius, Torus.OuterRadius, Torus.Sides, Torus.Rings)
        If Not Mat1 Is Nothing Then
            If Mat1.Length = 0 Then
                ReDim Mat1(0)
                Mat1(0) = New Material
            End If
        Else
            ReDim Mat1(0)
            Mat1(0) = New Material
        End If

        Dim ChildMaterial As BaseMaterial
        Dim R As Byte
        Dim G As Byte
        Dim B As Byte
        ' The material and texture steps match the triangle overload, with the colour taken from
        ' Torus.Color.
        ChildMaterial.DiffuseColor = Torus.Color
        R = ChildMaterial.DiffuseColor.R
        G = ChildMaterial.DiffuseColor.G
        B = ChildMaterial.DiffuseColor.B
        If ChildMaterial.DiffuseColor.R < 255 AndAlso ChildMaterial.DiffuseColor.R + 10 < 255 Then
            R += 10
        End If

        If ChildMaterial.DiffuseColor.G < 255 AndAlso ChildMaterial.DiffuseColor.G + 10 < 255 Then
            G += 10
        End If

        If ChildMaterial.DiffuseColor.B < 255 AndAlso ChildMaterial.DiffuseColor.B + 10 < 255 Then
            B += 10
        End If
        With ChildMaterial
            ' make ambient color slightly lighter
            .AmbientColor = System.Drawing.Color.FromArgb(R, G, B)
        End With
        Mat1(0).BaseMaterial = ChildMaterial
        If ChildMaterial.DiffuseColor.A = 255 Then
            Mat1(0).RenderState1.AlphaBlendEnable = False
        End If

        If Not Mat1(0).Texture1 Is Nothing Then
            If Mat1(0).Texture1.FileName <> "" Then
                If Not Mat1(0).Texture1.Created Then
                    Try
                        Mat1(0).Texture1.Create()
                    Catch ex As Exception
                        RaiseEvent TextureNotFound(Me, 0)
                    End Try
                End If
            ElseIf FileName1 <> "" Then
                Mat1(0).Texture1.FilePathCopy = FileName1
                Try
                    Mat1(0).Texture1.Create()
                Catch ex As Exception
                    RaiseEvent TextureNotFound(Me, 0)
                End Try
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
        Dim TempMesh As Direct3D.Mesh
        ' The first clone converts the torus to RestructuredVertexFormat in system memory. The
        ' second clone copies TempMesh with its own options and declaration, so TempMesh can be
        ' disposed right after.
        TempMesh = objMesh.Clone(Direct3D.MeshFlags.SystemMemory, RestructuredVertexFormat, StrongInternals.CoreReference.Direct3DDevice)
        objMesh.Dispose()
        objMesh = Nothing
        objMesh = TempMesh.Clone(TempMesh.Options.Value, TempMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
        TempMesh.Dispose()
        TempMesh = Nothing
        Dim Bind As BoundingSphere

        Dim TempDat As GraphicsStream
        ' A ReadOnly lock is enough here because the data only feeds the bounding computations.
        TempDat = objMesh.VertexBuffer.Lock(0, 0, Direct3D.LockFlags.ReadOnly)
        Dim Radius As Single
        Bind = New BoundingSphere
        With Bind
            Radius = Direct3D.Geometry.ComputeBoundingSphere(TempDat, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, .CenterVar)
            .RadiusVar = Radius
        End With
        Me.BoundingSphere = Bind
        BoundingSphere1.centerback = BoundingSphere1.CenterVar
        Dim Max As Microsoft.DirectX.Vector3
        Dim Min As Microsoft.DirectX.Vector3
        Direct3D.Geometry.ComputeBoundingBox(TempDat, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, Min, Max)
        BoundingBox1 = New BoundingBox
        BoundingBox1.Min = Min
        BoundingBox1.Max = Max
        ' Adjacency starts as an empty array and is replaced by the returned adjacency, which has
        ' three entries per face.
        Dim Adjacency() As Integer
        BoundingBox1.ParentMatrix = World
        BoundingBox1._MaxBack = Max
        BoundingBox1._MinBack = Min
        objMesh.VertexBuffer.Unlock()
        TempDat.Dispose()
        'Adjacency array
        ReDim Adjacency(-1)
        Adjacency = objMesh.ConvertPointRepsToAdjacency(Adjacency)
        ' The attribute sort uses the adjacency just computed and runs before SetConeUV and
        ' GenerateTangents, so both of those work on the buffers as they end up.
        objMesh.OptimizeInPlace(MeshFlags.OptimizeAttributeSort, Adjacency)
        SetConeUV()
        GenerateTangents()
        UpdateRenderingMesh()
        Created1 = True
    End Sub
    ''' <summary>
    ''' Sphere.GenerateUV decides the path. When true, the mesh is built by hand with spherical
    ''' texture coordinates; otherwise Mesh.Sphere is used and then converted. Both paths use 32-bit
    ''' indices.
    ''' </summary>
    Public Sub Create(ByVal Sphere As Sphere)

        If Not objMesh Is Nothing Then
            If Not objMesh.Disposed Then
                objMesh.Dispose()
            End If
            objMesh = Nothing
        End If

        If Sphere.GenerateUV = True Then
            Dim Stacks1 As Integer = Sphere.Stacks
            Dim Slices1 As Integer = Sphere.Slices
            ' Each of the Stacks+1 rings has Slices+1 vertices, because the last one repeats the
            ' first position so the seam can carry both Tu 1 and Tu 0. Faces come to (p+p)\3 =
            ' 2*Stacks*(Slices+1). For Stacks 2 and Slices 4 that gives v = 15, p = 30, and 20
            ' faces, or 60 indices.
            Dim v As Integer = (Stacks1 + 1) * (Slices1 + 1)
            Dim p As Integer = 3 * Stacks1 * (Slices1 + 1)
            Try
                objMesh = New Mesh((p + p) \ 3, v, Direct3D.MeshFlags.SystemMemory Or Direct3D.MeshFlags.Use32Bit, CustomVertex.PositionNormalTextured.Format, StrongInternals.CoreReference.Direct3DDevice)
            Catch ex As Exception
                Throw ex
            End Try
            Dim VList() As CustomVertex.PositionNormalTextured
            VList = objMesh.LockVertexBuffer(GetType(CustomVertex.PositionNormalTextured), LockFlags.None, New Integer() {objMesh.NumberVertices})

            Dim IList() As Integer = objMesh.LockIndexBuffer(GetType(Integer), LockFlags.None, New Integer() {objMesh.NumberFaces * 3})

            'From Directx meshes.cs sample
            Dim thetastep As Single = CSng(Math.PI) / Stacks1
            Dim phistep As Single = CSng(Math.PI + Math.PI) / Slices1
            Dim stackStart As Integer = 0
            Dim vbCount As Integer = 0
            ' Stacks is the write position in IList, not a count of stacks; as an Integer local it
            ' starts at 0.
            Dim Stacks As Integer
            Dim SliceCount As Integer
            Dim RingRadius As Single
            Dim Phi As Single
            Dim StackCount As Integer

            Dim X As Single
            Dim Y As Single
            For StackCount = 0 To Stacks1
                ' For each ring, sin of the stack angle is the ring radius and cos is its height.
                ' StackCount 0 is therefore the top pole at y = 1, and StackCount = Stacks1 is the
                ' bottom pole at y = -1.
                RingRadius = CSng(Math.Sin(StackCount * thetastep))
                Phi = CSng(Math.Cos(StackCount * thetastep))


                For SliceCount = 0 To Slices1
                    X = RingRadius * CSng(Math.Sin(SliceCount * phistep))
                    Y = RingRadius * CSng(Math.Cos(SliceCount * phistep))

                    VList(vbCount).Position = New Microsoft.DirectX.Vector3(X, Phi, Y)
                    ' The normal comes from the unit-sphere point before the scale by Radius, so
                    ' it has unit length for any radius.
                    VList(vbCount).Normal = Microsoft.DirectX.Vector3.Normalize(New Microsoft.DirectX.Vector3(X, Phi, Y))
                    VList(vbCount).Position *= Sphere.Radius
                    ' Tu runs from 1 at slice 0 down to 0 at the last slice, and Tv from 0 at the
                    ' top to 1 at the bottom. With Slices 4, the Tu values are 1, 0.75, 0.5, 0.25
                    ' and 0.
                    VList(vbCount).Tu = 1.0F - CSng(SliceCount) / CSng(Slices1)
                    VList(vbCount).Tv = CSng(StackCount) / CSng(Stacks1)
                    vbCount += 1

                    ' Six indices, or two triangles, are written for each vertex in every ring
                    ' except ring Stacks1-1. That makes 6*Stacks1*(Slices1+1) indices, exactly the
                    ' locked count. In the 2 by 4 example, rings 0 and 2 write 30 each, for 60.
                    ' stackStart advances once per vertex that writes.
                    If StackCount <> Stacks1 - 1 Then
                        IList(Stacks) = stackStart + (Slices1 + 1)
                        Stacks += 1
                        IList(Stacks) = stackStart + 1
                        Stacks += 1
                        IList(Stacks) = stackStart
                        Stacks += 1
                        IList(Stacks) = stackStart + Slices1
                        Stacks += 1

                        IList(Stacks) = stackStart + (Slices1 + 1)
                        Stacks += 1
                        IList(Stacks) = stackStart
                        Stacks += 1
                        stackStart += 1
                    End If
                Next
            Next
            objMesh.UnlockVertexBuffer()
            objMesh.UnlockIndexBuffer()
        Else
            ' Mesh.Sphere is converted to RestructuredVertexFormat with 32-bit indices, then
            ' cloned once more with the same options and declaration, so the intermediate mesh can
            ' be released.
            objMesh = Mesh.Sphere(StrongInternals.CoreReference.Direct3DDevice, Sphere.Radius, Sphere.Slices, Sphere.Stacks)
            Dim TempMesh As Direct3D.Mesh
            TempMesh = objMesh.Clone(Direct3D.MeshFlags.SystemMemory Or Direct3D.MeshFlags.Use32Bit, RestructuredVertexFormat, StrongInternals.CoreReference.Direct3DDevice)
            objMesh.Dispose()
            objMesh = Nothing
            objMesh = TempMesh.Clone(TempMesh.Options.Value, TempMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
            TempMesh.Dispose()
            TempMesh = Nothing
        End If
        If Not Mat1 Is Nothing Then
            If Mat1.Length = 0 Then
                ReDim Mat1(0)
                Mat1(0) = New Material
            End If
        Else
            ReDim Mat1(0)
            Mat1(0) = New Material
        End If

        Dim ChildMaterial As BaseMaterial
        Dim R As Byte
        Dim G As Byte
        Dim B As Byte
        ' The material and texture steps match the other overloads, with the colour taken from
        ' Sphere.Color.
        ChildMaterial.DiffuseColor = Sphere.Color
        R = ChildMaterial.DiffuseColor.R
        G = ChildMaterial.DiffuseColor.G
        B = ChildMaterial.DiffuseColor.B
        If ChildMaterial.DiffuseColor.R < 255 AndAlso ChildMaterial.DiffuseColor.R + 10 < 255 Then
            R += 10
        End If

        If ChildMaterial.DiffuseColor.G < 255 AndAlso ChildMaterial.DiffuseColor.G + 10 < 255 Then
            G += 10
        End If

        If ChildMaterial.DiffuseColor.B < 255 AndAlso ChildMaterial.DiffuseColor.B + 10 < 255 Then
            B += 10
        End If
        With ChildMaterial
            ' make ambient color slightly lighter
            .AmbientColor = System.Drawing.Color.FromArgb(R, G, B)
        End With
        Mat1(0).BaseMaterial = ChildMaterial
        If ChildMaterial.DiffuseColor.A = 255 Then
            Mat1(0).RenderState1.AlphaBlendEnable = False
        End If

        If Not Mat1(0).Texture1 Is Nothing Then
            If Mat1(0).Texture1.FileName <> "" Then
                If Not Mat1(0).Texture1.Created Then
                    Try
                        Mat1(0).Texture1.Create()
                    Catch ex As Exception
                        RaiseEvent TextureNotFound(Me, 0)
                    End Try
                End If
            ElseIf FileName1 <> "" Then
                Mat1(0).Texture1.FilePathCopy = FileName1
                Try
                    Mat1(0).Texture1.Create()
                Catch ex As Exception
                    RaiseEvent TextureNotFound(Me, 0)
                End Try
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


        Dim TempDat As GraphicsStream
        TempDat = objMesh.VertexBuffer.Lock(0, 0, Direct3D.LockFlags.ReadOnly)
        Dim Bind As BoundingSphere
        Dim Radius As Single
        Bind = New BoundingSphere
        With Bind
            Radius = Direct3D.Geometry.ComputeBoundingSphere(TempDat, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, .CenterVar)
            .RadiusVar = Radius
        End With
        Me.BoundingSphere = Bind
        BoundingSphere1.centerback = BoundingSphere1.CenterVar
        Dim Max As Microsoft.DirectX.Vector3
        Dim Min As Microsoft.DirectX.Vector3
        Direct3D.Geometry.ComputeBoundingBox(TempDat, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, Min, Max)
        BoundingBox1 = New BoundingBox
        BoundingBox1.Min = Min
        BoundingBox1.Max = Max
        BoundingBox1._MaxBack = Max
        BoundingBox1._MinBack = Min
        BoundingBox1.ParentMatrix = World

        objMesh.VertexBuffer.Unlock()
        TempDat.Dispose()
        TempDat = Nothing

        Dim Adjacency() As Integer
        ReDim Adjacency(-1)
        ' Clean with Bowties uses this adjacency to split vertices shared by faces that touch only
        ' at that vertex. It may return a new mesh and writes fresh adjacency back into the same
        ' array.
        Adjacency = objMesh.ConvertPointRepsToAdjacency(Adjacency)
        Dim DirtyMesh As Direct3D.Mesh = objMesh
        objMesh = Mesh.Clean(Direct3D.CleanType.Bowties, DirtyMesh, Adjacency, Adjacency)
        ' The input mesh is disposed only when Clean returned a different object, so the mesh now
        ' held in objMesh is never released here.
        If Not DirtyMesh Is objMesh Then
            DirtyMesh.Dispose()
        End If
        ' This overload makes no SetConeUV call; on the GenerateUV path, the texture coordinates
        ' come from the loop above.
        GenerateTangents()
        UpdateRenderingMesh()
        Created1 = True
    End Sub

#End Region

End Class
