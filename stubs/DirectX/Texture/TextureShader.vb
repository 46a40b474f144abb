' Stand-in for Managed DirectX 9: TextureShader, a compiled tx_1_0 texture shader and the constants set on it.
' It keeps the shader bytes and the values; it does not run the shader (see TextureLoader.FillTexture).
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class TextureShader
        Implements IDisposable

        Private ReadOnly code As Byte()
        Friend ReadOnly Values As New Dictionary(Of String, Object)(StringComparer.Ordinal)

        Public Sub New(ByVal functionCode As GraphicsStream)
            Dim start As Long = functionCode.Position
            functionCode.Position = 0
            ReDim code(CInt(functionCode.Length) - 1)
            functionCode.Read(code, 0, code.Length)
            functionCode.Position = start
        End Sub

        Public Sub SetValue(ByVal handle As EffectHandle, ByVal value As Object)
            Values(handle.ToString()) = value
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Values.Clear()
        End Sub

    End Class

End Namespace
