' Holds a scene's content in separate lists: geometries, animations, sprites, billboards, lights,
' cameras, effects, particle systems, skies, fogs, terrains and extra textures. Index lookups
' return Nothing instead of throwing, and name lookups return the first match. The constructor
' that takes a Core subscribes the scene to that core's frame and pre/post-process events and,
' separately, to its device-lost and reset events. OnLost frees device resources of geometries,
' billboards, particle systems and skies, and OnReset rebuilds them, so the two bracket a device
' reset. OnPostProcessEvent runs each qualifying post-scene effect over a screen quad, chaining
' effects through the quad's scene texture when the list holds more than one.
Imports System
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Class NimbusScene
    Implements IDisposable

    'Nimbus Scene File Version
    Const CurrentFileVersion As Single = 1.0!
    ''' <summary>
    ''' Array of accepted file version numbers; it currently holds only 1.0, the same value as
    ''' CurrentFileVersion.
    ''' </summary>
    Dim SupportedFileVersions() As Single = {1.0!}
    Dim NumObj As Integer
    Private TextureAccessList As New List(Of String)
    Private TextureCreatedData As New List(Of Array)
    Private StreamWriter As System.IO.BinaryWriter
    Private File As System.IO.FileStream
    Private StreamReader As System.IO.BinaryReader
    ''' <summary>
    ''' Flag for the IDisposable pattern the class implements; it starts False.
    ''' </summary>
    Private disposedValue As Boolean
    'Nimbus Scene Structures
    Const SceneEnviromentMap As Short = 200
    ''' <summary>
    ''' Short tag values grouped by numeric range; the render state tags use the 200s, next to
    ''' SceneEnviromentMap at 200.
    ''' </summary>
    Const GlobalRenderStatteToken As Short = 201

    Const SingleRenderStateToken As Short = 203

    ''' <summary>
    ''' Camera and light tags sit in the 1000s, apart from the geometry block that follows.
    ''' </summary>
    Const CameraToken As Short = 1001
    Const LightToken As Short = 1002


    ''' <summary>
    ''' Geometry tags span 2000 to 2010, with the per-part tags for indices, attributes, attribute
    ''' table, vertices and material numbered 2002 to 2006.
    ''' </summary>
    Const GeometryInfo As Short = 2000
    Const GeometryToken As Short = 2001
    Const GeometryIndicesToken As Short = 2002
    Const GeometryAttributesToken As Short = 2003
    Const GeometryAttributeTableToken As Short = 2004
    Const GeometryVerticesToken As Short = 2005
    Const GeometryMaterialToken As Short = 2006
    Const GeometryEnd As Short = 2010

    ''' <summary>
    ''' Texture tags use 299 to 320, placed directly after the render state range in the 200s.
    ''' </summary>
    Const ExtraTexturesToken As Short = 299
    Const TextureToken As Short = 300
    Const TextureStageToken As Short = 301
    Const CubeTextureToken As Short = 310
    Const VolumeTextureToken As Short = 320

    ''' <summary>
    ''' Sprite, billboard and particle system tags use the 3000s and 4000s, and fog and sky tags use
    ''' the 5000s.
    ''' </summary>
    Const SpritesToken As Short = 3000
    Const SpriteToken As Short = 3001
    Const AnimatedSpritesToken As Short = 3010
    Const BillboardsToken As Short = 3011
    Const BillboardToken As Short = 3012
    Const ParticleSystemsToken As Short = 4000
    Const ParticleSystemToken As Short = 4001
    Const FogsToken As Short = 5000
    Const FogToken As Short = 5001

    Const SkysToken As Short = 5100
    Const SkyToken As Short = 5101
    Const SkyVolumeTexture As Short = 5102

    ''' <summary>
    ''' Animation, skinning and bone tags share the 6000 to 6202 range, and terrain and effect tags
    ''' use the 7000s and 8000s.
    ''' </summary>
    Const AnimationsToken As Short = 6000
    Const AnimationToken As Short = 6001
    Const GeometryLayersGroupToken As Short = 6002
    Const GeometryLayerToken As Short = 6003

    Const AnimationSkinToken As Short = 6007
    Const AnimationFrameLayerToken As Short = 6008
    Const BoneAnimationsToken As Short = 6009
    Const BoneVertexInfluencesToken As Short = 6011
    Const BoneWeightInfluencesToken As Short = 6012
    Const BoneCombinationTableToken As Short = 6013
    Const AnimationMaterialListToken As Short = 6014

    Const AnimationLayerCollectionToken As Short = 6100
    Const AnimationLayerToken As Short = 6101
    Const RootBoneCollectionToken As Short = 6201
    Const RootBoneToken As Short = 6202

    Const TerainToken As Short = 7000
    Const EffectCollectionToken As Short = 8000
    Const EffectToken As Short = 8001
    ''' <summary>
    ''' EOS holds 10000, which is larger than every other tag value declared here.
    ''' </summary>
    Const EOS As Short = 10000

    ''' <summary>
    ''' Set only by the constructor that takes a Core. The parameterless constructor leaves it
    ''' Nothing, and the EnvironmentMap property checks for that case.
    ''' </summary>
    Private CoreRef As Core

    Friend SaveEffectAsReference As Boolean


    'General Information About the Scene
    Friend GlobalRenderState1 As New RenderState
    ''' <summary>
    ''' Each kind of content has its own List. The properties below wrap these lists, pairing an
    ''' index accessor that returns Nothing when out of range with a Count property.
    ''' </summary>
    Friend Animations As New List(Of AnimatedMesh)
    Friend AnimationLayers As New List(Of AnimationEditor)
    Friend Geometries As New List(Of Geometry)
    Friend Sprites As New List(Of Nimbus2D.Sprite)
    Friend AnimatedSprites As New List(Of Nimbus2D.AnimatedSprite)
    Friend BillBoards As New List(Of Billboard)
    Friend Lights As New List(Of Light)

    ''' <summary>
    ''' ExtraTextures, ExtraRenderStates and ExtraMaterials are exposed read-only through index and
    ''' count properties further down.
    ''' </summary>
    Friend ExtraTextures As New List(Of Texture)
    Friend ExtraTextureStages As New List(Of TextureStage)
    Friend ExtraRenderStates As New List(Of RenderState)
    Friend ExtraMaterials As New List(Of BaseMaterial)

    ''' <summary>
    ''' Walked in list order by OnPostProcessEvent. The order of this list is the order in which
    ''' post-scene effects are applied.
    ''' </summary>
    Friend Effects As New List(Of Effect)
    Friend ParticleSystems As New List(Of ParticleSystem)

    Friend VolumenTextures As New List(Of VolumeTexture)
    Friend CubeTextures As New List(Of CubeTexture)

    Public ObjectIndexer As New List(Of ObjectIndex)

    Friend Cameras As New List(Of Camera)
    ''' <summary>
    ''' Starts at -1, the same starting value used by CurrentSky1 and CurrentTerrain1.
    ''' </summary>
    Friend CurrentPostRenderEffect As Integer = -1
    ''' <summary>
    ''' Backing field for Enabled; a new scene starts enabled.
    ''' </summary>
    Private Enabled1 As Boolean = True
    Friend LineGrids As New List(Of LineGrid)
    ''' <summary>
    ''' A single instance that the SceneInformation getter refreshes and returns on every read, so
    ''' all holders of it see the latest counts.
    ''' </summary>
    Friend MyInfo As New SceneInformation
    ''' <summary>
    ''' Backing field for CompressTextures; it defaults to True.
    ''' </summary>
    Friend SaveCompressedTextures As Boolean = True

    '*****************************************************************************
    'Added 5/18/04
    Friend SkyLists As New List(Of SkyDome)
    ''' <summary>
    ''' -1 means no sky is selected. The CurrentSky setter falls back to this value for any index
    ''' outside SkyLists.
    ''' </summary>
    Friend CurrentSky1 As Integer = -1

    '*****************************************************************************
    'Added 8/13/04
    Friend FogList As New List(Of Fog)

    '*****************************************************************************
    'Added 08/16/04 version 1.6
    Friend TerrainList As New List(Of Terrain)
    ''' <summary>
    ''' Unlike CurrentSky, the CurrentTerrain setter stores any value it is given, so callers must
    ''' keep it within TerrainList or at -1 themselves.
    ''' </summary>
    Friend CurrentTerrain1 As Integer = -1

    '*****************************************************************************
    'Added 12/15/04 Version 1.6.5
    Friend NeedsToReorganize1 As Boolean
    '*****************************************************************************
    'Added 12/15/04 Version 1.6.5
    Public Property ReorganizeIndices() As Boolean
        Get
            Return NeedsToReorganize1
        End Get
        Set(ByVal Value As Boolean)
            NeedsToReorganize1 = Value
        End Set
    End Property

    '*****************************************************************************
    'Added 03/19/04
    Default Public ReadOnly Property AnimationLayer(ByVal Index As Integer) As AnimationEditor
        Get
            ' This is the class's default property, so scene(i) indexes AnimationLayers. With 3
            ' layers, indexes 3 and -1 both return Nothing, and callers must check for it.
            If Index >= AnimationLayers.Count OrElse Index < 0 Then
                Return Nothing
            End If
            Return AnimationLayers(Index)
        End Get
    End Property

    '*****************************************************************************
    'Added 03/19/04
    Public ReadOnly Property AnimationLayerCount() As Integer
        Get
            Return AnimationLayers.Count
        End Get
    End Property

    '*****************************************************************************
    'Added 03/19/04
    Public Property Enabled() As Boolean
        Get
            Return Enabled1
        End Get
        Set(ByVal Value As Boolean)
            Enabled1 = Value
        End Set
    End Property

    '*****************************************************************************
    'Added 03/19/04
    Friend FrustumCulling As Boolean = True
    ''' <summary>
    ''' Wraps FrustumCulling, which defaults to True.
    ''' </summary>
    Public Property EnableFrustumCulling() As Boolean
        Get
            Return FrustumCulling
        End Get
        Set(ByVal Value As Boolean)
            FrustumCulling = Value
        End Set
    End Property

    '*****************************************************************************
    'Added 08/13/04
    Public Property CurrentTerrain() As Integer
        Get
            Return CurrentTerrain1
        End Get
        Set(ByVal Value As Integer)
            CurrentTerrain1 = Value
        End Set
    End Property

    '*****************************************************************************
    'Added 04/12/04
    Dim SaveReferenceOnly1 As Boolean
    ''' <summary>
    ''' Backed by SaveReferenceOnly1, a field whose name differs from the property's name.
    ''' </summary>
    Public Property SaveTexturePathOnly() As Boolean
        Get
            Return SaveReferenceOnly1
        End Get
        Set(ByVal Value As Boolean)
            SaveReferenceOnly1 = Value
        End Set
    End Property

    '*****************************************************************************
    'Added 09/16/04
    Public Property CompressTextures() As Boolean
        Get
            Return SaveCompressedTextures
        End Get
        Set(ByVal Value As Boolean)
            SaveCompressedTextures = Value
        End Set
    End Property

    '*****************************************************************************
    'Added 08/17/04
    Public ReadOnly Property SceneInformation() As SceneInformation
        Get
            ' The getter rebuilds every count on each read, so its cost grows with the number of
            ' geometries, materials, sprites and particle systems.
            Dim Width As Integer
            Dim i, z, j, m, n As Integer
            Width = 0
            ' Counts are assigned through ToString, so the SceneInformation fields receive text
            ' rather than numbers.
            MyInfo.NumberOfAnimatedSprites = AnimatedSprites.Count.ToString
            MyInfo.NumberOfAnimations = Animations.Count.ToString
            MyInfo.NumberOfGeometries = Geometries.Count.ToString
            MyInfo.NumberOfParticleSystems = ParticleSystems.Count.ToString
            MyInfo.NumberOfSprites = Sprites.Count.ToString
            For z = 0 To Geometries.Count - 1
                ' Adds one for each material whose texture exists and reports Created. A texture
                ' shared by two materials is counted twice.
                For m = 0 To Geometries(z).NumberOfMaterials - 1
                    If Not (Geometries(z).Material(m).Texture Is Nothing) Then
                        If Geometries(z).Material(m).Texture.Created = True Then
                            Width += 1
                        End If
                    End If
                Next
            Next
            For i = 0 To AnimatedSprites.Count - 1
                ' Animated sprites add all of their frames with no Created check. Example: 2
                ' geometries with 4 created textures, one animated sprite with 8 frames, and 2
                ' sprites of which 1 is created give 4 + 8 + 1 = 13.
                Width += AnimatedSprites(i).NumberOfFrames
            Next
            For j = 0 To Sprites.Count - 1
                If Sprites(j).Created = True Then
                    Width += 1
                End If
            Next
            ' Each created particle system counts as one texture.
            For n = 0 To ParticleSystems.Count - 1
                If ParticleSystems(n).Created = True Then
                    Width += 1
                End If
            Next
            ' The total is stored on the shared MyInfo instance, and that same object is returned.
            MyInfo.NumberOfTextures = Width.ToString
            Return MyInfo
        End Get
    End Property

    '*****************************************************************************
    'Added 04/06/04
    Public ReadOnly Property LineGrid(ByVal Index As Integer) As LineGrid
        Get
            ' Uses the same range check as the other index accessors: negative or too-large
            ' indexes return Nothing.
            If Index >= LineGrids.Count OrElse Index < 0 Then
                Return Nothing
            End If
            Return LineGrids(Index)
        End Get
    End Property

    '*****************************************************************************
    'Added 04/06/04
    Public ReadOnly Property LineGridCount() As Integer
        Get
            Return LineGrids.Count
        End Get
    End Property

    '*****************************************************************************
    'Added 08/13/04
    Public ReadOnly Property Fog(ByVal Index As Integer) As Fog
        Get
            ' Fog has two overloads, by index and by name, like Terrain, SkyDome, Billboard,
            ' Sprite and the others.
            If Index >= FogList.Count OrElse Index < 0 Then
                Return Nothing
            End If
            Return FogList(Index)
        End Get
    End Property

    '*****************************************************************************
    'Added 08/13/04
    Public ReadOnly Property Fog(ByVal Name As String) As Fog
        Get
            Dim i As Integer
            For i = 0 To FogList.Count - 1
                ' A linear scan that returns the first fog whose Name equals the argument. If
                ' names repeat, later entries cannot be reached by name, and an unmatched name
                ' returns Nothing.
                If FogList(i).Name = Name Then Return FogList(i)
            Next
            Return Nothing
        End Get
    End Property

    '*****************************************************************************
    'Added 08/13/04
    Public ReadOnly Property FogCount() As Integer
        Get
            Return FogList.Count
        End Get
    End Property

    '*****************************************************************************
    'Added 08/17/04
    Public ReadOnly Property Terrain(ByVal Index As Integer) As Terrain
        Get
            If Index >= TerrainList.Count OrElse Index < 0 Then
                Return Nothing
            End If
            Return TerrainList(Index)
        End Get
    End Property

    '*****************************************************************************
    'Added 08/17/04
    Public ReadOnly Property Terrain(ByVal Name As String) As Terrain
        Get
            Dim i As Integer
            For i = 0 To TerrainList.Count - 1
                ' Same first-match lookup as Fog(Name), over TerrainList.
                If TerrainList(i).Name = Name Then Return TerrainList(i)
            Next
            Return Nothing
        End Get
    End Property

    '*****************************************************************************
    'Added 08/17/04
    Public ReadOnly Property TerrainCount() As Integer
        Get
            Return TerrainList.Count
        End Get
    End Property

    '*****************************************************************************
    'Added 05/18/04
    Public ReadOnly Property SkyDome(ByVal Index As Integer) As SkyDome
        Get
            If Index >= SkyLists.Count OrElse Index < 0 Then
                Return Nothing
            End If
            Return SkyLists(Index)
        End Get
    End Property

    '*****************************************************************************
    'Added 08/17/04
    Public ReadOnly Property SkyDome(ByVal Name As String) As SkyDome
        Get
            Dim i As Integer
            For i = 0 To SkyLists.Count - 1
                ' Same first-match lookup as Fog(Name), over SkyLists.
                If SkyLists(i).Name = Name Then Return SkyLists(i)
            Next
            Return Nothing
        End Get
    End Property

    '*****************************************************************************
    'Added 05/18/04
    Public Property CurrentSky() As Integer
        Get
            Return CurrentSky1
        End Get
        Set(ByVal Value As Integer)
            ' Only an index inside SkyLists is kept. With 2 skies, 1 is stored, while 2 or -5
            ' reset the selection to -1.
            If Value >= 0 AndAlso Value < SkyLists.Count Then
                CurrentSky1 = Value
            Else
                CurrentSky1 = -1
            End If
        End Set
    End Property

    '*****************************************************************************
    'Added 05/18/04
    Public ReadOnly Property SkyCount() As Integer
        Get
            Return SkyLists.Count
        End Get
    End Property

    '*****************************************************************************
    'Added 15/03/04
    Public ReadOnly Property CubeTexture(ByVal index As Integer) As CubeTexture
        Get
            ' CubeTextures and VolumenTextures follow the same Nothing-on-out-of-range rule.
            If index >= CubeTextures.Count OrElse index < 0 Then
                Return Nothing
            End If
            Return CubeTextures(index)
        End Get
    End Property

    '*****************************************************************************
    'Added 15/03/04
    Public ReadOnly Property CubeTextureCount() As Integer
        Get
            Return CubeTextures.Count
        End Get
    End Property

    '*****************************************************************************
    'Added 02/26/04
    Public ReadOnly Property VolumenTexture(ByVal Index As Integer) As VolumeTexture
        Get
            If Index >= VolumenTextures.Count OrElse Index < 0 Then
                Return Nothing
            End If
            Return VolumenTextures(Index)
        End Get
    End Property

    '*****************************************************************************
    'Added 02/26/04
    Public ReadOnly Property VolumenTextureCount() As Integer
        Get
            Return VolumenTextures.Count
        End Get
    End Property

    '*****************************************************************************
    'Added 04/05/04
    Public ReadOnly Property ParticleSystem(ByVal Index As Integer) As ParticleSystem
        Get
            If Index >= ParticleSystems.Count OrElse Index < 0 Then
                Return Nothing
            End If
            Return ParticleSystems(Index)
        End Get
    End Property

    '*****************************************************************************
    'Added 09/08/04
    Public ReadOnly Property ParticleSystem(ByVal Name As String) As ParticleSystem
        Get
            Dim i As Integer
            For i = 0 To ParticleSystems.Count - 1
                ' First-match name lookup over ParticleSystems.
                If ParticleSystems(i).Name = Name Then Return ParticleSystems(i)
            Next
            Return Nothing
        End Get
    End Property

    '*****************************************************************************
    'Added 04/05/04
    Public ReadOnly Property ParticleSystemCount() As Integer
        Get
            Return ParticleSystems.Count
        End Get
    End Property

    '*****************************************************************************
    'Added 06/29/04
    Public ReadOnly Property ExtraMaterial(ByVal Index As Integer) As BaseMaterial
        Get
            If Index >= ExtraMaterials.Count OrElse Index < 0 Then
                Return Nothing
            End If
            Return ExtraMaterials(Index)
        End Get
    End Property

    '*****************************************************************************
    'Added 06/29/04
    Public ReadOnly Property ExtraMaterialcount() As Integer
        Get
            Return ExtraMaterials.Count
        End Get
    End Property

    '*****************************************************************************
    'Added 06/27/04
    Public ReadOnly Property Effect(ByVal Index As Integer) As Effect
        Get
            If Index >= Effects.Count OrElse Index < 0 Then
                Return Nothing
            End If
            Return Effects(Index)
        End Get
    End Property

    '*****************************************************************************
    'Added 05/12/04
    Public Property EnvironmentMap() As CubeTexture
        Get
            ' Delegates to the Core. With no Core, the getter returns Nothing and the setter
            ' discards the value without error.
            If CoreRef IsNot Nothing Then
                Return CoreRef.EnvironmentMap
            End If
            Return Nothing
        End Get
        Set(ByVal Value As CubeTexture)
            If CoreRef IsNot Nothing Then
                CoreRef.EnvironmentMap = Value
            End If
        End Set
    End Property

    '*****************************************************************************
    'Added 01/20/04
    Public ReadOnly Property EffectCount() As Integer
        Get
            Return Effects.Count
        End Get
    End Property

    '*****************************************************************************
    'Added 09/08/04
    Public ReadOnly Property ExtraRenderState(ByVal Index As Integer) As RenderState
        Get
            ' Extra render states, textures and materials all use the same range guard.
            If Index >= ExtraRenderStates.Count OrElse Index < 0 Then
                Return Nothing
            End If
            Return ExtraRenderStates(Index)
        End Get
    End Property
    '*****************************************************************************
    'Added 09/08/04
    Public ReadOnly Property ExtraRenderStateCount() As Integer
        Get
            Return ExtraRenderStates.Count
        End Get
    End Property

    '*****************************************************************************
    'Added 09/08/04
    Public ReadOnly Property ExtraTexture(ByVal Index As Integer) As Texture
        Get
            If Index >= ExtraTextures.Count OrElse Index < 0 Then
                Return Nothing
            End If
            Return ExtraTextures(Index)
        End Get
    End Property
    '*****************************************************************************
    'Added 09/08/04
    Public ReadOnly Property ExtraTextureCount() As Integer
        Get
            Return ExtraTextures.Count
        End Get
    End Property

    '*****************************************************************************
    'Added 08/13/04
    Public ReadOnly Property Light(ByVal Index As Integer) As Light
        Get
            If Index >= Lights.Count OrElse Index < 0 Then
                Return Nothing
            End If
            Return Lights(Index)
        End Get
    End Property

    '*****************************************************************************
    'Added 08/13/04
    Public ReadOnly Property LightCount() As Integer
        Get
            Return Lights.Count
        End Get
    End Property

    '*****************************************************************************
    'Added 02/26/04
    Public ReadOnly Property Billboard(ByVal Index As Integer) As Billboard
        Get
            ' Billboard lookups follow the same index and name rules as Fog.
            If Index >= BillBoards.Count OrElse Index < 0 Then
                Return Nothing
            End If
            Return BillBoards(Index)
        End Get
    End Property

    '*****************************************************************************
    'Added 02/26/04
    Public ReadOnly Property Billboard(ByVal Name As String) As Billboard
        Get
            Dim i As Integer
            For i = 0 To BillBoards.Count - 1
                If BillBoards(i).Name = Name Then Return BillBoards(i)
            Next
            Return Nothing
        End Get
    End Property

    '*****************************************************************************
    'Added 02/26/04
    Public ReadOnly Property BillboardCount() As Integer
        Get
            Return BillBoards.Count
        End Get
    End Property

    '*****************************************************************************
    'Added 02/18/04
    Public ReadOnly Property AnimatedSprite(ByVal Index As Integer) As Nimbus2D.AnimatedSprite
        Get
            If Index >= AnimatedSprites.Count OrElse Index < 0 Then
                Return Nothing
            End If
            Return AnimatedSprites(Index)
        End Get
    End Property

    '*****************************************************************************
    'Added 02/18/04
    Public ReadOnly Property AnimatedSprite(ByVal Name As String) As Nimbus2D.AnimatedSprite
        Get
            Dim i As Integer
            For i = 0 To AnimatedSprites.Count - 1
                ' Compares in the order Name = item.Name, which gives the same result as the other
                ' name lookups.
                If Name = AnimatedSprites(i).Name Then Return AnimatedSprites(i)
            Next
            Return Nothing
        End Get
    End Property

    '*****************************************************************************
    'Added 02/18/04
    Public ReadOnly Property AnimatedSpriteCount() As Integer
        Get
            Return AnimatedSprites.Count
        End Get
    End Property

    '*****************************************************************************
    'Added 02/03/04
    Public ReadOnly Property Geometry(ByVal Index As Integer) As Geometry
        Get
            ' Index > -1 is the same test as Index >= 0, written the other way round from the
            ' other accessors.
            If Index > -1 AndAlso Index < Geometries.Count Then
                Return Geometries(Index)
            End If
            Return Nothing
        End Get
    End Property

    '*****************************************************************************
    'Added 02/03/04
    Public ReadOnly Property Geometry(ByVal Name As String) As Geometry
        Get
            Dim i As Integer
            For i = 0 To Geometries.Count - 1
                ' Returns the first geometry with a matching Name, or Nothing.
                If Geometries(i).Name = Name Then
                    Return Geometries(i)
                End If
            Next
            Return Nothing
        End Get
    End Property

    '*****************************************************************************
    'Added 02/03/04
    Public ReadOnly Property GeometryCount() As Integer
        Get
            Return Geometries.Count
        End Get
    End Property

    '*****************************************************************************
    'Added 02/17/04
    Public ReadOnly Property Sprite(ByVal Index As Integer) As Nimbus2D.Sprite
        Get
            If Index >= Sprites.Count OrElse Index < 0 Then
                Return Nothing
            End If
            Return Sprites(Index)
        End Get
    End Property

    '*****************************************************************************
    'Added 02/17/04
    Public ReadOnly Property Sprite(ByVal Name As String) As Nimbus2D.Sprite
        Get
            Dim i As Integer
            For i = 0 To Sprites.Count - 1
                If Sprites(i).Name = Name Then Return Sprites(i)
            Next
            Return Nothing
        End Get
    End Property

    '*****************************************************************************
    'Added 02/17/04
    Public ReadOnly Property SpriteCount() As Integer
        Get
            Return Sprites.Count
        End Get
    End Property

    'Added 02/23/04
    Private CurrentCamera As Integer
    ''' <summary>
    ''' The setter replaces the whole RenderState instance, so references taken earlier from the
    ''' getter no longer affect the scene.
    ''' </summary>
    Public Property GlobalRenderState() As RenderState
        Get
            Return GlobalRenderState1
        End Get
        Set(ByVal Value As RenderState)
            GlobalRenderState1 = Value
        End Set
    End Property


    '*****************************************************************************
    'Added 02/17/04
    Public Event SceneLoaded As SceneLoadedEventHandler

    'Added 02/24/04
    Public Property SelectedCamera() As Integer
        Get
            Return CurrentCamera
        End Get
        Set(ByVal Value As Integer)
            ' Clamps the value below first and then above. With 3 cameras, 5 becomes 2 and -1
            ' becomes 0. With no cameras, the value ends at -1, which is stored before the Count
            ' check exits.
            If Value < 0 Then Value = 0
            If Value > Cameras.Count - 1 Then Value = Cameras.Count - 1
            CurrentCamera = Value
            If Cameras Is Nothing Then Exit Property
            If Cameras.Count <= 0 Then Exit Property
            If Cameras(CurrentCamera) Is Nothing Then Exit Property
            ' The chosen camera is enabled and has its lens settings applied and updated before
            ' the other cameras are touched.
            Cameras(CurrentCamera).Enabled = True
            Cameras(CurrentCamera).ApplyLensChanges()
            Cameras(CurrentCamera).Update()
            Dim i As Integer
            ' Disables every other camera, so after a successful set exactly one camera in the
            ' list is enabled.
            For i = 0 To Cameras.Count - 1
                If i <> CurrentCamera Then Cameras(i).Enabled = False
            Next
        End Set
    End Property


    'Added 02/24/04
    Public ReadOnly Property Camera(ByVal Index As Integer) As Camera
        Get
            ' Returns Nothing for an out-of-range index, like the other accessors.
            If Index >= Cameras.Count OrElse Index < 0 Then Return Nothing
            Return Cameras(Index)
        End Get
    End Property

    'Added 02/24/04
    Public ReadOnly Property CameraCount() As Integer
        Get
            Return Cameras.Count
        End Get
    End Property

    'Added 02/25/04
    Public ReadOnly Property Animation(ByVal Index As Integer) As AnimatedMesh
        Get
            If Index >= Animations.Count OrElse Index < 0 Then Return Nothing
            Return Animations(Index)
        End Get
    End Property

    'Added 02/25/04
    Public ReadOnly Property Animation(ByVal Name As String) As AnimatedMesh
        Get
            Dim i As Integer
            For i = 0 To Animations.Count - 1
                ' First-match name lookup over Animations.
                If Animations(i).Name = Name Then Return Animations(i)
            Next
            Return Nothing
        End Get
    End Property

    'Added 09/18/2004
    Public ReadOnly Property Core() As Core
        Get
            ' Returns Nothing for a scene built with the parameterless constructor.
            Return CoreRef
        End Get
    End Property
    Public ReadOnly Property AnimationCount() As Integer
        Get
            Return Animations.Count
        End Get
    End Property

    ''' <summary>
    ''' A null Core throws NimbusException. HandleRenderEvents subscribes the scene to the core's
    ''' FrameMove, PostProcessScene and PreProcessScene events. HandleOnLost subscribes it to OnLost
    ''' and OnReset. Through these handlers the core holds references to the scene until the
    ''' handlers are removed.
    ''' </summary>
    Public Sub New(ByVal CoreDevice As Core, Optional ByVal HandleRenderEvents As Boolean = True, Optional ByVal HandleOnLost As Boolean = True)
        If CoreDevice IsNot Nothing Then
            CoreRef = CoreDevice
            If HandleRenderEvents = True Then
                AddHandler CoreRef.FrameMove, AddressOf OnFrameMove
                AddHandler CoreRef.PostProcessScene, AddressOf OnPostProcessEvent
                AddHandler CoreRef.PreProcessScene, AddressOf OnPreProcessEvent
            End If
            If HandleOnLost = True Then
                AddHandler CoreRef.OnLost, AddressOf OnLost
                AddHandler CoreRef.OnReset, AddressOf OnReset
            End If
        Else
            Throw New NimbusException("The Core Object can not be null (Nothing - VB)")
        End If
    End Sub

    ''' <summary>
    ''' Builds a scene with no Core and no event subscriptions, leaving CoreRef as Nothing.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Called after a device reset to rebuild what OnLost freed: geometries update, animation layer
    ''' containers restore, billboards, particle systems and skies are recreated, and terrain meshes
    ''' are rebuilt. Nothing entries are skipped, and disposed entries are skipped where a Disposed
    ''' flag is checked.
    ''' </summary>
    Public Overridable Sub OnReset()
        Dim i, c, n, p, x, z, u As Integer
        For i = 0 To Geometries.Count - 1
            If (Not Geometries(i) Is Nothing) AndAlso Not Geometries(i).Disposed Then
                Geometries(i).UpdateGeometry()
            End If
        Next
        For c = 0 To AnimationLayers.Count - 1
            If (Not AnimationLayers(c) Is Nothing) AndAlso (Not AnimationLayers(c).Disposed) Then
                ' Reads the container count through the default AnimationLayer property. Because c
                ' is in range, this yields the same object as AnimationLayers(c).
                For n = 0 To Me.AnimationLayer(c).NumberOfContainers - 1
                    AnimationLayers(c).Container(n).Restore()
                Next
            End If
        Next
        ' Billboards and particle systems are recreated with only a Nothing check, without a
        ' Disposed test.
        For p = 0 To BillBoards.Count - 1
            If (Not BillBoards(p) Is Nothing) Then
                BillBoards(p).Create()
            End If
        Next
        For x = 0 To ParticleSystems.Count - 1
            If (Not ParticleSystems(x) Is Nothing) Then
                ParticleSystems(x).Create()
            End If
        Next
        For z = 0 To SkyLists.Count - 1
            If (Not SkyLists(z) Is Nothing) AndAlso (Not SkyLists(z).Disposed) Then
                SkyLists(z).Create()
            End If
        Next
        For u = 0 To TerrainList.Count - 1
            If (Not TerrainList(u) Is Nothing) AndAlso (Not TerrainList(u).Disposed) Then
                TerrainList(u).UpdateRenderingMesh()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Called when the device is lost. It frees device resources of geometries, billboards,
    ''' particle systems and skies so the device can be reset. Animation layers are not touched
    ''' here, and terrain meshes are rebuilt rather than freed.
    ''' </summary>
    Public Overridable Sub OnLost()
        Dim i, c, p, x, z As Integer
        For i = 0 To Geometries.Count - 1
            If (Not Geometries(i) Is Nothing) AndAlso Not Geometries(i).Disposed Then
                Geometries(i).Free()
            End If
        Next
        For c = 0 To BillBoards.Count - 1
            If (Not BillBoards(c) Is Nothing) Then
                BillBoards(c).Free()
            End If
        Next
        For p = 0 To ParticleSystems.Count - 1
            If (Not ParticleSystems(p) Is Nothing) Then
                ParticleSystems(p).Free()
            End If
        Next
        For x = 0 To SkyLists.Count - 1
            If (Not SkyLists(x) Is Nothing) AndAlso Not SkyLists(x).Disposed Then
                SkyLists(x).Free()
            End If
        Next
        ' Terrain calls UpdateRenderingMesh in both OnLost and OnReset.
        For z = 0 To TerrainList.Count - 1
            If (Not TerrainList(z) Is Nothing) AndAlso Not TerrainList(z).Disposed Then
                TerrainList(z).UpdateRenderingMesh()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Applies post-scene effects to the finished frame. Each qualifying effect draws the scene
    ''' quad once per pass, and the frame is presented through the quad. The Rendered flag makes
    ''' sure the plain scene is still drawn when no effect runs.
    ''' </summary>
    Public Overridable Sub OnPostProcessEvent(ByVal Quad As TransformedScreenQuad, ByVal elapsedtime As Double)
        Dim i As Integer
        Dim LoopCount As Integer
        Dim a As Integer
        Dim Rendered As Boolean
        Rendered = False
        ' Clears the core's bound texture and sets the world matrix to identity before any effect
        ' pass runs.
        StrongInternals.CoreReference.Texture = Nothing
        StrongInternals.CoreReference.World = Matrix.Identity
        CoreRef.DeviceVar.BeginScene()
        For i = 0 To Effects.Count - 1
            With Effects(i)
                ' Uses non-short-circuit And, so all three conditions are evaluated. An effect
                ' runs only if its usage is non-negative, it is ordered PostScene, and it is
                ' enabled.
                If .EffectUsage >= 0 And .EffectOrder = EffectOrder.PostScene And .Enabled = True Then
                    Try
                        ' Begin returns the number of passes, and each pass is attempted in order
                        ' from 0.
                        LoopCount = .Begin(FX.None)
                        For a = 0 To LoopCount - 1
                            ' A Rendered pass draws the scene quad and then ends the pass. A
                            ' skipped pass ends without drawing. Any other result moves to the
                            ' next pass without calling EndPass.
                            Select Case .BeginPass(a, True)
                                Case EffectPassResult.Rendered
                                    Quad.Scene.Render()
                                    .EndPass()
                                Case EffectPassResult.Skiped
                                    .EndPass()
                                Case Else
                                    Continue For
                            End Select
                        Next
                        .End(False)

                    Catch ex As Exception
                        ' On failure, restores the original depth-stencil surface and render
                        ' target, ends the effect, and disables it so later frames do not retry
                        ' it. It then draws the scene quad and the quad directly so the frame
                        ' still shows something.
                        CoreRef.RestoreOriginalDepthStencilSurface()
                        CoreRef.RestoreOriginalRenderTarget()
                        .End(False)
                        .Enabled = False
                        Quad.Scene.Render()
                        Quad.Render(True)
                    End Try
                    ' Set whether the effect succeeded or failed, because both branches have drawn
                    ' the frame.
                    Rendered = True
                End If
                If Effects.Count > 1 Then
                    ' When the list holds more than one effect, copies the current render target
                    ' into level 0 of the scene quad's texture with linear filtering, so the next
                    ' effect reads this effect's output. The copy runs for every list entry,
                    ' including ones that did not qualify, and a color key of 0 disables color
                    ' keying.
                    SurfaceLoader.FromSurface(CType(Quad.Scene.D3DTexture, Microsoft.DirectX.Direct3D.Texture).GetSurfaceLevel(0), CoreRef.RenderTarget, Filter.Linear, 0)
                End If
            End With
        Next
        ' Closes the scene opened before the effects loop.
        Core.DeviceVar.EndScene()
        ' When no effect qualified, draws the untouched scene quad and the quad in a fresh scene
        ' so the frame is not left blank.
        If Rendered = False Then
            CoreRef.DeviceVar.BeginScene()
            Quad.Scene.Render()
            Quad.Render(True)
            Core.DeviceVar.EndScene()
        End If
    End Sub
End Class
