' Saves the whole scene to a GZip-compressed binary file. SaveScene creates the file, wraps it in
' a GZipStream and a BinaryWriter kept in the shared StreamWriter field, and writes a header: a
' Single 1, the object total, the current camera and terrain, the environment-map setting and a
' flag for the cube texture. It then calls one writer per kind of object in a fixed order and ends
' with the EOS marker. Each writer emits a token and a count, then each item's fields in a set
' order and set widths, so a loader has to read the sections in this sequence with the same types.
' The texture branches write a path record with a default stage 0 TextureStage when no texture can
' be embedded, so each texture slot still produces a record.
Imports System.IO
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

#Region "History"
'8/11/2007
'I have removed the SceneManagement member and it's functionality. Not realizing that I could get
'the same functionality with my new List(Of T) methods. The List(Of T) methods give the same
'saving functionality and removes the requirement to iterate through the vast "Select Case"
'of data types for specific encapsulated class member data. I simply have to worry about
'adding any new classes to the iteration statement.
#End Region
Partial Public Class NimbusScene
    Implements IDisposable

#Region "Scripting"
    'Allows dynamic lists to hold data.
    'Add any classes you wish to be saved. The list
    'should be inherited by the class (Geometry) on
    'death/decontruct destroy the list in NimbusScene 
    'ReDim the list in Scene
    ''CopyingScene.vb will be the reference point for
    'data that you will save. If the data is not included
    'make sure to comment, notate where the data is stored.
    'once the data is stored in the sceneData than type in 
    'SceneInfo where the Data can be accessed from. Edit
    'this information in the About screen because otherwise
    'users will not know how to access.
#End Region
    'Uses Variable New instead of Redim to loose unused variables
#Region "System"
    'Engine
#End Region

#Region "Renderer"
    'Effects
#End Region

#Region "Shaders"

#End Region

#Region "Particle System"
    'Lets not forget camping fires and prtoal
    '<---- Remember to see if the spritemanger accepts
    'actoral addition of the properties and if they are stored
    '<---- See Spritemanger and handle its data in this sub
#End Region

    'Cameras With there different interfaces and positions

#Region "Scene Information"
    'Info Class

    'System should be placed into a data structure
#End Region

#Region "Save Scene"
#Region "History"
    'Warped
    '/taken But Update from the old scene class
#End Region
    ''' <summary>
    ''' FileMode.Create creates the file or overwrites an existing one. TextureAccessList and
    ''' TextureCreatedData are cleared at the start and again near the end, so they hold bookkeeping
    ''' for this one save only. An exception is shown in a message box and not rethrown; either way
    ''' the Finally block closes the streams.
    ''' </summary>
    Public Sub SaveScene(ByVal FileName As String)
        ' Zip is declared outside the Try so the Finally block can still reach it when an
        ' exception occurs before or after it is created.
        Dim Zip As System.IO.Compression.GZipStream = Nothing
        Try
            Dim LoopCount As Integer
            TextureAccessList.Clear()
            TextureCreatedData.Clear()

            'First Count Amount of Objects that have to be saved
            NumObj = AnimatedSprites.Count
            ' NumObj is the sum of every collection's count. For example 2 cameras, 3 lights and 1
            ' geometry with all other lists empty gives 6. Only this total is stored, ahead of all
            ' sections.
            NumObj += Animations.Count

            NumObj += BillBoards.Count
            NumObj += Cameras.Count
            NumObj += Effects.Count
            NumObj += FogList.Count
            NumObj += Geometries.Count
            NumObj += Lights.Count
            NumObj += ParticleSystems.Count
            NumObj += SkyLists.Count
            NumObj += Sprites.Count
            NumObj += TerrainList.Count
            NumObj += ExtraTextures.Count

            'Create the file
            File = New FileStream(FileName, FileMode.Create)
            ' The True argument is leaveOpen, so closing Zip does not close File. File is closed
            ' and disposed separately in the Finally block.
            Zip = New System.IO.Compression.GZipStream(CType(File, System.IO.Stream), IO.Compression.CompressionMode.Compress, True)
            'Create streamwriter to hold the file information, when all info is stored use flush and write to create the file properly
            StreamWriter = New BinaryWriter(Zip)

            ' The first value in the decompressed stream is this 4-byte Single 1, read ahead of
            ' the object count.
            StreamWriter.Write(CType(1, Single))

            'Write the number of objects to save.
            StreamWriter.Write(NumObj)

            'Write the Current Camera
            StreamWriter.Write(CurrentCamera)

            'Write the current terrain
            StreamWriter.Write(CurrentTerrain1)
            ' Flush only moves the BinaryWriter's buffer into the GZipStream. The compressed
            ' output is completed when Zip is closed.
            StreamWriter.Flush()

            'Scene Render States
            StreamWriter.Write(SceneEnviromentMap)

            'Save Environment Map
            If EnvironmentMap Is Nothing Then
                ' The Boolean tells the reader whether cube texture data follows. When it is
                ' False, the global render state section comes next.
                StreamWriter.Write(False)
            Else
                StreamWriter.Write(True)
                WriteCubeTexture(EnvironmentMap)
            End If

            'Write Out Global Render State
            WriteGlobalRenderState()
            ' From here the order of the writer calls is the file layout. Reordering or inserting
            ' a call shifts every later section for the loader.
            StreamWriter.Flush()

            ' Cameras and lights are written before effects, sprites, particles, fog, billboards,
            ' skies, terrains, geometry, animations and extra textures. Each call is followed by a
            ' Flush into the compressed stream.
            WriteCamera()
            StreamWriter.Flush()
            WriteLight()
            StreamWriter.Flush()
            WriteExtraEffects()
            StreamWriter.Flush()

            'System
            WriteSprite()
            StreamWriter.Flush()
            WriteAnimatedSprites()
            StreamWriter.Flush()
            WriteParticles()
            StreamWriter.Flush()
            WriteFog()
            StreamWriter.Flush()
            WriteBillboards()
            StreamWriter.Flush()
            WriteSkyDomes()
            StreamWriter.Flush()
            WriteTerrains()
            StreamWriter.Flush()
            WriteGeometry()
            StreamWriter.Flush()
            WriteAnimations()
            StreamWriter.Flush()

            WriteExtraTextures()
            StreamWriter.Flush()

            ' EOS follows the last section and marks the end of the scene data.
            StreamWriter.Write(EOS)
            StreamWriter.Flush()

            TextureAccessList.Clear()

            ' Each cached entry is set to Nothing before the list is cleared, so nothing from this
            ' save is kept in the list.
            For LoopCount = 0 To Me.TextureCreatedData.Count - 1
                Me.TextureCreatedData(LoopCount) = Nothing
            Next
            Me.TextureCreatedData.Clear()
            ' MyInfo.Size receives the underlying file's length as a string, read at this point
            ' before Zip is flushed and closed.
            MyInfo.Size = Me.File.Length.ToString()
            Zip.Flush()
        Catch ex As Exception
            MsgBox(ex.ToString())
        Finally
            ' Zip is closed before File, so the GZipStream writes its remaining compressed data
            ' into a file that is still open.
            If Zip IsNot Nothing Then
                Zip.Close()
            End If
            ' Closing the BinaryWriter also closes Zip, which has already been closed by this
            ' point.
            If Me.StreamWriter IsNot Nothing Then
                Me.StreamWriter.Close()
            End If
            If Me.File IsNot Nothing Then
                Me.File.Close()
            End If
            ' Dispose follows Close for Zip and File. Calling it again on a closed .NET stream has
            ' no further effect.
            If Zip IsNot Nothing Then
                Zip.Dispose()
            End If

            If Me.File IsNot Nothing Then
                Me.File.Dispose()
            End If
        End Try
    End Sub

