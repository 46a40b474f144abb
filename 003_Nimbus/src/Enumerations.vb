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
End Enum

Public Enum CameraType
    BaseCamera = 0
    FirstPerson = 1
    TrackBall = 2
    Chase = 3
    ConstrainedCamera = 4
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
End Enum
#End Region
