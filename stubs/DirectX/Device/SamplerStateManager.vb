' Stand-in for Managed DirectX 9: SamplerStateManager and its collection, the sampler states of the device
' as properties, kept in the device as SetSamplerState keeps them.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class SamplerStateManagerCollection
        Private ReadOnly samplers As SamplerStateManager()

        Friend Sub New(ByVal device As Device)
            ReDim samplers(Device.SamplerCount - 1)
            For i As Integer = 0 To samplers.Length - 1
                samplers(i) = New SamplerStateManager(device, i)
            Next
        End Sub

        Default Public ReadOnly Property SamplerState(ByVal index As Integer) As SamplerStateManager
            Get
                Return samplers(index)
            End Get
        End Property
    End Class

    Partial Public Class SamplerStateManager
        Private ReadOnly device As Device
        Private ReadOnly sampler As Integer

        Friend Sub New(ByVal device As Device, ByVal sampler As Integer)
            Me.device = device
            Me.sampler = sampler
        End Sub

        ''' <summary>
        ''' Reads the device's SamplerValues table, where the real manager calls Direct3D's
        ''' GetSamplerState.
        ''' </summary>
        Private Function GetState(ByVal state As SamplerStageStates) As Integer
            Return device.SamplerValues(sampler, state)
        End Function

        ''' <summary>
        ''' Only writes the device's SamplerValues table, where the real manager passes the value to
        ''' Direct3D's SetSamplerState, so nothing reaches a driver here.
        ''' </summary>
        Private Sub SetState(ByVal state As SamplerStageStates, ByVal value As Integer)
            device.SamplerValues(sampler, state) = value
        End Sub

        Public Property AddressU As TextureAddress
            Get
                Return CType(GetState(SamplerStageStates.AddressU), TextureAddress)
            End Get
            Set(ByVal value As TextureAddress)
                SetState(SamplerStageStates.AddressU, CInt(value))
            End Set
        End Property

        Public Property AddressV As TextureAddress
            Get
                Return CType(GetState(SamplerStageStates.AddressV), TextureAddress)
            End Get
            Set(ByVal value As TextureAddress)
                SetState(SamplerStageStates.AddressV, CInt(value))
            End Set
        End Property

        Public Property AddressW As TextureAddress
            Get
                Return CType(GetState(SamplerStageStates.AddressW), TextureAddress)
            End Get
            Set(ByVal value As TextureAddress)
                SetState(SamplerStageStates.AddressW, CInt(value))
            End Set
        End Property

        Public Property BorderColor As Color
            Get
                Return Color.FromArgb(GetState(SamplerStageStates.BorderColor))
            End Get
            Set(ByVal value As Color)
                SetState(SamplerStageStates.BorderColor, value.ToArgb())
            End Set
        End Property

        Public Property MagFilter As TextureFilter
            Get
                Return CType(GetState(SamplerStageStates.MagFilter), TextureFilter)
            End Get
            Set(ByVal value As TextureFilter)
                SetState(SamplerStageStates.MagFilter, CInt(value))
            End Set
        End Property

        Public Property MinFilter As TextureFilter
            Get
                Return CType(GetState(SamplerStageStates.MinFilter), TextureFilter)
            End Get
            Set(ByVal value As TextureFilter)
                SetState(SamplerStageStates.MinFilter, CInt(value))
            End Set
        End Property

        Public Property MipFilter As TextureFilter
            Get
                Return CType(GetState(SamplerStageStates.MipFilter), TextureFilter)
            End Get
            Set(ByVal value As TextureFilter)
                SetState(SamplerStageStates.MipFilter, CInt(value))
            End Set
        End Property

        Public Property MipMapLevelOfDetailBias As Single
            Get
                Return BitConverter.ToSingle(BitConverter.GetBytes(GetState(SamplerStageStates.MipMapLevelOfDetailBias)), 0)
            End Get
            Set(ByVal value As Single)
                SetState(SamplerStageStates.MipMapLevelOfDetailBias, BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public Property MaxMipLevel As Integer
            Get
                Return GetState(SamplerStageStates.MaxMipLevel)
            End Get
            Set(ByVal value As Integer)
                SetState(SamplerStageStates.MaxMipLevel, value)
            End Set
        End Property

        Public Property MaxAnisotropy As Integer
            Get
                Return GetState(SamplerStageStates.MaxAnisotropy)
            End Get
            Set(ByVal value As Integer)
                SetState(SamplerStageStates.MaxAnisotropy, value)
            End Set
        End Property

        Public Property SrgbTexture As Boolean
            Get
                Return GetState(SamplerStageStates.SrgbTexture) <> 0
            End Get
            Set(ByVal value As Boolean)
                SetState(SamplerStageStates.SrgbTexture, If(value, 1, 0))
            End Set
        End Property

        Public Property ElementIndex As Integer
            Get
                Return GetState(SamplerStageStates.ElementIndex)
            End Get
            Set(ByVal value As Integer)
                SetState(SamplerStageStates.ElementIndex, value)
            End Set
        End Property

        Public Property DMapOffset As Integer
            Get
                Return GetState(SamplerStageStates.DMapOffset)
            End Get
            Set(ByVal value As Integer)
                SetState(SamplerStageStates.DMapOffset, value)
            End Set
        End Property

        Public Property BorderColorValue As Integer
            Get
                Return GetState(SamplerStageStates.BorderColor)
            End Get
            Set(ByVal value As Integer)
                SetState(SamplerStageStates.BorderColor, value)
            End Set
        End Property
    End Class

End Namespace
