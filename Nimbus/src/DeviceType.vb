' Gathers, for one adapter and one device category, the Direct3D capabilities and the display,
' back buffer and depth formats the device accepts, so that a caller can pick a configuration. The
' constructor first picks the Direct3D device type and reads the device caps through
' FillCapabilities. It then groups the adapter's display modes by format, probes each format for
' back buffers and depth buffers, and finally selects the first entry, which is the desktop
' format. FillTexturesFormatCaps is a separate, later step: its probes run against the format of
' the selected display's selected resolution, so it depends on the state held in SelectedDisplay0.
' The read-only properties expose the gathered results, and the default indexer finds a display
' format entry by its format.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Partial Friend Class DeviceType
    ''' <summary>
    ''' Direct3D device type passed to every Manager query; the constructor derives it from the
    ''' category.
    ''' </summary>
    Private Type1 As Direct3D.DeviceType
    ''' <summary>
    ''' Category as given to the constructor and returned by Type, kept apart from the Direct3D
    ''' device type used for queries.
    ''' </summary>
    Private Type2 As DeviceCategory
    ''' <summary>
    ''' One entry per distinct display format; the constructor puts the desktop format at index 0.
    ''' </summary>
    Friend SupportedDisplayFormat As List(Of DisplayFormat)
    Private allowedFormats() As Direct3D.Format
    Private backbufferFormatsArray() As Direct3D.Format
    Private AllowedDephtFormatsArray() As Direct3D.DepthFormat
    Private ALLOWEDDEPHTWITHSTENCILL() As Direct3D.DepthFormat
    Private PixelShaderCapabilities0 As PixelShaderCapabilities
    Private VertexShaderCapabilities0 As VertexShaderCapabilities
    Private VertexProcessingCapabilities0 As VertexProcessingCapabilities
    ''' <summary>
    ''' Display entry whose resolutions SelectedResolution, CurrentResolution and
    ''' FillTexturesFormatCaps read; the constructor sets it to the desktop entry, and only ToString
    ''' allows for it being Nothing.
    ''' </summary>
    Friend SelectedDisplay0 As DisplayFormat
    Friend SelectedVertexProcessingType0 As CreateFlags
    ''' <summary>
    ''' The vertex processing the device is created with.
    ''' </summary>
    Friend Property SelectedVertexProcessingType() As CreateFlags
        Get
            Return SelectedVertexProcessingType0
        End Get
        Set(ByVal value As CreateFlags)
            SelectedVertexProcessingType0 = value
        End Set
    End Property
    ''' <summary>
    ''' Filled field by field in FillCapabilities; the constructor creates TextureCapabilities1
    ''' first, and FillTexturesFormatCaps adds its format lists to that same object.
    ''' </summary>
    Friend MiscellaneousCapabilities1 As MiscellaneousCapabilities
    Friend TextureCapabilities1 As GeneralTextureCapabilities
    Friend PrimitiveCapabilities1 As PrimitiveCapabilities
    ''' <summary>
    ''' The pixel and vertex shader objects are created fresh on each call. The other capability
    ''' members are written one field at a time into whatever they already hold.
    ''' </summary>
    ''' <summary>
    ''' What one device category of adapter Adapter supports: its capabilities, and for every display
    ''' format of the adapter's modes (the desktop's first) the sizes and rates of those modes, the
    ''' back buffer formats the device takes on it and the depth formats that fit, only those with
    ''' a stencil when CreateStencill. Selections are left to DriverCollection.
    ''' </summary>
    Friend Sub New(ByVal Adapter As Integer, ByVal Category As DeviceCategory, ByVal CreateStencill As Boolean)
        Type2 = Category
        ' Any category other than Hardware maps to the reference rasterizer, so every Manager
        ' query below targets Reference for it.
        If Category = DeviceCategory.Hardware Then Type1 = Direct3D.DeviceType.Hardware Else Type1 = Direct3D.DeviceType.Reference
        ' Created before FillCapabilities because that method writes the filter caps into this
        ' object.
        TextureCapabilities1 = New GeneralTextureCapabilities(Adapter)
        FillCapabilities(Manager.GetDeviceCaps(Adapter, Type1))
        Dim depths() As DepthFormat
        ' Candidates are probed and kept in this order, so SupportedDepthFormats(0) is the
        ' earliest one that passed; with a stencil only stencil-bearing formats are tried, and
        ' without one D24S8 is still tried last.
        If CreateStencill Then
            depths = New DepthFormat() {DepthFormat.D24S8, DepthFormat.D24X4S4, DepthFormat.D15S1}
        Else
            depths = New DepthFormat() {DepthFormat.D24X8, DepthFormat.D16, DepthFormat.D32, DepthFormat.D24S8}
        End If
        SupportedDisplayFormat = New List(Of DisplayFormat)
        ' The desktop format is added before any mode is read, even if no listed mode uses it, so
        ' index 0 exists for the final selection and its size and rate lists may stay empty.
        Dim desktop As Format = Manager.Adapters(Adapter).CurrentDisplayMode.Format
        SupportedDisplayFormat.Add(New DisplayFormat(desktop))
        ' Each mode appends one width, height and refresh rate to its format's entry, so the three
        ' lists run in parallel and a size offered at two rates appears twice; for example 800x600
        ' at 60 and at 75 in one format gives widths 800, 800, heights 600, 600 and rates 60, 75.
        For Each mode As DisplayMode In Manager.Adapters(Adapter).SupportedDisplayModes
            Dim found As DisplayFormat = Nothing
            For Each f As DisplayFormat In SupportedDisplayFormat
                ' An entry is added only when no entry has that format yet, so entries are unique
                ' by format and the last match is the only one.
                If f.Format = mode.Format Then found = f
            Next
            If found Is Nothing Then
                found = New DisplayFormat(mode.Format)
                SupportedDisplayFormat.Add(found)
            End If
            found.Width.Add(mode.Width)
            found.Height.Add(mode.Height)
            found.RefreshRate.Add(mode.RefreshRate)
        Next
        For Each f As DisplayFormat In SupportedDisplayFormat
            ' Tries the display's own format first, then three fixed ones; the Contains test drops
            ' the repeat when the display format is one of those three, so X8R8G8B8 yields the
            ' candidates X8R8G8B8, A8R8G8B8 and R5G6B5. The final True asks about windowed use.
            For Each bb As Format In New Format() {f.Format, Format.A8R8G8B8, Format.X8R8G8B8, Format.R5G6B5}
                If Not f.SupportedBackBuffFormats.Contains(bb) AndAlso Manager.CheckDeviceType(Adapter, Type1, f.Format, bb, True) Then f.SupportedBackBuffFormats.Add(bb)
            Next
            For Each d As DepthFormat In depths
                ' A depth format is kept only if the adapter can make it a depth-stencil surface
                ' on this display format and it matches the first accepted back buffer; AndAlso
                ' tests the count before indexing, so a format with no back buffers gets no depth
                ' formats instead of an error.
                If Manager.CheckDeviceFormat(Adapter, Type1, f.Format, Usage.DepthStencil, ResourceType.Surface, d) AndAlso _
                   f.SupportedBackBuffFormats.Count > 0 AndAlso Manager.CheckDepthStencilMatch(Adapter, Type1, f.Format, f.SupportedBackBuffFormats(0), d) Then f.SupportedDepthFormats.Add(d)
            Next
        Next
        ' Selects the desktop entry; the constructor makes no other choice.
        SelectedDisplay0 = SupportedDisplayFormat(0)
    End Sub
    ''' <summary>
    ''' Copies one Caps value into the capability members. The constructor calls it with the caps of
    ''' its own adapter and device type. TextureCapabilities1 must already exist when this runs.
    ''' </summary>
    Friend Sub FillCapabilities(ByVal Caps As Caps)

        PixelShaderCapabilities0 = New PixelShaderCapabilities
        PixelShaderCapabilities0.PixelShaderVersion0 = Caps.PixelShaderVersion
        PixelShaderCapabilities0.GradientInstructions1 = Caps.PixelShaderCaps.SupportsGradientInstructions
        PixelShaderCapabilities0.DynamicFlowControlInstructionSupported0 = Caps.PixelShaderCaps.DynamicFlowControlDepth
        ' A flow control depth of zero means none, so the flag is False for 0 and True for any
        ' other depth, while the raw depth is stored next to it; a depth of 24, for instance,
        ' gives True and 24.
        PixelShaderCapabilities0.SupportsDynamicFlowControl0 = IIf(Caps.PixelShaderCaps.DynamicFlowControlDepth = 0, False, True)
        PixelShaderCapabilities0.StaticFlowControlInstructionSupported0 = Caps.PixelShaderCaps.StaticFlowControlDepth
        PixelShaderCapabilities0.SupportsStaticFlowControl0 = IIf(Caps.PixelShaderCaps.StaticFlowControlDepth = 0, False, True)
        PixelShaderCapabilities0.IsSwizzleSupported0 = Caps.PixelShaderCaps.SupportsArbitrarySwizzle
        PixelShaderCapabilities0.NumberInstructionSlots0 = Caps.PixelShaderCaps.NumberInstructionSlots
        PixelShaderCapabilities0.NumberOfRegistersSupported0 = Caps.PixelShaderCaps.NumberTemps
        PixelShaderCapabilities0.SupportsNoDependentReadLimit0 = Caps.PixelShaderCaps.SupportsNoDependentReadLimit
        PixelShaderCapabilities0.SupportsNoTextureInstructionLimit = Caps.PixelShaderCaps.SupportsNoTextureInstructionLimit
        PixelShaderCapabilities0.SupportsPredication = Caps.PixelShaderCaps.SupportsPredication

        VertexShaderCapabilities0 = New VertexShaderCapabilities
        VertexShaderCapabilities0.VertexShaderVersion0 = Caps.VertexShaderVersion
        VertexShaderCapabilities0.RegistersSupported0 = Caps.VertexShaderCaps.NumberTemps
        ' Same rule as for pixel shaders: depth 0 gives False, any other depth gives True.
        VertexShaderCapabilities0.SupportsDynamicFlowControl0 = IIf(Caps.VertexShaderCaps.DynamicFlowControlDepth = 0, False, True)
        VertexShaderCapabilities0.DynamicFlowControlInstructionSupported0 = Caps.VertexShaderCaps.DynamicFlowControlDepth
        VertexShaderCapabilities0.SupportsStaticFlowControl0 = IIf(Caps.VertexShaderCaps.StaticFlowControlDepth = 0, False, True)
        VertexShaderCapabilities0.StaticFlowControlInstructionSupported0 = Caps.VertexShaderCaps.StaticFlowControlDepth
        VertexShaderCapabilities0.SupportsPredication = Caps.VertexShaderCaps.SupportsPredication

        VertexProcessingCapabilities0.SupportsHardwareRestarization0 = Caps.DeviceCaps.SupportsHardwareRasterization
        VertexProcessingCapabilities0.SupportsHardwareVertexProcessing0 = Caps.DeviceCaps.SupportsHardwareTransformAndLight
        ' Mixed processing is reported from the same hardware transform-and-lighting flag as
        ' hardware processing.
        VertexProcessingCapabilities0.SupportsMixedVertexProcessing0 = Caps.DeviceCaps.SupportsHardwareTransformAndLight
        VertexProcessingCapabilities0.SupportsPureHardwareVertexProcessing0 = Caps.DeviceCaps.SupportsPureDevice
        VertexProcessingCapabilities0.SupportsMaterialSource1 = Caps.VertexProcessingCaps.SupportsMaterialSource

        MiscellaneousCapabilities1.NumberOfLightsAllowed = Caps.MaxActiveLights
        MiscellaneousCapabilities1.MaxVertexBlendMatrixIndexvar = Caps.MaxVertexBlendMatrixIndex
        MiscellaneousCapabilities1.CanWBuffer = Caps.RasterCaps.SupportsWBuffer
        MiscellaneousCapabilities1.Candogamma = Caps.DriverCaps.CanCalibrateGamma
        MiscellaneousCapabilities1.candofullscreengamma = Caps.DriverCaps.SupportsFullscreenGamma

        MiscellaneousCapabilities1.MaxPointSize1 = Caps.MaxPointSize
        ' An index above 65535 does not fit in 16 bits, so a larger MaxVertexIndex allows 32-bit
        ' indices; otherwise the flag is not written and keeps whatever value it already held.
        If Caps.MaxVertexIndex > 65535 Then
            MiscellaneousCapabilities1.CanUse32BitIndices1 = True
        End If

        TextureCapabilities1.CubeTextureFilterCaps = Caps.CubeTextureFilterCaps
        TextureCapabilities1.TextureFilterCaps = Caps.TextureFilterCaps
        TextureCapabilities1.VolumeTextureCaps = Caps.VolumeTextureFilterCaps

        ' MaxPrimitiveIndices takes the same MaxVertexIndex that decides 32-bit index use above.
        PrimitiveCapabilities1.MaxPrimitivesAllowed1 = Caps.MaxPrimitiveCount
        PrimitiveCapabilities1.MaxPrimitiveIndices = Caps.MaxVertexIndex

    End Sub
    ''' <summary>
    ''' Probes which formats the adapter accepts as render targets, depth-stencil buffers, and
    ''' plain, cube and volume textures, always against the format of SelectedResolution.
    ''' SelectedDisplay0 and its selected resolution must therefore be set before the call, and the
    ''' results hold only for that adapter format. Results are appended to the lists in
    ''' TextureCapabilities1 without clearing them, so a second call adds the passing formats again.
    ''' Caps supplies only the adapter ordinal and the device type.
    ''' </summary>
    Friend Sub FillTexturesFormatCaps(ByVal Caps As Direct3D.Caps)
        Dim i As Integer
        ' Every Format enum value is probed as a render-target surface and as a render-target
        ' texture; If x skips the value zero, because a nonzero Integer converts to True.
        For Each x As Integer In [Enum].GetValues(GetType(Direct3D.Format))
            If x Then
                If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.RenderTarget, ResourceType.Surface, CType(x, Direct3D.Format)) Then
                    TextureCapabilities1.SurfaceRenderTargetFormatsCaps.Add(x)
                End If
                If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.RenderTarget, ResourceType.Textures, CType(x, Direct3D.Format)) Then
                    TextureCapabilities1.TextureRenderTargetFormatCaps.Add(x)
                End If
            End If
        Next
        ' Depth formats are probed the same way for depth-stencil use, skipping the values 0 and
        ' 81.
        For Each x As Integer In [Enum].GetValues(GetType(Direct3D.DepthFormat))
            If x <> 0 And x <> 81 Then
                If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.DepthStencil, ResourceType.Surface, CType(x, Direct3D.DepthFormat)) Then
                    TextureCapabilities1.SurfaceDepthTargetFormatsCaps.Add(x)
                End If
                If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.DepthStencil, ResourceType.Textures, CType(x, Direct3D.DepthFormat)) Then
                    TextureCapabilities1.TextureDepthStencilFormatCaps.Add(x)
                End If
            End If
        Next
        'R8G8B8
        For i = 20 To 36
            ' From here each block probes fixed numeric format values as a texture, a cube texture
            ' and a volume texture, adding the value to each list whose probe passes, so one value
            ' can land in up to three lists.
            Dim FormatCheck As Direct3D.Format = i
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.Textures, FormatCheck) Then
                TextureCapabilities1.TexturesFormatCaps.Add(i)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.CubeTexture, FormatCheck) Then
                TextureCapabilities1.CubeTextureFormatCaps.Add(i)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.VolumeTexture, FormatCheck) Then
                TextureCapabilities1.VolumeTextureFormatCaps.Add(i)
            End If
        Next
        For i = 40 To 41
            Dim FormatCheck As Direct3D.Format = i
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.Textures, FormatCheck) Then
                TextureCapabilities1.TexturesFormatCaps.Add(i)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.CubeTexture, FormatCheck) Then
                TextureCapabilities1.CubeTextureFormatCaps.Add(i)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.VolumeTexture, FormatCheck) Then
                TextureCapabilities1.VolumeTextureFormatCaps.Add(i)
            End If
        Next
        For i = 50 To 52
            Dim FormatCheck As Direct3D.Format = i
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.Textures, FormatCheck) Then
                TextureCapabilities1.TexturesFormatCaps.Add(i)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.CubeTexture, FormatCheck) Then
                TextureCapabilities1.CubeTextureFormatCaps.Add(i)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.VolumeTexture, FormatCheck) Then
                TextureCapabilities1.VolumeTextureFormatCaps.Add(i)
            End If
        Next
        For i = 60 To 64
            Dim FormatCheck As Direct3D.Format = i
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.Textures, FormatCheck) Then
                TextureCapabilities1.TexturesFormatCaps.Add(i)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.CubeTexture, FormatCheck) Then
                TextureCapabilities1.CubeTextureFormatCaps.Add(i)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.VolumeTexture, FormatCheck) Then
                TextureCapabilities1.VolumeTextureFormatCaps.Add(i)
            End If
        Next
        ' A range of 67 to 67 runs once and probes that single value, as the range of 70 to 70
        ' does below.
        For i = 67 To 67
            Dim FormatCheck As Direct3D.Format = i
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.Textures, FormatCheck) Then
                TextureCapabilities1.TexturesFormatCaps.Add(i)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.CubeTexture, FormatCheck) Then
                TextureCapabilities1.CubeTextureFormatCaps.Add(i)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.VolumeTexture, FormatCheck) Then
                TextureCapabilities1.VolumeTextureFormatCaps.Add(i)
            End If
        Next
        For i = 70 To 70
            Dim FormatCheck As Direct3D.Format = i
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.Textures, FormatCheck) Then
                TextureCapabilities1.TexturesFormatCaps.Add(i)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.CubeTexture, FormatCheck) Then
                TextureCapabilities1.CubeTextureFormatCaps.Add(i)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.VolumeTexture, FormatCheck) Then
                TextureCapabilities1.VolumeTextureFormatCaps.Add(i)
            End If
        Next
        ' Step 2 probes only the odd values 71, 73, 75, 77 and 79.
        For i = 71 To 79 Step 2
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.Textures, CType(i, Direct3D.Format)) Then
                TextureCapabilities1.TexturesFormatCaps.Add(i)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.CubeTexture, CType(i, Direct3D.Format)) Then
                TextureCapabilities1.CubeTextureFormatCaps.Add(i)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.VolumeTexture, CType(i, Direct3D.Format)) Then
                TextureCapabilities1.VolumeTextureFormatCaps.Add(i)
            End If
        Next
        For i = 80 To 83
            Dim FormatCheck As Direct3D.Format = i
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.Textures, FormatCheck) Then
                TextureCapabilities1.TexturesFormatCaps.Add(i)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.CubeTexture, FormatCheck) Then
                TextureCapabilities1.CubeTextureFormatCaps.Add(i)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.VolumeTexture, FormatCheck) Then
                TextureCapabilities1.VolumeTextureFormatCaps.Add(i)
            End If
        Next

        ' A single value checked the same three ways, outside any loop.
        If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.Textures, CType(100, Direct3D.Format)) Then
            TextureCapabilities1.TexturesFormatCaps.Add(100)
        End If
        If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.CubeTexture, CType(100, Direct3D.Format)) Then
            TextureCapabilities1.CubeTextureFormatCaps.Add(100)
        End If
        If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.VolumeTexture, CType(100, Direct3D.Format)) Then
            TextureCapabilities1.VolumeTextureFormatCaps.Add(100)
        End If
        ' The loop variable is typed as Format, so it steps through the eight values 110 to 117
        ' directly and needs no cast.
        For FORMATDESIRED As Direct3D.Format = 110 To 117
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.Textures, FORMATDESIRED) Then
                TextureCapabilities1.TexturesFormatCaps.Add(FORMATDESIRED)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.CubeTexture, FORMATDESIRED) Then
                TextureCapabilities1.CubeTextureFormatCaps.Add(FORMATDESIRED)
            End If
            If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.VolumeTexture, FORMATDESIRED) Then
                TextureCapabilities1.VolumeTextureFormatCaps.Add(FORMATDESIRED)
            End If
        Next


        ' Two single large values follow, and each is probed the same three ways.
        If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.Textures, CType(1111970375, Direct3D.Format)) Then
            TextureCapabilities1.TexturesFormatCaps.Add(1111970375)
        End If
        If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.CubeTexture, CType(1111970375, Direct3D.Format)) Then
            TextureCapabilities1.CubeTextureFormatCaps.Add(1111970375)
        End If
        If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.VolumeTexture, CType(1111970375, Direct3D.Format)) Then
            TextureCapabilities1.VolumeTextureFormatCaps.Add(1111970375)
        End If


        If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.Textures, CType(1195525970, Direct3D.Format)) Then
            TextureCapabilities1.TexturesFormatCaps.Add(1195525970)
        End If
        If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.CubeTexture, CType(1195525970, Direct3D.Format)) Then
            TextureCapabilities1.CubeTextureFormatCaps.Add(1195525970)
        End If
        If Direct3D.Manager.CheckDeviceFormat(Caps.AdapterOrdinal, Caps.DeviceType, SelectedResolution.Format, Usage.None, ResourceType.VolumeTexture, CType(1195525970, Direct3D.Format)) Then
            TextureCapabilities1.VolumeTextureFormatCaps.Add(1195525970)
        End If

    End Sub
    Public ReadOnly Property GeneralTextureCapabilities() As GeneralTextureCapabilities
        Get
            Return TextureCapabilities1
        End Get
    End Property
    Public ReadOnly Property VertexShaderCapabilities() As VertexShaderCapabilities
        Get
            Return VertexShaderCapabilities0
        End Get
    End Property
    Public ReadOnly Property PixelShaderCapabilities() As PixelShaderCapabilities
        Get
            Return PixelShaderCapabilities0
        End Get
    End Property
    Public ReadOnly Property VertexProcessingCapabilities() As VertexProcessingCapabilities
        Get
            Return VertexProcessingCapabilities0
        End Get
    End Property
    Public ReadOnly Property MiscellaneousCapabilities() As MiscellaneousCapabilities
        Get
            Return MiscellaneousCapabilities1
        End Get
    End Property
    ''' <summary>
    ''' Returns the category given to the constructor, not the Direct3D device type used for
    ''' queries.
    ''' </summary>
    Public ReadOnly Property Type() As DeviceCategory
        Get
            Return Type2
        End Get
    End Property
    ''' <summary>
    ''' Returns the SupportedDisplayFormat list object itself, so a change made through either one
    ''' is seen by both.
    ''' </summary>
    Public ReadOnly Property DisplayFormatList() As List(Of DisplayFormat)
        Get
            Return SupportedDisplayFormat
        End Get
    End Property
    ''' <summary>
    ''' Linear search that returns the first entry with the given format, or Nothing when the
    ''' adapter lists no such format.
    ''' </summary>
    Default Public ReadOnly Property DisplayFormat(ByVal Format As Format) As DisplayFormat
        Get
            For i As Integer = 0 To SupportedDisplayFormat.Count - 1
                If SupportedDisplayFormat(i).Format = Format Then
                    Return SupportedDisplayFormat(i)
                End If
            Next
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Reads SelectedDisplay0 without a Nothing check, unlike ToString; CurrentResolution below
    ''' does the same.
    ''' </summary>
    Public ReadOnly Property SelectedResolution() As DisplayResolution
        Get
            Return SelectedDisplay0.SelectedResolution
        End Get
    End Property
    Public ReadOnly Property CurrentResolution() As DisplayResolution
        Get
            Return SelectedDisplay0.CurrentResolution
        End Get
    End Property
    ''' <summary>
    ''' Declared without Overrides, so it shadows Object.ToString and runs only through a
    ''' DeviceType-typed reference. It writes the category, then the selection details when a
    ''' display is selected, then every display format, each on its own line.
    ''' </summary>
    Public Function ToString() As String
        Dim fn As String = "Device Type: " & Type2.ToString & vbNewLine
        If Not SelectedDisplay0 Is Nothing Then
            fn &= "Current Display Resolution: " & SelectedDisplay0.CurrentResolution.ToString & vbNewLine
            fn &= "Selected Display Resolution: " & SelectedDisplay0.SelectedResolution.ToString & vbNewLine
            fn &= "Selected Display Format: " & SelectedDisplay0.ToString & vbNewLine
        End If
        For i As Integer = 0 To SupportedDisplayFormat.Count - 1
            fn &= "Display Format: " & SupportedDisplayFormat(i).ToString & vbNewLine
        Next
        Return fn
    End Function
End Class
