#Region "Capabilities - Structures"

''' <summary>
''' Represends the capabilities of a specific CoreToolsObject's Pixel shader
''' </summary>
''' <remarks></remarks>
Public Structure PixelShaderCapabilities

    'Properties and variables
#Region ""
    ''' <summary>
    ''' These are Friend fields, so only code in this assembly can set them, and every public member
    ''' is read-only. PixelShaderVersion0 is a reference type and is Nothing in a default instance,
    ''' so PixelShaderVersion can return Nothing.
    ''' </summary>
    Friend PixelShaderVersion0 As Version
    Friend DynamicFlowControlInstructionSupported0 As Integer
    Friend SupportsDynamicFlowControl0 As Boolean
    Friend GradientInstructions1 As Boolean
    Friend IsSwizzleSupported0 As Boolean
    Friend NumberInstructionSlots0 As Integer
    Friend NumberOfRegistersSupported0 As Integer
    Friend SupportsNoDependentReadLimit0 As Boolean
    Friend SupportsNoTextureInstructionLimit As Boolean
    Friend SupportsPredication As Boolean
    Friend StaticFlowControlInstructionSupported0 As Integer
    Friend SupportsStaticFlowControl0 As Boolean
#End Region

    ''' <summary>
    ''' Gets the Pixel Shader version the selected Core supports
    ''' </summary>
    ''' <value></value>
    ''' <returns>The Verion object representing this core's Pixel shader version</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PixelShaderVersion() As Version
        Get
            Return PixelShaderVersion0
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of dynamic flow control instructions supported by this device's pixel shader.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumberOfDynamicFlowInstruction() As Integer
        Get
            Return DynamicFlowControlInstructionSupported0
        End Get
    End Property

    ''' <summary>
    ''' Gets a value that indicates that if this core supports Dynamic flow control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsDynamicFlowControlSupported() As Boolean
        Get
            Return SupportsDynamicFlowControl0
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of static flow control instructions supported by this cor'es Pixel Shader
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumberOfStaticFlowInstruction() As Integer
        Get
            Return StaticFlowControlInstructionSupported0
        End Get
    End Property

    ''' <summary>
    ''' Gets a value that indicates if static flow control exists on this cores device's pixel shader
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsStaticFlowControlSupported() As Boolean
        Get
            Return SupportsStaticFlowControl0
        End Get
    End Property

    ''' <summary>
    ''' Gets a value that indicates if this core's pixel shader supports gradient instructions.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsGradientSupported() As Boolean
        Get
            Return GradientInstructions1
        End Get
    End Property

    ''' <summary>
    ''' Gets a value that tells if this core's pixel shader supports swizzling.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsSwizzleSupported() As Boolean
        Get
            Return IsSwizzleSupported0
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating the total number of instruction slots for thie Nimbus Core.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumberInstructionSlots() As Integer
        Get
            Return NumberInstructionSlots0
        End Get
    End Property
    ''' <summary>
    ''' Gets a value inidcating the number of registers supported by the Core's Pixel shader
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumberOfRegistersSupported() As Integer
        Get
            Return NumberOfRegistersSupported0
        End Get
    End Property

    ''' <summary>
    ''' Returns a value to determine if the pixel shader has no dependent read limit.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsNoDependentReadLimitSupported() As Boolean
        Get
            Return SupportsNoDependentReadLimit0
        End Get
    End Property

    ''' <summary>
    ''' Returns a value to determine if the pixel shader has no texture instruction limit.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsNoTextureInstructionLimitSupported() As Boolean
        Get
            Return SupportsNoTextureInstructionLimit
        End Get
    End Property

    ''' <summary>
    ''' Returns a value to determine if the Direct3D reference device supports predication.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsPredicationSupported() As Boolean
        Get
            Return SupportsPredication
        End Get
    End Property

End Structure

