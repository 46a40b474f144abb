#Region "Enumerations"
Public Enum AnnotationType
    None = 0
    UIAnnotations = 1
    HLSLVirtualMachineTextureCreationAnnotations = 2
    LoadTextureResource = 3
    BoundToObject = 4
End Enum

Public Enum AnnotationValueType
    None = 0
    StandardObjectsBoundingAnnotationValues = 1
    UIStandardValues = 2
    UINimbusStandardValues = 3
    ResourceType = 4
End Enum

Public Enum CameraTag
    NoTag = 0
    LeftCamera = 1
    RightCamera = 2
    FrontCamera = 3
    BackCamera = 4
    TopCamera = 5
    BottomCamera = 6
    ''' <summary>
    ''' A camera that moves only in the plane it looks at, as the UV editor's.
    ''' </summary>
    Limit2DMovement = 7
    ' The modeler's names: each view by its side, and by the plane its camera moves in.
    Top = TopCamera
    Bottom = BottomCamera
    Left = LeftCamera
    Right = RightCamera
    Front = FrontCamera
    Back = BackCamera
    X_Z = TopCamera
    Z_X = BottomCamera
    Y_Z = LeftCamera
    Z_Y = RightCamera
    X_Y = FrontCamera
    Y_X = BackCamera
End Enum

Public Enum CameraType
    BaseCamera = 0
    FirstPerson = 1
    TrackBall = 2
    Chase = 3
    ConstrainedCamera = 4
    ' The modeler's names for the types above, and for cameras that take no input, which no
    ' engine camera is.
    Custom = BaseCamera
    FirstPersonCamera = FirstPerson
    TrackBallCamera = TrackBall
    Constrained = ConstrainedCamera
    CustomConstrained = ConstrainedCamera
    TopDown = ConstrainedCamera
    None = -1
    [Static] = 5
    StaticCamera = [Static]
    RunTimeCamera = 6
End Enum

''' <summary>
''' X, Y and Z are single bits, but XYZ is 16, not X Or Y Or Z (which is 7), so XYZ has to be
''' tested on its own.
''' </summary>
Public Enum CartesianCoordinateAxis
    None = 0
    X = 1
    Y = 2
    Z = 4
    XYZ = 16
    ' The modeler's names for the axes above; free movement is on all three.
    XAxis = X
    YAxis = Y
    ZAxis = Z
    XYZAxis = XYZ
    TransformX = X
    TransformY = Y
    TransformZ = Z
    TransformFree = XYZ
    Free = XYZ
End Enum

''' <summary>
''' The values are sequential, not bits: X Or Y gives 3, which is Z, not XY.
''' </summary>
Public Enum CollisionInformation
    NoCollision = 0
    X = 1
    Y = 2
    Z = 3
    XY = 4
    XZ = 5
    YZ = 6
    XYZ = 7
End Enum

Public Enum CollisionMode
    None = 0
    BoundingSphere = 1
    BoundingBox = 2
    AlignedBoundingBox = 3
    RagDollBoundingBox = 4
    Poligon = 5
    Automatic = 6
End Enum

''' <summary>
''' Although marked Flags, the values are sequential, so Or-ing members yields other members:
''' PerformanceLowResolution Or SoftwareHighResolution is 3, which is PerformanceHighResolution.
''' </summary>
<Flags()> _
Public Enum CoreCreationType
    SoftwareLowResolution = 0
    SoftwareHighResolution = 1
    PerformanceLowResolution = 2
    PerformanceHighResolution = 3
    PureDeviceLowResolution = 4
    PureDeviceHighResolution = 5
    CurrentDisplayMode = 6
End Enum

''' <summary>
''' No member is 0, so an unassigned DeviceCategory has no name.
''' </summary>
Public Enum DeviceCategory
    Hardware = 1
    Direct3DEmulation = 2
End Enum

Public Enum FogType
    None = 0
    VertexFog = 1
    PixelFog = 2
End Enum

Public Enum GradientDirection
    Left_Right = 0
    Right_Left = 1
    Up_Bottom = 2
    Bottom_Up = 3
    ' The modeler's names: Horizontal and Down for the first and third, and a gradient from the
    ' centre out.
    Horizontal = Left_Right
    Down = Up_Bottom
    CenterToOuter = 4
End Enum
''' <summary>
''' What Effect.BeginPass returns: Rendered when the caller draws the pass, Skiped when the pass
''' script already drew the buffer and only EndPass is left.
''' </summary>
Public Enum EffectPassResult
    Skiped = -2
    Rendered = -1
End Enum

''' <summary>
''' The stage a geometry reports through its Loading event while it is being created.
''' </summary>
Public Enum LoadingEventArgs
    Creating = 0
    CreatingBoundingSphere = 1
    CreatingBoundingBox = 2
