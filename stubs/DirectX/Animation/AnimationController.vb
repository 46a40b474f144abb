' Stand-in for Managed DirectX 9: AnimationController mixes animation sets on tracks (each with weight, speed,
' position, priority and an enable flag). AdvanceTime moves the global time and the enabled tracks' positions and
' writes the blended scale-rotation-translation of each registered frame into its TransformationMatrix. Tracks are
' blended by weight (rotations by normalized weighted sum), high and low priority alike; there are no events.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class AnimationController
        Implements IDisposable

        Private ReadOnly maxOutputs As Integer
        Private ReadOnly maxSets As Integer
        Private ReadOnly sets As New List(Of AnimationSet)
        Private ReadOnly outputs As New List(Of Frame)
        Private ReadOnly tracks As TrackDescription()
        Private ReadOnly trackSets As AnimationSet()
        Private globalTime As Double
        Private disposedValue As Boolean

        Public Sub New(ByVal maxNumberMatrices As Integer, ByVal maxNumberAnimationSets As Integer, ByVal maxNumberTracks As Integer, ByVal maxNumberEvents As Integer)
            maxOutputs = maxNumberMatrices
            maxSets = maxNumberAnimationSets
            ReDim tracks(Math.Max(1, maxNumberTracks) - 1)
            ReDim trackSets(tracks.Length - 1)
            For i As Integer = 0 To tracks.Length - 1
                tracks(i).Weight = 1
                tracks(i).Speed = 1
                tracks(i).Enable = True
            Next
        End Sub

#Region "Outputs and sets"
        Public Sub RegisterAnimationOutput(ByVal frame As Frame)
            If frame Is Nothing Then Throw New InvalidCallException()
            If outputs.Contains(frame) Then Return
            If outputs.Count >= maxOutputs Then Throw New InvalidCallException()
            outputs.Add(frame)
        End Sub

        Public Sub UnregisterAnimationOutput(ByVal frame As Frame)
            If Not outputs.Remove(frame) Then Throw New InvalidCallException()
        End Sub

        ''' <summary>Adds a set; the first sets registered go on the free tracks, as Direct3DX does.</summary>
        Public Sub RegisterAnimationSet(ByVal animationSet As AnimationSet)
            If animationSet Is Nothing OrElse sets.Contains(animationSet) OrElse sets.Count >= maxSets Then Throw New InvalidCallException()
            sets.Add(animationSet)
            For i As Integer = 0 To trackSets.Length - 1
                If trackSets(i) Is Nothing Then
                    trackSets(i) = animationSet
                    Exit For
                End If
            Next
        End Sub

        Public Sub UnregisterAnimationSet(ByVal animationSet As AnimationSet)
            If Not sets.Remove(animationSet) Then Throw New InvalidCallException()
            For i As Integer = 0 To trackSets.Length - 1
                If trackSets(i) Is animationSet Then trackSets(i) = Nothing
            Next
        End Sub

        Public ReadOnly Property NumberAnimationSets As Integer
            Get
                Return sets.Count
            End Get
        End Property

        Public Function GetAnimationSet(ByVal index As Integer) As AnimationSet
            If index < 0 OrElse index >= sets.Count Then Throw New InvalidCallException()
            Return sets(index)
        End Function

        ''' <summary>The set of that name, or Nothing.</summary>
        Public Function GetAnimationSet(ByVal name As String) As AnimationSet
            Return sets.Find(Function(s) s.Name = name)
        End Function
#End Region

#Region "Tracks"
        Private Function Track(ByVal index As Integer) As Integer
            If index < 0 OrElse index >= tracks.Length Then Throw New InvalidCallException()
            Return index
        End Function

        Public Sub SetTrackAnimationSet(ByVal track As Integer, ByVal animationSet As AnimationSet)
            trackSets(Me.Track(track)) = animationSet
        End Sub

        Public Sub SetTrackEnable(ByVal track As Integer, ByVal enable As Boolean)
            tracks(Me.Track(track)).Enable = enable
        End Sub

        Public Sub SetTrackPosition(ByVal track As Integer, ByVal position As Double)
            tracks(Me.Track(track)).Position = position
        End Sub

        Public Sub SetTrackPriority(ByVal track As Integer, ByVal priority As PriorityType)
            tracks(Me.Track(track)).Priority = priority
        End Sub

        Public Sub SetTrackSpeed(ByVal track As Integer, ByVal speed As Single)
            tracks(Me.Track(track)).Speed = speed
        End Sub

        Public Sub SetTrackWeight(ByVal track As Integer, ByVal weight As Single)
            tracks(Me.Track(track)).Weight = weight
        End Sub

        Public Function GetTrackDescription(ByVal track As Integer) As TrackDescription
            Return tracks(Me.Track(track))
        End Function

        Public Sub SetTrackDescription(ByVal track As Integer, ByVal description As TrackDescription)
            tracks(Me.Track(track)) = description
        End Sub
#End Region

#Region "Time"
        ''' <summary>The global time in seconds.</summary>
        Public ReadOnly Property Time As Double
            Get
                Return globalTime
            End Get
        End Property

        ''' <summary>Sets the global time to 0; track positions are kept.</summary>
        Public Sub ResetTime()
            globalTime = 0
        End Sub

        ''' <summary>Moves time on by timeDelta seconds and writes the registered frames' matrices.</summary>
        Public Sub AdvanceTime(ByVal timeDelta As Double)
            globalTime += timeDelta
            For i As Integer = 0 To tracks.Length - 1
                If tracks(i).Enable Then tracks(i).Position += timeDelta * tracks(i).Speed
            Next
            For Each frame As Frame In outputs
                Dim total As Single = 0
                Dim scale As New Vector3(0, 0, 0)
                Dim translation As New Vector3(0, 0, 0)
                Dim rotation As New Quaternion(0, 0, 0, 0)
                For i As Integer = 0 To tracks.Length - 1
                    Dim s As AnimationSet = trackSets(i)
                    If Not tracks(i).Enable OrElse s Is Nothing OrElse tracks(i).Weight = 0 Then Continue For
                    Dim index As Integer = s.GetAnimationIndex(frame.Name)
                    If index < 0 Then Continue For
                    Dim sc As Vector3, rot As Quaternion, tr As Vector3
                    s.GetSRT(s.GetPeriodicPosition(tracks(i).Position), index, sc, rot, tr)
                    Dim w As Single = tracks(i).Weight
                    If total > 0 AndAlso Quaternion.Dot(rotation, rot) < 0 Then w = -w
                    scale += sc * Math.Abs(w)
                    translation += tr * Math.Abs(w)
                    rotation = rotation + New Quaternion(rot.X * w, rot.Y * w, rot.Z * w, rot.W * w)
                    total += Math.Abs(w)
                Next
                If total = 0 Then Continue For
                scale = scale * (1 / total)
                translation = translation * (1 / total)
                rotation = Quaternion.Normalize(rotation)
                frame.TransformationMatrix = Matrix.Scaling(scale) * Matrix.RotationQuaternion(rotation) * Matrix.Translation(translation)
            Next
        End Sub
#End Region

        Public ReadOnly Property Disposed As Boolean
            Get
                Return disposedValue
            End Get
        End Property

        ''' <summary>
        ''' In this stub Dispose only sets the Disposed flag, and every other member keeps working
        ''' after it. The Managed DirectX controller's Dispose releases its native Direct3DX object.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            disposedValue = True
        End Sub
    End Class

End Namespace