#Region "Renderer"
    ''' <summary>
    ''' The token comes before the values so the loader can tell this section apart from the camera
    ''' section that follows it.
    ''' </summary>
    Private Sub WriteGlobalRenderState()
        StreamWriter.Write(GlobalRenderStatteToken)
        WriteRenderStateValues(GlobalRenderState)
    End Sub

    ''' <summary>
    ''' The 22 values of a render state in fixed order, for the global state (tag 201) and a
    ''' material's (tag 203).
    ''' </summary>
    Private Sub WriteRenderStateValues(ByVal State As RenderState)

        ' Enum-typed states are narrowed to Byte (VertexBlend to Integer). Under VB's default
        ' overflow checking, CType to Byte raises OverflowException for an enum value outside 0 to
        ' 255.
        StreamWriter.Write(CType(State.AmbientMaterialSource, Byte))
        StreamWriter.Write(CType(State.DiffuseMaterialSource, Byte))
        StreamWriter.Write(CType(State.EmissiveMaterialSource, Byte))
        StreamWriter.Write(CType(State.SpecularMaterialSource, Byte))
        ' BinaryWriter writes each Boolean as a single byte.
        StreamWriter.Write(State.AlphaBlendEnable)
        StreamWriter.Write(CType(State.AlphaFunction, Byte))
        StreamWriter.Write(State.AlphaTestEnable)
        ' ToArgb packs the blend factor colour into one 32-bit Integer: alpha, red, green, blue.
        StreamWriter.Write(State.BlendFactor.ToArgb)
        StreamWriter.Write(CType(State.BlendOperation, Byte))
        StreamWriter.Write(State.ColorVertex)
        StreamWriter.Write(CType(State.DestinationBlend, Byte))
        StreamWriter.Write(State.Lighting)
        StreamWriter.Write(CType(State.PatchEdgeStyle, Byte))
        StreamWriter.Write(CType(State.SourceBlend, Byte))
        StreamWriter.Write(State.SpecularEnable)
        StreamWriter.Write(State.TweenFactor)
        StreamWriter.Write(CType(State.VertexBlend, Integer))
        StreamWriter.Write(State.ZEnable)
        StreamWriter.Write(State.PointSize)
        StreamWriter.Write(State.DepthBias)
        StreamWriter.Write(State.SlopeScaleDepthBias)
        StreamWriter.Write(State.MaxTessellationLevel)
        StreamWriter.Write(State.MinTessellationLevel)

    End Sub

    ''' <summary>
    ''' When Cameras is Nothing the whole section is skipped, token included. An empty list still
    ''' writes the token and a count of 0.
    ''' </summary>
    Private Sub WriteCamera()
        If Cameras Is Nothing Then Exit Sub
        StreamWriter.Write(CameraToken)
        Dim LoopCount As Integer
        ' The count is narrowed to Short, so more than 32767 cameras would overflow this
        ' conversion.
        StreamWriter.Write(CType(Cameras.Count, Short))
        For LoopCount = 0 To Cameras.Count - 1
            'ok here is the setup
            'first write the HEADER.
            'second write the Frustrum
            'third write Orientation
            'fourth write Restriction
            'last ... Write if Animation is Animated STOP 

            'Like for like will be during the load session easyer to load and
            'allow for continous code.
            StreamWriter.Write(CType(Cameras(LoopCount).CameraType, Short))

            ' Position, Target and Up are each written as three components in X, Y, Z order. That
            ' makes nine values before the view axes.
            StreamWriter.Write(Cameras(LoopCount).Position.X)
            StreamWriter.Write(Cameras(LoopCount).Position.Y)
            StreamWriter.Write(Cameras(LoopCount).Position.Z)

            StreamWriter.Write(Cameras(LoopCount).Target.X)
            StreamWriter.Write(Cameras(LoopCount).Target.Y)
            StreamWriter.Write(Cameras(LoopCount).Target.Z)

            StreamWriter.Write(Cameras(LoopCount).Up.X)
            StreamWriter.Write(Cameras(LoopCount).Up.Y)
            StreamWriter.Write(Cameras(LoopCount).Up.Z)

            Dim aux1 As Vector3
            Dim aux As Vector3

            ' Vector3 is a structure, so aux1 and aux are copies. Normalize changes only the
            ' copies and leaves the camera's view untouched. A right axis of (2,0,0) is stored as
            ' (1,0,0).
            aux1 = Cameras(LoopCount).CameraView.Right
            aux1.Normalize()
            aux = Cameras(LoopCount).CameraView.Forward
            aux.Normalize()
            StreamWriter.Write(aux1.X)
            StreamWriter.Write(aux1.Y)
            StreamWriter.Write(aux1.Z)

            StreamWriter.Write(aux.X)
            StreamWriter.Write(aux.Y)
            StreamWriter.Write(aux.Z)

            ' The four frustum values come next: aspect ratio, far plane, field of view and near
            ' plane.
            StreamWriter.Write(Cameras(LoopCount).AspectRatio)
            StreamWriter.Write(Cameras(LoopCount).FarView)
            StreamWriter.Write(Cameras(LoopCount).FieldOfView)
            StreamWriter.Write(Cameras(LoopCount).NearView)

            'If the cam is TrackBall Write Radians.
            If Cameras(LoopCount).CameraType = CameraType.TrackBall Then
                ' Only TrackBall and ConstrainedCamera cameras add extra fields. Other types go
                ' straight to the animation flags, so the length of a camera record depends on the
                ' CameraType written at its start.
                With CType(Cameras(LoopCount), TrackBallCamera)
                    StreamWriter.Write(.vRadians)
                    StreamWriter.Write(.hRadians)
                    StreamWriter.Write(.TrackBallRadius)
                End With
            ElseIf Cameras(LoopCount).CameraType = CameraType.ConstrainedCamera Then
                With CType(Cameras(LoopCount), ConstrainedCamera)
                    StreamWriter.Write(.GetZoomValue)

                    ' The restriction template is stored as Integer, then Min/Max pairs for X, Y,
                    ' Z and the target axes TX, TY, TZ. The six per-axis MaxChange values,
                    ' MaxChangeZoom, the zoom range and the rotation restrictions as a Byte
                    ' follow.
                    StreamWriter.Write(CType(.Restriction.RestrictionTemplate, Integer))
                    StreamWriter.Write(.Restriction.RestrictX.Min)
                    StreamWriter.Write(.Restriction.RestrictX.Max)
                    StreamWriter.Write(.Restriction.RestrictY.Min)
                    StreamWriter.Write(.Restriction.RestrictY.Max)
                    StreamWriter.Write(.Restriction.RestrictZ.Min)
                    StreamWriter.Write(.Restriction.RestrictZ.Max)
                    StreamWriter.Write(.Restriction.RestrictTX.Min)
                    StreamWriter.Write(.Restriction.RestrictTX.Max)
                    StreamWriter.Write(.Restriction.RestrictTY.Min)
                    StreamWriter.Write(.Restriction.RestrictTY.Max)
                    StreamWriter.Write(.Restriction.RestrictTZ.Min)
                    StreamWriter.Write(.Restriction.RestrictTZ.Max)
                    StreamWriter.Write(.Restriction.MaxChangeX)
                    StreamWriter.Write(.Restriction.MaxChangeY)
                    StreamWriter.Write(.Restriction.MaxChangeZ)
                    StreamWriter.Write(.Restriction.MaxChangeTX)
                    StreamWriter.Write(.Restriction.MaxChangeTY)
                    StreamWriter.Write(.Restriction.MaxChangeTZ)
                    StreamWriter.Write(.Restriction.MaxChangeZoom)
                    StreamWriter.Write(.Restriction.RestrictZoom.Min)
                    StreamWriter.Write(.Restriction.RestrictZoom.Max)
                    StreamWriter.Write(CType(.Restriction.RotationRestrictions, Byte))
                End With
            End If

            'Write Aninimation Informatin
            StreamWriter.Write(Cameras(LoopCount).Animated)
            ' The second Boolean tells the reader whether animation data follows. When it does,
            ' the frame hierarchy is written before the animation controller.
            StreamWriter.Write(Cameras(LoopCount).Animation IsNot Nothing)
            If Not Cameras(LoopCount).Animation Is Nothing Then
                Me.WriteAnimationFrameLayerHierarchy(Me.Camera(LoopCount).Animation.ChildBone)
                Me.WriteAnimationController(Me.Camera(LoopCount).Animation.AnimationMixer)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Unlike the camera section, the fog count is a full Integer, and each fog item gets its own
    ''' FogToken. If FogList is Nothing the section, token included, is left out.
    ''' </summary>
    Private Sub WriteFog()
        If FogList Is Nothing Then Exit Sub
        StreamWriter.Write(FogsToken)
        StreamWriter.Write(FogList.Count)
        Dim aux As Integer
        For aux = 0 To FogList.Count - 1
            StreamWriter.Write(FogToken)
            ' An empty name is saved as "Fog", so the file never holds an empty fog name.
            StreamWriter.Write(CStr(IIf(FogList(aux).Name = "", "Fog", FogList(aux).Name)))
            StreamWriter.Write(FogList(aux).Dencity)
            StreamWriter.Write(FogList(aux).Enabled)
            ' The colour is written as one ARGB Integer. FogMode and FogType below are written as
            ' Integers.
            StreamWriter.Write(FogList(aux).Color.ToArgb)
            StreamWriter.Write(FogList(aux).FogStart)
            StreamWriter.Write(FogList(aux).FogEnd)
            StreamWriter.Write(CType(FogList(aux).FogMode, Integer))
            StreamWriter.Write(CType(FogList(aux).FogType, Integer))
            StreamWriter.Write(FogList(aux).UseRangeFog)
        Next

    End Sub

    ''' <summary>
    ''' CurrentSky is written between the count and the first sky, so the reader gets the active
    ''' index before the sky records.
    ''' </summary>
    Private Sub WriteSkyDomes()
        If Me.SkyLists Is Nothing Then Exit Sub
        StreamWriter.Write(SkysToken)
        StreamWriter.Write(Me.SkyLists.Count)
        StreamWriter.Write(Me.CurrentSky)
        Dim LoopCount As Integer
        For LoopCount = 0 To SkyLists.Count - 1
            StreamWriter.Write(SkyToken)
            ' An unnamed sky gets a name from its list index, so the third unnamed sky is saved as
            ' "Sky Dome 2".
            StreamWriter.Write(CStr(IIf(Me.SkyLists(LoopCount).Name = "", "Sky Dome " + LoopCount.ToString, Me.SkyLists(LoopCount).Name)))
            StreamWriter.Write(Me.SkyLists(LoopCount).Enabled)
            ' The three X, Y, Z position values come first, then rotation RX, RY, RZ and scale SX,
            ' SY, SZ.
            StreamWriter.Write(Me.SkyLists(LoopCount).X)
            StreamWriter.Write(Me.SkyLists(LoopCount).Y)
            StreamWriter.Write(Me.SkyLists(LoopCount).Z)
            StreamWriter.Write(Me.SkyLists(LoopCount).RX)
            StreamWriter.Write(Me.SkyLists(LoopCount).RY)
            StreamWriter.Write(Me.SkyLists(LoopCount).RZ)
            StreamWriter.Write(Me.SkyLists(LoopCount).SX)
            StreamWriter.Write(Me.SkyLists(LoopCount).SY)
            StreamWriter.Write(Me.SkyLists(LoopCount).SZ)
            ' The technique is stored as Integer. Every sky writes all BlueSkyTechniqueParamters
            ' values after it, whatever its technique, with colours as ARGB Integers.
            StreamWriter.Write(CType(Me.SkyLists(LoopCount).Technique, Integer))
            StreamWriter.Write(Me.SkyLists(LoopCount).BlueSkyTechniqueParamters.CloudColor.ToArgb)
            StreamWriter.Write(Me.SkyLists(LoopCount).BlueSkyTechniqueParamters.CloudDensity)
            StreamWriter.Write(Me.SkyLists(LoopCount).BlueSkyTechniqueParamters.CloudFormSpeed)
            StreamWriter.Write(Me.SkyLists(LoopCount).BlueSkyTechniqueParamters.CloudScale)
            StreamWriter.Write(Me.SkyLists(LoopCount).BlueSkyTechniqueParamters.CloudShade.ToArgb)
            StreamWriter.Write(Me.SkyLists(LoopCount).BlueSkyTechniqueParamters.CloudSpeed)
            StreamWriter.Write(Me.SkyLists(LoopCount).BlueSkyTechniqueParamters.Scale)
            StreamWriter.Write(Me.SkyLists(LoopCount).BlueSkyTechniqueParamters.SkyBias)
            StreamWriter.Write(Me.SkyLists(LoopCount).BlueSkyTechniqueParamters.SkyColor.ToArgb)
            StreamWriter.Write(Me.SkyLists(LoopCount).BlueSkyTechniqueParamters.SunColor.ToArgb)
            StreamWriter.Write(Me.SkyLists(LoopCount).BlueSkyTechniqueParamters.SunPosition)
            StreamWriter.Write(Me.SkyLists(LoopCount).BlueSkyTechniqueParamters.SunSharpness)
            StreamWriter.Write(Me.SkyLists(LoopCount).BlueSkyTechniqueParamters.TimeVelocity)

            ' The tail of a sky record depends on its technique. None writes a texture record,
            ' SkyBox writes a cube texture then its effect, and DynamicSphericalClouds writes only
            ' its effect. Any other technique writes nothing more.
            If SkyLists(LoopCount).Technique = Nimbus.SkyDome.SkyTechnique.None Then
                If Me.SkyLists(LoopCount).Texture IsNot Nothing Then
                    ' With SaveReferenceOnly1 set, only a path record is written: TextureToken,
                    ' True, False, -1 and the path. No pixel data is written.
                    If SaveReferenceOnly1 = True Then
                        'Texture
                        StreamWriter.Write(TextureToken)
                        If Me.SkyLists(LoopCount).TexturePath <> "" Then
                            StreamWriter.Write(True)
                            StreamWriter.Write(False)
                            StreamWriter.Write(-1)
                            StreamWriter.Write(Me.SkyLists(LoopCount).TexturePath)

                        Else
                            StreamWriter.Write(True)
                            StreamWriter.Write(False)
                            StreamWriter.Write(-1)
                            ' A sky with no path is saved as the two-apostrophe string "''", not
                            ' an empty string. The loader has to treat that text as "no path".
                            StreamWriter.Write("''")
                        End If

                        If Me.SkyLists(LoopCount).Texture.TextureStage IsNot Nothing Then
                            WriteTextureStage(Me.SkyLists(LoopCount).Texture.TextureStage)
                        Else
                            ' When the texture has no TextureStage, a temporary stage built from
                            ' the texture's Stage value is written instead. The sky's texture is
                            ' not changed.
                            WriteTextureStage(New TextureStage(Me.SkyLists(LoopCount).Texture.Stage))
                        End If
                    Else
                        ' Outside reference mode, a created texture is written in full through
                        ' WriteTexture. A texture that was not created gets the same path record
                        ' as reference mode.
                        If Me.SkyLists(LoopCount).Texture.Created = True Then
                            WriteTexture(Me.SkyLists(LoopCount).Texture, False)
                            StreamWriter.Flush()
                            WriteTextureStage(Me.SkyLists(LoopCount).Texture.TextureStage)
                        Else
                            StreamWriter.Write(TextureToken)
                            StreamWriter.Write(True)
                            StreamWriter.Write(False)
                            StreamWriter.Write(-1)
                            If Me.SkyLists(LoopCount).TexturePath <> "" Then
                                StreamWriter.Write(Me.SkyLists(LoopCount).TexturePath)
                            Else
                                StreamWriter.Write("''")
                            End If
                            WriteTextureStage(Me.SkyLists(LoopCount).Texture.TextureStage)
                        End If
                    End If
                Else
                    ' A sky with no texture still gets a path record followed by a default stage 0
                    ' TextureStage, so the record keeps the same fields as a sky with a texture.
                    StreamWriter.Write(TextureToken)
                    StreamWriter.Write(True)
                    StreamWriter.Write(False)
                    StreamWriter.Write(-1)
                    If Me.SkyLists(LoopCount).TexturePath <> "" Then
                        StreamWriter.Write(Me.SkyLists(LoopCount).TexturePath)
                    Else
                        StreamWriter.Write("''")
                    End If
                    Dim auxstage As New TextureStage(CShort(0))
                    WriteTextureStage(auxstage)
                End If
            ElseIf SkyLists(LoopCount).Technique = Nimbus.SkyDome.SkyTechnique.SkyBox Then
                Me.WriteCubeTexture(Me.SkyLists(LoopCount).SkyBoxTexture) 'Write Out The Cube Texture.
                Me.WriteEffect(Me.SkyLists(LoopCount).SkyEffectShader) 'Write Out The Effect Shader Used.

            ElseIf SkyLists(LoopCount).Technique = Nimbus.SkyDome.SkyTechnique.DynamicSphericalClouds Then
                Me.WriteEffect(Me.SkyLists(LoopCount).SkyEffectShader) 'Write Out The Effect Shader Used.
            End If
        Next

    End Sub

    ''' <summary>
    ''' The light count is a Short with no per-light token. Every light writes the same fields
    ''' whatever its LightType, so the reader can use a fixed record layout.
    ''' </summary>
    Private Sub WriteLight()

        If Me.Lights Is Nothing Then Exit Sub
        StreamWriter.Write(LightToken)
        StreamWriter.Write(CType(Me.Lights.Count, Short))
        Dim LoopCount As Integer
        For LoopCount = 0 To Me.Lights.Count - 1
            ' LightType is narrowed to Byte. The three colours follow as ARGB Integers.
            StreamWriter.Write(CType(Me.Lights(LoopCount).LightType, Byte))
            StreamWriter.Write(Me.Lights(LoopCount).Enabled)
            '4-12-2007 Bug Fix UnKnown Coded Stupid me I forgot to change the text on a
            'loop from Camera to Lights. Now the data can be saved correctly. Problem was that
            'there is no way for the lights to load because when it pulls data from the string
            'array in the next load it cant find a match so while the camera is loading
            'at the light part of the data set it tries to find the light it finds
            'the next hiearchy information trys to convert it into the code readable
            'and fails to find a match throwing a exception error. Needs a break
            'point between different data structures that can be read easyer.
            'I did that.
            StreamWriter.Write(Me.Lights(LoopCount).AmbientColor.ToArgb)
            StreamWriter.Write(Me.Lights(LoopCount).DiffuseColor.ToArgb)
            StreamWriter.Write(Me.Lights(LoopCount).SpecularColor.ToArgb)

            ' Direction and position are each written as three components, followed by range,
            ' falloff, the inner and outer cone angles and the three attenuation factors.
            StreamWriter.Write(Me.Lights(LoopCount).Direction.X)
            StreamWriter.Write(Me.Lights(LoopCount).Direction.Y)
            StreamWriter.Write(Me.Lights(LoopCount).Direction.Z)

            StreamWriter.Write(Me.Lights(LoopCount).Position.X)
            StreamWriter.Write(Me.Lights(LoopCount).Position.Y)
            StreamWriter.Write(Me.Lights(LoopCount).Position.Z)

            StreamWriter.Write(Me.Lights(LoopCount).Range)
            StreamWriter.Write(Me.Lights(LoopCount).FallOff)
            StreamWriter.Write(Me.Lights(LoopCount).InnerConeAngle)
            StreamWriter.Write(Me.Lights(LoopCount).OuterConeAngle)

            StreamWriter.Write(Me.Lights(LoopCount).Attenuation0)
            StreamWriter.Write(Me.Lights(LoopCount).Attenuation1)
            StreamWriter.Write(Me.Lights(LoopCount).Attenuation2)
        Next

    End Sub