End Enum

''' <summary>
''' How an effect parameter's matrix is sent: as it is, inverted, transposed, or both.
''' </summary>
Public Enum MatrixMethods
    None = 0
    Invert = 1
    Transpose = 2
    InvertTranspose = 3
End Enum

Public Enum MeshType
    Mesh = 0
    PatchMesh = 1
    ProgressiveMesh = 2
End Enum

''' <summary>
''' When a UIRender paints: on every invalidation, in a real-time loop, or only when its owner
''' paints it.
''' </summary>
Public Enum PaintMode
    OnWMPaint = 0
    RealTime_30_FPS = 1
    RealTime_60_FPS = 2
    Selective = 3
    NimbusPaintMode = 4
End Enum

''' <summary>
''' The scene object an effect parameter is bound to by its semantic.
''' </summary>
Public Enum ParameterObjectType
    None = 0
    Camera = 1
    DLight = 2
    PLight = 3
    SLight = 4
    Material = 5
    Ambient = 6
End Enum

''' <summary>
''' The group of a semantic, as NimbusEffectSemantics.ValidateSemantic returns it.
''' </summary>
Public Enum ParameterSemanticType
    None = 0
    Transformation = 1
    Time = 2
    Texture = 3
    [Object] = 4
    [Global] = 5
    ' The creation panel's name for the effect's header (STANDARDSGLOBAL), where it reads the
    ' effect's name and tab.
    Include = [Global]
End Enum

Public Enum ProceduralTextureSize
    Size256x256 = 256
End Enum

Public Enum RestrictRotation
    None = 0
End Enum

''' <summary>
''' The fill and shade modes Core.ShadingMode sets on the device. The modeler saves the number
''' in its settings and casts it back at start: 0 Gouraud, 1 wire frame, 2 points, 5 flat.
''' </summary>
Public Enum ShadingMode
    [Default] = 0
    SmoothWireFrame = 1
    SmoothPoint = 2
    FlatWireFrame = 3
    FlatPoint = 4
    FlatSolid = 5
    ''' <summary>
    ''' Leaves the device's fill and shade modes as they are.
    ''' </summary>
    NoUserShading = 6
    ' The modeler's names for the modes above.
    Gouraud = [Default]
    GouraudSolid = [Default]
    GourandShadedSolid = [Default]
    Solid = [Default]
    Flat = FlatSolid
    FlatShadedSolid = FlatSolid
    WireFrame = SmoothWireFrame
    GouraudWireFrame = SmoothWireFrame
    Point = SmoothPoint
    Points = SmoothPoint
End Enum

Public Enum TerrainType
    HeightMap = 0
    Fractal = 1
End Enum

''' <summary>
''' The kind of texture a TextureHandle stands for. A handle that was never registered, or whose
''' texture was unloaded, is Disposed (Noresource); Texture, VolumeTexture and TextureCube are the
''' modeler's names.
''' </summary>
Public Enum TextureType
    Disposed = 0
    Texture2D = 1
    Texture3D = 2
    CubeTexture = 3
    NotATexture = 4
    Noresource = Disposed
    Texture = Texture2D
    VolumeTexture = Texture3D
    TextureCube = CubeTexture
End Enum

''' <summary>
''' The generators of TextureGenerator.GenerateTexture and GenerateVolume.
''' </summary>
Public Enum TextureGeneratorAttributes
    SolidColor = 0
    Spot = 1
    Noise = 2
    Turbulence = 3
    TilableNoise = 4
    TilableTurbulence = 5
    ' The modeler's names for the generators above.
    Solid = SolidColor
    EdgesAll = SolidColor
    EncludeSinAndPerlin = Spot
    None = Noise
    Tileable = TilableNoise
    HighResturbulence = TilableTurbulence
End Enum

''' <summary>
''' Where Material.SetTransparencySource takes the alpha from. UseAmbientColor and
''' UseDiffuseMapAlpha are the modeler's names for Material and Texture.
''' </summary>
Public Enum TransparencySource
    Material = 0
    Texture = 1
    Vertices = 2
    UseAmbientColor = Material
    UseDiffuseMapAlpha = Texture
End Enum

''' <summary>
''' The texture coordinates a Wrap render state wraps (D3DWRAPCOORD values).
''' </summary>
<Flags()> _
Public Enum WrapCoordinates
    Disabled = 0
    U = 1
End Enum
#End Region
