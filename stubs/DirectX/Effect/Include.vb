' Stand-in for Managed DirectX 9: Include, the handler an effect asks for the text of each #include.
Imports System.IO

Namespace Microsoft.DirectX.Direct3D

    Partial Public MustInherit Class Include
        Public MustOverride Function Open(ByVal includeType As IncludeType, ByVal filename As String) As Stream

        Public Overridable Sub Close(ByVal data As Stream)
            If data IsNot Nothing Then data.Close()
        End Sub
    End Class

End Namespace
