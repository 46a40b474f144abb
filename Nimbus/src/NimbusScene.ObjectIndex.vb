' Defines the scene's object kinds and a small handle that pairs a kind with an index, plus
' private readers that rebuild skies, texture stages, effects and render states from the scene's
' binary StreamReader. Each reader consumes fields in a fixed order and returns the number of
' bytes it counted, so a caller can add the results of nested reads together. All readers share
' the one StreamReader position, so they must be called in exactly the order the data was written.
' ReadSkys and ReadEffect call the other readers for embedded textures, cube textures and effects,
' and they add each new object to the scene's SkyLists or Effects.
Imports System.IO
Imports System.IO.Path
Imports System.IO.IsolatedStorage
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX.Direct3DX
Imports Nimbus.VertexFormats

Partial Public Class NimbusScene
    Implements IDisposable

    ''' <summary>
    ''' Members without an initializer count up from None at zero. Inserting or reordering one
    ''' shifts every later value, including any number already stored for it.
    ''' </summary>
    Enum ObjectType
        None
        AnimatedMesh
        Geometry
        Sprite
        AnimatedSprite
        Billboard
        Light
        Texture
        TextureStage
        RenderState
        BaseMaterial
        Material
        Effect
        Bone
        ParticleSystem
        CubeTexture
        VolumenTexture
        Camera
        LineGrid
        Sky
        Terrain
        fog
        AnimationEditor
        BoneGeometry
        BoneGeometryMaterial
        BoneMaterialEffect
        ' Kinds the modeler names that nothing creates; their branches stay unreached.
        RagDoll
        SmartProp
        SimpleCharacter
        ComplexCharacter
        Remote3DObject
        RenderOptions
        FacesSubdivision
        PointsSubdivision
        AnimationAttachments03
        AnimationGeometryTexture
        BoundingSphere
        ParticleEmitter
        Particle
        Portal
        LevelOfDetail
        Skeleton
        AnimBoneVertexWeightEditGeometry
        MorphBone
        Language
        Lod
        MorphGeometry
        TerrainChunk
        BaseModel
        Model
        MorphModel
        AxisHelper
        MetaParticleSystem
        FrameSubLayer
        RealtimeReflection
        RenderingPass
        SkeletalMesh
        StaticMesh
        ' The modeler's names for kinds the engine holds: each equals the value its selection sets.
        StaticGeometry = Geometry
        ''' <summary>
        ''' An alias holds the same number as its target, so an equality test or Select Case cannot
        ''' tell Mesh from Geometry, and ToString on such a value may return either name.
        ''' </summary>
        Mesh = Geometry
        SkyDome = Sky
        Bones = Bone
        Skin = Bone
        SkinnedMesh = Bone
        RootFrame = Bone
        AnimationLayer = AnimationEditor
        Animation = AnimationEditor
        Animations = AnimationEditor
        AnimationLayerBone = AnimationEditor
        AnimationLayerContainer = AnimationEditor
        AnimatedBone = AnimationEditor
        AnimatedModel = AnimationEditor
        AnimatedGeometry = AnimationEditor
        Skinbone = AnimationEditor
        SkeletalModel = AnimationEditor
        XFile = AnimationEditor
        AnimationGeometry = BoneGeometry
        MeshContainer = BoneGeometry
        AnimationMaterial = BoneGeometryMaterial
        AnimatedGeometryContainer = BoneGeometryMaterial
        DynamicGeometry = BoneGeometryMaterial
        AnimationEffect = BoneMaterialEffect
        ParticleEffect = ParticleSystem
    End Enum

    ''' <summary>
    ''' A handle that names a scene object by its kind and its index, and also carries per-object
    ''' placement, visibility and material lists.
    ''' </summary>
    Class ObjectIndex
        Public ObjectType As ObjectType
        ''' <summary>
        ''' Backing field for Index. Because it is Friend, code in the same assembly can read or
        ''' write it directly without going through the property.
        ''' </summary>
        Friend Index1 As Integer
        Public Property Index() As Integer
            Get
                Return Index1
            End Get
            Set(ByVal Value As Integer)
                Index1 = Value
            End Set
        End Property

        ''' <summary>
        ''' Two handles are equal when their ObjectType and Index1 match. Position, Enabled, Radius,
        ''' Rendered and the material lists play no part, so handles that differ only in those
        ''' fields compare equal.
        ''' </summary>
        Shared Operator =(ByVal Left As ObjectIndex, ByVal Right As ObjectIndex) As Boolean
            If Left.ObjectType = Right.ObjectType Then
                If Left.Index1 = Right.Index1 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Operator
        Sub Enable()
            Enabled = True
        End Sub
        Sub Disable()
            Enabled = False
        End Sub
        ''' <summary>
        ''' Defined as the negation of the = operator, so both operators always agree.
        ''' </summary>
        Shared Operator <>(ByVal Left As ObjectIndex, ByVal Right As ObjectIndex) As Boolean
            Return Not (Left = Right)
        End Operator
        Public Position As Vector3
        Public Sub SetPos(ByVal Pos As Vector3)
            Position = Pos
        End Sub
        ''' <summary>
        ''' Material numbers are kept in two separate lists, one for alpha and one for opaque, so a
        ''' caller can walk each group on its own.
        ''' </summary>
        Public AlphaMaterials As New List(Of Integer)
        Public OpaqueMaterials As New List(Of Integer)

        Public Enabled As Boolean
        Public Radius As Single
        Public Rendered As Boolean
    End Class

    Enum ProgressNotificationType
        SavingScene
        LoadingScene
    End Enum