''' <summary>
''' Holds the vertex shader limits of one device, set through Friend fields and exposed read-only. A
''' default instance reports Nothing for the version, 0 for every count and False for every flag.
''' </summary>
Public Structure VertexShaderCapabilities

#Region ""
    Friend VertexShaderVersion0 As Version
    Friend RegistersSupported0 As Integer
    Friend SupportsDynamicFlowControl0 As Boolean
    Friend DynamicFlowControlInstructionSupported0 As Integer
    Friend SupportsStaticFlowControl0 As Boolean
    Friend StaticFlowControlInstructionSupported0 As Integer
    Friend SupportsPredication As Boolean
#End Region

    ''' <summary>
    ''' Gets the Vertex Shader version this core supports.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property VertexShaderVersion() As Version
        Get
            Return VertexShaderVersion0
        End Get
    End Property

    ''' <summary>
    ''' Gets a value that indicates the registers that this Nimbus Core's Vertex Shader supports
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumberOfRegistersSupported() As Integer
        Get
            Return RegistersSupported0
        End Get
    End Property

    ''' <summary>
    ''' Gets the number of supported dynamic flow control instructions
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumberOfDynamicFlowInstruction() As Integer
        Get
            Return DynamicFlowControlInstructionSupported0
        End Get
    End Property

    ''' <summary>
    ''' Gets a value that indicates if the system can handle dynamic flow control instructions
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsDynamicFlowControlSupported() As Boolean
        Get
            Return SupportsDynamicFlowControl0
        End Get
    End Property


    ''' <summary>
    ''' Gets the number of static flow instructions that this device has.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumberOfStaticFlowInstruction() As Integer
        Get
            Return StaticFlowControlInstructionSupported0
        End Get
    End Property

    ''' <summary>
    ''' Gets a value that determines if static flow instructions are allowed for this core's vertex shader
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsStaticFlowControlSupported() As Boolean
        Get
            Return SupportsStaticFlowControl0
        End Get
    End Property

    ''' <summary>
    ''' Gets a value that indicates if the vertex shader supports predication.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsPredicationSupported() As Boolean
        Get
            Return SupportsPredication
        End Get
    End Property
End Structure

''' <summary>
''' Lists the vertex processing modes a device offers. Every flag is a Friend field that defaults to
''' False, so an instance that was never filled in reports every mode as unsupported.
''' </summary>
Public Structure VertexProcessingCapabilities

#Region ""
    Friend SupportsHardwareVertexProcessing0 As Boolean
    Friend SupportsMixedVertexProcessing0 As Boolean
    Friend SupportsPureHardwareVertexProcessing0 As Boolean
    Friend SupportsHardwareRestarization0 As Boolean
    Friend SupportsMaterialSource1 As Boolean
#End Region

    Public ReadOnly Property SupportsMaterialSource() As Boolean
        Get
            Return SupportsMaterialSource1
        End Get
    End Property

    Public ReadOnly Property SupportsHardwareVertexProcessing() As Boolean
        Get
            Return SupportsHardwareVertexProcessing0
        End Get
    End Property

    Public ReadOnly Property SupportsMixedVertexProcessing() As Boolean
        Get
            Return SupportsMixedVertexProcessing0
        End Get
    End Property

    Public ReadOnly Property SupportsPureHardwareVertexProcessing() As Boolean
        Get
            Return SupportsPureHardwareVertexProcessing0
        End Get
    End Property

    Public ReadOnly Property SupportsHardwareRestarization() As Boolean
        Get
            Return SupportsHardwareRestarization0
        End Get
    End Property
End Structure

