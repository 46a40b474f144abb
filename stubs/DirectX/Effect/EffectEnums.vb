' Stand-in for Managed DirectX 9: the enumerations of the effect framework that this program uses.
Namespace Microsoft.DirectX.Direct3D

    Public Enum ParameterType
        Void = 0
        [Boolean] = 1
        [Integer] = 2
        Float = 3
        [String] = 4
        Texture = 5
        Texture1D = 6
        Texture2D = 7
        Texture3D = 8
        TextureCube = 9
        Sampler = 10
        Sampler1D = 11
        Sampler2D = 12
        Sampler3D = 13
        SamplerCube = 14
        PixelShader = 15
        VertexShader = 16
    End Enum

    Public Enum ParameterClass
        Scalar = 0
        Vector = 1
        MatrixRows = 2
        MatrixColumns = 3
        [Object] = 4
        Struct = 5
    End Enum

    <Flags()> Public Enum FX
        None = 0
        DoNotSaveState = 1
        DoNotSaveShaderState = 2
        DoNotSaveSamplerState = 4
    End Enum

    ''' <summary>
    ''' Declares only some of the Direct3D shader flags; others, such as SkipValidation with value
    ''' 2, have no name in this stub.
    ''' </summary>
    <Flags()> Public Enum ShaderFlags
        None = 0
        Debug = 1
        SkipOptimization = 4
        PartialPrecision = 32
        ForceVertexShaderSoftwareNoOptimizations = 64
        ForcePixelShaderSoftwareNoOptimizations = 128
        NoPreshader = 256
        NotCloneable = 2048
    End Enum

    Public Enum IncludeType
        Local = 0
        System = 1
    End Enum

End Namespace
