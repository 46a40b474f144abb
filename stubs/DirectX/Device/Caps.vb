' Stand-in for Managed DirectX 9: Caps and its capability structures. They describe the one stand-in adapter,
' a plain shader model 3 hardware (HAL) device; only the capabilities this program reads are given.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Structure Caps
        Private adapterValue As Integer
        Private typeValue As DeviceType

        Friend Sub New(ByVal adapter As Integer, ByVal type As DeviceType)
            adapterValue = adapter
            typeValue = type
        End Sub

        Public ReadOnly Property AdapterOrdinal As Integer
            Get
                Return adapterValue
            End Get
        End Property

        Public ReadOnly Property DeviceType As DeviceType
            Get
                Return typeValue
            End Get
        End Property

        ''' <summary>
        ''' Each capability structure here is a fresh value with fixed answers, the same for any
        ''' adapter or device type, whereas Direct3D 9 fills them from what the driver reports.
        ''' </summary>
        Public ReadOnly Property DeviceCaps As DeviceCaps
            Get
                Return New DeviceCaps
            End Get
        End Property

        Public ReadOnly Property DriverCaps As DriverCaps
            Get
                Return New DriverCaps
            End Get
        End Property

        Public ReadOnly Property RasterCaps As RasterCaps
            Get
                Return New RasterCaps
            End Get
        End Property

        Public ReadOnly Property PixelShaderCaps As PixelShaderCaps
            Get
                Return New PixelShaderCaps
            End Get
        End Property

        Public ReadOnly Property VertexShaderCaps As VertexShaderCaps
            Get
                Return New VertexShaderCaps
            End Get
        End Property

        Public ReadOnly Property VertexProcessingCaps As VertexProcessingCaps
            Get
                Return New VertexProcessingCaps
            End Get
        End Property

        Public ReadOnly Property TextureOperationCaps As TextureOperationCaps
            Get
                Return New TextureOperationCaps
            End Get
        End Property

        Public ReadOnly Property TextureFilterCaps As FilterCaps
            Get
                Return New FilterCaps
            End Get
        End Property

        Public ReadOnly Property CubeTextureFilterCaps As FilterCaps
            Get
                Return New FilterCaps
            End Get
        End Property

        Public ReadOnly Property VolumeTextureFilterCaps As FilterCaps
            Get
                Return New FilterCaps
            End Get
        End Property

        ''' <summary>
        ''' Fixed at 3.0 in this stub, while Direct3D 9 reports the version that the hardware and
        ''' driver support; the same holds for the vertex shader version below.
        ''' </summary>
        Public ReadOnly Property PixelShaderVersion As Version
            Get
                Return New Version(3, 0)
            End Get
        End Property

        Public ReadOnly Property VertexShaderVersion As Version
            Get
                Return New Version(3, 0)
            End Get
        End Property

        ''' <summary>
        ''' Fixed at 8 here; in Direct3D 9 the count comes from the driver and differs between
        ''' hardware.
        ''' </summary>
        Public ReadOnly Property MaxActiveLights As Integer
            Get
                Return 8
            End Get
        End Property

        Public ReadOnly Property MaxPointSize As Single
            Get
                Return 8192.0F
            End Get
        End Property

        Public ReadOnly Property MaxPrimitiveCount As Integer
            Get
                Return &HFFFFF
            End Get
        End Property

        Public ReadOnly Property MaxVertexIndex As Integer
            Get
                Return &HFFFFF
            End Get
        End Property

        ''' <summary>
        ''' Zero here, so no indexed vertex blending is ever reported, whatever the hardware could
        ''' do.
        ''' </summary>
        Public ReadOnly Property MaxVertexBlendMatrixIndex As Integer
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property NumberSimultaneousRts As Integer
            Get
                Return 4
            End Get
        End Property
    End Structure

    Partial Public Structure DeviceCaps
        Public ReadOnly Property SupportsHardwareRasterization As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsHardwareTransformAndLight As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsPureDevice As Boolean
            Get
                Return True
            End Get
        End Property
    End Structure

    Partial Public Structure DriverCaps
        Public ReadOnly Property CanCalibrateGamma As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SupportsFullscreenGamma As Boolean
            Get
                Return True
            End Get
        End Property
    End Structure

    Partial Public Structure RasterCaps
        Public ReadOnly Property SupportsWBuffer As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property SupportsFogRange As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsFogTable As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsFogVertex As Boolean
            Get
                Return True
            End Get
        End Property
    End Structure

    Partial Public Structure PixelShaderCaps
        Public ReadOnly Property DynamicFlowControlDepth As Integer
            Get
                Return 24
            End Get
        End Property

        Public ReadOnly Property StaticFlowControlDepth As Integer
            Get
                Return 4
            End Get
        End Property

        Public ReadOnly Property NumberTemps As Integer
            Get
                Return 32
            End Get
        End Property

        Public ReadOnly Property NumberInstructionSlots As Integer
            Get
                Return 512
            End Get
        End Property

        Public ReadOnly Property SupportsArbitrarySwizzle As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsGradientInstructions As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsNoDependentReadLimit As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsNoTextureInstructionLimit As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsPredication As Boolean
            Get
                Return True
            End Get
        End Property
    End Structure

    Partial Public Structure VertexShaderCaps
        Public ReadOnly Property DynamicFlowControlDepth As Integer
            Get
                Return 24
            End Get
        End Property

        Public ReadOnly Property StaticFlowControlDepth As Integer
            Get
                Return 4
            End Get
        End Property

        Public ReadOnly Property NumberTemps As Integer
            Get
                Return 32
            End Get
        End Property

        Public ReadOnly Property SupportsPredication As Boolean
            Get
                Return True
            End Get
        End Property
    End Structure

    Partial Public Structure VertexProcessingCaps
        Public ReadOnly Property SupportsMaterialSource As Boolean
            Get
                Return True
            End Get
        End Property
    End Structure

    Partial Public Structure TextureOperationCaps
        Public ReadOnly Property SupportsBumpEnvironmentMap As Boolean
            Get
                Return True
            End Get
        End Property
    End Structure

    ''' <summary>Texture filtering: point, linear and anisotropic for minify, magnify and mip levels.</summary>
    Partial Public Structure FilterCaps
        Public ReadOnly Property SupportsMinifyPoint As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsMinifyLinear As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsMinifyAnisotropic As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsMagnifyPoint As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsMagnifyLinear As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsMagnifyAnisotropic As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsMipMapPoint As Boolean
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property SupportsMipMapLinear As Boolean
            Get
                Return True
            End Get
        End Property
    End Structure

End Namespace
