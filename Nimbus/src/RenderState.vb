' Holds one object's Direct3D render-state values and passes them to a shared render manager in
' two ways. Each property setter stores the value in its Friend field and at once forwards it to
' the matching property of CoreReference.RenderManager. ApplyStage compares a fixed set of these
' fields against the manager's cached copies. Where one differs, it updates the cache and calls
' SetRenderState on CoreReference.DeviceVar. Restore puts a subset of fields back to fixed values
' and then runs ApplyStage, so the device ends up matching that baseline for the states ApplyStage
' covers.
Imports Nimbus.StrongInternals

Imports System.ComponentModel
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' The fields are Friend so ApplyStage, Restore and other code in the assembly can read and write
''' them without going through the setters. Writing a field directly does not inform the manager
''' until ApplyStage runs, and only for the states ApplyStage compares. The initializers are the
''' starting state, and for several blend and lighting fields they differ from what Restore writes.
''' </summary>
Public Class RenderState
    ''' <summary>
    ''' The material sources tell lighting where to take each color from. Ambient and emissive start
    ''' from the material, diffuse from the first vertex color and specular from the second vertex
    ''' color.
    ''' </summary>
    Friend _AmbientMaterialSource As ColorSource = ColorSource.Material
    Friend _DiffuseMaterialSource As ColorSource = ColorSource.Color1
    Friend _EmissiveMaterialSource As ColorSource = ColorSource.Material
    Friend _SpecularMaterialSource As ColorSource = ColorSource.Color2
    ''' <summary>
    ''' Starts True, but Restore sets it False. ApplyStage pushes it under
    ''' RenderStates.SpecularEnable.
    ''' </summary>
    Friend _SpecularEnable As Boolean = True
    ''' <summary>
    ''' Starts False, while Restore sets it True. With it off, the device takes lighting colors from
    ''' the material rather than the vertex colors named by the material sources.
    ''' </summary>
    Friend _ColorVertex As Boolean
    ''' <summary>
    ''' Restore leaves dithering alone, so after a Restore ApplyStage resends whatever value was
    ''' last set.
    ''' </summary>
    Friend _DitherEnable As Boolean = True
    ''' <summary>
    ''' Starts True with SourceAlpha and InvSourceAlpha factors, so a new instance blends by source
    ''' alpha. Restore turns blending off and sets the factors to One and Zero.
    ''' </summary>
    Friend _AlphaBlendEnable As Boolean = True
    Friend _AlphaFunction As Compare = Compare.Always
    Friend _AlphaTestEnable As Boolean
    ''' <summary>
    ''' Left at the Color structure default. ApplyStage compares it by packed ARGB value, not by
    ''' Color equality.
    ''' </summary>
    Friend _BlendFactor As Drawing.Color
    Friend _BlendOperation As BlendOperation = BlendOperation.Add
    Friend _SourceBlend As Blend = Blend.SourceAlpha
    Friend _DestinationBlend As Blend = Blend.InvSourceAlpha
    ''' <summary>
    ''' Neither this nor _VertexBlend is compared in ApplyStage. They reach the manager only through
    ''' their setters, which Restore calls.
    ''' </summary>
    Friend _TweenFactor As Single
    Friend _VertexBlend As VertexBlend = VertexBlend.Disable
    Friend _Lighting As Boolean = True
    Friend _PatchEdgeStyle As PatchEdge = PatchEdge.Discrete
    Friend _ZEnable As Boolean = True
    ''' <summary>
    ''' Restore leaves this alone. ApplyStage sends it under the device state
    ''' RenderStates.ZBufferWriteEnable.
    ''' </summary>
    Friend _ZWRITEENABLED As Boolean = True
    ''' <summary>
    ''' Restore copies this into _PointSize. Nothing in this class writes it, so unless other code
    ''' does, a Restore brings point size back to 1.
    ''' </summary>
    Friend PointSizeBackUp As Single = 1
    Friend _DepthBias As Single
    Friend _SlopeDepthBias As Single
    Friend _MaxTessellationLevel As Single = 1
    Friend _MinTessellationLevel As Single = 1
    Friend _AntiAliasedLineEnable As Boolean
    ''' <summary>
    ''' The setter clamps negative sizes to 0. Restore writes the field directly from
    ''' PointSizeBackUp and skips that clamp.
    ''' </summary>
    Friend _PointSize As Single = 1
    ''' <summary>
    ''' This flag, _pointSpriteEnabled and the point size limits and scale factors below reach the
    ''' manager only through their setters. ApplyStage and Restore never touch them.
    ''' </summary>
    Friend _pointscaleenabled As Boolean
    Friend _pointSpriteEnabled As Boolean

    Friend _MaxPointSize As Single = 64
    Friend _MinPointsize As Single = 1
    ''' <summary>
    ''' The S suffix makes the literal a Single. A, B and C start at 1, 0 and 0.
    ''' </summary>
    Friend _PointscaleA As Single = 1S
    Friend _PointscaleB As Single
    Friend _PointscaleC As Single
    ''' <summary>
    ''' There is one wrap setting for each texture-coordinate set, 0 through 15, all starting
    ''' Disabled. ApplyStage pushes each one under the matching RenderStates.WrapN, and Restore does
    ''' not reset them.
    ''' </summary>
    Friend _Wrap0 As WrapCoordinates = WrapCoordinates.Disabled
    Friend _Wrap1 As WrapCoordinates = WrapCoordinates.Disabled
    Friend _Wrap2 As WrapCoordinates = WrapCoordinates.Disabled
    Friend _Wrap3 As WrapCoordinates = WrapCoordinates.Disabled
    Friend _Wrap4 As WrapCoordinates = WrapCoordinates.Disabled
    Friend _Wrap5 As WrapCoordinates = WrapCoordinates.Disabled
    Friend _Wrap6 As WrapCoordinates = WrapCoordinates.Disabled
    Friend _Wrap7 As WrapCoordinates = WrapCoordinates.Disabled
    Friend _Wrap8 As WrapCoordinates = WrapCoordinates.Disabled
    Friend _Wrap9 As WrapCoordinates = WrapCoordinates.Disabled
    Friend _Wrap10 As WrapCoordinates = WrapCoordinates.Disabled
    Friend _Wrap11 As WrapCoordinates = WrapCoordinates.Disabled
    Friend _Wrap12 As WrapCoordinates = WrapCoordinates.Disabled
    Friend _Wrap13 As WrapCoordinates = WrapCoordinates.Disabled
    Friend _Wrap14 As WrapCoordinates = WrapCoordinates.Disabled
    Friend _Wrap15 As WrapCoordinates = WrapCoordinates.Disabled
    ''' <summary>
    ''' Forwarded by its setter only. ApplyStage and Restore do not touch fog.
    ''' </summary>
    Friend _FogEnabled As Boolean
    ''' <summary>
    ''' Backing field for Clipping. It starts True and ApplyStage compares it with the manager's
    ''' _Clipping.
    ''' </summary>
    Friend Clipping1 As Boolean = True

    ''' <summary>
    ''' Defaults to LessEqual. Restore leaves it unchanged, and ApplyStage checks it before any
    ''' other state.
    ''' </summary>
    Friend _ZFunction As Compare = Compare.LessEqual


    ''' <summary>
    ''' The setter keeps the local field and the manager's property in step. Separately, ApplyStage
    ''' compares this field with the manager's _ZBufferFunction field and may call the device
    ''' itself.
    ''' </summary>
    Public Property ZBufferFunction() As Compare
        Get
            Return _ZFunction
        End Get
        Set(ByVal Value As Compare)
            _ZFunction = Value

            CoreReference.RenderManager.ZBufferFunction = _ZFunction
        End Set
    End Property


    <Category("Misc")> <Description("Clipping enables the application to test if any triangle is within the view frustum, when enabled; any triangle that is not visible by the user will not be rendered.")> _
   Public Property Clipping() As Boolean
        Get
            Return Clipping1
        End Get
        Set(ByVal Value As Boolean)
            Clipping1 = Value
            CoreReference.RenderManager.Clipping = Value
        End Set
    End Property


    ''' <summary>
    ''' Declared Friend, so only code in this assembly can read or set it, and the setter forwards
    ''' straight to the manager's FogEnabled.
    ''' </summary>
    <Category("Misc")> _
    <DisplayName("Enable Fog Influence")> _
    <Description("If this property is set to True, the object/material will be partially or fully occluded by fog according to the fog settings if any. If set to false, this object will not be influenced by fog. (FogEnabled render State)")> _
    Friend Property FogEnabled() As Boolean
        Get
            Return _FogEnabled
        End Get
        Set(ByVal Value As Boolean)
            _FogEnabled = Value
            CoreReference.RenderManager.FogEnabled = _FogEnabled
        End Set
    End Property

    ''' <summary>
    ''' Browsable(False) hides it from a PropertyGrid. The getter's _pointscaleA is the same field
    ''' as _PointscaleA because Visual Basic identifiers ignore case.
    ''' </summary>
    <Browsable(False)> _
   Public Property PointScaleA() As Single
        Get
            Return _pointscaleA
        End Get
        Set(ByVal Value As Single)
            ' Unlike most setters here, the manager is called before the field is stored. If that
            ' call throws, the field keeps its old value.
            CoreReference.RenderManager.PointScaleA = Value
            _PointscaleA = Value
        End Set
    End Property
    ''' <summary>
    ''' Stores first, then forwards, the usual order in this class. ApplyStage never pushes the
    ''' scale factors.
    ''' </summary>
    <Browsable(False)> _
    Public Property PointScaleB() As Single
        Get
            Return _PointscaleB
        End Get
        Set(ByVal Value As Single)
            _PointscaleB = Value
            CoreReference.RenderManager.PointScaleB = Value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same manager-first order as PointScaleA. _pointscaleC in the getter is
    ''' _PointscaleC.
    ''' </summary>
    <Browsable(False)> _
    Public Property PointScaleC() As Single
        Get
            Return _pointscaleC
        End Get
        Set(ByVal Value As Single)
            CoreReference.RenderManager.PointScaleC = Value
            _PointscaleC = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts at 64 and is not checked against MinPointSize or PointSize. The value goes to the
    ''' manager exactly as given.
    ''' </summary>
    <Browsable(False)> _
    Public Property MaxPointSize() As Single
        Get
            Return _MaxPointSize
        End Get
        Set(ByVal Value As Single)
            _MaxPointSize = Value
            CoreReference.RenderManager.MaxPointSize = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts at 1. No ordering against MaxPointSize is enforced here.
    ''' </summary>
    <Browsable(False)> _
    Public Property MinPointSize() As Single
        Get
            Return _MinPointsize
        End Get
        Set(ByVal Value As Single)
            _MinPointsize = Value
            CoreReference.RenderManager.MinPointSize = Value
        End Set
    End Property
    ''' <summary>
    ''' Only the setter informs the manager. Changing _pointSpriteEnabled directly has no effect on
    ''' the manager or the device.
    ''' </summary>
    <Browsable(False)> _
       Public Property PointSpriteEnable() As Boolean
        Get
            Return _pointSpriteEnabled
        End Get
        Set(ByVal Value As Boolean)
            _pointSpriteEnabled = Value
            CoreReference.RenderManager.PointSpriteEnable = Value
        End Set
    End Property
    ''' <summary>
    ''' Turns point scaling on or off with the A, B and C factors above. Like them, it is forwarded
    ''' only by this setter.
    ''' </summary>
    <Browsable(False)> _
    Public Property PointScaleEnable() As Boolean
        Get
            Return _pointscaleenabled
        End Get
        Set(ByVal Value As Boolean)
            _pointscaleenabled = Value
            CoreReference.RenderManager.PointScaleEnable = Value
        End Set
    End Property
    ''' <summary>
    ''' ApplyStage compares and pushes this one, but Restore leaves it at its current value.
    ''' </summary>
    <Browsable(False)> _
    Public Property AntiAliasedLineEnable() As Boolean
        Get
            Return _AntiAliasedLineEnable
        End Get
        Set(ByVal Value As Boolean)
            _AntiAliasedLineEnable = Value
            CoreReference.RenderManager.AntiAliasedLineEnable = Value
        End Set
    End Property
    ''' <summary>
    ''' Restore assigns this through the property, so every Restore forwards 0 to the manager at
    ''' once. ApplyStage does not push it.
    ''' </summary>
    <Browsable(False)> _
    Public Property TweenFactor() As Single
        Get
            Return _TweenFactor
        End Get
        Set(ByVal Value As Single)
            _TweenFactor = Value
            CoreReference.RenderManager.TweenFactor = Value
        End Set
    End Property
    ''' <summary>
    ''' Restore also sets this through the property, forwarding VertexBlend.Disable to the manager
    ''' immediately.
    ''' </summary>
    <Browsable(False)> _
    Public Property VertexBlend() As VertexBlend
        Get
            Return _VertexBlend
        End Get
        Set(ByVal Value As VertexBlend)
            _VertexBlend = Value
            CoreReference.RenderManager.VertexBlend = Value
        End Set
    End Property
    ''' <summary>
    ''' Restore writes 0 to the field, and ApplyStage pushes it after the Clipping check.
    ''' </summary>
    <Browsable(False)> _
    Public Property DepthBias() As Single
        Get
            Return _DepthBias
        End Get
        Set(ByVal Value As Single)
            _DepthBias = Value
            CoreReference.RenderManager.DepthBias = Value
        End Set
    End Property
    ''' <summary>
    ''' Sent to the device as RenderStates.SlopeScaleDepthBias. Restore resets it to 0 along with
    ''' DepthBias.
    ''' </summary>
    <Browsable(False)> _
    Public Property SlopeScaleDepthBias() As Single
        Get
            Return _SlopeDepthBias
        End Get
        Set(ByVal Value As Single)
            _SlopeDepthBias = Value
            CoreReference.RenderManager.SlopeScaleDepthBias = Value
        End Set
    End Property
    ''' <summary>
    ''' The parameter is named value and the forwarding line spells it Value. Visual Basic ignores
    ''' case, so both refer to the same parameter.
    ''' </summary>
    <Category("Color Blending Properties")> _
    Public Property AmbientMaterialSource() As ColorSource
        Get
            Return _AmbientMaterialSource
        End Get
        Set(ByVal value As ColorSource)
            _AmbientMaterialSource = value
            CoreReference.RenderManager.AmbientMaterialSource = Value
        End Set
    End Property
    ''' <summary>
    ''' Shown in the grid as Enable Dither. Restore never resets it.
    ''' </summary>
    <Category("Misc")> _
     <DisplayName("Enable Dither")> _
     Public Property DitherEnable() As Boolean
        Get
            Return _DitherEnable
        End Get
        Set(ByVal Value As Boolean)
            _DitherEnable = Value
            CoreReference.RenderManager.DitherEnable = Value

        End Set
    End Property
    ''' <summary>
    ''' Shown as Enable Transparency. What blending produces also depends on SourceBlend,
    ''' DestinationBlend and BlendOperation.
    ''' </summary>
    <DisplayName("Enable Transparency")> _
    <Description("AlphaBlendEnable")> _
    <Category("Material Transparency")> _
    Public Property AlphaBlendEnable() As Boolean
        Get
            Return _AlphaBlendEnable
        End Get
        Set(ByVal Value As Boolean)
            _AlphaBlendEnable = Value
            CoreReference.RenderManager.AlphaBlendEnable = Value
        End Set
    End Property
    ''' <summary>
    ''' Shown as Transparency Function. It takes effect only while AlphaTestEnable is on.
    ''' </summary>
    <DisplayName("Transparency Function")> _
    <Description("AlphaFunction")> _
    <Category("Material Transparency")> _
    Public Property AlphaFunction() As Compare
        Get
            Return _AlphaFunction
        End Get
        Set(ByVal Value As Compare)
            _AlphaFunction = Value
            CoreReference.RenderManager.AlphaFunction = Value
        End Set
    End Property
    ''' <summary>
    ''' With the default AlphaFunction of Always, every pixel passes the test even when this is
    ''' enabled.
    ''' </summary>
    <Browsable(False)> _
    Public Property AlphaTestEnable() As Boolean
        Get
            Return _AlphaTestEnable
        End Get
        Set(ByVal Value As Boolean)
            _AlphaTestEnable = Value
            CoreReference.RenderManager.AlphaTestEnable = Value
        End Set
    End Property
    ''' <summary>
    ''' The device uses this only when a source or destination blend selects the blend factor.
    ''' ApplyStage sends it as a packed ARGB integer.
    ''' </summary>
    <Category("Color Blending Properties")> _
    Public Property BlendFactor() As Drawing.Color
        Get
            Return _BlendFactor
        End Get
        Set(ByVal Value As Drawing.Color)
            _BlendFactor = Value
            CoreReference.RenderManager.BlendFactor = Value
        End Set
    End Property
    ''' <summary>
    ''' Combines the source and destination terms. Restore sets it back to Add.
    ''' </summary>
    <Category("Color Blending Properties")> _
    Public Property BlendOperation() As BlendOperation
        Get
            Return _BlendOperation
        End Get
        Set(ByVal Value As BlendOperation)
            _BlendOperation = Value
            CoreReference.RenderManager.BlendOperation = Value
        End Set
    End Property
    ''' <summary>
    ''' Restore sets this True while a new instance starts False, so the first Restore can change
    ''' how lit colors are taken.
    ''' </summary>
    <Browsable(False)> _
    Public Property ColorVertex() As Boolean
        Get
            Return _ColorVertex
        End Get
        Set(ByVal value As Boolean)
            _ColorVertex = value
            CoreReference.RenderManager.ColorVertex = value
        End Set
    End Property
    ''' <summary>
    ''' Restore sets this to Zero, and with SourceBlend One that outputs the source color unchanged
    ''' when blending is on.
    ''' </summary>
    <Category("Color Blending Properties")> _
    Public Property DestinationBlend() As Blend
        Get
            Return _DestinationBlend
        End Get
        Set(ByVal Value As Blend)
            _DestinationBlend = Value
            CoreReference.RenderManager.DestinationBlend = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts at Color1, the first vertex color. Restore writes the same value back.
    ''' </summary>
    <Category("Color Blending Properties")> _
    Public Property DiffuseMaterialSource() As ColorSource
        Get
            Return _DiffuseMaterialSource
        End Get
        Set(ByVal Value As ColorSource)
            _DiffuseMaterialSource = Value
            CoreReference.RenderManager.DiffuseMaterialSource = Value
        End Set
    End Property
    <Category("Color Blending Properties")> _
    Public Property EmissiveMaterialSource() As ColorSource
        Get
            Return _EmissiveMaterialSource
        End Get
        Set(ByVal Value As ColorSource)
            _EmissiveMaterialSource = Value
            CoreReference.RenderManager.EmissiveMaterialSource = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts at Color2, the second vertex color. It is used when specular lighting is enabled.
    ''' </summary>
    <Category("Color Blending Properties")> _
    Public Property SpecularMaterialSource() As ColorSource
        Get
            Return _SpecularMaterialSource
        End Get
        Set(ByVal Value As ColorSource)
            _SpecularMaterialSource = Value
            CoreReference.RenderManager.SpecularMaterialSource = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Lighting() As Boolean
        Get
            Return _Lighting
        End Get
        Set(ByVal Value As Boolean)
            _Lighting = Value
            CoreReference.RenderManager.Lighting = Value
        End Set
    End Property
    ''' <summary>
    ''' Restore sets Discrete, the same value as the initializer.
    ''' </summary>
    <Browsable(False)> _
    Public Property PatchEdgeStyle() As PatchEdge
        Get
            Return _PatchEdgeStyle
        End Get
        Set(ByVal Value As PatchEdge)
            _PatchEdgeStyle = Value
            CoreReference.RenderManager.PatchEdgeStyle = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts at SourceAlpha, and Restore sets One.
    ''' </summary>
    <Category("Color Blending Properties")> _
    Public Property SourceBlend() As Blend
        Get
            Return _SourceBlend
        End Get
        Set(ByVal Value As Blend)
            _SourceBlend = Value
            CoreReference.RenderManager.SourceBlend = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts True; Restore turns it off.
    ''' </summary>
    <Category("Material Properties")> _
    Public Property SpecularEnable() As Boolean
        Get
            Return _SpecularEnable
        End Get
        Set(ByVal Value As Boolean)
            _SpecularEnable = Value
            CoreReference.RenderManager.SpecularEnable = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property ZWriteEnable() As Boolean
        Get
            Return _ZWRITEENABLED
        End Get
        Set(ByVal Value As Boolean)
            _ZWRITEENABLED = Value
            CoreReference.RenderManager.ZWriteEnable = Value
        End Set
    End Property
    ''' <summary>
    ''' Restore sets depth testing on. The write flag stays as last set.
    ''' </summary>
    <Browsable(False)> _
    Public Property ZEnable() As Boolean
        Get
            Return _ZEnable
        End Get
        Set(ByVal Value As Boolean)
            _ZEnable = Value
            CoreReference.RenderManager.ZEnable = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property PointSize() As Single
        Get
            Return _PointSize
        End Get
        Set(ByVal Value As Single)
            ' Negative sizes are clamped. For example, setting -3 stores and forwards 0, while 0
            ' and positive values pass through unchanged.
            If Value < 0 Then Value = 0
            _PointSize = Value
            CoreReference.RenderManager.PointSize = Value
        End Set
    End Property
    ''' <summary>
    ''' Restore sets both tessellation levels back to 1. Neither setter checks one level against the
    ''' other.
    ''' </summary>
    <Browsable(False)> _
    Public Property MaxTessellationLevel() As Single
        Get
            Return _MaxTessellationLevel
        End Get
        Set(ByVal Value As Single)
            _MaxTessellationLevel = Value
            CoreReference.RenderManager.MaxTessellationLevel = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property MinTessellationLevel() As Single
        Get
            Return _MinTessellationLevel
        End Get
        Set(ByVal Value As Single)
            _MinTessellationLevel = Value
            CoreReference.RenderManager.MinTessellationLevel = Value
        End Set
    End Property
    ''' <summary>
    ''' Wrap0 is the only wrap setting shown in the grid, labelled Wrap Texture UV. Wrap1 through
    ''' Wrap15 are hidden but behave the same way.
    ''' </summary>
    <Category("Material Properties")> _
    <DisplayName("Wrap Texture UV")> _
    Public Property Wrap0() As WrapCoordinates
        Get
            Return _Wrap0
        End Get
        Set(ByVal Value As WrapCoordinates)
            _Wrap0 = Value
            CoreReference.RenderManager.Wrap0 = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Wrap1() As WrapCoordinates
        Get
            Return _Wrap1
        End Get
        Set(ByVal Value As WrapCoordinates)
            _Wrap1 = Value
            CoreReference.RenderManager.Wrap1 = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Wrap2() As WrapCoordinates
        Get
            Return _Wrap2
        End Get
        Set(ByVal Value As WrapCoordinates)
            _Wrap2 = Value
            CoreReference.RenderManager.Wrap2 = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Wrap3() As WrapCoordinates
        Get
            Return _Wrap3
        End Get
        Set(ByVal Value As WrapCoordinates)
            _Wrap3 = Value
            CoreReference.RenderManager.Wrap3 = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Wrap4() As WrapCoordinates
        Get
            Return _Wrap4
        End Get
        Set(ByVal Value As WrapCoordinates)
            _Wrap4 = Value
            CoreReference.RenderManager.Wrap4 = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Wrap5() As WrapCoordinates
        Get
            Return _Wrap5
        End Get
        Set(ByVal Value As WrapCoordinates)
            _Wrap5 = Value
            CoreReference.RenderManager.Wrap5 = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Wrap6() As WrapCoordinates
        Get
            Return _Wrap6
        End Get
        Set(ByVal Value As WrapCoordinates)
            _Wrap6 = Value
            CoreReference.RenderManager.Wrap6 = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Wrap7() As WrapCoordinates
        Get
            Return _Wrap7
        End Get
        Set(ByVal Value As WrapCoordinates)
            _Wrap7 = Value
            CoreReference.RenderManager.Wrap7 = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Wrap8() As WrapCoordinates
        Get
            Return _Wrap8
        End Get
        Set(ByVal Value As WrapCoordinates)
            _Wrap8 = Value
            CoreReference.RenderManager.Wrap8 = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Wrap9() As WrapCoordinates
        Get
            Return _Wrap9
        End Get
        Set(ByVal Value As WrapCoordinates)
            _Wrap9 = Value
            CoreReference.RenderManager.Wrap9 = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Wrap10() As WrapCoordinates
        Get
            Return _Wrap10
        End Get
        Set(ByVal Value As WrapCoordinates)
            _Wrap10 = Value
            CoreReference.RenderManager.Wrap10 = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Wrap11() As WrapCoordinates
        Get
            Return _Wrap11
        End Get
        Set(ByVal Value As WrapCoordinates)
            _Wrap11 = Value
            CoreReference.RenderManager.Wrap11 = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Wrap12() As WrapCoordinates
        Get
            Return _Wrap12
        End Get
        Set(ByVal Value As WrapCoordinates)
            _Wrap12 = Value
            CoreReference.RenderManager.Wrap12 = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Wrap13() As WrapCoordinates
        Get
            Return _Wrap13
        End Get
        Set(ByVal Value As WrapCoordinates)
            _Wrap13 = Value
            CoreReference.RenderManager.Wrap13 = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Wrap14() As WrapCoordinates
        Get
            Return _Wrap14
        End Get
        Set(ByVal Value As WrapCoordinates)
            _Wrap14 = Value
            CoreReference.RenderManager.Wrap14 = Value
        End Set
    End Property
    <Browsable(False)> _
    Public Property Wrap15() As WrapCoordinates
        Get
            Return _Wrap15
        End Get
        Set(ByVal Value As WrapCoordinates)
            _Wrap15 = Value
            CoreReference.RenderManager.Wrap15 = Value
        End Set
    End Property
    ''' <summary>
    ''' Overridable, so a subclass can extend the reset. The values written here differ from the
    ''' initializers for AlphaBlendEnable (False), ColorVertex (True), SourceBlend (One),
    ''' DestinationBlend (Zero) and SpecularEnable (False).
    ''' </summary>
    Public Overridable Sub Restore()
        ' Most fields are written directly rather than through the properties, so the manager is
        ' not told about them here. The ApplyStage call at the end does the comparing and pushing.
        _AmbientMaterialSource = ColorSource.Material
        _DiffuseMaterialSource = ColorSource.Color1
        _EmissiveMaterialSource = ColorSource.Material
        _SpecularMaterialSource = ColorSource.Color2
        _AlphaBlendEnable = False
        _AlphaFunction = Compare.Always
        _AlphaTestEnable = False
        _BlendFactor = System.Drawing.Color.Empty
        _BlendOperation = BlendOperation.Add
        _ColorVertex = True
        _DestinationBlend = Blend.Zero
        _Lighting = True
        _PatchEdgeStyle = PatchEdge.Discrete
        _SourceBlend = Blend.One
        _SpecularEnable = False
        ' These two lines assign properties, not fields, so the manager hears about them right
        ' away, unlike the plain field writes around them.
        TweenFactor = 0
        VertexBlend = VertexBlend.Disable
        _ZEnable = True
        ' Point size goes back to PointSizeBackUp rather than a literal.
        _PointSize = PointSizeBackUp
        _DepthBias = 0
        _SlopeDepthBias = 0
        _MinTessellationLevel = 1
        _MaxTessellationLevel = 1
        ' Only fields that now differ from the manager's cache reach the device. A second Restore
        ' with no changes in between sends no SetRenderState calls.
        ApplyStage()
    End Sub
    ''' <summary>
    ''' Brings the device into line with this object for the states below. For each one, it reads
    ''' the manager's cached field and, only if it differs, stores the new value there and calls
    ''' SetRenderState, so unchanged states cost no device call. The cached fields record what was
    ''' last sent this way. If device state is changed without updating them, a later comparison can
    ''' skip a call the device needed.
    ''' </summary>
    Public Overridable Sub ApplyStage()
        ' Any exception ends the whole pass. States after the failing one are not compared, and
        ' the exception is not passed on to the caller.
        Try
            ' Inside With, the leading-dot names are the manager's fields, not its properties, so
            ' none of the manager's setters run from here.
            With CoreReference.RenderManager
                If ._ZBufferFunction <> _ZFunction Then
                    ._ZBufferFunction = _ZFunction
                    ' The cache is written before the device call. If SetRenderState throws, the
                    ' cache already holds the new value and a later ApplyStage will not retry it.
                    CoreReference.DeviceVar.SetRenderState(RenderStates.ZBufferFunction, _ZFunction)
                End If
                If ._AmbientMaterialSource <> _AmbientMaterialSource Then
                    ._AmbientMaterialSource = _AmbientMaterialSource
                    CoreReference.DeviceVar.SetRenderState(RenderStates.AmbientMaterialSource, _AmbientMaterialSource)
                End If
                ' Dither follows the same compare, cache and SetRenderState pattern as the other
                ' states.
                If ._DitherEnable <> _DitherEnable Then
                    ._DitherEnable = _DitherEnable
                    CoreReference.DeviceVar.SetRenderState(RenderStates.DitherEnable, _DitherEnable)
                End If
                If ._AlphaBlendEnable <> _AlphaBlendEnable Then
                    ._AlphaBlendEnable = _AlphaBlendEnable
                    CoreReference.DeviceVar.SetRenderState(RenderStates.AlphaBlendEnable, _AlphaBlendEnable)
                End If
                If ._AlphaFunction <> _AlphaFunction Then
                    ._AlphaFunction = _AlphaFunction
                    CoreReference.DeviceVar.SetRenderState(RenderStates.AlphaFunction, _AlphaFunction)
                End If
                If ._AlphaTestEnable <> _AlphaTestEnable Then
                    ._AlphaTestEnable = _AlphaTestEnable
                    CoreReference.DeviceVar.SetRenderState(RenderStates.AlphaTestEnable, _AlphaTestEnable)
                End If
                ' Compares packed ARGB values because Color equality also looks at how the color
                ' was made. Color.Red and Color.FromArgb(255, 255, 0, 0) are unequal as Colors,
                ' yet both give the same ToArgb, so no device call is made.
                If ._BlendFactor.ToArgb <> _BlendFactor.ToArgb Then
                    ._BlendFactor = _BlendFactor
                    ' The device receives the integer from ToArgb, not the Color itself.
                    CoreReference.DeviceVar.SetRenderState(RenderStates.BlendFactor, _BlendFactor.ToArgb)
                End If
                If ._BlendOperation <> _BlendOperation Then
                    ._BlendOperation = _BlendOperation
                    CoreReference.DeviceVar.SetRenderState(RenderStates.BlendOperation, _BlendOperation)
                End If
                If ._ColorVertex <> _ColorVertex Then
                    ._ColorVertex = _ColorVertex
                    CoreReference.DeviceVar.SetRenderState(RenderStates.ColorVertex, _ColorVertex)
                End If
                If ._DestinationBlend <> _DestinationBlend Then
                    ._DestinationBlend = _DestinationBlend
                    CoreReference.DeviceVar.SetRenderState(RenderStates.DestinationBlend, _DestinationBlend)
                End If
                If ._DiffuseMaterialSource <> _DiffuseMaterialSource Then
                    ._DiffuseMaterialSource = _DiffuseMaterialSource
                    CoreReference.DeviceVar.SetRenderState(RenderStates.DiffuseMaterialSource, _DiffuseMaterialSource)
                End If
                If ._EmissiveMaterialSource <> _EmissiveMaterialSource Then
                    ._EmissiveMaterialSource = _EmissiveMaterialSource
                    CoreReference.DeviceVar.SetRenderState(RenderStates.EmissiveMaterialSource, _EmissiveMaterialSource)
                End If
                If ._SpecularMaterialSource <> _SpecularMaterialSource Then
                    ._SpecularMaterialSource = _SpecularMaterialSource
                    CoreReference.DeviceVar.SetRenderState(RenderStates.SpecularMaterialSource, _SpecularMaterialSource)
                End If
                If ._Lighting <> _Lighting Then
                    ._Lighting = _Lighting
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Lighting, _Lighting)
                End If
                If ._PatchEdgeStyle <> _PatchEdgeStyle Then
                    ._PatchEdgeStyle = _PatchEdgeStyle
                    CoreReference.DeviceVar.SetRenderState(RenderStates.PatchEdgeStyle, _PatchEdgeStyle)
                End If
                If ._SourceBlend <> _SourceBlend Then
                    ._SourceBlend = _SourceBlend
                    CoreReference.DeviceVar.SetRenderState(RenderStates.SourceBlend, _SourceBlend)
                End If
                If ._SpecularEnable <> _SpecularEnable Then
                    ._SpecularEnable = _SpecularEnable
                    CoreReference.DeviceVar.SetRenderState(RenderStates.SpecularEnable, _SpecularEnable)
                End If
                If ._ZEnable <> _ZEnable Then
                    ._ZEnable = _ZEnable
                    CoreReference.DeviceVar.SetRenderState(RenderStates.ZEnable, _ZEnable)
                End If
                If ._ZWRITEENABLED <> _ZWRITEENABLED Then
                    ._ZWRITEENABLED = _ZWRITEENABLED
                    ' The local and cache names are _ZWRITEENABLED, but the device state is
                    ' RenderStates.ZBufferWriteEnable.
                    CoreReference.DeviceVar.SetRenderState(RenderStates.ZBufferWriteEnable, _ZWRITEENABLED)
                End If
                If ._PointSize <> _PointSize Then
                    ._PointSize = _PointSize
                    ' Uses the field as Restore or the setter left it. A value written directly to
                    ' _PointSize skips the negative clamp.
                    CoreReference.DeviceVar.SetRenderState(RenderStates.PointSize, _PointSize)
                End If
                If ._SlopeDepthBias <> _SlopeDepthBias Then
                    ._SlopeDepthBias = _SlopeDepthBias
                    CoreReference.DeviceVar.SetRenderState(RenderStates.SlopeScaleDepthBias, _SlopeDepthBias)
                End If
                ' The local field is Clipping1 and the manager's cache is _Clipping. The Clipping
                ' property writes Clipping1.
                If ._Clipping <> Clipping1 Then
                    ._Clipping = Clipping1
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Clipping, Clipping1)
                End If
                If ._DepthBias <> _DepthBias Then
                    ._DepthBias = _DepthBias
                    CoreReference.DeviceVar.SetRenderState(RenderStates.DepthBias, _DepthBias)
                End If
                ' The maximum level is pushed before the minimum. Both come from the two
                ' tessellation fields that Restore sets to 1.
                If ._MaxTessellationLevel <> _MaxTessellationLevel Then
                    ._MaxTessellationLevel = _MaxTessellationLevel
                    CoreReference.DeviceVar.SetRenderState(RenderStates.MaxTessellationLevel, _MaxTessellationLevel)
                End If
                If ._MinTessellationLevel <> _MinTessellationLevel Then
                    ._MinTessellationLevel = _MinTessellationLevel
                    CoreReference.DeviceVar.SetRenderState(RenderStates.MinTessellationLevel, _MinTessellationLevel)
                End If
                If ._AntiAliasedLineEnable <> _AntiAliasedLineEnable Then
                    ._AntiAliasedLineEnable = _AntiAliasedLineEnable
                    CoreReference.DeviceVar.SetRenderState(RenderStates.AntiAliasedLineEnable, _AntiAliasedLineEnable)
                End If
                ' The sixteen wrap checks run in index order. Each sends its WrapCoordinates value
                ' under the RenderStates entry with the same number.
                If ._Wrap0 <> _Wrap0 Then
                    ._Wrap0 = _Wrap0
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap0, _Wrap0)
                End If
                If ._Wrap1 <> _Wrap1 Then
                    ._Wrap1 = _Wrap1
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap1, _Wrap1)
                End If
                If ._Wrap2 <> _Wrap2 Then
                    ._Wrap2 = _Wrap2
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap2, _Wrap2)
                End If
                If ._Wrap3 <> _Wrap3 Then
                    ._Wrap3 = _Wrap3
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap3, _Wrap3)
                End If
                If ._Wrap4 <> _Wrap4 Then
                    ._Wrap4 = _Wrap4
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap4, _Wrap4)
                End If
                If ._Wrap5 <> _Wrap5 Then
                    ._Wrap5 = _Wrap5
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap5, _Wrap5)
                End If
                If ._Wrap6 <> _Wrap6 Then
                    ._Wrap6 = _Wrap6
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap6, _Wrap6)
                End If
                If ._Wrap7 <> _Wrap7 Then
                    ._Wrap7 = _Wrap7
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap7, _Wrap7)
                End If
                If ._Wrap8 <> _Wrap8 Then
                    ._Wrap8 = _Wrap8
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap8, _Wrap8)
                End If
                If ._Wrap9 <> _Wrap9 Then
                    ._Wrap9 = _Wrap9
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap9, _Wrap9)
                End If
                If ._Wrap10 <> _Wrap10 Then
                    ._Wrap10 = _Wrap10
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap10, _Wrap10)
                End If
                If ._Wrap11 <> _Wrap11 Then
                    ._Wrap11 = _Wrap11
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap11, _Wrap11)
                End If
                If ._Wrap12 <> _Wrap12 Then
                    ._Wrap12 = _Wrap12
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap12, _Wrap12)
                End If
                If ._Wrap13 <> _Wrap13 Then
                    ._Wrap13 = _Wrap13
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap13, _Wrap13)
                End If
                If ._Wrap14 <> _Wrap14 Then
                    ._Wrap14 = _Wrap14
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap14, _Wrap14)
                End If
                ' Last state checked. The point-scale, point-sprite, fog, tween and vertex-blend
                ' values are not part of this pass.
                If ._Wrap15 <> _Wrap15 Then
                    ._Wrap15 = _Wrap15
                    CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap15, _Wrap15)
                End If

            End With


        Catch ex As Exception
        End Try

    End Sub
End Class
