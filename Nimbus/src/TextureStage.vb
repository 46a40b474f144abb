' Holds the fixed-function Direct3D settings for one texture stage and its sampler, exposes them
' as properties grouped and labelled for a property grid, and pushes them to the shared device
' held by StrongInternals.CoreReference. The properties only store values, with a few clamping
' them, and nothing reaches the device until ApplyStage, ApplyTextureFilters or one of the preset
' Apply methods runs. Every device-writing method except ApplyColorBlending and
' ApplyTransparencyBlending chooses between two paths. When FilterStateChanges is False or the
' device uses pure vertex processing, it writes each state outright; otherwise it reads the
' device's current value and writes only those that differ. The preset methods send fixed values
' without changing the stored fields, so a later ApplyStage puts the stored configuration back,
' and Restore resets the blending fields, leaving stage 0 active and disabling other stages.
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing
Imports System.ComponentModel
Public Class TextureStage
    Implements IDisposable

    ''' <summary>
    ''' Stage number in the device's texture stage cascade, kept within 0 to 7 by the constructor
    ''' and the Stage setter; code in the same assembly that writes this Friend field directly skips
    ''' that clamp.
    ''' </summary>
    Friend _Stage As Int32
    ''' <summary>
    ''' Clamps instead of throwing: New(9) builds stage 7 and New(-3) builds stage 0, so two
    ''' instances can end up on the same stage. Only the stage is set here, and every other field
    ''' keeps its declared initial value, including SamplerIndex at 0.
    ''' </summary>
    Public Sub New(ByVal StageIndex As Int32)
        If StageIndex < 0 Then StageIndex = 0
        If StageIndex > 7 Then StageIndex = 7
        _Stage = StageIndex
    End Sub
    ''' <summary>
    ''' Hidden from the property grid; the setter clamps the same way as the constructor, so Stage =
    ''' 12 stores 7.
    ''' </summary>
    <Browsable(False)> _
    Public Property Stage() As Int32
        Get
            Return _Stage
        End Get
        Set(ByVal value As Int32)
            If value < 0 Then value = 0
            If value > 7 Then value = 7
            _Stage = value
        End Set
    End Property
#Region "Transparency Function"
    ''' <summary>
    ''' The initial alpha arguments and operation match what Restore assigns for stage 0; for any
    ''' other stage Restore keeps these arguments but sets the operation to Disable.
    ''' </summary>
    Friend _AlphaArgument0 As TextureArgument = TextureArgument.Current
    ''' <summary>
    ''' Category and DisplayName group and label this property in a property grid; the setter only
    ''' stores the value, and the device sees it at the next ApplyStage.
    ''' </summary>
    <Category("Material Transparency"), DisplayName("Transparency Source 1")> _
    Public Property AlphaArgument0() As TextureArgument
        Get
            Return Me._AlphaArgument0
        End Get
        Set(ByVal value As TextureArgument)
            Me._AlphaArgument0 = value

        End Set
    End Property

    Friend _AlphaArgument1 As TextureArgument = TextureArgument.Diffuse
    <Category("Material Transparency"), DisplayName("Transparency Source 2")> _
    Public Property AlphaArgument1() As TextureArgument
        Get
            Return Me._AlphaArgument1
        End Get
        Set(ByVal value As TextureArgument)
            Me._AlphaArgument1 = value

        End Set
    End Property

    Friend _AlphaArgument2 As TextureArgument = TextureArgument.Current
    <Category("Material Transparency"), DisplayName("Transparency Source 3")> _
    Public Property AlphaArgument2() As TextureArgument
        Get
            Return Me._AlphaArgument2
        End Get
        Set(ByVal value As TextureArgument)
            Me._AlphaArgument2 = value

        End Set
    End Property
    ''' <summary>
    ''' SelectArg1 passes argument 1 through unchanged, so with the defaults the stage's alpha is
    ''' the Diffuse input.
    ''' </summary>
    Friend _AlphaOperation As TextureOperation = TextureOperation.SelectArg1
    <Category("Material Transparency"), DisplayName("Transparency Blending Method")> _
    Public Property AlphaOperation() As TextureOperation
        Get
            Return Me._AlphaOperation
        End Get
        Set(ByVal value As TextureOperation)
            Me._AlphaOperation = value

        End Set
    End Property
