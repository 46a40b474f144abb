' Builds a Direct3D mesh from vertex and index arrays and keeps its bounding volumes, transform,
' texture coordinates and render copy up to date. Edits work on objMesh, a system-memory mesh, by
' reading and writing its vertices. After an edit the bounding box and sphere are computed again,
' and then UpdateRenderingMesh runs. UpdateRenderingMesh syncs the backup arrays, sorts faces by
' attribute into Ranges and clones objMesh into WriteOnlyMesh for drawing. Created1 is false while
' a mesh is being rebuilt. CalculateTransformation builds LocalWorld from the rotation, scale and
' location fields without touching the vertices.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Partial Public Class Geometry
    Implements IWorldObject

#Region "Geometry loader for unaccesible models"
    ''' <summary>
    ''' Replaces any existing mesh with one built from a triangle list using 32-bit indices. The
    ''' face count is Indices.Length \ 3, so 36 indices give 12 faces and 37 still give 12. Created1
    ''' becomes true only after every step succeeds, so an exception leaves it false. Loading is
    ''' raised in this order: Creating, CreatingBoundingSphere, CreatingBoundingBox.
    ''' </summary>
    Public Sub Create(ByVal Vertices() As FVFPositionNormalTextured, ByVal Indices() As Integer)
        Created1 = False
        If objMesh Is Nothing = False Then
            If objMesh.Disposed = False Then
                objMesh.Dispose()
            End If
            objMesh = Nothing
        End If
        ' Use32Bit matches the Integer index array. The Short overload leaves this flag off.
        objMesh = New Mesh(Indices.Length \ 3, Vertices.Length, MeshFlags.SystemMemory Or MeshFlags.Use32Bit, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, StrongInternals.CoreReference.Direct3DDevice)
        objMesh.SetVertexBufferData(Vertices, LockFlags.None)
        objMesh.SetIndexBufferData(Indices, LockFlags.None)
        'Compute the bounding sphere and the bounding box
        Dim strm As GraphicsStream = objMesh.VertexBuffer.Lock(0, 0, LockFlags.ReadOnly)
        ' The read-only lock taken on the line above feeds both the sphere and the box
        ' computations, so both must stay before the Unlock that follows them.
        Dim boundingSp As BoundingSphere
        RaiseEvent Loading(LoadingEventArgs.Creating)
        boundingSp = New BoundingSphere
        ' ComputeBoundingSphere returns the radius and writes the center into CenterVar by
        ' reference.
        boundingSp.RadiusVar = Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingSphere(strm, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, boundingSp.CenterVar)
        RaiseEvent Loading(LoadingEventArgs.CreatingBoundingSphere)
        Me.BoundingSphere = boundingSp
        Dim vectorMax As Microsoft.DirectX.Vector3, VectorMin As Microsoft.DirectX.Vector3
        Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingBox(strm, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, VectorMin, vectorMax)
        objMesh.VertexBuffer.Unlock()
        RaiseEvent Loading(LoadingEventArgs.CreatingBoundingBox)
        Me.BoundingBox1 = New BoundingBox
        BoundingBox1.Min = VectorMin
        BoundingBox1.Max = vectorMax
        'Store WorldSpace coords
        BoundingBox1._MaxBack = vectorMax
        ' The back copies hold the untransformed extents. ComputeBoundingBox later copies them
        ' into the live Min and Max.
        BoundingBox1._MinBack = VectorMin
        'Set the center for local transformation
        Me.BoundingSphere1.centerback = Me.BoundingSphere1.CenterVar
        ' The box is tied to the World matrix current at creation time.
        BoundingBox1.ParentMatrix = World
        ' This runs before UpdateRenderingMesh, which clones objMesh, so anything it writes into
        ' objMesh reaches the render copy.
        GenerateTangents()      'Compute tangents for normal mapping...
        UpdateRenderingMesh()
        Created1 = True
    End Sub

    ''' <summary>
    ''' Same as the Integer overload but with 16-bit indices, so Use32Bit is not set. Here
    ''' centerback is stored right after the sphere is computed rather than after the box.
    ''' </summary>
    Public Sub Create(ByVal Vertices() As FVFPositionNormalTextured, ByVal Indices() As Short)
        Created1 = False
        If objMesh Is Nothing = False Then
            If objMesh.Disposed = False Then
                objMesh.Dispose()
            End If
            objMesh = Nothing
        End If
        objMesh = New Mesh(Indices.Length \ 3, Vertices.Length, MeshFlags.SystemMemory, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, StrongInternals.CoreReference.Direct3DDevice)
        objMesh.SetVertexBufferData(Vertices, LockFlags.None)
        objMesh.SetIndexBufferData(Indices, LockFlags.None)
        'Compute the bounding sphere and the bounding box
        Dim strm As GraphicsStream = objMesh.VertexBuffer.Lock(0, 0, LockFlags.ReadOnly)
        Dim boundingSp As BoundingSphere
        RaiseEvent Loading(LoadingEventArgs.Creating)
        boundingSp = New BoundingSphere
        boundingSp.RadiusVar = Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingSphere(strm, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, boundingSp.CenterVar)
        RaiseEvent Loading(LoadingEventArgs.CreatingBoundingSphere)
        Me.BoundingSphere = boundingSp
        Me.BoundingSphere1.centerback = Me.BoundingSphere1.CenterVar
        Dim vectorMax As Microsoft.DirectX.Vector3, VectorMin As Microsoft.DirectX.Vector3
        Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingBox(strm, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, VectorMin, vectorMax)
        objMesh.VertexBuffer.Unlock()
        RaiseEvent Loading(LoadingEventArgs.CreatingBoundingBox)
        Me.BoundingBox1 = New BoundingBox
        BoundingBox1.Min = VectorMin
        BoundingBox1.Max = vectorMax
        BoundingBox1._MaxBack = vectorMax
        BoundingBox1._MinBack = VectorMin
        BoundingBox1.ParentMatrix = World
        GenerateTangents()      'Compute tangents for normal mapping...
        UpdateRenderingMesh()
        Created1 = True
    End Sub


