Imports System.Drawing
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' The render state class is used to set all of the device render states and make trheme easy to access by references any changes madew to the device
''' render states will not take any effect if the render state manager diped in the next line of code.
''' </summary>
''' <remarks>This is a unstrucial class that should only be disposed to save resources. The render state manager class is an singleton
''' and its intance is stored in the core class and is used statically within the core class to set all device react to render state changes
''' automaticly.</remarks>
Friend Class RenderStateManager
    Implements IDisposable
#Region "Member Variables"
    ''' <summary>
    ''' Each field mirrors one device render state, and the initializers are the values a new
    ''' instance sends on its first ApplyStage. The fields are Friend, so other engine code can
    ''' write them directly. Such a write changes only the cache, and the device sees it only when
    ''' ApplyStage runs. A direct write also means a later property set to that value makes no
    ''' device call.
    ''' </summary>
    Friend _NormalizeNormals As Boolean 'Global
    ''' <summary>
    ''' Stored as packed ARGB because the device takes the ambient color as an Integer.
    ''' Color.Gray.ToArgb() is 0xFF808080.
    ''' </summary>
    Friend _AmbientColor As Integer = Color.Gray.ToArgb() 'Global
    Friend _AmbientMaterialSource As ColorSource = ColorSource.Material 'Global
    Friend _DiffuseMaterialSource As ColorSource = ColorSource.Color1 'Global
    Friend _EmissiveMaterialSource As ColorSource = ColorSource.Material 'Global
    Friend _SpecularMaterialSource As ColorSource = ColorSource.Color2 'Global
    Friend _SpecularEnable As Boolean = True 'Global
    ''' <summary>
    ''' Starts False; Restore sets it to True and Dispose back to False.
    ''' </summary>
    Friend _ColorVertex As Boolean 'Global
    Friend _Clipping As Boolean = True 'Global
    Friend _AlphaBlendEnable As Boolean = True 'Global
    Friend _AlphaFunction As Compare = Compare.Always 'Global
    Friend _AlphaTestEnable As Boolean 'Global
    Friend _BlendFactor As Color 'Global
    Friend _BlendOperation As BlendOperation = BlendOperation.Add 'Global
    Friend _SourceBlend As Blend = Blend.SourceAlpha 'Global
    Friend _DestinationBlend As Blend = Blend.InvSourceAlpha 'Global
    Friend _DitherEnable As Boolean = True 'Global
    Friend _TweenFactor As Single 'Global
    Friend _VertexBlend As VertexBlend = VertexBlend.Disable 'Global
    Friend _Lighting As Boolean = True 'Global
    Friend _PatchEdgeStyle As PatchEdge = PatchEdge.Discrete 'Global
    Friend _ZEnable As Boolean = True 'Global
    Friend _ZWRITEENABLED As Boolean = True 'Global
    ''' <summary>
    ''' Never sent to the device by itself; Restore copies it into _PointSize.
    ''' </summary>
    Friend PointSizeBackUp As Single = 1.0F 'PointSizeBackUp
    Friend _DepthBias As Single 'Global
    Friend _SlopeDepthBias As Single 'Global
    Friend _MaxTessellationLevel As Single = 1.0F 'Global
    Friend _MinTessellationLevel As Single = 1.0F 'Global
    Friend _AntiAliasedLineEnable As Boolean 'Global
    Friend _PointSize As Single = 1.0F 'Global
    Friend _pointscaleenabled As Boolean 'Global
    Friend _pointSpriteEnabled As Boolean 'Global
    Friend _MaxPointSize As Single = 64.0! 'Global
    Friend _MinPointsize As Single = 1.0F 'Global
    Friend _PointscaleA As Single = 1.0! 'Global
    Friend _PointscaleB As Single 'Global
    Friend _PointscaleC As Single 'Global
    ''' <summary>
    ''' One field per texture-coordinate set 0 through 15, each sent to the matching
    ''' RenderStates.WrapN. All start at the enum's zero value.
    ''' </summary>
    Friend _Wrap0 As WrapCoordinates 'Global
    Friend _Wrap1 As WrapCoordinates 'Global
    Friend _Wrap2 As WrapCoordinates 'Global
    Friend _Wrap3 As WrapCoordinates 'Global
    Friend _Wrap4 As WrapCoordinates 'Global
    Friend _Wrap5 As WrapCoordinates 'Global
    Friend _Wrap6 As WrapCoordinates 'Global
    Friend _Wrap7 As WrapCoordinates 'Global
    Friend _Wrap8 As WrapCoordinates 'Global
    Friend _Wrap9 As WrapCoordinates 'Global
    Friend _Wrap10 As WrapCoordinates 'Global
    Friend _Wrap11 As WrapCoordinates 'Global
    Friend _Wrap12 As WrapCoordinates 'Global
    Friend _Wrap13 As WrapCoordinates 'Global
    Friend _Wrap14 As WrapCoordinates 'Global
    Friend _Wrap15 As WrapCoordinates 'Global
    Friend _FogEnabled As Boolean 'Global
    Friend _FogColor As Color 'Global
    Friend _FogDencity As Single = 1.0! 'Global
    Friend _FogEnd As Single = 1.0! 'Global
    Friend _FogStart As Single 'Global
    Friend _FogTableMode As FogMode = FogMode.None 'Global
    Friend _FogVertexMode As FogMode = FogMode.None 'Global
    Friend _RangeFogEnable As Boolean 'Global
    Friend _IndexedVertexBlending As Boolean 'Global
    Friend _LastPixel As Boolean = True 'Global
    ''' <summary>
    ''' Starts True, so ApplyStage sends True to a new device unless it is changed first.
    ''' </summary>
    Friend _LocalViewer As Boolean = True 'Global
    Friend _MultiSampleAntialias As Boolean = True 'Global
    Friend _ReferenceAlpha As Integer 'Global
    Friend _ReferenceStencil As Integer 'Global
    Friend _StencilEnabled As Boolean 'Global
    Friend _SeparateAlphaBlendEnabled As Boolean 'Global
    Friend _StencilFail As StencilOperation = StencilOperation.Keep 'Global
    Friend _StencilFunction As Compare = Compare.Always 'Global
    ''' <summary>
    ''' -1 as an Integer has all 32 bits set (0xFFFFFFFF), so by default every stencil bit takes
    ''' part in the stencil test.
    ''' </summary>
    Friend _StencilMask As Integer = -1 'Global
    Friend _StencilPass As StencilOperation = StencilOperation.Keep 'Global
    Friend _StencilWriteMask As Integer = -1 'Global
    Friend _StencilZBufferFail As StencilOperation = StencilOperation.Keep 'Global
    Friend _TextureFactor As Integer 'Global
    Friend _TwoSidedStencilMode As Boolean 'Global
    Friend _ZBufferFunction As Compare = Compare.LessEqual 'Global
    Friend _CounterClockwiseStencilFail As StencilOperation = StencilOperation.Keep 'Global
    Friend _CounterClockwiseStencilFunction As Compare = Compare.Always 'Global
    Friend _CounterClockwiseStencilPass As StencilOperation = StencilOperation.Keep 'Global
    Friend _CounterClockwiseStencilZBufferFail As StencilOperation = StencilOperation.Keep 'Global
    Friend _ColorWriteEnable As ColorWriteEnable = ColorWriteEnable.RedGreenBlueAlpha 'Global
    Friend _ColorWriteEnable1 As ColorWriteEnable = ColorWriteEnable.RedGreenBlueAlpha 'Global
    Friend _ColorWriteEnable2 As ColorWriteEnable = ColorWriteEnable.RedGreenBlueAlpha 'Global
    Friend _ColorWriteEnable3 As ColorWriteEnable = ColorWriteEnable.RedGreenBlueAlpha 'Global
    ''' <summary>
    ''' Set after the first Dispose(Boolean) call so the cleanup below runs only once.
    ''' </summary>
    Private disposedValue As Boolean