''' <summary>
''' Holds texture filter capabilities and the lists of formats usable for each kind of texture or
''' surface. The lists are reference types, so copies of this structure share them, and a format
''' added through one copy shows in all of them.
''' </summary>
Public Structure GeneralTextureCapabilities

#Region ""
    Friend TextureFilterCaps As Microsoft.DirectX.Direct3D.FilterCaps
    Friend CubeTextureFilterCaps As Microsoft.DirectX.Direct3D.FilterCaps
    Friend VolumeTextureCaps As Microsoft.DirectX.Direct3D.FilterCaps

    Friend TexturesFormatCaps As List(Of Microsoft.DirectX.Direct3D.Format)
    Friend CubeTextureFormatCaps As List(Of Microsoft.DirectX.Direct3D.Format)
    Friend VolumeTextureFormatCaps As List(Of Microsoft.DirectX.Direct3D.Format)
    Friend TextureRenderTargetFormatCaps As List(Of Microsoft.DirectX.Direct3D.Format)
    Friend SurfaceRenderTargetFormatsCaps As List(Of Microsoft.DirectX.Direct3D.Format)
    Friend SurfaceDepthTargetFormatsCaps As List(Of Microsoft.DirectX.Direct3D.Format)
    Friend TextureDepthStencilFormatCaps As List(Of Microsoft.DirectX.Direct3D.Format)
    Friend DriverID As Integer
#End Region

    ''' <summary>
    ''' Only this constructor creates the seven format lists. An instance left at its default, or
    ''' made with the parameterless New, has them as Nothing, and every Is...Supported call then
    ''' throws NullReferenceException.
    ''' </summary>
    Friend Sub New(ByVal Driver As Integer)

        DriverID = Driver
        TexturesFormatCaps = New List(Of Microsoft.DirectX.Direct3D.Format)
        CubeTextureFormatCaps = New List(Of Microsoft.DirectX.Direct3D.Format)
        VolumeTextureFormatCaps = New List(Of Microsoft.DirectX.Direct3D.Format)
        TextureRenderTargetFormatCaps = New List(Of Microsoft.DirectX.Direct3D.Format)
        SurfaceRenderTargetFormatsCaps = New List(Of Microsoft.DirectX.Direct3D.Format)
        SurfaceDepthTargetFormatsCaps = New List(Of Microsoft.DirectX.Direct3D.Format)
        TextureDepthStencilFormatCaps = New List(Of Microsoft.DirectX.Direct3D.Format)

    End Sub


    ''' <summary>
    ''' Gets a <see cref="Value">Texture Filter Capabilities structure</see> that is this Nimbus Core's video card's Texture filter Capabilities
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TextureFilterCapabilities() As Microsoft.DirectX.Direct3D.FilterCaps
        Get
            Return TextureFilterCaps
        End Get
    End Property


    ''' <summary>
    ''' Gets a <see cref="Value">Cube Filter Capabilities structure</see> that is this 
    ''' Nimbus Core's video card's Cube Texture Capabilities
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CubeTextureFilterCapabilities() As Microsoft.DirectX.Direct3D.FilterCaps
        Get
            Return CubeTextureFilterCaps
        End Get
    End Property


    ''' <summary>
    ''' Gets a <see cref="Value">Volume Filter Capabilities structure</see> that is this 
    ''' Nimbus Core's video card's Volume Texture Capabilities
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property VolumeTextureFilterCapabilities() As Microsoft.DirectX.Direct3D.FilterCaps
        Get
            Return VolumeTextureCaps
        End Get
    End Property

    ''' <summary>
    ''' Gets a value that indicates if a specific texture format is supported by the Nimbus Core
    ''' </summary>
    ''' <param name="Format"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsTextureFormatSupported(ByVal Format As Microsoft.DirectX.Direct3D.Format) As Boolean
        ' This is a linear search of one list. A format counts as supported only if it was added
        ' to this exact list, so a format listed for plain textures still reports False in the
        ' cube, volume or render target checks.
        Return Me.TexturesFormatCaps.Contains(Format)
    End Function

    ''' <summary>
    ''' Gets a value that indicates if a Texture can be used as a render target for the specified format
    ''' </summary>
    ''' <param name="Format"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsTextureRenderTargetSupported(ByVal Format As Microsoft.DirectX.Direct3D.Format) As Boolean
        Return Me.TextureRenderTargetFormatCaps.Contains(Format)
    End Function


    ''' <summary>
    ''' Gets a value that indicates if a Texturecan be used as a DepthStencil surface when set with the specified Format
    ''' </summary>
    ''' <value></value>
    ''' <param name="Format">The Format to evaluate</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsTextureDepthStecilSupported(ByVal Format As Microsoft.DirectX.Direct3D.Format) As Boolean
        Return Me.TextureDepthStencilFormatCaps.Contains(Format)
    End Function

    ''' <summary>
    ''' Gets a value that indicates if a <see cref="Microsoft.DirectX.Direct3D.Surface"></see>  can be used as a render target
    ''' for the specificed format.
    ''' </summary>
    ''' <value></value>
    ''' <param name="Format">The Format to evaluate</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsSurfaceRenderTargetSupported(ByVal Format As Microsoft.DirectX.Direct3D.Format) As Boolean
        Return SurfaceRenderTargetFormatsCaps.Contains(Format)
    End Function


    ''' <summary>
    ''' Gets a value that indicates if a Surface can be used as a DepthStencil with the specified Format
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsSurfaceDepthStencilSupported(ByVal Format As Microsoft.DirectX.Direct3D.Format) As Boolean
        Return SurfaceDepthTargetFormatsCaps.Contains(Format)
    End Function


    ''' <summary>
    ''' Gets a value that indicates if the Core's video supports the specified Cube Texture Format 
    ''' </summary>
    ''' <value></value>
    ''' <param name="Format">The Format to evaluate</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsCubeTextureFormatSupported(ByVal Format As Microsoft.DirectX.Direct3D.Format) As Boolean
        Return CubeTextureFormatCaps.Contains(Format)
    End Function

    ''' <summary>
    ''' Gets a value that indicates if the Core's video supports the specified Volume Texture Format 
    ''' </summary>
    ''' <value></value>
    ''' <param name="Format">The Format to evaluate</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsVolumeTextureFormatSupported(ByVal Format As Microsoft.DirectX.Direct3D.Format) As Boolean
        Return VolumeTextureFormatCaps.Contains(Format)
    End Function

End Structure

''' <summary>
''' Holds assorted device limits. The derived properties below are recomputed from the stored limits
''' on every read instead of being stored separately.
''' </summary>
Public Structure MiscellaneousCapabilities

#Region ""
    Friend NumberOfLightsAllowed As Integer
    Friend MaxVertexBlendMatrixIndexvar As Integer
    Friend Candogamma As Boolean
    Friend candofullscreengamma As Boolean
    Friend MaxPointSize1 As Single
    Friend CanUse32BitIndices1 As Boolean
    Friend CanWBuffer As Boolean
#End Region

    ''' <summary>
    ''' Gets a value that indicates of this Nimbus Core can handle skinned animations through hardware.
    ''' </summary>
    ''' <value></value>
    ''' <returns>True if the MaxVertexBlendMatrixIndex is greater than zero, False if not.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SupportsSkinnedAnimationInHardware() As Boolean
        Get
            ' Any index above zero counts as hardware skinning support; 0, the default, and
            ' negative values report False. For example, an index of 0 gives False and 4 gives
            ' True.
            If MaxVertexBlendMatrixIndexvar > 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' Gets a value that indicates whether a Nimbus Core can support the usage of W-Buffer (depth bufferring).
    ''' </summary>
    ''' <value></value>
    ''' <returns>True if the device supports WBuffer(s), False if the device does not.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CanUseWBuffer() As Boolean
        Get
            Return CanWBuffer
        End Get
    End Property


    ''' <summary>
    ''' Gets an Integer tha represends the total number of lights that can be used in a cores Direct3D program
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property NumberOfLights() As Integer
        Get
            Return NumberOfLightsAllowed
        End Get
    End Property

    ''' <summary>
    ''' Gets the Maximum index of a skinned model's vertex.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MaxVertexBlendMatrixIndex() As Integer
        Get
            Return MaxVertexBlendMatrixIndexvar
        End Get
    End Property

    ''' <summary>
    ''' Returns a vlue that represends the maximum point size supported by the Nimbus Core.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MaxPointSize() As Single
        Get
            Return MaxPointSize1
        End Get
    End Property


    ''' <summary>
    ''' Gets a value that determines if this specific Nimbus Core can utilize 32 Bit Indexed Buffers (IndexBuffers)
    ''' for rendering primitives.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CanUse32BitIndices() As Boolean
        Get
            Return CanUse32BitIndices1
        End Get
        
    End Property

    ''' <summary>
    ''' Gets a vlue that determines if Point sprite sizes are supported.
    ''' </summary>
    ''' <value></value>
    ''' <returns>True if Point sprite sizes are supported, false if not.</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PointSizeSupported() As Boolean
        Get
            ' The test is strictly greater than 1, so a maximum point size of exactly 1.0 reports
            ' False and 64.0 reports True. IIf returns Object, which is converted back to Boolean
            ' for the return.
            Return IIf(MaxPointSize1 > 1, True, False)
        End Get
    End Property

End Structure

''' <summary>
''' Holds the primitive and index limits. Both are 0 in a default instance.
''' </summary>
Public Structure PrimitiveCapabilities
    Friend MaxPrimitivesAllowed1 As Integer
    Friend MaxPrimitiveIndices As Integer

    ''' <summary>
    ''' Gets an Integer value that represends the maximum allowable number of Vertex Primitives
    ''' onthis device program.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MaxPrimitivesAllowed() As Integer
        Get
            Return MaxPrimitivesAllowed1
        End Get
    End Property

    ''' <summary>
    ''' Gets a vlue that represends the max number of Indexed vertex Primitives
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MaxIndicesAllowed() As Integer
        Get
            Return MaxPrimitiveIndices
        End Get
    End Property
End Structure

''' <summary>
''' Represents the Capabilties of a speciific CoreToolsObject
''' </summary>
''' <remarks></remarks>
Public Structure CoreCapabilities

#Region "variables and properties"
    ''' <summary>
    ''' Each capability group is a structure, so the properties below return copies, and changing a
    ''' returned copy does not alter this instance. The exception is the format lists inside
    ''' GeneralTextureCapabilities, which stay shared.
    ''' </summary>
    Friend PS As PixelShaderCapabilities
    Friend VS As VertexShaderCapabilities
    Friend VP As VertexProcessingCapabilities
    Friend ODC As MiscellaneousCapabilities
    Friend TC As GeneralTextureCapabilities
    Friend PR As PrimitiveCapabilities
    Friend UserDisplayVar As DisplayResolution
    Friend MultysampleUsed As Microsoft.DirectX.Direct3D.MultiSampleType
    Friend MultisampleQuality1 As Single
    Friend DeviceCategoryVar As DeviceCategory
    Friend VideocardNamevAR As String
    Friend VieoCardIDVar As Integer
    Friend SelectedDev As DisplayResolution
    Friend VertexProcessing As CreateFlags
    Friend MaxNumOfRenderTargets1 As Integer
