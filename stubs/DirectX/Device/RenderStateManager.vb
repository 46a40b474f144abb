' Stand-in for Managed DirectX 9: RenderStateManager, the device's render states as properties. Each value is
' kept in the device, so a property and SetRenderState read back the same value, whichever wrote it.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class RenderStateManager
        Private ReadOnly device As Device

        Friend Sub New(ByVal device As Device)
            Me.device = device
        End Sub

        Private Function GetState(ByVal state As RenderStates) As Integer
            Return device.RenderStateValues(state)
        End Function

        Private Sub SetState(ByVal state As RenderStates, ByVal value As Integer)
            device.RenderStateValues(state) = value
        End Sub

        Public Property ZBufferEnable As Boolean
            Get
                Return GetState(RenderStates.ZEnable) <> 0
            End Get
            Set(ByVal value As Boolean)
                SetState(RenderStates.ZEnable, If(value, 1, 0))
            End Set
        End Property

        Public Property FillMode As FillMode
            Get
                Return CType(GetState(RenderStates.FillMode), FillMode)
            End Get
            Set(ByVal value As FillMode)
                SetState(RenderStates.FillMode, CInt(value))
            End Set
        End Property

        Public Property ShadeMode As ShadeMode
            Get
                Return CType(GetState(RenderStates.ShadeMode), ShadeMode)
            End Get
            Set(ByVal value As ShadeMode)
                SetState(RenderStates.ShadeMode, CInt(value))
            End Set
        End Property

        Public Property ZBufferWriteEnable As Boolean
            Get
                Return GetState(RenderStates.ZBufferWriteEnable) <> 0
            End Get
            Set(ByVal value As Boolean)
                SetState(RenderStates.ZBufferWriteEnable, If(value, 1, 0))
            End Set
        End Property

        Public Property AlphaTestEnable As Boolean
            Get
                Return GetState(RenderStates.AlphaTestEnable) <> 0
            End Get
            Set(ByVal value As Boolean)
                SetState(RenderStates.AlphaTestEnable, If(value, 1, 0))
            End Set
        End Property

        Public Property LastPixel As Boolean
            Get
                Return GetState(RenderStates.LastPixel) <> 0
            End Get
            Set(ByVal value As Boolean)
                SetState(RenderStates.LastPixel, If(value, 1, 0))
            End Set
        End Property

        Public Property SourceBlend As Blend
            Get
                Return CType(GetState(RenderStates.SourceBlend), Blend)
            End Get
            Set(ByVal value As Blend)
                SetState(RenderStates.SourceBlend, CInt(value))
            End Set
        End Property

        Public Property DestinationBlend As Blend
            Get
                Return CType(GetState(RenderStates.DestinationBlend), Blend)
            End Get
            Set(ByVal value As Blend)
                SetState(RenderStates.DestinationBlend, CInt(value))
            End Set
        End Property

        Public Property CullMode As Cull
            Get
                Return CType(GetState(RenderStates.CullMode), Cull)
            End Get
            Set(ByVal value As Cull)
                SetState(RenderStates.CullMode, CInt(value))
            End Set
        End Property

        Public Property AlphaFunction As Compare
            Get
                Return CType(GetState(RenderStates.AlphaFunction), Compare)
            End Get
            Set(ByVal value As Compare)
                SetState(RenderStates.AlphaFunction, CInt(value))
            End Set
        End Property

        Public Property DitherEnable As Boolean
            Get
                Return GetState(RenderStates.DitherEnable) <> 0
            End Get
            Set(ByVal value As Boolean)
                SetState(RenderStates.DitherEnable, If(value, 1, 0))
            End Set
        End Property

        Public Property AlphaBlendEnable As Boolean
            Get
                Return GetState(RenderStates.AlphaBlendEnable) <> 0
            End Get
            Set(ByVal value As Boolean)
                SetState(RenderStates.AlphaBlendEnable, If(value, 1, 0))
            End Set
        End Property

        Public Property FogEnable As Boolean
            Get
                Return GetState(RenderStates.FogEnable) <> 0
            End Get
            Set(ByVal value As Boolean)
                SetState(RenderStates.FogEnable, If(value, 1, 0))
            End Set
        End Property

        Public Property SpecularEnable As Boolean
            Get
                Return GetState(RenderStates.SpecularEnable) <> 0
            End Get
            Set(ByVal value As Boolean)
                SetState(RenderStates.SpecularEnable, If(value, 1, 0))
            End Set
        End Property

        Public Property FogColorValue As Integer
            Get
                Return GetState(RenderStates.FogColor)
            End Get
            Set(ByVal value As Integer)
                SetState(RenderStates.FogColor, value)
            End Set
        End Property

        Public Property FogColor As Color
            Get
                Return Color.FromArgb(GetState(RenderStates.FogColor))
            End Get
            Set(ByVal value As Color)
                SetState(RenderStates.FogColor, value.ToArgb())
            End Set
        End Property

        Public Property FogTableMode As FogMode
            Get
                Return CType(GetState(RenderStates.FogTableMode), FogMode)
            End Get
            Set(ByVal value As FogMode)
                SetState(RenderStates.FogTableMode, CInt(value))
            End Set
        End Property

        Public Property FogStart As Single
            Get
                Return BitConverter.ToSingle(BitConverter.GetBytes(GetState(RenderStates.FogStart)), 0)
            End Get
            Set(ByVal value As Single)
                SetState(RenderStates.FogStart, BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public Property FogEnd As Single
            Get
                Return BitConverter.ToSingle(BitConverter.GetBytes(GetState(RenderStates.FogEnd)), 0)
            End Get
            Set(ByVal value As Single)
                SetState(RenderStates.FogEnd, BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public Property FogDensity As Single
            Get
                Return BitConverter.ToSingle(BitConverter.GetBytes(GetState(RenderStates.FogDensity)), 0)
            End Get
            Set(ByVal value As Single)
                SetState(RenderStates.FogDensity, BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public Property RangeFogEnable As Boolean
            Get
                Return GetState(RenderStates.RangeFogEnable) <> 0
            End Get
            Set(ByVal value As Boolean)
                SetState(RenderStates.RangeFogEnable, If(value, 1, 0))
            End Set
        End Property

        Public Property Wrap0 As WrapCoordinates
            Get
                Return CType(GetState(RenderStates.Wrap0), WrapCoordinates)
            End Get
            Set(ByVal value As WrapCoordinates)
                SetState(RenderStates.Wrap0, CInt(value))
            End Set
        End Property

        Public Property Wrap1 As WrapCoordinates
            Get
                Return CType(GetState(RenderStates.Wrap1), WrapCoordinates)
            End Get
            Set(ByVal value As WrapCoordinates)
                SetState(RenderStates.Wrap1, CInt(value))
            End Set
        End Property

        Public Property Wrap2 As WrapCoordinates
            Get
                Return CType(GetState(RenderStates.Wrap2), WrapCoordinates)
            End Get
            Set(ByVal value As WrapCoordinates)
                SetState(RenderStates.Wrap2, CInt(value))
            End Set
        End Property

        Public Property Wrap3 As WrapCoordinates
            Get
                Return CType(GetState(RenderStates.Wrap3), WrapCoordinates)
            End Get
            Set(ByVal value As WrapCoordinates)
                SetState(RenderStates.Wrap3, CInt(value))
            End Set
        End Property

        Public Property Wrap4 As WrapCoordinates
            Get
                Return CType(GetState(RenderStates.Wrap4), WrapCoordinates)
            End Get
            Set(ByVal value As WrapCoordinates)
                SetState(RenderStates.Wrap4, CInt(value))
            End Set
        End Property

        Public Property Wrap5 As WrapCoordinates
            Get
                Return CType(GetState(RenderStates.Wrap5), WrapCoordinates)
            End Get
            Set(ByVal value As WrapCoordinates)
                SetState(RenderStates.Wrap5, CInt(value))
            End Set
        End Property

        Public Property Wrap6 As WrapCoordinates
            Get
                Return CType(GetState(RenderStates.Wrap6), WrapCoordinates)
            End Get
            Set(ByVal value As WrapCoordinates)
                SetState(RenderStates.Wrap6, CInt(value))
            End Set
        End Property

        Public Property Wrap7 As WrapCoordinates
            Get
                Return CType(GetState(RenderStates.Wrap7), WrapCoordinates)
            End Get
            Set(ByVal value As WrapCoordinates)
                SetState(RenderStates.Wrap7, CInt(value))
            End Set
        End Property

        Public Property Wrap8 As WrapCoordinates
            Get
                Return CType(GetState(RenderStates.Wrap8), WrapCoordinates)
            End Get
            Set(ByVal value As WrapCoordinates)
                SetState(RenderStates.Wrap8, CInt(value))
            End Set
        End Property

        Public Property Wrap9 As WrapCoordinates
            Get
                Return CType(GetState(RenderStates.Wrap9), WrapCoordinates)
            End Get
            Set(ByVal value As WrapCoordinates)
                SetState(RenderStates.Wrap9, CInt(value))
            End Set
        End Property

        Public Property Wrap10 As WrapCoordinates
            Get
                Return CType(GetState(RenderStates.Wrap10), WrapCoordinates)
            End Get
            Set(ByVal value As WrapCoordinates)
                SetState(RenderStates.Wrap10, CInt(value))
            End Set
        End Property

        Public Property Wrap11 As WrapCoordinates
            Get
                Return CType(GetState(RenderStates.Wrap11), WrapCoordinates)
            End Get
            Set(ByVal value As WrapCoordinates)
                SetState(RenderStates.Wrap11, CInt(value))
            End Set
        End Property

        Public Property Wrap12 As WrapCoordinates
            Get
                Return CType(GetState(RenderStates.Wrap12), WrapCoordinates)
            End Get
            Set(ByVal value As WrapCoordinates)
                SetState(RenderStates.Wrap12, CInt(value))
            End Set
        End Property

        Public Property Wrap13 As WrapCoordinates
            Get
                Return CType(GetState(RenderStates.Wrap13), WrapCoordinates)
            End Get
            Set(ByVal value As WrapCoordinates)
                SetState(RenderStates.Wrap13, CInt(value))
            End Set
        End Property

        Public Property Wrap14 As WrapCoordinates
            Get
                Return CType(GetState(RenderStates.Wrap14), WrapCoordinates)
            End Get
            Set(ByVal value As WrapCoordinates)
                SetState(RenderStates.Wrap14, CInt(value))
            End Set
        End Property

        Public Property Wrap15 As WrapCoordinates
            Get
                Return CType(GetState(RenderStates.Wrap15), WrapCoordinates)
            End Get
            Set(ByVal value As WrapCoordinates)
                SetState(RenderStates.Wrap15, CInt(value))
            End Set
        End Property

        Public Property Clipping As Boolean
            Get
                Return GetState(RenderStates.Clipping) <> 0
            End Get
            Set(ByVal value As Boolean)
                SetState(RenderStates.Clipping, If(value, 1, 0))
            End Set
        End Property

        Public Property Lighting As Boolean
            Get
                Return GetState(RenderStates.Lighting) <> 0
            End Get
            Set(ByVal value As Boolean)
                SetState(RenderStates.Lighting, If(value, 1, 0))
            End Set
        End Property

        Public Property AmbientColor As Integer
            Get
                Return GetState(RenderStates.Ambient)
            End Get
            Set(ByVal value As Integer)
                SetState(RenderStates.Ambient, value)
            End Set
        End Property

        Public Property FogVertexMode As FogMode
            Get
                Return CType(GetState(RenderStates.FogVertexMode), FogMode)
            End Get
            Set(ByVal value As FogMode)
                SetState(RenderStates.FogVertexMode, CInt(value))
            End Set
        End Property

        Public Property ColorVertex As Boolean
            Get
                Return GetState(RenderStates.ColorVertex) <> 0
            End Get
            Set(ByVal value As Boolean)
                SetState(RenderStates.ColorVertex, If(value, 1, 0))
            End Set
        End Property

        Public Property NormalizeNormals As Boolean
            Get
                Return GetState(RenderStates.NormalizeNormals) <> 0
            End Get
            Set(ByVal value As Boolean)
                SetState(RenderStates.NormalizeNormals, If(value, 1, 0))
            End Set
        End Property

        Public Property DiffuseMaterialSource As ColorSource
            Get
                Return CType(GetState(RenderStates.DiffuseMaterialSource), ColorSource)
            End Get
            Set(ByVal value As ColorSource)
                SetState(RenderStates.DiffuseMaterialSource, CInt(value))
            End Set
        End Property

        Public Property SpecularMaterialSource As ColorSource
            Get
                Return CType(GetState(RenderStates.SpecularMaterialSource), ColorSource)
            End Get
            Set(ByVal value As ColorSource)
                SetState(RenderStates.SpecularMaterialSource, CInt(value))
            End Set
        End Property

        Public Property AmbientMaterialSource As ColorSource
            Get
                Return CType(GetState(RenderStates.AmbientMaterialSource), ColorSource)
            End Get
            Set(ByVal value As ColorSource)
                SetState(RenderStates.AmbientMaterialSource, CInt(value))
            End Set
        End Property

        Public Property EmissiveMaterialSource As ColorSource
            Get
                Return CType(GetState(RenderStates.EmissiveMaterialSource), ColorSource)
            End Get
            Set(ByVal value As ColorSource)
                SetState(RenderStates.EmissiveMaterialSource, CInt(value))
            End Set
        End Property

        Public Property VertexBlend As VertexBlend
            Get
                Return CType(GetState(RenderStates.VertexBlend), VertexBlend)
            End Get
            Set(ByVal value As VertexBlend)
                SetState(RenderStates.VertexBlend, CInt(value))
            End Set
        End Property

        Public Property PointSize As Single
            Get
                Return BitConverter.ToSingle(BitConverter.GetBytes(GetState(RenderStates.PointSize)), 0)
            End Get
            Set(ByVal value As Single)
                SetState(RenderStates.PointSize, BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public Property IndexedVertexBlendEnable As Boolean
            Get
                Return GetState(RenderStates.IndexedVertexBlendEnable) <> 0
            End Get
            Set(ByVal value As Boolean)
                SetState(RenderStates.IndexedVertexBlendEnable, If(value, 1, 0))
            End Set
        End Property

        Public Property ColorWriteEnable As ColorWriteEnable
            Get
                Return CType(GetState(RenderStates.ColorWriteEnable), ColorWriteEnable)
            End Get
            Set(ByVal value As ColorWriteEnable)
                SetState(RenderStates.ColorWriteEnable, CInt(value))
            End Set
        End Property

        Public Property TweenFactor As Single
            Get
                Return BitConverter.ToSingle(BitConverter.GetBytes(GetState(RenderStates.TweenFactor)), 0)
            End Get
            Set(ByVal value As Single)
                SetState(RenderStates.TweenFactor, BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public Property BlendOperation As BlendOperation
            Get
                Return CType(GetState(RenderStates.BlendOperation), BlendOperation)
            End Get
            Set(ByVal value As BlendOperation)
                SetState(RenderStates.BlendOperation, CInt(value))
            End Set
        End Property

        Public Property SlopeScaleDepthBias As Single
            Get
                Return BitConverter.ToSingle(BitConverter.GetBytes(GetState(RenderStates.SlopeScaleDepthBias)), 0)
            End Get
            Set(ByVal value As Single)
                SetState(RenderStates.SlopeScaleDepthBias, BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public Property AntiAliasedLineEnable As Boolean
            Get
                Return GetState(RenderStates.AntiAliasedLineEnable) <> 0
            End Get
            Set(ByVal value As Boolean)
                SetState(RenderStates.AntiAliasedLineEnable, If(value, 1, 0))
            End Set
        End Property

        Public Property MinTessellationLevel As Single
            Get
                Return BitConverter.ToSingle(BitConverter.GetBytes(GetState(RenderStates.MinTessellationLevel)), 0)
            End Get
            Set(ByVal value As Single)
                SetState(RenderStates.MinTessellationLevel, BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public Property MaxTessellationLevel As Single
            Get
                Return BitConverter.ToSingle(BitConverter.GetBytes(GetState(RenderStates.MaxTessellationLevel)), 0)
            End Get
            Set(ByVal value As Single)
                SetState(RenderStates.MaxTessellationLevel, BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public Property ColorWriteEnable1 As ColorWriteEnable
            Get
                Return CType(GetState(RenderStates.ColorWriteEnable1), ColorWriteEnable)
            End Get
            Set(ByVal value As ColorWriteEnable)
                SetState(RenderStates.ColorWriteEnable1, CInt(value))
            End Set
        End Property

        Public Property ColorWriteEnable2 As ColorWriteEnable
            Get
                Return CType(GetState(RenderStates.ColorWriteEnable2), ColorWriteEnable)
            End Get
            Set(ByVal value As ColorWriteEnable)
                SetState(RenderStates.ColorWriteEnable2, CInt(value))
            End Set
        End Property

        Public Property ColorWriteEnable3 As ColorWriteEnable
            Get
                Return CType(GetState(RenderStates.ColorWriteEnable3), ColorWriteEnable)
            End Get
            Set(ByVal value As ColorWriteEnable)
                SetState(RenderStates.ColorWriteEnable3, CInt(value))
            End Set
        End Property

        Public Property BlendFactorColor As Integer
            Get
                Return GetState(RenderStates.BlendFactor)
            End Get
            Set(ByVal value As Integer)
                SetState(RenderStates.BlendFactor, value)
            End Set
        End Property

        Public Property DepthBias As Single
            Get
                Return BitConverter.ToSingle(BitConverter.GetBytes(GetState(RenderStates.DepthBias)), 0)
            End Get
            Set(ByVal value As Single)
                SetState(RenderStates.DepthBias, BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public Property PatchEdgeStyle As PatchEdge
            Get
                Return CType(GetState(RenderStates.PatchEdgeStyle), PatchEdge)
            End Get
            Set(ByVal value As PatchEdge)
                SetState(RenderStates.PatchEdgeStyle, CInt(value))
            End Set
        End Property
    End Class

End Namespace