#End Region
#Region "Public Properties"
    ''' <summary>
    ''' Gets or sets a value that activates one of possibly four simultaneous render targets.
    ''' </summary>
    ''' <returns><see cref="Microsoft.DirectX.Direct3D.ColorWriteEnable">ColorWriteEnable</see> flags that specify the render target index.
    ''' </returns>
    Public Property ColorWriteEnabled() As Microsoft.DirectX.Direct3D.ColorWriteEnable
        Get
            Return _ColorWriteEnable
        End Get
        Set(ByVal Value As Microsoft.DirectX.Direct3D.ColorWriteEnable)
            ' The device is called only when the new value differs from the cache, so setting the
            ' same value twice costs one device call. This relies on the cache matching the
            ' device. If the device state is changed outside this class, a later set to the cached
            ' value is skipped and the device keeps the outside value.
            If Not Value = _ColorWriteEnable Then
                _ColorWriteEnable = Value
                ' The four ColorWriteEnabled properties map in order to ColorWriteEnable,
                ' ColorWriteEnable1, ColorWriteEnable2 and ColorWriteEnable3 on the device. Each
                ' holds channel flags, and the initial RedGreenBlueAlpha leaves all four channels
                ' writable.
                StrongInternals.CoreReference.DeviceVar.RenderState.ColorWriteEnable = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value that activates one of possibly four simultaneous render targets.
    ''' </summary>
    ''' <returns><see cref="Microsoft.DirectX.Direct3D.ColorWriteEnable">ColorWriteEnable</see> flags that specify the render target index.
    ''' </returns>
    Public Property ColorWriteEnabled1() As Microsoft.DirectX.Direct3D.ColorWriteEnable
        Get
            Return _ColorWriteEnable1
        End Get
        Set(ByVal Value As Microsoft.DirectX.Direct3D.ColorWriteEnable)
            If Not Value = _ColorWriteEnable1 Then
                _ColorWriteEnable1 = Value
                StrongInternals.CoreReference.DeviceVar.RenderState.ColorWriteEnable1 = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value that activates one of possibly four simultaneous render targets.
    ''' </summary>
    ''' <returns><see cref="Microsoft.DirectX.Direct3D.ColorWriteEnable">ColorWriteEnable</see> flags that specify the render target index.
    ''' </returns>
    Public Property ColorWriteEnabled2() As Microsoft.DirectX.Direct3D.ColorWriteEnable
        Get
            Return _ColorWriteEnable2
        End Get
        Set(ByVal Value As Microsoft.DirectX.Direct3D.ColorWriteEnable)
            If Not Value = _ColorWriteEnable2 Then
                _ColorWriteEnable2 = Value
                StrongInternals.CoreReference.DeviceVar.RenderState.ColorWriteEnable2 = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value that activates one of possibly four simultaneous render targets.
    ''' </summary>
    ''' <returns><see cref="Microsoft.DirectX.Direct3D.ColorWriteEnable">ColorWriteEnable</see> flags that specify the render target index.
    ''' </returns>
    Public Property ColorWriteEnabled3() As Microsoft.DirectX.Direct3D.ColorWriteEnable
        Get
            Return _ColorWriteEnable3
        End Get
        Set(ByVal Value As Microsoft.DirectX.Direct3D.ColorWriteEnable)
            If Not Value = _ColorWriteEnable3 Then
                _ColorWriteEnable3 = Value
                StrongInternals.CoreReference.DeviceVar.RenderState.ColorWriteEnable3 = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the fog color.
    ''' </summary>
    ''' <returns>A color value that represents the fog color.</returns>
    Public Property FogColor() As Color
        Get
            Return _FogColor
        End Get
        Set(ByVal Value As Color)
            ' Color equality compares more than the ARGB value. Color.Red and Color.FromArgb(255,
            ' 255, 0, 0) are unequal, so switching between them makes a device call with the same
            ' fog color.
            If Not Value = _FogColor Then
                _FogColor = Value
                ' There is no exception handling in this setter. A missing core or device, or a
                ' device error, reaches the caller after _FogColor has already changed.
                StrongInternals.CoreReference.DeviceVar.RenderState.FogColor = Value
            End If
        End Set
    End Property


    ''' <summary>Gets values that indicate the distance factor used in fog formulas for exponential modes.</summary>
    ''' <returns>A single value to represent the fog distance factor.  Default is 1.0.</returns>
    Public Property FogDensity() As Single
        Get
            Return _FogDencity
        End Get
        Set(ByVal Value As Single)
            If Not _FogDencity = Value Then
                _FogDencity = Value
                ' Any Single is passed through, including zero and negative densities. No
                ' exception handling is present, so device errors reach the caller with the field
                ' already changed.
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.FogDensity, _FogDencity)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets values that indicates the end fogging distance under render states.
    ''' </summary>
    Public Property FogEnd() As Single
        Get
            Return _FogEnd
        End Get
        Set(ByVal Value As Single)
            ' Only values of 0 or more are taken. Values such as -0.1, and
            ' NaN, are dropped without notice and the previous end value stays. Not applies to the
            ' whole comparison Value = _FogEnd, because comparison binds tighter than Not. AndAlso
            ' and And share one precedence level and are read left to right, so the three tests
            ' form a single conjunction.
            If Not Value = _FogEnd AndAlso Value >= 0 Then
                _FogEnd = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.FogEnd, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets values that specifies the minimum fog value under render states.
    ''' </summary>
    Public Property FogStart() As Single
        Get
            Return _FogStart
        End Get
        Set(ByVal Value As Single)
            ' Same lower bound of 0 as FogEnd. The two are checked independently, and no ordering
            ' between FogStart and FogEnd is enforced here.
            If Not Value = _FogStart AndAlso Value >= 0 Then
                _FogStart = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.FogStart, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value that determines which fog formula used.
    ''' </summary>
    ''' <returns>An operator of one of possibly four operators in a fog formula.</returns>
    Public Property FogTableMode() As FogMode
        Get
            Return _FogTableMode
        End Get
        Set(ByVal Value As FogMode)
            If Not Value = _FogTableMode Then
                _FogTableMode = Value
                ' The enum is cast to Integer so the integer overload of SetRenderState is used,
                ' and the device receives the enum's underlying value. The other enum-valued
                ' states below follow the same pattern.
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.FogTableMode, CInt(Value))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value that determines which fog formula is used.
    ''' </summary>
    ''' <returns>An operator used in fog formulas</returns>
    Public Property FogVertexMode() As FogMode
        Get
            Return _FogVertexMode
        End Get
        Set(ByVal Value As FogMode)
            If Not Value = _FogVertexMode Then
                _FogVertexMode = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.FogVertexMode, CInt(Value))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that enable the fog range.
    ''' </summary>
    Public Property RangeFogEnable() As Boolean
        Get
            Return _RangeFogEnable
        End Get
        Set(ByVal Value As Boolean)
            If Not Value = _RangeFogEnable Then
                _RangeFogEnable = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.RangeFogEnable, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that determines if Indexed blending is enabled.
    ''' </summary>
    Public Property IndexedVertexBlending() As Boolean
        Get
            Return _IndexedVertexBlending
        End Get
        Set(ByVal Value As Boolean)
            If Not Value = _IndexedVertexBlending Then
                _IndexedVertexBlending = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.IndexedVertexBlendEnable, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that activates the last-pixel drawing convention.
    ''' </summary>
    ''' <value>Set to True to activate the convention; otherwise, set to False. The default value is True.</value>
    ''' <remarks>
    ''' he last-pixel drawing convention draws the last pixel of the line, while the first-pixel convention draws the first pixel. 
    ''' In most cases, the output for first and last pixels is the same. However, if you are using z-buffering or alpha-blending, 
    ''' the output pixel value could change depending on which convention is used.
    ''' </remarks>
    Public Property LastPixel() As Boolean
        Get
            Return _LastPixel
        End Get
        Set(ByVal Value As Boolean)
            If Not Value = _LastPixel Then
                _LastPixel = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.LastPixel, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets'Sets a value that indicates whether the world, view, and projection transformations are performed on the observer's position in the view space. These calculations are performed to determine the direction of specular highlights.
    ''' </summary>
    ''' <value>Set to true to use the observer's local position during specular calculations; set to false to use the default view space position vector of (0, 0, -1, 1).</value>
    ''' <remarks>
    ''' <para>
    ''' The default value is false to avoid incorrect calculations. No set of world, view, and projection transformations will 
    ''' position the camera directly behind any vertex in the lighting calculation. However, setting this value to true can cause 
    ''' the lighting calculation to require more time.
    ''' </para>
    ''' </remarks>
    Public Property LocalViewer() As Boolean
        Get
            Return _LocalViewer
        End Get
        Set(ByVal Value As Boolean)
            If Not _LocalViewer = Value Then
                _LocalViewer = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.LocalViewer, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Constant. Enables or disables multisampling. The default value is true.
    ''' </summary>
    Public Property MultiSampleAntialias() As Boolean
        Get
            Return _MultiSampleAntialias
        End Get
        Set(ByVal Value As Boolean)
            If Not _MultiSampleAntialias = Value Then
                _MultiSampleAntialias = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.MultisampleAntialias, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the reference value against which alpha values are tested.
    ''' </summary>
    ''' <returns>An integer value that represents the alpha testing value.  
    ''' A value in the range 0x00000000 through 0x000000ff</returns>
    Public Property ReferenceAlpha() As Integer
        Get
            Return _ReferenceAlpha
        End Get
        Set(ByVal Value As Integer)
            ' No range check is made here; the value is cached and sent exactly as given.
            If Not Value = _ReferenceAlpha Then
                _ReferenceAlpha = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ReferenceAlpha, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the reference value for stencil test operations.
    ''' </summary>
    ''' <returns>An integer value to represent the reference value for stencil tests.</returns>
    Public Property ReferenceStencil() As Integer
        Get
            Return _ReferenceStencil
        End Get
        Set(ByVal Value As Integer)
            If Not Value = _ReferenceStencil Then
                _ReferenceStencil = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ReferenceStencil, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value that enables or disables stencil parameter.
    ''' </summary>
    Public Property StencilEnabled() As Boolean
        Get
            Return _StencilEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Not Value = _StencilEnabled Then
                _StencilEnabled = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilEnable, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Enables separate blending for a multiple render target that enables independent blending for individual render targets. To enable separate blend, set the value to True. The default value is False.
    ''' </summary>

    ''' <remarks>
    ''' When the property is set to True, then the property value of <see cref="Nimbus.SeparateAlphaBlendEnabled">AlphaBlendEnable</see> is used to enable or disable 
    ''' alpha-blending for index 0; the values of AlphaBlendEnable1, AlphaBlendEnable2, and AlphaBlendEnable3 are used to enable or disable 
    ''' alpha-blending for indexes 1, 2, and 3, respectively.
    ''' </remarks>
    Public Property SeparateAlphaBlendEnabled() As Boolean
        Get
            Return _SeparateAlphaBlendEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Not _SeparateAlphaBlendEnabled = Value Then
                _SeparateAlphaBlendEnabled = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.SeparateAlphaBlendEnabled, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value that indicates what stencil buffer operation will be performed when the stencil test fails.
    ''' </summary>
    ''' <returns>One of the <see cref="Microsoft.DirectX.Direct3D.StencilOperation">StencilOperation</see> enumeration values.</returns>
    ''' <remarks>Default is <B>StencilOperation.Keep</B></remarks>
    Public Property StencilFail() As StencilOperation
        Get
            Return _StencilFail
        End Get
        Set(ByVal Value As StencilOperation)
            If Not _StencilFail = Value Then
                _StencilFail = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilFail, CInt(Value))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the comparison function used with the stencil buffer.
    ''' </summary>
    ''' <returns>A member of the <see cref="Microsoft.DirectX.Direct3D.Compare">Compare</see> enumeration. The default value is Compare.Always.</returns>
    Public Property StencilFunction() As Compare
        Get
            Return _StencilFunction
        End Get
        Set(ByVal Value As Compare)
            If Not Value = _StencilFunction Then
                _StencilFunction = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilFunction, CInt(Value))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets the comparison function used to compare the depth-buffer entry to the source stencil value.
    ''' </summary>
    Public Property ZBufferFunction() As Compare
        Get
            Return _ZBufferFunction
        End Get
        Set(ByVal Value As Compare)
            If Not Value = _ZBufferFunction Then
                _ZBufferFunction = Value
                ' _ZBufferFunction already holds Value at this point, so either one could be
                ' passed.
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ZBufferFunction, CInt(_ZBufferFunction))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and Sets a value that indicates what stencil buffer operation will be performed when the stencil pass set to counter clockwise.
    ''' </summary>
    Public Property CounterClockwiseStencilFail() As StencilOperation
        Get
            Return _CounterClockwiseStencilFail
        End Get
        Set(ByVal Value As StencilOperation)
            If Not Value = _CounterClockwiseStencilFail Then
                _CounterClockwiseStencilFail = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.CounterClockwiseStencilFail, CInt(_CounterClockwiseStencilFail))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets the comparison function used on counterclockwise triangles.
    ''' </summary>
    Public Property CounterClockwiseStencilFunction() As Compare
        Get
            Return _CounterClockwiseStencilFunction
        End Get
        Set(ByVal Value As Compare)
            ' <> here has the same meaning as Not ... = in the other setters.
            If Value <> _CounterClockwiseStencilFunction Then
                _CounterClockwiseStencilFunction = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.CounterClockwiseStencilFunction, CInt(_CounterClockwiseStencilFunction))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that indicates what stencil buffer operation will be performed on counterclockwise triangles when the stencil and z-buffer tests pass.
    ''' </summary>
    Public Property CounterClockwiseStencilPass() As StencilOperation
        Get
            Return _CounterClockwiseStencilPass
        End Get
        Set(ByVal Value As StencilOperation)
            If Not Value = _CounterClockwiseStencilPass Then
                _CounterClockwiseStencilPass = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.CounterClockwiseStencilPass, CInt(_CounterClockwiseStencilPass))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that indicates what stencil buffer operation will be performed on counterclockwise triangles when the stencil test passes but the z-buffer test fails.
    ''' </summary>
    Public Property CounterClockwiseStencilZBufferFail() As StencilOperation
        Get
            Return _CounterClockwiseStencilZBufferFail
        End Get
        Set(ByVal Value As StencilOperation)
            If Not Value = _CounterClockwiseStencilZBufferFail Then
                _CounterClockwiseStencilZBufferFail = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.CounterClockwiseStencilZBufferFail, CInt(_CounterClockwiseStencilZBufferFail))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that specifies the bit mask to be ANDed with stencil buffer values.
    ''' </summary>
    Public Property StencilMask() As Integer
        Get
            Return _StencilMask
        End Get
        Set(ByVal Value As Integer)
            ' The comparison is on the full 32-bit Integer. So -1, the initial value, and 255 are
            ' different masks and switching between them makes a device call.
            If Not _StencilMask = Value Then
                _StencilMask = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilMask, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and Sets a value that indicates what stencil buffer operation will be performed when the stencil and z-buffer tests pass.
    ''' </summary>
    Public Property StencilPass() As StencilOperation
        Get
            Return _StencilPass
        End Get
        Set(ByVal Value As StencilOperation)
            If Not Value = _StencilPass Then
                _StencilPass = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilPass, CInt(Value))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that determines which stencil buffer bits will be modified by a write operation. Set all of the bits to 1 (0xffffffff) to allow writes at all bit locations; otherwise set to 0.
    ''' </summary>
    Public Property StencilWriteMask() As Integer
        Get
            Return _StencilWriteMask
        End Get
        Set(ByVal Value As Integer)
            ' The initial -1 has all 32 bits set, so every stencil bit may be written until this
            ' is changed.
            If Not Value = _StencilWriteMask Then
                _StencilWriteMask = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilWriteMask, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that determines which stencil operation should be performed when the stencil test passes but the z-buffer test fails.
    ''' </summary>
    Public Property StencilZBufferFail() As StencilOperation
        Get
            Return _StencilZBufferFail
        End Get
        Set(ByVal Value As StencilOperation)
            If Not Value = _StencilZBufferFail Then
                _StencilZBufferFail = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilZBufferFail, CInt(Value))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets the color used for multiple-texture blending.
    ''' </summary>
    Public Property TextureFactor() As Integer
        Get
            Return _TextureFactor
        End Get
        Set(ByVal Value As Integer)
            If Not Value = _TextureFactor Then
                _TextureFactor = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.TextureFactor, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' GEts or sets a value that enables or disables different stencil operations based on whether the triangle is clockwise or counterclockwise.
    ''' </summary>
    ''' <remarks>This property enables the rendering of two-sided stencil operations in a single pass. These operations are performed 
    ''' based on whether triangles are clockwise or counterclockwise. When this property is set to true, the StencilFunction, 
    ''' StencilFail, StencilZBufferFail, and StencilPass properties are used to render clockwise triangles. The 
    ''' CounterClockwiseStencilFunction, CounterClockwiseStencilFail, CounterClockwiseStencilZBufferFail, and 
    ''' CounterClockwiseStencilPass properties are used to render counterclockwise triangles. The default value is false.</remarks>
    Public Property TwoSidedStencilMode() As Boolean
        Get
            Return _TwoSidedStencilMode
        End Get
        Set(ByVal Value As Boolean)
            If Not _TwoSidedStencilMode = Value Then
                _TwoSidedStencilMode = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.TwoSidedStencilMode, Value)
            End If
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Gets and sets a value that determines whether to blend texture color, diffuse color, and specular color together.
    ''' </summary>
    ''' <value>True to enable fog calculations; otherwise false.</value>
    Public Property FogEnabled() As Boolean
        Get
            Return _FogEnabled
        End Get
        Set(ByVal Value As Boolean)
            If Not _FogEnabled = Value Then
                _FogEnabled = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.FogEnable, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Enables or disables the x, y, or z clipping of geometry that lies outside of the viewing frustum. The default value is true.
    ''' </summary>
    Public Property Clipping() As Boolean
        Get
            Return _Clipping
        End Get
        Set(ByVal Value As Boolean)
            ' Early return for an unchanged value, equivalent to the If blocks used in the other
            ' setters.
            If _Clipping = Value Then Return
            _Clipping = Value
            StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Clipping, Value)
        End Set
    End Property
    ''' <summary>
    ''' Constant. Enables or disables normalization of vertex normals in the fixed function vertex pipeline or the shader pipeline.
    ''' </summary>
    ''' <value>
    ''' True to enable normalization of vertex normals in the fixed function vertex pipeline or the shader pipeline; 
    ''' otherwise, set to <see cref="False">False</see>. The default value is <see cref="False">False</see>.
    ''' </value>
    ''' <remarks>
    ''' Normalization may be necessary in force normal lengths to 1.0 and avoid under-illumination of lighting. 
    ''' This field relates to the transformation state, not to the color state.
    ''' Setting this field to <see cref="False">False</see> can cause the lighting calculation to produce 
    ''' incrorrect results when the normals are different lengths.
    ''' </remarks>
    Public Property NormalizeNormals() As Boolean
        Get
            Return _NormalizeNormals
        End Get
        Set(ByVal Value As Boolean)
            If _NormalizeNormals <> Value Then
                _NormalizeNormals = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.NormalizeNormals, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that sets the ambient color for a scene.
    ''' </summary>
    ''' <value>Specifies the value of the ambient color.
    ''' A visible ambient color of blue and green is 4 bytes represented as 0x000000ff.
    ''' </value>
    Public Property AmbientColor() As Integer
        Get
            Return _AmbientColor
        End Get
        Set(ByVal Value As Integer)
            If Not Value = _AmbientColor Then
                _AmbientColor = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Ambient, Value)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a valuye that specifies the A coefficient in the equation to calculate point size
    ''' </summary>
    ''' <value><B>Default is 1.0f.</B></value>
    Public Property PointScaleA() As Single
        Get
            Return _PointscaleA
        End Get
        Set(ByVal Value As Single)
            If Not Value = _PointscaleA Then
                ' Negative coefficients return without any change, leaving the old value. NaN is
                ' not below zero by this test, so it is stored and sent.
                If Value < 0 Then
                    Return
                End If
                _PointscaleA = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.PointScaleA, _PointscaleA)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a valuye that specifies the B coefficient in the equation to calculate point size
    ''' </summary>
    ''' <value><B>Default is 0.0f.</B></value>
    Public Property PointScaleB() As Single
        Get
            Return _PointscaleB
        End Get
        Set(ByVal Value As Single)
            Try
                ' Negative values and NaN fail this test and are ignored. An InvalidCallException
                ' from the device is caught after the field has changed. Any other exception,
                ' including a NullReferenceException before the core exists, reaches the caller.
                If Not Value = _PointscaleB AndAlso Value >= 0 Then
                    _PointscaleB = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.PointScaleB, _PointscaleB)
                End If
            Catch ie As InvalidCallException
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a valuye that specifies the C coefficient in the equation to calculate point size
    ''' </summary>
    ''' <value><B>Default is 0.0f.</B></value>
    Public Property PointScaleC() As Single
        Get
            Return _PointscaleC
        End Get
        Set(ByVal Value As Single)
            Try
                ' Same rules as PointScaleB: negatives and NaN are ignored, and only
                ' InvalidCallException is caught.
                If Not Value = _PointscaleC AndAlso Value >= 0 Then
                    _PointscaleC = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.PointScaleC, _PointscaleC)
                End If
            Catch ie As InvalidCallException
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that specifies the maximum size to which point size is clamped. 
    ''' </summary>
    ''' <value><B>Default is 64.0f.</B></value>
    Public Property MaxPointSize() As Single
        Get
            Return _MaxPointSize
        End Get
        Set(ByVal Value As Single)
            Try
                ' Negative sizes are ignored. No comparison with MinPointSize is made, so the two
                ' can be set in any order and to any relation.
                If Not Value = _MaxPointSize AndAlso Value >= 0 Then
                    _MaxPointSize = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.PointSizeMax, _MaxPointSize)
                End If
            Catch ie As InvalidCallException
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that specifies the Minmum size to which point size is clamped. This property only works for the Point Sprites. 
    ''' </summary>
    ''' <value><B>Default is 1.0f.</B></value>
    Public Property MinPointSize() As Single
        Get
            Return _MinPointsize
        End Get
        Set(ByVal Value As Single)
            Try
                ' Unlike MaxPointSize, no lower bound is checked here. Negative values are sent to
                ' the device, and an InvalidCallException it raises is caught with _MinPointsize
                ' already changed.
                If Not Value = _MinPointsize Then
                    _MinPointsize = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.PointSizeMin, _MinPointsize)
                End If
            Catch ie As InvalidCallException
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value indicating whether to point sprites allowed.
    ''' </summary>
    ''' <value>Set to true to enable point sprites; otherwise, set to false. The default value is false.</value>
    Public Property PointSpriteEnable() As Boolean
        Get
            Return _pointSpriteEnabled
        End Get
        Set(ByVal Value As Boolean)
            Try
                If Not Value = _pointSpriteEnabled Then
                    _pointSpriteEnabled = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.PointSpriteEnable, _pointSpriteEnabled)
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                ' Debugger.Log records nothing unless a debugger is attached. In a normal run an
                ' unsupported point sprite state fails without any trace, and the field keeps the
                ' new value.
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Point Sprite Enabled is not Available-Not supported by this Video Card.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets or sets a value to ascertain whether point size should be expressed in absolute terms, or whether point size should be scaled by the distance between the point and the viewer. The default is false.
    ''' </summary>
    ''' <value>
    ''' True (or nonzero) enables scaling; false (or 0) disables scaling; otherwise, set to false.
    ''' </value>
    ''' <remarks>Note: When used with the programmable vertex pipeline or the Transform Vertex Shader, the scaling factor distance is determined by the shader, 
    ''' not by the engine itself.PointScaleEnable was supported in DirectX version 8.1 and higher.</remarks>
    Public Property PointScaleEnable() As Boolean
        Get
            Return _pointscaleenabled
        End Get
        Set(ByVal Value As Boolean)
            Try
                If Not Value = _pointscaleenabled Then
                    _pointscaleenabled = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.PointScaleEnable, _pointscaleenabled)
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                ' As with point sprites, the new value stays in _pointscaleenabled even when the
                ' card rejects the state.
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Point Scale Enabled is not Available-Not supported by this Video Card.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that determines if whether 2D triangle primitives should be drawn using the antialiasing algorithm. The default value is False.
    ''' </summary>
    Public Property AntiAliasedLineEnable() As Boolean
        Get
            Return _AntiAliasedLineEnable
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' The field is written before the device call. If the call throws and the
                ' exception is caught below, the cache already holds the new value, and setting
                ' that same value again makes no further device call.
                If Not Value = _AntiAliasedLineEnable Then
                    _AntiAliasedLineEnable = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.AntiAliasedLineEnable, _AntiAliasedLineEnable)
                End If
            Catch dxie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Antialiased Line Enable is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Antialiased Line Enable has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                ' A NullReferenceException here means the core or its device does not exist yet.
                ' _AntiAliasedLineEnable has already changed, so the value is sent by ApplyStage
                ' once a device exists.
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Constant. Gets and sets a single value that specifies source vertex blending in a vertex declaration.
    ''' </summary>
    Public Property TweenFactor() As Single
        Get
            Return _TweenFactor
        End Get
        Set(ByVal Value As Single)
            Try
                If Not Value = _TweenFactor Then
                    _TweenFactor = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.TweenFactor, _TweenFactor)
                End If
            Catch dxie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Tween Factor is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Tween Factor has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that enables per-vertex color blending.
    ''' </summary>
    Public Property VertexBlend() As VertexBlend
        Get
            Return _VertexBlend
        End Get
        Set(ByVal Value As VertexBlend)
            Try
                If Value <> _VertexBlend Then
                    _VertexBlend = Value
                    ' The cast to Integer picks the integer SetRenderState overload.
                    ' NotAvailableException, ConflictingRenderStateException and
                    ' NullReferenceException are written to the debugger log only when one is
                    ' attached. InvalidCallException is caught without any log.
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.VertexBlend, CInt(_VertexBlend))
                End If
            Catch Nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Vertex Blend is not Available-Not supported by this Video Card.")
            Catch ie As InvalidCallException
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Vertex Blend has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value for the depth information converted from world space to device space, into a depth precision value used in z-buffer comparisons.
    ''' </summary>
    Public Property DepthBias() As Single
        Get
            Return _DepthBias
        End Get
        Set(ByVal Value As Single)
            Try
                If Value <> _DepthBias Then
                    _DepthBias = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.DepthBias, _DepthBias)
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate DepthBias is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate DepthBias has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value used to determine how much bias can be applied to co-planar primitives to reduce z-fighting.
    ''' </summary>
    Public Property SlopeScaleDepthBias() As Single
        Get
            Return _SlopeDepthBias
        End Get
        Set(ByVal Value As Single)
            Try
                If Not Value = _SlopeDepthBias Then
                    _SlopeDepthBias = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.SlopeScaleDepthBias, _SlopeDepthBias)
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Slope Scale Depth Bias is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Slope Scale Depth Bias has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that indicates the source of the ambient color of vertices.
    ''' </summary>
    Public Property AmbientMaterialSource() As ColorSource
        Get
            Return _AmbientMaterialSource
        End Get
        Set(ByVal Value As ColorSource)
            Try
                If Not Value = _AmbientMaterialSource Then
                    _AmbientMaterialSource = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.AmbientMaterialSource, CInt(_AmbientMaterialSource))
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate AmbientMaterialSource is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate AmbientMaterialSource has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that enables alpha blending.
    ''' </summary>
    ''' <remarks>When this value is set to <see cref="True">true</see> , use SourceBlend and DestinationBlend to set the source and destination alpha-blend factors.</remarks>
    Public Property AlphaBlendEnable() As Boolean
        Get
            Return _AlphaBlendEnable
        End Get
        Set(ByVal Value As Boolean)
            Try
                If Not Value = _AlphaBlendEnable Then
                    _AlphaBlendEnable = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.AlphaBlendEnable, _AlphaBlendEnable)
                End If
            Catch NaE As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate AlphaBlendEnable is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate AlphaBlendEnable has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            Catch ice As InvalidCallException
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets ad sets a value that specifies the alpha-test comparison function.
    ''' </summary>
    Public Property AlphaFunction() As Compare
        Get
            Return _AlphaFunction
        End Get
        Set(ByVal Value As Compare)
            Try
                If Not Value = _AlphaFunction Then
                    _AlphaFunction = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.AlphaFunction, CInt(_AlphaFunction))
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate AlphaFunction is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate AlphaFunction has the following Conflict: " + crse.Message)
            Catch uaae As UnsupportedAlphaArgumentException
                ' This catch handles an alpha comparison the card does not support. As in the
                ' other catches, the new _AlphaFunction value stays cached.
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate AlphaFunction does not support this argument-Not supported by this Video Card ")
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that enables or disables alpha testing. 
    ''' </summary>
    ''' <value>To enable alpha testing, set to True. To disable alpha testing, set to False. The default value is false.</value>
    Public Property AlphaTestEnable() As Boolean
        Get
            Return _AlphaTestEnable
        End Get
        Set(ByVal Value As Boolean)
            Try
                If Not Value = _AlphaTestEnable Then
                    _AlphaTestEnable = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.AlphaTestEnable, _AlphaTestEnable)
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Alpha Test Enable is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Alpha Test Enable has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that enables or disables dithering. 
    ''' </summary>
    Public Property DitherEnable() As Boolean
        Get
            Return _DitherEnable
        End Get
        Set(ByVal Value As Boolean)
            Try
                If Not Value = _DitherEnable Then
                    _DitherEnable = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.DitherEnable, _DitherEnable)
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Dither Enable is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Dither Enable has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets A color that holds all blend factors. When using this property, all four color values are used. 
    ''' </summary>
    Public Property BlendFactor() As Color
        Get
            Return _BlendFactor
        End Get
        Set(ByVal Value As Color)
            Try
                ' As with FogColor, Color equality also weighs the name and known-color state, so
                ' two colors with the same ARGB can still cause a device call.
                If Not Value = _BlendFactor Then
                    _BlendFactor = Value
                    ' The device takes the blend factor as a packed ARGB integer, for example
                    ' Color.White becomes -1 (0xFFFFFFFF).
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.BlendFactor, _BlendFactor.ToArgb())
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Blend Factor is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Blend Factor has the following Conflict: " + crse.Message)
            Catch ufve As UnsupportedFactorValueException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Blend Factor an invalid value or value is not supported-Not supported by this Video Card ")
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that defines which blend arithmetic operation is performed between the source and the destination.
    ''' </summary>
    Public Property BlendOperation() As BlendOperation
        Get
            Return _BlendOperation
        End Get
        Set(ByVal Value As BlendOperation)
            Try
                If Not Value = _BlendOperation Then
                    _BlendOperation = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.BlendOperation, CInt(_BlendOperation))
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Blend Operation is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Blend Operation has the following Conflict: " + crse.Message)
            Catch tmoe As TooManyOperationsException
                ' A blend operation beyond what the card supports lands here. _BlendOperation
                ' keeps the requested value even though the device did not take it.
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Blend Operation Throw a To many operations exeption-Number of Operations Not supported by this Video Card.")
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that specifies if vertex color should be used during shading. Default is true.
    ''' </summary>
    Public Property ColorVertex() As Boolean
        Get
            Return _ColorVertex
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' Only InvalidCallException and NullReferenceException are caught here.
                ' NotAvailableException or ConflictingRenderStateException from the device reach
                ' the caller after _ColorVertex has changed.
                If Not Value = _ColorVertex Then
                    _ColorVertex = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ColorVertex, _ColorVertex)
                End If
            Catch ie As InvalidCallException
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets the destination blend factor.
    ''' </summary>
    Public Property DestinationBlend() As Blend
        Get
            Return _DestinationBlend
        End Get
        Set(ByVal Value As Blend)
            Try
                If Not Value = _DestinationBlend Then
                    _DestinationBlend = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.DestinationBlend, CInt(_DestinationBlend))
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Destination Blend is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Destination Blend has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that indicates the source of the diffuse color of vertices.
    ''' </summary>
    Public Property DiffuseMaterialSource() As ColorSource
        Get
            Return _DiffuseMaterialSource
        End Get
        Set(ByVal Value As ColorSource)
            Try
                If Not Value = _DiffuseMaterialSource Then
                    _DiffuseMaterialSource = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.DiffuseMaterialSource, CInt(_DiffuseMaterialSource))
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Diffuse Material Source is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Diffuse Material Source has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that indicates the source of the emissive color of vertices.
    ''' </summary>
    Public Property EmissiveMaterialSource() As ColorSource
        Get
            Return _EmissiveMaterialSource
        End Get
        Set(ByVal Value As ColorSource)
            Try
                If Not Value = _EmissiveMaterialSource Then
                    _EmissiveMaterialSource = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.EmissiveMaterialSource, CInt(_EmissiveMaterialSource))
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Emissive Material Source is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Emissive Material Source has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that display the source of the specular color of vertices.
    ''' </summary>
    Public Property SpecularMaterialSource() As ColorSource
        Get
            Return _SpecularMaterialSource
        End Get
        Set(ByVal Value As ColorSource)
            Try
                If Not Value = _SpecularMaterialSource Then
                    _SpecularMaterialSource = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.SpecularMaterialSource, CInt(_SpecularMaterialSource))
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Specular Material Source is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Specular Material Source has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that gets or sets whether lighting calculations are performed on vertices. The default value is true.
    ''' <para>When this value is set to true, lighting calculations are performed during vertex processing and stenciling. 
    '''       When set to false, lighting calculations are disabled and any vertices being processed use their diffuse and 
    '''       specular color values.</para>
    ''' </summary>
    Public Property Lighting() As Boolean
        Get
            Return _Lighting
        End Get
        Set(ByVal Value As Boolean)
            Try
                If Not Value = _Lighting Then
                    _Lighting = Value
                    ' The field changes before the device call, so ApplyStage sends the new
                    ' lighting value again even if this call failed.
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Lighting, _Lighting)
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Lighting is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Lighting has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that specifies the style of adajacent patch edges.
    ''' </summary>
    Public Property PatchEdgeStyle() As PatchEdge
        Get
            Return _PatchEdgeStyle
        End Get
        Set(ByVal Value As PatchEdge)
            Try
                If Not Value = _PatchEdgeStyle Then
                    _PatchEdgeStyle = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.PatchEdgeStyle, CInt(_PatchEdgeStyle))
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Patch Edge Style is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Patch Edge Style has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that specifies the blending mode used for the source pixel. The default value is Blend.SourceAlpha.
    ''' </summary>
    Public Property SourceBlend() As Blend
        Get
            Return _SourceBlend
        End Get
        Set(ByVal Value As Blend)
            Try
                If Not Value = _SourceBlend Then
                    _SourceBlend = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.SourceBlend, CInt(_SourceBlend))
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Source Blend is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Source Blend has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value of Specular highlights
    ''' </summary>
    Public Property SpecularEnable() As Boolean
        Get
            Return _SpecularEnable
        End Get
        Set(ByVal Value As Boolean)
            Try
                If Not Value = _SpecularEnable Then
                    _SpecularEnable = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.SpecularEnable, _SpecularEnable)
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Specular Enable is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Specular Enable has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Constant Enables or disables z-buffer writes due to depth tests. Only used when Z-buffering is enabled.
    ''' </summary>
    Public Property ZWriteEnable() As Boolean
        Get
            Return _ZWRITEENABLED
        End Get
        Set(ByVal Value As Boolean)
            Try
                ' Only InvalidCallException is caught here. Before the core or device exists, the
                ' NullReferenceException reaches the caller after _ZWRITEENABLED has already
                ' changed.
                If Not Value = _ZWRITEENABLED Then
                    _ZWRITEENABLED = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ZBufferWriteEnable, _ZWRITEENABLED)
                End If
            Catch ie As InvalidCallException
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that enables z-buffering. 
    ''' </summary>
    Public Property ZEnable() As Boolean
        Get
            Return _ZEnable
        End Get
        Set(ByVal Value As Boolean)
            Try
                If Not Value = _ZEnable Then
                    _ZEnable = Value
                    ' As with the other try-wrapped setters, a failure here leaves _ZEnable
                    ' changed and the device unchanged until the value is sent again.
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ZEnable, _ZEnable)
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate ZEnable is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate ZEnable has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls the size of point primitives.
    ''' </summary>
    ''' <value><B>Default is 1.0F</B></value>
    Public Property PointSize() As Single
        Get
            Return _PointSize
        End Get
        Set(ByVal Value As Single)
            Try
                If Not Value = _PointSize Then
                    ' Negative sizes are clamped to 0 rather than rejected; for example, -2.5
                    ' stores and sends 0. The clamp comes after the equality test. So when
                    ' _PointSize is already 0, a negative value still makes one device call with
                    ' 0.
                    If Value < 0 Then
                        Value = 0
                    End If
                    _PointSize = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.PointSize, _PointSize)
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Point Size is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate Point Size has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that specifies the largest tessellation level used.
    ''' </summary>
    Public Property MaxTessellationLevel() As Single
        Get
            Return _MaxTessellationLevel
        End Get
        Set(ByVal Value As Single)
            Try
                If Value <> _MaxTessellationLevel Then
                    _MaxTessellationLevel = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.MaxTessellationLevel, _MaxTessellationLevel)
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate MaxTessellationLevel is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate MaxTessellationLevel has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that specifies the smallest tessellation level.
    ''' </summary>
    Public Property MinTessellationLevel() As Single
        Get
            Return _MinTessellationLevel
        End Get
        Set(ByVal Value As Single)
            Try
                If Value <> _MinTessellationLevel Then
                    _MinTessellationLevel = Value
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.MinTessellationLevel, _MinTessellationLevel)
                End If
            Catch ie As InvalidCallException
            Catch nae As NotAvailableException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate MinTessellationLevel is not Available-Not supported by this Video Card.")
            Catch crse As ConflictingRenderStateException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(10, "Warning", "Renderstate MinTessellationLevel has the following Conflict: " + crse.Message)
            Catch nre As NullReferenceException
                If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Log(3, "Warning", "Render State changes should be applied after the core is initialized, this render state change will not take effect.")
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls how the system-defined texture-coordinate-wrap states interpret the texture coordinates.
    ''' </summary>
    ''' <remarks>In essence, the system-defined wrap state interprets texture coordinates as meaning "address this texture using the lower
    ''' dimension coordinates." For example, in two-texture coordinates, if u is valued at 3.5 and v is 7.8, in wrap state Wrap1, Direct3D will 
    ''' assume this texture coordinate to be (3.5, 7.8). However, the coordinates (3.5, 7.8, 4.5) are interpreted as being (3.5, 7.8) under this 
    ''' mode.</remarks>
    Public Property Wrap0() As WrapCoordinates
        Get
            Return _Wrap0
        End Get
        Set(ByVal Value As WrapCoordinates)
            If Not Value = _Wrap0 Then
                _Wrap0 = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap0, CInt(_Wrap0))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls how the system-defined texture-coordinate-wrap states interpret the texture coordinates.
    ''' </summary>
    ''' <remarks>In essence, the system-defined wrap state interprets texture coordinates as meaning "address this texture using the lower
    ''' dimension coordinates." For example, in two-texture coordinates, if u is valued at 3.5 and v is 7.8, in wrap state Wrap1, Direct3D will 
    ''' assume this texture coordinate to be (3.5, 7.8). However, the coordinates (3.5, 7.8, 4.5) are interpreted as being (3.5, 7.8) under this 
    ''' mode.</remarks>
    Public Property Wrap1() As WrapCoordinates
        Get
            Return _Wrap1
        End Get
        Set(ByVal Value As WrapCoordinates)
            If Not Value = _Wrap1 Then
                _Wrap1 = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap1, CInt(_Wrap1))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls how the system-defined texture-coordinate-wrap states interpret the texture coordinates.
    ''' </summary>
    ''' <remarks>In essence, the system-defined wrap state interprets texture coordinates as meaning "address this texture using the lower
    ''' dimension coordinates." For example, in two-texture coordinates, if u is valued at 3.5 and v is 7.8, in wrap state Wrap1, Direct3D will 
    ''' assume this texture coordinate to be (3.5, 7.8). However, the coordinates (3.5, 7.8, 4.5) are interpreted as being (3.5, 7.8) under this 
    ''' mode.</remarks>
    Public Property Wrap2() As WrapCoordinates
        Get
            Return _Wrap2
        End Get
        Set(ByVal Value As WrapCoordinates)
            If Not Value = _Wrap2 Then
                _Wrap2 = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap2, CInt(_Wrap2))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls how the system-defined texture-coordinate-wrap states interpret the texture coordinates.
    ''' </summary>
    ''' <remarks>In essence, the system-defined wrap state interprets texture coordinates as meaning "address this texture using the lower
    ''' dimension coordinates." For example, in two-texture coordinates, if u is valued at 3.5 and v is 7.8, in wrap state Wrap1, Direct3D will 
    ''' assume this texture coordinate to be (3.5, 7.8). However, the coordinates (3.5, 7.8, 4.5) are interpreted as being (3.5, 7.8) under this 
    ''' mode.</remarks>
    Public Property Wrap3() As WrapCoordinates
        Get
            Return _Wrap3
        End Get
        Set(ByVal Value As WrapCoordinates)
            If Not Value = _Wrap3 Then
                _Wrap3 = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap3, CInt(_Wrap3))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls how the system-defined texture-coordinate-wrap states interpret the texture coordinates.
    ''' </summary>
    ''' <remarks>In essence, the system-defined wrap state interprets texture coordinates as meaning "address this texture using the lower
    ''' dimension coordinates." For example, in two-texture coordinates, if u is valued at 3.5 and v is 7.8, in wrap state Wrap1, Direct3D will 
    ''' assume this texture coordinate to be (3.5, 7.8). However, the coordinates (3.5, 7.8, 4.5) are interpreted as being (3.5, 7.8) under this 
    ''' mode.</remarks>
    Public Property Wrap4() As WrapCoordinates
        Get
            Return _Wrap4
        End Get
        Set(ByVal Value As WrapCoordinates)
            If Not Value = _Wrap4 Then
                _Wrap4 = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap4, CInt(_Wrap4))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls how the system-defined texture-coordinate-wrap states interpret the texture coordinates.
    ''' </summary>
    ''' <remarks>In essence, the system-defined wrap state interprets texture coordinates as meaning "address this texture using the lower
    ''' dimension coordinates." For example, in two-texture coordinates, if u is valued at 3.5 and v is 7.8, in wrap state Wrap1, Direct3D will 
    ''' assume this texture coordinate to be (3.5, 7.8). However, the coordinates (3.5, 7.8, 4.5) are interpreted as being (3.5, 7.8) under this 
    ''' mode.</remarks>
    Public Property Wrap5() As WrapCoordinates
        Get
            Return _Wrap5
        End Get
        Set(ByVal Value As WrapCoordinates)
            If Not Value = _Wrap5 Then
                _Wrap5 = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap5, CInt(_Wrap5))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls how the system-defined texture-coordinate-wrap states interpret the texture coordinates.
    ''' </summary>
    ''' <remarks>In essence, the system-defined wrap state interprets texture coordinates as meaning "address this texture using the lower
    ''' dimension coordinates." For example, in two-texture coordinates, if u is valued at 3.5 and v is 7.8, in wrap state Wrap1, Direct3D will 
    ''' assume this texture coordinate to be (3.5, 7.8). However, the coordinates (3.5, 7.8, 4.5) are interpreted as being (3.5, 7.8) under this 
    ''' mode.</remarks>
    Public Property Wrap6() As WrapCoordinates
        Get
            Return _Wrap6
        End Get
        Set(ByVal Value As WrapCoordinates)
            If Not Value = _Wrap6 Then
                _Wrap6 = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap6, CInt(_Wrap6))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls how the system-defined texture-coordinate-wrap states interpret the texture coordinates.
    ''' </summary>
    ''' <remarks>In essence, the system-defined wrap state interprets texture coordinates as meaning "address this texture using the lower
    ''' dimension coordinates." For example, in two-texture coordinates, if u is valued at 3.5 and v is 7.8, in wrap state Wrap1, Direct3D will 
    ''' assume this texture coordinate to be (3.5, 7.8). However, the coordinates (3.5, 7.8, 4.5) are interpreted as being (3.5, 7.8) under this 
    ''' mode.</remarks>
    Public Property Wrap7() As WrapCoordinates
        Get
            Return _Wrap7
        End Get
        Set(ByVal Value As WrapCoordinates)
            If Not Value = _Wrap7 Then
                _Wrap7 = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap7, CInt(_Wrap7))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls how the system-defined texture-coordinate-wrap states interpret the texture coordinates.
    ''' </summary>
    ''' <remarks>In essence, the system-defined wrap state interprets texture coordinates as meaning "address this texture using the lower
    ''' dimension coordinates." For example, in two-texture coordinates, if u is valued at 3.5 and v is 7.8, in wrap state Wrap1, Direct3D will 
    ''' assume this texture coordinate to be (3.5, 7.8). However, the coordinates (3.5, 7.8, 4.5) are interpreted as being (3.5, 7.8) under this 
    ''' mode.</remarks>
    Public Property Wrap8() As WrapCoordinates
        Get
            Return _Wrap8
        End Get
        Set(ByVal Value As WrapCoordinates)
            If Not Value = _Wrap8 Then
                _Wrap8 = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap8, CInt(_Wrap8))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls how the system-defined texture-coordinate-wrap states interpret the texture coordinates.
    ''' </summary>
    ''' <remarks>In essence, the system-defined wrap state interprets texture coordinates as meaning "address this texture using the lower
    ''' dimension coordinates." For example, in two-texture coordinates, if u is valued at 3.5 and v is 7.8, in wrap state Wrap1, Direct3D will 
    ''' assume this texture coordinate to be (3.5, 7.8). However, the coordinates (3.5, 7.8, 4.5) are interpreted as being (3.5, 7.8) under this 
    ''' mode.</remarks>
    Public Property Wrap9() As WrapCoordinates
        Get
            Return _Wrap9
        End Get
        Set(ByVal Value As WrapCoordinates)
            If Not Value = _Wrap9 Then
                _Wrap9 = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap9, CInt(_Wrap9))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls how the system-defined texture-coordinate-wrap states interpret the texture coordinates.
    ''' </summary>
    ''' <remarks>In essence, the system-defined wrap state interprets texture coordinates as meaning "address this texture using the lower
    ''' dimension coordinates." For example, in two-texture coordinates, if u is valued at 3.5 and v is 7.8, in wrap state Wrap1, Direct3D will 
    ''' assume this texture coordinate to be (3.5, 7.8). However, the coordinates (3.5, 7.8, 4.5) are interpreted as being (3.5, 7.8) under this 
    ''' mode.</remarks>
    Public Property Wrap10() As WrapCoordinates
        Get
            Return _Wrap10
        End Get
        Set(ByVal Value As WrapCoordinates)
            If Not Value = _Wrap10 Then
                _Wrap10 = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap10, CInt(_Wrap10))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls how the system-defined texture-coordinate-wrap states interpret the texture coordinates.
    ''' </summary>
    ''' <remarks>In essence, the system-defined wrap state interprets texture coordinates as meaning "address this texture using the lower
    ''' dimension coordinates." For example, in two-texture coordinates, if u is valued at 3.5 and v is 7.8, in wrap state Wrap1, Direct3D will 
    ''' assume this texture coordinate to be (3.5, 7.8). However, the coordinates (3.5, 7.8, 4.5) are interpreted as being (3.5, 7.8) under this 
    ''' mode.</remarks>
    Public Property Wrap11() As WrapCoordinates
        Get
            Return _Wrap11
        End Get
        Set(ByVal Value As WrapCoordinates)
            If Not Value = _Wrap11 Then
                _Wrap11 = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap11, CInt(_Wrap11))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls how the system-defined texture-coordinate-wrap states interpret the texture coordinates.
    ''' </summary>
    ''' <remarks>In essence, the system-defined wrap state interprets texture coordinates as meaning "address this texture using the lower
    ''' dimension coordinates." For example, in two-texture coordinates, if u is valued at 3.5 and v is 7.8, in wrap state Wrap1, Direct3D will 
    ''' assume this texture coordinate to be (3.5, 7.8). However, the coordinates (3.5, 7.8, 4.5) are interpreted as being (3.5, 7.8) under this 
    ''' mode.</remarks>
    Public Property Wrap12() As WrapCoordinates
        Get
            Return _Wrap12
        End Get
        Set(ByVal Value As WrapCoordinates)
            If Not Value = _Wrap12 Then
                _Wrap12 = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap12, CInt(_Wrap12))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls how the system-defined texture-coordinate-wrap states interpret the texture coordinates.
    ''' </summary>
    ''' <remarks>In essence, the system-defined wrap state interprets texture coordinates as meaning "address this texture using the lower
    ''' dimension coordinates." For example, in two-texture coordinates, if u is valued at 3.5 and v is 7.8, in wrap state Wrap1, Direct3D will 
    ''' assume this texture coordinate to be (3.5, 7.8). However, the coordinates (3.5, 7.8, 4.5) are interpreted as being (3.5, 7.8) under this 
    ''' mode.</remarks>
    Public Property Wrap13() As WrapCoordinates
        Get
            Return _Wrap13
        End Get
        Set(ByVal Value As WrapCoordinates)
            If Not Value = _Wrap13 Then
                _Wrap13 = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap13, CInt(_Wrap13))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls how the system-defined texture-coordinate-wrap states interpret the texture coordinates.
    ''' </summary>
    ''' <remarks>In essence, the system-defined wrap state interprets texture coordinates as meaning "address this texture using the lower
    ''' dimension coordinates." For example, in two-texture coordinates, if u is valued at 3.5 and v is 7.8, in wrap state Wrap1, Direct3D will 
    ''' assume this texture coordinate to be (3.5, 7.8). However, the coordinates (3.5, 7.8, 4.5) are interpreted as being (3.5, 7.8) under this 
    ''' mode.</remarks>
    Public Property Wrap14() As WrapCoordinates
        Get
            Return _Wrap14
        End Get
        Set(ByVal Value As WrapCoordinates)
            If Not Value = _Wrap14 Then
                _Wrap14 = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap14, CInt(_Wrap14))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Gets and sets a value that controls how the system-defined texture-coordinate-wrap states interpret the texture coordinates.
    ''' </summary>
    ''' <remarks>In essence, the system-defined wrap state interprets texture coordinates as meaning "address this texture using the lower
    ''' dimension coordinates." For example, in two-texture coordinates, if u is valued at 3.5 and v is 7.8, in wrap state Wrap1, Direct3D will 
    ''' assume this texture coordinate to be (3.5, 7.8). However, the coordinates (3.5, 7.8, 4.5) are interpreted as being (3.5, 7.8) under this 
    ''' mode.</remarks>
    Public Property Wrap15() As WrapCoordinates
        Get
            Return _Wrap15
        End Get
        Set(ByVal Value As WrapCoordinates)
            If Not Value = _Wrap15 Then
                _Wrap15 = Value
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap15, CInt(_Wrap15))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Resets only the states assigned below, then pushes the cache to the device. Fog, stencil,
    ''' wrap, color write, ambient color, clipping, normalize normals, dither and the point sprite
    ''' and point scale states keep their current cached values. Several reset values differ from
    ''' the field initializers. A new instance starts with AlphaBlendEnable True, SourceBlend
    ''' SourceAlpha, DestinationBlend InvSourceAlpha, SpecularEnable True and ColorVertex False.
    ''' Restore sets False, One, Zero, False and True respectively.
    ''' </summary>
    Public Overridable Sub Restore()
        ' The fields are written directly instead of through the properties, so no device call
        ' happens per state here. Through the properties, a value equal to the cache would not be
        ' sent at all.
        _AmbientMaterialSource = ColorSource.Material
        _DiffuseMaterialSource = ColorSource.Color1
        _EmissiveMaterialSource = ColorSource.Material
        _SpecularMaterialSource = ColorSource.Color2
        _AlphaBlendEnable = False
        _AlphaFunction = Compare.Always
        _AlphaTestEnable = False
        _BlendFactor = Color.Empty
        _BlendOperation = BlendOperation.Add
        _ColorVertex = True
        _DestinationBlend = Blend.Zero
        _Lighting = True
        _PatchEdgeStyle = PatchEdge.Discrete
        _SourceBlend = Blend.One
        _SpecularEnable = False
        _TweenFactor = 0.0F
        _VertexBlend = VertexBlend.Disable
        _ZEnable = True
        ' The reset point size comes from PointSizeBackUp rather than a constant, so changing
        ' PointSizeBackUp changes what Restore restores. With the default of 1.0 the cached point
        ' size becomes 1.0.
        _PointSize = PointSizeBackUp
        _DepthBias = 0.0F
        _SlopeDepthBias = 0.0F
        _MinTessellationLevel = 1.0F
        _MaxTessellationLevel = 1.0F
        ' Without this call the reset changes only the cache, and the device keeps its previous
        ' states until something sends them.
        ApplyStage()
    End Sub
    ''' <summary>
    ''' Pushes the cached render states to the device in one pass. Restore ends with this call, and
    ''' it is the step that brings a new or reset device back to the cached values.
    ''' </summary>
    Public Overridable Sub ApplyStage()
        ' Only DeviceVar is checked here, so StrongInternals.CoreReference itself must already
        ' exist. With no device yet the method does nothing: the cached fields keep their values
        ' and reach the device on a later call once it exists. That is what lets the whole set be
        ' applied again after the device is created or reset.
        If Not StrongInternals.CoreReference.DeviceVar Is Nothing Then
            ' Render states cannot be read back from a pure Direct3D 9 device. So a pure device,
            ' or FilterStateChanges set to False, takes this branch and sends every cached value
            ' without comparing. The other branch reads each device value first and sends only
            ' those that differ.
            If Not StrongInternals.CoreReference.FilterStateChanges OrElse StrongInternals.CoreReference.IsPureDevice1 Then
                ' In this branch every state is sent whether or not it changed. It costs one
                ' device call per state, but nothing has to be read back.
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Clipping, _Clipping)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.NormalizeNormals, _NormalizeNormals)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.DitherEnable, _DitherEnable)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Ambient, _AmbientColor)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.AmbientMaterialSource, CInt(_AmbientMaterialSource))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.AlphaBlendEnable, _AlphaBlendEnable)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.AlphaFunction, CInt(_AlphaFunction))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.AlphaTestEnable, _AlphaTestEnable)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.BlendFactor, _BlendFactor.ToArgb())
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.BlendOperation, CInt(_BlendOperation))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ColorVertex, _ColorVertex)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.DestinationBlend, CInt(_DestinationBlend))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.DiffuseMaterialSource, CInt(_DiffuseMaterialSource))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.EmissiveMaterialSource, CInt(_EmissiveMaterialSource))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.SpecularMaterialSource, CInt(_SpecularMaterialSource))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Lighting, _Lighting)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.PatchEdgeStyle, CInt(_PatchEdgeStyle))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.SourceBlend, CInt(_SourceBlend))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.SpecularEnable, _SpecularEnable)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.TweenFactor, _TweenFactor)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.VertexBlend, CInt(_VertexBlend))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ZEnable, _ZEnable)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ZBufferWriteEnable, _ZWRITEENABLED)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.PointSize, _PointSize)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.SlopeScaleDepthBias, _SlopeDepthBias)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.DepthBias, _DepthBias)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.MaxTessellationLevel, _MaxTessellationLevel)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.MinTessellationLevel, _MinTessellationLevel)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.AntiAliasedLineEnable, _AntiAliasedLineEnable)
                StrongInternals.CoreReference.DeviceVar.RenderState.FogColor = _FogColor
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.FogDensity, _FogDencity)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.FogEnd, _FogEnd)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.FogStart, _FogStart)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.FogTableMode, CInt(_FogTableMode))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.FogVertexMode, CInt(_FogVertexMode))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.RangeFogEnable, _RangeFogEnable)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.IndexedVertexBlendEnable, _IndexedVertexBlending)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.LastPixel, _LastPixel)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.LocalViewer, _LocalViewer)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.MultisampleAntialias, _MultiSampleAntialias)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ReferenceAlpha, _ReferenceAlpha)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ReferenceStencil, _ReferenceStencil)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilEnable, _StencilEnabled)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.SeparateAlphaBlendEnabled, _SeparateAlphaBlendEnabled)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilFail, CInt(_StencilFail))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilFunction, CInt(_StencilFunction))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilMask, _StencilMask)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilPass, CInt(_StencilPass))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilWriteMask, _StencilWriteMask)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilZBufferFail, CInt(_StencilZBufferFail))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.TextureFactor, _TextureFactor)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.TwoSidedStencilMode, _TwoSidedStencilMode)
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap0, CInt(_Wrap0))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap1, CInt(_Wrap1))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap2, CInt(_Wrap2))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap3, CInt(_Wrap3))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap4, CInt(_Wrap4))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap5, CInt(_Wrap5))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap6, CInt(_Wrap6))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap7, CInt(_Wrap7))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap8, CInt(_Wrap8))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap9, CInt(_Wrap9))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap10, CInt(_Wrap10))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap11, CInt(_Wrap11))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap12, CInt(_Wrap12))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap13, CInt(_Wrap13))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap14, CInt(_Wrap14))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Wrap15, CInt(_Wrap15))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ZBufferFunction, CInt(_ZBufferFunction))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.CounterClockwiseStencilFail, CInt(_CounterClockwiseStencilFail))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.CounterClockwiseStencilFunction, CInt(_CounterClockwiseStencilFunction))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.CounterClockwiseStencilPass, CInt(_CounterClockwiseStencilPass))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.CounterClockwiseStencilZBufferFail, CInt(_CounterClockwiseStencilZBufferFail))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ColorWriteEnable, CInt(_ColorWriteEnable))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ColorWriteEnable1, CInt(_ColorWriteEnable1))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ColorWriteEnable2, CInt(_ColorWriteEnable2))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ColorWriteEnable3, CInt(_ColorWriteEnable3))
                StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Clipping, _Clipping)
            Else
                ' Each state in this block is read back from the device and written only if it
                ' differs. A state that already matches costs a read but no write.
                With StrongInternals.CoreReference.DeviceVar.RenderState
                    If .DitherEnable <> _DitherEnable Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.DitherEnable, _DitherEnable)
                    If .AmbientColor <> _AmbientColor Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Ambient, _AmbientColor)
                    If .AmbientMaterialSource <> _AmbientMaterialSource Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.AmbientMaterialSource, CInt(_AmbientMaterialSource))
                    If .AlphaBlendEnable <> _AlphaBlendEnable Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.AlphaBlendEnable, _AlphaBlendEnable)
                    If .AlphaFunction <> _AlphaFunction Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.AlphaFunction, CInt(_AlphaFunction))
                    If .AlphaTestEnable <> _AlphaTestEnable Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.AlphaTestEnable, _AlphaTestEnable)
                    ' BlendFactorColor is a packed ARGB integer, so the cached Color is converted
                    ' with ToArgb before comparing. For example, Color.White compares as -1
                    ' (0xFFFFFFFF).
                    If .BlendFactorColor <> _BlendFactor.ToArgb() Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.BlendFactor, _BlendFactor.ToArgb())
                    If .BlendOperation <> _BlendOperation Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.BlendOperation, CInt(_BlendOperation))
                    If .ColorVertex <> _ColorVertex Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ColorVertex, _ColorVertex)
                    If .DestinationBlend <> _DestinationBlend Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.DestinationBlend, CInt(_DestinationBlend))
                    If .DiffuseMaterialSource <> _DiffuseMaterialSource Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.DiffuseMaterialSource, CInt(_DiffuseMaterialSource))
                    If .EmissiveMaterialSource <> _EmissiveMaterialSource Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.EmissiveMaterialSource, CInt(_EmissiveMaterialSource))
                    If .SpecularMaterialSource <> _SpecularMaterialSource Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.SpecularMaterialSource, CInt(_SpecularMaterialSource))
                    If .Lighting <> _Lighting Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Lighting, _Lighting)
                    If .PatchEdgeStyle <> _PatchEdgeStyle Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.PatchEdgeStyle, CInt(_PatchEdgeStyle))
                    If .SourceBlend <> _SourceBlend Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.SourceBlend, CInt(_SourceBlend))
                    If .SpecularEnable <> _SpecularEnable Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.SpecularEnable, _SpecularEnable)
                    If .TweenFactor <> _TweenFactor Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.TweenFactor, _TweenFactor)
                    If .VertexBlend <> _VertexBlend Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.VertexBlend, CInt(_VertexBlend))
                    If .ZBufferEnable <> _ZEnable Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ZEnable, _ZEnable)
                    If .ZBufferWriteEnable <> _ZWRITEENABLED Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ZBufferWriteEnable, _ZWRITEENABLED)
                    If .PointSize <> _PointSize Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.PointSize, _PointSize)
                    If .SlopeScaleDepthBias <> _SlopeDepthBias Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.SlopeScaleDepthBias, _SlopeDepthBias)
                    If .DepthBias <> _DepthBias Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.DepthBias, _DepthBias)
                    If .MaxTessellationLevel <> _MaxTessellationLevel Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.MaxTessellationLevel, _MaxTessellationLevel)
                    If .MinTessellationLevel <> _MinTessellationLevel Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.MinTessellationLevel, _MinTessellationLevel)
                    If .AntiAliasedLineEnable <> _AntiAliasedLineEnable Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.AntiAliasedLineEnable, _AntiAliasedLineEnable)
                    ' FogColorValue is the packed integer form of the device fog color, so the
                    ' cached Color is compared through ToArgb as well.
                    If .FogColorValue <> _FogColor.ToArgb() Then StrongInternals.CoreReference.DeviceVar.RenderState.FogColor = _FogColor
                    If .FogDensity <> _FogDencity Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.FogDensity, _FogDencity)
                    If .FogEnd <> _FogEnd Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.FogEnd, _FogEnd)
                    If .FogStart <> _FogStart Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.FogStart, _FogStart)
                    If .ColorWriteEnable <> _ColorWriteEnable Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ColorWriteEnable, CInt(_ColorWriteEnable))
                    If .ColorWriteEnable1 <> _ColorWriteEnable1 Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ColorWriteEnable1, CInt(_ColorWriteEnable1))
                    If .ColorWriteEnable2 <> _ColorWriteEnable2 Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ColorWriteEnable2, CInt(_ColorWriteEnable2))
                    If .ColorWriteEnable3 <> _ColorWriteEnable3 Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ColorWriteEnable3, CInt(_ColorWriteEnable3))
                    If .Clipping <> _Clipping Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Clipping, _Clipping)
                    If .NormalizeNormals <> _NormalizeNormals Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.NormalizeNormals, _NormalizeNormals)
                    If .Clipping <> _Clipping Then StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.Clipping, _Clipping)
                    ' From here through the counterclockwise stencil states, values are sent
                    ' without any comparison. These cost a device call on every ApplyStage even
                    ' when nothing changed.
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.FogTableMode, CInt(_FogTableMode))
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.FogVertexMode, CInt(_FogVertexMode))
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.RangeFogEnable, _RangeFogEnable)
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.IndexedVertexBlendEnable, _IndexedVertexBlending)
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.LastPixel, _LastPixel)
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.LocalViewer, _LocalViewer)
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.MultisampleAntialias, _MultiSampleAntialias)
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ReferenceAlpha, _ReferenceAlpha)
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ReferenceStencil, _ReferenceStencil)
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilEnable, _StencilEnabled)
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.SeparateAlphaBlendEnabled, _SeparateAlphaBlendEnabled)
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilFail, CInt(_StencilFail))
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilFunction, CInt(_StencilFunction))
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilMask, _StencilMask)
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilPass, CInt(_StencilPass))
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilWriteMask, _StencilWriteMask)
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.StencilZBufferFail, CInt(_StencilZBufferFail))
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.TextureFactor, _TextureFactor)
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.TwoSidedStencilMode, _TwoSidedStencilMode)
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.ZBufferFunction, CInt(_ZBufferFunction))
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.CounterClockwiseStencilFail, CInt(_CounterClockwiseStencilFail))
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.CounterClockwiseStencilFunction, CInt(_CounterClockwiseStencilFunction))
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.CounterClockwiseStencilPass, CInt(_CounterClockwiseStencilPass))
                    StrongInternals.CoreReference.DeviceVar.SetRenderState(RenderStates.CounterClockwiseStencilZBufferFail, CInt(_CounterClockwiseStencilZBufferFail))
                    ' The wrap states are written through the RenderState properties instead of
                    ' SetRenderState. Either way, the same WrapN render state on the device is
                    ' changed.
                    If .Wrap0 <> _Wrap0 Then .Wrap0 = _Wrap0
                    If .Wrap1 <> _Wrap1 Then .Wrap1 = _Wrap1
                    If .Wrap2 <> _Wrap2 Then .Wrap2 = _Wrap2
                    If .Wrap3 <> _Wrap3 Then .Wrap3 = _Wrap3
                    If .Wrap4 <> _Wrap4 Then .Wrap4 = _Wrap4
                    If .Wrap5 <> _Wrap5 Then .Wrap5 = _Wrap5
                    If .Wrap6 <> _Wrap6 Then .Wrap6 = _Wrap6
                    If .Wrap7 <> _Wrap7 Then .Wrap7 = _Wrap7
                    If .Wrap8 <> _Wrap8 Then .Wrap8 = _Wrap8
                    If .Wrap9 <> _Wrap9 Then .Wrap9 = _Wrap9
                    If .Wrap10 <> _Wrap10 Then .Wrap10 = _Wrap10
                    If .Wrap11 <> _Wrap11 Then .Wrap11 = _Wrap11
                    If .Wrap12 <> _Wrap12 Then .Wrap12 = _Wrap12
                    If .Wrap13 <> _Wrap13 Then .Wrap13 = _Wrap13
                    If .Wrap14 <> _Wrap14 Then .Wrap14 = _Wrap14
                    If .Wrap15 <> _Wrap15 Then .Wrap15 = _Wrap15
                End With
            End If
            StrongInternals.CoreReference.DeviceVar.RenderState.PointSize = _PointSize
        End If
    End Sub
