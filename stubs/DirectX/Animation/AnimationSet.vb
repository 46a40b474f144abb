' Stand-in for Managed DirectX 9: AnimationSet, a named set of animations (one per frame name) that gives a
' scale, rotation and translation for each at a position in time.
Namespace Microsoft.DirectX.Direct3D

    Partial Public MustInherit Class AnimationSet
        Public MustOverride ReadOnly Property Name As String
        ''' <summary>Length of the set in seconds.</summary>
        Public MustOverride ReadOnly Property Period As Double
        Public MustOverride ReadOnly Property NumberAnimations As Integer
        Public MustOverride Function GetAnimationName(ByVal index As Integer) As String
        ''' <summary>The time within the set (0 to Period) that a track position maps to.</summary>
        Public MustOverride Function GetPeriodicPosition(ByVal position As Double) As Double
        Friend MustOverride Sub GetSRT(ByVal periodicPosition As Double, ByVal animation As Integer, ByRef scale As Vector3, ByRef rotation As Quaternion, ByRef translation As Vector3)

        ''' <summary>The index of the animation of that frame name, or -1.</summary>
        Friend Function GetAnimationIndex(ByVal name As String) As Integer
            For i As Integer = 0 To NumberAnimations - 1
                If GetAnimationName(i) = name Then Return i
            Next
            Return -1
        End Function
    End Class

End Namespace
