' Keeps a scene's draw list in order and draws it each frame. OnFrameMove refreshes the current
' camera and the world-space centre and radius cached in each ObjectIndexer entry, and it sets
' NeedsToReorganize1 when anything has moved. Organize(Camera) culls entries against the view
' frustum and reorders ObjectIndexer by view-space depth, while Organize(index, type) rebuilds one
' geometry's split of subsets into opaque and alpha lists. Both Render overloads walk
' ObjectIndexer from the last entry to the first and draw in this order: sky, grids and terrain,
' then an opaque pass, then a translucent pass, then 2D sprites. Dispose and Free release the
' owned collections; Free does so without setting the Disposed flag and also drops the texture
' bookkeeping, the fog list and the global render state.
Imports System.Windows.Forms
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Class NimbusScene
    Implements IDisposable

#Region "Class Variables"
#End Region

#Region "Assets"
#End Region

#Region "Cameras"
#End Region

#Region "Render Assets"
#End Region

#Region "Public variables"
#End Region

#Region "Organize"
    ''' <summary>
    ''' Culls and sorts ObjectIndexer against the given camera. With FrustumCulling on, each entry's
    ''' Enabled flag is recomputed from its source object and the frustum test. An entry that ends
    ''' up disabled is neither sorted from its own slot nor compared against by the others. The sort
    ''' swaps slots over every pair of entries, so its cost grows with the square of the entry
    ''' count.
    ''' </summary>
    Public Sub Organize(ByVal Camera As Camera)
        For n1 As Integer = 0 To ObjectIndexer.Count - 1
            ' Index1 holds the entry read from slot n1 at the start of this iteration, and it
            ' keeps that reference even when a swap below moves the entry to another slot.
            Dim Index1 As ObjectIndex = ObjectIndexer(n1)
            'Check if the object is in the frustum
            If FrustumCulling Then
                If Index1.ObjectType = ObjectType.Geometry Then
                    ' A disabled source object hides its entry without a frustum test, and
                    ' Continue For leaves the entry out of this round of sorting.
                    If Geometries(Index1.Index1).Enabled = False Then
                        Index1.Enabled = False
                        Continue For
                    Else
                        ' Geometry is tested with the world-space centre and scaled radius that
                        ' OnFrameMove cached in the entry, not with the geometry's own sphere.
                        Index1.Enabled = StrongInternals.CoreReference.FrustumPlanes.IsObjectInFustrum(Index1.Position, Index1.Radius)
                    End If
                ElseIf Index1.ObjectType = ObjectType.ParticleSystem Then
                    If ParticleSystems(Index1.Index1).Enabled = False Then
                        Index1.Enabled = False
                        Continue For
                    Else
                        ' Particle systems and animated meshes are tested with their own current
                        ' bounding spheres, so the values cached in the entry play no part here.
                        Index1.Enabled = StrongInternals.CoreReference.FrustumPlanes.IsObjectInFustrum(ParticleSystems(Index1.Index1).BoundingSphere.Center, ParticleSystems(Index1.Index1).BoundingSphere.Radius)
                    End If
                ElseIf Index1.ObjectType = ObjectType.AnimatedMesh Then
                    If Animations(Index1.Index1).Enabled = False Then
                        Index1.Enabled = False
                        Continue For
                    Else
                        Index1.Enabled = StrongInternals.CoreReference.FrustumPlanes.IsObjectInFustrum(Animations(Index1.Index1).BoundingSphere1.Center, Animations(Index1.Index1).BoundingSphere1.Radius)
                    End If
                ElseIf Index1.ObjectType = ObjectType.Billboard Then
                    If BillBoards(Index1.Index1).Enabled = False Then
                        Index1.Enabled = False
                        Continue For
                    Else
                        ' Billboards use the bounding-box overload of the frustum test instead of
                        ' a sphere.
                        Index1.Enabled = StrongInternals.CoreReference.FrustumPlanes.IsObjectInFustrum(BillBoards(Index1.Index1).BoundingBox)
                    End If
                End If
                ' Entries outside the frustum keep Enabled False, and both Render overloads use
                ' that flag to skip them.
                If Index1.Enabled = False Then Continue For
            End If
            ' Compares the entry from slot n1 with every other enabled entry and swaps the two
            ' slots when their order breaks the depth rules below.
            For n2 As Integer = 0 To ObjectIndexer.Count - 1
                If ObjectIndexer(n2).Enabled = False Then Continue For
                ' Is compares references, so only the very same entry is skipped. Two distinct
                ' entries holding equal data are still compared.
                If ObjectIndexer(n1) Is ObjectIndexer(n2) Then Continue For
                ' Z after the view transform is depth along the camera's look direction: positive
                ' in front, negative behind. Render walks the list from the end, so the later an
                ' entry sits, the earlier it is drawn.
                Dim Value1 As Double = Vector3.TransformCoordinate(Index1.Position, Camera.CameraView).Z
                Dim Value2 As Double = Vector3.TransformCoordinate(ObjectIndexer(n2).Position, Camera.CameraView).Z
                If Value1 < Value2 Then
                    ' Both entries are behind the camera, and the deeper (more negative) one moves
                    ' to the later slot.
                    If Value1 < 0 And Value2 < 0 Then
                        If n1 < n2 Then
                            Dim objectindex1 = ObjectIndexer(n2)
                            Dim objectindex2 = ObjectIndexer(n1)
                            ObjectIndexer(n2) = objectindex2
                            ObjectIndexer(n1) = objectindex1
                        End If
                    ElseIf Value1 < 0 And Value2 > 0 Then
                        If n1 < n2 Then
                            Dim objectindex1 = ObjectIndexer(n2)
                            Dim objectindex2 = ObjectIndexer(n1)
                            ObjectIndexer(n2) = objectindex2
                            ObjectIndexer(n1) = objectindex1
                        End If
                    ElseIf Value1 > 0 And Value2 < 0 Then
                        If n1 > n2 Then
                            Dim objectindex1 = ObjectIndexer(n2)
                            Dim objectindex2 = ObjectIndexer(n1)
                            ObjectIndexer(n2) = objectindex2
                            ObjectIndexer(n1) = objectindex1
                        End If
                    Else
                        ' Both entries are in front, and the nearer one must sit earlier. For
                        ' example, Value1 = 2 and Value2 = 5 with n1 = 3 and n2 = 0: the nearer
                        ' entry swaps into slot 0 and is drawn after the far one (back to front).
                        If n1 > n2 Then
                            Dim objectindex1 = ObjectIndexer(n2)
                            Dim objectindex2 = ObjectIndexer(n1)
                            ObjectIndexer(n2) = objectindex2
                            ObjectIndexer(n1) = objectindex1
                        End If
                    End If
                ElseIf Value1 > Value2 Then
                    ' These cases mirror the ones above with the roles reversed. In each, the
                    ' entry behind the camera, or the farther entry in front, ends up in the later
                    ' slot.
                    If Value1 < 0 And Value2 < 0 Then
                        If n1 > n2 Then
                            Dim objectindex1 = ObjectIndexer(n2)
                            Dim objectindex2 = ObjectIndexer(n1)
                            ObjectIndexer(n2) = objectindex2
                            ObjectIndexer(n1) = objectindex1
                        End If
                    ElseIf Value1 < 0 And Value2 > 0 Then
                        If n1 > n2 Then
                            Dim objectindex1 = ObjectIndexer(n2)
                            Dim objectindex2 = ObjectIndexer(n1)
                            ObjectIndexer(n2) = objectindex2
                            ObjectIndexer(n1) = objectindex1
                        End If
                    ElseIf Value1 > 0 And Value2 < 0 Then
                        If n1 > n2 Then
                            Dim objectindex1 = ObjectIndexer(n2)
                            Dim objectindex2 = ObjectIndexer(n1)
                            ObjectIndexer(n2) = objectindex2
                            ObjectIndexer(n1) = objectindex1
                        End If
                    Else
                        If n1 < n2 Then
                            Dim objectindex1 = ObjectIndexer(n2)
                            Dim objectindex2 = ObjectIndexer(n1)
                            ObjectIndexer(n2) = objectindex2
                            ObjectIndexer(n1) = objectindex1
                        End If
                    End If
                Else
                    ' Equal depth falls back to radius. The larger entry goes to the earlier slot,
                    ' so it is drawn after the smaller one. Equal depth and equal radius leave the
                    ' order unchanged.
                    If Index1.Radius > ObjectIndexer(n2).Radius Then
                        If n1 > n2 Then
                            Dim objectindex1 = ObjectIndexer(n2)
                            Dim objectindex2 = ObjectIndexer(n1)
                            ObjectIndexer(n2) = objectindex2
                            ObjectIndexer(n1) = objectindex1
                        End If
                    ElseIf Index1.Radius < ObjectIndexer(n2).Radius Then
                        If n2 > n1 Then
                            Dim objectindex1 = ObjectIndexer(n2)
                            Dim objectindex2 = ObjectIndexer(n1)
                            ObjectIndexer(n2) = objectindex2
                            ObjectIndexer(n1) = objectindex1
                        End If
                    End If
                End If
            Next
            Index1 = Nothing
        Next
        ' Clearing the flag here means callers don't need to reset it after sorting.
        NeedsToReorganize1 = False
    End Sub
    ''' <summary>
    ''' Rebuilds the opaque and alpha subset lists of the geometry entry whose Index equals
    ''' ObjectIndex, then moves that entry by world-space Z. For any other type, or when no entry
    ''' matches, no list is rebuilt and n1 stays 0, so the move starts from the first entry.
    ''' </summary>
    Public Sub Organize(ByVal ObjectIndex As Integer, ByVal Type As ObjectType)
        Dim n1 As Integer
        If Type = ObjectType.Geometry Then
            For n0 As Integer = 0 To ObjectIndexer.Count - 1
                If ObjectIndexer(n0).ObjectType = Type Then
                    If ObjectIndexer(n0).Index = ObjectIndex Then
                        ' Both lists are cleared first, so calling this again after a material
                        ' change leaves no duplicate subset numbers.
                        ObjectIndexer(n0).OpaqueMaterials.Clear()
                        ObjectIndexer(n0).AlphaMaterials.Clear()
                        n1 = n0
                        For n2 As Integer = 0 To Geometries(ObjectIndexer(n0).Index).SubsetCount - 1
                            ' Each subset's attribute id picks its material through the geometry's
                            ' default indexer. The subset goes to AlphaMaterials when that
                            ' material has transparency and to OpaqueMaterials otherwise. Render
                            ' draws the opaque lists in its first pass and the alpha lists in its
                            ' second.
                            If Geometries(ObjectIndexer(n0).Index)(Geometries(ObjectIndexer(n0).Index).Ranges(n2).AttributeId).ContainsTransparency Then
                                ObjectIndexer(n0).AlphaMaterials.Add(n2)
                            Else
                                ObjectIndexer(n0).OpaqueMaterials.Add(n2)
                            End If
                        Next
                    End If
                End If
            Next
        End If
        ' A single pass keeps swapping the tracked entry with any entry of smaller world Z and
        ' follows it to its new slot. For example, with Z values 5, 1, 3 and n1 = 0: n2 = 1 gives
        ' 1, 5, 3 and n1 = 1, then n2 = 2 gives 1, 3, 5 and n1 = 2. This uses world Z, not the
        ' camera depth that Organize(Camera) uses.
        For n2 As Integer = 0 To ObjectIndexer.Count - 1
            If ObjectIndexer(n1).Position.Z > ObjectIndexer(n2).Position.Z Then
                Dim objectindex1 = ObjectIndexer(n1)
                Dim objectindex2 = ObjectIndexer(n2)
                ObjectIndexer(n2) = objectindex1
                ObjectIndexer(n1) = objectindex2
                n1 = n2
            End If
        Next
    End Sub
