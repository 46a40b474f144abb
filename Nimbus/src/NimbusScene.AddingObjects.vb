' Keeps the scene's object lists and its ObjectIndexer in step, and draws the scene through its
' effect passes. Each Add method creates its list on first use and appends the object. Line grids,
' animated meshes, animation layers, geometries, billboards and particle systems also get an
' ObjectIndex whose Index is the object's position in its own list, followed by a call to Organize
' with that position. RemoveObject reverses this: it drops the object and shifts down the Index of
' every same-type ObjectIndexer entry above it. It also corrects the selected camera, sky and
' terrain positions. OnPreProcessEvent sweeps Effects twice and draws geometries through the
' indexer, so the positions these methods maintain are the ones the renderer follows.
Imports Nimbus.Animations
Imports Nimbus.Objects.Texture
Imports Nimbus.DataStructures
Imports Microsoft.DirectX
Imports D3D = Microsoft.DirectX.Direct3D

Partial Public Class NimbusScene
    Implements IDisposable

#Region "Public Members"

#End Region


    ''' <summary>
    ''' Makes two sweeps over Effects in list order. PreScene effects go first and render the scene
    ''' quad once per pass. Normal effects follow and render every enabled geometry listed in
    ''' ObjectIndexer. An effect is skipped in either sweep unless its EffectUsage is zero or above
    ''' and it is enabled.
    ''' </summary>
    Public Overridable Sub OnPreProcessEvent(ByVal Quad As TransformedScreenQuad, ByVal ElapsedTime As Double)

        'reset the state of the core
        StrongInternals.CoreReference.Texture = Nothing
        ' Clearing the core texture and setting an identity world stops state from earlier drawing
        ' from carrying into the first passes; the Normal sweep later replaces World for each
        ' geometry it draws.
        StrongInternals.CoreReference.World = Matrix.Identity
        Dim X As Integer


        'Render the effects with PreScene effect order
        For X = 0 To Me.Effects.Count - 1

            With Me.Effects(X)

                ' And does not short-circuit, so both tests are evaluated; a negative EffectUsage
                ' or Enabled False is enough to pass the effect over.
                If .EffectUsage >= 0 And .Enabled = True Then

                    If .EffectOrder = EffectOrder.PreScene Then


                        'Get the number of paths required by the effect
                        Dim LPassCount As Integer

                        Try
                            ' Begin returns the pass count. Because it sits inside the Try, a
                            ' failure here disables the effect, which the Normal sweep does not
                            ' do.
                            LPassCount = .Begin(D3D.FX.None)

                            'Render each path and each geometry contained in the list
                            For Z = 0 To LPassCount - 1


                                'Begin each pass of the effect
                                Select Case .BeginPass(Z, True)

                                    ' On 1 the quad's scene is rendered inside the pass, and then
                                    ' the pass is closed.
                                    Case 1

                                        Quad.Scene.Render()

                                        .EndPass()

                                    ' On -2 the pass is only closed and nothing is drawn. Any
                                    ' other result leaves this pass with neither a draw nor an
                                    ' EndPass.
                                    Case -2

                                        .EndPass()

                                End Select

                            Next

                            .End(False)

                        Catch ex As Exception

                            ' A failing PreScene effect is ended and switched off, so later calls
                            ' skip it. The quad is then drawn directly with Render(True) in the
                            ' effect's place.
                            .End(False)

                            .Enabled = False

                            Quad.Render(True)


                        End Try

                    End If
                End If
            End With
        Next


        ' The Normal sweep starts only after every PreScene effect has finished.
        For X = 0 To Effects.Count - 1

            'Render the effects with Normal effect order
            With Me.Effects(X)

                If .EffectUsage >= 0 And .Enabled = True Then

                    If .EffectOrder = EffectOrder.Normal Then

                        'Get the number of paths required by the effect
                        Dim LPassCount As Integer

                        ' Begin is outside the Try here. An exception from Begin leaves the
                        ' method, while failures inside the passes are swallowed and Finally still
                        ' ends the effect.
                        LPassCount = .Begin(D3D.FX.None)

                        Try
                            'Render each path and each geometry contained in the list
                            For Z = 0 To LPassCount - 1

                                'Begin each pass of the effect
                                Dim LPassResult As Integer = .BeginPass(Z, False)

                                ' Only -1 draws geometry. After the Select, any nonzero result
                                ' gets EndPass, so 0 is the one value that skips EndPass.
                                Select Case LPassResult

                                    Case -1

                                        ' ObjectIndexer is walked from last to first, so
                                        ' geometries are drawn in reverse indexer order.
                                        For Y = ObjectIndexer.Count - 1 To 0 Step -1
                                            With ObjectIndexer(Y)
                                                If .ObjectType = ObjectType.Geometry Then
                                                    If .Enabled = True Then
                                                        .Rendered = True
                                                        ' Inside this branch .Enabled is True. The flag is
                                                        ' therefore raised exactly when the Geometry has
                                                        ' been disabled while its index entry still says
                                                        ' enabled, and that geometry is still drawn this
                                                        ' time.
                                                        If Geometries(.Index).Enabled <> .Enabled Then NeedsToReorganize1 = True

                                                        ' The geometry's World goes to the core before any
                                                        ' subset, so every subset of it is drawn with that
                                                        ' placement.
                                                        StrongInternals.CoreReference.World = Geometries(.Index).World


                                                        'Render the Geometry, and the same time send all the texture and material information to the effect if the shader require it
                                                        For IndexSubset = 0 To Geometries(.Index1).SubsetCount - 1

                                                            ' LAttribute is the material slot that subset
                                                            ' IndexSubset uses. For example, subset 2 may use
                                                            ' slot 0, in which case material, texture and flags
                                                            ' come from slot 0 rather than slot 2.
                                                            Dim LAttribute As Integer = Geometries(.Index1).GetSubsetMaterialID(IndexSubset)
                                                            ' The slot's EffectEnabled is saved and forced off
                                                            ' while its subset is drawn. It is restored after
                                                            ' the draw, so the slot's own setting is kept for
                                                            ' later use.
                                                            Dim HasEffect As Boolean = Geometries(.Index1)(LAttribute).EffectEnabled

                                                            Geometries(.Index1)(LAttribute).EffectEnabled = False
                                                            'this will happen in every subset
                                                            Geometries(.Index1)(LAttribute).BaseMaterial.SetAsCoreMaterial()
                                                            ' A negative TextureReference means the slot uses
                                                            ' its own texture. Otherwise the value names another
                                                            ' slot whose texture is used; for example,
                                                            ' TextureReference 1 draws with slot 1's texture.
                                                            ' Either way, no texture is rendered when the chosen
                                                            ' one is Nothing.
                                                            If Geometries(.Index1)(LAttribute).TextureReference < 0 Then
                                                                If Geometries(.Index1)(LAttribute).Texture Is Nothing = False Then Geometries(.Index1)(LAttribute).Texture.Render()
                                                            Else
                                                                If Geometries(.Index1)(Geometries(.Index1)(LAttribute).TextureReference).Texture Is Nothing = False Then Geometries(.Index1)(Geometries(.Index1)(LAttribute).TextureReference).Texture.Render()
                                                            End If

                                                            ' Annotations and changes are committed after
                                                            ' material and texture are set and before the draw,
                                                            ' so the effect sees this subset's values within the
                                                            ' open pass.
                                                            Effects(X).SubmitSemanticAnnotations()
                                                            Effects(X).CommitChanges()

                                                            ' The draw runs once per subset, so a geometry with
                                                            ' a SubsetCount of zero draws nothing.
                                                            Geometries(.Index).Render(IndexSubset, False)
                                                            Geometries(.Index1)(LAttribute).EffectEnabled = HasEffect
                                                        Next
                                                    End If
                                                End If
                                            End With
                                        Next

                                End Select

                                If LPassResult <> 0 Then .EndPass()
                            Next
                        Catch ex As Exception
                        Finally
                            ' End(False) runs on every exit from the Try, including exceptions
                            ' swallowed above.
                            .End(False)

                        End Try

                        ' With more than one effect, the render target is copied after each Normal
                        ' effect into surface level 0 of the scene quad's texture, using linear
                        ' filtering and colour key 0 (no colour key). The next effect then reads
                        ' this effect's output. With a single effect, no copy is made.
                        If Effects.Count > 1 Then
                            'Get the scene from the SceneQuad
                            D3D.SurfaceLoader.FromSurface(CType(Quad.Scene.D3DTexture, D3D.Texture).GetSurfaceLevel(0), Me.Core.RenderTarget, D3D.Filter.Linear, 0)

                        End If
                    End If
                End If
            End With
        Next

    End Sub

    ''' <summary>
    ''' Terrains, sky domes, cameras and fog are only appended, with their lists created on first
    ''' use. They get no ObjectIndexer entry and are found by list position alone.
    ''' </summary>
    Public Overridable Sub AddTerrain(ByVal Terrain As Terrain)
        If Me.TerrainList Is Nothing = True Then Me.TerrainList = New List(Of Terrain)
        Me.TerrainList.Add(Terrain)

    End Sub

    Public Overridable Sub AddSkyDome(ByVal Sky As SkyDome)
        If Me.SkyLists Is Nothing Then Me.SkyLists = New List(Of SkyDome)
        Me.SkyLists.Add(Sky)
    End Sub

    ''' <summary>
    ''' Appending a camera leaves SelectedCamera unchanged.
    ''' </summary>
    Public Overridable Sub AddCamera(ByVal Camera As Camera)
        If Me.Cameras Is Nothing Then Me.Cameras = New List(Of Camera)
        Cameras.Add(Camera)

    End Sub

    Public Overridable Sub AddFog(ByVal FogObject As Fog)
        If Me.FogList Is Nothing Then Me.FogList = New List(Of Fog)
        Me.FogList.Add(FogObject)
    End Sub

    ''' <summary>
    ''' The entry's Index is the grid's list position, which is Count - 1 right after Add. No Radius
    ''' is assigned for grids.
    ''' </summary>
    Public Overridable Sub AddLineGrid(ByVal Grid As LineGrid)
        If Me.LineGrids Is Nothing Then Me.LineGrids = New List(Of LineGrid)
        Me.LineGrids.Add(Grid)

        Dim NewLineGird As New ObjectIndex

        NewLineGird.Index = Me.LineGrids.Count - 1
        NewLineGird.ObjectType = ObjectType.LineGrid
        ' A grid's Position comes from its World translation rather than from a bounding sphere.
        NewLineGird.Position = Me.LineGrid(NewLineGird.Index).World.Position
        NewLineGird.Enabled = True

        Me.ObjectIndexer.Add(NewLineGird)

        ' Organize is called after the entry is already in ObjectIndexer, and it is given the same
        ' list position and type.
        Me.Organize(Me.LineGrids.Count - 1, ObjectType.LineGrid)

    End Sub

    ''' <summary>
    ''' Animated meshes are indexed at their bounding sphere. For example, a mesh that becomes the
    ''' third item in Animations gets Index 2 with ObjectType.AnimatedMesh.
    ''' </summary>
    Public Overridable Sub AddAnimation(ByVal Animation As AnimatedMesh)
        If Me.Animations Is Nothing = True Then
            Me.Animations = New List(Of AnimatedMesh)
        End If

        Me.Animations.Add(Animation)
        Dim NewMesh As New ObjectIndex

        NewMesh.Index = Me.Animations.Count - 1
        NewMesh.ObjectType = ObjectType.AnimatedMesh
        NewMesh.Position = Me.Animations(NewMesh.Index).BoundingSphere.Center
        NewMesh.Radius = Me.Animations(NewMesh.Index).BoundingSphere.Radius
        Me.ObjectIndexer.Add(NewMesh)
        NewMesh.Enabled = True

        Me.Organize(Me.Animations.Count - 1, ObjectType.AnimatedMesh)

    End Sub

    ''' <summary>
    ''' Animation editors go to AnimationLayers. RemoveObject clears them through either
    ''' ObjectType.AnimationEditor or ObjectType.Bone.
    ''' </summary>
    Public Overridable Sub AddAnimation(ByVal Animation As AnimationEditor)
        If Me.AnimationLayers Is Nothing = True Then
            Me.AnimationLayers = New List(Of AnimationEditor)
        End If

        Me.AnimationLayers.Add(Animation)
        Dim NewMesh As New ObjectIndex

        NewMesh.Index = Me.AnimationLayers.Count - 1
        NewMesh.ObjectType = ObjectType.AnimationEditor
        NewMesh.Position = Animation.BoundingSphere.Center
        NewMesh.Radius = Animation.BoundingSphere.Radius
        Me.ObjectIndexer.Add(NewMesh)
        NewMesh.Enabled = True

        Me.Organize(Me.AnimationLayers.Count - 1, ObjectType.AnimationEditor)

    End Sub

    ''' <summary>
    ''' Of the Add methods here, only geometries get empty AlphaMaterials and OpaqueMaterials lists.
    ''' ReconstructIndex calls Clear on those lists, so a Geometry entry without them would throw
    ''' there.
    ''' </summary>
    Public Sub AddGeometry(ByVal Geometry As Geometry)
        If Me.Geometries Is Nothing Then Me.Geometries = New List(Of Geometry)
        Me.Geometries.Add(Geometry)

        Dim NewMesh As New ObjectIndex
        NewMesh.Index = Me.Geometries.Count - 1
        NewMesh.AlphaMaterials = New List(Of Integer)
        NewMesh.OpaqueMaterials = New List(Of Integer)
        NewMesh.ObjectType = ObjectType.Geometry
        NewMesh.Position = Me.Geometries(NewMesh.Index).BoundingSphere.Center
        NewMesh.Radius = Me.Geometries(NewMesh.Index).BoundingSphere.Radius
        NewMesh.Enabled = True
        Me.ObjectIndexer.Add(NewMesh)


        ' The position handed to Organize matches NewMesh.Index. RemoveObject keeps that match
        ' when earlier geometries are removed.
        Me.Organize(Me.Geometries.Count - 1, ObjectType.Geometry)

    End Sub

    ''' <summary>
    ''' Sprites and animated sprites are only appended: no ObjectIndexer entry is made and Organize
    ''' is not called.
    ''' </summary>
    Public Sub AddSprite(ByVal Sprite As Nimbus2D.Sprite)
        If Me.Sprites Is Nothing = True Then
            Me.Sprites = New List(Of Nimbus2D.Sprite)
        End If

        Me.Sprites.Add(Sprite)

    End Sub

    Public Sub AddAnimatedSprite(ByVal AnimatedSprite As Nimbus2D.AnimatedSprite)
        If Me.AnimatedSprites Is Nothing = True Then
            Me.AnimatedSprites = New List(Of Nimbus2D.AnimatedSprite)
        End If

        Me.AnimatedSprites.Add(AnimatedSprite)

    End Sub

    ''' <summary>
    ''' Billboards take Position from the billboard itself and Radius from its bounding sphere.
    ''' </summary>
    Public Sub AddBillboard(ByVal Billboard As Billboard)
        If Me.BillBoards Is Nothing Then
            Me.BillBoards = New List(Of Billboard)
        End If

        Me.BillBoards.Add(Billboard)

        Dim NewBillBoard As New ObjectIndex

        NewBillBoard.Index = Me.BillBoards.Count - 1
        NewBillBoard.ObjectType = ObjectType.Billboard
        NewBillBoard.Position = Me.BillBoards(NewBillBoard.Index).Position
        NewBillBoard.Radius = Me.BillBoards(NewBillBoard.Index).BoundingSphere.Radius
        NewBillBoard.Enabled = True
        Me.ObjectIndexer.Add(NewBillBoard)

        Me.Organize(Me.BillBoards.Count - 1, ObjectType.Billboard)

    End Sub

    ''' <summary>
    ''' Particle systems follow the billboard pattern: Position from the system, Radius from its
    ''' bounding sphere.
    ''' </summary>
    Public Sub AddParticleSystem(ByVal ParticleSystem As ParticleSystem)
        If Me.ParticleSystems Is Nothing Then Me.ParticleSystems = New List(Of ParticleSystem)
        Me.ParticleSystems.Add(ParticleSystem)

        Dim NewParticleSystem As New ObjectIndex
        NewParticleSystem.Index = Me.ParticleSystems.Count - 1
        NewParticleSystem.ObjectType = ObjectType.ParticleSystem
        NewParticleSystem.Position = Me.ParticleSystems(NewParticleSystem.Index).Position
        NewParticleSystem.Radius = Me.ParticleSystems(NewParticleSystem.Index).BoundingSphere.Radius
        NewParticleSystem.Enabled = True
        Me.ObjectIndexer.Add(NewParticleSystem)

        Me.Organize(Me.ParticleSystems.Count - 1, ObjectType.ParticleSystem)

    End Sub

    ''' <summary>
    ''' The light is stored in Lights and registered with the given Core. Then the core light at
    ''' Lights.Count - 1 is updated, which targets the new light only while the core's lights and
    ''' this list grow index for index.
    ''' </summary>
    Public Sub AddLight(ByVal Light As Light, ByVal Core As Core)
        If Me.Lights Is Nothing = True Then Me.Lights = New List(Of Light)
        Me.Lights.Add(Light)
        Core.AddLight(Me.Lights(Me.Lights.Count - 1))
        Core(Me.Lights.Count - 1).Update()

    End Sub

    ''' <summary>
    ''' The texture, cube texture, volume texture, stage, material and render-state adders only
    ''' append. RemoveObject later addresses these objects by list position.
    ''' </summary>
    Public Sub AddExtraTextures(ByVal ExtraTexture As Texture)
        If Me.ExtraTextures Is Nothing Then
            Me.ExtraTextures = New List(Of Texture)

        End If

        Me.ExtraTextures.Add(ExtraTexture)
    End Sub

    Public Sub AddCubeTextures(ByVal CubeTexture As CubeTexture)
        If Me.CubeTextures Is Nothing Then
            Me.CubeTextures = New List(Of CubeTexture)
        End If

        Me.CubeTextures.Add(CubeTexture)
    End Sub

    Public Sub AddVolumenTexture(ByVal VolumenTexture As VolumeTexture)
        If Me.VolumenTextures Is Nothing Then
            Me.VolumenTextures = New List(Of VolumeTexture)
        End If

        Me.VolumenTextures.Add(VolumenTexture)
    End Sub


    Public Sub AddExtraTextureStage(ByVal ExtraStage As TextureStage)
        If Me.ExtraTextureStages Is Nothing Then
            Me.ExtraTextureStages = New List(Of TextureStage)

        End If

        Me.ExtraTextureStages.Add(ExtraStage)


    End Sub

    Public Sub AddExtraMaterial(ByVal ExtraMaterial As BaseMaterial)
        If Me.ExtraMaterials Is Nothing Then
            Me.ExtraMaterials = New List(Of BaseMaterial)

        End If
        Me.ExtraMaterials.Add(ExtraMaterial)


    End Sub

    ''' <summary>
    ''' Before the effect is stored, every parameter that has a value and a SemanticID of -1 is
    ''' marked Automatic. Other parameters keep their flag. The effect is appended last, so its list
    ''' position sets its turn in OnPreProcessEvent.
    ''' </summary>
    Public Sub AddEffect(ByVal Effect As Effect)
        If Me.Effects Is Nothing Then Me.Effects = New List(Of Effect)

        Dim LParameter As EffectParameter

        For Z = 0 To Effect.Parameters.Count - 1


            LParameter = Effect.Parameters(Z)

            If LParameter.ParameterValue Is Nothing = False And LParameter.SemanticID = -1 Then
                LParameter.Automatic = True
            End If
        Next

        Effects.Add(Effect)


    End Sub

    Public Sub AddExtraRenderState(ByVal RenderState As RenderState)
        If Me.ExtraRenderStates Is Nothing Then
            Me.ExtraRenderStates = New List(Of RenderState)

        End If
        Me.ExtraRenderStates.Add(RenderState)

    End Sub

    ''' <summary>
    ''' Removes one object, given its position in its type's list. For indexed types, ObjectIndexer
    ''' is renumbered so surviving entries still point at the same objects. The removed object's
    ''' entry is deleted, the object is disposed if required, and then it leaves its list.
    ''' DisposeResouces applies only to some types: lights, textures, stages, cube and volume
    ''' textures are always disposed, while cameras, fog, materials and render states never are.
    ''' </summary>
    Public Overridable Sub RemoveObject(ByVal ObjectIndex As Integer, ByVal ObjectType As ObjectType, Optional ByVal DisposeResouces As Boolean = True)

        Dim Counter, indexcount As Integer


        'Verify if exist a object in the specific index
        If ObjectIndex < 0 Then
            ' Negative positions return at once. Each type checks its own upper bound below, and
            ' an out-of-range position does nothing.
            Exit Sub
        End If

        'Remove the object
        Select Case ObjectType
            Case ObjectType.Camera
                ' For example, with four cameras and SelectedCamera 2: removing 1 gives 1 (the
                ' same camera), removing 2 gives 1 (the previous camera), and removing 3 leaves 2.
                If ObjectIndex >= 0 And ObjectIndex <= Me.Cameras.Count - 1 Then
                    Me.Cameras(ObjectIndex) = Nothing
                    Me.Cameras.RemoveAt(ObjectIndex)
                    'Verify if the camera removed is the current camera
                    If ObjectIndex = Me.SelectedCamera Then
                        'Reorganize the camera list and update the current camera
                        If Me.SelectedCamera <> 0 Then
                            Me.SelectedCamera -= 1
                        ElseIf Me.Cameras.Count = 0 Then
                            Me.SelectedCamera = -1
                        Else
                            Me.SelectedCamera = 0
                            Me.Camera(Me.SelectedCamera).ApplyLensChanges()
                        End If

                    ElseIf ObjectIndex < Me.SelectedCamera Then
                        Me.SelectedCamera -= 1
                    End If
                End If
            Case ObjectType.fog
                If ObjectIndex >= 0 And ObjectIndex <= Me.FogList.Count - 1 Then
                    Me.FogList(ObjectIndex) = Nothing
                    Me.FogList.RemoveAt(ObjectIndex)
                End If
            Case ObjectType.AnimatedSprite
                If ObjectIndex >= 0 And ObjectIndex <= Me.AnimatedSprites.Count - 1 Then
                    ' Sprites are added with no ObjectIndexer entry (AddSprite), so one is removed only if found.
                    indexcount = -1
                    For Counter = 0 To Me.ObjectIndexer.Count - 1
                        If Me.ObjectIndexer(Counter).ObjectType = ObjectType.AnimatedSprite Then
                            If Me.ObjectIndexer(Counter).Index > ObjectIndex Then
                                ' Entries above the removed position move down one. Each entry is
                                ' copied to a local, changed, and written back so the change
                                ' reaches the list even when ObjectIndex is a value type.
                                Dim LObjectIndexer As ObjectIndex = Me.ObjectIndexer(Counter)
                                LObjectIndexer.Index -= 1
                                Me.ObjectIndexer(Counter) = LObjectIndexer
                            ElseIf Me.ObjectIndexer(Counter).Index = ObjectIndex Then
                                indexcount = Counter
                            End If
                        End If
                    Next

                    If indexcount > -1 Then Me.ObjectIndexer.RemoveAt(indexcount)
                    If DisposeResouces = True Then
                        ' The sprite is disposed on request before its slot is cleared and
                        ' removed.
                        Me.AnimatedSprites(ObjectIndex).Dispose()
                    End If
                    Me.AnimatedSprites(ObjectIndex) = Nothing
                    Me.AnimatedSprites.RemoveAt(ObjectIndex)
                End If
            Case ObjectType.AnimatedMesh
                If ObjectIndex >= 0 And ObjectIndex <= Me.Animations.Count - 1 Then
                    ' Animated meshes use the same renumbering; indexcount records which indexer
                    ' entry belongs to the removed mesh.
                    For Counter = 0 To Me.ObjectIndexer.Count - 1
                        If Me.ObjectIndexer(Counter).ObjectType = ObjectType.AnimatedMesh Then
                            If Me.ObjectIndexer(Counter).Index > ObjectIndex Then
                                Dim LObjectIndexer As ObjectIndex = Me.ObjectIndexer(Counter)
                                LObjectIndexer.Index -= 1
                                Me.ObjectIndexer(Counter) = LObjectIndexer
                            ElseIf Me.ObjectIndexer(Counter).Index = ObjectIndex Then
                                indexcount = Counter
                            End If
                        End If
                    Next

                    ' The index entry goes before the mesh. Its Index equals ObjectIndex, so
                    ' keeping it would leave it pointing at whatever mesh shifts into that slot.
                    Me.ObjectIndexer.RemoveAt(indexcount)
                    ' The Disposed check means a mesh already disposed is not disposed again.
                    If DisposeResouces = True AndAlso Me.Animations(ObjectIndex).Disposed = False Then Me.Animations(ObjectIndex).Dispose()
                    Me.Animations.RemoveAt(ObjectIndex)
                End If
            Case ObjectType.BaseMaterial
                If ObjectIndex >= 0 And ObjectIndex <= Me.ExtraMaterials.Count - 1 Then
                    Me.ExtraMaterials.RemoveAt(ObjectIndex)
                End If
            Case ObjectType.Billboard
                If ObjectIndex >= 0 And ObjectIndex <= Me.BillBoards.Count - 1 Then
                    For Counter = 0 To Me.ObjectIndexer.Count - 1
                        If Me.ObjectIndexer(Counter).ObjectType = ObjectType.Billboard Then
                            If Me.ObjectIndexer(Counter).Index > ObjectIndex Then
                                Dim LObjectIndexer As ObjectIndex = Me.ObjectIndexer(Counter)
                                LObjectIndexer.Index -= 1
                                Me.ObjectIndexer(Counter) = LObjectIndexer
                            ElseIf Me.ObjectIndexer(Counter).Index = ObjectIndex Then
                                indexcount = Counter
                            End If
                        End If
                    Next

                    Me.ObjectIndexer.RemoveAt(indexcount)

                    If DisposeResouces = True AndAlso Me.BillBoards(ObjectIndex).Disposed = False Then Me.BillBoards(ObjectIndex).Dispose()
                    Me.BillBoards.RemoveAt(ObjectIndex)
                End If
            ' Bone removes from AnimationLayers and renumbers AnimationEditor entries, doing the
            ' same work as the AnimationEditor case below.
            Case ObjectType.Bone
                If ObjectIndex >= 0 And ObjectIndex <= Me.AnimationLayers.Count - 1 Then
                    For Counter = 0 To Me.ObjectIndexer.Count - 1
                        If Me.ObjectIndexer(Counter).ObjectType = ObjectType.AnimationEditor Then
                            If Me.ObjectIndexer(Counter).Index > ObjectIndex Then
                                Dim LObjectIndexer As ObjectIndex = Me.ObjectIndexer(Counter)
                                LObjectIndexer.Index -= 1
                                Me.ObjectIndexer(Counter) = LObjectIndexer
                            ElseIf Me.ObjectIndexer(Counter).Index = ObjectIndex Then
                                indexcount = Counter
                            End If
                        End If
                    Next

                    Me.ObjectIndexer.RemoveAt(indexcount)

                    If DisposeResouces = True AndAlso Me.AnimationLayers(ObjectIndex).Disposed = False Then Me.AnimationLayers(ObjectIndex).Dispose()
                    Me.AnimationLayers.RemoveAt(ObjectIndex)
                End If

            Case ObjectType.AnimationEditor
                If ObjectIndex >= 0 And ObjectIndex <= Me.AnimationLayers.Count - 1 Then
                    For Counter = 0 To Me.ObjectIndexer.Count - 1
                        If Me.ObjectIndexer(Counter).ObjectType = ObjectType.AnimationEditor Then
                            If Me.ObjectIndexer(Counter).Index > ObjectIndex Then
                                Dim LObjectIndexer As ObjectIndex = Me.ObjectIndexer(Counter)
                                LObjectIndexer.Index -= 1
                                Me.ObjectIndexer(Counter) = LObjectIndexer
                            ElseIf Me.ObjectIndexer(Counter).Index = ObjectIndex Then
                                indexcount = Counter
                            End If
                        End If
                    Next

                    Me.ObjectIndexer.RemoveAt(indexcount)

                    If DisposeResouces = True AndAlso Me.AnimationLayers(ObjectIndex).Disposed = False Then Me.AnimationLayers(ObjectIndex).Dispose()
                    Me.AnimationLayers.RemoveAt(ObjectIndex)
                End If
            ' Effects have no ObjectIndexer entry, so only the list shrinks. Every later effect
            ' moves up one place in the OnPreProcessEvent sweeps.
            Case ObjectType.Effect
                If ObjectIndex >= 0 And ObjectIndex <= Me.Effects.Count - 1 Then

                    If DisposeResouces = True AndAlso Me.Effects(ObjectIndex).Disposed = False Then Me.Effects(ObjectIndex).Dispose()


                    Me.Effects.RemoveAt(ObjectIndex)
                End If
            Case ObjectType.Geometry
                If ObjectIndex >= 0 And ObjectIndex <= Me.Geometries.Count - 1 Then
                    For Counter = 0 To Me.ObjectIndexer.Count - 1
                        If Me.ObjectIndexer(Counter).ObjectType = ObjectType.Geometry Then
                            If Me.ObjectIndexer(Counter).Index > ObjectIndex Then
                                Dim LObjectIndexer As ObjectIndex = Me.ObjectIndexer(Counter)
                                LObjectIndexer.Index -= 1
                                Me.ObjectIndexer(Counter) = LObjectIndexer
                            ElseIf Me.ObjectIndexer(Counter).Index = ObjectIndex Then
                                indexcount = Counter
                            End If
                        End If
                    Next

                    Me.ObjectIndexer.RemoveAt(indexcount)

                    If DisposeResouces = True AndAlso Me.Geometries(ObjectIndex).Disposed = False Then Me.Geometries(ObjectIndex).Dispose()
                    Me.Geometries.RemoveAt(ObjectIndex)


                End If
            ' Lights are switched off and disposed whatever DisposeResouces says. They are removed
            ' from Lights only, with no call on the Core passed to AddLight.
            Case ObjectType.Light
                If ObjectIndex >= 0 And ObjectIndex <= Me.Lights.Count - 1 Then
                    Me.Lights(ObjectIndex).Enabled = False
                    Me.Lights(ObjectIndex).Dispose()
                    Me.Lights(ObjectIndex) = Nothing
                    Me.Lights.RemoveAt(ObjectIndex)
                End If
            Case ObjectType.LineGrid
                If ObjectIndex >= 0 And ObjectIndex <= Me.LineGrids.Count - 1 Then
                    For Counter = 0 To Me.ObjectIndexer.Count - 1
                        If Me.ObjectIndexer(Counter).ObjectType = ObjectType.LineGrid Then
                            If Me.ObjectIndexer(Counter).Index > ObjectIndex Then
                                Dim LObjectIndexer As ObjectIndex = Me.ObjectIndexer(Counter)
                                LObjectIndexer.Index -= 1
                                Me.ObjectIndexer(Counter) = LObjectIndexer
                            ElseIf Me.ObjectIndexer(Counter).Index = ObjectIndex Then
                                indexcount = Counter
                            End If
                        End If
                    Next

                    Me.ObjectIndexer.RemoveAt(indexcount)


                    ' Line grids are disposed on request with no Disposed check.
                    If DisposeResouces = True Then Me.LineGrids(ObjectIndex).Dispose()
                    Me.LineGrids.RemoveAt(ObjectIndex)
                End If
            Case ObjectType.ParticleSystem
                If ObjectIndex >= 0 And ObjectIndex <= Me.ParticleSystems.Count - 1 Then
                    For Counter = 0 To Me.ObjectIndexer.Count - 1
                        If Me.ObjectIndexer(Counter).ObjectType = ObjectType.ParticleSystem Then
                            If Me.ObjectIndexer(Counter).Index > ObjectIndex Then
                                Dim LObjectIndexer As ObjectIndex = Me.ObjectIndexer(Counter)
                                LObjectIndexer.Index -= 1
                                Me.ObjectIndexer(Counter) = LObjectIndexer
                            ElseIf Me.ObjectIndexer(Counter).Index = ObjectIndex Then
                                indexcount = Counter
                            End If
                        End If
                    Next

                    Me.ObjectIndexer.RemoveAt(indexcount)

                    If DisposeResouces = True AndAlso Me.ParticleSystems(ObjectIndex).Disposed = False Then Me.ParticleSystems(ObjectIndex).Dispose()
                    Me.ParticleSystems(ObjectIndex) = Nothing
                    Me.ParticleSystems.RemoveAt(ObjectIndex)
                End If
            Case ObjectType.RenderState
                If ObjectIndex >= 0 And ObjectIndex <= Me.ExtraRenderStates.Count - 1 Then
                    Me.ExtraRenderStates(ObjectIndex) = Nothing
                    Me.ExtraRenderStates.RemoveAt(ObjectIndex)
                End If
            Case ObjectType.Sprite
                If ObjectIndex >= 0 And ObjectIndex <= Me.Sprites.Count - 1 Then
                    ' Sprites are added with no ObjectIndexer entry (AddSprite), so one is removed only if found.
                    indexcount = -1
                    For Counter = 0 To Me.ObjectIndexer.Count - 1
                        If Me.ObjectIndexer(Counter).ObjectType = ObjectType.Sprite Then
                            If Me.ObjectIndexer(Counter).Index > ObjectIndex Then
                                Dim LObjectIndexer As ObjectIndex = Me.ObjectIndexer(Counter)
                                LObjectIndexer.Index -= 1
                                Me.ObjectIndexer(Counter) = LObjectIndexer
                            ElseIf Me.ObjectIndexer(Counter).Index = ObjectIndex Then
                                indexcount = Counter
                            End If
                        End If
                    Next

                    If indexcount > -1 Then Me.ObjectIndexer.RemoveAt(indexcount)

                    If DisposeResouces = True AndAlso Me.Sprites(ObjectIndex).Disposed = False Then Me.Sprites(ObjectIndex).Dispose()
                    Me.Sprites.RemoveAt(ObjectIndex)
                End If
            ' Textures, texture stages, cube textures and volume textures are disposed whatever
            ' DisposeResouces says.
            Case ObjectType.Texture
                If ObjectIndex >= 0 And ObjectIndex <= Me.ExtraTextures.Count - 1 Then
                    Me.ExtraTextures(ObjectIndex).Dispose()
                    Me.ExtraTextures(ObjectIndex) = Nothing
                    Me.ExtraTextures.RemoveAt(ObjectIndex)
                End If
            Case ObjectType.TextureStage
                If ObjectIndex >= 0 And ObjectIndex <= Me.ExtraTextureStages.Count - 1 Then
                    Me.ExtraTextureStages(ObjectIndex).Dispose()
                    Me.ExtraTextureStages(ObjectIndex) = Nothing
                    Me.ExtraTextureStages.RemoveAt(ObjectIndex)
                End If
            Case ObjectType.CubeTexture
                If ObjectIndex >= 0 And ObjectIndex <= Me.CubeTextures.Count - 1 Then
                    Me.CubeTextures(ObjectIndex).Dispose()
                    Me.CubeTextures(ObjectIndex) = Nothing
                    Me.CubeTextures.RemoveAt(ObjectIndex)
                End If
            Case ObjectType.VolumenTexture
                If ObjectIndex >= 0 And ObjectIndex <= Me.VolumenTextures.Count - 1 Then
                    Me.VolumenTextures(ObjectIndex).Dispose()
                    Me.VolumenTextures(ObjectIndex) = Nothing
                    Me.VolumenTextures.RemoveAt(ObjectIndex)
                End If
            ' ObjectType.None leaves without changing anything.
            Case ObjectType.None
                Exit Sub
            Case ObjectType.Sky
                ' For example, with CurrentSky1 at 3: removing 1 makes it 2, removing 3 makes it
                ' -1, and removing 4 leaves it at 3.
                If ObjectIndex >= 0 And ObjectIndex < Me.SkyLists.Count Then
                    If DisposeResouces = True Then Me.SkyLists(ObjectIndex).Dispose()
                    Me.SkyLists.RemoveAt(ObjectIndex)
                    If Me.CurrentSky1 = ObjectIndex Then Me.CurrentSky1 = -1 Else If Me.CurrentSky1 > ObjectIndex Then Me.CurrentSky1 -= 1
                End If
            Case ObjectType.Terrain
                If ObjectIndex >= 0 And ObjectIndex < Me.TerrainList.Count Then
                    ' The current terrain uses the same rule as skies: a match becomes -1 and a
                    ' higher index moves down one. It is adjusted before the terrain is disposed.
                    If Me.CurrentTerrain1 = ObjectIndex Then Me.CurrentTerrain1 = -1 Else If Me.CurrentTerrain1 > ObjectIndex Then Me.CurrentTerrain1 -= 1

                    If DisposeResouces = True Then Me.TerrainList(ObjectIndex).Dispose()
                    Me.TerrainList(ObjectIndex) = Nothing
                    Me.TerrainList.RemoveAt(ObjectIndex)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' For every Geometry entry in ObjectIndexer, rebuilds its material slots into transparent and
    ''' opaque lists. Only slots below both NumberOfMaterials and SubsetCount are listed. For
    ''' example, 4 materials and 3 subsets give slots 0 to 2, and slot 3 appears in neither list.
    ''' </summary>
    Public Sub ReconstructIndex()

        For C = 0 To Me.ObjectIndexer.Count - 1

            If Me.ObjectIndexer(C).ObjectType = ObjectType.Geometry Then
                ' Clearing first lets the method run repeatedly without duplicate slots. It
                ' depends on the lists AddGeometry creates.
                Me.ObjectIndexer(C).OpaqueMaterials.Clear()
                Me.ObjectIndexer(C).AlphaMaterials.Clear()
                For Y = 0 To Me.Geometries(Me.ObjectIndexer(C).Index).NumberOfMaterials - 1
                    If Y <= Me.Geometries(Me.ObjectIndexer(C).Index).SubsetCount - 1 Then
                        ' ContainsTransparency decides the list. For example, slots 0 and 2 opaque
                        ' with slot 1 transparent give OpaqueMaterials 0 and 2 and AlphaMaterials
                        ' 1.
                        If Me.Geometries(Me.ObjectIndexer(C).Index)(Y).ContainsTransparency = True Then
                            Me.ObjectIndexer(C).AlphaMaterials.Add(Y)
                        Else
                            Me.ObjectIndexer(C).OpaqueMaterials.Add(Y)
                        End If
                    End If


                Next
            End If
        Next

    End Sub

End Class
