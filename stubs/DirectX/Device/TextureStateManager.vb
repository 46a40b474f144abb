' Stand-in for Managed DirectX 9: TextureStateManager and its collection, the texture stage states of the
' device as properties, kept in the device as SetTextureStageState keeps them.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class TextureStateManagerCollection
        Private ReadOnly stages As TextureStateManager()

        Friend Sub New(ByVal device As Device)
            ReDim stages(Device.TextureStageCount - 1)
            For i As Integer = 0 To stages.Length - 1
                stages(i) = New TextureStateManager(device, i)
            Next
        End Sub

        Default Public ReadOnly Property TextureState(ByVal index As Integer) As TextureStateManager
            Get
                Return stages(index)
            End Get
        End Property
    End Class

    Partial Public Class TextureStateManager
        Private ReadOnly device As Device
        Private ReadOnly stage As Integer

        Friend Sub New(ByVal device As Device, ByVal stage As Integer)
            Me.device = device
            Me.stage = stage
        End Sub

        ''' <summary>
        ''' Reads the device's TextureStageValues table, where the real manager calls Direct3D's
        ''' GetTextureStageState.
        ''' </summary>
        Private Function GetState(ByVal state As TextureStageStates) As Integer
            Return device.TextureStageValues(stage, state)
        End Function

        ''' <summary>
        ''' Only writes the device's TextureStageValues table, where the real manager passes the
        ''' value to Direct3D's SetTextureStageState, so nothing reaches a driver here.
        ''' </summary>
        Private Sub SetState(ByVal state As TextureStageStates, ByVal value As Integer)
            device.TextureStageValues(stage, state) = value
        End Sub

        Public Property ColorOperation As TextureOperation
            Get
                Return CType(GetState(TextureStageStates.ColorOperation), TextureOperation)
            End Get
            Set(ByVal value As TextureOperation)
                SetState(TextureStageStates.ColorOperation, CInt(value))
            End Set
        End Property

        Public Property ColorArgument0 As TextureArgument
            Get
                Return CType(GetState(TextureStageStates.ColorArgument0), TextureArgument)
            End Get
            Set(ByVal value As TextureArgument)
                SetState(TextureStageStates.ColorArgument0, CInt(value))
            End Set
        End Property

        Public Property ColorArgument1 As TextureArgument
            Get
                Return CType(GetState(TextureStageStates.ColorArgument1), TextureArgument)
            End Get
            Set(ByVal value As TextureArgument)
                SetState(TextureStageStates.ColorArgument1, CInt(value))
            End Set
        End Property

        Public Property ColorArgument2 As TextureArgument
            Get
                Return CType(GetState(TextureStageStates.ColorArgument2), TextureArgument)
            End Get
            Set(ByVal value As TextureArgument)
                SetState(TextureStageStates.ColorArgument2, CInt(value))
            End Set
        End Property

        Public Property AlphaOperation As TextureOperation
            Get
                Return CType(GetState(TextureStageStates.AlphaOperation), TextureOperation)
            End Get
            Set(ByVal value As TextureOperation)
                SetState(TextureStageStates.AlphaOperation, CInt(value))
            End Set
        End Property

        Public Property AlphaArgument0 As TextureArgument
            Get
                Return CType(GetState(TextureStageStates.AlphaArgument0), TextureArgument)
            End Get
            Set(ByVal value As TextureArgument)
                SetState(TextureStageStates.AlphaArgument0, CInt(value))
            End Set
        End Property

        Public Property AlphaArgument1 As TextureArgument
            Get
                Return CType(GetState(TextureStageStates.AlphaArgument1), TextureArgument)
            End Get
            Set(ByVal value As TextureArgument)
                SetState(TextureStageStates.AlphaArgument1, CInt(value))
            End Set
        End Property

        Public Property AlphaArgument2 As TextureArgument
            Get
                Return CType(GetState(TextureStageStates.AlphaArgument2), TextureArgument)
            End Get
            Set(ByVal value As TextureArgument)
                SetState(TextureStageStates.AlphaArgument2, CInt(value))
            End Set
        End Property

        Public Property ResultArgument As TextureArgument
            Get
                Return CType(GetState(TextureStageStates.ResultArgument), TextureArgument)
            End Get
            Set(ByVal value As TextureArgument)
                SetState(TextureStageStates.ResultArgument, CInt(value))
            End Set
        End Property

        Public Property BumpEnvironmentMaterial00 As Single
            Get
                Return BitConverter.ToSingle(BitConverter.GetBytes(GetState(TextureStageStates.BumpEnvironmentMaterial00)), 0)
            End Get
            Set(ByVal value As Single)
                SetState(TextureStageStates.BumpEnvironmentMaterial00, BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public Property BumpEnvironmentMaterial01 As Single
            Get
                Return BitConverter.ToSingle(BitConverter.GetBytes(GetState(TextureStageStates.BumpEnvironmentMaterial01)), 0)
            End Get
            Set(ByVal value As Single)
                SetState(TextureStageStates.BumpEnvironmentMaterial01, BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public Property BumpEnvironmentMaterial10 As Single
            Get
                Return BitConverter.ToSingle(BitConverter.GetBytes(GetState(TextureStageStates.BumpEnvironmentMaterial10)), 0)
            End Get
            Set(ByVal value As Single)
                SetState(TextureStageStates.BumpEnvironmentMaterial10, BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public Property BumpEnvironmentMaterial11 As Single
            Get
                Return BitConverter.ToSingle(BitConverter.GetBytes(GetState(TextureStageStates.BumpEnvironmentMaterial11)), 0)
            End Get
            Set(ByVal value As Single)
                SetState(TextureStageStates.BumpEnvironmentMaterial11, BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public Property BumpEnvironmentLuminanceScale As Single
            Get
                Return BitConverter.ToSingle(BitConverter.GetBytes(GetState(TextureStageStates.BumpEnvironmentLuminanceScale)), 0)
            End Get
            Set(ByVal value As Single)
                SetState(TextureStageStates.BumpEnvironmentLuminanceScale, BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public Property BumpEnvironmentLuminanceOffset As Single
            Get
                Return BitConverter.ToSingle(BitConverter.GetBytes(GetState(TextureStageStates.BumpEnvironmentLuminanceOffset)), 0)
            End Get
            Set(ByVal value As Single)
                SetState(TextureStageStates.BumpEnvironmentLuminanceOffset, BitConverter.ToInt32(BitConverter.GetBytes(value), 0))
            End Set
        End Property

        Public Property TextureCoordinateIndex As Integer
            Get
                Return GetState(TextureStageStates.TexCoordIndex)
            End Get
            Set(ByVal value As Integer)
                SetState(TextureStageStates.TexCoordIndex, value)
            End Set
        End Property

        Public Property TextureTransform As TextureTransform
            Get
                Return CType(GetState(TextureStageStates.TextureTransform), TextureTransform)
            End Get
            Set(ByVal value As TextureTransform)
                SetState(TextureStageStates.TextureTransform, CInt(value))
            End Set
        End Property

        Public Property ConstantColorValue As Integer
            Get
                Return GetState(TextureStageStates.ConstantColor)
            End Get
            Set(ByVal value As Integer)
                SetState(TextureStageStates.ConstantColor, value)
            End Set
        End Property

    End Class

End Namespace