#End Region

#Region "OnCameraTransformUpdate"
    ''' <summary>
    ''' Per-frame update. It refreshes the current camera and each entry's cached bounds, then
    ''' re-sorts once if anything moved. With no cameras it returns before touching any object, so
    ''' animations are not advanced either.
    ''' </summary>
    Private Sub OnFrameMove(ByVal ELAPSEDTIME As Double)
        If Cameras.Count = 0 Then Exit Sub
        If CurrentCamera > -1 Then
            ' A moved or animated camera changes every view-space depth, so the whole list is
            ' marked for re-sorting.
            If Cameras(CurrentCamera).IsTransformed Or Cameras(CurrentCamera).Animated Then
                Cameras(CurrentCamera).Update()
                NeedsToReorganize1 = True
            End If
        End If
        For n1 As Integer = 0 To ObjectIndexer.Count - 1
            Dim ObjectIndex1 As ObjectIndex = ObjectIndexer(n1)
            Select Case ObjectIndex1.ObjectType
                Case ObjectType.Geometry
                    ' Only a geometry flagged as Transformed is updated here; an unchanged
                    ' geometry keeps the centre and radius already cached in its entry.
                    Dim Geometry As Geometry = Geometries(ObjectIndex1.Index1)
                    If Geometry.Transformed Then
                        Geometry.Update()
                        ' The world-space centre is the local bounding-sphere centre transformed
                        ' by the geometry's world matrix.
                        Dim matrix1 As Matrix
                        matrix1 = Geometry.World
                        ObjectIndex1.SetPos(Vector3.TransformCoordinate(Geometry.BoundingSphere.CenterVar, matrix1))
                        ' Starting from Single.MinValue makes the first Max take the X scale. The
                        ' radius is scaled by the largest axis so the sphere still covers the mesh
                        ' under non-uniform scale. For example, a local radius of 2 with scale (1,
                        ' 3, 0.5) gives a radius of 6.
                        Dim maxvalue As Single = Single.MinValue
                        maxvalue = System.Math.Max(maxvalue, matrix1.ScaleComponents.X1)
                        maxvalue = System.Math.Max(maxvalue, matrix1.ScaleComponents.Y1)
                        maxvalue = System.Math.Max(maxvalue, matrix1.ScaleComponents.Z1)
                        ObjectIndex1.Radius = Geometry.BoundingSphere.RadiusVar * maxvalue
                        NeedsToReorganize1 = True
                    End If
                    Geometry = Nothing
                Case ObjectType.AnimationEditor
                    ' The scene's default indexer supplies the animation object for this entry.
                    Dim AnimatedMesh As AnimationEditor = Me(ObjectIndex1.Index1)
                    ' The mesh is advanced by ELAPSEDTIME on every frame, but only a transformed
                    ' one also copies its sphere into the entry. This branch does not set
                    ' NeedsToReorganize1.
                    If AnimatedMesh.Transformed1 Then
                        AnimatedMesh.Update(ELAPSEDTIME)
                        ObjectIndex1.SetPos(AnimatedMesh.boundingsphere1.CenterVar)
                        ObjectIndex1.Radius = AnimatedMesh.boundingsphere1.RadiusVar
                    Else
                        AnimatedMesh.Update(ELAPSEDTIME)
                    End If
                    AnimatedMesh = Nothing
                Case ObjectType.ParticleSystem
                    Dim ParticleSystem As ParticleSystem = ParticleSystems(ObjectIndex1.Index1)
                    If ParticleSystem.Transformed Then
                        ParticleSystem.CalculateTransformation()
                        ' Particle systems take their centre from the world translation and keep
                        ' their radius unscaled.
                        ObjectIndex1.SetPos(ParticleSystem.World.Position)
                        ObjectIndex1.Radius = ParticleSystem.BoundingSphere.RadiusVar
                        NeedsToReorganize1 = True
                    End If
                    ParticleSystem = Nothing
            End Select
            ' The entry is written back to its slot so that the list holds the updated value.
            ObjectIndexer(n1) = ObjectIndex1
        Next
        ' Sorting once, after every entry has been updated, avoids a separate sort for each moved
        ' object.
        If NeedsToReorganize1 AndAlso CurrentCamera > -1 Then Organize(Cameras(CurrentCamera))
    End Sub
#End Region

#Region "Render"
    ''' <summary>
    ''' Draws the scene without re-sorting, so it relies on OnFrameMove or Render(Camera, ...) to
    ''' have kept ObjectIndexer in order. Sky, grids and terrain come first with stenciling switched
    ''' off, then the opaque pass, the translucent pass and finally the sprites.
    ''' </summary>
    Public Overridable Sub Render(ByVal ElapsedTime As Double)
        If Enabled1 = False Then Exit Sub
        GlobalRenderState.ApplyStage()
        Dim n1, n2 As Integer
        ' The stencil setting is saved so the background layers can draw with stenciling off, and
        ' the caller's setting is restored once terrain is done.
        Dim Stencil As Boolean = StrongInternals.CoreReference.RenderManager.StencilEnabled
        StrongInternals.CoreReference.RenderManager.StencilEnabled = False
        ' The sky index is range-checked against SkyLists, so the -1 left by Dispose draws no sky.
        If CurrentSky1 < SkyLists.Count And CurrentSky1 >= 0 Then
            SkyLists(CurrentSky1).Render(ElapsedTime)
        End If
        For n1 = 0 To LineGrids.Count - 1
            If LineGrids(n1).Enabled Then LineGrids(n1).Render()
        Next
        ' The terrain index is only checked against -1, so it must be below TerrainList.Count.
        If CurrentTerrain1 >= 0 Then TerrainList(CurrentTerrain1).Render()
        StrongInternals.CoreReference.RenderManager.StencilEnabled = Stencil
        Dim ObjectIndex1 As ObjectIndex
        ' The opaque pass walks from the last entry to the first, matching the order that Organize
        ' produced.
        For n1 = ObjectIndexer.Count - 1 To 0 Step -1
            ObjectIndex1 = ObjectIndexer(n1)
            Select Case ObjectIndex1.ObjectType
                Case ObjectType.Geometry
                    If ObjectIndex1.OpaqueMaterials.Count > 0 Then
                        ' Entries culled by Organize have Enabled False and are skipped. An entry
                        ' whose Rendered flag is set is skipped as well.
                        If ObjectIndex1.Enabled And ObjectIndex1.Rendered = False Then
                            Dim geometry1 As Geometry = Geometries(ObjectIndex1.Index1)
                            ' The world matrix is set once per geometry, before all of its opaque
                            ' subsets are drawn.
                            StrongInternals.CoreReference.World = geometry1.World
                            For n2 = 0 To ObjectIndex1.OpaqueMaterials.Count - 1
                                geometry1.Render(ObjectIndex1.OpaqueMaterials(n2), True)
                            Next
                            geometry1 = Nothing
                        End If
                    End If
                Case ObjectType.AnimationEditor
                    ' Animation layers are drawn here with the flags (True, False, True) and again
                    ' in the translucent pass with (False, True, True). Neither call checks the
                    ' entry's Enabled flag.
                    AnimationLayers(ObjectIndex1.Index1).Render(True, False, True)
            End Select
        Next
        Dim Material1 As BaseMaterial
        ' The translucent pass draws alpha subsets, particles, billboards and the second animation
        ' call after all opaque work, so they blend over it.
        For n1 = ObjectIndexer.Count - 1 To 0 Step -1
            ObjectIndex1 = ObjectIndexer(n1)
            If ObjectIndex1.ObjectType = ObjectType.Geometry Then
                If ObjectIndex1.Enabled And ObjectIndex1.Rendered = False Then
                    StrongInternals.CoreReference.World = Geometries(ObjectIndex1.Index).World
                    For n2 = 0 To ObjectIndex1.AlphaMaterials.Count - 1
                        Geometries(ObjectIndex1.Index).Render(ObjectIndex1.AlphaMaterials(n2), True)
                    Next
                End If
            ElseIf ObjectIndex1.ObjectType = ObjectType.ParticleSystem Then
                If ObjectIndex1.Enabled Then
                    ParticleSystems(ObjectIndex1.Index).Render(ElapsedTime)
                End If
            ElseIf ObjectIndex1.ObjectType = ObjectType.Billboard Then
                If ObjectIndex1.Enabled Then
                    StrongInternals.CoreReference.Texture = Nothing
                    ' Material1 is declared without a value, so both texture and material are set
                    ' to Nothing before each billboard and sprite.
                    StrongInternals.CoreReference.Material = Material1
                    ' Billboards face the camera at SelectedCamera, which must be a valid index
                    ' whenever an enabled billboard exists.
                    BillBoards(ObjectIndex1.Index).Render(Cameras(SelectedCamera))
                    ' Each enabled billboard writes its position and radius back and sets
                    ' NeedsToReorganize1, so any frame with one requests a re-sort.
                    ObjectIndex1.Position = BillBoards(ObjectIndex1.Index).World.Position
                    ObjectIndex1.Radius = BillBoards(ObjectIndex1.Index).BoundingSphere.Radius
                    NeedsToReorganize1 = True
                End If
            ElseIf ObjectIndex1.ObjectType = ObjectType.AnimationEditor Then
                AnimationLayers(ObjectIndex1.Index1).Render(False, True, True)
            End If
            ObjectIndex1 = Nothing
        Next
        ' Sprites and animated sprites are drawn last, over all 3D content, in list order.
        For n1 = 0 To Sprites.Count - 1
            StrongInternals.CoreReference.Texture = Nothing
            StrongInternals.CoreReference.Material = Material1
            Sprites(n1).Render()
        Next
        For n1 = 0 To AnimatedSprites.Count - 1
            StrongInternals.CoreReference.Texture = Nothing
            StrongInternals.CoreReference.Material = Material1
            AnimatedSprites(n1).Render(ElapsedTime)
        Next
        ' Texture stage 0 and the material are cleared at the end, so drawing that follows outside
        ' the scene starts with no texture.
        StrongInternals.CoreReference.Texture(0) = Nothing
        StrongInternals.CoreReference.Material = Material1
    End Sub
    ''' <summary>
    ''' Runs the same passes as Render(ElapsedTime), but first sorts against the given camera when a
    ''' re-sort is pending. Billboards still face Cameras(SelectedCamera), not the camera passed in.
    ''' </summary>
    Public Overridable Sub Render(ByVal Camera As Camera, ByVal ElapsedTime As Double)
        If Enabled1 = False Then Exit Sub
        If NeedsToReorganize1 Then
            Organize(Camera)
            NeedsToReorganize1 = False
        End If
        GlobalRenderState.ApplyStage()
        Dim n1, n2 As Integer
        Dim Stencil As Boolean = StrongInternals.CoreReference.RenderManager.StencilEnabled
        StrongInternals.CoreReference.RenderManager.StencilEnabled = False
        ' Here the sky index is only checked against -1, so it must also be below SkyLists.Count.
        If CurrentSky1 >= 0 Then
            SkyLists(CurrentSky1).Render(ElapsedTime)
        End If
        For n1 = 0 To LineGrids.Count - 1
            If LineGrids(n1).Enabled Then LineGrids(n1).Render()
        Next
        If CurrentTerrain1 >= 0 Then TerrainList(CurrentTerrain1).Render()
        StrongInternals.CoreReference.RenderManager.StencilEnabled = Stencil
        Dim ObjectIndex1 As ObjectIndex
        For n1 = ObjectIndexer.Count - 1 To 0 Step -1
            ObjectIndex1 = ObjectIndexer(n1)
            Select Case ObjectIndex1.ObjectType
                Case ObjectType.Geometry
                    If ObjectIndex1.OpaqueMaterials.Count > 0 Then
                        If ObjectIndex1.Enabled And ObjectIndex1.Rendered = False Then
                            Dim geometry1 As Geometry = Geometries(ObjectIndex1.Index1)
                            StrongInternals.CoreReference.World = geometry1.World
                            For n2 = 0 To ObjectIndex1.OpaqueMaterials.Count - 1
                                geometry1.Render(ObjectIndex1.OpaqueMaterials(n2), True)
                            Next
                            geometry1 = Nothing
                        End If
                    End If
                Case ObjectType.AnimationEditor
                    AnimationLayers(ObjectIndex1.Index1).Render(True, False, True)
            End Select
        Next
        Dim Material1 As BaseMaterial
        For n1 = ObjectIndexer.Count - 1 To 0 Step -1
            ObjectIndex1 = ObjectIndexer(n1)
            If ObjectIndex1.ObjectType = ObjectType.Geometry Then
                If ObjectIndex1.Enabled And ObjectIndex1.Rendered = False Then
                    StrongInternals.CoreReference.World = Geometries(ObjectIndex1.Index).World
                    For n2 = 0 To ObjectIndex1.AlphaMaterials.Count - 1
                        Geometries(ObjectIndex1.Index).Render(ObjectIndex1.AlphaMaterials(n2), True)
                    Next
                End If
            ElseIf ObjectIndex1.ObjectType = ObjectType.ParticleSystem Then
                If ObjectIndex1.Enabled Then
                    ParticleSystems(ObjectIndex1.Index).Render(ElapsedTime)
                End If
            ElseIf ObjectIndex1.ObjectType = ObjectType.Billboard Then
                If ObjectIndex1.Enabled Then
                    StrongInternals.CoreReference.Texture = Nothing
                    StrongInternals.CoreReference.Material = Material1
                    ' The billboard camera comes from SelectedCamera, independent of the Camera
                    ' argument used for sorting.
                    BillBoards(ObjectIndex1.Index).Render(Cameras(SelectedCamera))
                    ObjectIndex1.Position = BillBoards(ObjectIndex1.Index).World.Position
                    ObjectIndex1.Radius = BillBoards(ObjectIndex1.Index).BoundingSphere.Radius
                    NeedsToReorganize1 = True
                End If
            ElseIf ObjectIndex1.ObjectType = ObjectType.AnimationEditor Then
                AnimationLayers(ObjectIndex1.Index1).Render(False, True, True)
            End If
            ObjectIndex1 = Nothing
        Next
        For n1 = 0 To Sprites.Count - 1
            StrongInternals.CoreReference.Texture = Nothing
            StrongInternals.CoreReference.Material = Material1
            Sprites(n1).Render()
        Next
        For n1 = 0 To AnimatedSprites.Count - 1
            StrongInternals.CoreReference.Texture = Nothing
            StrongInternals.CoreReference.Material = Material1
            AnimatedSprites(n1).Render(ElapsedTime)
        Next
        StrongInternals.CoreReference.Texture(0) = Nothing
        StrongInternals.CoreReference.Material = Material1
    End Sub