#End Region


#Region "CalculateTransformation : computes a transformation matrix for the geometry"
    ''' <summary>
    ''' With DirectX row vectors, Multiply(A, B) applies A first. Vertices are rotated by xyzRot
    ''' about BoundingSphere.centerback, then scaled about the origin, then moved by xyzloc, then
    ''' rotated by outerrot about the world origin. Example with no rotation, center (1,0,0), scale
    ''' 2 and location (0,0,5): the vertex (2,0,0) stays (2,0,0) through the pivot steps, becomes
    ''' (4,0,0) after scaling and ends at (4,0,5). Only LocalWorld changes; the vertices are
    ''' untouched.
    ''' </summary>
    Public Sub CalculateTransformation() Implements IWorldObject.CalculateTransformation
        'This routine performs a transform in Local Space
        Dim locmatrix, rotmatrix As Microsoft.DirectX.Matrix
        locmatrix = Microsoft.DirectX.Matrix.Multiply(Microsoft.DirectX.Matrix.Translation(-BoundingSphere.centerback), Microsoft.DirectX.Matrix.RotationYawPitchRoll(xyzRot.Y1, xyzRot.X1, xyzRot.Z1))
        rotmatrix = Microsoft.DirectX.Matrix.RotationYawPitchRoll(outerrot.Y1, outerrot.X1, outerrot.Z1)
        LocalWorld = Microsoft.DirectX.Matrix.Multiply(locmatrix, Microsoft.DirectX.Matrix.Translation(BoundingSphere.centerback)) 'Add Translation back.
        LocalWorld = Microsoft.DirectX.Matrix.Multiply(LocalWorld, Microsoft.DirectX.Matrix.Scaling(xyzScale1.X1, xyzScale1.Y1, xyzScale1.Z1))
        LocalWorld = Microsoft.DirectX.Matrix.Multiply(LocalWorld, Microsoft.DirectX.Matrix.Translation(xyzloc.X1, xyzloc.Y1, xyzloc.Z1)) 'World transformation
        LocalWorld = Microsoft.DirectX.Matrix.Multiply(LocalWorld, rotmatrix)
        meshgottransform = False
    End Sub

    ''' <summary>
    ''' Bakes a matrix into the vertex data, then resets position, rotation, scale, outerrot and
    ''' World to identity. Without the reset the same transform would be applied again at draw time.
    ''' Visible1 stays false during the rewrite. Pass False for UpdateForRendering to batch several
    ''' edits and then call UpdateGeometry once.
    ''' </summary>
    Public Sub TransformVertices(ByVal Transformation As Matrix, Optional ByVal UpdateForRendering As Boolean = True)
        Dim myVB() As FVFPositionNormal
        Visible1 = False
        GetVertices(myVB)
        Dim i As Integer
        For i = 0 To myVB.Length - 1
            ' TransformCoordinate applies translation and the w divide to positions.
            ' TransformNormal ignores translation. The normal is then normalized again because
            ' scaling changes its length.
            myVB(i).Position = Vector3.TransformCoordinate(myVB(i).Position, Transformation)
            myVB(i).Normal = Vector3.TransformNormal(myVB(i).Normal, Transformation)
            myVB(i).Normal.Normalize()
        Next
        Position = New Vector3(0.0F, 0.0F, 0.0F)
        Rotation = New Vector3(0.0F, 0.0F, 0.0F)
        Scale = New Vector3(1.0F, 1.0F, 1.0F)
        outerrot = New Vector3
        World = Matrix.Identity
        meshgottransform = False
        SetVertices(myVB)
        ' The bounds are computed from the new vertices, so they match the baked geometry.
        ComputeBoundingBox()
        ComputeBoundingSphere()
        If UpdateForRendering = True Then
            UpdateRenderingMesh()
        End If
        Visible1 = True
    End Sub
