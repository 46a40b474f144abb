' Builds and draws a sky dome: a unit sphere mesh whose tessellation follows the detail level,
' drawn each frame in one of three ways chosen by the technique. Create builds the mesh and,
' depending on the technique, loads the cloud or skybox effect, the cube texture or a plain
' texture. It sets Created1 only when the cloud or skybox branch completes. Render then draws with
' those resources and a running time value. The technique and detail setters rebuild through
' Create only once Created1 is true, while the cloud parameter and cube texture setters push
' straight into a live effect. Dispose releases the mesh, textures and effect.
Imports Microsoft.DirectX

Public Class SkyDome
    Implements IDisposable

#Region " Public Methods and Propeties "
    ''' <summary>
    ''' Holds the cloud shader's inputs as a value type. Most fields feed one effect parameter named
    ''' like the field without the p_ prefix (p_scale becomes "scale", p_timescale becomes
    ''' "timescale"), and Create and the BlueSkyTechniqueParamters setter copy them in. Because the
    ''' struct is copied on every read, callers change a local copy and assign it back through that
    ''' setter.
    ''' </summary>
    <ComponentModel.Browsable(True), _
        ComponentModel.Editor(GetType(VectorEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Structure DynamicCloud
        Friend p_scale As Single
        Friend p_skyZBias As Single
        Friend p_skyScale As Single
        Friend p_sunFallOff As Single
        Friend p_sunSharpness As Single
        Friend p_cloudColor As Direct3D.ColorValue
        Friend p_cloudColor2 As Direct3D.ColorValue
        Friend p_skyColor As Direct3D.ColorValue
        Friend p_noiseScale As Single
        Friend p_sunColor As Direct3D.ColorValue
        Friend p_cloudSpeed As Single
        Friend p_noiseSpeed As Single
        Friend p_timescale As Single

        ' Cloud Properties
        Public Shared Function CreateDefault() As DynamicCloud
            ' The function name doubles as the return variable, so each property set below writes
            ' into the returned struct. Colors given as ColorValue go through ARGB and back, so
            ' they are stored at 8-bit precision: the sun's green of 0.82 becomes 209/255, about
            ' 0.8196.
            CreateDefault = New DynamicCloud
            CreateDefault.CloudColor = Color.FromArgb(224, 224, 224)
            CreateDefault.SunColor = Color.FromArgb((New Direct3D.ColorValue(1.0F, 0.82F, 0.44F, 1.0F)).ToArgb)
            CreateDefault.SkyColor = Color.FromArgb((New Direct3D.ColorValue(0.0F, 0.5F, 1.0F, 1.0F)).ToArgb)
            CreateDefault.CloudShade = Color.FromArgb((New Direct3D.ColorValue(0.5F, 0.5F, 0.5F, 0.9F)).ToArgb)
            CreateDefault.SunPosition = 3.5
            CreateDefault.CloudDensity = 0.2
            CreateDefault.CloudFormSpeed = 0.02
            CreateDefault.SkyBias = 0
            CreateDefault.CloudSpeed = 0.05
            CreateDefault.SunSharpness = 0.52
            CreateDefault.TimeVelocity = 1
            CreateDefault.Scale = 20
            CreateDefault.CloudScale = 4.2
        End Function

        ''' <summary>
        ''' Display names differ from the shader names they feed: Cloud Size writes p_noiseScale,
        ''' which is sent as "noiseScale".
        ''' </summary>
        <ComponentModel.DisplayName("Cloud Size")> Public Property CloudScale() As Single
            Get
                Return Me.p_noiseScale
            End Get
            Set(ByVal value As Single)
                Me.p_noiseScale = value
            End Set
        End Property

        ''' <summary>
        ''' Writes p_skyScale, sent as "skyScale"; CloudDensity, not this property, writes p_scale.
        ''' </summary>
        Public Property Scale() As Single
            Get
                Return Me.p_skyScale
            End Get
            Set(ByVal value As Single)
                Me.p_skyScale = value
            End Set
        End Property

        ''' <summary>
        ''' Writes p_skyZBias, sent to the effect as "skyZBias".
        ''' </summary>
        Public Property SkyBias() As Single
            Get
                Return Me.p_skyZBias
            End Get
            Set(ByVal value As Single)
                Me.p_skyZBias = value
            End Set
        End Property

        ''' <summary>
        ''' Converts between the GDI color and the float ColorValue on each access, so alpha is kept
        ''' but rounded to 8 bits.
        ''' </summary>
        <ComponentModel.DisplayName("Cloud Dark Shade Color")> Public Property CloudShade() As Color
            Get
                Return Color.FromArgb(p_cloudColor2.ToArgb)
            End Get
            Set(ByVal value As Color)
                p_cloudColor2 = Direct3D.ColorValue.FromColor(value)
            End Set
        End Property

        ''' <summary>
        ''' Day Time is stored as p_sunFallOff and reaches the effect as "sunFallOff"; the default
        ''' is 3.5.
        ''' </summary>
        <ComponentModel.DisplayName("Day Time")> Public Property SunPosition() As Single
            Get
                Return Me.p_sunFallOff
            End Get
            Set(ByVal value As Single)
                Me.p_sunFallOff = value
            End Set
        End Property

        ''' <summary>
        ''' Stored as p_timescale and sent as "timescale", separately from the running time that
        ''' Render passes as "time".
        ''' </summary>
        <ComponentModel.DisplayName("Time Speed")> Public Property TimeVelocity() As Single
            Get
                Return Me.p_timescale
            End Get
            Set(ByVal value As Single)
                Me.p_timescale = value
            End Set
        End Property

        <ComponentModel.DisplayName("Sky Color")> Public Property SkyColor() As Color
            Get
                Return Color.FromArgb(p_skyColor.ToArgb)
            End Get
            Set(ByVal value As Color)
                p_skyColor = Direct3D.ColorValue.FromColor(value)
            End Set
        End Property


        Public Property SunSharpness() As Single
            Get
                Return Me.p_sunSharpness
            End Get
            Set(ByVal value As Single)
                Me.p_sunSharpness = value
            End Set
        End Property

        <ComponentModel.DisplayName("Sun Fall Color")> Public Property SunColor() As Color
            Get
                Return Color.FromArgb(p_sunColor.ToArgb)
            End Get
            Set(ByVal value As Color)
                p_sunColor = Direct3D.ColorValue.FromColor(value)
            End Set
        End Property

        <ComponentModel.DisplayName("Cloud Light Shade Color")> Public Property CloudColor() As Color
            Get
                Return Color.FromArgb(p_cloudColor.ToArgb)
            End Get
            Set(ByVal value As Color)
                p_cloudColor = Direct3D.ColorValue.FromColor(value)
            End Set
        End Property
        <ComponentModel.DisplayName("Cloud Mutation Speed")> Public Property CloudFormSpeed() As Single
            Get
                Return Me.p_noiseSpeed
            End Get
            Set(ByVal value As Single)
                Me.p_noiseSpeed = value
            End Set
        End Property

        <ComponentModel.DisplayName("Cloud Movement Speed")> Public Property CloudSpeed() As Single
            Get
                Return Me.p_cloudSpeed
            End Get
            Set(ByVal value As Single)
                Me.p_cloudSpeed = value
            End Set
        End Property

        ''' <summary>
        ''' Cloud Density writes p_scale, the field sent to the effect as "scale".
        ''' </summary>
        <ComponentModel.DisplayName("Cloud Density")> Public Property CloudDensity() As Single
            Get
                Return Me.p_scale
            End Get
            Set(ByVal value As Single)
                Me.p_scale = value
            End Set
        End Property
        ''' <summary>
        ''' Returns the same fixed text for every value, so two parameter sets can't be told apart
        ''' by their string form.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return "Dynamic Sky Cloud Properties"
        End Function
    End Structure
    ''' <summary>
    ''' Create handles Low, Medium and High; Regular matches no case there, so the 20 by 20 sphere
    ''' is kept as built.
    ''' </summary>
    Public Enum MeshDetailLevel
        Low
        Regular
        Medium
        High
    End Enum
    ''' <summary>
    ''' Render calls this once per frame in place of all built-in drawing when the technique is None
    ''' or one of its aliases, and passes this dome as the argument.
    ''' </summary>
    Public Delegate Sub OwnerRenderTechnique(ByVal Sky As SkyDome)
    ' None: Use this technique if you want to define your own method to render the sky dome
    '       In this scenario you can get the InternalMesh to render it. Also all the methods used to
    '       initialize and renderthe Dynamic Spherical Clouds are on public scope in the specified
    '       place on the pipeline.
    ' DynamicSphericalClouds: Use this technique if you want to render the classic dinamic clouds sky 
    '                         look. Also change the MeshDetailLevel and DynamicCloudParamters.
    '                         Just set the date-time an off you go!!!
    ' SkyBox: Use this technique if you want to render a texture with a sky view. Mapped in a cubic shaped
    Public Enum SkyTechnique
        ''' <summary>
        ''' Aliases share values: BuildinBlueSkyDynamicClouds equals DynamicSphericalClouds, and
        ''' Texture, TexturedDome and VerticalGradientSkyWithTexture equal None. Switching between a
        ''' name and its alias therefore counts as no change in the Technique setter.
        ''' </summary>
        None
        DynamicSphericalClouds
        SkyBox
        ' The modeler's names: a textured dome is drawn with no technique.
        BuildinBlueSkyDynamicClouds = DynamicSphericalClouds
        Texture = None
        TexturedDome = None
        VerticalGradientSkyWithTexture = None
    End Enum
    ''' <summary>
    ''' Create makes a new stage 0 in both the cloud and skybox branches, but only the skybox branch
    ''' configures it and only the skybox path of Render applies it.
    ''' </summary>
    Private TextureStage As TextureStage
    ''' <summary>
    ''' Starts at Low, the enum's first value, so a dome built without setting GeometryDetailLevel
    ''' gets its faces simplified.
    ''' </summary>
    Private mymeshdetail As MeshDetailLevel
    Private BlueSkyTechniqueParam As DynamicCloud
    Friend Enabled1 As Boolean
    Friend Pos As Vector3
    Friend ROT As Vector3
    Friend SIZE As Vector3
    Friend Path As String
    Private Texture1 As Texture
    Private SkyBoxCubeTexture As CubeTexture
    ''' <summary>
    ''' True only after Create completes the cloud or skybox branch; the technique and detail
    ''' setters read it to choose between storing a value and rebuilding.
    ''' </summary>
    Friend Created1 As Boolean
    Friend InternalMesh As Geometry
    Friend name1 As String
    ''' <summary>
    ''' One field serves both techniques, so the Technique setter disposes it on a change, which
    ''' makes Create load the other effect resource.
    ''' </summary>
    Private SkyShader As Effect  'SkyBox,  SkyCloudsDinamic
    Private RenderTechnique As SkyTechnique
    Private OwnerRender As OwnerRenderTechnique