#End Region


    ''' <summary>
    ''' Gets the <see cref="PixelShaderCapabilities">Pixel Shader Capabilities</see> 
    ''' that this core's Pixel shader supports.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PixelShaderCapabilities() As PixelShaderCapabilities
        Get
            Return Me.PS
        End Get
    End Property

    ''' <summary>
    ''' Gets an Integer value that represends the max number of viable rendertargets that this Nimbus core supports.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MaxNumberOfRenderTargets() As Integer
        Get
            Return MaxNumOfRenderTargets1
        End Get
    End Property

    ''' <summary>
    ''' Returns a  <see cref="VertexShaderCapabilities">Vertex Shader Capabilities Structure</see> that this Nimbus Core supports.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property VertexShaderCapabilities() As VertexShaderCapabilities
        Get
            Return VS
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="GeneralTextureCapabilities">General Texture Capabilities For this Core's video card</see> structure.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GeneralTextureCapabilities() As GeneralTextureCapabilities
        Get
            Return TC
        End Get
    End Property


    ''' <summary>
    ''' Gets the  <see cref="VertexProcessingCapabilities">Vertex Processing Capabilities 
    ''' structure</see> for this core's device
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property VertexProcessingCapabilities() As VertexProcessingCapabilities
        Get
            Return VP
        End Get
    End Property

    ''' <summary>
    ''' Gets the  <see cref="MiscellaneousCapabilities">Miscellaneous Capabilities 
    ''' structure</see> for this core's device
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MiscellaneousCapabilities() As MiscellaneousCapabilities
        Get
            Return ODC
        End Get
    End Property

    ''' <summary>
    ''' Gets the  <see cref="PrimitiveCapabilities">Primitive Capabilities 
    ''' structure</see> for this core's device
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PrimitiveCapabilities() As PrimitiveCapabilities
        Get
            Return PR
        End Get
    End Property

    ''' <summary>
    ''' Gets the Video card Name Data from this device
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property VideoCardName() As String
        Get
            Return VideocardNamevAR
        End Get
    End Property


    ''' <summary>
    ''' Gets the video card's driver ID
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property VideoCardID() As Integer
        Get
            Return VieoCardIDVar
        End Get
    End Property

    ''' <summary>
    ''' Gets the User Resolution from the device
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property UserDisplayResolution() As String
        Get
            ' The text comes from DisplayResolution.ToString. This field is the one ToString
            ' labels Computer Res.
            Return UserDisplayVar.ToString
        End Get
    End Property

    ''' <summary>
    ''' Gets the Current Device Resolution from thsi core
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CurrentDisplayResolution() As String
        Get
            ' Reads SelectedDev, which ToString labels Application Res; UserDisplayResolution
            ' reads a separate field labelled Computer Res.
            Return SelectedDev.ToString
        End Get
    End Property

    ''' <summary>
    ''' Gets the General Type of Core this Device is running( Software, HAL, reference Core etc)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CoreType() As DeviceCategory
        Get
            Return DeviceCategoryVar
        End Get
    End Property

    ''' <summary>
    ''' Gets the vertex processing this core will use for it's operations
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CoreVertexProcessingUsed() As CreateFlags
        Get
            Return VertexProcessing
        End Get
    End Property

    ''' <summary>
    ''' Gets the Multisample type that this core is currently utilizing (If any)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MultisampleType() As Microsoft.DirectX.Direct3D.MultiSampleType
        Get
            Return MultysampleUsed
        End Get
    End Property

    ''' <summary>
    ''' Gets the Multisample Quality Level value that this
    ''' core is currently utilizing (If any).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MultisampleQuality() As Single
        Get
            Return MultisampleQuality1
        End Get
    End Property

    ''' <summary>
    ''' Builds four lines, each ended with vbCrLf, so the result always ends in a line break. A name
    ''' of Nothing concatenates as an empty string rather than failing.
    ''' </summary>
    Public Overrides Function ToString() As String
        ToString = "Video Card Name: " & VideocardNamevAR & _
            " Driver ID: " & CStr(VieoCardIDVar) & vbCrLf

        ' Type and quality share one line, with no vbCrLf between them and two spaces before the
        ' quality label.
        ToString = ToString & "Multisample Type: " & MultysampleUsed.ToString
        ' MultisampleQuality1 is a Single, so its text follows the current culture's number
        ' format, and 0.5 may appear as 0,5.
        ToString = ToString & "  Quality: " & MultisampleQuality1.ToString & vbCrLf
        ToString = ToString & "Application Res: " & SelectedDev.ToString & vbCrLf
        ToString = ToString & "Computer Res: " & UserDisplayVar.ToString & vbCrLf
    End Function


End Structure

#End Region
