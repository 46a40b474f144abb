' Extends the engine scene with the bookkeeping a modeler window needs. Most objects it adds,
' loads or removes are also mirrored as nodes in a TreeView under fixed top-level keys such as
' "Geometries", "Bones" and "Effects", and the unique names made up for those nodes are written
' back to the objects. A second list holds a simplified, material-less mesh for each static
' geometry, kept at the same index as that geometry. Render draws these meshes with a preview
' shader when real-time drawing is off, and they are built, rebuilt, released and disposed
' together with the scene. The class also tracks the scene animation time, pushes it to every
' animation layer, and picks geometry or bones under the mouse for a PropertyGrid. Callers must
' create the named category nodes in the tree before any Add, Load or Remove call.
Option Explicit On
Imports Nimbus

Public Class MyScene
    Inherits NimbusScene

    ''' <summary>
    ''' Preview shader built from the PreviewShader resource. Only the non-real-time branch of
    ''' Render uses it, to draw the current terrain and the preview meshes. Dispose releases it.
    ''' </summary>
    Dim MySceneShad As Effect
    ''' <summary>
    ''' Preview meshes, one slot per static geometry. In preview mode Render draws NoMaterialGeo(i)
    ''' for each enabled Geometry(i), so this list has to stay the same length and order as the
    ''' geometry list while real-time drawing is off. Any code that adds, removes or reorders
    ''' geometries must keep the two lists in step.
    ''' </summary>
    Dim NoMaterialGeo As List(Of Microsoft.DirectX.Direct3D.Mesh)
    Public Delegate Sub SceneAnimationTimeChangedEventHandler(ByVal Time As Double)

    ''' <summary>
    ''' Raised only by the MaxAnimationTime setter, carrying the newly assigned maximum time.
    ''' </summary>
    Public Event SceneAnimationTimeChanged As SceneAnimationTimeChangedEventHandler

    ''' <summary>
    ''' True while LoadScene runs. During that time AddGeometry skips building a preview mesh,
    ''' because LoadScene rebuilds the whole preview list in one pass at its end.
    ''' </summary>
    Dim Loadng As Boolean

    ''' <summary>
    ''' MainForm's scene on the engine's Core: the preview mesh list starts empty, nothing is
    ''' selected, and time runs at 3000 ticks a second, which the track bar shows as its default
    ''' 30 frames a second (a hundredth of the ticks).
    ''' </summary>
    Public Sub New(ByVal CoreDevice As Core)
        MyBase.New(CoreDevice)
        NoMaterialGeo = New List(Of Microsoft.DirectX.Direct3D.Mesh)
        MySceneShad = New Effect
        MySceneShad.Create(My.Resources.PreviewShader)
        ' -1 means nothing is selected. SelectedObjectType is an enum, and -1 is stored in it as a
        ' plain number. SelectObjectUnderMouse uses ObjectType.None for the same state.
        SelectedObject = -1
        SelectedObjectType = -1
        TicksPerSecond = 3000
    End Sub

#Region "Variables"
    ''' <summary>
    ''' Index into the list named by SelectedObjectType. For the Bone type it is an animation layer
    ''' index, not an index into a bone hierarchy.
    ''' </summary>
    Public SelectedObject As Integer
    Public SelectedObjectType As Nimbus.NimbusScene.ObjectType
    ''' <summary>
    ''' When True, Render draws each light's representation. It passes True in real-time mode and
    ''' False in preview mode.
    ''' </summary>
    Public DrawLight As Boolean

    ''' <summary>
    ''' Assigned by SaveScene and by LoadScene before each calls the base class.
    ''' </summary>
    Public SceneFileName As String

    ''' <summary>
    ''' Public backing field. Writing it directly skips the SceneAnimationTimeChanged event that the
    ''' property setter raises. ReverseScene uses it as the modulus, so it must be nonzero there.
    ''' </summary>
    Public MaxAnimationTime1 As Double
    ''' <summary>
    ''' Scene clock. AdvanceScene sets it, ResetAnimationTime zeroes it, ReverseScene recomputes it,
    ''' and the real-time branch of Render adds each frame's elapsed time to it.
    ''' </summary>
    Dim CurrentAnimationTime1 As Double
    ''' <summary>
    ''' Copied into each AnimationEditor that AddBone creates for a new root bone.
    ''' </summary>
    Public TicksPerSecond As Integer
    Public FramesPerSecond As Integer

    ''' <summary>
    ''' Chooses how AdvanceScene treats layers whose length the scene time has passed.
    ''' </summary>
    Public LoopAnimations As Boolean
    ''' <summary>
    ''' Chooses between the engine's full Render and the preview path. It also decides whether
    ''' OnReset, OnLost, LoadScene and AddGeometry maintain the preview meshes. It is written only
    ''' through DrawRealTime.
    ''' </summary>
    Dim realtime As Boolean
    ''' <summary>
    ''' Read only in the real-time branch of Render. The preview branch draws bones whether or not
    ''' this is set.
    ''' </summary>
    Dim DrawBones1 As Boolean

