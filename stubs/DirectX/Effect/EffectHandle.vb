' Stand-in for Managed DirectX 9: EffectHandle names a parameter, annotation, technique, pass or function of an
' effect, either by the node the effect handed out or by a name (FromString) that the effect looks up.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class EffectHandle
        Friend Node As EffectNode
        Friend Name As String

        Friend Sub New(ByVal node As EffectNode)
            Me.Node = node
        End Sub

        Private Sub New(ByVal name As String)
            Me.Name = name
        End Sub

        Public Shared Function FromString(ByVal name As String) As EffectHandle
            If name Is Nothing Then Return Nothing
            Return New EffectHandle(name)
        End Function

        Public Shared Widening Operator CType(ByVal name As String) As EffectHandle
            Return FromString(name)
        End Operator

        Public Overrides Function ToString() As String
            If Node IsNot Nothing Then Return Node.Name
            Return Name
        End Function
    End Class

End Namespace
