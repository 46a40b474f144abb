' Stand-in for Managed DirectX 9: Manager, with one adapter (the primary screen) whose display modes and caps
' are those of a plain hardware (HAL) device. The Check* calls answer as such an adapter would: 32-bit and
' 16-bit display modes, the usual texture, render-target and depth formats, and 2, 4 or 8 samples.
Namespace Microsoft.DirectX.Direct3D

    Partial Public NotInheritable Class Manager

        Private Shared ReadOnly adapterList As New AdapterListCollection()

        Private Shared ReadOnly DisplayFormats As Format() = {Format.X8R8G8B8, Format.R5G6B5}
        Private Shared ReadOnly DepthFormats As Format() = {Format.D16, Format.D24X8, Format.D24S8}
        Private Shared ReadOnly RenderTargetFormats As Format() = {Format.A8R8G8B8, Format.X8R8G8B8, Format.R5G6B5, _
            Format.X1R5G5B5, Format.A1R5G5B5, Format.A2R10G10B10, Format.G16R16, Format.A16B16G16R16, _
            Format.R16F, Format.G16R16F, Format.A16B16G16R16F, Format.R32F, Format.G32R32F, Format.A32B32G32R32F}
        Private Shared ReadOnly TextureFormats As Format() = {Format.A8R8G8B8, Format.X8R8G8B8, Format.R5G6B5, _
            Format.X1R5G5B5, Format.A1R5G5B5, Format.A4R4G4B4, Format.X4R4G4B4, Format.A2R10G10B10, _
            Format.A2B10G10R10, Format.A8B8G8R8, Format.X8B8G8R8, Format.G16R16, Format.A16B16G16R16, _
            Format.A8, Format.L8, Format.A8L8, Format.L16, Format.V8U8, Format.Q8W8V8U8, Format.V16U16, _
            Format.R16F, Format.G16R16F, Format.A16B16G16R16F, Format.R32F, Format.G32R32F, Format.A32B32G32R32F, _
            Format.Dxt1, Format.Dxt2, Format.Dxt3, Format.Dxt4, Format.Dxt5}

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property Adapters As AdapterListCollection
            Get
                Return adapterList
            End Get
        End Property

        Public Shared Function GetDeviceCaps(ByVal adapter As Integer, ByVal deviceType As DeviceType) As Caps
            If Not IsAdapter(adapter, deviceType) Then Throw New InvalidCallException()
            Return New Caps(adapter, deviceType)
        End Function

        Private Shared Function IsAdapter(ByVal adapter As Integer, ByVal deviceType As DeviceType) As Boolean
            Return adapter >= 0 AndAlso adapter < adapterList.Count AndAlso (deviceType = DeviceType.Hardware OrElse deviceType = DeviceType.Reference)
        End Function

        Private Shared Function Answer(ByVal ok As Boolean, ByRef result As Integer) As Boolean
            result = If(ok, ResultCode.Success, ResultCode.NotAvailable)
            Return ok
        End Function

        ''' <summary>True for a display format of the adapter with a back buffer of the same colour bits (alpha may be added).</summary>
        Public Shared Function CheckDeviceType(ByVal adapter As Integer, ByVal checkType As DeviceType, ByVal displayFormat As Format, ByVal backBufferFormat As Format, ByVal windowed As Boolean) As Boolean
            Dim ok As Boolean = IsAdapter(adapter, checkType) AndAlso Array.IndexOf(DisplayFormats, displayFormat) >= 0
            If ok AndAlso backBufferFormat <> displayFormat Then
                ok = (displayFormat = Format.X8R8G8B8 AndAlso backBufferFormat = Format.A8R8G8B8) OrElse (windowed AndAlso backBufferFormat = Format.Unknown)
            End If
            Return ok
        End Function

        Public Shared Function CheckDeviceFormat(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal adapterFormat As Format, ByVal usage As Usage, ByVal resourceType As ResourceType, ByVal checkFormat As Format) As Boolean
            Dim result As Integer
            Return CheckDeviceFormat(adapter, deviceType, adapterFormat, usage, resourceType, checkFormat, result)
        End Function

        Public Shared Function CheckDeviceFormat(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal adapterFormat As Format, ByVal usage As Usage, ByVal resourceType As ResourceType, ByVal checkFormat As DepthFormat) As Boolean
            Dim result As Integer
            Return CheckDeviceFormat(adapter, deviceType, adapterFormat, usage, resourceType, CType(checkFormat, Format), result)
        End Function

        ''' <summary>Whether a resource of the type, usage and format can be made on a display of adapterFormat.</summary>
        Public Shared Function CheckDeviceFormat(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal adapterFormat As Format, ByVal usage As Usage, ByVal resourceType As ResourceType, ByVal checkFormat As Format, ByRef result As Integer) As Boolean
            Dim ok As Boolean = IsAdapter(adapter, deviceType) AndAlso Array.IndexOf(DisplayFormats, adapterFormat) >= 0
            If Not ok Then Return Answer(False, result)
            Select Case resourceType
                Case ResourceType.VertexBuffer
                    Return Answer(checkFormat = Format.VertexData, result)
                Case ResourceType.IndexBuffer
                    Return Answer(checkFormat = Format.Index16 OrElse checkFormat = Format.Index32, result)
            End Select
            If (usage And Usage.DepthStencil) <> 0 Then
                ok = Array.IndexOf(DepthFormats, checkFormat) >= 0 AndAlso (resourceType = ResourceType.Surface OrElse resourceType = ResourceType.Textures)
            ElseIf (usage And Usage.RenderTarget) <> 0 Then
                ok = Array.IndexOf(RenderTargetFormats, checkFormat) >= 0 AndAlso resourceType <> ResourceType.VolumeTexture AndAlso resourceType <> ResourceType.Volume
            Else
                ok = Array.IndexOf(TextureFormats, checkFormat) >= 0 OrElse (resourceType = ResourceType.Surface AndAlso Array.IndexOf(DepthFormats, checkFormat) >= 0)
            End If
            If ok AndAlso (usage And Usage.AutoGenerateMipMap) <> 0 Then ok = Array.IndexOf(RenderTargetFormats, checkFormat) >= 0
            Return Answer(ok, result)
        End Function

        ''' <summary>Every depth format of the adapter works with every render-target format.</summary>
        Public Shared Function CheckDepthStencilMatch(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal adapterFormat As Format, ByVal renderTargetFormat As Format, ByVal depthStencilFormat As DepthFormat) As Boolean
            Return (IsAdapter(adapter, deviceType) AndAlso Array.IndexOf(DisplayFormats, adapterFormat) >= 0 _
                AndAlso Array.IndexOf(RenderTargetFormats, renderTargetFormat) >= 0 _
                AndAlso Array.IndexOf(DepthFormats, CType(depthStencilFormat, Format)) >= 0)
        End Function

        ''' <summary>2, 4 and 8 samples (one quality level each) and non-maskable (four levels), on the colour
        ''' formats of the display and the depth formats.</summary>
        Public Shared Function CheckDeviceMultiSampleType(ByVal adapter As Integer, ByVal deviceType As DeviceType, ByVal surfaceFormat As Format, ByVal windowed As Boolean, ByVal multiSampleType As MultiSampleType, ByRef result As Integer, ByRef qualityLevels As Integer) As Boolean
            Dim formatOk As Boolean = Array.IndexOf(DepthFormats, surfaceFormat) >= 0 OrElse Array.IndexOf(DisplayFormats, surfaceFormat) >= 0 _
                OrElse surfaceFormat = Format.A8R8G8B8
            Dim ok As Boolean = IsAdapter(adapter, deviceType) AndAlso formatOk
            Select Case multiSampleType
                Case MultiSampleType.None, MultiSampleType.TwoSamples, MultiSampleType.FourSamples, MultiSampleType.EightSamples
                    qualityLevels = 1
                Case MultiSampleType.NonMaskable
                    qualityLevels = 4
                Case Else
                    ok = False
            End Select
            If Not ok Then qualityLevels = 0
            Return Answer(ok, result)
        End Function

    End Class

End Namespace