#End Region

    ''' <summary>
    ''' Exposes the internal loading flag read-only, so outside code can tell when a scene load is
    ''' in progress.
    ''' </summary>
    Public Overloads ReadOnly Property Loading() As Boolean
        Get
            Return Loadng
        End Get
    End Property

    Public ReadOnly Property CurrentAnimationTime() As Double
        Get
            Return CurrentAnimationTime1
        End Get
    End Property

    ''' <summary>
    ''' The setter raises SceneAnimationTimeChanged on every assignment, including when the value
    ''' does not change.
    ''' </summary>
    Public Overloads Property MaxAnimationTime() As Double
        Set(ByVal Value As Double)
            MaxAnimationTime1 = Value
            RaiseEvent SceneAnimationTimeChanged(Value)
        End Set
        Get
            Return MaxAnimationTime1
        End Get
    End Property

    ''' <summary>
    ''' Records Time as the scene time, then hands it to each animation layer as an absolute
    ''' position.
    ''' </summary>
    Public Overloads Sub AdvanceScene(ByVal Time As Double)
        CurrentAnimationTime1 = Time

        For i As Integer = 0 To AnimationLayerCount - 1

            ' With looping off, a layer is updated only while the scene time is below that layer's
            ' total length. For a 100-tick layer, Time 80 sets it to 80. Time 120 leaves the layer
            ' at whatever position the previous call gave it, for example 80.
            If Me.LoopAnimations = False Then

                If Me.CurrentAnimationTime1 < Me.AnimationLayer(i).GetTotalAnimationTime Then 'hack to stop animations from overwriting themselves when the scene animation time ends before the animations do 

                    ' This clamps to the layer's end: Time is the absolute position that
                    ' SetCurrentTime takes.
                    If Time > Me.AnimationLayer(i).GetTotalAnimationTime Then
                        Me.AnimationLayer(i).SetCurrentTime(Me.AnimationLayer(i).GetTotalAnimationTime)
                    Else
                        Me.AnimationLayer(i).SetCurrentTime(Time)
                    End If

                End If
            Else
                ' With looping on, every layer receives Time unchanged, even past its own length.
                ' Any wrapping is left to SetCurrentTime.
                Me.AnimationLayer(i).SetCurrentTime(Time)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Puts the scene clock, every animation layer and every live camera animation back to time
    ''' zero.
    ''' </summary>
    Public Overloads Sub ResetAnimationTime()
        Me.CurrentAnimationTime1 = 0

        'reset layers
        For L As Integer = 0 To Me.AnimationLayerCount - 1
            Me.AnimationLayer(L).ResetAnimationTime()
        Next

        'reset cameras
        For C As Integer = 0 To Me.CameraCount - 1

            ' The Nothing test must come before the Disposed test, since reading Disposed on a
            ' missing animation would throw. Camera animations that have already been disposed are
            ' skipped.
            If Not Me.Camera(C).Animation Is Nothing Then

                If Me.Camera(C).Animation.Disposed = False Then
                    Me.Camera(C).Animation.ResetAnimationTime()
                End If

            End If

        Next
    End Sub

    ''' <summary>
    ''' Mirrors the scene time within one cycle of MaxAnimationTime1, then lets each layer that has
    ''' moved past zero reverse itself using the raw Time.
    ''' </summary>
    Public Overloads Sub ReverseScene(ByVal Time As Double)
        'reverse current scene animation time
        Dim x As Double

        ' Worked example: with a maximum of 300, Time 350 gives x = 50, so the scene time becomes
        ' 250. Double Mod by zero yields NaN, so a zero maximum turns the scene time into NaN.
        x = Time Mod MaxAnimationTime1

        CurrentAnimationTime1 = MaxAnimationTime1 - x

        'reverse animation and camera animation
        For L As Integer = 0 To AnimationLayerCount - 1
            ' Layers still at position 0 or below are not reversed. The others receive the
            ' original Time, not the wrapped value x.
            If Me.AnimationLayer(L).GetCurrentTimePosition > 0 Then
                AnimationLayer(L).ReverseAnimationTime(Time)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Saving temporarily appends one AnimatedMesh per animation layer to the animation list,
    ''' so the base serializer writes them. Afterwards it removes those appended animations.
    ''' </summary>
    Public Overloads Sub SaveScene(ByVal FileName As String)
        Me.SceneFileName = FileName

        'for each animation layer make up an animation used for serialization
        For i As Integer = 0 To Me.AnimationLayerCount - 1
            Dim A5 As AnimatedMesh = Nothing 'This is optimized mesh animation

            ' A5 starts as Nothing and gets its value from ToAnimatedMesh before it is added. One
            ' such mesh is appended per animation layer, after the existing animations.
            Me.AnimationLayer(i).ToAnimatedMesh(A5)
            Me.AddAnimation(A5)
        Next

        ' The base serializer writes the temporary meshes together with the scene's real
        ' animations.
        MyBase.SaveScene(FileName)

        ' VB evaluates For bounds once, before the first pass. With 5 animations after appending
        ' and 2 layers, i runs 4 then 3, removing exactly the two meshes appended above. Counting
        ' down keeps the lower, still-pending indices valid while entries are removed.
        For i As Integer = Me.AnimationCount - 1 To Me.AnimationCount - Me.AnimationLayerCount Step -1
            MyBase.RemoveObject(i, Nimbus.NimbusScene.ObjectType.AnimatedMesh, False)
        Next 'useful for when serializing animation layers that modify loaded animations

    End Sub

    ''' <summary>
    ''' Adds the terrain to the engine and to the "Landscapes" node. If no terrain is current yet,
    ''' the newly added one becomes the current terrain.
    ''' </summary>
    Public Overloads Sub AddTerrain(ByVal Terrain As Nimbus.Terrain, ByRef ObjectTree As TreeView)
        MyBase.AddTerrain(Terrain)

        AddToObjectTree(ObjectTree.Nodes("Landscapes"), Terrain.Name, ObjectTreeNodeType.Terrain)

        ' CurrentTerrain below zero means none is chosen. The last index is the terrain just
        ' added, and preview rendering draws only the current terrain.
        If Me.CurrentTerrain < 0 Then
            CurrentTerrain = Me.TerrainCount - 1
        End If

    End Sub

    ''' <summary>
    ''' After the device is reset, the preview meshes are rebuilt from the geometries when preview
    ''' mode is on. This pairs with OnLost, which releases them.
    ''' </summary>
    Public Overrides Sub OnReset()
        MyBase.OnReset()

        If Me.realtime = False Then
            CreateNoReaLTimeGeometry()
        End If

    End Sub

    ''' <summary>
    ''' When the device is lost in preview mode, the preview meshes are disposed and the list
    ''' emptied. OnReset creates them again.
    ''' </summary>
    Public Overrides Sub OnLost()
        MyBase.OnLost()

        If Me.realtime = False Then
            Me.ReleaseNonRealTimeGeometry()
        End If

    End Sub

    ''' <summary>
    ''' Handles two cases. A bone with no parent name becomes a new root animation with a unique
    ''' name and its whole hierarchy in the tree. Any other bone is appended under ParentName in
    ''' layer RootIndex, and a single tree node is added for it.
    ''' </summary>
    Public Overloads Sub AddBone(ByVal Bone As AnimationFrameLayer, ByVal ParentName As String, ByVal RootIndex As Integer, ByRef ObjectTree As TreeView)

        ' VB string comparison treats Nothing as equal to "", so both a missing and an empty
        ' parent name take the root branch.
        If ParentName = "" Then 'root level frame, create a new animation alng with it
            Dim Name As String
            Dim min As Integer
            Dim max As Integer

            'name animation frame
            Name = Bone.Name

            ' A new name gets a counter equal to the number of "Bones" children whose key contains
            ' it. With "Walk" and "Walk1" already present, a new "Walk" matches both and becomes
            ' "Walk2". "Walking" would be counted as a match too.
            If Name <> "" Then
                For i As Integer = 0 To ObjectTree.Nodes("Bones").Nodes.Count - 1
                    If ObjectTree.Nodes("Bones").Nodes(i).Name.Contains(Name) = True Then
                        min += 1
                    End If
                Next

                ' An Integer in an If is true when it is nonzero, so a name with no matches keeps
                ' its text unchanged.
                If min Then
                    Name = Name & min.ToString
                End If

            Else
                ' Unnamed root bones share the "Animation" base, giving "Animation", then
                ' "Animation1" and so on, counted the same substring way.
                Name = "Animation"

                For i As Integer = 0 To ObjectTree.Nodes("Bones").Nodes.Count - 1
                    If ObjectTree.Nodes("Bones").Nodes(i).Name.Contains(Name) = True Then
                        max += 1
                    End If
                Next

                If max Then
                    Name = Name & max.ToString
                End If

            End If

            ' The bone, the editor and the tree node share this exact name. The lookup
            ' Nodes(Anim.Name) two steps below finds the node by this key, so they must match.
            Bone.Name = Name

            'create animation object
            Dim Anim As New AnimationEditor
            Anim.ChildBone = Bone
            Anim.Name = Bone.Name
            Anim.TicksPerSecond = Me.TicksPerSecond

            ' Calls the base AddAnimation directly rather than this class's tree-aware overload,
            ' so the animation's node is added only once, on the next line.
            MyBase.AddAnimation(Anim)
            AddToObjectTree(ObjectTree.Nodes("Bones"), Bone.Name, ObjectTreeNodeType.Animation)

            ' Fills the new animation node with the bone hierarchy, including bone geometry,
            ' materials and effects.
            RecursiveAddBonesToTree(Anim.ChildBone, ObjectTree.Nodes("Bones").Nodes(Anim.Name))
        Else

            ' RootIndex has to be valid both as an animation layer index and as the position of
            ' that layer's node under "Bones". The code relies on the two lists sharing the same
            ' order.
            Me.AnimationLayer(RootIndex).AppendChild(Bone, ParentName)

            ' Find searches the layer's subtree by node key, at every depth. Mesh, material and
            ' effect nodes can carry the same key, so only a node tagged as a Bone receives the
            ' child. The first such node wins.
            For i As Integer = 0 To ObjectTree.Nodes("Bones").Nodes(RootIndex).Nodes.Find(ParentName, True).Length - 1

                ' Untagged nodes are skipped before the cast, since DirectCast of Nothing would
                ' yield Nothing and reading NodeType would then fail.
                If Not ObjectTree.Nodes("Bones").Nodes(RootIndex).Nodes.Find(ParentName, True)(i).Tag Is Nothing Then
                    If DirectCast(ObjectTree.Nodes("Bones").Nodes(RootIndex).Nodes.Find(ParentName, True)(i).Tag, ObjectNodeType).NodeType = ObjectTreeNodeType.Bone Then
                        AddToObjectTree(ObjectTree.Nodes("Bones").Nodes(RootIndex).Nodes.Find(ParentName, True)(i), Bone.Name, ObjectTreeNodeType.Bone)
                        Exit For
                    End If
                End If

            Next
            ''place bone into heirarchy
        End If

    End Sub

    ''' <summary>
    ''' The label carries the new camera's index, for example "Camera: 2" after a third camera is
    ''' added.
    ''' </summary>
    Public Overloads Sub AddCamera(ByVal Camera As Nimbus.Camera, ByRef ObjectTree As TreeView)
        MyBase.AddCamera(Camera)

        AddToObjectTree(ObjectTree.Nodes("Cameras"), "Camera: " & (Me.CameraCount - 1).ToString, ObjectTreeNodeType.Camera)

    End Sub

    ''' <summary>
    ''' Adds the fog to the engine first, then names it after the current number of fog nodes. With
    ''' two fog nodes present, the new one becomes "Fog: 2".
    ''' </summary>
    Public Overloads Sub AddFog(ByVal Fog As Nimbus.Fog, ByRef ObjectTree As TreeView)
        MyBase.AddFog(Fog)
        Dim i As Integer = ObjectTree.Nodes("Effects").Nodes("Fogs").Nodes.Count
        Fog.Name = "Fog: " & i.ToString
        AddToObjectTree(ObjectTree.Nodes("Effects").Nodes("Fogs"), Fog.Name, ObjectTreeNodeType.Fog)
        ' Expands the Fogs branch and scrolls it into view so the new node is visible.
        ObjectTree.Nodes("Effects").Nodes("Fogs").Expand()
        ObjectTree.Nodes("Effects").Nodes("Fogs").EnsureVisible()

    End Sub


    Public Overloads Sub AddSkyDome(ByVal SkyDome As Nimbus.SkyDome, ByRef ObjectTree As TreeView)
        MyBase.AddSkyDome(SkyDome)

        ' The label joins "Sky Dome" and the new index with no space, for example "Sky Dome0". The
        ' next line stores the same text as the sky's name, so the node and the object agree.
        AddToObjectTree(ObjectTree.Nodes("Effects").Nodes("Sky Dome Collection"), "Sky Dome" & (Me.SkyCount - 1).ToString, ObjectTreeNodeType.Sky)

        Me.SkyDome(Me.SkyCount - 1).Name = "Sky Dome" & (Me.SkyCount - 1).ToString
    End Sub

    ''' <summary>
    ''' Replaces the whole scene from a file and rebuilds the object tree from the engine's lists.
    ''' The tree is emptied first, so the duplicate-name counters below only see nodes added during
    ''' this load.
    ''' </summary>
    Public Overloads Sub LoadScene(ByVal FileName As String, ByRef ObjectTree As TreeView)
        ' Kept true until the end of the load. AddGeometry reads it to skip per-geometry preview
        ' building.
        Loadng = True


        ' The old preview meshes belong to the geometries being replaced. They are disposed and
        ' the list emptied, so the rebuild at the end starts again from index 0.
        For i As Integer = 0 To Me.NoMaterialGeo.Count - 1
            Me.NoMaterialGeo(i).Dispose()
            Me.NoMaterialGeo(i) = Nothing
        Next

        Me.NoMaterialGeo.Clear()

        Me.SceneFileName = FileName
        ' The scene is disabled during the load. Selection, sky, terrain and camera indices are
        ' reset so nothing points into the previous scene's lists.
        Me.Enabled = False
        Me.SelectedObject = -1
        Me.SelectedObjectType = -1
        Me.CurrentSky = -1
        Me.CurrentTerrain = -1
        Me.SelectedCamera = -1
        MyBase.LoadScene(FileName)

        'clear tree
        ObjectTree.Nodes("Geometries").Nodes.Clear()
        ' Only each category's children are cleared, so the fixed keys used below still resolve.
        ' TwoDimensions children are cleared here by position 0 and 1 but filled later by the keys
        ' "Sprites" and "AnimatedSprites", so those two nodes must be its first and second
        ' children, in that order.
        ObjectTree.Nodes("Cameras").Nodes.Clear()
        ObjectTree.Nodes("Lights").Nodes.Clear()
        ObjectTree.Nodes("TwoDimensions").Nodes(0).Nodes.Clear()
        ObjectTree.Nodes("TwoDimensions").Nodes(1).Nodes.Clear()
        ObjectTree.Nodes("Effects").Nodes("Particle Effects").Nodes.Clear()
        ObjectTree.Nodes("Effects").Nodes("Fogs").Nodes.Clear()
        ObjectTree.Nodes("Effects").Nodes("Sky Dome Collection").Nodes.Clear()
        ObjectTree.Nodes("Effects").Nodes("HLSL").Nodes.Clear()
        ObjectTree.Nodes("Landscapes").Nodes.Clear()
        ObjectTree.Nodes("Billboards").Nodes.Clear()
        ObjectTree.Nodes("Bones").Nodes.Clear()

        'add cameras
        For i As Integer = 0 To Me.CameraCount - 1
            ' Cameras are labeled by index only, for example "Camera: 0", "Camera: 1".
            AddToObjectTree(ObjectTree.Nodes("Cameras"), "Camera: " & i.ToString, ObjectTreeNodeType.Camera)

        Next

        'add lights
        For i As Integer = 0 To Me.LightCount - 1
            AddToObjectTree(ObjectTree.Nodes("Lights"), "Light: " & i.ToString, ObjectTreeNodeType.Light)
            ' Each loaded light also gets its drawable representation, which Render shows when
            ' DrawLight is set.
            Me.Light(i).CreateLightRepresentation()
        Next


        ' The end bound is fixed before the loop, so only the animations loaded from the file are
        ' wrapped. With 2 loaded, editors for them are appended at indices 2 and 3.
        For i As Integer = 0 To Me.AnimationCount - 1
            Dim A As New AnimationEditor(Me.Animation(i))
            A.ComputeBoundingSphere()

            MyBase.AddAnimation(A)

        Next

        ' Removes every animation at index AnimationLayerCount or above, starting from the top.
        ' With 4 animations and 2 layers, indices 3 and then 2 are removed. Counting down keeps
        ' the remaining indices valid while entries are removed.
        For i As Integer = Me.AnimationCount - 1 To Me.AnimationLayerCount Step -1
            MyBase.RemoveObject(i, Nimbus.NimbusScene.ObjectType.AnimatedMesh, False)
        Next 'useful for when serializing animation layers that modify loaded animations

        'add static geometries
        For i As Integer = 0 To Me.GeometryCount - 1
            Dim Geo As Geometry = Me.Geometry(i)

            Dim GeoName As String
            ' A missing or empty geometry name, which VB compares as equal to "", falls back to
            ' the source file name without its extension.
            If Geo.Name = "" Then ' check for valid name
                GeoName = System.IO.Path.GetFileNameWithoutExtension(Geo.FileName)
            Else
                GeoName = Geo.Name
            End If

            ' Counts substring matches among the geometry nodes added so far in this load. Two
            ' geometries both named "Rock" become "Rock" and "Rock1", and the adjusted name is
            ' stored back on the geometry.
            If GeoName <> "" Then ' modify name potential duplication
                Dim dupli As Integer = 0
                For ii As Integer = 0 To ObjectTree.Nodes("Geometries").Nodes.Count - 1
                    If ObjectTree.Nodes("Geometries").Nodes(ii).Name.Contains(GeoName) = True Then
                        dupli = dupli + 1
                    End If
                Next
                If dupli Then
                    GeoName = GeoName & dupli.ToString
                End If
                Geo.Name = GeoName
            Else
                ' Geometries with neither a name nor a file name are called "Static Geometry",
                ' with the same counter suffix.
                GeoName = "Static Geometry"
                Dim dupli As Integer = 0
                For ii As Integer = 0 To ObjectTree.Nodes("Geometries").Nodes.Count - 1
                    If ObjectTree.Nodes("Geometries").Nodes(ii).Name.Contains(GeoName) = True Then
                        dupli = dupli + 1
                    End If
                Next
                If dupli Then
                    GeoName = GeoName & dupli.ToString
                End If
                Geo.Name = GeoName
            End If

            ' j is the new geometry node's position, which AddToObjectTree returns. Material nodes
            ' hang under Nodes(j).
            Dim j As Integer = AddToObjectTree(ObjectTree.Nodes("Geometries"), GeoName, ObjectTreeNodeType.StaticGeometry)

            ' Unnamed materials are named "Material" plus the geometry's index i, not the
            ' material's index k. All unnamed materials of geometry 2 therefore become
            ' "Material2".
            For k As Integer = 0 To Geo.NumberOfMaterials - 1
                Dim MaterialName As String = ""

                If Geo.Material(k).MaterialName <> "" Then
                    If Geo.Material(k).MaterialName Is Nothing Then
                        MaterialName = "Material" & i.ToString
                        Geo.Material(k).MaterialName = MaterialName
                    Else
                        MaterialName = Geo.Material(k).MaterialName
                    End If
                Else
                    MaterialName = "Material" & i.ToString
                    Geo.Material(k).MaterialName = MaterialName
                End If


                ' l is the material node's position, used to place its effect node underneath.
                Dim l As Integer = AddToObjectTree(ObjectTree.Nodes("Geometries").Nodes(j), MaterialName, ObjectTreeNodeType.StaticGeometryMaterial)

                If Not Geo.Material(k).Effect Is Nothing Then


                    ' An effect with an empty or missing name is shown and stored as "Effect".
                    If Geo.Material(k).Effect.Name = "" Then
                        Geo.Material(k).Effect.Name = "Effect"
                    ElseIf Geo.Material(k).Effect.Name Is Nothing Then
                        Geo.Material(k).Effect.Name = "Effect"
                    End If

                    ' m is the effect node's position, which its parameter nodes hang under.
                    Dim m As Integer = AddToObjectTree(ObjectTree.Nodes("Geometries").Nodes(j).Nodes(l), Geo.Material(k).Effect.Name, ObjectTreeNodeType.StaticGeometryEffect)

                    Dim EParamName As String

                    ' A parameter's label is its UIName when that is set and non-empty, and
                    ' otherwise its Name.
                    For n As Integer = 0 To Geo.Material(k).Effect.Parameters.Count - 1

                        If Geo.Material(k).Effect.Parameters(n).UIName Is Nothing Then
                            EParamName = Geo.Material(k).Effect.Parameters(n).Name
                        ElseIf Geo.Material(k).Effect.Parameters(n).UIName <> "" Then
                            EParamName = Geo.Material(k).Effect.Parameters(n).UIName
                        Else
                            EParamName = Geo.Material(k).Effect.Parameters(n).Name
                        End If

                        AddToObjectTree(ObjectTree.Nodes("Geometries").Nodes(j).Nodes(l).Nodes(m), EParamName, ObjectTreeNodeType.StaticGeometryEffectParameter)

                    Next
                End If
            Next
            Geo = Nothing

        Next

        'add sprites
        If ObjectTree.Nodes("TwoDimensions").Nodes(0).Nodes.Count <> Me.SpriteCount Then

            ' Sprites are listed only when the node count differs from SpriteCount. The clear
            ' above left 0 nodes, so this runs whenever the scene has any sprites.
            For i As Integer = 0 To Me.SpriteCount - 1

                AddToObjectTree(ObjectTree.Nodes("TwoDimensions").Nodes("Sprites"), Me.Sprite(i).Name, ObjectTreeNodeType.Sprite)

            Next

        End If


        ' Billboards, fogs, skies and terrains are listed under their stored names with no
        ' duplicate-name adjustment.
        For i As Integer = 0 To Me.BillboardCount - 1

            AddToObjectTree(ObjectTree.Nodes("Billboards"), Me.Billboard(i).Name, ObjectTreeNodeType.Billboard)

        Next

        'add animated sprites
        If ObjectTree.Nodes("TwoDimensions").Nodes(1).Nodes.Count() <> Me.AnimatedSpriteCount Then


            ' Same count guard as for sprites. After the clear, any animated sprite in the scene
            ' gets a node.
            For i As Integer = 0 To Me.AnimatedSpriteCount - 1

                AddToObjectTree(ObjectTree.Nodes("TwoDimensions").Nodes("AnimatedSprites"), Me.AnimatedSprite(i).Name, ObjectTreeNodeType.AnimatedSprite)

            Next

        End If

        'add particle system
        If ObjectTree.Nodes("Effects").Nodes("Particle Effects").Nodes.Count <> Me.ParticleSystemCount Then

            ' Same count guard as for sprites, using the particle systems' stored names.
            For i As Integer = 0 To Me.ParticleSystemCount - 1

                AddToObjectTree(ObjectTree.Nodes("Effects").Nodes("Particle Effects"), Me.ParticleSystem(i).Name, ObjectTreeNodeType.ParticleSystem)

            Next

        End If

        'add hlsl effects
        If ObjectTree.Nodes("Effects").Nodes("HLSL").Nodes.Count() <> Me.EffectCount Then

            For i As Integer = 0 To Me.EffectCount - 1

                ' EIndex is the new effect node's position. Its parameters are labeled with their
                ' Name here, whereas AddEffect prefers UIName.
                Dim EIndex As Integer = AddToObjectTree(ObjectTree.Nodes("Effects").Nodes("HLSL"), Me.Effect(i).Name, ObjectTreeNodeType.Effects)

                For j As Integer = 0 To Me.Effect(i).Parameters.Count - 1

                    AddToObjectTree(ObjectTree.Nodes("Effects").Nodes("HLSL").Nodes(EIndex), Me.Effect(i).Parameters(j).Name, ObjectTreeNodeType.effectParameter)

                Next

            Next

        End If

        'add fogs
        For i As Integer = 0 To Me.FogCount - 1

            AddToObjectTree(ObjectTree.Nodes("Effects").Nodes("Fogs"), Me.Fog(i).Name, ObjectTreeNodeType.Fog)

        Next

        'add skies
        For i As Integer = 0 To Me.SkyCount - 1

            AddToObjectTree(ObjectTree.Nodes("Effects").Nodes("Sky Dome Collection"), Me.SkyDome(i).Name, ObjectTreeNodeType.Sky)

        Next

        'add terrain
        For i As Integer = 0 To Me.TerrainCount - 1

            AddToObjectTree(ObjectTree.Nodes("Landscapes"), Me.Terrain(i).Name, ObjectTreeNodeType.Terrain)

        Next

        ' Each animation layer gets a unique node under "Bones", using the same substring-count
        ' naming as AddBone. The adjusted name is written back to the layer.
        For i As Integer = 0 To Me.AnimationLayerCount - 1
            Dim Name As String = ""
            Dim min As Integer
            Dim max As Integer
            ' A non-Nothing layer name, including an empty one, is taken as is. An empty name then
            ' falls through to the "Animation" default below.
            If Not Me.AnimationLayer(i).Name Is Nothing Then
                Name = Me.AnimationLayer(i).Name
            ElseIf Me.AnimationLayer(i).Name <> "" Then
                Name = Me.AnimationLayer(i).Name
            End If

            If Name <> "" Then
                For ii As Integer = 0 To ObjectTree.Nodes("Bones").Nodes.Count - 1
                    If ObjectTree.Nodes("Bones").Nodes(ii).Name.Contains(Name) = True Then
                        min += 1
                    End If
                Next

                If min Then
                    Name = Name & min.ToString
                End If

            Else
                Name = "Animation"

                For ii As Integer = 0 To ObjectTree.Nodes("Bones").Nodes.Count - 1
                    If ObjectTree.Nodes("Bones").Nodes(ii).Name.Contains(Name) = True Then
                        max += 1
                    End If
                Next

                If max Then
                    Name = Name & max.ToString
                End If

            End If

            Me.AnimationLayer(i).Name = Name

            ' Indexedd is the position of the layer's new node. Using it, rather than a key
            ' lookup, addresses exactly that node even if another node shares its name.
            Dim Indexedd = AddToObjectTree(ObjectTree.Nodes("Bones"), Me.AnimationLayer(i).Name, ObjectTreeNodeType.Animation)

            ' DirectCast throws InvalidCastException if a layer is not an AnimationLayerRoot at
            ' run time.
            RecursiveAddBonesToTree(DirectCast(Me.AnimationLayer(i), AnimationLayerRoot).ChildBone, ObjectTree.Nodes("Bones").Nodes(Indexedd)) 'make several animation object references from bones, one for each animationlayer this animation has

        Next

        'create non animated geometry
        If Me.realtime = False Then
            ' Geometry was not added through AddGeometry here, so the preview meshes are built in
            ' one pass, one per geometry in index order.
            CreateNoReaLTimeGeometry()
        End If


        ' The loading flag is cleared and the scene enabled only after the tree and the preview
        ' meshes are complete.
        Loadng = False
        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Each case removes the tree node at ObjectIndex, assuming that node lines up with the scene
    ''' object at the same index, then clears or adjusts the selection and removes the object from
    ''' the engine with the flag set to True. Only the Geometry and Light cases check the index
    ''' range first.
    ''' </summary>
    Public Overloads Sub RemoveObject(ByVal ObjectIndex As Integer, ByVal ObjectType As Nimbus.NimbusScene.ObjectType, ByRef ObjectTree As TreeView)
        Select Case ObjectType
            Case NimbusScene.ObjectType.Camera
                ' The camera's tree node is removed before the selection adjustment and the engine
                ' removal.
                ObjectTree.Nodes("Cameras").Nodes.RemoveAt(ObjectIndex)

                ' The selected camera itself is renumbered before the base removal: removing
                ' the selected camera 3 moves the selection to 2. A camera below the selected
                ' one is left to the base removal, which shifts the selection down by one so it
                ' keeps pointing at the same camera: with camera 3 selected, removing camera 1
                ' moves the selection to 2.
                If ObjectIndex = Me.SelectedCamera Then
                    If Me.SelectedCamera <> 0 Then
                        Me.SelectedCamera = Me.SelectedCamera - 1
                    Else
                        If Me.CameraCount = 0 Then
                            Me.SelectedCamera = -1
                        Else
                            Me.SelectedCamera = 0
                            Me.Camera(Me.SelectedCamera).ApplyLensChanges()
                        End If
                    End If
                End If
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)

            Case NimbusScene.ObjectType.AnimatedSprite
                ' Animated sprites are removed from their tree node, the selection is cleared,
                ' then the engine removes the object.
                ObjectTree.Nodes("TwoDimensions").Nodes("AnimatedSprites").Nodes.RemoveAt(ObjectIndex)

                Me.SelectedObject = -1
                Me.SelectedObjectType = -1
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)

            Case NimbusScene.ObjectType.Animation
                ' The index is also used as the position of the animation's node under "Bones", so
                ' animation order and node order must match.
                ObjectTree.Nodes("Bones").Nodes.RemoveAt(ObjectIndex)

                Me.SelectedObject = -1
                Me.SelectedObjectType = -1
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)

            Case NimbusScene.ObjectType.AxisHelper
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)

            Case NimbusScene.ObjectType.Billboard
                ' Here the engine removal runs before the selection is cleared. Nothing between
                ' the two steps reads the selection.
                ObjectTree.Nodes("Billboards").Nodes.RemoveAt(ObjectIndex)
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)

                Me.SelectedObject = -1
                Me.SelectedObjectType = -1

            Case NimbusScene.ObjectType.Effect
                ' Removes the HLSL effect's node. The parameter nodes under it go with it.
                ObjectTree.Nodes("Effects").Nodes("HLSL").Nodes.RemoveAt(ObjectIndex)
                Me.SelectedObject = -1
                Me.SelectedObjectType = -1
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)

            Case NimbusScene.ObjectType.Geometry
                ' Removal happens only when the index is within the geometry list. An out-of-range
                ' index is ignored and the tree is left as it was.
                If ObjectIndex >= 0 And ObjectIndex <= Me.GeometryCount - 1 Then
                    ' Keeps a geometry selection pointing at the same object. Selected 4 with 2
                    ' removed becomes 3. Removing the selected geometry clears the selection. A
                    ' selection below the removed index is unchanged.
                    If Me.SelectedObjectType = Nimbus.NimbusScene.ObjectType.Geometry Then
                        If Me.SelectedObject > ObjectIndex Then
                            Me.SelectedObject = Me.SelectedObject - 1
                        ElseIf Me.SelectedObject = ObjectIndex Then
                            Me.SelectedObject = -1
                            Me.SelectedObjectType = -1
                        End If
                    End If

                    ' Removes the tree node and then the engine's geometry.
                    ObjectTree.Nodes("Geometries").Nodes(ObjectIndex).Remove()
                    MyBase.RemoveObject(ObjectIndex, ObjectType, True)

                    ' The matching preview mesh is disposed and its slot removed, so later
                    ' geometries and preview meshes stay at equal indices for Render. In real-time
                    ' mode the list may be empty or shorter, and then nothing is touched.
                    If Me.NoMaterialGeo.Count > 0 And ObjectIndex < Me.NoMaterialGeo.Count Then
                        If Not Me.NoMaterialGeo(ObjectIndex) Is Nothing Then
                            If Me.NoMaterialGeo(ObjectIndex).Disposed = False Then
                                Me.NoMaterialGeo(ObjectIndex).Dispose()
                            End If
                            Me.NoMaterialGeo(ObjectIndex) = Nothing

                        End If

                        Me.NoMaterialGeo.RemoveAt(ObjectIndex)
                    End If
                End If

            Case NimbusScene.ObjectType.Light
                If ObjectIndex >= 0 And ObjectIndex <= Me.LightCount - 1 Then
                    ' Removes the light's node, clears the selection and removes the light, all
                    ' under the same range check as for geometries.
                    ObjectTree.Nodes("Lights").Nodes.RemoveAt(ObjectIndex)
                    Me.SelectedObject = -1
                    Me.SelectedObjectType = -1
                    MyBase.RemoveObject(ObjectIndex, ObjectType, True)
                End If

            Case NimbusScene.ObjectType.MetaParticleSystem
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)

            Case NimbusScene.ObjectType.ParticleSystem
                ' Removes the particle system's node under Effects, clears the selection, then
                ' removes it from the engine.
                ObjectTree.Nodes("Effects").Nodes("Particle Effects").Nodes.RemoveAt(ObjectIndex)
                Me.SelectedObject = -1
                Me.SelectedObjectType = -1
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)

            Case NimbusScene.ObjectType.Portal
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)

            Case NimbusScene.ObjectType.Sprite
                ' Sprites are located by the "Sprites" key here, the same child that LoadScene
                ' clears by position 0.
                ObjectTree.Nodes("TwoDimensions").Nodes("Sprites").Nodes.RemoveAt(ObjectIndex)

                Me.SelectedObject = -1
                Me.SelectedObjectType = -1
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)


            ' Here the engine removal comes first. The tree node is removed only if the "Bones"
            ' branch has a child at that index.
            Case NimbusScene.ObjectType.FrameSubLayer
                Me.SelectedObject = -1
                Me.SelectedObjectType = -1
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)
                If ObjectTree.Nodes("Bones").Nodes.Count > ObjectIndex Then
                    ObjectTree.Nodes("Bones").Nodes.RemoveAt(ObjectIndex)
                End If

            Case NimbusScene.ObjectType.Bone


                ' SuspendLayout and ResumeLayout(False) wrap the node removal. The layout is
                ' resumed without forcing an immediate layout pass.
                If ObjectTree.Nodes("Bones").Nodes.Count > ObjectIndex Then
                    ObjectTree.SuspendLayout()
                    ObjectTree.Nodes("Bones").Nodes.RemoveAt(ObjectIndex)
                    ObjectTree.ResumeLayout(False)
                End If

                Me.SelectedObject = -1
                Me.SelectedObjectType = -1
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)

            Case NimbusScene.ObjectType.RealtimeReflection
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)

            Case NimbusScene.ObjectType.RenderingPass
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)

            Case NimbusScene.ObjectType.None

            Case NimbusScene.ObjectType.SkeletalMesh
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)

            Case NimbusScene.ObjectType.StaticMesh
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)

            Case NimbusScene.ObjectType.Terrain
                ' The node is found by position and removed with Remove(), which has the same
                ' effect as RemoveAt on the parent's list.
                ObjectTree.Nodes("Landscapes").Nodes(ObjectIndex).Remove()

                Me.SelectedObject = -1
                Me.SelectedObjectType = -1
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)

            Case NimbusScene.ObjectType.SkyDome
                ' Removes the sky's node from "Sky Dome Collection", clears the selection, then
                ' removes the sky from the engine.
                ObjectTree.Nodes("Effects").Nodes("Sky Dome Collection").Nodes(ObjectIndex).Remove()

                Me.SelectedObject = -1
                Me.SelectedObjectType = -1
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)
            Case Nimbus.NimbusScene.ObjectType.Fog
                ObjectTree.Nodes("Effects").Nodes("Fogs").Nodes(ObjectIndex).Remove()
                ' The fog is disabled before the engine removes it.
                Fog(ObjectIndex).Enabled = False
                Me.SelectedObject = -1
                Me.SelectedObjectType = -1
                MyBase.RemoveObject(ObjectIndex, ObjectType, True)
        End Select

        ' A full garbage collection runs after every call, including the None case that removes
        ' nothing.
        System.GC.Collect()
    End Sub



    ''' <summary>
    ''' Adds Bone to tree, then its siblings beside it, then its children under Bone's own node,
    ''' recursing depth-first. Both branches below do the same for the bone itself. They differ only
    ''' in how effect parameters are labeled: the matching-name branch prefers UIName, the other
    ''' uses Name. Siblings are handled by recursion, so each sibling in a chain adds one stack
    ''' frame.
    ''' </summary>
    Friend Sub RecursiveAddBonesToTree(ByVal Bone As Nimbus.AnimationFrameLayer, ByVal tree As TreeNode)
        If tree.Name <> Bone.ParentName Then 'recursive if names dont match
            ' Adds the bone's node under tree.
            AddToObjectTree(tree, Bone.Name, ObjectTreeNodeType.Bone)

            If Not Bone.MeshContainer Is Nothing Then

                ' Or evaluates both sides, and a mesh container with an empty or missing name is
                ' renamed "Geometry Container".
                If DirectCast(Bone.MeshContainer, Microsoft.DirectX.Direct3D.MeshContainer).Name = "" Or DirectCast(Bone.MeshContainer, Microsoft.DirectX.Direct3D.MeshContainer).Name Is Nothing Then
                    DirectCast(Bone.MeshContainer, Microsoft.DirectX.Direct3D.MeshContainer).Name = "Geometry Container"
                End If

                ' tree.Nodes.Find(Bone.Name, True)(0) looks up the bone node just added by its
                ' key. If an earlier node under tree shares the name, the geometry attaches to
                ' that earlier node instead. Index is the position of the geometry node.
                Dim Index As Integer = AddToObjectTree(tree.Nodes.Find(Bone.Name, True)(0), DirectCast(Bone.MeshContainer, Microsoft.DirectX.Direct3D.MeshContainer).Name, ObjectTreeNodeType.BoneGeometry)

                ' Unnamed bone materials are named "Material " plus their own index, with a space,
                ' for example "Material 1".
                For i As Integer = 0 To Bone.MeshContainer.Materials.Length - 1
                    If Bone.MeshContainer.Materials(i).MaterialName = "" Then
                        Bone.MeshContainer.Materials(i).MaterialName = "Material " & i.ToString
                    ElseIf Bone.MeshContainer.Materials(i).MaterialName Is Nothing Then
                        Bone.MeshContainer.Materials(i).MaterialName = "Material " & i.ToString
                    End If

                    ' MatIndex is the material node's position under the geometry node.
                    Dim MatIndex As Integer = AddToObjectTree(tree.Nodes.Find(Bone.Name, True)(0).Nodes(Index), Bone.MeshContainer.Material(i).MaterialName, ObjectTreeNodeType.BoneGeometryMaterial)

                    If Not Bone.MeshContainer.Material(i).Effect Is Nothing Then

                        ' An effect with a missing or empty name is stored and shown as "Effect".
                        If Bone.MeshContainer.Material(i).Effect.Name Is Nothing Then
                            Bone.MeshContainer.Material(i).Effect.Name = "Effect"
                        ElseIf Bone.MeshContainer.Material(i).Effect.Name = "" Then
                            Bone.MeshContainer.Material(i).Effect.Name = "Effect"
                        End If

                        AddToObjectTree(tree.Nodes.Find(Bone.Name, True)(0).Nodes(Index).Nodes(MatIndex), Bone.MeshContainer.Material(i).Effect.Name, ObjectTreeNodeType.BoneGeometryMaterialEffect)

                        For k As Integer = 0 To Bone.MeshContainer.Material(i).Effect.Parameters.Count - 1
                            ' Nodes(0) is the material node's first child. The material node was
                            ' just created and its effect node was the first thing added to it, so
                            ' parameters land under the effect.
                            AddToObjectTree(tree.Nodes.Find(Bone.Name, True)(0).Nodes(Index).Nodes(MatIndex).Nodes(0), Bone.MeshContainer.Material(i).Effect.Parameter(k).Name, ObjectTreeNodeType.BoneGeometryMaterialEffectParameter)
                        Next

                    Else
                        ' A material without an effect gets a new, empty Effect so that every
                        ' listed material shows an effect node. No parameter nodes are added for
                        ' it.
                        Bone.MeshContainer.Material(i).Effect = New Effect

                        If Bone.MeshContainer.Material(i).Effect.Name Is Nothing Then
                            Bone.MeshContainer.Material(i).Effect.Name = "Effect"
                        ElseIf Bone.MeshContainer.Material(i).Effect.Name = "" Then
                            Bone.MeshContainer.Material(i).Effect.Name = "Effect"
                        End If

                        AddToObjectTree(tree.Nodes.Find(Bone.Name, True)(0).Nodes(Index).Nodes(MatIndex), Bone.MeshContainer.Material(i).Effect.Name, ObjectTreeNodeType.BoneGeometryMaterialEffect)
                    End If

                Next
            End If
        Else ' recursive if names match

            ' Adds the bone's node under tree, as in the other branch.
            AddToObjectTree(tree, Bone.Name, ObjectTreeNodeType.Bone)

            If Not Bone.MeshContainer Is Nothing Then

                If DirectCast(Bone.MeshContainer, Microsoft.DirectX.Direct3D.MeshContainer).Name = "" Or DirectCast(Bone.MeshContainer, Microsoft.DirectX.Direct3D.MeshContainer).Name Is Nothing Then
                    DirectCast(Bone.MeshContainer, Microsoft.DirectX.Direct3D.MeshContainer).Name = "Geometry Container"
                End If

                ' Index is the position of the geometry node under the bone node found by key.
                Dim Index As Integer = AddToObjectTree(tree.Nodes.Find(Bone.Name, True)(0), DirectCast(Bone.MeshContainer, Microsoft.DirectX.Direct3D.MeshContainer).Name, ObjectTreeNodeType.BoneGeometry)

                For i As Integer = 0 To Bone.MeshContainer.Materials.Length - 1
                    If Bone.MeshContainer.Materials(i).MaterialName = "" Then
                        Bone.MeshContainer.Materials(i).MaterialName = "Material " & i.ToString
                    ElseIf Bone.MeshContainer.Materials(i).MaterialName Is Nothing Then
                        Bone.MeshContainer.Materials(i).MaterialName = "Material " & i.ToString
                    End If


                    ' MatIndex is the position of this material's node under the geometry node.
                    Dim MatIndex As Integer = AddToObjectTree(tree.Nodes.Find(Bone.Name, True)(0).Nodes(Index), Bone.MeshContainer.Material(i).MaterialName, ObjectTreeNodeType.BoneGeometryMaterial)

                    If Not Bone.MeshContainer.Material(i).Effect Is Nothing Then

                        If Bone.MeshContainer.Material(i).Effect.Name Is Nothing Then
                            Bone.MeshContainer.Material(i).Effect.Name = "Effect"
                        ElseIf Bone.MeshContainer.Material(i).Effect.Name = "" Then
                            Bone.MeshContainer.Material(i).Effect.Name = "Effect"
                        End If

                        AddToObjectTree(tree.Nodes.Find(Bone.Name, True)(0).Nodes(Index).Nodes(MatIndex), Bone.MeshContainer.Material(i).Effect.Name, ObjectTreeNodeType.BoneGeometryMaterialEffect)

                        For k As Integer = 0 To Bone.MeshContainer.Material(i).Effect.Parameters.Count - 1

                            ' A parameter's label is its UIName when set and non-empty, and
                            ' otherwise its Name, the same rule as for static geometry.
                            Dim EffectParameterName As String
                            With Bone.MeshContainer.Material(i).Effect
                                With .Parameter(k)

                                    If .UIName Is Nothing Then
                                        EffectParameterName = .Name
                                    ElseIf .UIName <> "" Then
                                        EffectParameterName = .UIName
                                    Else
                                        EffectParameterName = .Name
                                    End If
                                End With
                            End With

                            ' As above, Nodes(0) is the effect node just added to this fresh
                            ' material node.
                            AddToObjectTree(tree.Nodes.Find(Bone.Name, True)(0).Nodes(Index).Nodes(MatIndex).Nodes(0), EffectParameterName, ObjectTreeNodeType.BoneGeometryMaterialEffectParameter)

                        Next

                    Else
                        ' A material without an effect gets a new, empty Effect so every listed
                        ' material shows an effect node. No parameter nodes are added for it.
                        Bone.MeshContainer.Material(i).Effect = New Effect

                        If Bone.MeshContainer.Material(i).Effect.Name Is Nothing Then
                            Bone.MeshContainer.Material(i).Effect.Name = "Effect"
                        ElseIf Bone.MeshContainer.Material(i).Effect.Name = "" Then
                            Bone.MeshContainer.Material(i).Effect.Name = "Effect"
                        End If

                        AddToObjectTree(tree.Nodes.Find(Bone.Name, True)(0).Nodes(Index).Nodes(MatIndex), Bone.MeshContainer.Material(i).Effect.Name, ObjectTreeNodeType.BoneGeometryMaterialEffect)
                    End If
                Next
            End If
        End If


        If Not Bone.FrameSibling Is Nothing Then
            ' A sibling goes under the same parent tree node as this bone.
            RecursiveAddBonesToTree(Bone.FrameSibling, tree)
        End If

        If Not Bone.FrameFirstChild Is Nothing Then
            Dim NodeResults() As TreeNode
            ' Children go under the node found for this bone's name. If the search finds nothing,
            ' they fall back to tree, which puts them at this bone's own level.
            NodeResults = tree.Nodes.Find(Bone.Name, True)

            If Not NodeResults Is Nothing Then

                If NodeResults.Length > 0 Then
                    RecursiveAddBonesToTree(Bone.FrameFirstChild, NodeResults(0))
                Else
                    RecursiveAddBonesToTree(Bone.FrameFirstChild, tree)
                End If
            End If

            NodeResults = Nothing

        End If

    End Sub


    ''' <summary>
    ''' Adds an existing editor to the engine, then gives it a unique name under "Bones" and lists
    ''' its bone hierarchy. The name is changed only after the base add.
    ''' </summary>
    Public Overloads Sub AddAnimation(ByVal Animation As Nimbus.AnimationEditor, ByRef ObjectTree As TreeView)
        MyBase.AddAnimation(Animation)

        Dim Name As String
        Dim min As Integer
        Dim max As Integer

        Name = Animation.Name

        ' Uses the same substring-count rule as AddBone. An existing "Run" and "Run1" turn a new
        ' "Run" into "Run2", and an empty name becomes "Animation" with a count suffix.
        If Name <> "" Then
            For i As Integer = 0 To ObjectTree.Nodes("Bones").Nodes.Count - 1
                If ObjectTree.Nodes("Bones").Nodes(i).Name.Contains(Name) = True Then
                    min += 1
                End If
            Next

            If min Then
                Name = Name & min.ToString
            End If

        Else
            Name = "Animation"


            For i As Integer = 0 To ObjectTree.Nodes("Bones").Nodes.Count - 1
                If ObjectTree.Nodes("Bones").Nodes(i).Name.Contains(Name) = True Then
                    max += 1
                End If
            Next

            If max Then
                Name = Name & max.ToString
            End If

        End If


        ' The adjusted name is written back so the key lookup for the node, two lines below, finds
        ' the node added here.
        Animation.Name = Name

        AddToObjectTree(ObjectTree.Nodes("Bones"), Animation.Name, ObjectTreeNodeType.Animation)


        ' Nodes(Animation.Name) returns the first "Bones" child with that key, which is the node
        ' just added because its name was made unique.
        RecursiveAddBonesToTree(DirectCast(Animation, Nimbus.AnimationLayerRoot).ChildBone, ObjectTree.Nodes("Bones").Nodes(Animation.Name)) 'make several animation object references from bones, one for each animationlayer this animation has


    End Sub

    ''' <summary>
    ''' Names the geometry, mirrors it and its materials, effects and parameters in the tree, builds
    ''' its preview mesh when needed, and only then adds it to the engine.
    ''' </summary>
    Public Overloads Sub AddGeometry(ByVal Geometry As Nimbus.Geometry, ByRef ObjectTree As TreeView)

        Dim GeometryName As String
        ' A missing or empty name falls back to the file name without its extension.
        If Geometry.Name = "" Then
            GeometryName = System.IO.Path.GetFileNameWithoutExtension(Geometry.FileName)
        Else
            GeometryName = Geometry.Name
        End If

        Dim min As Integer
        Dim max As Integer

        ' Uses the substring-count suffix: with "Crate" and "Crate1" present, a new "Crate"
        ' becomes "Crate2". Nameless geometries become "Static Geometry" with the same suffix.
        If GeometryName <> "" Then
            For i As Integer = 0 To ObjectTree.Nodes("Geometries").Nodes.Count - 1
                If ObjectTree.Nodes("Geometries").Nodes(i).Name.Contains(GeometryName) = True Then
                    min += 1
                End If
            Next

            If min Then
                GeometryName = GeometryName & min.ToString
            End If

        Else
            GeometryName = "Static Geometry"
            For i As Integer = 0 To ObjectTree.Nodes("Geometries").Nodes.Count - 1
                If ObjectTree.Nodes("Geometries").Nodes(i).Name.Contains(GeometryName) = True Then
                    max += 1
                End If
            Next

            If max Then
                GeometryName = GeometryName & max.ToString
            End If

        End If

        Dim GeometryIndex As Integer = AddToObjectTree(ObjectTree.Nodes("Geometries"), GeometryName, ObjectTreeNodeType.StaticGeometry)

        ' Unnamed materials are named "Material" plus the material's own index, for example
        ' "Material0" and "Material1". LoadScene uses the geometry's index instead.
        For i As Integer = 0 To Geometry.NumberOfMaterials - 1
            Dim MaterialName As String = ""

            If Geometry.Material(i).MaterialName <> "" Then
                If Geometry.Material(i).MaterialName Is Nothing Then
                    MaterialName = "Material" & i.ToString
                    Geometry.Material(i).MaterialName = MaterialName
                Else
                    MaterialName = Geometry.Material(i).MaterialName
                End If
            Else
                MaterialName = "Material" & i.ToString
                Geometry.Material(i).MaterialName = MaterialName
            End If


            Dim MaterialIndex As Integer = AddToObjectTree(ObjectTree.Nodes("Geometries").Nodes(GeometryIndex), MaterialName, ObjectTreeNodeType.StaticGeometryMaterial)

            If Not Geometry.Material(i).Effect Is Nothing Then
                If Geometry.Material(i).Effect.Name = "" Then
                    Geometry.Material(i).Effect.Name = "Effect"
                ElseIf Geometry.Material(i).Effect.Name Is Nothing Then
                    Geometry.Material(i).Effect.Name = "Effect"
                End If

                Dim MaterialEffectIndex As Integer = AddToObjectTree(ObjectTree.Nodes("Geometries").Nodes(GeometryIndex).Nodes(MaterialIndex), Geometry.Material(i).Effect.Name, ObjectTreeNodeType.StaticGeometryEffect)

                ' Parameter nodes are added only for effects that report themselves as created.
                ' Other effects get an effect node with no children.
                If Geometry.Material(i).Effect.Created = True Then
                    Dim ParamName As String = ""
                    For j As Integer = 0 To Geometry.Material(i).Effect.Parameters.Count - 1

                        If Geometry.Material(i).Effect.Parameters(j).UIName Is Nothing Then
                            ParamName = Geometry.Material(i).Effect.Parameters(j).Name
                        ElseIf Geometry.Material(i).Effect.Parameters(j).UIName <> "" Then
                            ParamName = Geometry.Material(i).Effect.Parameters(j).UIName
                        Else
                            ParamName = Geometry.Material(i).Effect.Parameters(j).Name
                        End If

                        Dim MaterialEffectParamterIndex As Integer = AddToObjectTree(ObjectTree.Nodes("Geometries").Nodes(GeometryIndex).Nodes(MaterialIndex).Nodes(MaterialEffectIndex), ParamName, ObjectTreeNodeType.StaticGeometryEffectParameter)
                    Next

                End If

            End If

        Next

        ' The stored name is updated after the tree is built, so the node key and the object name
        ' match.
        Geometry.Name = GeometryName

        ' While loading or in real-time mode no preview mesh is built. LoadScene and the
        ' DrawRealTime setter rebuild the whole list instead.
        If Me.Loadng = False Then
            If Me.realtime = False Then
                ' AddNoRealTime appends to the preview list before the engine adds the geometry.
                ' The two lists stay aligned when the base also appends geometries at the end.
                AddNoRealTime(Geometry)
            End If
        End If

        MyBase.AddGeometry(Geometry)
    End Sub

    ''' <summary>
    ''' Each element takes the full single-geometry path, including naming, tree nodes and preview
    ''' mesh, in array order.
    ''' </summary>
    Public Overloads Sub AddGeometry(ByVal Geo() As Nimbus.Geometry, ByRef ObjectTree As TreeView)

        For i As Integer = 0 To Geo.Length - 1
            'also adds the non realtime rendering geometry
            AddGeometry(Geo(i), ObjectTree)
        Next
    End Sub

    Public Overloads Sub AddSprite(ByVal Sprite As Nimbus2D.Sprite, ByRef ObjectTree As TreeView)
        Dim SpriteName As String

        ' A name of "Sprite" counts as unnamed here, so the sprite is named after its image file.
        ' And evaluates both comparisons.
        If Sprite.Name <> "" And Sprite.Name <> "Sprite" Then
            SpriteName = Sprite.Name
        Else
            SpriteName = System.IO.Path.GetFileNameWithoutExtension(Sprite.FilePath)
        End If

        Dim min As Integer
        Dim max As Integer
        ' Substring-count suffix among "Sprites" nodes. With no name and no file name, the base
        ' becomes "Auto Generated Sprite Name".
        If SpriteName <> "" Then
            For i As Integer = 0 To ObjectTree.Nodes("TwoDimensions").Nodes("Sprites").Nodes.Count - 1

                If ObjectTree.Nodes("TwoDimensions").Nodes("Sprites").Nodes(i).Name.Contains(SpriteName) = True Then
                    min += 1
                End If
            Next

            If min Then
                SpriteName = SpriteName & min.ToString
            End If

        Else
            SpriteName = "Auto Generated Sprite Name"
            For i As Integer = 0 To ObjectTree.Nodes("TwoDimensions").Nodes("Sprites").Nodes.Count - 1
                If ObjectTree.Nodes("TwoDimensions").Nodes("Sprites").Nodes(i).Name.Contains(SpriteName) = True Then
                    max += 1
                End If
            Next

            If max Then
                SpriteName = SpriteName & max.ToString
            End If

        End If

        ' Adds the node, stores the final name on the sprite, then adds it to the engine.
        AddToObjectTree(ObjectTree.Nodes("TwoDimensions").Nodes("Sprites"), SpriteName, ObjectTreeNodeType.Sprite)

        Sprite.Name = SpriteName

        MyBase.AddSprite(Sprite)



    End Sub

    Public Overloads Sub AddAnimatedSprite(ByVal AnimatedSprite As Nimbus2D.AnimatedSprite, ByRef ObjectTree As TreeView)
        Dim SpriteName As String

        ' Unnamed animated sprites start from "AnimatedSprite". "AnimatedSprite" and
        ' "AnimatedSprite1" present make the next one "AnimatedSprite2".
        If AnimatedSprite.Name <> "" Then
            SpriteName = AnimatedSprite.Name
        Else
            SpriteName = "AnimatedSprite"
        End If

        Dim min As Integer
        Dim max As Integer
        If SpriteName <> "" Then
            For i As Integer = 0 To ObjectTree.Nodes("TwoDimensions").Nodes("AnimatedSprites").Nodes.Count - 1

                If ObjectTree.Nodes("TwoDimensions").Nodes("AnimatedSprites").Nodes(i).Name.Contains(SpriteName) = True Then
                    min += 1
                End If
            Next

            If min Then
                SpriteName = SpriteName & min.ToString
            End If

        Else
            SpriteName = "AnimatedSprite"
            For i As Integer = 0 To ObjectTree.Nodes("TwoDimensions").Nodes("AnimatedSprites").Nodes.Count - 1
                If ObjectTree.Nodes("TwoDimensions").Nodes("AnimatedSprites").Nodes(i).Name.Contains(SpriteName) = True Then
                    max += 1
                End If
            Next

            If max Then
                SpriteName = SpriteName & max.ToString
            End If

        End If

        AddToObjectTree(ObjectTree.Nodes("TwoDimensions").Nodes("AnimatedSprites"), SpriteName, ObjectTreeNodeType.AnimatedSprite)

        AnimatedSprite.Name = SpriteName

        MyBase.AddAnimatedSprite(AnimatedSprite)
    End Sub

    Public Overloads Sub AddBillboard(ByVal Billboard As Nimbus.Billboard, ByRef ObjectTree As TreeView)
        Dim BillboardName As String

        ' A billboard named "Sprite" is also treated as unnamed and named after its texture file.
        ' The last fallback is "Auto Generated Billboard Name".
        If Billboard.Name <> "" And Billboard.Name <> "Sprite" Then
            BillboardName = Billboard.Name
        Else
            BillboardName = System.IO.Path.GetFileNameWithoutExtension(Billboard.TexturePath)
        End If

        Dim min As Integer
        Dim max As Integer
        If BillboardName <> "" Then
            For i As Integer = 0 To ObjectTree.Nodes("Billboards").Nodes.Count - 1

                If ObjectTree.Nodes("Billboards").Nodes(i).Name.Contains(BillboardName) = True Then
                    min += 1
                End If
            Next

            If min Then
                BillboardName = BillboardName & min.ToString
            End If

        Else
            BillboardName = "Auto Generated Billboard Name"
            For i As Integer = 0 To ObjectTree.Nodes("Billboards").Nodes.Count - 1
                If ObjectTree.Nodes("Billboards").Nodes(i).Name.Contains(BillboardName) = True Then
                    max += 1
                End If
            Next

            If max Then
                BillboardName = BillboardName & max.ToString
            End If

        End If

        ' Adds the node, stores the final name on the billboard, then adds it to the engine.
        AddToObjectTree(ObjectTree.Nodes("Billboards"), BillboardName, ObjectTreeNodeType.Billboard)
        Billboard.Name = BillboardName
        MyBase.AddBillboard(Billboard)

    End Sub

    Public Overloads Sub AddParticleSystem(ByVal ParticleSystem As Nimbus.ParticleSystem, ByRef ObjectTree As TreeView)
        ' Unlike sprites and billboards, the particle system is added to the engine before its
        ' name is made unique.
        MyBase.AddParticleSystem(ParticleSystem)

        Dim PS_Name As String

        ' Unnamed systems become "Particle Effect", with the substring-count suffix among existing
        ' particle nodes.
        If ParticleSystem.Name = "" Then
            PS_Name = "Particle Effect"
        Else
            PS_Name = ParticleSystem.Name
        End If

        Dim min As Integer
        Dim max As Integer
        If PS_Name <> "" Then
            For i As Integer = 0 To ObjectTree.Nodes("Effects").Nodes("Particle Effects").Nodes.Count - 1

                If ObjectTree.Nodes("Effects").Nodes("Particle Effects").Nodes(i).Name.Contains(PS_Name) = True Then
                    min += 1
                End If
            Next

            If min Then
                PS_Name = PS_Name & min.ToString
            End If

        Else
            PS_Name = "Particle Effect"
            For i As Integer = 0 To ObjectTree.Nodes("Effects").Nodes("Particle Effects").Nodes.Count - 1
                If ObjectTree.Nodes("Effects").Nodes("Particle Effects").Nodes(i).Name.Contains(PS_Name) = True Then
                    max += 1
                End If
            Next

            If max Then
                PS_Name = PS_Name & max.ToString
            End If

        End If

        AddToObjectTree(ObjectTree.Nodes("Effects").Nodes("Particle Effects"), PS_Name, ObjectTreeNodeType.ParticleSystem)

        ParticleSystem.Name = PS_Name
    End Sub

    Public Overloads Sub AddLight(ByVal Light As Nimbus.Light, ByRef ObjectTree As TreeView, ByVal Core As Nimbus.Core)


        ' The light is added to the engine with the given Core. Its label is its new index, for
        ' example "Light: 3" for a fourth light.
        MyBase.AddLight(Light, Core)

        AddToObjectTree(ObjectTree.Nodes("Lights"), "Light: " & (Me.LightCount - 1).ToString, ObjectTreeNodeType.Light)

    End Sub

    Public Overloads Sub AddEffect(ByVal Effect As Nimbus.Effect, ByRef ObjectTree As TreeView)

        ' An effect loaded from a file is named after that file without the extension.
        If Effect.FileName <> "" Then
            Effect.Name = System.IO.Path.GetFileNameWithoutExtension(Effect.FileName)
        End If

        ' New effects are added disabled.
        Effect.Enabled = False
        MyBase.AddEffect(Effect)

        Dim min As Integer

        ' Compares each node's Text exactly and appends the counter at every match as it scans.
        ' Starting from "Glow" with nodes "Glow" and "Glow1", the first match makes it "Glow1" and
        ' the second makes it "Glow12".
        With ObjectTree.Nodes("Effects").Nodes("HLSL")
            For i As Integer = 0 To .Nodes.Count - 1
                If .Nodes(i).Text = Effect.Name Then
                    min += 1
                    Effect.Name = Effect.Name & min.ToString
                End If
            Next
        End With

        ' EffectIndex is the new effect node's position, which parameter nodes are placed under.
        Dim EffectIndex As Integer = AddToObjectTree(ObjectTree.Nodes("Effects").Nodes("HLSL"), Effect.Name, ObjectTreeNodeType.Effects)

        Dim EffectParameter As String

        For i As Integer = 0 To Effect.Parameters.Count - 1

            ' A parameter's label is its UIName when set and non-empty, and otherwise its Name.
            If Effect.Parameters(i).UIName Is Nothing Then
                EffectParameter = Effect.Parameters(i).Name
            ElseIf Effect.Parameters(i).UIName <> "" Then
                EffectParameter = Effect.Parameters(i).UIName
            Else
                EffectParameter = Effect.Parameters(i).Name
            End If

            AddToObjectTree(ObjectTree.Nodes("Effects").Nodes("HLSL").Nodes(EffectIndex), EffectParameter, ObjectTreeNodeType.effectParameter)
        Next


    End Sub

    ''' <summary>
    ''' Depth-first search for the first joint whose screen-space box contains the mouse. It visits
    ''' a frame, then its sibling chain with their subtrees, then its own children. Once Result
    ''' holds a name, every remaining call returns at once.
    ''' </summary>
    Private Sub RecursiveMouseIntersectBone(ByVal Frame As AnimationFrameLayer, ByRef X As Single, ByRef Y As Single, ByRef Result As String)

        If Result <> "" Then Exit Sub

        Dim max, min As Nimbus.Vector2
        Dim Rad As Single

        Dim viewport As Microsoft.DirectX.Direct3D.Viewport
        Dim projection As Matrix
        Dim view As Matrix

        ' The device viewport and the core's projection and view matrices are read fresh on each
        ' call, so the test uses the current camera.
        viewport = Core.Direct3DDevice.Viewport
        projection = Core.Projection
        view = Core.View

        Dim min2, max2 As Nimbus.Vector2
        ' Projects the joint position, and the position offset by JointSize, to screen coordinates
        ' with an identity world matrix. Only X and Y are kept.
        min2 = Vector3.Project(Frame.CombinedPosition, viewport, projection, view, Matrix.Identity).XY
        max2 = Vector3.Project(Frame.CombinedPosition + Frame.JointSize, viewport, projection, view, Matrix.Identity).XY

        ' Rad is the difference between the two projected points' lengths, that is their distances
        ' from the screen origin, made positive below.
        Rad = max2.Length - min2.Length

        If Rad < 0 Then
            Rad = -Rad
        End If

        min = min2 - Rad
        max = min2 + Rad

        ' A hit needs min.X < X < max.X and min.Y < Y < max.Y, all strict. A point exactly on the
        ' box edge is a miss.
        If max.X > X And max.Y > Y Then
            If min.X < X And min.Y < Y Then
                Result = Frame.Name
            End If
        End If

        If Not Frame.FrameSibling Is Nothing Then
            RecursiveMouseIntersectBone(Frame.FrameSibling, X, Y, Result)
        End If

        If Not Frame.FrameFirstChild Is Nothing Then
            RecursiveMouseIntersectBone(Frame.FrameFirstChild, X, Y, Result)
        End If

    End Sub


    ''' <summary>
    ''' Walks ObjectIndexer in order, testing animation layers (joints first, then container
    ''' geometry) and enabled static geometry against the mouse point. It then hands the chosen
    ''' object to the PropertyGrid. When no hit is found, the selection is cleared and the grid is
    ''' left unchanged.
    ''' </summary>
    Public Sub SelectObjectUnderMouse(ByVal X As Integer, ByVal Y As Integer, ByRef ObjectPropertiesBack As System.Windows.Forms.PropertyGrid)
        Dim found As Boolean
        Dim Result As String = ""

        For i As Integer = 0 To Me.ObjectIndexer.Count - 1

            ' For an animation entry, Index is used as an animation layer index.
            If Me.ObjectIndexer(i).ObjectType = NimbusScene.ObjectType.AnimationEditor Then
                Dim srchBone As Nimbus.AnimationFrameLayer
                srchBone = DirectCast(Me.AnimationLayer(Me.ObjectIndexer(i).Index), Nimbus.AnimationLayerRoot).ChildBone


                RecursiveMouseIntersectBone(srchBone, X, Y, Result)

                ' A joint hit wins outright. The bone name is stored globally, the layer becomes
                ' the selection, and the outer loop ends.
                If Result <> "" Then
                    Globals.SelectedContainer = -1
                    Globals.selectedBoneName = Result
                    Me.SelectedObject = Me.ObjectIndexer(i).Index
                    Me.SelectedObjectType = NimbusScene.ObjectType.Bone
                    found = True
                    Exit For

                Else
                    ' Containers are tested only when the layer's bounding box contains the mouse
                    ' point, which is passed with Z set to 0.
                    If Me.AnimationLayer(Me.ObjectIndexer(i).Index).MouseIntersectBoundingBox(New Vector3(X, Y, 0), Nimbus.UIRender.Core) = True Then
                        For x3 As Integer = 0 To Me.AnimationLayer(Me.ObjectIndexer(i).Index).NumberOfContainers - 1
                            If Me.AnimationLayer(Me.ObjectIndexer(i).Index).Container(x3).MouseIntesectsGeometry(New Microsoft.DirectX.Vector3(X, Y, 0)) = True Then
                                ' Exit For here leaves only the container loop, so the scan over
                                ' ObjectIndexer continues, and a later geometry hit can replace
                                ' this selection.
                                If Me.ObjectIndexer(i).Index <> Me.SelectedObject Then
                                    Me.SelectedObject = Me.ObjectIndexer(i).Index
                                    Me.SelectedObjectType = NimbusScene.ObjectType.Bone
                                    found = True
                                    Exit For
                                Else
                                    Me.SelectedObject = Me.ObjectIndexer(i).Index
                                    Me.SelectedObjectType = NimbusScene.ObjectType.Bone
                                    found = True
                                End If
                            End If
                        Next
                    End If
                End If
            Else
                If Me.ObjectIndexer(i).ObjectType = NimbusScene.ObjectType.Geometry Then
                    If Me.Geometry(Me.ObjectIndexer(i).Index).Enabled = True Then
                        If Me.Geometry(Me.ObjectIndexer(i).Index).MouseIntersectsGeometry(New Vector3(X, Y, 0), Nimbus.UIRender.Core) = True Then
                            ' A hit on an object other than the current selection ends the scan. A
                            ' hit on the selected object is recorded but the scan goes on, so a
                            ' later object under the cursor can take over and repeated clicks move
                            ' through overlapping objects.
                            If Me.ObjectIndexer(i).Index <> Me.SelectedObject Then
                                Me.SelectedObject = Me.ObjectIndexer(i).Index
                                Me.SelectedObjectType = NimbusScene.ObjectType.Geometry
                                found = True
                                Exit For
                            Else
                                Me.SelectedObject = Me.ObjectIndexer(i).Index
                                Me.SelectedObjectType = NimbusScene.ObjectType.Geometry
                                found = True
                            End If
                        End If
                    End If
                End If
            End If

        Next


        If found Then
        Else
            'make sure animation points arent being selected
            For i As Integer = 0 To Me.AnimationLayerCount - 1

            Next

            If found Then
            Else
                'deselect object altogether
                Me.SelectedObject = -1
                ' Here "nothing selected" is stored as ObjectType.None rather than -1. Returning
                ' skips the PropertyGrid update.
                Me.SelectedObjectType = NimbusScene.ObjectType.None
                Exit Sub
            End If
        End If

        ' The grid receives the geometry, or the single frame named by the joint hit, or the whole
        ' animation layer when the hit came from its container geometry and Result is still empty.
        Select Case Me.SelectedObjectType
            Case NimbusScene.ObjectType.Geometry
                ObjectPropertiesBack.SelectedObject = Me.Geometry(Me.SelectedObject)
            Case NimbusScene.ObjectType.Bone
                If Not Result = "" Then
                    ObjectPropertiesBack.SelectedObject = DirectCast(Me.AnimationLayer(Me.SelectedObject), Nimbus.AnimationLayerRoot).ChildBone.Find(Result)
                Else
                    ObjectPropertiesBack.SelectedObject = Me.AnimationLayer(Me.SelectedObject)
                End If

            Case NimbusScene.ObjectType.Camera

        End Select
    End Sub

    Public Property DrawBones() As Boolean
        Get
            Return DrawBones1
        End Get
        Set(ByVal Value As Boolean)
            DrawBones1 = Value
        End Set
    End Property

    ''' <summary>
    ''' The setter also switches the core's scene post-processing. Turning real-time off rebuilds
    ''' all preview meshes. Turning it on leaves the existing ones in place.
    ''' </summary>
    Public Property DrawRealTime As Boolean
        Get
            Return realtime
        End Get
        Set(ByVal Value As Boolean)
            realtime = Value
            Me.Core.EnableScenePostProcessing = Value
            If Me.realtime = False Then
                Me.CreateNoReaLTimeGeometry()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Set as the core material before the line grids and again before the animation layers in the
    ''' preview branch of Render.
    ''' </summary>
    Dim BaseMaterial As Nimbus.BaseMaterial

    ''' <summary>
    ''' Disposes all preview meshes and builds one per geometry in index order. It copies positions
    ''' and normals into a 32-bit system-memory mesh, cleans it, optimizes it for the vertex cache,
    ''' halves its faces when it has more than 500, and clones it with flags suited to the device.
    ''' If a geometry fails twice, NimbusSceneException is thrown and the list holds only the meshes
    ''' built before it.
    ''' </summary>
    Public Sub CreateNoReaLTimeGeometry()
        Dim Adj() As Integer 'adjacency information
        Dim Atb As Microsoft.DirectX.Direct3D.AttributeRange 'attribute range structure

        If Me.NoMaterialGeo Is Nothing = False Then
            For i As Integer = 0 To Me.NoMaterialGeo.Count - 1
                If Not Me.NoMaterialGeo(i) Is Nothing Then
                    If Not Me.NoMaterialGeo(i).Disposed Then
                        Me.NoMaterialGeo(i).Dispose()
                    End If
                    Me.NoMaterialGeo(i) = Nothing
                End If
            Next
            Me.NoMaterialGeo.Clear()
        End If

        For i As Integer = 0 To Me.GeometryCount - 1
            Dim ResourceCreation As Microsoft.DirectX.Direct3D.MeshFlags 'clean flags for no material loader
            ' Devices with 32-bit index support get 32-bit write-only buffers. Without that
            ' support, a geometry with more faces than MaxPrimitivesAllowed is still cloned with
            ' 32-bit managed buffers, and any other geometry gets 16-bit write-only buffers. The
            ' order of these tests matters.
            If Me.Core.CoreCapabilities.MiscellaneousCapabilities.CanUse32BitIndices = True Then
                ResourceCreation = Microsoft.DirectX.Direct3D.MeshFlags.Use32Bit Or Microsoft.DirectX.Direct3D.MeshFlags.WriteOnly
            ElseIf Me.Geometry(i).NumberOfFaces > Me.Core.CoreCapabilities.PrimitiveCapabilities.MaxPrimitivesAllowed Then
                ResourceCreation = Microsoft.DirectX.Direct3D.MeshFlags.Use32Bit Or Microsoft.DirectX.Direct3D.MeshFlags.Managed
            Else
                ResourceCreation = Microsoft.DirectX.Direct3D.MeshFlags.WriteOnly
            End If

            'optimized rendering mesh without material
            Dim M As New Microsoft.DirectX.Direct3D.Mesh(Me.Geometry(i).NumberOfFaces, Me.Geometry(i).NumberOfVertices, Microsoft.DirectX.Direct3D.MeshFlags.Use32Bit Or Microsoft.DirectX.Direct3D.MeshFlags.SystemMemory, Microsoft.DirectX.Direct3D.VertexFormats.PositionNormal, Core.Direct3DDevice)

            Dim VertexData() As Nimbus.FVFPositionNormal
            VertexData = Nothing
            Me.Geometry(i).GetVertices(VertexData)

            ' The working mesh always uses 32-bit indices, so the Integer index array fits
            ' whatever flags the final clone uses. The vertex array matches the PositionNormal
            ' format the mesh was created with.
            M.SetVertexBufferData(VertexData, Microsoft.DirectX.Direct3D.LockFlags.None)

            Dim IndexData() As Integer
            IndexData = Nothing

            Me.Geometry(i).GetIndices(IndexData)

            M.SetIndexBufferData(IndexData, Microsoft.DirectX.Direct3D.LockFlags.None)

            ' build attribute range
            Atb = New Microsoft.DirectX.Direct3D.AttributeRange

            ' A single attribute range with id 0 covers every face and vertex, which makes the
            ' whole mesh subset 0. That is the only subset Render draws.
            Atb.AttributeId = 0
            Atb.FaceCount = Me.Geometry(i).NumberOfFaces
            Atb.FaceStart = 0
            Atb.VertexCount = Me.Geometry(i).NumberOfVertices
            Atb.VertexStart = 0

            'build attribute table
            M.SetAttributeTable(New Microsoft.DirectX.Direct3D.AttributeRange() {Atb})

            ' get the adjacency
            Adj = M.ConvertPointRepsToAdjacency(New Integer() {})

            ' Each Clean call returns a new mesh that replaces M. Adjacency is rebuilt from the
            ' current M after each stage, so every step works on data that matches the mesh it is
            ' given.
            Try
                'prepare mesh for optimization by cleanup
                M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.BowTies, M, Adj, Adj)
                M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.BackFacing, M, Adj, Adj)
                M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.Optimization, M, Adj, Adj)

                Adj = Nothing
                Adj = M.ConvertPointRepsToAdjacency(New Integer() {})

                M.OptimizeInPlace(Microsoft.DirectX.Direct3D.MeshFlags.OptimizeVertexCache, Adj)

                Adj = Nothing
                Adj = M.ConvertPointRepsToAdjacency(New Integer() {})

                ' Above 500 faces the mesh is simplified. The target is n - n/2 faces with
                ' floating division, converted to Integer: 800 faces give 400, and 1001 faces give
                ' 500.5, which rounds to even as 500.
                If M.NumberFaces > 500 Then

                    M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.Simplification, M, Adj, Adj)

                    Adj = Nothing
                    Adj = M.ConvertPointRepsToAdjacency(New Integer() {})

                    Dim SimpMesh As New Microsoft.DirectX.Direct3D.SimplificationMesh(M, Adj)

                    ' M is disposed once SimplificationMesh has been built from it. The simplified
                    ' result is then cloned onto the device with the chosen flags.
                    M.Dispose()
                    M = Nothing

                    SimpMesh.ReduceFaces(SimpMesh.NumberFaces - (SimpMesh.NumberFaces / 2))

                    M = SimpMesh.Clone(ResourceCreation, SimpMesh.Declaration, Core.Direct3DDevice)
                    SimpMesh.Dispose()
                    SimpMesh = Nothing
                    Me.NoMaterialGeo.Add(M)
                Else
                    Dim NewMesh As Microsoft.DirectX.Direct3D.Mesh
                    ' Small meshes skip simplification and are cloned directly. The system-memory
                    ' working copy is then disposed.
                    NewMesh = M.Clone(ResourceCreation, M.Declaration, Core.Direct3DDevice)
                    Me.NoMaterialGeo.Add(NewMesh)
                    M.Dispose()
                    M = Nothing
                End If
            Catch ex As System.Exception
                ' Fallback path: starts from whatever M and Adj held when the first attempt threw,
                ' repeats the bow-tie and back-face cleanup and the vertex-cache optimization, and
                ' clones without the Optimization clean or simplification.
                Try
                    M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.BowTies, M, Adj, Adj)
                    M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.BackFacing, M, Adj, Adj)

                    M.OptimizeInPlace(Microsoft.DirectX.Direct3D.MeshFlags.OptimizeVertexCache, Adj)

                    Dim temp As Microsoft.DirectX.Direct3D.Mesh
                    temp = M.Clone(ResourceCreation, M.Declaration, Core.Direct3DDevice)
                    Me.NoMaterialGeo.Add(temp)
                    M.Dispose()
                    M = Nothing
                Catch except As System.Exception
                    ' If the fallback also fails, the error is reported as NimbusSceneException
                    ' with this fixed message.
                    Throw New NimbusSceneException("Could not generate Optimized Rendering Mesh")
                End Try
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Builds one preview mesh, with the same cleanup, optimization and halving as
    ''' CreateNoReaLTimeGeometry, and appends it to the preview list. Callers must call it in
    ''' geometry index order to keep the lists aligned.
    ''' </summary>
    Public Sub AddNoRealTime(ByVal Geo As Nimbus.Geometry)
        Dim Adj() As Integer 'adjacency information
        Dim MeshBufferFlag As Microsoft.DirectX.Direct3D.MeshFlags 'clean flags for no material loader

        ' Same flag choice as in CreateNoReaLTimeGeometry: 32-bit write-only when supported,
        ' 32-bit managed for oversized meshes, otherwise 16-bit write-only.
        If Me.Core.CoreCapabilities.MiscellaneousCapabilities.CanUse32BitIndices = True Then
            MeshBufferFlag = Microsoft.DirectX.Direct3D.MeshFlags.Use32Bit Or Microsoft.DirectX.Direct3D.MeshFlags.WriteOnly
        ElseIf Geo.NumberOfFaces > Me.Core.CoreCapabilities.PrimitiveCapabilities.MaxPrimitivesAllowed Then
            MeshBufferFlag = Microsoft.DirectX.Direct3D.MeshFlags.Use32Bit Or Microsoft.DirectX.Direct3D.MeshFlags.Managed
        Else
            MeshBufferFlag = Microsoft.DirectX.Direct3D.MeshFlags.WriteOnly
        End If

        'optimized rendering mesh without material
        Dim M As New Microsoft.DirectX.Direct3D.Mesh(Geo.NumberOfFaces, Geo.NumberOfVertices, Microsoft.DirectX.Direct3D.MeshFlags.Use32Bit Or Microsoft.DirectX.Direct3D.MeshFlags.SystemMemory, Microsoft.DirectX.Direct3D.VertexFormats.PositionNormal, Me.Core.Direct3DDevice)

        Dim VertexData() As Nimbus.FVFPositionNormal = Nothing
        Geo.GetVertices(VertexData)

        M.SetVertexBufferData(VertexData, Microsoft.DirectX.Direct3D.LockFlags.None)

        Dim IndexData() As Integer = Nothing

        Geo.GetIndices(IndexData)

        M.SetIndexBufferData(IndexData, Microsoft.DirectX.Direct3D.LockFlags.None)

        ' reset the attribute buffer
        Dim At(M.NumberFaces) As Integer
        ' Instead of an attribute table, every face's attribute id is set to 0 in the attribute
        ' buffer, so the whole mesh is subset 0, the subset Render draws. The array declared on
        ' the line above is replaced by the locked buffer's array.
        At = M.LockAttributeBufferArray(Microsoft.DirectX.Direct3D.LockFlags.Discard)
        For i As Integer = 0 To At.Length - 1
            At(i) = 0
        Next
        M.UnlockAttributeBuffer(At)

        ' get the adjacency
        Adj = M.ConvertPointRepsToAdjacency(New Integer() {})

        ' Each Clean call returns a new mesh that replaces M, and adjacency is rebuilt from the
        ' current M before the next stage.
        Try
            'prepare mesh for optimization by cleanup
            M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.BowTies, M, Adj, Adj)
            M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.BackFacing, M, Adj, Adj)
            M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.Optimization, M, Adj, Adj)

            Adj = Nothing
            Adj = M.ConvertPointRepsToAdjacency(New Integer() {})

            M.OptimizeInPlace(Microsoft.DirectX.Direct3D.MeshFlags.OptimizeVertexCache, Adj)

            Adj = Nothing
            Adj = M.ConvertPointRepsToAdjacency(New Integer() {})

            If M.NumberFaces > 500 Then

                M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.Simplification, M, Adj, Adj)

                Adj = Nothing
                Adj = M.ConvertPointRepsToAdjacency(New Integer() {})


                Dim SimpMesh As New Microsoft.DirectX.Direct3D.SimplificationMesh(M, Adj)


                M.Dispose()
                M = Nothing



                ' Halving target with the same arithmetic as the batch build. For example, 600
                ' faces reduce to 300.
                SimpMesh.ReduceFaces(SimpMesh.NumberFaces - (SimpMesh.NumberFaces / 2))

                M = SimpMesh.Clone(MeshBufferFlag, SimpMesh.Declaration, Core.Direct3DDevice)
                SimpMesh.Dispose()
                SimpMesh = Nothing
                Me.NoMaterialGeo.Add(M)
            Else

                Dim NewMesh As Microsoft.DirectX.Direct3D.Mesh
                NewMesh = M.Clone(MeshBufferFlag, M.Declaration, Core.Direct3DDevice)
                Me.NoMaterialGeo.Add(NewMesh)
                M.Dispose()
                M = Nothing
            End If
        Catch ex As System.Exception
            ' Fallback on any failure: the cleanup and vertex-cache optimization are repeated on
            ' the current M and the result is cloned without simplification.
            Try
                M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.BowTies, M, Adj, Adj)
                M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.BackFacing, M, Adj, Adj)

                M.OptimizeInPlace(Microsoft.DirectX.Direct3D.MeshFlags.OptimizeVertexCache, Adj)

                Dim temp As Microsoft.DirectX.Direct3D.Mesh
                temp = M.Clone(MeshBufferFlag, M.Declaration, Core.Direct3DDevice)
                Me.NoMaterialGeo.Add(temp)
                M.Dispose()
                M = Nothing
            Catch except As System.Exception
                'override preexisting exception for generated one
                Throw New NimbusSceneException("Could not generate Optimized Rendering Mesh")
            End Try
        End Try
    End Sub


    ''' <summary>
    ''' Disposes every live preview mesh and empties the list, leaving zero slots until
    ''' CreateNoReaLTimeGeometry runs again.
    ''' </summary>
    Public Sub ReleaseNonRealTimeGeometry()
        If Me.NoMaterialGeo Is Nothing = False Then
            For i As Integer = 0 To Me.NoMaterialGeo.Count - 1
                If Not Me.NoMaterialGeo(i) Is Nothing Then
                    If Not Me.NoMaterialGeo(i).Disposed Then
                        Me.NoMaterialGeo(i).Dispose()
                        Me.NoMaterialGeo(i) = Nothing
                    End If
                End If
            Next

            ' Clearing the list drops every slot, including ones that were already disposed.
            Me.NoMaterialGeo.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the preview mesh in the existing slot Index from the current data of
    ''' Geometry(Index). Index must be less than the preview list's count, or the List indexer
    ''' throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub ModifyNoRealTime(ByVal Index As Integer)
        If Not Me.NoMaterialGeo(Index) Is Nothing Then
            If Not Me.NoMaterialGeo(Index).Disposed Then
                Me.NoMaterialGeo(Index).Dispose()
            End If
            Me.NoMaterialGeo(Index) = Nothing
        End If

        Dim Adj() As Integer 'adjacency information
        Dim Atb As Microsoft.DirectX.Direct3D.AttributeRange 'attribute range structure

        Dim ResourceCreation As Microsoft.DirectX.Direct3D.MeshFlags 'clean flags for no material loader


        ' Same index-size and memory-pool choice as the batch build.
        If Core.CoreCapabilities.MiscellaneousCapabilities.CanUse32BitIndices = True Then
            ResourceCreation = Microsoft.DirectX.Direct3D.MeshFlags.Use32Bit Or Microsoft.DirectX.Direct3D.MeshFlags.WriteOnly
        ElseIf Me.Geometry(Index).NumberOfFaces > Core.CoreCapabilities.PrimitiveCapabilities.MaxPrimitivesAllowed Then
            ResourceCreation = Microsoft.DirectX.Direct3D.MeshFlags.Use32Bit Or Microsoft.DirectX.Direct3D.MeshFlags.Managed
        Else
            ResourceCreation = Microsoft.DirectX.Direct3D.MeshFlags.WriteOnly
        End If

        'optimized rendering mesh without material
        Dim M As New Microsoft.DirectX.Direct3D.Mesh(Me.Geometry(Index).NumberOfFaces, Me.Geometry(Index).NumberOfVertices, Microsoft.DirectX.Direct3D.MeshFlags.Use32Bit Or Microsoft.DirectX.Direct3D.MeshFlags.SystemMemory, Microsoft.DirectX.Direct3D.VertexFormats.PositionNormal, Core.Direct3DDevice)

        Dim VertexData() As Nimbus.FVFPositionNormal
        VertexData = Nothing
        Me.Geometry(Index).GetVertices(VertexData)

        M.SetVertexBufferData(VertexData, Microsoft.DirectX.Direct3D.LockFlags.None)

        Dim IndexData() As Integer
        IndexData = Nothing

        Me.Geometry(Index).GetIndices(IndexData)

        M.SetIndexBufferData(IndexData, Microsoft.DirectX.Direct3D.LockFlags.None)

        ' build attribute range
        Atb = New Microsoft.DirectX.Direct3D.AttributeRange

        ' One attribute range, id 0, covers the whole mesh, so Render can draw it as subset 0.
        Atb.AttributeId = 0
        Atb.FaceCount = Me.Geometry(Index).NumberOfFaces
        Atb.FaceStart = 0
        Atb.VertexCount = Me.Geometry(Index).NumberOfVertices
        Atb.VertexStart = 0

        'build attribute table
        M.SetAttributeTable(New Microsoft.DirectX.Direct3D.AttributeRange() {Atb})

        ' get the adjacency
        Adj = M.ConvertPointRepsToAdjacency(New Integer() {})

        ' Same cleanup, vertex-cache optimization and halving as the batch build. The result
        ' replaces the slot rather than being appended, so indices stay aligned.
        Try
            'prepare mesh for optimization by cleanup
            M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.BowTies, M, Adj, Adj)
            M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.BackFacing, M, Adj, Adj)
            M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.Optimization, M, Adj, Adj)

            Adj = Nothing
            Adj = M.ConvertPointRepsToAdjacency(New Integer() {})

            M.OptimizeInPlace(Microsoft.DirectX.Direct3D.MeshFlags.OptimizeVertexCache, Adj)

            Adj = Nothing
            Adj = M.ConvertPointRepsToAdjacency(New Integer() {})

            If M.NumberFaces > 500 Then

                M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.Simplification, M, Adj, Adj)

                Adj = Nothing
                Adj = M.ConvertPointRepsToAdjacency(New Integer() {})


                Dim SimpMesh As New Microsoft.DirectX.Direct3D.SimplificationMesh(M, Adj)


                M.Dispose()
                M = Nothing



                SimpMesh.ReduceFaces(SimpMesh.NumberFaces - (SimpMesh.NumberFaces / 2))

                M = SimpMesh.Clone(ResourceCreation, SimpMesh.Declaration, Core.Direct3DDevice)
                SimpMesh.Dispose()
                SimpMesh = Nothing
                ' The simplified clone goes into the same slot, keeping its position in line with
                ' Geometry(Index).
                Me.NoMaterialGeo(Index) = M
            Else

                Dim NewMesh As Microsoft.DirectX.Direct3D.Mesh
                NewMesh = M.Clone(ResourceCreation, M.Declaration, Core.Direct3DDevice)
                Me.NoMaterialGeo(Index) = NewMesh
                M.Dispose()
                M = Nothing
            End If
        Catch ex As System.Exception
            ' The fallback also writes into the same slot. If it fails too, the slot stays Nothing
            ' and NimbusSceneException is thrown.
            Try
                M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.BowTies, M, Adj, Adj)
                M = Microsoft.DirectX.Direct3D.Mesh.Clean(Microsoft.DirectX.Direct3D.CleanType.BackFacing, M, Adj, Adj)

                M.OptimizeInPlace(Microsoft.DirectX.Direct3D.MeshFlags.OptimizeVertexCache, Adj)

                Dim temp As Microsoft.DirectX.Direct3D.Mesh
                temp = M.Clone(ResourceCreation, M.Declaration, Core.Direct3DDevice)
                Me.NoMaterialGeo(Index) = temp
                M.Dispose()
                M = Nothing
            Catch except As System.Exception
                'override preexisting exception for generated one
                Throw New NimbusSceneException("Could not generate Optimized Rendering Mesh")
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' In real-time mode the engine renders the scene, then optional bones and lights are drawn and
    ''' the scene clock is advanced. In preview mode this draws the current terrain and the preview
    ''' meshes with the preview shader, and draws particle systems and billboards as bounding boxes
    ''' only. The scene clock does not move in preview mode.
    ''' </summary>
    Public Overrides Sub Render(ByVal ElapsedTime As Double)
        If Me.realtime = True Then
            MyBase.Render(ElapsedTime)

            If Me.DrawBones = True Then
                For Ni As Integer = 0 To Me.AnimationLayerCount - 1 'render all animation layers
                    If Not Me.AnimationLayer(Ni) Is Nothing Then
                        DirectCast(Me.AnimationLayer(Ni), Nimbus.AnimationLayerRoot).DrawBones()
                    End If
                Next
            End If
            If Me.DrawLight = True Then
                For C As Integer = 0 To Me.LightCount - 1
                    Me.Light(C).DrawLightRepresentation(True)
                Next
            End If

            ' Only real-time rendering advances the scene time, by the frame's elapsed time.
            Me.CurrentAnimationTime1 += ElapsedTime

        Else


            ' Applies the global render state before the preview pass draws anything.
            GlobalRenderState.ApplyStage()

            If Me.CurrentTerrain >= 0 Then

                ' A terrain marked as transformed has its world matrix recalculated before it is
                ' set on the core.
                If Me.Terrain(Me.CurrentTerrain).Transformed = True Then
                    Me.Terrain(Me.CurrentTerrain).CalculateTransformation()
                End If
                Me.Core.World = Me.Terrain(Me.CurrentTerrain).World

                ' The terrain pass begins with DoNotSaveSamplerState and draws every attribute
                ' subset of the terrain's rendering mesh.
                Me.MySceneShad.Begin(Microsoft.DirectX.Direct3D.FX.DoNotSaveSamplerState)
                Me.MySceneShad.BeginPass(0, True)

                For K As Integer = 0 To Me.Terrain(Me.CurrentTerrain).RenderingMesh.NumberAttributes - 1
                    Me.Terrain(Me.CurrentTerrain).RenderingMesh.DrawSubset(K)
                Next

                Me.MySceneShad.EndPass()
                Me.MySceneShad.End(False)

            End If

            ' The texture is cleared and the base material set so the line grids draw without a
            ' texture left over from earlier drawing.
            Me.Core.Texture = Nothing



            Me.Core.Material = BaseMaterial


            For i As Integer = 0 To Me.LineGridCount - 1 'render all linegrids
                Me.LineGrid(i).Render()
            Next

            ' One shader pass is used for all the static geometry previews.
            Me.MySceneShad.Begin(Microsoft.DirectX.Direct3D.FX.None)
            Me.MySceneShad.BeginPass(0, False)

            For i As Integer = 0 To Me.GeometryCount - 1 'render static geometries
                If Me.Geometry(i).Enabled = True Then
                    ' The world matrix changes inside the open pass. SubmitSemanticAnnotations and
                    ' CommitChanges push it to the shader before each draw.
                    Me.Core.World = Me.Geometry(i).World
                    Me.MySceneShad.SubmitSemanticAnnotations()
                    Me.MySceneShad.CommitChanges()
                    ' Requires a preview mesh at index i for each enabled geometry i. A shorter or
                    ' misaligned list throws here or draws the wrong mesh.
                    Me.NoMaterialGeo(i).DrawSubset(0)
                End If
            Next
            Me.MySceneShad.EndPass()
            Me.MySceneShad.End(False)

            Me.Core.Material = BaseMaterial

            ' Animation layers render with fixed flags in preview mode.
            For i As Integer = 0 To Me.AnimationLayerCount - 1 'render all animation layers
                Me.AnimationLayer(i).Render(True, True, False)
            Next

            For i As Integer = 0 To Me.ParticleSystemCount - 1 'render all particle systems
                If Me.ParticleSystem(i).Enabled = True Then
                    Me.ParticleSystem(i).BoundingBox.DrawRepresentation(Me.Core)
                End If
            Next

            For i As Integer = 0 To Me.BillboardCount - 1 'render 2 dimensional geometries
                If Me.Billboard(i).Enabled = True Then
                    Me.Billboard(i).BoundingBox.DrawRepresentation(Me.Core)
                End If
            Next

            For i As Integer = 0 To Me.SpriteCount - 1 'render 2 dimensional geometries
                Me.Sprite(i).Render()
            Next

            For i As Integer = 0 To Me.AnimatedSpriteCount - 1 'render 2 dimensional geometries
                Me.AnimatedSprite(i).Render(ElapsedTime)
            Next

            ' In preview mode bones are drawn for every layer, whatever DrawBones is set to.
            For i As Integer = 0 To Me.AnimationLayerCount - 1 'render all animation layers
                If Not Me.AnimationLayer(i) Is Nothing Then
                    DirectCast(Me.AnimationLayer(i), Nimbus.AnimationLayerRoot).DrawBones()
                End If
            Next

            If Me.DrawLight = True Then
                For C As Integer = 0 To Me.LightCount - 1
                    Me.Light(C).DrawLightRepresentation(False)
                Next
            End If

        End If

    End Sub

    ''' <summary>
    ''' Assigns this instance to the caller's variable. Nothing is copied, and both references then
    ''' point to the same scene.
    ''' </summary>
    Public Sub Copyto(ByRef Scene As NimbusScene)
        Scene = Me
    End Sub

    ''' <summary>
    ''' Adds a child with Name as both key and text, and an icon chosen by node type. It tags the
    ''' child with its type and its position among its siblings, then returns that position for
    ''' callers to use with Nodes(index). For a parent with 3 children, adding a Light sets
    ''' NodeIndex 3 and returns 3.
    ''' </summary>
    Public Shared Function AddToObjectTree(ByVal ParentNode As TreeNode, ByVal Name As String, ByVal ObjectNodeType As ObjectTreeNodeType) As Integer
        Dim NodeType As New NimbusModeler.ObjectNodeType
        NodeType.NodeType = ObjectNodeType
        ' The child count before the add equals the new node's position, because Nodes.Add
        ' appends.
        NodeType.NodeIndex = ParentNode.Nodes.Count

        Select Case ObjectNodeType
            Case ObjectTreeNodeType.Undefined
                ' Undefined adds nothing and returns -1.
                Return -1
            Case ObjectTreeNodeType.StaticGeometry
                ' These node types reuse the parent's image indices, so they show the same icon as
                ' their category node.
                ParentNode.Nodes.Add(Name, Name, ParentNode.ImageIndex, ParentNode.SelectedImageIndex)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType

            Case ObjectTreeNodeType.StaticGeometryMaterial  'material
                ParentNode.Nodes.Add(Name, Name, 3, 3)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType

            Case ObjectTreeNodeType.StaticGeometryEffect
                ParentNode.Nodes.Add(Name, Name, 11, 11)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType

            Case ObjectTreeNodeType.StaticGeometryEffectParameter
                ParentNode.Nodes.Add(Name, Name, 11, 11)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType

            Case ObjectTreeNodeType.Light
                ParentNode.Nodes.Add(Name, Name, ParentNode.ImageIndex, ParentNode.SelectedImageIndex)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType

            Case ObjectTreeNodeType.Sprite
                ParentNode.Nodes.Add(Name, Name, ParentNode.ImageIndex, ParentNode.SelectedImageIndex)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType

            Case ObjectTreeNodeType.AnimatedSprite
                ParentNode.Nodes.Add(Name, Name, ParentNode.ImageIndex, ParentNode.SelectedImageIndex)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType

            Case ObjectTreeNodeType.ParticleSystem
                ParentNode.Nodes.Add(Name, Name, ParentNode.ImageIndex, ParentNode.SelectedImageIndex)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType

            Case ObjectTreeNodeType.Effects
                ParentNode.Nodes.Add(Name, Name, ParentNode.ImageIndex, ParentNode.SelectedImageIndex)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType

            Case ObjectTreeNodeType.effectParameter
                ParentNode.Nodes.Add(Name, Name, ParentNode.ImageIndex, ParentNode.SelectedImageIndex)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType

            Case ObjectTreeNodeType.Sky
                ParentNode.Nodes.Add(Name, Name, 15, 15)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType

            Case ObjectTreeNodeType.Terrain
                ParentNode.Nodes.Add(Name, Name, ParentNode.ImageIndex, ParentNode.SelectedImageIndex)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType

            Case ObjectTreeNodeType.Billboard
                ParentNode.Nodes.Add(Name, Name, ParentNode.ImageIndex, ParentNode.SelectedImageIndex)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType

            Case ObjectTreeNodeType.Fog
                ParentNode.Nodes.Add(Name, Name, ParentNode.ImageIndex, ParentNode.SelectedImageIndex)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType
            Case ObjectTreeNodeType.Animation
                ParentNode.Nodes.Add(Name, Name, 16, 16)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType
            Case ObjectTreeNodeType.Bone
                ParentNode.Nodes.Add(Name, Name, 13, 13)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType
            Case ObjectTreeNodeType.BoneGeometry
                ParentNode.Nodes.Add(Name, Name, 2, 2)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType
            Case ObjectTreeNodeType.BoneGeometryMaterial
                ParentNode.Nodes.Add(Name, Name, 3, 3)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType
            Case ObjectTreeNodeType.BoneGeometryMaterialEffect
                ParentNode.Nodes.Add(Name, Name, 11, 11)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType
            Case ObjectTreeNodeType.BoneGeometryMaterialEffectParameter
                ParentNode.Nodes.Add(Name, Name, 11, 11)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType
            Case ObjectTreeNodeType.Camera
                ParentNode.Nodes.Add(Name, Name, 1, 1)
                ParentNode.Nodes(ParentNode.Nodes.Count - 1).Tag = NodeType
            ' Types without a case add no node, yet the function still returns Count - 1. That is
            ' the last existing child's position, or -1 when the parent has no children.
            Case Else
        End Select

        Return ParentNode.Nodes.Count - 1
    End Function

    ''' <summary>
    ''' The base class is disposed first. Then the preview meshes and the preview shader are
    ''' released, and the list is cleared.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        For i As Integer = 0 To Me.NoMaterialGeo.Count - 1
            If Not Me.NoMaterialGeo(i) Is Nothing Then
                If Me.NoMaterialGeo(i).Disposed = False Then
                    Me.NoMaterialGeo(i).Dispose()
                End If
                Me.NoMaterialGeo(i) = Nothing
            End If
        Next

        Me.NoMaterialGeo.Clear()

        If Not Me.MySceneShad Is Nothing Then
            If Me.MySceneShad.Disposed = False Then
                Me.MySceneShad.Dispose()
            End If
            Me.MySceneShad = Nothing
        End If

    End Sub

End Class
