' Stand-in for Managed DirectX 9: the Direct3D enumerations of the device area, with the D3D9 numeric values.
' A few members carry a second name that this program's code calls (noted beside them).
Namespace Microsoft.DirectX.Direct3D

    <Flags()> Public Enum VertexFormats
        None = 0
        Position = &H2
        Transformed = &H4
        PositionBlend1 = &H6
        PositionBlend2 = &H8
        PositionBlend3 = &HA
        PositionBlend4 = &HC
        PositionBlend5 = &HE
        PositionW = &H4002
        PositionMask = &H400E
        Normal = &H10
        PositionNormal = &H12
        PointSize = &H20
        Diffuse = &H40
        Specular = &H80
        TextureCountMask = &HF00
        TextureCountShift = 8
        Texture0 = 0
        Texture1 = &H100
        Texture2 = &H200
        Texture3 = &H300
        Texture4 = &H400
        Texture5 = &H500
        Texture6 = &H600
        Texture7 = &H700
        Texture8 = &H800
        LastBetaUByte4 = &H1000
        LastBetaD3DColor = &H8000
    End Enum

    Public Enum PrimitiveType
        PointList = 1
        LineList = 2
        LineStrip = 3
        TriangleList = 4
        TriangleStrip = 5
        TriangleFan = 6
    End Enum

    ''' <summary>
    ''' D3D9 also defines YUV FourCC formats such as UYVY and YUY2, which have no members here.
    ''' Casting their codes from Integer still gives a Format value, but the value has no name.
    ''' </summary>
    Public Enum Format
        Unknown = 0
        R8G8B8 = 20
        A8R8G8B8 = 21
        X8R8G8B8 = 22
        R5G6B5 = 23
        X1R5G5B5 = 24
        A1R5G5B5 = 25
        A4R4G4B4 = 26
        R3G3B2 = 27
        A8 = 28
        A8R3G3B2 = 29
        X4R4G4B4 = 30
        A2B10G10R10 = 31
        A8B8G8R8 = 32
        X8B8G8R8 = 33
        G16R16 = 34
        A2R10G10B10 = 35
        A16B16G16R16 = 36
        A8P8 = 40
        P8 = 41
        L8 = 50
        A8L8 = 51
        A4L4 = 52
        V8U8 = 60
        L6V5U5 = 61
        X8L8V8U8 = 62
        Q8W8V8U8 = 63
        V16U16 = 64
        A2W10V10U10 = 67
        D16Lockable = 70
        D32 = 71
        D15S1 = 73
        D24S8 = 75
        D24X8 = 77
        D24X4S4 = 79
        D16 = 80
        L16 = 81
        D32SingleLockable = 82
        D24SingleS8 = 83
        VertexData = 100
        Index16 = 101
        Index32 = 102
        Q16W16V16U16 = 110
        R16F = 111
        G16R16F = 112
        A16B16G16R16F = 113
        R32F = 114
        G32R32F = 115
        A32B32G32R32F = 116
        CxV8U8 = 117
        Dxt1 = &H31545844
        Dxt2 = &H32545844
        Dxt3 = &H33545844
        Dxt4 = &H34545844
        Dxt5 = &H35545844
    End Enum

    Public Enum DepthFormat
        Unknown = 0
        D16Lockable = 70
        D32 = 71
        D15S1 = 73
        D24S8 = 75
        D24X8 = 77
        D24X4S4 = 79
        D16 = 80
        L16 = 81
        D32SingleLockable = 82
        D24SingleS8 = 83
    End Enum

    <Flags()> Public Enum Usage
        None = 0
        RenderTarget = &H1
        DepthStencil = &H2
        [WriteOnly] = &H8
        SoftwareProcessing = &H10
        DoNotClip = &H20
        Points = &H40
        RTPatches = &H80
        NPatches = &H100
        Dynamic = &H200
        AutoGenerateMipMap = &H400
        DisplacementMap = &H4000
        QueryLegacyBumpMap = &H8000
        QuerySrgbRead = &H10000
        QueryFilter = &H20000
        QuerySrgbWrite = &H40000
        QueryPostPixelShaderBlending = &H80000
        QueryVertexTexture = &H100000
    End Enum

    Public Enum Pool
        [Default] = 0
        Managed = 1
        SystemMemory = 2
        Scratch = 3
    End Enum

    <Flags()> Public Enum LockFlags
        None = 0
        [ReadOnly] = &H10
        NoSystemLock = &H800
        NoOverwrite = &H1000
        Discard = &H2000
        DoNotWait = &H4000
        NoDirtyUpdate = &H8000
    End Enum

    Public Enum MultiSampleType
        None = 0
        NonMaskable = 1
        TwoSamples = 2
        ThreeSamples = 3
        FourSamples = 4
        FiveSamples = 5
        SixSamples = 6
        SevenSamples = 7
        EightSamples = 8
        NineSamples = 9
        TenSamples = 10
        ElevenSamples = 11
        TwelveSamples = 12
        ThirteenSamples = 13
        FourteenSamples = 14
        FifteenSamples = 15
        SixteenSamples = 16
    End Enum

    Public Enum DeviceType
        Hardware = 1
        Reference = 2
        Software = 3
        NullReference = 4
    End Enum

    <Flags()> Public Enum CreateFlags
        FpuPreserve = &H2
        MultiThreaded = &H4
        PureDevice = &H10
        SoftwareVertexProcessing = &H20
        HardwareVertexProcessing = &H40
        MixedVertexProcessing = &H80
        DisableDriverManagement = &H100
        AdapterGroupDevice = &H200
    End Enum

    <Flags()> Public Enum ClearFlags
        Target = 1
        ZBuffer = 2
        Stencil = 4
    End Enum

    Public Enum Cull
        None = 1
        Clockwise = 2
        CounterClockwise = 3
    End Enum

    Public Enum FillMode
        Point = 1
        WireFrame = 2
        Solid = 3
    End Enum

    Public Enum ShadeMode
        Flat = 1
        Gouraud = 2
        Phong = 3
    End Enum

    Public Enum Blend
        Zero = 1
        One = 2
        SourceColor = 3
        InvSourceColor = 4
        SourceAlpha = 5
        InvSourceAlpha = 6
        DestinationAlpha = 7
        InvDestinationAlpha = 8
        DestinationColor = 9
        InvDestinationColor = 10
        SourceAlphaSat = 11
        BothSourceAlpha = 12
        BothInvSourceAlpha = 13
        BlendFactor = 14
        InvBlendFactor = 15
    End Enum

    Public Enum BlendOperation
        Add = 1
        Subtract = 2
        RevSubtract = 3
        Min = 4
        Max = 5
    End Enum

    Public Enum Compare
        Never = 1
        Less = 2
        Equal = 3
        LessEqual = 4
        Greater = 5
        NotEqual = 6
        GreaterEqual = 7
        Always = 8
    End Enum

    Public Enum StencilOperation
        Keep = 1
        Zero = 2
        Replace = 3
        IncrementSaturation = 4
        DecrementSaturation = 5
        Invert = 6
        Increment = 7
        Decrement = 8
    End Enum

    Public Enum TextureFilter
        None = 0
        Point = 1
        Linear = 2
        Anisotropic = 3
        PyramidalQuad = 6
        GaussianQuad = 7
    End Enum

    Public Enum TextureAddress
        Wrap = 1
        Mirror = 2
        Clamp = 3
        Border = 4
        MirrorOnce = 5
    End Enum

    Public Enum TextureOperation
        Disable = 1
        SelectArg1 = 2
        SelectArg2 = 3
        Modulate = 4
        Modulate2X = 5
        Modulate4X = 6
        Add = 7
        AddSigned = 8
        AddSigned2X = 9
        Subtract = 10
        AddSmooth = 11
        BlendDiffuseAlpha = 12
        BlendTextureAlpha = 13
        BlendFactorAlpha = 14
        BlendTextureAlphaPM = 15
        BlendCurrentAlpha = 16
        PreModulate = 17
        ModulateAlphaAddColor = 18
        ModulateColorAddAlpha = 19
        ModulateInvAlphaAddColor = 20
        ModulateInvColorAddAlpha = 21
        BumpEnvironmentMap = 22
        BumpEnvironmentMapLuminance = 23
        DotProduct3 = 24
        MultiplyAdd = 25
        Lerp = 26
    End Enum

    Public Enum TextureArgument
        Diffuse = 0
        Current = 1
        TextureColor = 2
        TFactor = 3
        Specular = 4
        Temp = 5
        Constant = 6
        SelectMask = 15
        Complement = &H10
        AlphaReplicate = &H20
    End Enum

    Public Enum ColorSource
        Material = 0
        Color1 = 1
        Color2 = 2
    End Enum

    Public Enum FogMode
        None = 0
        Exp = 1
        Exp2 = 2
        Linear = 3
    End Enum

    Public Enum VertexBlend
        Disable = 0
        OneWeights = 1
        TwoWeights = 2
        ThreeWeights = 3
        Tweening = 255
        ZeroWeights = 256
    End Enum

    <Flags()> Public Enum ColorWriteEnable
        Red = 1
        Green = 2
        Blue = 4
        Alpha = 8
        RedGreenBlue = 7
        RedGreenBlueAlpha = 15
    End Enum

    <Flags()> Public Enum WrapCoordinates
        Zero = 1
        One = 2
        Two = 4
        Three = 8
    End Enum

    Public Enum TextureTransform
        Disable = 0
        Count1 = 1
        Count2 = 2
        Count3 = 3
        Count4 = 4
        Projected = 256
    End Enum

    Public Enum TextureCoordinateIndex
        PassThru = 0
        CameraSpaceNormal = &H10000
        CameraSpacePosition = &H20000
        CameraSpaceReflectionVector = &H30000
        SphereMap = &H40000
    End Enum

    Public Enum LightType
        Point = 1
        Spot = 2
        Directional = 3
    End Enum

    Public Enum DeclarationType
        Float1 = 0
        Float2 = 1
        Float3 = 2
        Float4 = 3
        Color = 4
        Ubyte4 = 5
        Short2 = 6
        Short4 = 7
        Ubyte4N = 8
        Short2N = 9
        Short4N = 10
        UShort2N = 11
        UShort4N = 12
        UDec3 = 13
        Dec3N = 14
        Float16Two = 15
        Float16Four = 16
        Unused = 17
    End Enum

    Public Enum DeclarationMethod
        [Default] = 0
        PartialU = 1
        PartialV = 2
        CrossUV = 3
        UV = 4
        Lookup = 5
        LookupPresampled = 6
    End Enum

    Public Enum DeclarationUsage
        Position = 0
        BlendWeight = 1
        BlendIndices = 2
        Normal = 3
        PointSize = 4
        TextureCoordinate = 5
        Tangent = 6
        BiNormal = 7
        TessellateFactor = 8
        PositionTransformed = 9
        Color = 10
        Fog = 11
        Depth = 12
        Sample = 13
    End Enum

    Public Enum RenderStates
        ZEnable = 7
        FillMode = 8
        ShadeMode = 9
        ZBufferWriteEnable = 14
        AlphaTestEnable = 15
        LastPixel = 16
        SourceBlend = 19
        DestinationBlend = 20
        CullMode = 22
        ZBufferFunction = 23
        ReferenceAlpha = 24
        AlphaFunction = 25
        DitherEnable = 26
        AlphaBlendEnable = 27
        FogEnable = 28
        SpecularEnable = 29
        FogColor = 34
        FogTableMode = 35
        FogStart = 36
        FogEnd = 37
        FogDensity = 38
        RangeFogEnable = 48
        StencilEnable = 52
        StencilFail = 53
        StencilZBufferFail = 54
        StencilPass = 55
        StencilFunction = 56
        ReferenceStencil = 57
        StencilMask = 58
        StencilWriteMask = 59
        TextureFactor = 60
        Wrap0 = 128
        Wrap1 = 129
        Wrap2 = 130
        Wrap3 = 131
        Wrap4 = 132
        Wrap5 = 133
        Wrap6 = 134
        Wrap7 = 135
        Clipping = 136
        Lighting = 137
        Ambient = 139
        FogVertexMode = 140
        ColorVertex = 141
        LocalViewer = 142
        NormalizeNormals = 143
        DiffuseMaterialSource = 145
        SpecularMaterialSource = 146
        AmbientMaterialSource = 147
        EmissiveMaterialSource = 148
        VertexBlend = 151
        ClipPlaneEnable = 152
        PointSize = 154
        PointSizeMin = 155
        PointSpriteEnable = 156
        PointScaleEnable = 157
        PointScaleA = 158
        PointScaleB = 159
        PointScaleC = 160
        MultisampleAntialias = 161
        MultisampleMask = 162
        PatchEdgeStyle = 163
        PointSizeMax = 166
        IndexedVertexBlendEnable = 167
        ColorWriteEnable = 168
        TweenFactor = 170
        BlendOperation = 171
        PositionDegree = 172
        NormalDegree = 173
        ScissorTestEnable = 174
        SlopeScaleDepthBias = 175
        AntiAliasedLineEnable = 176
        MinTessellationLevel = 178
        MaxTessellationLevel = 179
        EnableAdaptiveTessellation = 184
        TwoSidedStencilMode = 185
        CounterClockwiseStencilFail = 186
        CounterClockwiseStencilZBufferFail = 187
        CounterClockwiseStencilPass = 188
        CounterClockwiseStencilFunction = 189
        ColorWriteEnable1 = 190
        ColorWriteEnable2 = 191
        ColorWriteEnable3 = 192
        BlendFactor = 193
        SrgbWriteEnable = 194
        DepthBias = 195
        Wrap8 = 198
        Wrap9 = 199
        Wrap10 = 200
        Wrap11 = 201
        Wrap12 = 202
        Wrap13 = 203
        Wrap14 = 204
        Wrap15 = 205
        SeparateAlphaBlendEnabled = 206
        SourceBlendAlpha = 207
        DestinationBlendAlpha = 208
        BlendOperationAlpha = 209
    End Enum

    Public Enum TextureStageStates
        ColorOperation = 1
        ColorArgument1 = 2
        ColorArgument2 = 3
        AlphaOperation = 4
        AlphaArgument1 = 5
        AlphaArgument2 = 6
        BumpEnvironmentMaterial00 = 7
        BumpEnvironmentMaterial01 = 8
        BumpEnvironmentMaterial10 = 9
        BumpEnvironmentMaterial11 = 10
        TexCoordIndex = 11
        BumpEnvironmentLuminanceScale = 22
        BumpEnvironmentLuminanceOffset = 23
        TextureTransform = 24
        ColorArgument0 = 26
        AlphaArgument0 = 27
        ResultArgument = 28
        ConstantColor = 32
    End Enum

    Public Enum SamplerStageStates
        AddressU = 1
        AddressV = 2
        AddressW = 3
        BorderColor = 4
        MagFilter = 5
        MinFilter = 6
        MipFilter = 7
        MipMapLevelOfDetailBias = 8
        MaxMipLevel = 9
        MaxAnisotropy = 10
        SrgbTexture = 11
        ElementIndex = 12
        DMapOffset = 13
    End Enum

    ''' <summary>
    ''' The only non-negative code here is Success at zero. D3D9 also defines a positive success
    ''' status for when automatic mipmap generation is not available, and that status has no member
    ''' here.
    ''' </summary>
    Public Enum ResultCode
        Success = 0
        WrongTextureFormat = -2005530600
        UnsupportedColorOperation = -2005530599
        UnsupportedColorArgument = -2005530598
        UnsupportedAlphaOperation = -2005530597
        UnsupportedAlphaArgument = -2005530596
        TooManyOperations = -2005530595
        ConflictingTextureFilter = -2005530594
        UnsupportedFactorValue = -2005530593
        ConflictingRenderState = -2005530591
        UnsupportedTextureFilter = -2005530590
        ConflictingTexturePalette = -2005530586
        DriverInternalError = -2005530585
        NotFound = -2005530522
        MoreData = -2005530521
        DeviceLost = -2005530520
        DeviceNotReset = -2005530519
        NotAvailable = -2005530518
        OutOfVideoMemory = -2005532292
        InvalidDevice = -2005530517
        InvalidCall = -2005530516
        DriverInvalidCall = -2005530515
        WasStillDrawing = -2005532132
        OutOfMemory = -2147024882
        InvalidParameters = -2147024809
    End Enum

End Namespace
