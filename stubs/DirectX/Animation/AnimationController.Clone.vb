' Stand-in for Managed DirectX 9: the number of outputs a controller takes, and a copy of a controller with other
' capacities that keeps its outputs, sets, tracks and time.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class AnimationController
        Public ReadOnly Property MaxNumberAnimationOutputs As Integer
            Get
                Return maxOutputs
            End Get
        End Property

        Public Function Clone(ByVal numberOutputs As Integer, ByVal numberSets As Integer, ByVal numberTracks As Integer, ByVal numberEvents As Integer) As AnimationController
            If outputs.Count > numberOutputs OrElse sets.Count > numberSets Then Throw New InvalidCallException()
            Dim copy As New AnimationController(numberOutputs, numberSets, numberTracks, numberEvents)
            copy.outputs.AddRange(outputs)
            copy.sets.AddRange(sets)
            For i As Integer = 0 To Math.Min(tracks.Length, copy.tracks.Length) - 1
                copy.tracks(i) = tracks(i)
                copy.trackSets(i) = trackSets(i)
            Next
            copy.globalTime = globalTime
            Return copy
        End Function
    End Class

End Namespace
