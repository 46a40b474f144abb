' Stand-in for Managed DirectX 9: Microsoft.DirectX.DXHelp, the byte size of a vertex or other structure type.
Namespace Microsoft.DirectX

    Partial Public NotInheritable Class DXHelp
        Private Sub New()
        End Sub

        ' The size of the type as it is laid out in a vertex or index buffer (marshalled size).
        Public Shared Function GetTypeSize(ByVal type As Type) As Integer
            Return StructBytes.SizeOfType(type)
        End Function
    End Class

End Namespace
