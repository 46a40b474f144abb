' Holds sun, sky and cloud settings in Friend backing fields behind public properties that convert
' between the stored DirectX types and the exposed Color and vector types. Setters clamp or
' replace out-of-range input instead of throwing, and most of them set Created. A value made with
' New starts with every field zeroed and Created False. The Default constants are not applied
' automatically.
Imports Microsoft.DirectX.Direct3D

Public Structure SkyParameters
    ''' <summary>
    ''' The sun position is kept as a four-component DirectX vector, and SunPosition converts to and
    ''' from it on every get and set.
    ''' </summary>
    Friend SunPosition1 As Microsoft.DirectX.Vector4
    Friend SunSize1 As Single
    Friend SunColor1 As ColorValue
    Friend SkyPosition1 As Microsoft.DirectX.Vector3
    Friend SkyColor1 As ColorValue
    Friend SkySize1 As Single
    Friend CloudsSpeed1 As Single
    Friend CloudsFade1 As Single
    Friend CloudDensity1 As Single
    Friend Cloudthickness1 As Single
    ''' <summary>
    ''' Every property setter except SunSize's sets this to True, and nothing in this structure
    ''' resets it.
    ''' </summary>
    Friend Created As Boolean
    Friend CastOnObjects As Boolean
    Friend Camera As Camera
    ''' <summary>
    ''' AttachCamera keeps this in step with Camera: it is True exactly when a non-Nothing camera
    ''' was assigned.
    ''' </summary>
    Friend attachedtoCamera As Boolean
    Friend ProceduralTextureSize As ProceduralTextureSize

    Public Shared ReadOnly DefaultSunPosition As Vector3
    Public Shared ReadOnly DefaultSunColor As Color
    Public Shared ReadOnly DefaultSkyPosition As Vector3
    Public Shared ReadOnly DefaultSkyColor As Color
    Public Shared ReadOnly DefaultSkySize As Single
    Public Shared ReadOnly DefaultCloudsSpeed As Single
    Friend Const DefaultCloudsFadeSpeed As Single = 0.001F
    Friend Const DefaultCloudDensity As Single = 4.5
    Friend Const DefaultCloudThickness As Single = 0.8
    Friend Const DefaultSunSize As Single = 0.4
    Public Const DefaultCloudMapSize As ProceduralTextureSize = Nimbus.ProceduralTextureSize.Size256x256


    Public Property SunPosition() As Vector3
        Get
            Return CType(SunPosition1, Vector3)
        End Get
        Set(ByVal value As Vector3)
            SunPosition1 = CType(value, Microsoft.DirectX.Vector4)
            Created = True
        End Set
    End Property
    Public Property SunColor() As Color
        Get
            ' The color round-trips through ToArgb, so each channel comes back quantized to 8 bits
            ' rather than as the exact stored float.
            Return Color.FromArgb(SunColor1.ToArgb)
        End Get
        Set(ByVal value As Color)
            SunColor1 = ColorValue.FromColor(value)
            Created = True
        End Set
    End Property
    Public Property SunSize() As Single
        Get
            Return SunSize1
        End Get
        Set(ByVal value As Single)
            ' Negative sizes are ignored and the previous value stays.
            If value < 0 Then Exit Property
            SunSize1 = value
        End Set
    End Property

    Public Property SkyPosition() As Vector3
        Get
            Return CType(SkyPosition1, Vector3)
        End Get
        Set(ByVal value As Vector3)
            SkyPosition1 = value
            Created = True
        End Set
    End Property
    Public Property AttachCamera() As Camera
        Get
            Return Camera
        End Get
        Set(ByVal value As Camera)
            Camera = value
            If value Is Nothing Then attachedtoCamera = False Else attachedtoCamera = True
            Created = True
        End Set
    End Property
    Public Property SkyColor() As Color
        Get
            Return Color.FromArgb(SkyColor1.ToArgb)
        End Get
        Set(ByVal value As Color)
            SkyColor1 = ColorValue.FromColor(value)
            Created = True
        End Set
    End Property
    Public Property SkySize() As Single
        Get
            Return SkySize1
        End Get
        Set(ByVal value As Single)
            ' The floor is 1: for example, 0.25 is stored as 1, while 3 is kept.
            If value < 1 Then SkySize1 = 1 Else SkySize1 = value
            Created = True
        End Set
    End Property


    Public Property CloudSpeed() As Single
        Get
            Return CloudsSpeed1
        End Get
        Set(ByVal value As Single)
            ' Anything under 0.001 becomes DefaultCloudsFadeSpeed, which is also 0.001, so 0 or -5
            ' both store 0.001.
            If value < 0.001 Then CloudsSpeed1 = DefaultCloudsFadeSpeed Else CloudsSpeed1 = value
            Created = True

        End Set
    End Property
    Public Property CloudFadeSpeed() As Single
        Get
            Return CloudsFade1
        End Get
        Set(ByVal value As Single)
            If value < 0.001 Then CloudsFade1 = DefaultCloudsFadeSpeed Else CloudsFade1 = value
            Created = True
        End Set
    End Property
    Public Property CloudsDensity() As Single
        Get
            Return CloudDensity1
        End Get
        Set(ByVal value As Single)
            ' The minimum density is 1, so 0.5 is stored as 1.
            If value < 1 Then CloudDensity1 = 1 Else CloudDensity1 = value
            Created = True
        End Set
    End Property

    Public Property CloudThickness() As Single
        Get
            Return Cloudthickness1
        End Get
        Set(ByVal value As Single)
            ' Clamps into the range 0.01 to 1: 0 gives 0.01, 1.7 gives 1, and 0.4 stays.
            If value < 0.01F Then
                Cloudthickness1 = 0.01F
            ElseIf value > 1 Then
                Cloudthickness1 = 1
            Else
                Cloudthickness1 = value
            End If
            Created = True
        End Set
    End Property

End Structure