#Region "Private"

    ''' <summary>
    ''' Reads the skies only when SkyLists exists. Otherwise it reads nothing and returns 0, leaving
    ''' the stream where it was. Layout: a sky count, the current sky, then for each sky a fixed
    ''' block followed by data that depends on the technique. Example: a sky named "Sky1" counts 2 +
    ''' 5 + 1 + 36 + 56 = 100 bytes before its technique data, and the header adds 8 more.
    ''' </summary>
    Function ReadSkys() As Integer
        Dim shBytesRead As Integer
        If Not SkyLists Is Nothing Then
            Dim iNumSkyBoxs As Integer = StreamReader.ReadInt32
            shBytesRead += 4
            ' The current sky number is taken from the stream before any sky is read. It is stored
            ' as is and is not checked against the sky count.
            CurrentSky1 = StreamReader.ReadInt32
            shBytesRead += 4
            For i As Integer = 0 To iNumSkyBoxs - 1
                Dim Tnext As Int16 = StreamReader.ReadInt16
                shBytesRead += 2
                Dim Name As String = StreamReader.ReadString
                ' A string is counted as its character count plus one for its length prefix.
                shBytesRead += Name.Length + 1
                Dim Enabled As Boolean = StreamReader.ReadBoolean
                shBytesRead += 1
                Dim Pos As New Vector3(StreamReader.ReadSingle, StreamReader.ReadSingle, StreamReader.ReadSingle)
                shBytesRead += 12
                Dim ROT As New Vector3(StreamReader.ReadSingle, StreamReader.ReadSingle, StreamReader.ReadSingle)
                shBytesRead += 12
                Dim SIZE As New Vector3(StreamReader.ReadSingle, StreamReader.ReadSingle, StreamReader.ReadSingle)
                shBytesRead += 12


                ' The technique and all thirteen cloud fields are read for every sky, whatever
                ' technique it uses. The 56 bytes added below are 4 for the technique plus 13
                ' fields of 4 bytes each.
                Dim Technique As SkyDome.SkyTechnique = CType(StreamReader.ReadInt32, SkyDome.SkyTechnique)
                Dim BlueSkyTechniqueParamters As SkyDome.DynamicCloud
                ' Colors are stored as packed ARGB Int32 values and unpacked with Color.FromArgb.
                BlueSkyTechniqueParamters.CloudColor = System.Drawing.Color.FromArgb(StreamReader.ReadInt32)
                BlueSkyTechniqueParamters.CloudDensity = StreamReader.ReadSingle
                BlueSkyTechniqueParamters.CloudFormSpeed = StreamReader.ReadSingle
                BlueSkyTechniqueParamters.CloudScale = StreamReader.ReadSingle
                BlueSkyTechniqueParamters.CloudShade = System.Drawing.Color.FromArgb(StreamReader.ReadInt32)
                BlueSkyTechniqueParamters.CloudSpeed = StreamReader.ReadSingle
                BlueSkyTechniqueParamters.Scale = StreamReader.ReadSingle
                BlueSkyTechniqueParamters.SkyBias = StreamReader.ReadSingle
                BlueSkyTechniqueParamters.SkyColor = System.Drawing.Color.FromArgb(StreamReader.ReadInt32)
                BlueSkyTechniqueParamters.SunColor = System.Drawing.Color.FromArgb(StreamReader.ReadInt32)
                BlueSkyTechniqueParamters.SunPosition = StreamReader.ReadSingle
                BlueSkyTechniqueParamters.SunSharpness = StreamReader.ReadSingle
                BlueSkyTechniqueParamters.TimeVelocity = StreamReader.ReadSingle
                shBytesRead += 56
                Dim NewSky As New SkyDome
                ' The technique decides what follows. None reads a texture, DynamicSphericalClouds
                ' reads an effect, and SkyBox reads a cube texture and then an effect. Any other
                ' technique value reads nothing more.
                If Technique = Nimbus.SkyDome.SkyTechnique.None Then
                    Dim TextureType As Int16 = StreamReader.ReadInt16
                    shBytesRead += 2
                    Dim bIsFile As Boolean = StreamReader.ReadBoolean
                    shBytesRead += 1

                    Dim Texture1 As New Texture
                    ' A texture stored by path is rebuilt from the path plus a texture stage.
                    ' Otherwise ReadTexture reads the texture data embedded in the stream, and a
                    ' stage follows it.
                    If bIsFile Then
                        Dim bIsFileBuffer As Boolean = StreamReader.ReadBoolean
                        shBytesRead += 1
                        Dim lBufferSize As Integer = StreamReader.ReadInt32
                        shBytesRead += 4
                        Dim FilePath As String = StreamReader.ReadString
                        shBytesRead += FilePath.Length + 1
                        Dim TextureState As TextureStage = Nothing
                        shBytesRead += ReadTextureStage(TextureState)
                        Texture1.TextureStage = TextureState
                        Texture1.FilePath = FilePath
                        ' When the path equals "''", Create is not called, and a TextureException
                        ' from Create is caught so the sky still loads without a texture.
                        If FilePath <> "''" Then
                            Try
                                Texture1.Create()
                            Catch ex As TextureException

                            End Try
                        End If
                    Else
                        shBytesRead += ReadTexture(Texture1)
                        Dim TextureStage As TextureStage = Nothing
                        shBytesRead += ReadTextureStage(TextureStage)
                        Texture1.TextureStage = TextureStage
                    End If


                    NewSky.TexturePath = Texture1.FilePath
                    NewSky.Texture = Texture1
                ElseIf Technique = Nimbus.SkyDome.SkyTechnique.DynamicSphericalClouds Then
                    shBytesRead += ReadEffect(NewSky.SkyEffectShader)
                ElseIf Technique = Nimbus.SkyDome.SkyTechnique.SkyBox Then
                    shBytesRead += ReadCubeTexture(NewSky.SkyBoxTexture)
                    shBytesRead += ReadEffect(NewSky.SkyEffectShader)
                End If

                NewSky.Pos = Pos
                NewSky.ROT = ROT
                NewSky.SIZE = SIZE
                NewSky.Enabled = Enabled
                NewSky.Technique = Technique
                NewSky.BlueSkyTechniqueParamters = BlueSkyTechniqueParamters
                ' Create runs after every property except Name has been assigned. The sky is added
                ' to SkyLists only after Create returns, so an exception from Create leaves it out
                ' of the list.
                NewSky.Create()
                NewSky.Name = Name
                SkyLists.Add(NewSky)
            Next
        End If
        Return shBytesRead
    End Function

    ''' <summary>
    ''' Builds a new TextureStage and hands it back through Stage. The layout is fixed, so the
    ''' method always reads and returns 74 bytes: 2 + 4 + 12 + 4 + 24 + 12 + 4 + 4 + 4 + 4.
    ''' </summary>
    Function ReadTextureStage(ByRef Stage As TextureStage) As Integer
        Dim shBytesRead As Integer
        Dim TextureType As Int16 = StreamReader.ReadInt16
        shBytesRead += 2

        ' The Int32 that follows the leading Int16 is passed to the TextureStage constructor. The
        ' other fields are assigned after the stage is created.
        Stage = New TextureStage(StreamReader.ReadInt32)
        shBytesRead += 4
        Stage.AlphaArgument0 = StreamReader.ReadInt32
        shBytesRead += 4
        Stage.AlphaArgument1 = StreamReader.ReadInt32
        shBytesRead += 4
        Stage.AlphaArgument2 = StreamReader.ReadInt32
        shBytesRead += 4
        ' If the alpha operation is rejected, a message box shows the exception and reading goes
        ' on. The four bytes were already read, so they are still counted below.
        Try
            Stage.AlphaOperation = CType(StreamReader.ReadInt32, TextureOperation)
        Catch ex As UnsupportedAlphaOperationException
            MsgBox(ex.ToString)
        End Try
        shBytesRead += 4
        Stage.BumpEnvironmentLuminanceOffset = StreamReader.ReadSingle
        shBytesRead += 4
        Stage.BumpEnvironmentLuminanceScale = StreamReader.ReadSingle
        shBytesRead += 4
        Stage.BumpEnvironmentMaterial00 = StreamReader.ReadSingle
        shBytesRead += 4
        Stage.BumpEnvironmentMaterial01 = StreamReader.ReadSingle
        shBytesRead += 4
        Stage.BumpEnvironmentMaterial10 = StreamReader.ReadSingle
        shBytesRead += 4
        Stage.BumpEnvironmentMaterial11 = StreamReader.ReadSingle
        shBytesRead += 4
        Stage.ColorArgument0 = StreamReader.ReadInt32
        shBytesRead += 4
        Stage.ColorArgument1 = StreamReader.ReadInt32
        shBytesRead += 4
        Stage.ColorArgument2 = StreamReader.ReadInt32
        shBytesRead += 4
        Stage.ColorOperation = CType(StreamReader.ReadInt32, TextureOperation)
        shBytesRead += 4
        Stage.ConstantColor = System.Drawing.Color.FromArgb(StreamReader.ReadInt32)
        shBytesRead += 4
        Stage.ResultArgument = StreamReader.ReadInt32
        shBytesRead += 4
        Stage.TextureTransform = CType(StreamReader.ReadInt32, TextureTransform)
        shBytesRead += 4
        Return shBytesRead
    End Function

    ''' <summary>
    ''' Reads an Int32 count, then that many effects through ReadEffect, and appends each one to
    ''' Effects. A count of zero returns 4. An exception from ReadEffect stops the loop, and effects
    ''' added before it stay in the list.
    ''' </summary>
    Function ReadEffectCollection() As Integer
        Dim NumEffects As Integer
        Dim shBytesRead As Integer
        NumEffects = StreamReader.ReadInt32
        shBytesRead += 4
        For i As Integer = 0 To NumEffects - 1
            Dim NewEffect As Effect = Nothing
            shBytesRead += ReadEffect(NewEffect)
            Effects.Add(NewEffect)
        Next
        Return shBytesRead
    End Function

    ''' <summary>
    ''' Rebuilds one effect and hands it back through Effect. The record must start with
    ''' EffectToken. Otherwise Effect is set to a new empty instance and a NimbusException is
    ''' thrown. After the name, a flag chooses the layout: a file path, or a list of named
    ''' parameters followed by a compiled effect buffer.
    ''' </summary>
    Function ReadEffect(ByRef Effect As Effect) As Integer
        Dim shBytesRead As Integer
        Dim Tnext As Int16 = StreamReader.ReadInt16
        shBytesRead += 2
        If Not Tnext = EffectToken Then
            Effect = New Effect
            Throw New NimbusException("Unknown esception reading an effect from nimbus scene")
        End If
        Dim Name As String = StreamReader.ReadString
        shBytesRead += Name.Length + 1

        Dim bLoadFromFile As Boolean = StreamReader.ReadBoolean
        shBytesRead += 1
        ' The effect string is always read. When its value is "//", it is not assigned to the
        ' effect.
        Dim strEffectString As String = StreamReader.ReadString
        shBytesRead += strEffectString.Length + 1
        If bLoadFromFile Then
            Dim FilePath As String = StreamReader.ReadString
            ' When the path is "//", an empty named effect is returned at once. Create is not
            ' called and the effect string is not applied.
            If FilePath = "//" Then
                Effect = New Effect
                shBytesRead += FilePath.Length + 1
                Effect.Name = Name
                Return shBytesRead
            Else
                Effect = New Effect(FilePath)
                shBytesRead += FilePath.Length + 1
                Effect.Name = Name
            End If
            ' Any exception from Create is caught, so a file that fails to build still returns a
            ' named Effect, and the effect string is applied afterwards.
            Try
                Effect.Name = Name
                Effect.Create()

            Catch ex As Exception

            End Try
            If Not strEffectString = "//" Then
                Effect.EffectString = strEffectString
            End If
            Return shBytesRead
        Else
            Dim DataList As New List(Of String)
            Dim DataTypeList As New List(Of ParameterType)
            Dim DataParamersList As New List(Of Object)
            ' Each parameter is stored as a name, a ParameterType as Int32, and a value whose
            ' layout depends on that type. The three lists keep the same index, so entry i of each
            ' describes one parameter.
            Dim Count As Int32 = StreamReader.ReadInt32
            For i As Integer = 0 To Count - 1
                DataList.Add(StreamReader.ReadString)
                DataTypeList.Add(CType(StreamReader.ReadInt32, ParameterType))
                Select Case DataTypeList.Item(i)
                    Case ParameterType.[Boolean]
                        DataParamersList.Add(StreamReader.ReadBoolean)
                    Case ParameterType.[Integer]
                        DataParamersList.Add(StreamReader.ReadInt32)
                    Case ParameterType.Float
                        DataParamersList.Add(StreamReader.ReadSingle)
                    ' Sampler3D values are read as two singles into a Vector2, SamplerCube values
                    ' as three singles into a Vector3, and PixelShader values as four singles into
                    ' a Vector4.
                    Case ParameterType.Sampler3D
                        DataParamersList.Add(New Vector2(StreamReader.ReadSingle, StreamReader.ReadSingle))
                    Case ParameterType.SamplerCube
                        DataParamersList.Add(New Vector3(StreamReader.ReadSingle, StreamReader.ReadSingle, StreamReader.ReadSingle))
                    Case ParameterType.PixelShader
                        DataParamersList.Add(New Vector4(StreamReader.ReadSingle, StreamReader.ReadSingle, StreamReader.ReadSingle, StreamReader.ReadSingle))
                    Case ParameterType.Texture
                        Dim tex As New Texture
                        Dim TextureType As Int16 = StreamReader.ReadInt16 'texture
                        shBytesRead += 2
                        Dim bIsFromFile As Boolean = StreamReader.ReadBoolean
                        shBytesRead += 1
                        ' A texture parameter must carry marker 300. Any other value ends the read
                        ' here with a NimbusException, after Effect is set to a new empty
                        ' instance.
                        If Not TextureType = TextureToken Then
                            Effect = New Effect
                            Throw New NimbusException("Unknown texture marker reading an effect from nimbus scene")
                        End If
                        ' A texture parameter stored by path is rebuilt from that path alone, with
                        ' no texture stage read afterwards. Otherwise ReadTexture reads the
                        ' embedded texture data.
                        If bIsFromFile Then
                            Dim bIsFile As Boolean = StreamReader.ReadBoolean
                            shBytesRead += 1
                            Dim lBufferSize As Integer = StreamReader.ReadInt32
                            shBytesRead += 4
                            Dim FilePath As String = StreamReader.ReadString
                            shBytesRead += FilePath.Length + 1

                            tex.FilePath = FilePath
                            If FilePath <> "''" Then
                                Try
                                    tex.Create()
                                Catch ex As TextureException
                                End Try
                            End If
                        Else
                            shBytesRead += ReadTexture(tex)
                        End If
                        DataParamersList.Add(tex)
                    Case ParameterType.Texture3D
                        Dim tex As New VolumeTexture
                        shBytesRead += ReadVolumetexture(tex)
                        DataParamersList.Add(tex)
                    Case ParameterType.TextureCube
                        Dim tex As New CubeTexture
                        shBytesRead += ReadCubeTexture(tex)
                        DataParamersList.Add(tex)
                End Select
            Next
            Dim BufferSize As Int32 = StreamReader.ReadInt32
            ' Rejects a negative size, and also, when the stream can seek, a size larger than the
            ' bytes left. Example: length 1000, position 900, size 150 is more than the 100 bytes
            ' left, so Effect is set to a new empty instance and a NimbusException is thrown
            ' before any allocation.
            If BufferSize < 0 OrElse (StreamReader.BaseStream.CanSeek AndAlso BufferSize > StreamReader.BaseStream.Length - StreamReader.BaseStream.Position) Then
                Effect = New Effect
                Throw New NimbusException("Invalid effect buffer size reading an effect from nimbus scene")
            End If
            Dim buff() As Byte = StreamReader.ReadBytes(BufferSize)
            Effect = New Effect
            Effect.Name = Name

            ' The buffer is copied into a MemoryStream and rewound to position 0, so Create reads
            ' the compiled effect from its start.
            Dim stream As New System.IO.MemoryStream(buff.Length)
            stream.Write(buff, 0, buff.Length)
            stream.Position = 0
            shBytesRead += buff.Length
            Try
                ' BuildAutomaticParameters is turned off before Create. Each stored value is then
                ' assigned by looking up its saved name and marked Automatic.
                Effect.BuildAutomaticParameters = False
                Effect.Create(stream, "")
                For index As Integer = 0 To Count - 1
                    Effect(DataList.Item(index)).ParameterValue = DataParamersList.Item(index)
                    Effect(DataList.Item(index)).Automatic = True
                Next

            Catch ex As NimbusEffectWarningException
                For index As Integer = 0 To Count - 1
                    Effect(DataList.Item(index)).ParameterValue = DataParamersList.Item(index)
                    Effect(DataList.Item(index)).Automatic = True
                Next
            End Try
            If Not strEffectString = "//" Then
                Effect.EffectString = strEffectString
            End If
        End If
        Return shBytesRead
    End Function

    ''' <summary>
    ''' Fills the caller's RenderState field by field in a fixed order, mostly single bytes and
    ''' booleans with a few Int32 and Single values. It always reads and returns 49 bytes, counting
    ''' the leading Int16.
    ''' </summary>
    Function ReadRenderState(ByRef RenderState As RenderState) As Integer
        Dim shBytesRead As Integer
        Dim TType As Int16 = StreamReader.ReadInt16
        shBytesRead += 2

        RenderState.AmbientMaterialSource = StreamReader.ReadByte
        shBytesRead += 1
        RenderState.DiffuseMaterialSource = StreamReader.ReadByte
        shBytesRead += 1
        RenderState.EmissiveMaterialSource = StreamReader.ReadByte
        shBytesRead += 1
        RenderState.SpecularMaterialSource = StreamReader.ReadByte
        shBytesRead += 1
        RenderState.AlphaBlendEnable = StreamReader.ReadBoolean
        shBytesRead += 1
        RenderState.AlphaFunction = StreamReader.ReadByte
        shBytesRead += 1
        RenderState.AlphaTestEnable = StreamReader.ReadBoolean
        shBytesRead += 1
        ' The blend factor is stored as a packed ARGB Int32 and unpacked with Color.FromArgb.
        RenderState.BlendFactor = System.Drawing.Color.FromArgb(StreamReader.ReadInt32)
        shBytesRead += 4
        RenderState.BlendOperation = StreamReader.ReadByte
        shBytesRead += 1
        RenderState.ColorVertex = StreamReader.ReadBoolean
        shBytesRead += 1
        RenderState.DestinationBlend = StreamReader.ReadByte
        shBytesRead += 1
        RenderState.Lighting = StreamReader.ReadBoolean
        shBytesRead += 1
        RenderState.PatchEdgeStyle = StreamReader.ReadByte
        shBytesRead += 1
        RenderState.SourceBlend = StreamReader.ReadByte
        shBytesRead += 1
        RenderState.SpecularEnable = StreamReader.ReadBoolean
        shBytesRead += 1
        RenderState.TweenFactor = StreamReader.ReadSingle
        shBytesRead += 4
        RenderState.VertexBlend = StreamReader.ReadInt32
        shBytesRead += 4
        RenderState.ZEnable = StreamReader.ReadBoolean
        shBytesRead += 1
        RenderState.PointSize = StreamReader.ReadSingle
        shBytesRead += 4

        RenderState.DepthBias = StreamReader.ReadSingle
        shBytesRead += 4

        RenderState.SlopeScaleDepthBias = StreamReader.ReadSingle
        shBytesRead += 4

        RenderState.MaxTessellationLevel = StreamReader.ReadSingle
        shBytesRead += 4

        RenderState.MinTessellationLevel = StreamReader.ReadSingle
        shBytesRead += 4
        Return shBytesRead
    End Function
#End Region

    ''' <summary>
    ''' Uses the standard sender-and-EventArgs signature, so any handler with that shape can be
    ''' attached to it.
    ''' </summary>
    Public Delegate Sub SceneLoadedEventHandler(ByVal Sender As Object, ByVal e As EventArgs)

End Class
