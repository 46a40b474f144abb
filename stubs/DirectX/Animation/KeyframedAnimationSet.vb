' Stand-in for Managed DirectX 9: KeyframedAnimationSet keeps scale, rotation and translation keys per frame name
' and interpolates them (linear for vectors, spherical for rotations), as the Direct3DX keyframed set does.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class KeyframedAnimationSet
        Inherits AnimationSet

        Private Class Animation
            Public Name As String
            Public Scales As KeyVector3()
            Public Rotations As KeyQuaternion()
            Public Translations As KeyVector3()
        End Class

        Private ReadOnly setName As String
        Private ReadOnly ticks As Double
        Private ReadOnly playback As PlaybackType
        Private ReadOnly capacity As Integer
        Private ReadOnly animations As New List(Of Animation)

        ''' <summary>
        ''' callbackKeys is ignored here, so this set never raises callbacks. The Managed DirectX
        ''' keyframed set stores these keys and reports them through its callback queries.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal ticksPerSecond As Double, ByVal playback As PlaybackType, ByVal numberAnimations As Integer, ByVal callbackKeys As CallbackKey())
            setName = name
            ticks = If(ticksPerSecond > 0, ticksPerSecond, 1)
            Me.playback = playback
            capacity = numberAnimations
        End Sub

        Public Overrides ReadOnly Property Name As String
            Get
                Return setName
            End Get
        End Property

        Public ReadOnly Property SourceTicksPerSecond As Double
            Get
                Return ticks
            End Get
        End Property

        Public ReadOnly Property PlaybackType As PlaybackType
            Get
                Return playback
            End Get
        End Property

        Public Overrides ReadOnly Property NumberAnimations As Integer
            Get
                Return animations.Count
            End Get
        End Property

        ''' <summary>The time of the last key of any animation, in seconds.</summary>
        Public Overrides ReadOnly Property Period As Double
            Get
                Dim last As Single = 0
                For Each a As Animation In animations
                    For Each k As KeyVector3 In a.Scales
                        last = Math.Max(last, k.Time)
                    Next
                    For Each k As KeyQuaternion In a.Rotations
                        last = Math.Max(last, k.Time)
                    Next
                    For Each k As KeyVector3 In a.Translations
                        last = Math.Max(last, k.Time)
                    Next
                Next
                Return last / ticks
            End Get
        End Property

        Public Overrides Function GetAnimationName(ByVal index As Integer) As String
            Return animations(index).Name
        End Function

        ''' <summary>Adds the keys of one frame; returns the animation's index. A name can be registered once.</summary>
        Public Function RegisterAnimationKeys(ByVal name As String, ByVal scaleKeys As KeyVector3(), ByVal rotationKeys As KeyQuaternion(), ByVal translationKeys As KeyVector3()) As Integer
            If GetAnimationIndex(name) >= 0 OrElse animations.Count >= capacity Then Throw New InvalidCallException()
            Dim a As New Animation With {.Name = name}
            a.Scales = SortedCopy(scaleKeys, Function(k) k.Time)
            a.Rotations = SortedCopy(rotationKeys, Function(k) k.Time)
            a.Translations = SortedCopy(translationKeys, Function(k) k.Time)
            animations.Add(a)
            Return animations.Count - 1
        End Function

        Private Shared Function SortedCopy(Of T)(ByVal keys As T(), ByVal time As Func(Of T, Single)) As T()
            If keys Is Nothing Then Return New T() {}
            Dim copy As T() = CType(keys.Clone(), T())
            Array.Sort(copy, Function(x, y) time(x).CompareTo(time(y)))
            Return copy
        End Function

        Public Function GetScaleKeys(ByVal animation As Integer) As KeyVector3()
            Return CType(animations(animation).Scales.Clone(), KeyVector3())
        End Function

        Public Function GetRotationKeys(ByVal animation As Integer) As KeyQuaternion()
            Return CType(animations(animation).Rotations.Clone(), KeyQuaternion())
        End Function

        Public Function GetTranslationKeys(ByVal animation As Integer) As KeyVector3()
            Return CType(animations(animation).Translations.Clone(), KeyVector3())
        End Function

        Public Overrides Function GetPeriodicPosition(ByVal position As Double) As Double
            Dim p As Double = Period
            If p <= 0 Then Return 0
            Select Case playback
                Case PlaybackType.Once
                    Return Math.Max(0, Math.Min(p, position))
                Case PlaybackType.PingPong
                    Dim t As Double = position Mod (2 * p)
                    If t < 0 Then t += 2 * p
                    Return If(t > p, 2 * p - t, t)
                Case Else
                    Dim t As Double = position Mod p
                    If t < 0 Then t += p
                    Return t
            End Select
        End Function

        Friend Overrides Sub GetSRT(ByVal periodicPosition As Double, ByVal animation As Integer, ByRef scale As Vector3, ByRef rotation As Quaternion, ByRef translation As Vector3)
            Dim a As Animation = animations(animation)
            Dim tick As Single = CSng(periodicPosition * ticks)
            scale = Interpolate(a.Scales, tick, New Vector3(1, 1, 1))
            translation = Interpolate(a.Translations, tick, New Vector3(0, 0, 0))
            rotation = Quaternion.Identity
            If a.Rotations.Length > 0 Then
                Dim i As Integer = Bracket(Array.ConvertAll(a.Rotations, Function(k) k.Time), tick)
                If i < 0 Then
                    rotation = a.Rotations(0).Value
                ElseIf i >= a.Rotations.Length - 1 Then
                    rotation = a.Rotations(a.Rotations.Length - 1).Value
                Else
                    Dim k0 As KeyQuaternion = a.Rotations(i)
                    Dim k1 As KeyQuaternion = a.Rotations(i + 1)
                    rotation = Quaternion.Slerp(k0.Value, k1.Value, Fraction(k0.Time, k1.Time, tick))
                End If
            End If
        End Sub

        Private Shared Function Interpolate(ByVal keys As KeyVector3(), ByVal tick As Single, ByVal none As Vector3) As Vector3
            If keys.Length = 0 Then Return none
            Dim i As Integer = Bracket(Array.ConvertAll(keys, Function(k) k.Time), tick)
            If i < 0 Then Return keys(0).Value
            If i >= keys.Length - 1 Then Return keys(keys.Length - 1).Value
            Return Vector3.Lerp(keys(i).Value, keys(i + 1).Value, Fraction(keys(i).Time, keys(i + 1).Time, tick))
        End Function

        ''' <summary>The index of the last key at or before tick (-1 before the first).</summary>
        Private Shared Function Bracket(ByVal times As Single(), ByVal tick As Single) As Integer
            Dim i As Integer = -1
            While i + 1 < times.Length AndAlso times(i + 1) <= tick
                i += 1
            End While
            Return i
        End Function

        Private Shared Function Fraction(ByVal t0 As Single, ByVal t1 As Single, ByVal tick As Single) As Single
            If t1 <= t0 Then Return 0
            Return (tick - t0) / (t1 - t0)
        End Function
    End Class

End Namespace
