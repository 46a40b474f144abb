' Stand-in for Managed DirectX 9: the factories of Effect. The "compiled" form of an effect is its text, so a
' stream may hold either. A problem the declaration reader sees fills compilationErrors and raises Direct3DXException.
Imports System.IO

Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Effect
        Friend Shared Function Read(ByVal source As String, ByVal includeFile As Include, ByRef compilationErrors As String, Optional ByVal directory As String = Nothing) As EffectText
            Try
                Dim text As EffectText = EffectText.Parse(source, includeFile, If(directory, Environment.CurrentDirectory))
                compilationErrors = ""
                Return text
            Catch ex As EffectTextException
                compilationErrors = ex.Message
                Throw New Direct3DXException(ex.Message)
            End Try
        End Function

        Public Shared Function FromString(ByVal device As Device, ByVal sourceData As String, ByVal includeFile As Include, ByVal skipConstants As String, ByVal flags As ShaderFlags, ByVal pool As EffectPool, ByRef compilationErrors As String) As Effect
            Return New Effect(Read(sourceData, includeFile, compilationErrors))
        End Function

        Public Shared Function FromString(ByVal device As Device, ByVal sourceData As String, ByVal includeFile As Include, ByVal skipConstants As String, ByVal flags As ShaderFlags, ByVal pool As EffectPool) As Effect
            Dim errors As String = ""
            Return FromString(device, sourceData, includeFile, skipConstants, flags, pool, errors)
        End Function

        Public Shared Function FromStream(ByVal device As Device, ByVal streamData As Stream, ByVal includeFile As Include, ByVal skipConstants As String, ByVal flags As ShaderFlags, ByVal pool As EffectPool, ByRef compilationErrors As String) As Effect
            Return FromString(device, EffectText.ReadAll(streamData), includeFile, skipConstants, flags, pool, compilationErrors)
        End Function

        ''' <summary>A new effect with the same declarations and the values currently set.</summary>
        Public Function Clone(ByVal device As Device) As Effect
            Return CopyEffect()
        End Function
    End Class

End Namespace