#End Region

#Region "System"
    ''' <summary>
    ''' Each sprite starts with SpriteToken and ends with one texture record. Sprite texture records
    ''' hold TextureToken, True and a path, without the False and -1 that sky records include.
    ''' </summary>
    Private Sub WriteSprite()
        If Me.Sprites Is Nothing Then Exit Sub

        StreamWriter.Write(SpritesToken)
        StreamWriter.Write(Me.Sprites.Count)
        Dim LoopCount As Integer
        For LoopCount = 0 To Me.Sprites.Count - 1
            StreamWriter.Write(SpriteToken) 'Header

            ' An unnamed sprite is saved as "Sprite " plus its index, for example "Sprite 0".
            StreamWriter.Write(CType(IIf(Me.Sprites(LoopCount).Name <> "", Me.Sprites(LoopCount).Name, "Sprite " + LoopCount.ToString), String)) 'Name
            StreamWriter.Write(Me.Sprites(LoopCount).X) 'Location X
            StreamWriter.Write(Me.Sprites(LoopCount).Y) 'Location Y
            StreamWriter.Write(Me.Sprites(LoopCount).Z) 'Location Z

            StreamWriter.Write(Me.Sprites(LoopCount).xrot) 'Rotation X
            StreamWriter.Write(Me.Sprites(LoopCount).yrot) 'Rotation Y
            StreamWriter.Write(Me.Sprites(LoopCount).zrot) 'Rotation z

            StreamWriter.Write(Me.Sprites(LoopCount).Width) 'Width
            StreamWriter.Write(Me.Sprites(LoopCount).Height) 'Height

            ' The transparent colour is stored as an ARGB Integer and the flags enum as an
            ' Integer. These sit between the size values and the texture record.
            StreamWriter.Write(Me.Sprites(LoopCount).TransparentColor.ToArgb) 'Transparent Color
            StreamWriter.Write(Me.Sprites(LoopCount).LowRess) 'LowRess Flag
            StreamWriter.Write(Me.Sprites(LoopCount).Visible1) 'Visible Flag
            StreamWriter.Write(CType(Me.Sprites(LoopCount).SpriteFlags1, Integer)) 'Flags

            If Me.Sprites(LoopCount).Texture IsNot Nothing Then

                ' In reference mode only the path, or "''" when there is none, is written,
                ' followed by the texture stage.
                If Me.SaveReferenceOnly1 = True Then
                    'Texture
                    StreamWriter.Write(TextureToken)
                    If Me.Sprites(LoopCount).FilePath <> "" Then
                        StreamWriter.Write(True)
                        StreamWriter.Write(Me.Sprites(LoopCount).FilePath)
                    Else
                        StreamWriter.Write(True)
                        StreamWriter.Write("''")
                    End If
                    If Me.Sprites(LoopCount).Texture.TextureStage Is Nothing Then
                        ' A missing stage is created on the sprite's live texture. Saving
                        ' therefore leaves a stage 0 TextureStage on that texture after it
                        ' returns.
                        Me.Sprites(LoopCount).Texture.TextureStage = New TextureStage(CShort(0))
                    End If

                    WriteTextureStage(Me.Sprites(LoopCount).Texture.TextureStage)

                Else
                    ' Outside reference mode, created textures are written through WriteTexture
                    ' and others as a path record. The stage is written after either one.
                    If Me.Sprites(LoopCount).Texture.Created = True Then
                        WriteTexture(Me.Sprites(LoopCount).Texture, False)
                    Else
                        StreamWriter.Write(TextureToken)
                        StreamWriter.Write(True)
                        If Me.Sprites(LoopCount).FilePath <> "" Then
                            StreamWriter.Write(Me.Sprites(LoopCount).FilePath)
                        Else
                            StreamWriter.Write("''")
                        End If
                    End If

                    If Me.Sprites(LoopCount).Texture.TextureStage Is Nothing Then
                        Me.Sprites(LoopCount).Texture.TextureStage = New TextureStage(CShort(0))
                    End If
                    WriteTextureStage(Me.Sprites(LoopCount).Texture.TextureStage)
                End If
            Else
                ' A sprite with no texture still writes a path record and a new stage 0
                ' TextureStage. This TextureStage is not attached to the sprite.
                StreamWriter.Write(TextureToken)
                StreamWriter.Write(True)
                If Me.Sprites(LoopCount).FilePath <> "" Then
                    StreamWriter.Write(Me.Sprites(LoopCount).FilePath)
                Else
                    StreamWriter.Write("''")
                End If
                Dim auxstage As New TextureStage(CShort(0))
                WriteTextureStage(auxstage)
            End If


        Next
    End Sub


    ''' <summary>
    ''' The token and count are written without first checking AnimatedSprites for Nothing. Each
    ''' animated sprite begins with the literal Short 3011 and not a named token.
    ''' </summary>
    Private Sub WriteAnimatedSprites()
        StreamWriter.Write(AnimatedSpritesToken)
        StreamWriter.Write(Me.AnimatedSprites.Count)
        Dim LoopCount As Integer
        Dim LoopCount2 As Integer

        For LoopCount = 0 To Me.AnimatedSprites.Count - 1

            StreamWriter.Write(CType(3011, Short))
            ' An unnamed animated sprite is saved as "Animated Sprite " plus its index.
            StreamWriter.Write(CType(IIf(Me.AnimatedSprites(LoopCount).Name <> "", Me.AnimatedSprites(LoopCount).Name, "Animated Sprite " + LoopCount.ToString), String))
            StreamWriter.Write(Me.AnimatedSprites(LoopCount).xloc) 'Location X
            StreamWriter.Write(Me.AnimatedSprites(LoopCount).yloc) 'Location Y
            StreamWriter.Write(Me.AnimatedSprites(LoopCount).zloc) 'Location Z

            StreamWriter.Write(Me.AnimatedSprites(LoopCount).xrot) 'Rotation X
            StreamWriter.Write(Me.AnimatedSprites(LoopCount).yrot) 'Rotation Y
            StreamWriter.Write(Me.AnimatedSprites(LoopCount).zrot) 'Rotation z

            StreamWriter.Write(Me.AnimatedSprites(LoopCount).Width1) 'Width
            StreamWriter.Write(Me.AnimatedSprites(LoopCount).Height1) 'Height

            StreamWriter.Write(Me.AnimatedSprites(LoopCount).TransparentColor1.ToArgb) 'Transparent Color

            ' The flags are stored as an Integer, then the frame rate and frame counter, then the
            ' LowRess, Paused and Visible1 flags.
            StreamWriter.Write(CType(Me.AnimatedSprites(LoopCount).SpriteFlags1, Integer)) 'Flags
            StreamWriter.Write(Me.AnimatedSprites(LoopCount).FrameRate) 'FrameRate
            StreamWriter.Write(Me.AnimatedSprites(LoopCount).FrameCounter) 'FrameCounter


            StreamWriter.Write(Me.AnimatedSprites(LoopCount).LowRess) 'LowRess Flag
            StreamWriter.Write(Me.AnimatedSprites(LoopCount).Paused) 'Paused
            StreamWriter.Write(Me.AnimatedSprites(LoopCount).Visible1) 'Visible Flag

            ' The texture count comes before one texture record per slot. FilePath1 is read with
            ' the same index, so it needs at least as many entries as _texture.
            StreamWriter.Write(Me.AnimatedSprites(LoopCount)._texture.Count) 'Texture List

            For LoopCount2 = 0 To Me.AnimatedSprites(LoopCount)._texture.Count - 1
                If Me.AnimatedSprites(LoopCount)._texture(LoopCount2) IsNot Nothing Then

                    ' In reference mode the lazily created stage goes into TextureStage1. The
                    ' other branch uses TextureStage, so each mode writes a different property of
                    ' the same texture.
                    If Me.SaveReferenceOnly1 = True Then
                        'Texture
                        StreamWriter.Write(TextureToken)
                        If Me.AnimatedSprites(LoopCount).FilePath1(LoopCount2) <> "" Then
                            StreamWriter.Write(True)
                            StreamWriter.Write(Me.AnimatedSprites(LoopCount).FilePath1(LoopCount2))
                        Else
                            StreamWriter.Write(True)
                            StreamWriter.Write("''")
                        End If

                        If Me.AnimatedSprites(LoopCount)._texture(LoopCount2).TextureStage1 Is Nothing Then
                            Me.AnimatedSprites(LoopCount)._texture(LoopCount2).TextureStage1 = New TextureStage(CShort(0))
                        End If

                        WriteTextureStage(Me.AnimatedSprites(LoopCount)._texture(LoopCount2).TextureStage1)
                    Else
                        ' Created textures are written in full through WriteTexture. Others fall
                        ' back to a path record with "''" for an empty path.
                        If Me.AnimatedSprites(LoopCount)._texture(LoopCount2).Created = True Then
                            WriteTexture(Me.AnimatedSprites(LoopCount)._texture(LoopCount2), False)
                        Else
                            StreamWriter.Write(TextureToken)
                            StreamWriter.Write(True)
                            If Me.AnimatedSprites(LoopCount).FilePath1(LoopCount2) <> "" Then
                                StreamWriter.Write(Me.AnimatedSprites(LoopCount).FilePath1(LoopCount2))
                            Else
                                StreamWriter.Write("''")
                            End If
                        End If
                        If Me.AnimatedSprites(LoopCount)._texture(LoopCount2).TextureStage Is Nothing Then
                            Me.AnimatedSprites(LoopCount)._texture(LoopCount2).TextureStage = New TextureStage(CShort(0))
                        End If
                        WriteTextureStage(Me.AnimatedSprites(LoopCount)._texture(LoopCount2).TextureStage)
                    End If
                Else
                    ' An empty slot still produces a record: a path and a default stage 0
                    ' TextureStage. This keeps the record count equal to the texture count written
                    ' above.
                    StreamWriter.Write(TextureToken)
                    StreamWriter.Write(True)
                    If Me.AnimatedSprites(LoopCount).FilePath1(LoopCount2) <> "" Then
                        StreamWriter.Write(Me.AnimatedSprites(LoopCount).FilePath1(LoopCount2))
                    Else
                        StreamWriter.Write("''")
                    End If
                    Dim auxstage As New TextureStage(CShort(0))
                    WriteTextureStage(auxstage)
                End If
            Next
        Next
    End Sub


    ''' <summary>
    ''' The section starts with GeometryInfo and a Short count. Each geometry has GeometryToken, its
    ''' Enabled flag, its name, nine transform values, three fixed values, then index, attribute and
    ''' vertex blocks and its materials, and ends with GeometryEnd.
    ''' </summary>
    Private Sub WriteGeometry()
        If Me.Geometries Is Nothing Then Exit Sub
        'Write Geometry Header
        StreamWriter.Write(GeometryInfo)
        StreamWriter.Write(CType(Me.Geometries.Count, Short))

        Dim LoopCount As Integer
        Dim LoopCount2 As Integer

        For LoopCount = 0 To Me.Geometries.Count - 1

            StreamWriter.Write(GeometryToken)
            StreamWriter.Write(Me.Geometries(LoopCount).Enabled)

            ' An empty name is saved as "''", with no index-based default as sprites and skies
            ' have.
            If Me.Geometries(LoopCount).Name <> "" Then
                StreamWriter.Write(Me.Geometries(LoopCount).Name)
            Else
                StreamWriter.Write("''")
            End If

            StreamWriter.Write(Me.Geometries(LoopCount).Position.X)
            StreamWriter.Write(Me.Geometries(LoopCount).Position.Y)
            StreamWriter.Write(Me.Geometries(LoopCount).Position.Z)

            StreamWriter.Write(Me.Geometries(LoopCount).Rotation.X)
            StreamWriter.Write(Me.Geometries(LoopCount).Rotation.Y)
            StreamWriter.Write(Me.Geometries(LoopCount).Rotation.Z)

            StreamWriter.Write(Me.Geometries(LoopCount).Scale.X)
            StreamWriter.Write(Me.Geometries(LoopCount).Scale.Y)

            StreamWriter.Write(Me.Geometries(LoopCount).Scale.Z)

            ' An Integer 0, a Boolean False and an Integer 0 are written for every geometry. The
            ' loader expects these nine bytes before the index block.
            StreamWriter.Write(0)
            StreamWriter.Write(False)
            StreamWriter.Write(0)
            WriteGeometryIndices32(LoopCount)
            WriteAttributes(LoopCount)
            WriteGeometryVertices(LoopCount)

            ' WriteMaterial is called NumberOfMaterials times with the geometry and material
            ' indexes. With zero materials, GeometryEnd follows the vertex block directly.
            For LoopCount2 = 0 To Me.Geometries(LoopCount).NumberOfMaterials - 1
                Me.WriteMaterial(LoopCount, LoopCount2)
            Next
            ' GeometryEnd closes each geometry record, and the Flush sends that geometry's data
            ' into the compressed stream.
            StreamWriter.Write(GeometryEnd)
            StreamWriter.Flush()
        Next
    End Sub

    ''' <summary>
    ''' The block is the GeometryIndicesToken, a True flag, the index count and each index as a
    ''' 32-bit Integer. GetIndices fills the array passed by reference. For 12 triangles that is 36
    ''' indices, so 4 + 36 × 4 = 148 bytes follow the flag.
    ''' </summary>
    Private Sub WriteGeometryIndices32(ByVal GeometryID As Integer)
        StreamWriter.Write(GeometryIndicesToken) 'Header
        StreamWriter.Write(True) 'TrueMeshData
        Dim indicess() As Integer = Nothing
        Me.Geometries(GeometryID).GetIndices(indicess)
        StreamWriter.Write(indicess.Length)
        Dim LoopCount As Integer
        For LoopCount = 0 To indicess.Length - 1

            StreamWriter.Write(indicess(LoopCount))
            StreamWriter.Flush()
        Next
        StreamWriter.Flush()

    End Sub

    ''' <summary>
    ''' The block is the GeometryAttributesToken and a count, then one Integer per entry returned by
    ''' GetAttributeBuffer.
    ''' </summary>
    Private Sub WriteAttributes(ByVal GeometryID As Integer)
        StreamWriter.Write(GeometryAttributesToken) 'Header
        Dim attribts() As Integer = Nothing
        Me.Geometries(GeometryID).GetAttributeBuffer(attribts)
        Dim LoopCount As Integer

        If Not attribts Is Nothing Then
            StreamWriter.Write(attribts.Length)
            For LoopCount = 0 To attribts.Length - 1

                StreamWriter.Write(attribts(LoopCount))
                StreamWriter.Flush()
            Next
        Else
            ' Nothing converted to Integer is 0, so a geometry with no attribute buffer is saved
            ' with a count of 0 and no entries.
            StreamWriter.Write(CType(Nothing, Integer))
        End If

        StreamWriter.Flush()
    End Sub

    ''' <summary>
    ''' Each vertex is written as eight Singles: position, normal, Tu and Tv, which is 32 bytes. For
    ''' 24 vertices, 4 + 24 × 32 = 772 bytes follow the token. If GetVertices leaves the array as
    ''' Nothing, only the token is written, with no count.
    ''' </summary>
    Private Sub WriteGeometryVertices(ByVal GeometryID As Integer)
        StreamWriter.Write(GeometryVerticesToken) 'Header
        Dim vertices() As FVFPositionNormalTextured = Nothing 'Vertex Coords Normals, Texture

        Me.Geometries(GeometryID).GetVertices(vertices)

        Dim LoopCount As Integer

        If Not vertices Is Nothing Then
            StreamWriter.Write(vertices.Length)

            For LoopCount = 0 To vertices.Length - 1
                ' The field order here (position, normal, then texture coordinates) is the order a
                ' reader has to use to rebuild each FVFPositionNormalTextured.
                StreamWriter.Write(vertices(LoopCount).Position.X)
                StreamWriter.Write(vertices(LoopCount).Position.Y)
                StreamWriter.Write(vertices(LoopCount).Position.Z)

                StreamWriter.Write(vertices(LoopCount).Normal.X)
                StreamWriter.Write(vertices(LoopCount).Normal.Y)
                StreamWriter.Write(vertices(LoopCount).Normal.Z)

                StreamWriter.Write(vertices(LoopCount).Tu)
                StreamWriter.Write(vertices(LoopCount).Tv)
                StreamWriter.Flush()
            Next
        End If

    End Sub

#End Region
#End Region
End Class
