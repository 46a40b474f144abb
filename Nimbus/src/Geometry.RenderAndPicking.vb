Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX
Imports System.Drawing
Imports System.Runtime.InteropServices

Partial Public Class Geometry
    Implements IWorldObject

    ''' <summary>
    ''' Computes and returns a boundingsphere from the vertices in the specified geometry.
    ''' </summary>
    ''' <param name="Geometry">The geometry from which to generate a boundingsphere.</param>
    ''' <returns>A boundingsphere with a center positioned at the centroid of the vertices
    '''          with the radius equal to the distance between the centroid and the furthest vertex.</returns>
    ''' <remarks>An invalid Nimbus.Geometry or a geometry with no non-null lower mesh will return a boundingsphere with no values.</remarks>
    Public Shared Function ComputeBoundingSphere(ByVal Geometry As Geometry) As Nimbus.BoundingSphere
        ' A missing geometry, one not yet created, or one without a mesh gives Nothing instead of
        ' an exception.
        If Geometry Is Nothing Then Return Nothing
        If Geometry.Created1 = False Then Return Nothing
        If Geometry.objMesh Is Nothing Then Return Nothing
        Dim TempBoundingSphere As New BoundingSphere
        ' The read-only lock must be released with UnlockVertexBuffer before the mesh is locked or
        ' drawn again.
        Dim VBdata As GraphicsStream = Geometry.objMesh.LockVertexBuffer(LockFlags.ReadOnly)
        Dim v As Microsoft.DirectX.Vector3 = TempBoundingSphere.CenterVar

        ' The stride lets D3DX step over whole vertices and read the position at the start of each
        ' one, whatever the vertex format. The center comes back through v, which is an out
        ' argument, so its initial value is unused. Example: vertices (0,0,0) and (2,0,0) give
        ' center (1,0,0) and radius 1.
        TempBoundingSphere.RadiusVar = Direct3D.Geometry.ComputeBoundingSphere(VBdata, Geometry.objMesh.NumberVertices, Geometry.objMesh.NumberBytesPerVertex, v)
        TempBoundingSphere.CenterVar = CType(v, Nimbus.Vector3)
        TempBoundingSphere.centerback = TempBoundingSphere.CenterVar

        Geometry.objMesh.UnlockVertexBuffer()

        'Cleanup Graphics Stream
        VBdata.Dispose()
        VBdata = Nothing

        Return TempBoundingSphere
    End Function
    ''' <summary>
    ''' Computes a bounding sphere object using this geometry's vertex data.
    ''' </summary>
    Public Sub ComputeBoundingSphere()
        If objMesh Is Nothing Then Exit Sub

        Dim VBdata As GraphicsStream = objMesh.LockVertexBuffer(LockFlags.ReadOnly)
        Dim v As Microsoft.DirectX.Vector3 = BoundingSphere1.CenterVar


        BoundingSphere1.RadiusVar = Direct3D.Geometry.ComputeBoundingSphere(VBdata, objMesh.NumberVertices, objMesh.NumberBytesPerVertex, v)
        BoundingSphere1.CenterVar = CType(v, Nimbus.Vector3)
        BoundingSphere1.centerback = BoundingSphere1.CenterVar

        objMesh.UnlockVertexBuffer()

        'Cleanup Graphics Stream
        VBdata.Dispose()
        VBdata = Nothing
        ' Only this instance overload sets meshgottransform. The shared overload leaves the
        ' geometry's fields untouched.
        meshgottransform = True
    End Sub
    ''' <summary>
    ''' Returns the material ID number for the subset specified by an integer value.
    ''' </summary>
    ''' <param name="SubsetID">The number of the subset to query.</param>
    ''' <returns>Material ID number used by the Nimbus.MaterialCollection class.</returns>
    Public Function GetSubsetMaterialID(ByVal SubsetID As Integer) As Integer
        ' SubsetID must be from 0 to Ranges.Length - 1. Any other value throws
        ' IndexOutOfRangeException.
        Return Ranges(SubsetID).AttributeId
    End Function
    ''' <summary>
    ''' Draws the subset of this geometry specified by an integer value.
    ''' </summary>
    ''' <param name="SubsetID">Value specifying the subset number in this geometry to be rendered.</param>
    ''' <param name="UseMaterial">Determines if material behavior will be used when rendering this subset.</param>
    Public Overridable Sub Render(ByVal SubsetID As Integer, Optional ByVal UseMaterial As Boolean = True)
        Me.Drawing = True
        If UseMaterial Then
            ' The subset number and the material index differ. The attribute ID from Ranges
            ' selects the material, so Mat1 needs an entry for every attribute ID in the mesh.
            Dim Index As Integer = Ranges(SubsetID).AttributeId
            With Mat1(Index)
                If .EffectEnabled = True Then
                    'set device states to effect settings
                    If .UseMaterialRenderState Then .RenderState1.ApplyStage()
                    ' A TextureReference of 0 or more borrows the texture of that Mat1 entry, and
                    ' -1 means the material's own texture is used.
                    If (.TextureReference > -1) Then
                        'Set Render Texture from Collection
                        If Mat1(.TextureReference).Texture Is Nothing = False Then
                            If Mat1(.TextureReference).Texture1.Created = True Then
                                Mat1(.TextureReference).Texture1.Render()
                            Else
                                ' Clearing stage 0 keeps the texture of the previously drawn
                                ' subset from showing on this one.
                                CoreReference.Texture(0) = Nothing
                            End If
                        Else
                            CoreReference.Texture(0) = Nothing
                        End If
                    Else
                        If Not (.Texture Is Nothing) Then
                            If .Texture1.Created = True Then
                                .Texture1.Render()
                            Else
                                CoreReference.Texture(0) = Nothing
                            End If
                        Else : CoreReference.Texture(0) = Nothing
                        End If
                    End If
                    CoreReference.Material = .BaseMaterial1
                    Try
                        Dim iPass, MaxPass As Integer
                        'Start drawing.
                        MaxPass = .Effect.Begin(FX.None)
                        For iPass = 0 To MaxPass - 1
                            If (.Effect.BeginPass(iPass, True) = -1) Then
                                Me.WriteOnlyMesh.DrawSubset(SubsetID)
                                .Effect.EndPass()
                            End If
                        Next
                    Catch EffectError As Direct3D.Direct3DXException
                        'Don't Halt the program on an effect error, give the debugger a notice 
                        ':) and turn off the effect.
                        System.Diagnostics.Debugger.Log(1, "Effect Error", "The Effect associated with this material returned an error. Effect will be turned off in order to avoid this error." & vbNewLine)
                        System.Diagnostics.Debugger.Log(1, "Effect Error", "Returned Error Description: " & EffectError.ToString)
                        ' This flag stays off on the material, so later calls take the non-effect
                        ' branches. The subset may not be drawn on the call that failed.
                        .EffectEnabled = False
                    Catch EffectCallError As Direct3D.InvalidCallException
                        'Exact same situation as the Direct3D.Direct3DXException just designed to handle 
                        'different laypeople.. ;) Microsoft also handles their errors differently.
                        System.Diagnostics.Debugger.Log(1, "Effect Error", "The Effect associated with this material returned an error. Effect will be turned off in order to avoid this error." & vbNewLine)
                        System.Diagnostics.Debugger.Log(1, "Effect Error", "Returned Error Description: " & EffectCallError.ToString)
                        .EffectEnabled = False
                    Finally
                        ' End sits in Finally so the saved state is restored after a caught effect
                        ' error too.
                        .Effect.End(False)
                    End Try
                Else
                    If .ContainsTransparency = True Then
                        If .UseMaterialRenderState = True Then
                            'Apply the Material's RS
                            .RenderState.ApplyStage()
                            'Set this material properties
                            CoreReference.Direct3DDevice.Material = CType(.BaseMaterial1, Direct3D.Material)
                            If (.TextureReference > -1) Then
                                'Set Render Texture from Collection
                                If Not (Mat1(.TextureReference).Texture Is Nothing) Then
                                    If Mat1(.TextureReference).Texture1.Created Then
                                        Mat1(.TextureReference).Texture1.Render()
                                    Else
                                        CoreReference.ResourceManager1.UnuseStageTexture(0)
                                    End If
                                Else
                                    CoreReference.ResourceManager1.UnuseStageTexture(0)
                                End If
                            Else
                                If (.Texture1 IsNot Nothing) Then
                                    If .Texture1.Created = True Then
                                        .Texture1.Render()
                                    Else
                                        CoreReference.ResourceManager1.UnuseStageTexture(0)
                                    End If
                                Else
                                    CoreReference.ResourceManager1.UnuseStageTexture(0)
                                End If
                            End If
                            Me.WriteOnlyMesh.DrawSubset(SubsetID)
                        Else

                            ' This is standard alpha blending: result = source * alpha +
                            ' destination * (1 - alpha). Example: alpha 0.25, source 1.0,
                            ' destination 0.0 gives 0.25.
                            CoreReference.RenderManager.AlphaBlendEnable = True
                            CoreReference.RenderManager.SourceBlend = Blend.SourceAlpha
                            CoreReference.RenderManager.DestinationBlend = Blend.InvSourceAlpha
                            CoreReference.Material = .BaseMaterial1
                            If (.TextureReference > -1) Then
                                'Set Render Texture from Collection
                                If Not (Mat1(.TextureReference).Texture1 Is Nothing) Then
                                    If Mat1(.TextureReference).Texture1.Created Then
                                        Mat1(.TextureReference).Texture1.Render()
                                    Else
                                        CoreReference.ResourceManager1.UnuseStageTexture(0)
                                    End If
                                Else
                                    CoreReference.ResourceManager1.UnuseStageTexture(0)
                                End If
                            Else
                                If (.Texture1 IsNot Nothing) Then
                                    If .Texture1.Created = True Then
                                        .Texture1.Render()
                                    Else
                                        CoreReference.ResourceManager1.UnuseStageTexture(0)
                                    End If
                                Else
                                    CoreReference.ResourceManager1.UnuseStageTexture(0)
                                End If
                            End If
                            Me.WriteOnlyMesh.DrawSubset(SubsetID)
                            ' Blending is switched off again so later opaque draws are not
                            ' blended. The render state branch above leaves the blend states as
                            ' the material set them.
                            CoreReference.RenderManager.AlphaBlendEnable = False
                        End If
                    Else
                        'Apply Material's RS
                        If .UseMaterialRenderState = True Then
                            ' When the material has no render state of its own, blending is turned
                            ' off so a previous transparent draw does not carry over.
                            .RenderState.ApplyStage()
                        Else : CoreReference.RenderManager.AlphaBlendEnable = False
                        End If

                        'Set this material's properties
                        CoreReference.Direct3DDevice.Material = CType(.BaseMaterial1, Direct3D.Material)
                        If (.TextureReference > -1) Then
                            'Set Render Texture from Collection
                            If Not (Mat1(.TextureReference).Texture1 Is Nothing) Then
                                If Mat1(.TextureReference).Texture1.Created Then
                                    Mat1(.TextureReference).Texture1.Render()
                                Else
                                    CoreReference.ResourceManager1.UnuseStageTexture(0)
                                End If
                            Else
                                CoreReference.ResourceManager1.UnuseStageTexture(0)
                            End If
                        Else
                            If Not (.Texture1 Is Nothing) Then
                                If .Texture1.Created = True Then
                                    .Texture1.Render()
                                Else
                                    CoreReference.ResourceManager1.UnuseStageTexture(0)
                                End If
                            Else : CoreReference.ResourceManager1.UnuseStageTexture(0)
                            End If
                        End If

                        Me.WriteOnlyMesh.DrawSubset(SubsetID)
                    End If
                End If
            End With
        Else
            'Faster w/o the material
            Try
                ' A NullReferenceException here rebuilds the rendering mesh through
                ' UpdateRenderingMesh. The subset is not drawn on this call and is drawn from the
                ' next call on.
                Me.WriteOnlyMesh.DrawSubset(SubsetID)
            Catch NullAttributeBuffer As NullReferenceException
                UpdateRenderingMesh()
            End Try
        End If
        Me.Drawing = False
    End Sub
    ''' <summary>
    ''' Draws this mesh along with the materials associated with it.
    ''' </summary>
    ''' <remarks>This function expects the caller to set the RenderState and TextureState before calling it.</remarks>
    Public Overridable Sub Render()
        Me.Drawing = True
        If Me.Visible1 = True Then

            ' The world matrix is set once and applies to every subset drawn below.
            CoreReference.World = Me.World
            ' The loop runs once per attribute, so Mat1 and Ranges must hold at least
            ' NumberAttributes entries.
            If Me.objMesh.NumberAttributes > 0 Then 'We have attributes adjust accordingly
                For Subset As Integer = 0 To Me.objMesh.NumberAttributes - 1

                    CoreReference.Direct3DDevice.Material = CType(Mat1(Ranges(Subset).AttributeId).BaseMaterial1, Microsoft.DirectX.Direct3D.Material)
                    If (Mat1(Ranges(Subset).AttributeId).TextureReference > -1) Then
                        'Set Render Texture from Collection
                        If (Mat1(Mat1(Ranges(Subset).AttributeId).TextureReference).Texture1) Is Nothing Then
                            'Texture is Nothing so Unuse the stage
                            CoreReference.ResourceManager1.UnuseStageTexture(0)
                        ElseIf (Mat1(Mat1(Ranges(Subset).AttributeId).TextureReference).Texture1.Created) Then
                            Mat1(Mat1(Ranges(Subset).AttributeId).TextureReference).Texture1.Render()
                        Else 'Texture was found but did not exist as a direct3d texture so Unuse the stage
                            CoreReference.ResourceManager1.UnuseStageTexture(0)
                        End If
                    Else
                        If (Mat1(Ranges(Subset).AttributeId).Texture1) Is Nothing Then
                            'Texture is Nothing so Unuse the stage
                            CoreReference.ResourceManager1.UnuseStageTexture(0)
                        ElseIf (Mat1(Ranges(Subset).AttributeId).Texture1.Created) Then
                            Mat1(Ranges(Subset).AttributeId).Texture1.Render()
                        Else
                            CoreReference.ResourceManager1.UnuseStageTexture(0)
                        End If
                    End If
                    If (Mat1(Ranges(Subset).AttributeId).UseMaterialRenderState) Then
                        Mat1(Ranges(Subset).AttributeId).RenderState.ApplyStage()
                    End If
                    Me.WriteOnlyMesh.DrawSubset(Ranges(Subset).AttributeId)
                Next
            Else 'This should never occur because  Keeping thgings organised means setting up everything possible
                ' This branch requires Mat1 to have at least one element.
                CoreReference.Direct3DDevice.Material = CType(Mat1(0).BaseMaterial1, Microsoft.DirectX.Direct3D.Material)
                If (Mat1(0).UseMaterialRenderState) Then
                    Mat1(0).RenderState.ApplyStage()
                End If
                If Not (Mat1(0).Texture1 Is Nothing) Then
                    'Set Render Texture from Collection
                    If Mat1(0).Texture1.Created = True Then
                        Mat1(0).Texture1.Render()
                    Else
                        CoreReference.ResourceManager1.UnuseStageTexture(0)
                    End If
                Else
                    CoreReference.ResourceManager1.UnuseStageTexture(0)
                End If
                Me.WriteOnlyMesh.DrawSubset(0)
            End If
        End If
        ' Stage 0 is cleared even when the geometry is hidden, so the next object never inherits
        ' this geometry's texture.
        CoreReference.ResourceManager1.UnuseStageTexture(0)
        Me.Drawing = False
    End Sub
    ''' <summary>
    ''' Returns a boolean value indicating if the rectangle supplied has intersected one ore more vertices.
    ''' </summary>
    ''' <param name="MouseRect">The rectangle that will intersect vertices.</param>
    ''' <param name="IntersectedVertices">List containing the vertices that intersected the rectangle.</param>
    ''' <param name="IntersectedIndices">Parallel indices with the VertexBuffer that contains the
    ''' intersected Vertices.</param>
    Public Function IsVertexInRectangle( _
                    ByVal MouseRect As Rectangle, _
                    ByRef IntersectedVertices As System.Collections.Generic.List(Of Direct3D.CustomVertex.PositionNormal), _
                    ByVal IntersectedIndices As System.Collections.Generic.List(Of Integer)) As Boolean
        Dim v As New Direct3D.Viewport
        Dim result As Integer
        Dim IsIntersecting As Boolean

        v = CoreReference.Direct3DDevice.Viewport

        Dim ProjectionMatrix As Matrix = CoreReference.Projection
        Dim ViewMatrix As Matrix = CoreReference.View
        Dim Vertices() As FVFPositionNormalTextured = Nothing
        GetVertices(Vertices)
        For result = 0 To Vertices.Length - 1
            Dim v2d As Microsoft.DirectX.Vector3 = Vertices(result).Position
            ' Project returns pixel coordinates within the viewport. The Z it returns is depth and
            ' is not tested.
            v2d = Microsoft.DirectX.Vector3.Project(v2d, v, ProjectionMatrix, ViewMatrix, Me.World)
            ' Rectangle.Contains takes integers, so the projected Single coordinates are rounded
            ' first. Right and bottom edges are excluded. Example: a rectangle at (10,10) of size
            ' 5x5 accepts X from 10 to 14, so a projected X of 14.6 rounds to 15 and misses.
            If MouseRect.Contains(v2d.X, v2d.Y) Then
                IsIntersecting = True
                ' Both lists are only appended to, never cleared, so results from earlier calls
                ' remain. The caller must pass non-null lists. Each index is the vertex's position
                ' in the array from GetVertices.
                IntersectedVertices.Add(New Direct3D.CustomVertex.PositionNormal(Vertices(result).Position, Vertices(result).Normal))
                IntersectedIndices.Add(result)
            End If
        Next
        If IsIntersecting Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Returns a boolean value indicating if the specified 2D vector touches the BoundingBox of this geometry.
    ''' </summary>
    ''' <param name="e">The 2D vector in screen coordinates to test.</param>
    Public Function MouseIntersectBoundingBox(ByVal e As System.Drawing.Point) As Boolean
        Dim mstart, mend As Microsoft.DirectX.Vector3

        'Translate get the 3D locale of the two mouse points (far and near plane)
        mstart = New Microsoft.DirectX.Vector3(e.X, e.Y, 0)
        mend = New Microsoft.DirectX.Vector3(e.X, e.Y, 1)

        'Unproject both points to world coordinates
        mstart.Unproject(CoreReference.Direct3DDevice.Viewport, CoreReference.Projection, CoreReference.View, Microsoft.DirectX.Matrix.Translation(xyzloc))
        ' The world used here is only a translation by xyzloc. Any rotation or scale of the
        ' geometry is ignored, and the box is tested in its unmoved, unrotated space.
        mend.Unproject(CoreReference.Direct3DDevice.Viewport, CoreReference.Projection, CoreReference.View, Microsoft.DirectX.Matrix.Translation(xyzloc))

        'Convert the vector orientation to this objects relative space
        mend.Subtract(mstart)

        If Direct3D.Geometry.BoxBoundProbe(BoundingBox1._Min, BoundingBox1._Max, mstart, mend) = True Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Returns a boolean value indicating if a ray passed has intersected this geometry's lowest level mesh.
    ''' </summary>
    ''' <param name="RayStart">The starting point of the ray.</param>
    ''' <param name="RayEnd">The endpoint of the ray where this geometry should be used to reference a
    ''' direction.</param>
    Public Function RayIntersectsGeometry( _
                    ByVal RayStart As Vector3, _
                    ByVal RayEnd As Vector3) As Boolean
        Dim intinfo As IntersectInformation
        ' Mesh.Intersect reads its second argument as a direction, so RayEnd is treated as a
        ' direction vector here. objMesh must not be Nothing.
        If Me.objMesh.Intersect(RayStart, RayEnd, intinfo) = True Then
            Return True
        Else : Return False
        End If
    End Function
    ''' <summary>
    ''' Returns a boolean value indicating if the specified vector sent from the mouse has intersected
    ''' this geometry's lowest level mesh.
    ''' </summary>
    ''' <param name="MousePos">2D value of the coordinates of the mouses pointer along the screen.</param>
    ''' <param name="core">Object containing a render target and view/world/projection matrices.</param>
    Public Function MouseIntersectsGeometry(ByVal MousePos As Vector3, ByVal core As Core) As Boolean
        Dim IntersectInfo As New IntersectInformation
        Dim v As Direct3D.Viewport = CoreReference.Direct3DDevice.Viewport
        Dim DxProjection, DxView As Microsoft.DirectX.Matrix
        Dim TestVec1, TestVec2 As Microsoft.DirectX.Vector3 'This is the real test.

        DxProjection = core.Projection
        DxView = core.View

        'Tansform the Test vector to W coordinates
        TestVec1 = MousePos : TestVec1.Z = 0.0F
        ' Unprojecting with LocalWorld brings the mouse points into the mesh's model space.
        ' Mesh.Intersect tests untransformed vertices.
        TestVec1 = Microsoft.DirectX.Vector3.Unproject(TestVec1, v, DxProjection, DxView, LocalWorld)
        TestVec2 = MousePos : TestVec2.Z = 1.0F
        TestVec2 = Microsoft.DirectX.Vector3.Unproject(TestVec2, v, DxProjection, DxView, LocalWorld)
        'Finally perform the test.
        If objMesh Is Nothing = False Then
            Return Me.objMesh.Intersect(TestVec1, Microsoft.DirectX.Vector3.Subtract(TestVec2, TestVec1), IntersectInfo)
        Else
            Return False
        End If
    End Function
    Public Function MouseIntersectsGeometry(ByVal MousePos As Vector3, ByVal World As Matrix, ByVal core As Core) As Boolean
        Dim IntersectInfo As New IntersectInformation
        Dim v As Direct3D.Viewport = CoreReference.Direct3DDevice.Viewport
        Dim DxProjection, DxView As Matrix
        Dim TestVec1, TestVec2 As Vector3 'This is the real test.

        DxProjection = core.Projection
        DxView = core.View

        'Tansform the Test vector to W coordinates
        TestVec1 = MousePos : TestVec1.Z = 0.0F
        TestVec1 = Microsoft.DirectX.Vector3.Unproject(TestVec1, v, DxProjection, DxView, World)
        TestVec2 = MousePos : TestVec2.Z = 1.0F
        TestVec2 = Microsoft.DirectX.Vector3.Unproject(TestVec2, v, DxProjection, DxView, World)
        'Finally perform the test.
        If objMesh Is Nothing = False Then
            Return Me.objMesh.Intersect(TestVec1, Microsoft.DirectX.Vector3.Subtract(TestVec2, TestVec1), IntersectInfo)
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns a boolean value indicating if the geometry supplied has collided with the one specified.
    ''' </summary>
    ''' <param name="Object">The geometry to use as the testing body.</param>
    ''' <param name="MousePos">2D value of the coordinates of the mouses pointer along the screen.</param>
    Public Shared Function MouseIntersectsGeometry( _
                           ByVal [Object] As Geometry, _
                           ByVal MousePos As Vector3) As Boolean
        Dim IntersectInfo As IntersectInformation
        Dim v As Direct3D.Viewport = CoreReference.Direct3DDevice.Viewport
        Dim DxWorld, DxProjection, DxView As Matrix
        ' This uses the device's current world matrix. Render sets it to the drawn geometry's
        ' World, so call this right after that geometry has been drawn.
        DxWorld = CoreReference.World
        DxProjection = CoreReference.Projection
        DxView = CoreReference.View

        Dim TestVec1, TestVec2, LookAtVec As Microsoft.DirectX.Vector3 'This is the real test.

        'Tansform the Test vector to M coordinates
        MousePos.Z = 0.0F
        TestVec1 = Microsoft.DirectX.Vector3.Unproject(MousePos, v, DxProjection, DxView, DxWorld)
        MousePos.Z = 1.0F
        TestVec2 = Microsoft.DirectX.Vector3.Unproject(MousePos, v, DxProjection, DxView, DxWorld)
        ' Mesh.Intersect takes a start point and a direction, so the far point minus the near
        ' point gives the direction.
        LookAtVec = Microsoft.DirectX.Vector3.Subtract(TestVec2, TestVec1)
        'Finally perform the test.
        If IsNothing([Object]) Then Return False
        Return [Object].objMesh.Intersect(TestVec1, LookAtVec, IntersectInfo)
    End Function
    ''' <summary>
    ''' Returns a boolean value indicating if the Geometry supplied has collided with the one specified.
    ''' </summary>
    ''' <param name="Object">The geometry to use as the testing body.</param>
    ''' <param name="MousePos">2D value of the coordinates of the mouses pointer along the screen.</param>
    ''' <param name="CloseHit">Intersection information object.</param>
    ''' <param name="AllHits">Array of intersection information object.</param>
    Public Shared Function MouseIntersectsGeometry( _
                           ByVal [Object] As Geometry, _
                           ByVal MousePos As Vector3, _
                           ByRef CloseHit As IntersectInformation, _
                           ByRef AllHits() As IntersectInformation) As Boolean
        Dim v As Direct3D.Viewport = CoreReference.Direct3DDevice.Viewport
        Dim DxWorld, DxProjection, DxView As Matrix
        DxWorld = CoreReference.World
        DxProjection = CoreReference.Projection
        DxView = CoreReference.View

        Dim TestVec1, TestVec2, LookAtVec As Microsoft.DirectX.Vector3 'This is the real test.

        'Tansform the Test vector to M coordinates
        MousePos.Z = 0.0F
        TestVec1 = Microsoft.DirectX.Vector3.Unproject(MousePos, v, DxProjection, DxView, DxWorld)
        MousePos.Z = 1.0F
        TestVec2 = Microsoft.DirectX.Vector3.Unproject(MousePos, v, DxProjection, DxView, DxWorld)
        LookAtVec = Microsoft.DirectX.Vector3.Subtract(TestVec2, TestVec1)
        'Finally perform the test.
        If IsNothing([Object]) Then Return False
        ' CloseHit receives the nearest hit, and AllHits receives every hit along the ray.
        Return [Object].objMesh.Intersect(TestVec1, LookAtVec, CloseHit, AllHits)
    End Function
    ''' <summary>
    ''' Returns a boolean value indicating if the geometry supplied has collided with the one specified by a subset.
    ''' </summary>
    ''' <param name="Object">The geometry to use as the testing body.</param>
    ''' <param name="SubsetId">The subset of the Object mesh to use as the testing body.</param>
    ''' <param name="Core">Object containing a render target and view/world/projection matrices.</param>
    ''' <param name="MousePos">2D value of the coordinates of the mouses pointer along the screen.</param>
    ''' <param name="CloseHit">Intersection information object.</param>
    ''' <param name="AllHits">Array of intersection information object.</param>
    Public Shared Function MouseIntersectsGeometrySubset( _
                            ByVal [Object] As Geometry, _
                            ByVal SubsetId As Integer, _
                            ByVal Core As Core, _
                            ByVal MousePos As Vector3, _
                            ByRef CloseHit As IntersectInformation, _
                            ByRef AllHits() As IntersectInformation) As Boolean
        Dim v As Direct3D.Viewport = CoreReference.Direct3DDevice.Viewport
        Dim DxProjection, DxView, LocalWorld As Microsoft.DirectX.Matrix
        DxProjection = Core.Projection
        DxView = Core.View
        If IsNothing([Object]) Then Return False
        LocalWorld = [Object].World
        Dim TestBegin, TestEnd As Microsoft.DirectX.Vector3 'This is the real test.

        'Tansform the Test vector to M coordinates
        TestBegin = CType(MousePos, Microsoft.DirectX.Vector3) : TestBegin.Z = 0.0F
        TestBegin = Microsoft.DirectX.Vector3.Unproject(TestBegin, v, DxProjection, DxView, LocalWorld)
        TestEnd = CType(MousePos, Microsoft.DirectX.Vector3) : TestEnd.Z = 1.0F
        TestEnd = Microsoft.DirectX.Vector3.Unproject(TestEnd, v, DxProjection, DxView, LocalWorld)
        'Finally perform the test.
        If IsNothing([Object]) Then Return False 'Prevents an exception on the next line.
        If [Object].objMesh.NumberAttributes < 0 Then
            Dim AdjacencyBuffer() As Integer = [Object].objMesh.ConvertPointRepsToAdjacency(New Integer() {})
            Try
                [Object].objMesh.OptimizeInPlace(MeshFlags.OptimizeAttributeSort, AdjacencyBuffer)
            Catch Ex As Exception
                'We Have to cannibalize this exception....
            End Try
        End If
        Return [Object].objMesh.IntersectSubset(SubsetId, TestBegin, Microsoft.DirectX.Vector3.Subtract(TestEnd, TestBegin), CloseHit, AllHits)
    End Function
    ''' <summary>
    ''' Returns a boolean value indicating if the specified vector sent from the mouse has intersected
    ''' this geometry's lowest level mesh subset.
    ''' </summary>
    ''' <param name="vIn">2D value of the coordinates of the mouses pointer along the screen.</param>
    ''' <param name="SubsetIndex">Value determining which geometry to test against.</param>
    Public Function MouseIntersectsGeometrySubset(ByVal SubsetIndex As Integer, ByVal vIn As Point) As Boolean
        Dim ip As IntersectInformation
        Dim View, World As Matrix
        Dim Proj As Matrix = CoreReference.Projection
        Dim vNear, rayS, rayD As Microsoft.DirectX.Vector3

        ' Builds the pick ray in view space. The pixel is mapped to -1..1 and divided by the
        ' projection scale. Example: a back buffer 800 wide and X = 600 gives 2*600/800 - 1 = 0.5,
        ' then 0.5 / M11. The back buffer size is used, not the viewport, so the viewport is
        ' assumed to cover the whole back buffer.
        rayD.X = (((2.0F * vIn.X) / CoreReference.Direct3DDevice.PresentationParameters.BackBufferWidth) - 1) / Proj.M11
        ' Y is negated because screen Y grows downward while view space Y grows upward.
        rayD.Y = -(((2.0F * vIn.Y) / CoreReference.Direct3DDevice.PresentationParameters.BackBufferHeight) - 1) / Proj.M22
        ' With Z = 1 the direction points forward along +Z, the viewing direction of the usual
        ' left-handed Direct3D camera.
        rayD.Z = 1.0F

        View = CoreReference.View
        ' This is the device's current world matrix, not this geometry's World, so the result
        ' depends on whichever world was set last.
        World = CoreReference.World
        Dim mV As Matrix
        mV = World * View
        ' The inverse of World * View maps view space back into the mesh's model space, where
        ' IntersectSubset tests the vertices.
        mV.Invert()

        ' Only the upper 3x3 part of the inverse is applied, because a direction must not pick up
        ' the translation.
        vNear.X = (rayD.X * mV.M11) + (rayD.Y * mV.M21) + (rayD.Z * mV.M31)
        vNear.Y = (rayD.X * mV.M12) + (rayD.Y * mV.M22) + (rayD.Z * mV.M32)
        vNear.Z = (rayD.X * mV.M13) + (rayD.Y * mV.M23) + (rayD.Z * mV.M33)

        ' The translation row of the inverse is where the view space origin, the eye, lands in
        ' model space. That point is the ray's start.
        rayS.X = mV.M41
        rayS.Y = mV.M42
        rayS.Z = mV.M43

        Return Me.objMesh.IntersectSubset(SubsetIndex, rayS, vNear, ip)

    End Function
    ''' <summary>
    ''' Returns a boolean value indicating if the specified vector sent from the mouse has intersected
    ''' this geometry's lowest level mesh subset.
    ''' </summary>
    ''' <param name="vIn">2D value of the coordinates of the mouses pointer along the screen.</param>
    ''' <param name="SubsetIndex">Value determining which geometry to test against.</param>
    Public Shared Function MouseIntersectsGeometrySubset(ByVal SubsetIndex As Integer, ByVal [Object] As Geometry, ByVal vIn As Point) As Boolean
        Dim ip As IntersectInformation
        Dim View, World As Matrix
        Dim Proj As Matrix = CoreReference.Projection
        Dim vNear, rayS, rayD As Microsoft.DirectX.Vector3

        rayD.X = (((2.0F * vIn.X) / CoreReference.Direct3DDevice.PresentationParameters.BackBufferWidth) - 1) / Proj.M11
        rayD.Y = -(((2.0F * vIn.Y) / CoreReference.Direct3DDevice.PresentationParameters.BackBufferHeight) - 1) / Proj.M22
        rayD.Z = 1.0F

        View = CoreReference.View
        ' The world matrix comes from the device, not from [Object].World, so [Object]'s own
        ' placement is used only if it was the last world set.
        World = CoreReference.World
        Dim mV As Matrix
        mV = World * View
        mV.Invert()

        vNear.X = (rayD.X * mV.M11) + (rayD.Y * mV.M21) + (rayD.Z * mV.M31)
        vNear.Y = (rayD.X * mV.M12) + (rayD.Y * mV.M22) + (rayD.Z * mV.M32)
        vNear.Z = (rayD.X * mV.M13) + (rayD.Y * mV.M23) + (rayD.Z * mV.M33)

        rayS.X = mV.M41
        rayS.Y = mV.M42
        rayS.Z = mV.M43
        Return [Object].objMesh.IntersectSubset(SubsetIndex, rayS, vNear, ip)
    End Function
    ''' <summary>
    ''' Returns a boolean value indicating the geometry supplied has collided using spherical bounding information.
    ''' </summary>
    ''' <param name="CollidingObject">IPhysics interface containing spherical bounding information to test.</param>
    ''' <remarks>If you need to determine the BoundingSphere of this object, call the ComputeBoundingSphere Function.</remarks>
    Public Function SphereCollisionTest(ByVal CollidingObject As IPhysics) As Boolean
        Dim DisOfCenters As Double
        Dim SumRadii As Double
        ' Distance is measured between the two positions, while the radii come from the bounding
        ' spheres. ComputeBoundingSphere must have run first, or this geometry's radius is
        ' whatever BoundingSphere1 holds.
        DisOfCenters = Microsoft.DirectX.Vector3.Length(Microsoft.DirectX.Vector3.Subtract(Me.Position, CType(CollidingObject.Position, Microsoft.DirectX.Vector3)))
        SumRadii = (Me.BoundingSphere1.RadiusVar + CollidingObject.BoundingSphere.RadiusVar)
        ' The test is strict, so spheres that just touch do not collide. Example: positions 5
        ' apart with radii 2 and 3 give a sum of 5, which returns False.
        If DisOfCenters < SumRadii Then Return True
        Return False
    End Function
    ''' <summary>
    ''' Returns a boolean value indicating if the position sent returns as a collision with the position
    ''' of this geometry.
    ''' </summary>
    ''' <param name="Position1">This vector is collided with the Position2 vector.</param>
    ''' <param name="Position2">This vector collides with the Position2 vector.</param>
    ''' <param name="Epsilon">The threshold in which the two points can equal each other.</param>
    Public Shared Function VectorCollisionTest(ByVal Position1 As Vector3, ByVal Position2 As Vector3, Optional ByVal Epsilon As Single = 0.0002F) As Boolean
        Dim DisOfCenters As Single
        DisOfCenters = Microsoft.DirectX.Vector3.Length(Microsoft.DirectX.Vector3.Subtract(Position1, Position2))
        ' A distance equal to Epsilon still counts as a hit. Example: points 0.0002 apart with the
        ' default Epsilon return True. With Epsilon 0 only identical points match, and a negative
        ' Epsilon never matches.
        If DisOfCenters > Epsilon Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Returns a boolean value indicating if the position sent returns as a collision with the position
    ''' of this geometry.
    ''' </summary>
    ''' <param name="Position">This vector is collided with the position vector.</param>
    ''' <param name="Epsilon">The threshold in which the two points can equal each other.</param>
    Public Function VectorCollisionTest(ByVal Position As Vector3, Optional ByVal Epsilon As Single = 0.0002F) As Boolean
        Dim DisOfCenters As Single
        ' This compares against xyzloc, the geometry's stored location.
        DisOfCenters = Microsoft.DirectX.Vector3.Length(Microsoft.DirectX.Vector3.Subtract(xyzloc, Position))
        If DisOfCenters > Epsilon Then Return False
        Return True
    End Function
    ''' <summary>
    ''' Returns a boolean value indicating if a triangle has been intersected along a ray test.
    ''' </summary>
    ''' <param name="TriVec1">Vertex positioned in world space containing a vector for the triangle.</param>
    ''' <param name="TriVec2">Vertex positioned in world space containing a vector for the triangle.</param>
    ''' <param name="TriVec3">Vertex positioned in world space containing a vector for the triangle.</param>
    ''' <param name="RayPos">Position to send the ray normally the mouse.</param>
    ''' <param name="RayDir">Vector to test against.</param>
    ''' <param name="IntersectionInformation">Information about triangles that were intersected.</param>
    Public Shared Function IntersectTriangle( _
                            ByVal TriVec1 As Vector3, _
                            ByVal TriVec2 As Vector3, _
                            ByVal TriVec3 As Vector3, _
                            ByVal RayPos As Vector3, _
                            ByVal RayDir As Vector3, _
                            ByRef IntersectionInformation As IntersectInformation) As Boolean
        ' RayDir is a direction, not an end point. On a hit, IntersectionInformation carries the
        ' distance and barycentric coordinates reported by D3DX.
        Return Direct3D.Geometry.IntersectTri(TriVec1, TriVec2, TriVec3, RayPos, RayDir, IntersectionInformation)
    End Function
    ''' <summary>
    ''' Returns a boolean value indicating if one or more vertices have been intersected based on an Epsilon value.
    ''' </summary>
    ''' <param name="MousePos">Vector of the mouse.</param>
    ''' <param name="IntersectedVertices">List containing the vertices that intersected the mouse point.</param>
    ''' <param name="IntersectedIndices">Parallel indices with the VertexBuffer that contains the
    ''' intersected Vertices.</param>
    ''' <param name="PointSize">Threshold between the mouse pointer and the vertices in the screen coordinates.</param>
    Public Function MouseIntersectVertex( _
                            ByVal MousePos As Vector3, _
                            ByRef IntersectedVertices As System.Collections.Generic.List(Of Vector3), _
                            ByRef IntersectedIndices As System.Collections.Generic.List(Of Integer), _
                            Optional ByVal PointSize As Single = 1) As Boolean
        Dim v As Direct3D.Viewport = CoreReference.Direct3DDevice.Viewport
        Dim ProjectionMatrix As Microsoft.DirectX.Matrix = CoreReference.Projection
        Dim ViewMatrix As Microsoft.DirectX.Matrix = CoreReference.View

        Dim Vertices() As FVFPosition = Nothing
        GetVertices(Vertices)
        Dim i As Integer, v2d As Vector3
        Dim IsIntersecting As Boolean
        For i = 0 To Vertices.Length - 1
            ' This uses the device's current world matrix, not this geometry's World.
            v2d = Microsoft.DirectX.Vector3.Project(Vertices(i).Position, v, ProjectionMatrix, ViewMatrix, CoreReference.World)
            ' The box is 2 * PointSize wide and centered on the projected vertex, with Single
            ' values converted to Integer. Example: PointSize 1 and a vertex at (100.4, 50.6) give
            ' a box at (99, 50) of size 2x2, which accepts X 99 to 100 and Y 50 to 51.
            Dim r As New Rectangle(v2d.X - PointSize, v2d.Y - PointSize, PointSize * 2, PointSize * 2)
            If r.Contains(MousePos.X, MousePos.Y) Then
                IsIntersecting = True
                ' The indices follow vertex buffer order and stay parallel to IntersectedVertices.
                ' Neither list is cleared first.
                IntersectedIndices.Add(i)
                IntersectedVertices.Add(Vertices(i).Position)
            End If
        Next
        If IsIntersecting Then Return True
        Return False
    End Function

End Class