#End Region
#Region "Bump Environment Information"

    ''' <summary>
    ''' Unlike the four matrix entries below, the luminance offset and scale are stored without any
    ''' range check.
    ''' </summary>
    Friend _BumpEnvironmentLuminanceOffset As Single
    <Browsable(False)> _
    Public Property BumpEnvironmentLuminanceOffset() As Single
        Get
            Return Me._BumpEnvironmentLuminanceOffset
        End Get
        Set(ByVal value As Single)
            Me._BumpEnvironmentLuminanceOffset = value
        End Set
    End Property

    Friend _BumpEnvironmentLuminanceScale As Single
    <Browsable(False)> _
    Public Property BumpEnvironmentLuminanceScale() As Single
        Get
            Return Me._BumpEnvironmentLuminanceScale
        End Get
        Set(ByVal value As Single)
            Me._BumpEnvironmentLuminanceScale = value
        End Set
    End Property

    ''' <summary>
    ''' One of four 2x2 bump-mapping matrix entries (00, 01, 10, 11), which all share the same -8 to
    ''' 8 clamp in their setters.
    ''' </summary>
    Friend _BumpEnvironmentMaterial00 As Single
    <Browsable(False)> _
    Public Property BumpEnvironmentMaterial00() As Single
        Get
            Return Me._BumpEnvironmentMaterial00
        End Get
        Set(ByVal value As Single)
            ' Out-of-range values are pinned rather than rejected: 12.5 is stored as 8.0 and -20
            ' as -8.0. Direct writes to the Friend field skip this clamp.
            If value < -8.0F Then value = -8.0F
            If value > 8.0F Then value = 8.0F
            Me._BumpEnvironmentMaterial00 = value
        End Set
    End Property

    Friend _BumpEnvironmentMaterial01 As Single
    <Browsable(False)> _
    Public Property BumpEnvironmentMaterial01() As Single
        Get
            Return Me._BumpEnvironmentMaterial01
        End Get
        Set(ByVal value As Single)
            If value < -8.0F Then value = -8.0F
            If value > 8.0F Then value = 8.0F
            Me._BumpEnvironmentMaterial01 = value
        End Set
    End Property

    Friend _BumpEnvironmentMaterial10 As Single
    <Browsable(False)> _
    Public Property BumpEnvironmentMaterial10() As Single
        Get
            Return Me._BumpEnvironmentMaterial10
        End Get
        Set(ByVal value As Single)
            If value < -8.0F Then value = -8.0F
            If value > 8.0F Then value = 8.0F
            Me._BumpEnvironmentMaterial10 = value
        End Set
    End Property

    Friend _BumpEnvironmentMaterial11 As Single
    <Browsable(False)> _
    Public Property BumpEnvironmentMaterial11() As Single
        Get
            Return Me._BumpEnvironmentMaterial11
        End Get
        Set(ByVal value As Single)
            If value < -8.0F Then value = -8.0F
            If value > 8.0F Then value = 8.0F
            Me._BumpEnvironmentMaterial11 = value
        End Set
    End Property

