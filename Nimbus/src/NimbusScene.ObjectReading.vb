' Rebuilds scene content from a binary scene stream through the shared StreamReader: sprites,
' billboards, animated sprites, particle systems, fogs, mesh indices, attributes and vertices,
' materials, and cube and volume textures. Each reader pulls fields in a fixed order, builds the
' engine object, adds scene-level objects through the matching Add method, and returns the byte
' count it tallied so callers can track their position. Nested textures come either from a file
' path or from embedded pixel data read by ReadTexture. Embedded arrays are appended to
' TextureCreatedData, so a later texture can reuse one by index. The readers must run in the same
' order the data was written, because the stream has no section headers to skip by.
Imports System.Drawing
Imports System.IO
Imports System.IO.Compression
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Nimbus2D = Nimbus.Nimbus2D

Partial Public Class NimbusScene
    Implements IDisposable


#Region "Object Reading"

    ''' <summary>
    ''' Reads the sprite section: an Int32 count, then one record per sprite. Each record holds a
    ''' token, name, position, rotation, size, transparent colour, flags and a nested texture. The
    ''' returned count is the sum of the field sizes tallied below.
    ''' </summary>
    Private Function ReadSprites() As Integer
        Dim ByteCountRead As Integer
        ' When Sprites has not been set up, nothing is read and 0 is returned, so the stream stays
        ' at the start of the sprite section.
        If Not Sprites Is Nothing Then
            Dim amount As Integer
            amount = StreamReader.ReadInt32
            ByteCountRead += 4 '4 for the count
            For i As Integer = 0 To amount - 1
                StreamReader.ReadInt16()
                ByteCountRead += 2 '2 Token
                Dim Name As String
                Name = StreamReader.ReadString
                ' Strings are tallied as their character count plus one length byte. For example,
                ' a name of "Tree" adds 5.
                ByteCountRead += Name.Length + 1
                Dim pos, rot As Vector3
                pos = New Vector3(StreamReader.ReadSingle, StreamReader.ReadSingle, StreamReader.ReadSingle)
                ByteCountRead += 4 * 3
                rot = New Vector3(StreamReader.ReadSingle, StreamReader.ReadSingle, StreamReader.ReadSingle)
                ByteCountRead += 4 * 3
                Dim width, height As Single
                width = StreamReader.ReadSingle
                ByteCountRead += 4
                height = StreamReader.ReadSingle
                ByteCountRead += 4
                Dim TrasnsparentColor As Drawing.Color
                TrasnsparentColor = Drawing.Color.FromArgb(StreamReader.ReadInt32)
                ByteCountRead += 4
                Dim lowRess, Enabled As Boolean
                lowRess = StreamReader.ReadBoolean
                ByteCountRead += 1
                Enabled = StreamReader.ReadBoolean
                ByteCountRead += 1
                Dim spriteFlags As Integer
                spriteFlags = StreamReader.ReadInt32
                ByteCountRead += 4
                ' The texture token is discarded. The following Boolean chooses between a
                ' file-backed texture (name plus stage) and embedded texture data (ReadTexture
                ' plus stage).
                StreamReader.ReadInt16() 'Texture Token
                ByteCountRead += 2
                Dim hastexture As Boolean = StreamReader.ReadBoolean
                ByteCountRead += 1
                Dim tex As New Texture
                Dim texName As String = ""
                Dim stage As TextureStage = Nothing

                ' File branch: the sprite is built from texName, and its own Create call does the
                ' loading.
                If hastexture Then
                    texName = StreamReader.ReadString
                    ByteCountRead += texName.Length + 1
                    ByteCountRead += ReadTextureStage(stage)
                    tex.TextureStage = stage
                    ' The literal "''" name marks "no file", so the texture Create call is
                    ' skipped. The sprite is still constructed below with that name.
                    If texName <> "''" Then
                        Try
                            tex.Create()
                        Catch ex As TextureException
                        End Try
                    End If

                    ' Any failure while building or creating the sprite is swallowed. That sprite
                    ' is then missing from the scene, but the stream position stays correct
                    ' because all its bytes were already read.
                    Try
                        Dim nSprite As New Nimbus2D.Sprite(texName, height, width, DirectCast(spriteFlags, SpriteFlags), lowRess)
                        nSprite.TransparentColor = TrasnsparentColor
                        nSprite.Enabled = Enabled
                        nSprite.xloc = pos.X
                        nSprite.yloc = pos.Y
                        nSprite.zloc = pos.Z
                        nSprite.xrot = rot.X
                        nSprite.yrot = rot.Y
                        nSprite.zrot = rot.Z
                        nSprite.Name = Name
                        nSprite.Create()
                        Me.AddSprite(nSprite)
                    Catch ex As Exception
                    End Try
                Else
                    ' Embedded branch: pixel data is read first and the texture stage second. This
                    ' matches the write order, and swapping them would misread the stream.
                    ByteCountRead += ReadTexture(tex)
                    stage = Nothing
                    ByteCountRead += ReadTextureStage(stage)
                    tex.TextureStage = stage
                    ' The sprite is given the empty texName and receives the already-built
                    ' embedded texture directly, so Create is never called in this branch.
                    Dim nSprite As New Nimbus2D.Sprite(texName, height, width, DirectCast(spriteFlags, SpriteFlags), lowRess)
                    '_sprite is normally setup on startup (create method), 
                    ' we however delay the intiallization of the sprite, therefore we need to call sprite init
                    nSprite._sprite = New Microsoft.DirectX.Direct3D.Sprite(StrongInternals.CoreReference.Direct3DDevice)
                    nSprite.Texture = tex
                    ' Created1 is set by hand because Create is skipped. The Direct3D sprite
                    ' assigned above stands in for what Create would have set up.
                    nSprite.Created1 = True
                    nSprite.Name = Name
                    nSprite.TransparentColor = TrasnsparentColor
                    nSprite.Enabled = Enabled
                    nSprite.xloc = pos.X
                    nSprite.yloc = pos.Y
                    nSprite.zloc = pos.Z
                    nSprite.xrot = rot.X
                    nSprite.yrot = rot.Y
                    nSprite.zrot = rot.Z
                    Me.AddSprite(nSprite)

                End If
            Next
        End If
        ' Only sprites reached through the non-Nothing branch contribute; otherwise the result is
        ' 0.
        Return ByteCountRead
    End Function

    ''' <summary>
    ''' Reads the billboard section: an Int32 count, then one record per billboard with token, name,
    ''' position, rotation, width, height, enabled flag, alignment and a nested texture. The list is
    ''' created on demand, so this section is always consumed.
    ''' </summary>
    Private Function ReadBillboards() As Integer
        If BillBoards Is Nothing Then BillBoards = New List(Of Billboard)
        Dim ByteCountRead As Integer
        Dim c, i As Integer
        c = StreamReader.ReadInt32()
        ByteCountRead += 4
        For i = 0 To c - 1
            Dim Token As Int16 = StreamReader.ReadInt16()
            ByteCountRead += 2
            ' A wrong token only raises a message box. Reading continues with the same field
            ' layout, so a misaligned stream keeps going past this point.
            If Token <> BillboardToken Then
                MsgBox("Incorrect Billboard Token")
            End If
            Dim b As New Billboard
            b.Name = StreamReader.ReadString
            ByteCountRead += b.Name.Length + 1
            b.Position = New Vector3(StreamReader.ReadSingle, StreamReader.ReadSingle, StreamReader.ReadSingle)
            ByteCountRead += 12
            b.Rotation1 = New Vector3(StreamReader.ReadSingle, StreamReader.ReadSingle, StreamReader.ReadSingle)
            ByteCountRead += 12

            b.Width = StreamReader.ReadSingle
            ByteCountRead += 4
            b.Height = StreamReader.ReadSingle
            ByteCountRead += 4
            b.Enabled = StreamReader.ReadBoolean
            ByteCountRead += 1
            ' Alignment is stored as a raw Int32 and assigned without range checking.
            b.Alignment = StreamReader.ReadInt32
            ByteCountRead += 4

            StreamReader.ReadInt16() 'Texture Token
            ByteCountRead += 2
            Dim hastexture As Boolean = StreamReader.ReadBoolean
            ByteCountRead += 1
            Dim tex As New Texture
            Dim texName As String = ""
            Dim stage As TextureStage = Nothing

            If hastexture Then
                texName = StreamReader.ReadString
                ByteCountRead += texName.Length + 1
                ByteCountRead += ReadTextureStage(stage)
                tex.TextureStage = stage
                ' Only a real file name is assigned to FilePath before Create. The "''" marker
                ' leaves the texture uncreated but still attached below.
                If texName <> "''" Then
                    tex.FilePath = texName
                    Try
                        tex.Create()
                    Catch ex As TextureException
                    End Try
                End If
                ' In the file branch, failures in Create or AddBillboard are swallowed and that
                ' billboard is dropped.
                Try
                    b.Texture1 = tex
                    b.Create()
                    Me.AddBillboard(b)
                Catch ex As Exception
                End Try
            Else
                ' Embedded branch: the data is read, then the stage. Here Create and AddBillboard
                ' are not wrapped, so their exceptions reach the caller.
                ByteCountRead += ReadTexture(tex)
                stage = Nothing
                ByteCountRead += ReadTextureStage(stage)
                tex.TextureStage = stage
                b.Texture1 = tex
                b.Create()
                Me.AddBillboard(b)
            End If
        Next

        Return ByteCountRead
    End Function

    ''' <summary>
    ''' Reads the animated sprite section. Each sprite's scalar fields are followed by an Int32
    ''' layer count and one texture record per layer; each layer is added as a frame texture.
    ''' </summary>
    Private Function ReadAnimatedSprites() As Integer
        Dim ByteCountRead As Integer
        ' These 4 bytes stand for the Int32 count read just below, which is not tallied where it
        ' is read.
        ByteCountRead += 4 'Version
        Dim c As Integer
        c = StreamReader.ReadInt32
        For i As Integer = 0 To c - 1
            Dim nsprite As New Nimbus2D.AnimatedSprite
            StreamReader.ReadInt16()
            ByteCountRead += 2 'Token
            Dim Name As String = StreamReader.ReadString
            ByteCountRead += Name.Length + 1
            nsprite.Name = Name
            nsprite.xloc = StreamReader.ReadSingle
            nsprite.yloc = StreamReader.ReadSingle
            nsprite.zloc = StreamReader.ReadSingle
            ByteCountRead += 3 * 4
            nsprite.xrot = StreamReader.ReadSingle
            nsprite.yrot = StreamReader.ReadSingle
            nsprite.zrot = StreamReader.ReadSingle
            ByteCountRead += 3 * 4
            nsprite.Width1 = StreamReader.ReadSingle
            nsprite.Height1 = StreamReader.ReadSingle
            ByteCountRead += 4 * 2
            nsprite.TransparentColor1 = Drawing.Color.FromArgb(StreamReader.ReadInt32)
            ByteCountRead += 4
            nsprite.SpriteFlags1 = DirectCast(StreamReader.ReadInt32, SpriteFlags)
            ByteCountRead += 4
            nsprite.FrameRate = StreamReader.ReadInt32
            ByteCountRead += 4
            nsprite.FrameCounter = StreamReader.ReadInt32
            ByteCountRead += 4
            nsprite.LowRess = StreamReader.ReadBoolean
            ByteCountRead += 1
            nsprite.Paused = StreamReader.ReadBoolean
            ByteCountRead += 1
            nsprite.Visible1 = StreamReader.ReadBoolean
            ByteCountRead += 1
            ' Create runs before any textures are attached, so AddTexture below works on an
            ' already-created sprite.
            nsprite.Create()
            Dim amount As Integer = StreamReader.ReadInt32
            ByteCountRead += 4
            ' Each layer has its own token and a Boolean choosing between a file texture and
            ' embedded data, just as the static sprite textures do.
            For textlayer As Integer = 0 To amount - 1
                StreamReader.ReadInt16()
                ByteCountRead += 2 'Token
                Dim hasFile As Boolean
                hasFile = StreamReader.ReadBoolean
                ByteCountRead += 1
                Dim tex As Texture
                tex = New Texture
                Dim TextureName As String = ""
                Dim stage As TextureStage = Nothing

                If hasFile Then
                    TextureName = StreamReader.ReadString
                    ByteCountRead += TextureName.Length + 1
                    ByteCountRead += ReadTextureStage(stage)
                    tex.TextureStage = stage
                    ' A layer named with the "''" marker is read but not added. In that case the
                    ' sprite ends up with fewer textures than the stored layer count.
                    If TextureName <> "''" Then
                        tex.FilePath = TextureName
                        Try
                            tex.Create()
                        Catch ex As TextureException
                        End Try
                        nsprite.AddTexture(tex)
                        ' Files records only file-backed layer names. Embedded layers add a
                        ' texture without adding an entry here, so Files and the texture list can
                        ' differ in length.
                        nsprite.Files.Add(TextureName)
                    End If
                Else
                    ' Embedded layers always get added, even if ReadTexture fell back to an empty
                    ' texture.
                    ByteCountRead += ReadTexture(tex)
                    stage = Nothing
                    ByteCountRead += ReadTextureStage(stage)
                    tex.TextureStage = stage
                    nsprite.AddTexture(tex)
                End If

            Next
            ' The sprite is added once all its layers have been read, whatever happened to
            ' individual layers.
            Me.AddAnimatedSprite(nsprite)
        Next
        Return ByteCountRead
    End Function

    ''' <summary>
    ''' Reads the particle section: an Int32 count, then per system a token, name, blend settings,
    ''' effect type, particle count, six flags, three vectors, six Singles, a second token and a
    ''' texture. RBC holds the running byte count.
    ''' </summary>
    Private Function ReadParticles() As Integer
        If ParticleSystems Is Nothing Then ParticleSystems = New List(Of ParticleSystem)
        Dim RBC As Integer
        If Not ParticleSystems Is Nothing Then
            Dim c As Integer
            c = StreamReader.ReadInt32
            RBC += 4
            For i As Integer = 0 To c - 1
                ' Field order here is fixed by the stream: blend operation, destination blend,
                ' effect type, source blend, then particle count.
                StreamReader.ReadInt16() : RBC += 2 'Token
                Dim Name As String = StreamReader.ReadString : RBC += Name.Length + 1
                Dim blendop As Integer = StreamReader.ReadInt32 : RBC += 4
                Dim destBlend As Integer = StreamReader.ReadInt32 : RBC += 4
                ' The Int32 is assigned to the effect enum without validation, so any stored value
                ' is accepted.
                Dim effecttype As CustomParticleEffect.CustomParticleType = StreamReader.ReadInt32 : RBC += 4
                Dim sourceblend As Integer = StreamReader.ReadInt32 : RBC += 4
                Dim numofparticles As Integer = StreamReader.ReadInt32 : RBC += 4
                Dim enabled As Boolean = StreamReader.ReadBoolean : RBC += 1
                Dim alphablending As Boolean = StreamReader.ReadBoolean : RBC += 1
                Dim lightcalc As Boolean = StreamReader.ReadBoolean : RBC += 1
                Dim pointscale As Boolean = StreamReader.ReadBoolean : RBC += 1
                Dim zwriting As Boolean = StreamReader.ReadBoolean : RBC += 1
                Dim scaleTex As Boolean = StreamReader.ReadBoolean : RBC += 1
                Dim Pos As New Vector3(StreamReader.ReadSingle, StreamReader.ReadSingle, StreamReader.ReadSingle) : RBC += 12
                Dim rot As New Vector3(StreamReader.ReadSingle, StreamReader.ReadSingle, StreamReader.ReadSingle) : RBC += 12
                Dim scale As New Vector3(StreamReader.ReadSingle, StreamReader.ReadSingle, StreamReader.ReadSingle) : RBC += 12
                Dim Psize As Single = StreamReader.ReadSingle : RBC += 4
                Dim range As Single = StreamReader.ReadSingle : RBC += 4
                Dim velocity As Single = StreamReader.ReadSingle : RBC += 4
                Dim scalea As Single = StreamReader.ReadSingle : RBC += 4
                Dim scaleb As Single = StreamReader.ReadSingle : RBC += 4
                Dim scalec As Single = StreamReader.ReadSingle : RBC += 4
                ' The second token is read and discarded. It introduces the texture record that
                ' follows.
                StreamReader.ReadInt16() : RBC += 2 'Token

                Dim Hasimage As Boolean = StreamReader.ReadBoolean() : RBC += 1
                Dim tex As New Texture
                Dim texName As String = ""
                Dim stage As TextureStage = Nothing
                ' Texture reading is kept separate from construction, so the stream is fully
                ' consumed for this system before any construction can fail.
                If Hasimage Then
                    texName = StreamReader.ReadString : RBC += texName.Length + 1
                    RBC += ReadTextureStage(stage)
                    tex.TextureStage = stage
                    If texName <> "''" Then
                        Try
                            tex.Create()
                        Catch ex As TextureException
                        End Try
                    End If
                Else
                    RBC += ReadTexture(tex)
                    stage = Nothing
                    RBC += ReadTextureStage(stage)
                    tex.TextureStage = stage
                End If

                ' File-backed systems are built inside a Try that swallows all errors and drops
                ' the system. Systems with embedded textures are built without a Try, so their
                ' errors propagate.
                If Hasimage Then
                    Try
                        Dim nparticle As New ParticleSystem(tex, effecttype)
                        nparticle.Enabled = enabled
                        nparticle.BlendOperation = DirectCast(blendop, BlendOperation)
                        nparticle.DestinationBlend = DirectCast(destBlend, Blend)
                        nparticle.EnableAlphaBlending = alphablending
                        nparticle.EnableLightCalculations = lightcalc
                        nparticle.EnablePointScale = pointscale
                        nparticle.EnableZWriting = zwriting
                        nparticle.Name = Name
                        nparticle.NumberOfParticles = numofparticles
                        nparticle.ParticleSize = Psize
                        nparticle.Position = Pos
                        nparticle.Range = range
                        nparticle.Rotation = rot
                        nparticle.Scale = scale
                        nparticle.ScaleA = scalea
                        nparticle.ScaleB = scaleb
                        nparticle.ScaleC = scalec
                        nparticle.ScaleTexture = scaleTex
                        nparticle.SourceBlend = DirectCast(sourceblend, Blend)
                        ' For embedded textures texName is still empty, so TextureFilePath is set
                        ' to an empty string in the other branch.
                        nparticle.TextureFilePath = texName
                        nparticle.Velocity2 = velocity
                        nparticle.Create()
                        Me.AddParticleSystem(nparticle)
                    Catch ex As Exception
                    End Try
                Else
                    Dim nparticle As New ParticleSystem(tex, effecttype)
                    nparticle.Enabled = enabled
                    nparticle.BlendOperation = DirectCast(blendop, BlendOperation)
                    nparticle.DestinationBlend = DirectCast(destBlend, Blend)
                    nparticle.EnableAlphaBlending = alphablending
                    nparticle.EnableLightCalculations = lightcalc
                    nparticle.EnablePointScale = pointscale
                    nparticle.EnableZWriting = zwriting
                    nparticle.Name = Name
                    nparticle.NumberOfParticles = numofparticles
                    nparticle.ParticleSize = Psize
                    nparticle.Position = Pos
                    nparticle.Range = range
                    nparticle.Velocity2 = velocity
                    nparticle.Rotation = rot
                    nparticle.Scale = scale
                    nparticle.ScaleA = scalea
                    nparticle.ScaleB = scaleb
                    nparticle.ScaleC = scalec
                    nparticle.ScaleTexture = scaleTex
                    nparticle.SourceBlend = DirectCast(sourceblend, Blend)
                    nparticle.TextureFilePath = texName
                    nparticle.Create()
                    Me.AddParticleSystem(nparticle)
                End If

            Next
        End If
        Return RBC
    End Function

    ''' <summary>
    ''' Reads an Int32 index count, then indices in groups of three, appending to the caller's list.
    ''' The list must already exist, and earlier contents are kept.
    ''' </summary>
    Private Function ReadGeometryIndices32(ByRef indices As List(Of Integer)) As Integer
        Dim ByteCountRead As Integer
        Dim c As Integer = StreamReader.ReadInt32
        ByteCountRead += 4
        ' The loop always reads whole triangles. A count of 6 reads 6 indices and returns 4 + 24 =
        ' 28, but a count of 7 visits i = 0, 3 and 6 and so reads 9 indices.
        For i As Integer = 0 To c - 1 Step 3
            indices.Add(StreamReader.ReadInt32)
            indices.Add(StreamReader.ReadInt32)
            indices.Add(StreamReader.ReadInt32)
            ByteCountRead += 4 * 3
        Next
        Return ByteCountRead
    End Function

    ''' <summary>
    ''' Reads an Int32 count followed by that many Int32 attribute values, appended to the existing
    ''' list. Each value adds 4 to the returned total.
    ''' </summary>
    Private Function ReadAttributes(ByRef attributes As List(Of Integer)) As Integer
        Dim ByteCountRead As Integer
        Dim c As Integer = StreamReader.ReadInt32
        ByteCountRead += 4
        For i As Integer = 0 To c - 1
            attributes.Add(StreamReader.ReadInt32)
            ByteCountRead += 4
        Next
        Return ByteCountRead
    End Function

    ''' <summary>
    ''' Reads an Int32 count, then 32 bytes per vertex: position (12), normal (12) and texture
    ''' coordinates (8). For example, 100 vertices return 4 + 3200 = 3204.
    ''' </summary>
    Private Function ReadGeometryVertices(ByRef Vertices As List(Of FVFPositionNormalTextured)) As Integer
        Dim ByteCountRead As Integer
        Dim c As Integer = StreamReader.ReadInt32
        ByteCountRead += 4
        For i As Integer = 0 To c - 1
            Dim v As New FVFPositionNormalTextured
            v.Position = New Vector3(StreamReader.ReadSingle, StreamReader.ReadSingle, StreamReader.ReadSingle)
            ByteCountRead += 4 * 3
            v.Normal = New Vector3(StreamReader.ReadSingle, StreamReader.ReadSingle, StreamReader.ReadSingle)
            ByteCountRead += 4 * 3
            v.Tu = StreamReader.ReadSingle
            v.Tv = StreamReader.ReadSingle
            ByteCountRead += 4 * 2
            Vertices.Add(v)
        Next
        Return ByteCountRead
    End Function

    ''' <summary>
    ''' Reads one material: an ID, name, four ARGB colours, specular sharpness, a render state and a
    ''' texture record, then an optional effect. The ByRef material is created when Nothing and
    ''' filled in place.
    ''' </summary>
    Private Function ReadMaterial(ByRef Material As Material) As Integer
        Dim ByteCountRead As Integer
        Dim ID As Integer = StreamReader.ReadInt32
        ByteCountRead += 4
        If Material Is Nothing Then Material = New Material
        Dim MatName As String = StreamReader.ReadString
        ' The "''" marker gets a name built from the ID; for example, ID 3 gives "Material3".
        If MatName = "''" Then
            Material.MaterialName = "Material" & ID.ToString
        Else
            Material.MaterialName = MatName
        End If

        ByteCountRead += MatName.Length + 1
        Dim m As New BaseMaterial
        m.AmbientColor = Color.FromArgb(StreamReader.ReadInt32) : ByteCountRead += 4
        m.DiffuseColor = Color.FromArgb(StreamReader.ReadInt32) : ByteCountRead += 4
        m.EmissiveColor = Color.FromArgb(StreamReader.ReadInt32) : ByteCountRead += 4
        m.SpecularColor = Color.FromArgb(StreamReader.ReadInt32) : ByteCountRead += 4
        m.SpecularSharpness = StreamReader.ReadSingle
        ' Sharpness above 100 is clamped to 100, while values at or below are kept as read.
        If m.SpecularSharpness > 100.0F Then m.SpecularSharpness = 100.0F
        ByteCountRead += 4
        Material.BaseMaterial = m
        Dim UseRST As Boolean = StreamReader.ReadBoolean
        ByteCountRead += 1

        Dim texref As Integer = StreamReader.ReadInt32
        ByteCountRead += 4
        Dim RST As New RenderState
        ' The render state is read after the texture reference and before the texture token, so
        ' this order must match the writer.
        ByteCountRead += ReadRenderState(RST)
        Material.UseMaterialRenderState = UseRST
        Material.TextureReference = texref
        Material.RenderState1 = RST

        Dim t As Short
        t = StreamReader.ReadInt16
        ' A wrong token throws instead of continuing, because every later field would be
        ' misaligned.
        If t <> TextureToken Then Throw New Microsoft.DirectX.Direct3D.InvalidDataException("Reading outside of Material Context")
        ByteCountRead += 2
        Dim HasTexture As Boolean
        HasTexture = StreamReader.ReadBoolean
        ByteCountRead += 1
        ' A non-negative texref reads a Boolean, an Int32, a name and a stage. The Boolean and
        ' Int32 are discarded, and the texture is only described, never created here.
        ' TextureReference records which shared texture to use.
        If texref > -1 Then
            StreamReader.ReadBoolean() : ByteCountRead += 1
            StreamReader.ReadInt32() : ByteCountRead += 4
            Dim texName = StreamReader.ReadString : ByteCountRead += texName.Length + 1
            Dim tex As New Texture
            Dim stage As TextureStage = Nothing
            ByteCountRead += ReadTextureStage(stage)
            tex.TextureStage = stage
            Material.Texture = tex
            Material.TexturePath = texName
            Material.TextureReference = texref
        ElseIf HasTexture Then
            ' HasTexture without a reference reads the same fields. It creates the texture unless
            ' the name is the "''" marker, and swallows texture load errors.
            StreamReader.ReadBoolean() : ByteCountRead += 1 'texture token
            StreamReader.ReadInt32() : ByteCountRead += 4
            Dim texName = StreamReader.ReadString : ByteCountRead += texName.Length + 1
            Dim tex As New Texture
            Dim stage As TextureStage = Nothing
            ByteCountRead += ReadTextureStage(stage)
            tex.TextureStage = stage
            Material.Texture = tex
            Material.TexturePath = texName
            If texName <> "''" Then
                Try
                    Material.Texture.Create()
                Catch ex As TextureException
                End Try
            End If
        Else
            ' With neither a reference nor a file flag, the texture data is embedded and read
            ' through ReadTexture.
            Dim tex As New Texture
            ByteCountRead += ReadTexture(tex)
            Dim stage As TextureStage = Nothing
            ByteCountRead += ReadTextureStage(stage)
            tex.TextureStage = stage
            Material.Texture = tex
        End If
        ' The effect block is present only when this flag is set. Inside it, a second Boolean sets
        ' Material.EffectEnabled before ReadEffect fills the effect.
        Dim EffectEnabled As Boolean = StreamReader.ReadBoolean() : ByteCountRead += 1
        If EffectEnabled Then
            Material.EffectEnabled = StreamReader.ReadBoolean
            ByteCountRead += ReadEffect(Material.Effect)
        End If
        Return ByteCountRead
    End Function

    ''' <summary>
    ''' Reads a cube texture after checking its token. It either loads from a file path or builds
    ''' the map from six embedded face textures. The ByRef argument is always replaced, so any value
    ''' passed in is dropped.
    ''' </summary>
    Private Function ReadCubeTexture(ByRef CubeTex As CubeTexture) As Integer
        Dim ByteCountRead As Integer
        CubeTex = New CubeTexture
        Dim CubeCheck As Int16
        CubeCheck = StreamReader.ReadInt16
        ByteCountRead += 2
        If CubeCheck <> CubeTextureToken Then Throw New Microsoft.DirectX.Direct3D.InvalidDataException("Trying to read cube texture outside of cube context.")
        Dim AutoGen As Boolean
        AutoGen = StreamReader.ReadBoolean
        ByteCountRead += 1
        Dim cubename As String
        cubename = StreamReader.ReadString
        ByteCountRead += cubename.Length + 1
        ' The "//" name marker becomes the fixed name "Automatic Cube Texture".
        If cubename <> "//" Then CubeTex.Name = cubename Else CubeTex.Name = "Automatic Cube Texture"
        ' In the AutoGen case only the file path follows. A "//" path skips creation, and load
        ' errors are swallowed, leaving an uncreated cube texture.
        If AutoGen Then
            CubeTex.FilePath = StreamReader.ReadString
            ByteCountRead += CubeTex.FilePath.Length + 1
            If CubeTex.FilePath <> "//" Then
                Try
                    CubeTex.Create()
                Catch ex As Exception
                End Try
            End If
        Else
            ' The face description is five Int32 fields. Width is read to keep the stream aligned
            ' but is not passed to the constructor below.
            Dim surfacedesc As New SurfaceDescription
            surfacedesc.Width = StreamReader.ReadInt32
            ByteCountRead += 4
            surfacedesc.Height = StreamReader.ReadInt32
            ByteCountRead += 4
            surfacedesc.Format = StreamReader.ReadInt32
            ByteCountRead += 4
            surfacedesc.Usage = StreamReader.ReadInt32
            ByteCountRead += 4
            surfacedesc.Pool = StreamReader.ReadInt32
            ByteCountRead += 4

            CubeTex = Nothing
            ' Height is used as the cube edge length. The name set earlier is lost because a new
            ' object replaces CubeTex.
            CubeTex = New CubeTexture(surfacedesc.Format, surfacedesc.Height, surfacedesc.Usage, surfacedesc.Pool)
            Dim texturess(5) As Texture
            ' Faces are read in order 0 to 5 and mapped directly onto CubeMapFace by that index.
            ' Each face is a token, a Boolean and a full ReadTexture record.
            For i As Integer = 0 To 5
                Dim Cfacemark As Int16 = StreamReader.ReadInt16
                StreamReader.ReadBoolean()
                ByteCountRead += 1
                If Cfacemark <> TextureToken Then
                    Throw New Microsoft.DirectX.Direct3D.InvalidDataException("Reading outside of Cube Map Face Context")
                End If
                ' Each face's embedded data is also appended to TextureCreatedData, which shifts
                ' the indices that later texture references point to.
                ByteCountRead += ReadTexture(texturess(i))
                ' Level 0 of the temporary face texture is copied into the cube face with linear
                ' filtering. The temporary texture is then disposed, since only the copy is
                ' needed.
                CubeTex.SetSurface(texturess(i).GetSurfaceLavel(0), DirectCast(i, CubeMapFace), Filter.Linear)
                texturess(i).Dispose()
                texturess(i) = Nothing
            Next
        End If
        Return ByteCountRead
    End Function

    ''' <summary>
    ''' Reads one texture record. The header is a mode flag, an array index, a path, the format, an
    ''' element TypeCode, an element count, a transparent colour and a mip level count. In embedded
    ''' mode the pixel array follows. The ByRef texture is replaced by a newly initialised one.
    ''' </summary>
    Private Function ReadTexture(ByRef Texture As Texture) As Integer
        Dim BytesRead As Integer
        Dim method As Boolean = StreamReader.ReadBoolean
        BytesRead += 1
        Dim arraypos As Integer = StreamReader.ReadInt32
        BytesRead += 4
        Dim format As Format
        Dim MipLevels As Integer
        Dim FilePath As String = StreamReader.ReadString
        ' Header size is 1 + 4 + path + 20. For example, a five-character path gives 1 + 4 + 6 +
        ' 20 = 31 bytes before any payload.
        BytesRead += FilePath.Length + 1
        format = StreamReader.ReadInt32 : BytesRead += 4
        Dim ArrayType As TypeCode = StreamReader.ReadInt32 : BytesRead += 4
        Dim ArrayLength As Integer = StreamReader.ReadInt32 : BytesRead += 4
        Dim TranspCol As Integer = StreamReader.ReadInt32 : BytesRead += 4
        MipLevels = StreamReader.ReadInt32 : BytesRead += 4
        ' Reference mode reuses an array stored earlier in TextureCreatedData. No payload follows
        ' in the stream, and an index outside the list throws.
        If method Then
            If arraypos < 0 OrElse arraypos >= TextureCreatedData.Count Then Throw New Microsoft.DirectX.Direct3D.InvalidDataException("Texture data reference is out of range.")
            Dim arr As Array = TextureCreatedData(arraypos)
            Texture = Nimbus.Texture.InitializeTexture(arr, format, TranspCol, MipLevels, FilePath)
            Texture.FilePathCopy = FilePath
            Return BytesRead
        End If

        Dim textureArray As Array
        Dim strArr() As Int16
        Dim intArr() As Integer
        ' The element type sets the payload size: 1, 2 or 4 bytes per element. For any other
        ' TypeCode, no payload is read and nothing is stored.
        Select Case ArrayType
            Case TypeCode.Byte
                ' The length is checked before allocating, so a corrupt count fails early on
                ' seekable streams. For example, 1024 Int32 elements check for 4096 remaining
                ' bytes.
                EnsureBytesAvailable(ArrayLength)
                BytesRead += ArrayLength
                textureArray = StreamReader.ReadBytes(ArrayLength)
                ' A newly read array gets index TextureCreatedData.Count - 1 at this moment. A
                ' later record in reference mode uses that index to share it.
                TextureCreatedData.Add(textureArray)
            Case TypeCode.Int16
                EnsureBytesAvailable(CLng(ArrayLength) * 2)
                BytesRead += (ArrayLength * 2)
                ReDim strArr(ArrayLength - 1)
                For d As Integer = 0 To ArrayLength - 1
                    strArr(d) = StreamReader.ReadInt16
                Next
                textureArray = strArr
                TextureCreatedData.Add(textureArray)
            Case TypeCode.Int32
                EnsureBytesAvailable(CLng(ArrayLength) * 4)
                BytesRead += (ArrayLength * 4)
                ReDim intArr(ArrayLength - 1)
                For d As Integer = 0 To ArrayLength - 1
                    intArr(d) = StreamReader.ReadInt32
                Next
                textureArray = intArr
                TextureCreatedData.Add(textureArray)
        End Select

        ' If the data cannot be turned into a texture, an empty managed texture with the stored
        ' format, colour and mip levels is used instead. The stream has already been fully
        ' consumed either way.
        Try
            Texture = Nimbus.Texture.InitializeTexture(textureArray, format, TranspCol, MipLevels, FilePath)
        Catch ex As Exception
            Texture = Nimbus.Texture.InitializeEmptyTexture(format, TranspCol, MipLevels, 1, 0, Pool.Managed, "Unknamed")
        End Try

        ' The original path is kept on the texture in both modes, even when loading fell back to
        ' the empty texture.
        Texture.FilePathCopy = FilePath
        Return BytesRead
    End Function

    ''' <summary>
    ''' Reads a volume texture: a marker Int16, twelve Int32 fields, one Boolean, an Int64 byte
    ''' length and the raw volume data. The data is loaded through Direct3D's volume loader into a
    ''' new VolumeTexture.
    ''' </summary>
    Private Function ReadVolumetexture(ByRef texture As VolumeTexture) As Integer
        Dim head As Int16 = StreamReader.ReadInt16
        ' Only this exact marker value is accepted; anything else throws before other fields are
        ' read.
        If head <> 5102 Then Throw New NimbusException("Could not raad Volume texture")
        Dim Height, Width, Depth, MipLevel, Stage As Integer
        Dim Usage As Microsoft.DirectX.Direct3D.Usage
        Dim PoolVar As Microsoft.DirectX.Direct3D.Pool
        Dim TransparentColor As Integer
        Width = StreamReader.ReadInt32
        Height = StreamReader.ReadInt32
        Depth = StreamReader.ReadInt32
        Usage = StreamReader.ReadInt32
        PoolVar = StreamReader.ReadInt32
        TransparentColor = StreamReader.ReadInt32
        Stage = StreamReader.ReadInt32
        MipLevel = StreamReader.ReadInt32
        Dim format As Format
        Dim Filter As Filter
        format = StreamReader.ReadInt32
        ' FilterVar, autogen and MipFilter are read only to keep the stream aligned. The mip
        ' filter passed to the loader is always Filter.None.
        Dim FilterVar As Integer = StreamReader.ReadInt32
        Filter = StreamReader.ReadInt32
        Dim autogen As Boolean = StreamReader.ReadBoolean
        Dim MipFilter As Integer = StreamReader.ReadInt32
        texture = New VolumeTexture
        Dim size As Int64 = StreamReader.ReadInt64
        ' The length must fit in an Integer because the buffer and the returned count are
        ' Integer-sized. It is then checked against the remaining stream.
        If size > Integer.MaxValue Then Throw New Microsoft.DirectX.Direct3D.InvalidDataException("Volume texture data length is out of range.")
        EnsureBytesAvailable(size)
        Dim ms As New MemoryStream(size)
        ms.Position = 0
        ms.Write(StreamReader.ReadBytes(size), 0, size)
        ms.Position = 0
        ' The raw bytes are copied into a memory stream so the loader can parse them together with
        ' the dimensions, usage, format, pool, filter and colour key read above.
        texture.Texture1 = Direct3D.TextureLoader.FromVolumeStream(StrongInternals.CoreReference.DeviceVar, ms, Width, Height, Depth, MipLevel, Usage, format, PoolVar, Filter, Microsoft.DirectX.Direct3D.Filter.None, TransparentColor)
        texture.HeightCopy = Height
        texture.DepthCopy = Depth
        texture.PoolCopy = PoolVar
        texture.MipLevelsCopy = MipLevel
        texture.Stage = Stage
        texture.UsageCopy = Usage
        texture.WidthCopy = Width
        texture.HeightCopy = Height
        texture.FormatCopy = format
        texture.FilterCopy = Filter
        texture.TransparentColorCopy = TransparentColor
        texture.Created1 = True
        ms.Dispose()
        ms = Nothing
        ' The size is computed rather than tallied: 2 + 48 + 1 + 8 + data length. For example,
        ' 1000 data bytes return 1059.
        Return 2 + 4 * 12 + 1 + 8 + CInt(size)
    End Function

    ''' <summary>
    ''' Guards length-prefixed reads. A negative count always throws. On a seekable stream, a count
    ''' larger than the bytes left after the current position also throws; on a non-seekable stream
    ''' only the sign is checked.
    ''' </summary>
    Private Sub EnsureBytesAvailable(ByVal count As Long)
        If count < 0 Then Throw New Microsoft.DirectX.Direct3D.InvalidDataException("Negative data length in scene file.")
        Dim s As Stream = StreamReader.BaseStream
        If s.CanSeek AndAlso count > s.Length - s.Position Then
            Throw New Microsoft.DirectX.Direct3D.InvalidDataException("Data length exceeds the remaining scene file.")
        End If
    End Sub

    ''' <summary>
    ''' Reads the fog section: an Int32 count, then per fog a token, name, density, enabled flag,
    ''' ARGB colour, start, end, mode, type and range flag.
    ''' </summary>
    Private Function ReadFogs() As Integer
        Dim ByteCountRead As Integer
        ' When FogList is Nothing, nothing is read and 0 is returned.
        If Not FogList Is Nothing Then
            Dim FCount As Integer = StreamReader.ReadInt32
            ByteCountRead += 4
            For i As Integer = 0 To FCount - 1
                ' Each new fog is then addressed as FogList(i), so FogList is expected to be empty
                ' on entry. Otherwise the fields would be written to earlier entries.
                FogList.Add(New Fog)
                StreamReader.ReadInt16()
                ByteCountRead += 2 'Token
                ' Create runs once before the fields are assigned and again after, followed by
                ' Update, so the created fog reflects the values just read.
                FogList(i).Create()
                FogList(i).Name = StreamReader.ReadString
                ByteCountRead += FogList(i).Name.Length + 1
                FogList(i).Dencity = StreamReader.ReadSingle
                ByteCountRead += 4
                FogList(i).Enabled = StreamReader.ReadBoolean
                ByteCountRead += 1
                FogList(i).Color = Color.FromArgb(StreamReader.ReadInt32)
                ByteCountRead += 4
                FogList(i).FogStart = StreamReader.ReadSingle
                ByteCountRead += 4
                FogList(i).FogEnd = StreamReader.ReadSingle
                ByteCountRead += 4
                FogList(i).FogMode = StreamReader.ReadInt32
                ByteCountRead += 4
                FogList(i).FogType = StreamReader.ReadInt32
                ByteCountRead += 4
                FogList(i).UseRangeFog = StreamReader.ReadBoolean
                ByteCountRead += 1
                FogList(i).Create()
                FogList(i).Update()
            Next
        End If
        Return ByteCountRead
    End Function

#End Region


End Class