#End Region

    ''' <summary>
    ''' Moves the vertices so the centre of the bounding box is the model's origin; the position,
    ''' rotation and scale stay as they are.
    ''' </summary>
    Public Sub CenterGeoemtry()
        ' The center comes from the stored BoundingBox1, so that box must already match the
        ' vertices. Example: Min (0,0,0) and Max (4,2,2) give center (2,1,1), and the vertex
        ' (4,2,2) moves to (2,1,1).
        Dim myVB() As FVFPositionNormal = Nothing
        GetVertices(myVB)
        Dim Center As Vector3 = (BoundingBox1.Min + BoundingBox1.Max) * 0.5F
        For i As Integer = 0 To myVB.Length - 1
            myVB(i).Position = myVB(i).Position - Center
        Next
        SetVertices(myVB)
        ComputeBoundingBox()
        ComputeBoundingSphere()
        UpdateRenderingMesh()
    End Sub

    ''' <summary>
    ''' Centres the vertices as CenterGeoemtry does and scales them so the largest side of the
    ''' bounding box is one unit long.
    ''' </summary>
    Public Sub ScaleToUnit()
        ' Centering first computes the box again, so Size below is the centered extent. Example: a
        ' size of (4,2,2) gives Largest 4 and factor 0.25, so the new size is (1, 0.5, 0.5).
        CenterGeoemtry()
        Dim Size As Vector3 = BoundingBox1.Max - BoundingBox1.Min
        Dim Largest As Single = Math.Max(Size.X, Math.Max(Size.Y, Size.Z))
        ' When all vertices coincide the size is zero. Exiting here avoids dividing by zero; the
        ' centering done above still stays in effect.
        If Largest <= 0 Then Exit Sub
        Dim myVB() As FVFPositionNormal = Nothing
        GetVertices(myVB)
        For i As Integer = 0 To myVB.Length - 1
            myVB(i).Position = myVB(i).Position * (1.0F / Largest)
        Next
        SetVertices(myVB)
        ComputeBoundingBox()
        ComputeBoundingSphere()
        UpdateRenderingMesh()
    End Sub

    ''' <summary>
    ''' Sets the flag directly without building or checking the mesh.
    ''' </summary>
    Public Sub SetCreated(ByVal [value] As Boolean)
        Created1 = [value]
    End Sub

#Region "TessellateNPatches"

    ''' <summary>
    ''' Tesselates the geometry and add more triangles, this can be used to make geometry appear less fake and most realistic by increasing the number of polygons.
    ''' </summary>
    ''' <param name="NumberOfSegments">The number of segments as a single integer</param>
    ''' <param name="UseQuadraticInterpolation">Uses a higher-order interpolation to generate the position and normal data. If False, linear interpolation is used</param>
    ''' <remarks>To tesselate a geometry is recommended call this method before calling LockArrays and making any changes to the geometry.</remarks>
    Public Sub TessellateNPatches(Optional ByVal NumberOfSegments As Integer = 2, Optional ByVal UseQuadraticInterpolation As Boolean = True)
        ' Adjacency is computed outside the Try, so an exception here reaches the caller instead
        ' of the Direct3DXException handler.
        Dim Adjacency() As Integer = objMesh.ConvertPointRepsToAdjacency(New Integer() {})
        Dim NewMesh As Mesh
        Try
            Created1 = False
            RaiseEvent Progress("TessellateNPatches", 3, 0)
            ' Progress reports steps 0 to 3 out of 3. The work is done on a 32-bit system-memory
            ' clone, and objMesh is only replaced after tessellation returns.
            NewMesh = objMesh.Clone(MeshFlags.SystemMemory Or MeshFlags.Use32Bit, objMesh.Declaration, StrongInternals.CoreReference.DeviceVar)
            RaiseEvent Progress("TessellateNPatches", 3, 1)
            Try
                ' The segment count is converted to Single. The tessellated mesh replaces the
                ' clone, and the clone is disposed at once.
                Dim Tessellated As Mesh = Mesh.TessellateNPatches(NewMesh, Adjacency, CSng(NumberOfSegments), UseQuadraticInterpolation)
                NewMesh.Dispose()
                NewMesh = Tessellated
                RaiseEvent Progress("TessellateNPatches", 3, 2)
                objMesh.Dispose()
                objMesh = Nothing
                ' objMesh becomes its own copy with the tessellated mesh's options and
                ' declaration, so NewMesh can be disposed below.
                objMesh = NewMesh.Clone(NewMesh.Options.Value, NewMesh.Declaration, StrongInternals.CoreReference.DeviceVar)
            Catch ex As Exception
            End Try

            RaiseEvent Progress("TessellateNPatches", 3, 3)
            ' The temporary mesh is disposed here whether or not the inner block finished.
            If NewMesh Is Nothing = False AndAlso NewMesh.Disposed = False Then
                NewMesh.Dispose()
            End If
            NewMesh = Nothing
            Created1 = True
            UpdateRenderingMesh()
        Catch ex As Microsoft.DirectX.Direct3D.Direct3DXException
            ' Created1 is restored on the Direct3D failure path too, so the geometry still reads
            ' as usable.
            Created1 = True
            If Debugger.IsAttached Then Debugger.Log(10, "Tessellation", "Unable to perform Direct3D Tessellation, Loop Subdivision variant will be used but this can take longer then regular tesselation")
        End Try

    End Sub

#End Region

    'UpdateGeometry() updates geometry to the rendering buffers.
    Public Overridable Sub UpdateGeometry()
        ' Overridable public entry point that rebuilds the render copy after outside edits.
        UpdateRenderingMesh()
    End Sub

    ''' <summary>
    ''' Has two roles. If objMesh is missing or disposed, it builds objMesh again from
    ''' InternalVertexBackUp, InternalIndicesBackUp and InternalAttributes. Otherwise it refreshes
    ''' those arrays from objMesh. In both cases it then waits for rendering to finish, throws away
    ''' the old WriteOnlyMesh, sorts faces by attribute, stores the attribute table in Ranges and
    ''' makes a new clone for drawing.
    ''' </summary>
    Private Sub UpdateRenderingMesh()
        If StrongInternals.CoreReference.DeviceVar Is Nothing Then
            Throw New NimbusNotInitialized("Update Geometry")
        End If
        ' A null or empty vertex backup leaves nothing to rebuild from, so a GeometryException is
        ' thrown.
        If objMesh Is Nothing Then    'Re-create the mesh
            If InternalVertexBackUp Is Nothing Then
                Throw New GeometryException("Geometry can not be modified at this time since it has been eider disposed or is been use by anothing process.", New NullReferenceException("Internal system mesh is null."))
            Else
                If InternalVertexBackUp.Length = 0 Then
                    Throw New GeometryException("Geometry can not be modified at this time since it has been eider disposed or is been use by anothing process.", New NullReferenceException("Internal system mesh is null."))
                Else
                    ' A rebuilt mesh always uses 32-bit indices and position, normal, texture
                    ' format, whatever the original index width was.
                    objMesh = New Mesh(InternalIndicesBackUp.Length \ 3, InternalVertexBackUp.Length, MeshFlags.SystemMemory Or MeshFlags.Use32Bit, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, StrongInternals.CoreReference.DeviceVar)
                    SetVertices(InternalVertexBackUp)
                    SetIndices(InternalIndicesBackUp, Nothing, False)
                    SetAttributeBuffer(InternalAttributes, False)
                    GenerateTangents()
                End If

            End If

        ElseIf objMesh.Disposed = True Then    'The Mesh has been discarded, we need to create a new mesh
            If InternalVertexBackUp Is Nothing Then
                Throw New GeometryException("Geometry can not be modified at this time since is eider disposed or is been modified by anothing process.", New ObjectDisposedException("Internal system mesh has been disposed."))
            Else
                If InternalVertexBackUp.Length = 0 Then
                    Throw New GeometryException("Geometry can not be modified at this time since is eider disposed or is been modified by anothing process.", New ObjectDisposedException("Internal system mesh has been disposed."))
                Else
                    objMesh = New Mesh(InternalIndicesBackUp.Length \ 3, InternalVertexBackUp.Length, MeshFlags.SystemMemory Or MeshFlags.Use32Bit, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, StrongInternals.CoreReference.DeviceVar)
                    SetVertices(InternalVertexBackUp)
                    SetIndices(InternalIndicesBackUp, Nothing, False)
                    SetAttributeBuffer(InternalAttributes, False)
                    GenerateTangents()
                End If
            End If
        Else    'Update Arrays...
            ' Keeping these arrays current is what lets the branches above rebuild a mesh that was
            ' disposed later.
            GetVertices(InternalVertexBackUp)
            GetIndices(InternalIndicesBackUp)
            GetAttributeBuffer(InternalAttributes)
        End If
        'Now that we have the code to re-create a mesh, it is time to update the WriteOnly Mesh.
        Dim Adjacency() As Integer
        Dim flags As MeshFlags
        Dim countf As Integer
        ' DoEvents pumps Windows messages so the pass that holds IsRendering can finish. After
        ' 20000 passes the wait ends with a GeometryException instead of blocking forever.
        If Me.IsRendering = True Then
            Do While Me.IsRendering = True
                System.Windows.Forms.Application.DoEvents()
                countf += 1
                If countf = 20000 Then   'This step prevents the whole system from locking
                    Throw New GeometryException("Geometry can not be modified at this time since is been used for rendering.", New Direct3DXException("Mesh is been use for rendering."))
                End If
            Loop
        End If
        ' The previous render copy is disposed before a new one is made, so only one exists at a
        ' time.
        If WriteOnlyMesh Is Nothing = False Then
            If WriteOnlyMesh.Disposed = False Then WriteOnlyMesh.Dispose()
            WriteOnlyMesh = Nothing
        End If
        'We HAVE TO CREATE a new mesh each time this function is called (no other way to go).
        'Optimize mesh so we can get a valid attribute range table
        Adjacency = objMesh.ConvertPointRepsToAdjacency(New Integer() {})   'We could specify an adjacency buffer if we deside to optimize our triangles - or not to optamize at all.
        ' OptimizeAttributeSort groups faces by attribute id, so GetAttributeTable gives one
        ' contiguous range per subset. The subset bounding methods read Ranges with the same index
        ' as VB.
        objMesh.OptimizeInPlace(MeshFlags.OptimizeAttributeSort, Adjacency)
        Ranges = objMesh.GetAttributeTable()
        Adjacency = Nothing
        'Create a CLONE of your mesh and define the flags to anyting you want...
        If objMesh.Options.Use32Bit = True Then
            ' The device cannot take 32-bit indices. Above MaxPrimitivesAllowed faces, a managed
            ' 32-bit clone is used. Otherwise a WriteOnly clone without Use32Bit is used, which
            ' gives 16-bit indices. A Direct3DXException falls back to the managed 32-bit clone,
            ' and a second failure is rethrown.
            If StrongInternals.CoreReference.CoreCapabilities.MiscellaneousCapabilities.CanUse32BitIndices = False Then
                Try
                    If objMesh.NumberFaces > StrongInternals.CoreReference.CoreCapabilities.PrimitiveCapabilities.MaxPrimitivesAllowed Then
                        flags = MeshFlags.Managed Or MeshFlags.Use32Bit
                    Else
                        flags = MeshFlags.WriteOnly
                    End If
                    WriteOnlyMesh = objMesh.Clone(flags, objMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
                Catch ex As Direct3DXException
                    'This is caused by an out number of faces
                    Try
                        WriteOnlyMesh = objMesh.Clone(MeshFlags.Managed Or MeshFlags.Use32Bit, objMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
                    Catch ex2 As Exception
                        Throw
                    End Try
                End Try
            Else
                ' The device supports 32-bit indices. The code tries a write-only clone first and
                ' adds Managed only when video memory runs out.
                Try
                    flags = MeshFlags.WriteOnly Or MeshFlags.Use32Bit
                    WriteOnlyMesh = objMesh.Clone(flags, objMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)

                Catch ex3 As OutOfVideoMemoryException
                    flags = MeshFlags.Managed Or MeshFlags.WriteOnly Or MeshFlags.Use32Bit
                    WriteOnlyMesh = objMesh.Clone(flags, objMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
                End Try
            End If
        Else
            ' The source is 16-bit, and the same order applies: write-only first, then managed on
            ' OutOfVideoMemoryException.
            Try
                flags = MeshFlags.WriteOnly
                WriteOnlyMesh = objMesh.Clone(flags, objMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
            Catch ex As OutOfVideoMemoryException
                flags = MeshFlags.Managed
                WriteOnlyMesh = objMesh.Clone(flags, objMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
            End Try
        End If
    End Sub

#Region "Generate UV Points"


    ''' <summary>
    ''' Gives each vertex a spherical UV from its direction from the bounding-sphere center: u =
    ''' atan2(x, z)/2π + 0.5 and v = asin(y)/π + 0.5. Example: direction (0,0,1) gives (0.5, 0.5),
    ''' (1,0,0) gives u 0.75, and (0,1,0) gives v 1.0.
    ''' </summary>
    Public Sub SphereUV()
        Dim IndicesBuffer(), counter As Integer
        Dim centVect As Microsoft.DirectX.Vector3 = New Microsoft.DirectX.Vector3
        Dim adjacentVerticesHashTable As System.Collections.ObjectModel.Collection(Of Integer)
        Dim PI2 As Double
        Dim Vertices() As CustomVertex.PositionNormalTextured = Nothing
        Dim i0verts, i1verts, i2verts As Boolean
        Dim indvect(2) As Integer
        Dim pvect1, pvect2, newnorm As Vector3
        Dim pnvect0, pnvect1, pnvect2 As Vector3

        GetIndices(IndicesBuffer)
        GetVertices(Vertices)
        ' Only the center is used; the returned radius is discarded.
        Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingSphere(Vertices, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, centVect)

        ' Records the vertices already given a UV. A vertex shared by several triangles keeps the
        ' value from the first triangle that lists it.
        adjacentVerticesHashTable = New System.Collections.ObjectModel.Collection(Of Integer)
        Try
            'Spheremap...
            PI2 = Math.PI * 2.0
            ' Walks a triangle list three indices at a time, so the index count is expected to be
            ' a multiple of three.
            For counter = 0 To IndicesBuffer.Length - 1 Step 3
                indvect(0) = IndicesBuffer(counter)
                indvect(1) = IndicesBuffer(counter + 1)
                indvect(2) = IndicesBuffer(counter + 2)

                i0verts = adjacentVerticesHashTable.Contains(indvect(0))
                i1verts = adjacentVerticesHashTable.Contains(indvect(1))
                i2verts = adjacentVerticesHashTable.Contains(indvect(2))
                newnorm = Vector3.Normalize(Vertices(indvect(0)).Position - centVect)
                pnvect0 = newnorm
                newnorm.X = Math.Atan2(pnvect0.X, pnvect0.Z) / PI2 + 0.5
                newnorm.Y = Math.Asin(pnvect0.Y) / Math.PI + 0.5
                pvect1 = Vector3.Normalize(Vertices(indvect(1)).Position - centVect)
                pnvect1 = pvect1
                pvect1.X = Math.Atan2(pnvect1.X, pnvect1.Z) / PI2 + 0.5
                pvect1.Y = Math.Asin(pnvect1.Y) / Math.PI + 0.5
                pvect2 = Vector3.Normalize(Vertices(indvect(2)).Position - centVect)
                pnvect2 = pvect2
                pvect2.X = Math.Atan2(pnvect2.X, pnvect2.Z) / PI2 + 0.5
                pvect2.Y = Math.Asin(pnvect2.Y) / Math.PI + 0.5

                If i0verts = False Then
                    Vertices(indvect(0)).Tu = newnorm.X
                    Vertices(indvect(0)).Tv = newnorm.Y
                    adjacentVerticesHashTable.Add(indvect(0))
                End If
                If i1verts = False Then
                    Vertices(indvect(1)).Tu = pvect1.X
                    Vertices(indvect(1)).Tv = pvect1.Y
                    adjacentVerticesHashTable.Add(indvect(1))
                End If
                If i2verts = False Then
                    Vertices(indvect(2)).Tu = pvect2.X
                    Vertices(indvect(2)).Tv = pvect2.Y
                    adjacentVerticesHashTable.Add(indvect(2))
                End If

            Next
            ' If anything above throws, the vertices are not written back and the error is passed
            ' on to the caller.
            SetVertices(Vertices)
        Catch ex As Exception
            Throw
        End Try
        UpdateRenderingMesh()
    End Sub
    ''' <summary>
    ''' Maps each vertex, without using indices, by its angle from the +Y pole (v = angle/π) and its
    ''' angle around Y measured from +Z. Axis2 = (0,1,0) × (0,0,1) = (1,0,0) decides which half gets
    ''' 1 − u. Example: (0,0,1) gives u 0 and v 0.5, (1,0,0) gives u 0.75, (−1,0,0) gives u 0.25,
    ''' and (0,1,0) gives v 0.
    ''' </summary>
    Public Sub SphereUV2()
        Dim pole As Microsoft.DirectX.Vector3 = New Microsoft.DirectX.Vector3(0, 1, 0)
        Dim vAxisOfOrigin As Microsoft.DirectX.Vector3 = New Microsoft.DirectX.Vector3(0, 0, 1)
        Dim Axis2 As Microsoft.DirectX.Vector3 = Vector3.Cross(pole, vAxisOfOrigin)
        Dim centVect As Microsoft.DirectX.Vector3 = New Microsoft.DirectX.Vector3
        Dim VAngle As Double
        Dim VLength As Microsoft.DirectX.Vector3
        Dim FVtexCoordU As Single
        Dim VpointOnSphere As Microsoft.DirectX.Vector3
        Dim Vertices() As CustomVertex.PositionNormalTextured = Nothing
        'Get Vertices and compute center...
        GetVertices(Vertices)
        Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingSphere(Vertices, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, centVect)

        Dim i As Integer
        Try
            'Optimal code performance post operations
            For i = 0 To Vertices.Length - 1
                VpointOnSphere = Vertices(i).Position
                VLength = Microsoft.DirectX.Vector3.Normalize(VpointOnSphere - centVect)
                VAngle = Math.Acos(Microsoft.DirectX.Vector3.Dot(pole, VLength))
                Vertices(i).Tv = VAngle / Math.PI
                ' Near a pole sin(VAngle) approaches zero and the u angle becomes unstable, so u
                ' is fixed at 0.5.
                If Vertices(i).Tv < 0.0005F Or Vertices(i).Tv > 0.99979 Then
                    Vertices(i).Tu = 0.5F
                Else
                    ' The clamp keeps the Acos argument within [−1, 1] against rounding after the
                    ' division by sin.
                    FVtexCoordU = (Math.Acos(Math.Max(Math.Min(Microsoft.DirectX.Vector3.Dot(vAxisOfOrigin, VLength) / (Math.Sin(VAngle)), 1), -1)) / (2 * (Math.PI)))
                    If Microsoft.DirectX.Vector3.Dot(Axis2, VLength) <= 0 Then
                        Vertices(i).Tu = FVtexCoordU
                    Else
                        FVtexCoordU = 1.0F - FVtexCoordU
                        Vertices(i).Tu = FVtexCoordU
                    End If
                End If
            Next i
            SetVertices(Vertices)
        Catch ex As Exception
            Throw
        End Try
        UpdateRenderingMesh()
    End Sub

    ''' <summary>
    ''' Maps each vertex by the asin of its normalized x and y offsets from the box midpoint.
    ''' Example: direction (1,0,0) gives u 1.0 and v 0.5, while (0,0,1) gives (0.5, 0.5). Only UVs
    ''' change, so the bounds are not computed again.
    ''' </summary>
    Public Sub SetConeUV()
        Dim Min As Vector3 = Me.BoundingBox1.Min
        Dim Max As Vector3 = Me.BoundingBox1.Max
        ' The midpoint comes from the stored box, so run ComputeBoundingBox after editing
        ' vertices.
        Dim center As Vector3 = (Max + Min) * 0.5F
        Dim Myverts() As FVFPositionNormalTextured
        GetVertices(Myverts)
        Dim alpha As Integer
        For alpha = 0 To objMesh.NumberVertices - 1
            Dim coord As Vector3 = Myverts(alpha).Position - center
            coord = Vector3.Normalize(coord)
            Myverts(alpha).Tu = (Math.Asin(coord.X) / Math.PI) + 0.5
            Myverts(alpha).Tv = (Math.Asin(coord.Y) / Math.PI) + 0.5
        Next
        SetVertices(Myverts)
        UpdateRenderingMesh()
    End Sub

#End Region

    ''' <summary>
    ''' For each buffer in VB it locks the whole buffer and computes a sphere over
    ''' Ranges(alpha).VertexCount vertices, using objMesh's vertex stride. On a Direct3D error the
    ''' details are shown in message boxes and a default sphere is still added. This keeps the list
    ''' the same length as VB.
    ''' </summary>
    Public Sub ComputeSubsetsBoundingSphere()
        'This function computes the bounding sphere for each subset and it store them on a list
        If VB Is Nothing = False Then
            Dim alpha As Integer
            ' Earlier results are cleared first, so each call leaves one full set. VB and
            ' Ranges must have the same length and order.
            SubsetsBoundingSpheres1.Clear()
            For alpha = 0 To VB.Length - 1
                ' Offset 0 and size 0 lock the entire buffer, with no lock flags.
                Dim strm As GraphicsStream = VB(alpha).Lock(0, 0, 0)
                Dim boundingSp As BoundingSphere
                boundingSp = New BoundingSphere
                Try
                    boundingSp.RadiusVar = Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingSphere(strm, Ranges(alpha).VertexCount, objMesh.NumberBytesPerVertex, boundingSp.CenterVar)
                Catch ex As Direct3DXException
                    MsgBox(ex.ToString)
                    MsgBox(ex.ErrorString)
                End Try
                SubsetsBoundingSpheres1.Add(boundingSp)
                VB(alpha).Unlock()
                strm.Dispose()
            Next
        End If
    End Sub


    ''' <summary>
    ''' Same pattern as the sphere version, but the list is not cleared, so each call appends
    ''' another VB.Length boxes.
    ''' </summary>
    Public Sub ComputeSubsetsBoundingBoxes()
        'Computes the bounding boxes fore the subsets and it adds them to the list
        If VB Is Nothing = False Then
            Dim alpha As Integer
            For alpha = 0 To VB.Length - 1
                Dim strm As GraphicsStream = VB(alpha).Lock(0, 0, 0)
                'Compute the bounding box
                Dim boundbox As BoundingBox
                boundbox = New BoundingBox
                Dim vectorMax As Microsoft.DirectX.Vector3, VectorMin As Microsoft.DirectX.Vector3
                Try
                    Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingBox(strm, Ranges(alpha).VertexCount, objMesh.NumberBytesPerVertex, VectorMin, vectorMax)
                    boundbox.Max = vectorMax
                    boundbox.Min = VectorMin
                    ' ParentMatrix is set only when the computation succeeds; a failed subset
                    ' keeps a default box.
                    boundbox.ParentMatrix = World
                Catch ex As Direct3DXException
                    MsgBox(ex.ToString)
                    MsgBox(ex.ErrorString)
                End Try

                SubsetsBoundingBoxes1.Add(boundbox)
                VB(alpha).Unlock()
                strm.Dispose()
            Next
        End If
    End Sub

    'ComputeBoundingBox: it calculates the bounding box from the vertices of the mesh
    Public Sub ComputeBoundingBox()
        ' Sets both the back copies and the live Min and Max to the raw mesh-space extent. Does
        ' nothing when objMesh is Nothing.
        If objMesh Is Nothing = False Then
            Dim strm As GraphicsStream = objMesh.LockVertexBuffer(LockFlags.ReadOnly)
            Dim vectorMax As Microsoft.DirectX.Vector3, VectorMin As Microsoft.DirectX.Vector3
            Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingBox(strm, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, VectorMin, vectorMax)
            BoundingBox1._MinBack = VectorMin
            BoundingBox1._MaxBack = vectorMax
            BoundingBox1._Min = BoundingBox1._MinBack
            BoundingBox1._Max = BoundingBox1._MaxBack
            objMesh.UnlockVertexBuffer()
            ' The stream is closed and disposed only after the buffer is unlocked.
            strm.Close()
            strm.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing for a null, uncreated or mesh-less geometry. Otherwise it updates that
    ''' geometry's BoundingBox1 the same way as the instance method and returns BoundingBox1.
    ''' </summary>
    Public Shared Function ComputeBoundingBox(ByVal Geometry As Geometry) As BoundingBox
        If Geometry Is Nothing Then Return Nothing
        If Geometry.Created1 = False Then Return Nothing
        If Geometry.objMesh Is Nothing Then Return Nothing
        Dim BoundingBox As BoundingBox

        BoundingBox = New BoundingBox
        Dim strm As GraphicsStream = Geometry.objMesh.LockVertexBuffer(LockFlags.ReadOnly)
        Dim vectorMax As Microsoft.DirectX.Vector3, VectorMin As Microsoft.DirectX.Vector3
        Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingBox(strm, Geometry.objMesh.NumberVertices, Geometry.objMesh.NumberBytesPerVertex, VectorMin, vectorMax)
        Geometry.BoundingBox1._MinBack = VectorMin
        Geometry.BoundingBox1._MaxBack = vectorMax
        Geometry.BoundingBox1._Min = Geometry.BoundingBox1._MinBack
        Geometry.BoundingBox1._Max = Geometry.BoundingBox1._MaxBack
        Geometry.objMesh.UnlockVertexBuffer()
        strm.Close()
        strm.Dispose()
        BoundingBox = Geometry.BoundingBox1
        Return BoundingBox
    End Function



End Class