#End Region
#Region "Color Blending Properties"
    ''' <summary>
    ''' The color arguments and operation start at the same values Restore assigns, for every stage
    ''' except the operation on stages other than 0.
    ''' </summary>
    Friend _ColorArgument0 As TextureArgument = TextureArgument.Current
    <Category("Color Blending Properties"), DisplayName("Color Source 1")> _
    Public Property ColorArgument0() As TextureArgument
        Get
            Return Me._ColorArgument0
        End Get
        Set(ByVal value As TextureArgument)
            Me._ColorArgument0 = value

        End Set
    End Property
    Friend _ColorArgument1 As TextureArgument = TextureArgument.TextureColor
    <Category("Color Blending Properties"), DisplayName("Color Source 2")> _
    Public Property ColorArgument1() As TextureArgument
        Get
            Return Me._ColorArgument1
        End Get
        Set(ByVal value As TextureArgument)
            Me._ColorArgument1 = value

        End Set
    End Property
    Friend _ColorArgument2 As TextureArgument = TextureArgument.Current
    <Category("Color Blending Properties"), DisplayName("Color Source 3")> _
    Public Property ColorArgument2() As TextureArgument
        Get
            Return Me._ColorArgument2
        End Get
        Set(ByVal value As TextureArgument)
            Me._ColorArgument2 = value

        End Set
    End Property
    ''' <summary>
    ''' Modulate multiplies argument 1 by argument 2, so with the defaults the stage outputs texture
    ''' color times Current.
    ''' </summary>
    Friend _ColorOperation As TextureOperation = TextureOperation.Modulate
    <Category("Color Blending Properties"), DisplayName("Color Blending Method")> _
    Public Property ColorOperation() As TextureOperation
        Get
            Return Me._ColorOperation
        End Get
        Set(ByVal value As TextureOperation)
            Me._ColorOperation = value

        End Set
    End Property
    ''' <summary>
    ''' Stored as a packed ARGB Int32 so it can be handed to SetTextureStageState and compared with
    ''' ConstantColorValue without conversion. The initial -1 has every bit set, which
    ''' Color.FromArgb reads back as opaque white.
    ''' </summary>
    Friend _ConstantColor As Int32 = -1
    <Category("Color Blending Properties"), DisplayName("Constant Color")> _
    Public Property ConstantColor() As Color
        Get
            ' The getter rebuilds a Color on each read, so a named color assigned here comes back
            ' as an unnamed Color with the same ARGB value.
            Return Color.FromArgb(Me._ConstantColor)
        End Get
        Set(ByVal value As Color)
            Me._ConstantColor = value.ToArgb
        End Set
    End Property
    Friend _ResultArgument As TextureArgument = TextureArgument.Current
    <Category("Color Blending Properties"), DisplayName("Blending Result")> _
    Public Property ResultArgument() As TextureArgument
        Get
            Return Me._ResultArgument
        End Get
        Set(ByVal value As TextureArgument)
            Me._ResultArgument = value

        End Set
    End Property
#End Region
#Region "Texture Transform Properties"
    ''' <summary>
    ''' Starts disabled and is reset to Disable by Restore for every stage; ApplyStage sends it
    ''' through CInt.
    ''' </summary>
    Friend _TextureTransform As TextureTransform = TextureTransform.Disable
    <Browsable(False)> _
    Public Property TextureTransform() As TextureTransform
        Get
            Return Me._TextureTransform
        End Get
        Set(ByVal value As TextureTransform)
            Me._TextureTransform = value

        End Set
    End Property
#End Region
#Region "Coordinate Properties"
    ''' <summary>
    ''' Written to the device's TexCoordIndex state by ApplyStage. Restore does not reset it, and it
    ''' starts at the enumeration's zero value.
    ''' </summary>
    Friend TextureCoords As TextureCoordinateIndex
    <Category("Texture Coordinate Generation"), DisplayName("Automatic Generation Mode")> _
    Public Property AutoGenerateTextureCoordsMode() As TextureCoordinateIndex
        Get
            Return Me.TextureCoords
        End Get
        Set(ByVal value As TextureCoordinateIndex)
            Me.TextureCoords = value
        End Set
    End Property

    ''' <summary>
    ''' The addressing, border, filter and sRGB fields from here down go to the sampler chosen by
    ''' SamplerIndex in ApplyStage, and Restore leaves all of them unchanged.
    ''' </summary>
    Friend _AddressU As TextureAddress = TextureAddress.Wrap
    <Category("Texture Wrapping Method"), DisplayName("U Coordinates")> _
    Public Property AddressU() As TextureAddress
        Get
            Return Me._AddressU
        End Get
        Set(ByVal value As TextureAddress)
            Me._AddressU = value

        End Set
    End Property

    Friend _AddressV As TextureAddress = TextureAddress.Wrap
    <Category("Texture Wrapping Method"), DisplayName("V Coordinates")> _
    Public Property AddressV() As TextureAddress
        Get
            Return Me._AddressV
        End Get
        Set(ByVal value As TextureAddress)
            Me._AddressV = value

        End Set
    End Property

    Friend _AddressW As TextureAddress = TextureAddress.Wrap
    <Category("Texture Wrapping Method"), DisplayName("W Coordinates")> _
    Public Property AddressW() As TextureAddress
        Get
            Return Me._AddressW
        End Get
        Set(ByVal value As TextureAddress)
            Me._AddressW = value

        End Set
    End Property

    Friend _BorderColor As Color = Color.Empty
    <Category("Texture Wrapping Method"), DisplayName("Border Color")> _
    Public Property BorderColor() As Color
        Get
            Return Me._BorderColor
        End Get
        Set(ByVal value As Color)
            Me._BorderColor = value

        End Set
    End Property

    ''' <summary>
    ''' Passed as-is to the sampler's DMapOffset without a range check.
    ''' </summary>
    Friend _DMapOffset As Int32 = 256

    <Browsable(False)> _
    Public Property DisplacementMapOffset() As Int32
        Get
            Return Me._DMapOffset
        End Get
        Set(ByVal value As Int32)
            Me._DMapOffset = value

        End Set
    End Property

    ''' <summary>
    ''' A Friend property, so only code in this assembly can set it; ApplyStage writes it to the
    ''' sampler's ElementIndex.
    ''' </summary>
    Friend _ElementIndex As Int32

    <Browsable(False)> _
    Friend Property ElementIndex() As Int32
        Get
            Return Me._ElementIndex
        End Get
        Set(ByVal value As Int32)
            Me._ElementIndex = value

        End Set
    End Property

    ''' <summary>
    ''' Selects the sampler that ApplyStage writes to. The constructor never sets it, so it stays 0
    ''' until assigned, while ApplyTextureFilters addresses the sampler by Stage instead; the two
    ''' methods reach the same sampler only when SamplerIndex equals Stage.
    ''' </summary>
    Friend _SamplerIndex As Int32
    <Browsable(False)> _
    Public Property SamplerIndex() As Int32
        Get
            Return Me._SamplerIndex
        End Get
        Set(ByVal value As Int32)
            Me._SamplerIndex = value

        End Set
    End Property

#End Region
#Region "Samplers"

    ''' <summary>
    ''' The filters start as Linear magnification, Point minification and Point mip filtering;
    ''' ApplyTextureFilters pushes only these three.
    ''' </summary>
    Friend _MagFilter As TextureFilter = TextureFilter.Linear
    <Category("Texture Filters"), DisplayName("Magnification Filter")> _
    Public Property MagFilter() As TextureFilter
        Get
            Return Me._MagFilter
        End Get
        Set(ByVal value As TextureFilter)
            Me._MagFilter = value

        End Set
    End Property

    ''' <summary>
    ''' Starts at 1 and is stored without a range check.
    ''' </summary>
    Friend _MaxAnisotropy As Int32 = 1
    <Category("Texture Filters"), DisplayName("Maximum Anisotropy")> _
    Public Property MaxAnisotropy() As Int32
        Get
            Return Me._MaxAnisotropy
        End Get
        Set(ByVal value As Int32)
            Me._MaxAnisotropy = value

        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid; stored without checks and written to the sampler's
    ''' MaxMipLevel.
    ''' </summary>
    Friend _MaxMipLevel As Int32

    <Browsable(False)> _
    Public Property MaxMipLevel() As Int32
        Get
            Return Me._MaxMipLevel
        End Get
        Set(ByVal value As Int32)
            Me._MaxMipLevel = value

        End Set
    End Property

    Friend _MipFilter As TextureFilter = TextureFilter.Point
    <Category("Texture Filters"), DisplayName("Mip Map Filter")> _
    Public Property MipFilter() As TextureFilter
        Get
            Return Me._MipFilter
        End Get
        Set(ByVal value As TextureFilter)
            Me._MipFilter = value

        End Set
    End Property

    Friend _MinFilter As TextureFilter = TextureFilter.Point
    <Category("Texture Filters"), DisplayName("Diminution Filter")> _
    Public Property MinFilter() As TextureFilter
        Get
            Return Me._MinFilter
        End Get
        Set(ByVal value As TextureFilter)
            Me._MinFilter = value

        End Set
    End Property

    ''' <summary>
    ''' Hidden from the property grid; compared with the device value by exact Single equality in
    ''' the comparing branch.
    ''' </summary>
    Friend _MipMapLevelOfDetailBias As Single
    <Browsable(False)> _
    Public Property MipMapLevelOfDetailBias() As Single
        Get
            Return Me._MipMapLevelOfDetailBias
        End Get
        Set(ByVal value As Single)
            Me._MipMapLevelOfDetailBias = value

        End Set
    End Property

    ''' <summary>
    ''' Backs UseGammaCorrection and is written to the sampler's SrgbTexture flag.
    ''' </summary>
    Friend _SrgbTexture As Boolean
    <Browsable(False)> _
   Public Property UseGammaCorrection() As Boolean
        Get
            Return Me._SrgbTexture
        End Get
        Set(ByVal value As Boolean)
            Me._SrgbTexture = value

        End Set
    End Property


#End Region

    ''' <summary>
    ''' Resets every texture-stage blending field to its preset but leaves the sampler fields,
    ''' SamplerIndex and TextureCoords untouched, and it does not touch the device, so call
    ''' ApplyStage afterwards to send the result. Stage 0 keeps active operations, SelectArg1 for
    ''' alpha and Modulate for color, so it still produces output. Any other stage gets Disable for
    ''' both operations, which in the fixed-function cascade ends blending at that stage.
    ''' </summary>
    Public Sub Restore()
        If Me._Stage = 0 Then
            Me._AlphaArgument0 = TextureArgument.Current
            Me._AlphaArgument1 = TextureArgument.Diffuse
            Me._AlphaArgument2 = TextureArgument.Current
            Me._AlphaOperation = TextureOperation.SelectArg1
            Me._BumpEnvironmentLuminanceOffset = 0.0F
            Me._BumpEnvironmentLuminanceScale = 0.0F
            Me._BumpEnvironmentMaterial00 = 0.0F
            Me._BumpEnvironmentMaterial01 = 0.0F
            Me._BumpEnvironmentMaterial10 = 0.0F
            Me._BumpEnvironmentMaterial11 = 0.0F
            Me._ColorArgument0 = TextureArgument.Current
            Me._ColorArgument1 = TextureArgument.TextureColor
            Me._ColorArgument2 = TextureArgument.Current
            Me._ColorOperation = TextureOperation.Modulate
            ' Stage 0 receives Color.Empty's ARGB value here, whereas the other stages receive -1,
            ' the field's initial value.
            Me._ConstantColor = Color.Empty.ToArgb
            Me._ResultArgument = TextureArgument.Current
            Me._TextureTransform = TextureTransform.Disable
        Else
            ' Both operations are disabled; the arguments reset below have no visible effect until
            ' an operation is enabled again.
            Me._AlphaOperation = TextureOperation.Disable
            Me._ColorOperation = TextureOperation.Disable
            Me._AlphaArgument0 = TextureArgument.Current
            Me._AlphaArgument1 = TextureArgument.Diffuse
            Me._AlphaArgument2 = TextureArgument.Current
            Me._BumpEnvironmentLuminanceOffset = 0.0F
            Me._BumpEnvironmentLuminanceScale = 0.0F
            Me._BumpEnvironmentMaterial00 = 0.0F
            Me._BumpEnvironmentMaterial01 = 0.0F
            Me._BumpEnvironmentMaterial10 = 0.0F
            Me._BumpEnvironmentMaterial11 = 0.0F
            Me._ColorArgument0 = TextureArgument.Current
            Me._ColorArgument1 = TextureArgument.TextureColor
            Me._ColorArgument2 = TextureArgument.Current
            Me._ConstantColor = -1
            Me._ResultArgument = TextureArgument.Current
            Me._TextureTransform = TextureTransform.Disable
        End If
    End Sub
    ''' <summary>
    ''' Sends every stored field to the device: texture-stage states go to stage _Stage and sampler
    ''' states go to sampler SamplerIndex.
    ''' </summary>
    Public Sub ApplyStage()
        ' A pure device does not return its current state, so the comparing branch below cannot
        ' read values back; that case, or FilterStateChanges being False, takes the unconditional
        ' branch. The VB Or evaluates both sides.
        If StrongInternals.CoreReference.FilterStateChanges = False Or StrongInternals.CoreReference.IsPureDeviceVertexProcessing = True Then
            With StrongInternals.CoreReference.Direct3DDevice
                ' The enumeration fields go through CInt for the Int32 overload of
                ' SetTextureStageState, while the bump values below are passed as Single
                ' unchanged.
                .SetTextureStageState(Me._Stage, TextureStageStates.AlphaOperation, CInt(Me._AlphaOperation))
                .SetTextureStageState(Me._Stage, TextureStageStates.AlphaArgument0, CInt(Me._AlphaArgument0))
                .SetTextureStageState(Me._Stage, TextureStageStates.AlphaArgument1, CInt(Me._AlphaArgument1))
                .SetTextureStageState(Me._Stage, TextureStageStates.AlphaArgument2, CInt(Me._AlphaArgument2))
                .SetTextureStageState(Me._Stage, TextureStageStates.BumpEnvironmentLuminanceOffset, Me._BumpEnvironmentLuminanceOffset)
                .SetTextureStageState(Me._Stage, TextureStageStates.BumpEnvironmentLuminanceScale, Me._BumpEnvironmentLuminanceScale)
                .SetTextureStageState(Me._Stage, TextureStageStates.BumpEnvironmentMaterial00, Me._BumpEnvironmentMaterial00)
                .SetTextureStageState(Me._Stage, TextureStageStates.BumpEnvironmentMaterial01, Me._BumpEnvironmentMaterial01)
                .SetTextureStageState(Me._Stage, TextureStageStates.BumpEnvironmentMaterial10, Me._BumpEnvironmentMaterial10)
                .SetTextureStageState(Me._Stage, TextureStageStates.BumpEnvironmentMaterial11, Me._BumpEnvironmentMaterial11)
                .SetTextureStageState(Me._Stage, TextureStageStates.ColorOperation, CInt(Me._ColorOperation))
                .SetTextureStageState(Me._Stage, TextureStageStates.ColorArgument0, CInt(Me._ColorArgument0))
                .SetTextureStageState(Me._Stage, TextureStageStates.ColorArgument1, CInt(Me._ColorArgument1))
                .SetTextureStageState(Me._Stage, TextureStageStates.ColorArgument2, CInt(Me._ColorArgument2))
                ' _ConstantColor is already a packed Int32, so it needs no conversion here.
                .SetTextureStageState(Me._Stage, TextureStageStates.ConstantColor, Me._ConstantColor)
                .SetTextureStageState(Me._Stage, TextureStageStates.ResultArgument, CInt(Me._ResultArgument))
                .SetTextureStageState(Me._Stage, TextureStageStates.TextureTransform, CInt(Me._TextureTransform))
                .SetTextureStageState(Me._Stage, TextureStageStates.TexCoordIndex, CInt(Me.TextureCoords))
            End With
            ' The sampler states use SamplerIndex, not _Stage; while SamplerIndex keeps its
            ' default of 0, every stage's sampler settings land on sampler 0.
            With StrongInternals.CoreReference.Direct3DDevice.SamplerState.SamplerState(Me.SamplerIndex)
                .AddressU = Me._AddressU
                .AddressV = Me._AddressV
                .AddressW = Me._AddressW
                .BorderColor = Me._BorderColor
                .DMapOffset = Me._DMapOffset
                .ElementIndex = Me._ElementIndex
                .MagFilter = Me._MagFilter
                .MaxAnisotropy = Me._MaxAnisotropy
                .MaxMipLevel = Me._MaxMipLevel
                .MinFilter = Me._MinFilter
                .MipFilter = Me._MipFilter
                .MipMapLevelOfDetailBias = Me._MipMapLevelOfDetailBias
                .SrgbTexture = Me._SrgbTexture
            End With
        Else
            ' Comparing branch: each state is read from the device and written only when it
            ' differs, so repeated ApplyStage calls with unchanged fields issue no state writes.
            With StrongInternals.CoreReference.Direct3DDevice.TextureState.TextureState(Me._Stage)
                If .AlphaOperation <> Me._AlphaOperation Then
                    .AlphaOperation = Me._AlphaOperation
                End If

                If .AlphaArgument0 <> Me._AlphaArgument0 Then
                    .AlphaArgument0 = Me._AlphaArgument0
                End If

                If .AlphaArgument1 <> Me._AlphaArgument1 Then
                    .AlphaArgument1 = Me._AlphaArgument1
                End If

                If .AlphaArgument2 <> Me._AlphaArgument2 Then
                    .AlphaArgument2 = Me._AlphaArgument2
                End If
                ' The bump values are compared by exact Single equality, so any difference,
                ' however small, causes a write.
                If .BumpEnvironmentLuminanceOffset <> Me._BumpEnvironmentLuminanceOffset Then
                    .BumpEnvironmentLuminanceOffset = Me._BumpEnvironmentLuminanceOffset
                End If

                If .BumpEnvironmentLuminanceScale <> Me._BumpEnvironmentLuminanceScale Then
                    .BumpEnvironmentLuminanceScale = Me._BumpEnvironmentLuminanceScale
                End If

                If .BumpEnvironmentMaterial00 <> Me._BumpEnvironmentMaterial00 Then
                    .BumpEnvironmentMaterial00 = Me._BumpEnvironmentMaterial00
                End If

                If .BumpEnvironmentMaterial01 <> Me._BumpEnvironmentMaterial01 Then
                    .BumpEnvironmentMaterial01 = Me._BumpEnvironmentMaterial01
                End If

                If .BumpEnvironmentMaterial10 <> Me._BumpEnvironmentMaterial10 Then
                    .BumpEnvironmentMaterial10 = Me._BumpEnvironmentMaterial10
                End If

                If .BumpEnvironmentMaterial11 <> Me._BumpEnvironmentMaterial11 Then
                    .BumpEnvironmentMaterial11 = Me._BumpEnvironmentMaterial11
                End If


                If .ColorOperation <> Me._ColorOperation Then
                    .ColorOperation = Me._ColorOperation
                End If

                If .ColorArgument0 <> Me._ColorArgument0 Then
                    ' Only ColorArgument0 is written through SetTextureStageState instead of the
                    ' wrapper property, the same call the unconditional branch uses for this
                    ' state.
                    StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.ColorArgument0, CType(Me._ColorArgument0, Int32))
                End If

                If .ColorArgument1 <> Me._ColorArgument1 Then
                    .ColorArgument1 = Me._ColorArgument1
                End If

                If .ColorArgument2 <> Me._ColorArgument2 Then
                    .ColorArgument2 = Me._ColorArgument2
                End If

                ' The comparison and the assignment both use the packed Int32, matching how the
                ' field is stored.
                If .ConstantColorValue <> Me._ConstantColor Then
                    .ConstantColorValue = Me._ConstantColor
                End If

                If .ResultArgument <> Me._ResultArgument Then
                    .ResultArgument = Me._ResultArgument
                End If

                If .TextureTransform <> Me._TextureTransform Then
                    .TextureTransform = Me._TextureTransform
                End If

                ' TextureCoordinateIndex is held as an Int32, hence the CInt on the enumeration
                ' field for both the comparison and the assignment.
                If .TextureCoordinateIndex <> CInt(Me.TextureCoords) Then
                    .TextureCoordinateIndex = CInt(Me.TextureCoords)
                End If
            End With
            ' The same sampler slot as the unconditional branch, chosen by SamplerIndex.
            With StrongInternals.CoreReference.Direct3DDevice.SamplerState.SamplerState(Me.SamplerIndex)
                If .AddressU <> Me._AddressU Then
                    .AddressU = Me._AddressU
                End If

                If .AddressV <> Me._AddressV Then
                    .AddressV = Me._AddressV
                End If

                If .AddressW <> Me._AddressW Then
                    .AddressW = Me._AddressW
                End If

                ' The colors are compared by ARGB value rather than by Color equality, because
                ' Color equality also distinguishes named from unnamed colors with identical ARGB.
                If .BorderColorValue <> Me._BorderColor.ToArgb Then
                    .BorderColor = Me._BorderColor
                End If

                If .DMapOffset <> Me._DMapOffset Then
                    .DMapOffset = Me._DMapOffset
                End If

                If .ElementIndex <> Me._ElementIndex Then
                    .ElementIndex = Me._ElementIndex
                End If

                If .MagFilter <> Me._MagFilter Then
                    .MagFilter = Me._MagFilter
                End If

                If .MaxAnisotropy <> Me._MaxAnisotropy Then
                    .MaxAnisotropy = Me._MaxAnisotropy
                End If

                If .MaxMipLevel <> Me._MaxMipLevel Then
                    .MaxMipLevel = Me._MaxMipLevel
                End If

                If .MinFilter <> Me._MinFilter Then
                    .MinFilter = Me._MinFilter
                End If

                If .MipFilter <> Me._MipFilter Then
                    .MipFilter = Me._MipFilter
                End If

                If .MipMapLevelOfDetailBias <> Me._MipMapLevelOfDetailBias Then
                    .MipMapLevelOfDetailBias = Me._MipMapLevelOfDetailBias
                End If

                ' The last check; after it the device's sampler matches every stored sampler
                ' field.
                If .SrgbTexture <> Me._SrgbTexture Then
                    .SrgbTexture = Me._SrgbTexture
                End If
            End With
        End If
    End Sub


    ''' <summary>
    ''' Writes straight to the device without checking FilterStateChanges or reading current state,
    ''' and leaves the stored fields alone, so the next ApplyStage replaces this with ColorOperation
    ''' and its arguments. Add sums arguments 1 and 2, so argument 1 becomes Diffuse and argument 2
    ''' stays whatever the device already holds; argument 0 is read only by three-operand
    ''' operations.
    ''' </summary>
    Public Sub ApplyColorBlending()
        StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.ColorOperation, CInt(TextureOperation.Add))
        StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.ColorArgument0, CInt(TextureArgument.TextureColor))
        StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.ColorArgument1, CInt(TextureArgument.Diffuse))

    End Sub
    ''' <summary>
    ''' Alpha counterpart of ApplyColorBlending, with the same behavior: unconditional writes,
    ''' stored fields untouched, and Add combining argument 1, Diffuse, with the device's existing
    ''' argument 2.
    ''' </summary>
    Public Sub ApplyTransparencyBlending()
        StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.AlphaOperation, CInt(TextureOperation.Add))
        StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.AlphaArgument0, CInt(TextureArgument.TextureColor))
        StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.AlphaArgument1, CInt(TextureArgument.Diffuse))

    End Sub
    ''' <summary>
    ''' Pushes only the three filter fields, to the sampler numbered by _Stage rather than
    ''' SamplerIndex, using the same two-branch rule as ApplyStage.
    ''' </summary>
    Public Sub ApplyTextureFilters()
        If StrongInternals.CoreReference.FilterStateChanges = False Or StrongInternals.CoreReference.IsPureDeviceVertexProcessing = True Then
            StrongInternals.CoreReference.Direct3DDevice.SetSamplerState(Me._Stage, SamplerStageStates.MinFilter, CInt(Me._MinFilter))
            StrongInternals.CoreReference.Direct3DDevice.SetSamplerState(Me._Stage, SamplerStageStates.MagFilter, CInt(Me._MagFilter))
            StrongInternals.CoreReference.Direct3DDevice.SetSamplerState(Me._Stage, SamplerStageStates.MipFilter, CInt(Me._MipFilter))
        Else
            ' The comparing branch reads and writes through DeviceVar, while the unconditional
            ' branch above writes through Direct3DDevice.
            With StrongInternals.CoreReference.DeviceVar.SamplerState.SamplerState(Me._Stage)
                If .MagFilter <> Me._MagFilter Then
                    .MagFilter = Me._MagFilter
                End If

                If .MinFilter <> Me._MinFilter Then
                    .MinFilter = Me._MinFilter
                End If

                If .MipFilter <> Me._MipFilter Then
                    .MipFilter = Me._MipFilter
                End If
            End With

        End If
    End Sub

    ''' <summary>
    ''' Makes the stage output the texture alone for both color and alpha by selecting argument 1
    ''' set to TextureColor. Fixed values are sent rather than the stored fields, so a later
    ''' ApplyStage undoes this.
    ''' </summary>
    Public Sub ApplyTextureOnlyBlending()
        If StrongInternals.CoreReference.FilterStateChanges = False Or StrongInternals.CoreReference.IsPureDeviceVertexProcessing = True Then
            StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.AlphaArgument1, CInt(TextureArgument.TextureColor))
            StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.AlphaOperation, CInt(TextureOperation.SelectArg1))
            StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.ColorArgument1, CInt(TextureArgument.TextureColor))
            StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.ColorOperation, CInt(TextureOperation.SelectArg1))
        Else
            ' As in ApplyTextureFilters, the comparing branch goes through DeviceVar.
            With StrongInternals.CoreReference.DeviceVar.TextureState.TextureState(Me._Stage)
                If .AlphaArgument1 <> TextureArgument.TextureColor Then
                    .AlphaArgument1 = TextureArgument.TextureColor
                End If

                If .AlphaOperation <> TextureOperation.SelectArg1 Then
                    .AlphaOperation = TextureOperation.SelectArg1
                End If

                If .ColorArgument1 <> TextureArgument.TextureColor Then
                    .ColorArgument1 = TextureArgument.TextureColor
                End If

                If .ColorOperation <> TextureOperation.SelectArg1 Then
                    .ColorOperation = TextureOperation.SelectArg1
                End If
            End With
        End If

    End Sub

    ''' <summary>
    ''' Sets color to Diffuse plus texture, an Add of arguments 1 and 2, and alpha to Diffuse times
    ''' texture, a Modulate of the same pair. Argument 0 is written in both branches, but neither
    ''' Add nor Modulate reads it. Like the other presets, it leaves the stored fields unchanged.
    ''' </summary>
    Public Sub ApplyTextureWithMaterialBlending()
        If StrongInternals.CoreReference.FilterStateChanges = False Or StrongInternals.CoreReference.IsPureDeviceVertexProcessing = True Then
            StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.AlphaArgument0, CInt(TextureArgument.Current))
            StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.AlphaArgument2, CInt(TextureArgument.TextureColor))
            StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.AlphaArgument1, CInt(TextureArgument.Diffuse))
            StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.AlphaOperation, CInt(TextureOperation.Modulate))
            StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.ColorArgument0, CInt(TextureArgument.Diffuse))
            StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.ColorArgument2, CInt(TextureArgument.TextureColor))
            StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.ColorArgument1, CInt(TextureArgument.Diffuse))
            StrongInternals.CoreReference.Direct3DDevice.SetTextureStageState(Me._Stage, TextureStageStates.ColorOperation, CInt(TextureOperation.Add))
        Else
            With StrongInternals.CoreReference.DeviceVar.TextureState.TextureState(Me._Stage)
                If .AlphaArgument0 <> TextureArgument.Current Then
                    .AlphaArgument0 = TextureArgument.Current
                End If

                If .AlphaArgument1 <> TextureArgument.Diffuse Then
                    .AlphaArgument1 = TextureArgument.Diffuse
                End If

                If .AlphaArgument2 <> TextureArgument.TextureColor Then
                    .AlphaArgument2 = TextureArgument.TextureColor
                End If

                If .AlphaOperation <> TextureOperation.Modulate Then
                    .AlphaOperation = TextureOperation.Modulate
                End If

                If .ColorArgument0 <> TextureArgument.Current Then
                    .ColorArgument0 = TextureArgument.Current
                End If

                If .ColorArgument2 <> TextureArgument.TextureColor Then
                    .ColorArgument2 = TextureArgument.TextureColor
                End If

                If .ColorArgument1 <> TextureArgument.Diffuse Then
                    .ColorArgument1 = TextureArgument.Diffuse
                End If

                If .ColorOperation <> TextureOperation.Add Then
                    .ColorOperation = TextureOperation.Add
                End If
            End With
        End If

    End Sub
    ''' <summary>
    ''' Set after the first Dispose(Boolean) call so the field reset runs only once; only
    ''' Dispose(Boolean) reads it.
    ''' </summary>
    Private disposedValue As Boolean
    ' Ce code est ajouté par Visual Basic pour permettre l'implémentation correcte du modèle Jetable.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' These fields are value types, so assigning Nothing stores each type's zero value
                ' (0, 0.0 or the enumeration's zero member) rather than releasing anything. For
                ' _ConstantColor this gives 0 instead of -1, and the sampler fields and
                ' TextureCoords are not reset.
                Me._AlphaArgument0 = Nothing
                Me._AlphaArgument1 = Nothing
                Me._AlphaArgument2 = Nothing
                Me._AlphaOperation = Nothing
                Me._BumpEnvironmentLuminanceOffset = Nothing
                Me._BumpEnvironmentLuminanceScale = Nothing
                Me._BumpEnvironmentMaterial00 = Nothing
                Me._BumpEnvironmentMaterial01 = Nothing
                Me._BumpEnvironmentMaterial10 = Nothing
                Me._BumpEnvironmentMaterial11 = Nothing
                Me._ColorArgument0 = Nothing
                Me._ColorArgument1 = Nothing
                Me._ColorArgument2 = Nothing
                Me._ColorOperation = Nothing
                Me._ConstantColor = Nothing
                Me._ResultArgument = Nothing
                Me._TextureTransform = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " Code de déplaçage ajouté par Visual Basic pour implémenter correctement le modèle Jetable. "
    ' Visual Basic a ajouté ce code pour implémenter correctement le modèle Jetable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ne pas changer. Avoir code de déplacement dans le sub Dispose(disposing As Boolean) ci-dessus.
        Dispose(True)
        ' Tells the runtime not to run a finalizer for this instance, since Dispose(True) has
        ' already done the cleanup.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