#End Region

#Region "Dispose"
    ''' <summary>
    ''' Becomes True once Dispose(Boolean) has run; Free does not set it.
    ''' </summary>
    Public ReadOnly Property Disposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property
    ''' <summary>
    ''' Uses the dispose pattern: collections are released only when disposing is True, but
    ''' disposedValue is set either way, so a second call does nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                'Free the render assets
                CurrentTerrain1 = -1
                CurrentSky1 = -1
                If ObjectIndexer IsNot Nothing Then
                    ' Index entries and cameras are only set to Nothing, not disposed. The asset
                    ' lists below are disposed item by item before being cleared.
                    For n1 As Integer = 0 To ObjectIndexer.Count - 1
                        ObjectIndexer(n1) = Nothing
                    Next
                End If
                If Cameras IsNot Nothing Then
                    For n1 As Integer = 0 To Cameras.Count - 1
                        If Cameras(n1) IsNot Nothing Then
                            Cameras(n1) = Nothing
                        End If
                    Next
                End If
                Cameras.Clear()
                ObjectIndexer.Clear()
                For n1 As Integer = 0 To LineGrids.Count - 1
                    If LineGrids(n1) IsNot Nothing Then LineGrids(n1).Dispose()
                Next
                LineGrids.Clear()
                For n1 As Integer = 0 To Geometries.Count - 1
                    If Geometries(n1) IsNot Nothing Then
                        ' Geometries, skies, animation layers and terrains check Disposed first,
                        ' so an already released object is not disposed a second time.
                        If Geometries(n1).Disposed = False Then Geometries(n1).Dispose()
                    End If
                Next
                Geometries.Clear()
                For n1 As Integer = 0 To Lights.Count - 1
                    If Lights(n1) IsNot Nothing Then
                        Lights(n1).Dispose()
                    End If
                Next
                Lights.Clear()
                For n1 As Integer = 0 To AnimatedSprites.Count - 1
                    If AnimatedSprites IsNot Nothing Then
                        AnimatedSprites(n1).Dispose()
                    End If
                Next
                AnimatedSprites.Clear()
                For n1 As Integer = 0 To Animations.Count - 1
                    If Animations(n1) IsNot Nothing Then
                        Animations(n1).Dispose()
                    End If
                Next
                Animations.Clear()
                For n1 As Integer = 0 To BillBoards.Count - 1
                    If BillBoards(n1) IsNot Nothing Then
                        BillBoards(n1).Dispose()
                    End If
                Next
                BillBoards.Clear()
                For n1 As Integer = 0 To CubeTextures.Count - 1
                    If CubeTextures(n1) IsNot Nothing Then
                        CubeTextures(n1).Dispose()
                    End If
                Next
                CubeTextures.Clear()
                For n1 As Integer = 0 To Effects.Count - 1
                    If Effects IsNot Nothing Then
                        Effects(n1).Dispose()
                    End If
                Next
                Effects.Clear()
                ' The post-render effect index is reset because the Effects list it points into is
                ' now empty.
                CurrentPostRenderEffect = -1
                For n1 As Integer = 0 To ExtraRenderStates.Count - 1
                    If ExtraRenderStates(n1) IsNot Nothing Then
                        ' Extra render states are set to Nothing without being disposed.
                        ExtraRenderStates(n1) = Nothing
                    End If
                Next
                ExtraRenderStates.Clear()
                For n1 As Integer = 0 To ExtraTextures.Count - 1
                    If ExtraTextures(n1) IsNot Nothing Then
                        ExtraTextures(n1).Dispose()
                    End If
                Next
                ExtraTextures.Clear()
                For n1 As Integer = 0 To ExtraTextureStages.Count - 1
                    If ExtraTextureStages(n1) IsNot Nothing Then
                        ExtraTextureStages(n1).Dispose()
                    End If
                Next
                ExtraTextureStages.Clear()
                For n1 As Integer = 0 To ParticleSystems.Count - 1
                    If ParticleSystems(n1) IsNot Nothing Then
                        ParticleSystems(n1).Dispose()
                    End If
                Next
                ParticleSystems.Clear()
                For n1 As Integer = 0 To Sprites.Count - 1
                    If Sprites(n1) IsNot Nothing Then
                        Sprites(n1).Dispose()
                    End If
                Next
                Sprites.Clear()
                For n1 As Integer = 0 To VolumenTextures.Count - 1
                    VolumenTextures(n1).Dispose()
                Next
                VolumenTextures.Clear()
                For n1 As Integer = 0 To SkyLists.Count - 1
                    If SkyLists(n1) IsNot Nothing Then
                        If SkyLists(n1).Disposed = False Then SkyLists(n1).Dispose()
                        SkyLists(n1) = Nothing
                    End If
                Next
                SkyLists.Clear()
                For n1 As Integer = 0 To AnimationLayers.Count - 1
                    If AnimationLayers(n1) IsNot Nothing Then
                        If AnimationLayers(n1).Disposed = False Then AnimationLayers(n1).Dispose()
                    End If
                Next
                AnimationLayers.Clear()
                For n1 As Integer = 0 To TerrainList.Count - 1
                    If TerrainList(n1) IsNot Nothing Then
                        If TerrainList(n1).Disposed = False Then TerrainList(n1).Dispose()
                        TerrainList(n1) = Nothing
                    End If
                Next
                TerrainList.Clear()
            End If
        End If
        Me.disposedValue = True
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Dispose(True) has already released everything, so the finalizer is suppressed.
        GC.SuppressFinalize(Me)
    End Sub
    ''' <summary>
    ''' Releases scene content like Dispose does, but leaves Disposed False. It also clears the
    ''' texture bookkeeping lists, the fog list, SelectedCamera and GlobalRenderState. It never
    ''' touches CubeTextures, ExtraRenderStates, ExtraTextureStages or VolumenTextures.
    ''' </summary>
    Public Sub Free()
        TextureAccessList.Clear()
        TextureCreatedData.Clear()
        ObjectIndexer.Clear()
        ' This sets CurrentTerrain and CurrentSky, while Dispose sets CurrentTerrain1 and
        ' CurrentSky1.
        CurrentTerrain = -1
        CurrentSky = -1
        ' Each terrain is disposed and its slot set to Nothing before the list is cleared; the
        ' same pattern follows for grids, sprites, particles, skies and animations.
        For n1 As Integer = 0 To TerrainList.Count - 1
            If TerrainList(n1) IsNot Nothing Then
                TerrainList(n1).Dispose()
                TerrainList(n1) = Nothing
            End If
        Next
        TerrainList.Clear()
        For n1 As Integer = 0 To LineGrids.Count - 1
            If LineGrids(n1) IsNot Nothing Then
                LineGrids(n1).Dispose()
                LineGrids(n1) = Nothing
            End If
        Next
        LineGrids.Clear()
        If Geometries IsNot Nothing Then
            For n1 As Integer = 0 To Geometries.Count - 1
                If Geometries(n1) IsNot Nothing Then
                    Geometries(n1).Dispose()
                End If
            Next
            Geometries.Clear()
        End If
        If Lights IsNot Nothing Then
            For n1 As Integer = 0 To Lights.Count - 1
                If Lights(n1) IsNot Nothing Then
                    Lights(n1).Dispose()
                End If
            Next
            Lights.Clear()
        End If
        If Cameras IsNot Nothing Then
            For n1 As Integer = 0 To Cameras.Count - 1
                If Cameras(n1) IsNot Nothing Then
                    Cameras(n1) = Nothing
                End If
            Next
            Cameras.Clear()
        End If
        If Sprites IsNot Nothing Then
            For n1 As Integer = 0 To Sprites.Count - 1
                If Sprites(n1) IsNot Nothing Then
                    If Sprites(n1).Disposed = False Then Sprites(n1).Dispose()
                    Sprites(n1) = Nothing
                End If
            Next
            Sprites.Clear()
        End If
        If AnimatedSprites IsNot Nothing Then
            For n1 As Integer = 0 To AnimatedSprites.Count - 1
                If AnimatedSprites(n1) IsNot Nothing Then
                    If AnimatedSprites(n1).Disposed = False Then AnimatedSprites(n1).Dispose()
                    AnimatedSprites(n1) = Nothing
                End If
            Next
            AnimatedSprites.Clear()
        End If
        If ParticleSystems IsNot Nothing Then
            For n1 As Integer = 0 To ParticleSystems.Count - 1
                If ParticleSystems(n1) IsNot Nothing Then
                    If ParticleSystems(n1).Disposed = False Then ParticleSystems(n1).Dispose()
                    ParticleSystems(n1) = Nothing
                End If
            Next
            ParticleSystems.Clear()
        End If
        If SkyLists IsNot Nothing Then
            For n1 As Integer = 0 To SkyLists.Count - 1
                If SkyLists(n1) IsNot Nothing Then
                    If SkyLists(n1).Disposed = False Then SkyLists(n1).Dispose()
                    SkyLists(n1) = Nothing
                End If
            Next
            SkyLists.Clear()
        End If
        If FogList IsNot Nothing Then
            FogList.Clear()
        End If
        ' No camera is selected afterwards, and billboards need SelectedCamera set again before
        ' they render.
        SelectedCamera = -1
        ' Both Render overloads call GlobalRenderState.ApplyStage without a Nothing check, so a
        ' new render state must be assigned before the scene is rendered again.
        If GlobalRenderState IsNot Nothing Then GlobalRenderState = Nothing
        If Animations IsNot Nothing Then
            For n1 As Integer = 0 To Animations.Count - 1
                If Animations(n1) IsNot Nothing Then
                    If Animations(n1).Disposed = False Then Animations(n1).Dispose()
                    Animations(n1) = Nothing
                End If
            Next
            Animations.Clear()
        End If
        If BillBoards IsNot Nothing Then
            For n1 As Integer = 0 To BillBoards.Count - 1
                If BillBoards(n1) IsNot Nothing Then
                    BillBoards(n1).Dispose()
                End If
            Next
            BillBoards.Clear()
        End If
        If ExtraTextures IsNot Nothing Then
            For n1 As Integer = 0 To ExtraTextures.Count - 1
                If ExtraTextures(n1) IsNot Nothing Then
                    If ExtraTextures(n1).Disposed = False Then ExtraTextures(n1).Dispose()
                    ExtraTextures(n1) = Nothing
                End If
            Next
            ExtraTextures.Clear()
        End If
        If Effects IsNot Nothing Then
            For n1 As Integer = 0 To Effects.Count - 1
                ' Effects already disposed are left alone, but each slot is still set to Nothing.
                If Effects(n1).Disposed = False Then
                    Effects(n1).Dispose()
                End If
                Effects(n1) = Nothing
            Next
            Effects.Clear()
        End If
        For n1 As Integer = 0 To AnimationLayers.Count - 1
            If AnimationLayers(n1) IsNot Nothing Then
                AnimationLayers(n1).Dispose()
                AnimationLayers(n1) = Nothing
            End If
        Next
        AnimationLayers.Clear()
        ' Reset after Effects is emptied so that no index into the old list remains.
        CurrentPostRenderEffect = -1
    End Sub

#End Region

End Class
