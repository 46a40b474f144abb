' Holds one fog configuration for the renderer and pushes it to Direct3D. Create must run first:
' it checks that the core object exists and is created, and it caches the device raster caps that
' the range-fog and fog-type setters test against. Afterwards each property setter stores its
' value and, while fog is enabled, writes it straight to the device render state. Update copies
' every stored value to the render manager at once.
Imports System.Drawing
Imports System.ComponentModel
Imports Microsoft.DirectX.Direct3D

Public Class Fog
    ''' <summary>
    ''' Exponential fog uses the density; linear fog uses the start and end distances instead.
    ''' </summary>
    Private FogDencity1 As Single = 0.1
    Private Enabled1 As Boolean = True
    Private color1 As Color = color.Gray
    Private fogstart1 As Single
    Private fogend1 As Single = 1
    Private fogMode1 As FogMode = FogMode.Exp
    Private fogtype1 As FogType = FogType.PixelFog
    ''' <summary>
    ''' Filled only by Create. Until then the capability checks in UseRangeFog and FogType read this
    ''' cached value rather than asking the device.
    ''' </summary>
    Private caps As Microsoft.DirectX.Direct3D.RasterCaps
    Private range As Boolean = True
    ''' <summary>
    ''' Friend, so other code in the assembly can set it without the empty-string check in Name.
    ''' </summary>
    Friend Name1 As String = "Fog"
    <Category("Misc")> _
    Public Property Name() As String
        Get
            Name = Name1
        End Get
        Set(ByVal Value As String)
            ' An empty name falls back to "Fog", so Name never returns an empty string.
            If Value <> "" Then
                Name1 = Value
            Else
                Name1 = "Fog"
            End If
        End Set
    End Property
    ''' <summary>
    ''' Throws NimbusNotInitialized both when the core object is missing and when it exists but is
    ''' not yet created. Update is skipped when fog is disabled or the type is None.
    ''' </summary>
    Public Sub Create()
        If Not CoreReference Is Nothing Then
            If CoreReference.Created Then
                caps = CoreReference.Direct3DDevice.DeviceCaps.RasterCaps
            Else
                Throw New NimbusNotInitialized("This object could not find a valid 'Initialized' Core Object.")
            End If
        Else
            Throw New NimbusNotInitialized("This object could not find a valid 'Initialized' Core Object.")
        End If
        If Enabled1 = True And Not fogtype1 = FogType.None Then
            Update()
        End If
    End Sub
    <DisplayName("Use Range Fog"), Category("Behavior")> _
    Public Property UseRangeFog() As Boolean
        Get
            UseRangeFog = range
        End Get
        Set(ByVal Value As Boolean)
            ' When the cached caps report no range-fog support, the assignment is dropped and
            ' range keeps its old value. The device is only touched while fog is enabled.
            If caps.SupportsFogRange Then
                If Enabled1 Then
                    If Not CoreReference Is Nothing Then
                        If Not CoreReference.DeviceVar Is Nothing Then
                            CoreReference.Direct3DDevice.RenderState.RangeFogEnable = Value
                        End If
                    End If
                End If
                range = Value
            End If
        End Set
    End Property
    <DisplayName("Fog Mode"), Category("Behavior")> _
    Public Property FogMode() As FogMode
        Get
            FogMode = fogMode1
        End Get
        Set(ByVal Value As FogMode)
            ' Pixel fog is driven by the table mode and vertex fog by the vertex mode, so the same
            ' value goes to a different render state. With type None the mode is only stored, for
            ' Update or a later type change to apply.
            If fogtype1 = FogType.PixelFog Then
                fogMode1 = Value
                If Enabled1 Then
                    If Not CoreReference Is Nothing Then
                        If Not CoreReference.DeviceVar Is Nothing Then
                            CoreReference.Direct3DDevice.RenderState.FogTableMode = Value
                        End If
                    End If
                End If
            ElseIf fogtype1 = FogType.VertexFog Then
                fogMode1 = Value
                If Enabled1 Then
                    If Not CoreReference Is Nothing Then
                        If Not CoreReference.DeviceVar Is Nothing Then
                            CoreReference.Direct3DDevice.RenderState.FogVertexMode = Value
                        End If
                    End If
                End If
            Else
                fogMode1 = Value
            End If
        End Set
    End Property
    <Category("Behavior")> _
    Public Property Enabled() As Boolean
        Get
            Enabled = Enabled1
        End Get
        Set(ByVal Value As Boolean)
            ' If the core is missing or not created, the assignment is ignored and Enabled keeps
            ' its previous value.
            If Not CoreReference Is Nothing Then
                If CoreReference.Created Then
                    ' The render manager, the device state and FogEnabled are all set before the
                    ' local flag.
                    CoreReference.RenderManager.FogEnabled = Value
                    CoreReference.Direct3DDevice.RenderState.FogEnable = Value
                    FogEnabled = Value
                    Enabled1 = Value
                End If
            End If
        End Set
    End Property
    <Category("Misc")> _
    Public Property Color() As Color
        Get
            Color = color1
        End Get
        Set(ByVal Value As Color)
            ' Stored even while disabled, so Update can apply it when fog is turned back on.
            color1 = Value
            If Enabled1 Then
                If Not CoreReference Is Nothing Then
                    If CoreReference.Created Then
                        CoreReference.Direct3DDevice.RenderState.FogColor = Value
                    End If
                End If
            End If
        End Set
    End Property
    <DisplayName("Dencity"), Category("Behavior")> _
    Public Property Dencity() As Single
        Get
            Dencity = FogDencity1
        End Get
        Set(ByVal Value As Single)
            FogDencity1 = Value
            If Enabled1 Then
                If Not CoreReference Is Nothing Then
                    If CoreReference.Created Then
                        CoreReference.Direct3DDevice.RenderState.FogDensity = Value
                    End If
                End If
            End If
        End Set
    End Property
    <DisplayName("Fog Start"), Category("Behavior")> _
    Public Property FogStart() As Single
        Get
            FogStart = fogstart1
        End Get
        Set(ByVal Value As Single)
            fogstart1 = Value
            If Enabled1 Then
                If Not CoreReference Is Nothing Then
                    If CoreReference.Created Then
                        CoreReference.Direct3DDevice.RenderState.FogStart = Value
                    End If
                End If
            End If
        End Set
    End Property
    <DisplayName("Fog End"), Category("Behavior")> _
    Public Property FogEnd() As Single
        Get
            FogEnd = fogend1
        End Get
        Set(ByVal Value As Single)
            fogend1 = Value
            If Enabled1 Then
                If Not CoreReference Is Nothing Then
                    If CoreReference.Created Then
                        CoreReference.Direct3DDevice.RenderState.FogEnd = Value
                    End If
                End If
            End If
        End Set
    End Property
    <DisplayName("Fog Type"), Category("Behavior")> _
    Public Property FogType() As FogType
        Get
            FogType = fogtype1
        End Get
        Set(ByVal Value As FogType)
            ' Without a created core the new type is ignored entirely.
            If Not CoreReference Is Nothing Then
                If CoreReference.Created Then
                    If Value = FogType.PixelFog Then
                        ' An unsupported pixel or vertex type falls back to None but leaves
                        ' Enabled unchanged. Only an explicit request for another type also turns
                        ' fog off.
                        If caps.SupportsFogTable Then
                            fogtype1 = Value
                            If Enabled1 Then
                                ' Re-sends the stored mode through the render state that belongs
                                ' to the newly chosen type.
                                CoreReference.Direct3DDevice.RenderState.FogTableMode = fogMode1
                            End If
                        Else
                            fogtype1 = FogType.None
                        End If
                    ElseIf Value = FogType.VertexFog Then
                        If caps.SupportsFogVertex = True Then
                            fogtype1 = Value
                            If Enabled1 Then
                                CoreReference.Direct3DDevice.RenderState.FogVertexMode = fogMode1
                            End If
                        Else
                            fogtype1 = FogType.None
                        End If
                    Else
                        fogtype1 = FogType.None
                        ' Goes through the Enabled property rather than the field, so the render
                        ' manager and device state are also switched off.
                        If fogtype1 = FogType.None Then
                            Enabled = False
                        End If
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads CoreReference without a null check, so it relies on the core having been checked
    ''' first, as Create does. When disabled only the enabled flag is written. For example, with fog
    ''' enabled and type None, range, color, density, start and end are still written, but no mode
    ''' is set.
    ''' </summary>
    Public Sub Update()
        With CoreReference.RenderManager
            .FogEnabled = Enabled1
            If Enabled1 Then
                .RangeFogEnable = range
                If fogtype1 = FogType.PixelFog Then
                    .FogTableMode = fogMode1
                ElseIf fogtype1 = FogType.VertexFog Then
                    .FogVertexMode = fogMode1
                End If
                .FogColor = color1
                .FogDensity = FogDencity1
                .FogStart = fogstart1
                .FogEnd = fogend1
            End If
        End With
    End Sub
End Class