#Region "IDisposable Support"
    ''' <summary>
    ''' Clears the cached states listed below to zero or False. These are not the Restore values. An
    ''' ApplyStage after Dispose would push, for example, Lighting False and ZEnable False. The only
    ''' device call made here is the point size below.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                _AmbientMaterialSource = ColorSource.Material
                _DiffuseMaterialSource = ColorSource.Material
                _EmissiveMaterialSource = ColorSource.Material
                _SpecularMaterialSource = ColorSource.Material
                _AlphaBlendEnable = False
                ' The enum fields are set through their underlying zero value rather than a named
                ' member.
                _AlphaFunction = 0
                _AlphaTestEnable = False
                _BlendFactor = Nothing
                _BlendOperation = 0
                _ColorVertex = False
                _DestinationBlend = 0
                _Lighting = False
                _PatchEdgeStyle = 0
                _SourceBlend = 0
                _SpecularEnable = False
                _TweenFactor = 0.0F
                _VertexBlend = 0
                _ZEnable = False
                ' This needs an existing core and device. Without them, the NullReferenceException
                ' leaves Dispose before disposedValue is set, so a later Dispose runs the cleanup
                ' again.
                StrongInternals.CoreReference.DeviceVar.RenderState.PointSize = 0.0F
            End If
        End If
        ' Set even when disposing is False, so a Dispose(False) call also stops a later
        ' Dispose(True) from clearing the cache.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime not to finalize this object once Dispose(True) has run.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