#Region " Generic "
    ' Access to the effect used to draw the dome
    Friend Property SkyEffectShader() As Effect
        Get
            Return SkyShader
        End Get
        Set(ByVal Value As Effect)
            ' Create keeps an effect set here and only creates it from the technique's resource
            ' when it is Nothing or not yet created.
            SkyShader = Value
        End Set
    End Property

    ' Set the Custom Render Delegate
    Public WriteOnly Property OwnerSkyRenderTechnique() As OwnerRenderTechnique
        Set(ByVal Value As OwnerRenderTechnique)
            ' Matters only while the technique is None; Nothing makes Render fall back to the
            ' textured dome.
            OwnerRender = Value
        End Set
    End Property

    ' Set the Render Technique to draw the dome
    Public Property Technique() As SkyTechnique
        Get
            Return RenderTechnique
        End Get
        Set(ByVal Value As SkyTechnique)
            ' Rebuilds only when the value really changes and Create has already succeeded;
            ' otherwise the value is just stored until the next Create. Example: switching a built
            ' dome from DynamicSphericalClouds to SkyBox disposes the cloud effect and Create
            ' loads the skybox effect.
            If Value <> RenderTechnique And Created1 Then
                RenderTechnique = Value
                ' The effect belongs to the old technique, so it is released before the rebuild
                If Not SkyShader Is Nothing AndAlso Not SkyShader.Disposed Then SkyShader.Dispose()
                SkyShader = Nothing
                ' Re-Create with the new value
                Create()
            Else
                RenderTechnique = Value
            End If
        End Set
    End Property
    ' Represent the tessellation level to be applied to the sphere.
    ' High: Max tessellation, very soft edges
    ' Medium tessellation
    Property GeometryDetailLevel() As MeshDetailLevel
        Get
            Return mymeshdetail
        End Get
        Set(ByVal Value As MeshDetailLevel)
            ' Unlike Technique, the effect is kept here: Create replaces the mesh and copies the
            ' current parameters into the existing effect.
            If Value <> mymeshdetail And Created1 Then
                mymeshdetail = Value
                ' Re-Create with the new value
                Create()
            Else
                mymeshdetail = Value
            End If
        End Set
    End Property
    <ComponentModel.Category("Misc")> _
    Public Property Name() As String
        Get
            Return name1
        End Get
        Set(ByVal Value As String)
            ' In VB a Nothing string compares equal to "", so both Nothing and an empty name fall
            ' back to "Sky Dome".
            If Value <> "" Then
                name1 = Value
            Else
                name1 = "Sky Dome"
            End If
        End Set
    End Property
    ''' <summary>
    ''' Reads or writes one component of the Pos vector; Position below replaces all three at once.
    ''' </summary>
    <ComponentModel.DisplayName("Position X"), ComponentModel.Category("Transformation")> Property X() As Single
        Get
            Return Pos.X
        End Get
        Set(ByVal value As Single)
            Pos.X = value
        End Set
    End Property
    <ComponentModel.DisplayName("Position Y"), ComponentModel.Category("Transformation")> Property Y() As Single
        Get
            Return Pos.Y
        End Get
        Set(ByVal value As Single)
            Pos.Y = value
        End Set
    End Property
    <ComponentModel.DisplayName("Position Z"), ComponentModel.Category("Transformation")> Property Z() As Single
        Get
            Return Pos.Z
        End Get
        Set(ByVal value As Single)
            Pos.Z = value
        End Set
    End Property
    <ComponentModel.Browsable(False)> Property Position() As Vector3
        Get
            Return Pos
        End Get
        Set(ByVal value As Vector3)
            Pos = value
        End Set
    End Property
    <ComponentModel.Browsable(False)> Property Rotation() As Vector3
        Get
            Return ROT
        End Get
        Set(ByVal value As Vector3)
            ROT = value
        End Set
    End Property
    ''' <summary>
    ''' The dome's vector scale, separate from DynamicCloud.Scale, which feeds the shader's
    ''' "skyScale".
    ''' </summary>
    <ComponentModel.Browsable(False)> Public Property Scale() As Vector3
        Get
            Return SIZE
        End Get
        Set(ByVal value As Vector3)
            SIZE = value
        End Set
    End Property
    <ComponentModel.DisplayName("Rotation X"), ComponentModel.Category("Transformation")> Property RX() As Single
        Get
            Return ROT.X
        End Get
        Set(ByVal value As Single)
            ROT.X = value
        End Set
    End Property
    <ComponentModel.DisplayName("Rotation Y"), ComponentModel.Category("Transformation")> Property RY() As Single
        Get
            Return ROT.Y
        End Get
        Set(ByVal value As Single)
            ROT.Y = value
        End Set
    End Property
    <ComponentModel.DisplayName("Rotation Z"), ComponentModel.Category("Transformation")> Property RZ() As Single
        Get
            Return ROT.Z
        End Get
        Set(ByVal value As Single)
            ROT.Z = value
        End Set
    End Property
    <ComponentModel.DisplayName("Scale X"), ComponentModel.Category("Transformation")> Property SX() As Single
        Get
            Return SIZE.X
        End Get
        Set(ByVal value As Single)
            SIZE.X = value
        End Set
    End Property
    <ComponentModel.DisplayName("Scale Y"), ComponentModel.Category("Transformation")> Property SY() As Single
        Get
            Return SIZE.Y
        End Get
        Set(ByVal value As Single)
            SIZE.Y = value
        End Set
    End Property
    <ComponentModel.DisplayName("Scale Z"), ComponentModel.Category("Transformation")> Property SZ() As Single
        Get
            Return SIZE.Z
        End Get
        Set(ByVal value As Single)
            SIZE.Z = value
        End Set
    End Property
    <ComponentModel.Category("Behavior")> Property Enabled() As Boolean
        Get
            Return Enabled1
        End Get
        Set(ByVal value As Boolean)
            Enabled1 = value
        End Set
    End Property
    ''' <summary>
    ''' A texture handed in here stops Create from loading one from TexturePath under the None
    ''' technique.
    ''' </summary>
    <ComponentModel.Browsable(False)> Property Texture() As Texture
        Get
            Return Texture1
        End Get
        Set(ByVal value As Texture)
            Texture1 = value
        End Set
    End Property
    <ComponentModel.Browsable(False)> Property SkyBoxTexture() As CubeTexture
        Get
            Return SkyBoxCubeTexture
        End Get
        Set(ByVal value As CubeTexture)
            SkyBoxCubeTexture = value
            ' Pushes the new cube texture into an effect that already exists; before that, Create
            ' binds it once both are created.
            If Not SkyShader Is Nothing Then
                If SkyShader.Created Then
                    SkyShader("cubeTexture").ParameterValue = Me.SkyBoxCubeTexture
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Create uses this path for both the plain texture and the cube texture, and checks that the
    ''' file exists before loading the cube texture.
    ''' </summary>
    <ComponentModel.Browsable(False)> Property TexturePath() As String
        Get
            Return Path
        End Get
        Set(ByVal value As String)
            Path = value
        End Set
    End Property
    <ComponentModel.Category("Blue Sky Technique"), ComponentModel.DisplayName("Blue Sky Parameters")> _
    Public Property BlueSkyTechniqueParamters() As DynamicCloud
        Get
            Return Me.BlueSkyTechniqueParam
        End Get
        Set(ByVal Value As DynamicCloud)
            Me.BlueSkyTechniqueParam = Value
            ' Values reach the effect only when it exists and the cloud technique is active;
            ' otherwise they are just stored, and Create copies them in later.
            If Not SkyShader Is Nothing Then
                If Me.Technique = SkyTechnique.DynamicSphericalClouds Then
                    SkyShader("skyColor").ParameterValue = Me.BlueSkyTechniqueParam.p_skyColor
                    SkyShader("cloudColor").ParameterValue = Me.BlueSkyTechniqueParam.p_cloudColor
                    SkyShader("sunColor").ParameterValue = Me.BlueSkyTechniqueParam.p_sunColor
                    SkyShader("sunFallOff").ParameterValue = Me.BlueSkyTechniqueParam.p_sunFallOff
                    SkyShader("sunSharpness").ParameterValue = Me.BlueSkyTechniqueParam.p_sunSharpness
                    SkyShader("cloudSpeed").ParameterValue = Me.BlueSkyTechniqueParam.p_cloudSpeed
                    SkyShader("noiseSpeed").ParameterValue = Me.BlueSkyTechniqueParam.p_noiseSpeed
                    SkyShader("skyZBias").ParameterValue = Me.BlueSkyTechniqueParam.p_skyZBias
                    SkyShader("skyScale").ParameterValue = Me.BlueSkyTechniqueParam.p_skyScale
                    SkyShader("scale").ParameterValue = Me.BlueSkyTechniqueParam.p_scale
                    SkyShader("noiseScale").ParameterValue = Me.BlueSkyTechniqueParam.p_noiseScale
                    SkyShader("timescale").ParameterValue = Me.BlueSkyTechniqueParam.p_timescale
                    SkyShader.CommitChanges()
                End If
            End If
        End Set
    End Property
#End Region

    ' Initialize de geometry and graphical resources
    Sub Create()
        Dim sphere1 As Sphere
        ' free the older internal mesh if it has been initialized
        Created1 = False
        If Not InternalMesh Is Nothing Then
            If Not InternalMesh.Disposed Then InternalMesh.Dispose()
            InternalMesh = Nothing
        End If
        ' Create and Initialize the Internal Mesh
        InternalMesh = New Geometry
        ' The base mesh is always a radius-1 sphere with 20 slices, 20 stacks and generated UVs;
        ' the detail level below then refines or simplifies it.
        sphere1 = Nothing
        sphere1.Color = Drawing.Color.Blue
        sphere1.GenerateUV = True
        sphere1.Radius = 1
        sphere1.Slices = 20
        sphere1.Stacks = 20
        InternalMesh.Create(sphere1)
        ' High subdivides N-patches by 4, Medium by 2, and Low simplifies faces.
        Select Case mymeshdetail
            Case MeshDetailLevel.High
                InternalMesh.TessellateNPatches(4)
            Case MeshDetailLevel.Low
                InternalMesh.SimplifyFaces(Direct3D.MeshFlags.DoNotClip)
            Case MeshDetailLevel.Medium
                InternalMesh.TessellateNPatches(2)
        End Select
        ' Runs after the detail step, so the normals of whichever mesh results are normalized.
        InternalMesh.NormalizeNormals()

        ' Define fog Shader, define Lighting Shader, try to not reload in memory
        ' the same shader file, instead, take advantage of the shader managing methods
        If Me.RenderTechnique = SkyTechnique.DynamicSphericalClouds Then
            'Load Shader
            If SkyShader Is Nothing Then
                ' An existing effect is reused and created from the cloud resource only if it
                ' hasn't been created yet.
                SkyShader = New Effect
                SkyShader.Create(My.Resources.DinamicCloud)
            Else
                If Not SkyShader.Created1 Then SkyShader.Create(My.Resources.DinamicCloud)
            End If
            ' Every cloud parameter is copied in on each Create, so a rebuild after a detail
            ' change keeps the current settings.
            SkyShader("skyColor").ParameterValue = Me.BlueSkyTechniqueParam.p_skyColor
            SkyShader("cloudColor").ParameterValue = Me.BlueSkyTechniqueParam.p_cloudColor
            SkyShader("sunColor").ParameterValue = Me.BlueSkyTechniqueParam.p_sunColor
            SkyShader("sunFallOff").ParameterValue = Me.BlueSkyTechniqueParam.p_sunFallOff
            SkyShader("sunSharpness").ParameterValue = Me.BlueSkyTechniqueParam.p_sunSharpness
            SkyShader("cloudSpeed").ParameterValue = Me.BlueSkyTechniqueParam.p_cloudSpeed
            SkyShader("noiseSpeed").ParameterValue = Me.BlueSkyTechniqueParam.p_noiseSpeed
            SkyShader("skyZBias").ParameterValue = Me.BlueSkyTechniqueParam.p_skyZBias
            SkyShader("skyScale").ParameterValue = Me.BlueSkyTechniqueParam.p_skyScale
            SkyShader("scale").ParameterValue = Me.BlueSkyTechniqueParam.p_scale
            SkyShader("noiseScale").ParameterValue = Me.BlueSkyTechniqueParam.p_noiseScale
            SkyShader("timescale").ParameterValue = Me.BlueSkyTechniqueParam.p_timescale
            SkyShader.CommitChanges()
            ' Stage 0 is rebuilt here but left unconfigured; Render applies a stage only for the
            ' skybox.
            Me.TextureStage = New TextureStage(0)
            Created1 = True
        ElseIf RenderTechnique = SkyTechnique.SkyBox Then
            ' Load Shader
            If SkyShader Is Nothing Then
                SkyShader = New Effect
                SkyShader.Create(My.Resources.SkyBox)
            Else
                If Not SkyShader.Created Then
                    SkyShader.Create(My.Resources.SkyBox)
                End If
            End If
            ' There are three cases: a created cube texture whose underlying texture was disposed
            ' is freed and reloaded from Path; one that was never created is replaced by a fresh
            ' load; and when there is none at all, one is loaded.
            If Not SkyBoxCubeTexture Is Nothing Then
                If SkyBoxCubeTexture.Created1 Then
                    If SkyBoxCubeTexture.Texture1.Disposed Then
                        SkyBoxCubeTexture.Free()
                        SkyBoxCubeTexture = Nothing
                        If Me.Path <> "" Then
                            Try
                                ' A missing file returns from Create with Created1 still False,
                                ' the cube texture field Nothing and the earlier texture stage in
                                ' place.
                                If IO.File.Exists(Me.Path) = False Then Exit Sub
                            Catch ex As Exception
                                Throw ex
                            End Try
                        End If
                        ' In this branch any load failure propagates to the caller.
                        Try
                            SkyBoxCubeTexture = New CubeTexture(Me.Path, 0)
                            Try
                                SkyBoxCubeTexture.Create()
                            Catch ex As TextureException
                                Throw ex
                            End Try
                        Catch ex As Exception
                            Throw
                        End Try
                    End If
                Else
                    If Path <> "" Then
                        Try
                            If IO.File.Exists(Me.Path) = False Then Exit Sub
                        Catch ex As Exception
                            Throw ex
                        End Try
                    End If
                    ' Here a TextureException rethrown by the inner handler is caught by the outer
                    ' empty handler, so Create goes on to set Created1 even when the cube texture
                    ' did not load.
                    Try
                        SkyBoxCubeTexture = New CubeTexture(Me.Path, 0)
                        Try
                            SkyBoxCubeTexture.Create()
                        Catch ex As TextureException
                            Throw ex
                        End Try
                    Catch ex As Exception
                    End Try
                End If
            Else
                ' When Path is empty the existence check is skipped and the load below is still
                ' attempted.
                If Me.Path <> "" Then
                    Try
                        If IO.File.Exists(Me.Path) = False Then Exit Sub
                    Catch ex As Exception
                        Throw ex
                    End Try
                End If
                Try
                    SkyBoxCubeTexture = New CubeTexture(Me.Path, 0)
                    Try
                        SkyBoxCubeTexture.Create()
                    Catch ex As TextureException
                        Throw ex
                    End Try
                Catch ex As Exception
                End Try
            End If
            ' The cube texture is bound only when both it and the effect were created, so after a
            ' failed load the effect's cubeTexture parameter keeps its earlier value.
            If Not SkyBoxCubeTexture Is Nothing AndAlso Not SkyShader Is Nothing Then
                If SkyBoxCubeTexture.Created AndAlso SkyShader.Created Then
                    SkyShader("cubeTexture").ParameterValue = Me.SkyBoxCubeTexture
                End If
            End If
            ' Stage 0 takes both color and alpha straight from the texture, ignoring vertex color
            ' and lighting.
            Me.TextureStage = New TextureStage(0)
            Me.TextureStage.AlphaArgument1 = Direct3D.TextureArgument.TextureColor
            Me.TextureStage.AlphaOperation = Direct3D.TextureOperation.SelectArg1
            Me.TextureStage.ColorArgument1 = Direct3D.TextureArgument.TextureColor
            Me.TextureStage.ColorOperation = Direct3D.TextureOperation.SelectArg1
            Created1 = True
        ElseIf RenderTechnique = SkyTechnique.None AndAlso Texture1 Is Nothing AndAlso Me.Path <> "" Then
            ' A textured dome: the picture at Path, unless a texture was handed in (as a scene file
            ' hands in its own).
            Texture1 = Nimbus.Texture.CreateNewTexture(Me.Path)
            ' The texture is created only if the loader returned one not yet created. This branch
            ' never sets Created1, so under None, later technique or detail changes are only
            ' stored.
            If Not Texture1.Created Then Texture1.Create()
        End If
    End Sub
    Private tmacum As Double
    ' Renders The Sky Drawing Buffers
    Sub Render(ByVal ElapsedTime As Double)
        Dim OldCulling As Direct3D.Cull
        ' The running time wraps: with tmacum at 119.99 and a frame of 0.02, the sum 120.01
        ' reaches 120 and is reset to 0.02, so the time given to the shader stays below 120 plus
        ' one frame.
        tmacum += ElapsedTime
        If tmacum >= 120 Then tmacum = ElapsedTime
        ' no technique: use the custom renderer
        If RenderTechnique = SkyTechnique.None Then
            ' With no delegate set, the dome is drawn with its texture, seen from inside, so nothing
            ' is culled.
            If Not OwnerRender Is Nothing Then
                ' The delegate replaces all built-in drawing, including the textured fallback.
                OwnerRender.Invoke(Me)
            ElseIf Texture1 IsNot Nothing AndAlso Texture1.Created Then
                OldCulling = CoreReference.CullMode
                ' Culling is switched off for this draw only, and the saved mode is restored right
                ' after.
                CoreReference.CullMode = Direct3D.Cull.None
                CoreReference.World = Matrix.Identity
                Texture1.Render()
                InternalMesh.WriteOnlyMesh.DrawSubset(0)
                CoreReference.CullMode = OldCulling
            End If
            ' blue sky technique
        ElseIf Me.RenderTechnique = SkyTechnique.DynamicSphericalClouds Then
            OldCulling = CoreReference.CullMode
            ' Fog is switched off while the sky draws and is afterwards set from
            ' StrongInternals.FogEnabled, not from the value it had before.
            CoreReference.RenderManager.FogEnabled = False
            ' The wrapped time drives the cloud animation; the world matrix is reset to identity
            ' so the unit sphere is drawn around the origin.
            SkyShader.SetEffectParameter("time", CSng(tmacum))
            CoreReference.World = Matrix.Identity
            SkyShader.Begin(Direct3D.FX.None)
            SkyShader.BeginPass(0, True)
            InternalMesh.WriteOnlyMesh.DrawSubset(0)
            SkyShader.EndPass()
            SkyShader.End()
            ' The cull mode saved before the pass is written back, so the caller's mode is in
            ' force again after the effect has run.
            CoreReference.CullMode = OldCulling
            CoreReference.RenderManager.FogEnabled = StrongInternals.FogEnabled
        ElseIf RenderTechnique = SkyTechnique.SkyBox Then
            OldCulling = CoreReference.CullMode
            CoreReference.RenderManager.FogEnabled = False
            CoreReference.World = Matrix.Identity
            ' Applies the pass-through texture stage built in Create before the effect begins,
            ' then draws the whole mesh as subset 0 in pass 0.
            Me.TextureStage.ApplyStage()
            SkyShader.Begin(Direct3D.FX.None)
            SkyShader.BeginPass(0, True)
            InternalMesh.WriteOnlyMesh.DrawSubset(0)
            SkyShader.EndPass()
            SkyShader.End()
            CoreReference.CullMode = OldCulling
            ' Fog is restored from StrongInternals.FogEnabled, the same way as in the cloud path.
            CoreReference.RenderManager.FogEnabled = StrongInternals.FogEnabled

        End If
    End Sub
    ' Releases only the Internal Mesh
    Sub Free()
        ' Only the mesh is released; the textures and effect stay, and Created1 is not cleared.
        Me.InternalMesh.Dispose()
    End Sub
    ' Dispose the entire object
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ''' <summary>
    ''' Becomes True after the first Dispose call and stays True.
    ''' </summary>
    Public ReadOnly Property Disposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property
    ''' <summary>
    ''' Each texture and effect release is wrapped so that a failure there still clears its field
    ''' and lets the next release run; the cube texture is released with Free rather than Dispose.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                InternalMesh.Dispose()
                If Not Me.Texture1 Is Nothing Then
                    Try
                        If Not Me.Texture1.Disposed Then Me.Texture1.Dispose()
                    Catch ex As Exception
                    Finally
                        Me.Texture1 = Nothing
                    End Try
                End If
                If Not Me.SkyBoxCubeTexture Is Nothing Then
                    Try
                        Me.SkyBoxCubeTexture.Free()
                    Catch ex As Exception
                    Finally
                        Me.SkyBoxCubeTexture = Nothing
                    End Try
                End If
                If Not Me.SkyShader Is Nothing Then
                    Try
                        If Not Me.SkyShader.Disposed Then Me.SkyShader.Dispose()
                    Catch ex As Exception
                    Finally
                        Me.SkyShader = Nothing
                    End Try
                End If
            End If
        End If
        ' Set even when disposing is False, so any later call skips all releases.
        Me.disposedValue = True
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Finalization is suppressed because the resources were already released by the call
        ' above.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
