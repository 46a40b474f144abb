' Stand-in for Managed DirectX 9: DirectXException and the Direct3D / Direct3DX exceptions, each with the
' HRESULT of its Direct3D 9 error.
Namespace Microsoft.DirectX

    <Serializable()> Partial Public Class DirectXException
        Inherits ApplicationException

        Private code As Integer

        Public Sub New()
        End Sub

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub

        Friend Sub New(ByVal errorCode As Integer, ByVal message As String)
            MyBase.New(message)
            code = errorCode
        End Sub

        Public Property ErrorCode As Integer
            Get
                Return code
            End Get
            Set(ByVal value As Integer)
                code = value
            End Set
        End Property

        ''' <summary>
        ''' The setter in this stub drops the value it is given, so ErrorString always returns
        ''' Message. In Managed DirectX, an ErrorString that has been assigned is the one read back.
        ''' </summary>
        Public Property ErrorString As String
            Get
                Return Message
            End Get
            Set(ByVal value As String)
            End Set
        End Property
    End Class

End Namespace

Namespace Microsoft.DirectX.Direct3D

    <Serializable()> Partial Public Class GraphicsException
        Inherits DirectXException
        Public Sub New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
        Friend Sub New(ByVal code As ResultCode, ByVal message As String)
            MyBase.New(code, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class InvalidCallException
        Inherits GraphicsException
        Public Sub New()
            MyBase.New(ResultCode.InvalidCall, "Error in the application.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(ResultCode.InvalidCall, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class NotAvailableException
        Inherits GraphicsException
        Public Sub New()
            MyBase.New(ResultCode.NotAvailable, "This device does not support the queried technique.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(ResultCode.NotAvailable, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class OutOfVideoMemoryException
        Inherits GraphicsException
        Public Sub New()
            MyBase.New(ResultCode.OutOfVideoMemory, "Out of video memory.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(ResultCode.OutOfVideoMemory, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class DeviceLostException
        Inherits GraphicsException
        Public Sub New()
            MyBase.New(ResultCode.DeviceLost, "The device has been lost.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(ResultCode.DeviceLost, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class NotFoundException
        Inherits GraphicsException
        Public Sub New()
            MyBase.New(ResultCode.NotFound, "The requested item was not found.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(ResultCode.NotFound, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class WrongTextureFormatException
        Inherits GraphicsException
        Public Sub New()
            MyBase.New(ResultCode.WrongTextureFormat, "The pixel format of the texture surface is not valid.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(ResultCode.WrongTextureFormat, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class UnsupportedAlphaArgumentException
        Inherits GraphicsException
        Public Sub New()
            MyBase.New(ResultCode.UnsupportedAlphaArgument, "The device does not support an argument of the alpha channel.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(ResultCode.UnsupportedAlphaArgument, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class UnsupportedAlphaOperationException
        Inherits GraphicsException
        Public Sub New()
            MyBase.New(ResultCode.UnsupportedAlphaOperation, "The device does not support an operation of the alpha channel.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(ResultCode.UnsupportedAlphaOperation, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class TooManyOperationsException
        Inherits GraphicsException
        Public Sub New()
            MyBase.New(ResultCode.TooManyOperations, "The application asks for more texture filtering operations than the device supports.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(ResultCode.TooManyOperations, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class ConflictingTextureFilterException
        Inherits GraphicsException
        Public Sub New()
            MyBase.New(ResultCode.ConflictingTextureFilter, "The current texture filters cannot be used together.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(ResultCode.ConflictingTextureFilter, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class UnsupportedFactorValueException
        Inherits GraphicsException
        Public Sub New()
            MyBase.New(ResultCode.UnsupportedFactorValue, "The device does not support the texture factor value.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(ResultCode.UnsupportedFactorValue, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class ConflictingRenderStateException
        Inherits GraphicsException
        Public Sub New()
            MyBase.New(ResultCode.ConflictingRenderState, "The current render states cannot be used together.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(ResultCode.ConflictingRenderState, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class UnsupportedTextureFilterException
        Inherits GraphicsException
        Public Sub New()
            MyBase.New(ResultCode.UnsupportedTextureFilter, "The device does not support the texture filter.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(ResultCode.UnsupportedTextureFilter, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class ConflictingTexturePaletteException
        Inherits GraphicsException
        Public Sub New()
            MyBase.New(ResultCode.ConflictingTexturePalette, "The current textures cannot be used together.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(ResultCode.ConflictingTexturePalette, message)
        End Sub
    End Class

    ''' <summary>The errors of the Direct3DX helpers (meshes, effects, loaders).</summary>
    <Serializable()> Partial Public Class Direct3DXException
        Inherits DirectXException
        Public Sub New()
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
        Friend Sub New(ByVal code As Integer, ByVal message As String)
            MyBase.New(code, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class InvalidMeshException
        Inherits Direct3DXException
        Public Sub New()
            MyBase.New(-2005529771, "The mesh is invalid.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(-2005529771, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class SkinningNotSupportedException
        Inherits Direct3DXException
        Public Sub New()
            MyBase.New(-2005529769, "Skinning is not supported.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(-2005529769, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class TooManyInfluencesException
        Inherits Direct3DXException
        Public Sub New()
            MyBase.New(-2005529768, "Too many influences are specified.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(-2005529768, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class InvalidDataException
        Inherits Direct3DXException
        Public Sub New()
            MyBase.New(-2005529767, "The data is invalid.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(-2005529767, message)
        End Sub
    End Class

    <Serializable()> Partial Public Class LoadedMeshHasNoDataException
        Inherits Direct3DXException
        Public Sub New()
            MyBase.New(-2005529766, "The data of the loaded mesh is empty.")
        End Sub
        Public Sub New(ByVal message As String)
            MyBase.New(-2005529766, message)
        End Sub
    End Class

End Namespace
