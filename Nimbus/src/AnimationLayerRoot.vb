' Keeps a bone hierarchy of AnimationFrameLayer frames and a Direct3D AnimationController in step:
' each bone holds a list of keys per named channel, and the mixer holds one keyframed animation
' set per channel, with channel index i matching set index i. Edits such as AddKey, AppendChild,
' RenameBone, RemoveBone or setting ChildBone or TicksPerSecond change the frames and then call
' Refresh, which gathers every channel name in the tree and rebuilds each set from the frames'
' keys through RefreshAnimation. Nearly every walk recurses over FrameSibling and then
' FrameFirstChild, so starting at Root reaches every frame. Update folds pending Position,
' Rotation and Scale into Root.World, advances the mixer and then builds combined matrices from
' either the animated transforms or the stored binding-pose matrices. FromAnimatedMesh and
' ToAnimatedMesh convert to and from an AnimatedMesh.
Option Strict On
Imports System.ComponentModel
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Partial Public Class AnimationLayerRoot : Implements IDisposable
    ''' <summary>
    ''' Index of the single animation set that is playing. The AddKey methods also use it as the
    ''' channel index inside each bone, which relies on channel i and set i naming the same
    ''' animation.
    ''' </summary>
    Friend CurrentAnimationIndex1 As Integer 'zero based
    Friend CurrentAnimationName1 As String
    ''' <summary>
    ''' Set to True by SetTrackDescription when more than one track is enabled. It is cleared by the
    ''' two current-animation setters and by UnMixAnimation. While it is True, the key-adding
    ''' methods return at once and CurrentAnimationIndex reads -1.
    ''' </summary>
    Friend IsAnimationMixed As Boolean
    Friend AnimationMixer As AnimationController 'Animation mixer controller
    Friend Root As AnimationFrameLayer  'A pointer to the root frame thus every frame in the hierarchy
    ''' <summary>
    ''' Tick rate given to sets that RefreshAnimation registers for the first time, and the fallback
    ''' in FromAnimatedMesh for a source set that reports a rate of zero or less. Key times in
    ''' seconds are multiplied by a set's rate, so at 24 a key at 0.5 s lands on tick 12.
    ''' </summary>
    Friend DefaultTicksPersecond As Single = 24.0F 'default high value
    ''' <summary>
    ''' Seconds accumulated by AdvanceAnimationTime and zeroed by ResetAnimationTime. It is kept
    ''' apart from the mixer's own clock, and ReverseAnimationTime adds to it while moving the mixer
    ''' elsewhere.
    ''' </summary>
    Friend TimeElapsed As Double
    Friend enabled1 As Boolean
    Friend BindingPose1 As Boolean
    Friend jointsize1 As Single
    ''' <summary>
    ''' Whole-skeleton placement read by CalculateTransformation. Scale starts at 1,1,1 so an
    ''' untouched skeleton keeps its size.
    ''' </summary>
    Friend xyzLoc As Vector3
    Friend xyzRot As Vector3
    Friend xyzScale1 As Vector3 = New Vector3(1, 1, 1)
    Friend outerrot As Vector3
    ''' <summary>
    ''' Dirty flag raised by the Position, Rotation and Scale setters and lowered by
    ''' CalculateTransformation. Update rebuilds Root.World only while it is raised.
    ''' </summary>
    Friend Transformed1 As Boolean
    Private canDeleteB As Boolean
    Private p_canAddChanel As Boolean

    <Browsable(False)> Public Property CanDeleteBone() As Boolean
        Get
            CanDeleteBone = canDeleteB
        End Get
        Set(ByVal value As Boolean)
            canDeleteB = False
        End Set
    End Property
    <Browsable(False)> Public Property CanAddChannel() As Boolean
        Get
            CanAddChannel = Me.p_canAddChanel
        End Get
        Set(ByVal value As Boolean)
            Me.p_canAddChanel = False
        End Set
    End Property
    <Browsable(False)> Public ReadOnly Property Transformed() As Boolean
        Get
            Return Transformed1
        End Get
    End Property

    Public Property Position() As Vector3
        Get
            Return xyzLoc
        End Get
        Set(ByVal Value As Vector3)
            xyzLoc = Value
            Transformed1 = True
        End Set
    End Property

    Public Property Rotation() As Vector3
        Get
            Return xyzRot
        End Get
        Set(ByVal Value As Vector3)
            xyzRot = Value
            Transformed1 = True
        End Set
    End Property

    Public Property Scale() As Vector3
        Get
            Return xyzScale1
        End Get
        Set(ByVal Value As Vector3)
            xyzScale1 = Value
            Transformed1 = True
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            Return enabled1
        End Get
        Set(ByVal Value As Boolean)
            enabled1 = Value
        End Set
    End Property

    Public Property JointSize() As Single
        Get
            Return jointsize1
        End Get
        Set(ByVal Value As Single)
            jointsize1 = Value
            ' The size is pushed to every frame at once. This needs Root to be set, because
            ' RecursiveSetJointSize reads the frame without checking it.
            RecursiveSetJointSize(Root, jointsize1)
        End Set
    End Property
    ''' <summary>
    ''' Visits the given frame, its sibling chain and all descendants. Called with Root, it reaches
    ''' the whole tree.
    ''' </summary>
    Private Shared Sub RecursiveSetJointSize(ByVal root As AnimationFrameLayer, ByVal size As Single)
        root.JointSize = size
        If root.FrameSibling IsNot Nothing Then
            RecursiveSetJointSize(root.FrameSibling, size)
        End If
        If root.FrameFirstChild IsNot Nothing Then
            RecursiveSetJointSize(root.FrameFirstChild, size)
        End If
    End Sub
    ''' <summary>
    ''' Forwards to the root frame's World. Both accessors need Root to be set.
    ''' CalculateTransformation overwrites this value on the next Update after any Position,
    ''' Rotation or Scale change.
    ''' </summary>
    Public Property World() As Matrix
        Set(ByVal Value As Matrix)
            Root.World = Value
        End Set
        Get
            World = Root.World
        End Get
    End Property
    Public Shared ReadOnly Property DefaultAnimationPeriod() As Double
        Get
            Return 1.0
        End Get
    End Property
    ''' <summary>
    ''' Binds set Value to track Value, so the track number always equals the set index. The track
    ''' is then reset to position 0, high priority, speed 1 and weight 1, and every other track is
    ''' disabled. An out-of-range Value leaves the stored index as it was, but the loop below still
    ''' disables every other track. With 3 sets and Value 5, tracks 0, 1 and 2 all end up disabled.
    ''' </summary>
    Public Property CurrentAnimationIndex() As Integer
        Set(ByVal Value As Integer)
            IsAnimationMixed = False
            If Root Is Nothing Then Exit Property
            If AnimationMixer Is Nothing Then Exit Property
            If Value < AnimationMixer.NumberAnimationSets And Value >= 0 Then
                CurrentAnimationIndex1 = Value
                CurrentAnimationName1 = AnimationMixer.GetAnimationSet(Value).Name

                AnimationMixer.SetTrackAnimationSet(Value, AnimationMixer.GetAnimationSet(Value))
                AnimationMixer.SetTrackEnable(Value, True)
                AnimationMixer.SetTrackPosition(Value, 0)   'reset just in case
                AnimationMixer.SetTrackPriority(Value, PriorityType.High)
                AnimationMixer.SetTrackSpeed(Value, 1) 'default
                AnimationMixer.SetTrackWeight(Value, 1)    'default influence
            End If
            For a As Integer = 0 To AnimationMixer.NumberAnimationSets - 1
                If a <> Value Then
                    AnimationMixer.SetTrackEnable(a, False)
                End If
            Next
        End Set
        Get
            ' A mixed state has no single current set, so -1 is returned instead of the stored
            ' index.
            If Not IsAnimationMixed Then Return CurrentAnimationIndex1
            Return -1
        End Get
    End Property
    ''' <summary>
    ''' Picks the first set whose name matches exactly and sets it up like the index setter. When no
    ''' name matches, CurrentAnimationIndex1 keeps its old value, the disable loop leaves that old
    ''' track as it was and turns the rest off, and CurrentAnimationName1 is not changed.
    ''' </summary>
    Public Property CurrentAnimationName() As String
        Set(ByVal Value As String)
            IsAnimationMixed = False
            If Root Is Nothing Then Exit Property
            If AnimationMixer Is Nothing Then Exit Property

            For a As Integer = 0 To AnimationMixer.NumberAnimationSets - 1
                If AnimationMixer.GetAnimationSet(a).Name = Value Then
                    CurrentAnimationIndex1 = a
                    AnimationMixer.SetTrackAnimationSet(a, AnimationMixer.GetAnimationSet(a))
                    AnimationMixer.SetTrackEnable(a, True)
                    AnimationMixer.SetTrackPosition(a, 0)   'reset just in case
                    AnimationMixer.SetTrackPriority(a, PriorityType.High)
                    AnimationMixer.SetTrackSpeed(a, 1) 'default
                    AnimationMixer.SetTrackWeight(a, 1)    'default influence
                    CurrentAnimationName1 = Value
                    Exit For
                End If
            Next
            For a As Integer = 0 To AnimationMixer.NumberAnimationSets - 1
                If a <> CurrentAnimationIndex1 Then
                    AnimationMixer.SetTrackEnable(a, False)
                End If
            Next
        End Set
        Get
            Return CurrentAnimationName1
        End Get
    End Property
    Public Function RegisteredAnimations() As String()
        ' With no mixer, a one-element placeholder array is returned instead of an empty one. With
        ' a mixer and zero sets, SizeOfArray is -1, which gives an empty array.
        If AnimationMixer Is Nothing Then Return New String() {"No Animation Found"}
        Dim SizeOfArray As Integer = AnimationMixer.NumberAnimationSets - 1
        Dim stringarray() As String = New String(SizeOfArray) {}
        For a As Integer = 0 To AnimationMixer.NumberAnimationSets - 1
            stringarray(a) = (AnimationMixer.GetAnimationSet(a).Name)
        Next
        Return stringarray
    End Function
    <Browsable(False)> Public Property BindingPose() As Boolean
        Get
            Return BindingPose1
        End Get
        Set(ByVal Value As Boolean)
            BindingPose1 = Value
        End Set
    End Property
    Public ReadOnly Property Name() As String
        Get
            If Root Is Nothing Then
                Return ""
            End If
            Return Root.Name
        End Get
    End Property
    ''' <summary>
    ''' Counts the root itself on top of its descendants. RefreshAnimation uses this count to size
    ''' the mixer's outputs and the slots of each new set.
    ''' </summary>
    Public ReadOnly Property NumberOfBones() As Integer
        Get
            Return Root.NumberOfChilds + 1
        End Get
    End Property
    Public Property TicksPerSecond() As Double
        Get
            Return DefaultTicksPersecond
        End Get
        Set(ByVal Value As Double)
            ' The value is stored as Single before Refresh. Only sets registered for the first
            ' time take the new rate, because RefreshAnimation copies SourceTicksPerSecond from a
            ' set that already exists.
            DefaultTicksPersecond = CSng(Value)
            Refresh()
        End Set
    End Property
    Public Property ChildBone() As AnimationFrameLayer
        Get
            Return Root
        End Get
        Set(ByVal Value As AnimationFrameLayer)
            'if not null removes transformation associaton with the controller and stablish one wite the new root frame
            If Root IsNot Nothing Then RecursiveUnRegisterFrames(Root, AnimationMixer)
            Root = Nothing
            Root = Value
            If Value IsNot Nothing Then
                Refresh()
            End If
        End Set
    End Property
    Public ReadOnly Property NumberOfAnimations() As Integer
        Get
            ' Needs a mixer, because AnimationMixer is read without a check.
            Return AnimationMixer.NumberAnimationSets
        End Get
    End Property
    Public Function GetTrackDescription(ByVal Track As Integer) As TrackDescription
        Return AnimationMixer.GetTrackDescription(Track)
    End Function
    ''' <summary>
    ''' Takes each frame's current local transform as its binding pose. UpdatePosedFrameMatrices
    ''' later chains these local matrices, so they are not stored as combined ones.
    ''' </summary>
    Public Sub SetSkinBindingPoseMatrix()
        RecursiveSetBindingPoseMatrix(Root)
    End Sub
    Friend Sub RecursiveSetBindingPoseMatrix(ByVal Frame As AnimationFrameLayer)
        Frame.PoseMatrix = CType(Frame.TransformationMatrix, Matrix)
        If Frame.FrameSibling IsNot Nothing Then
            RecursiveSetBindingPoseMatrix(Frame.FrameSibling)
        End If
        If Frame.FrameFirstChild IsNot Nothing Then
            RecursiveSetBindingPoseMatrix(Frame.FrameFirstChild)
        End If
    End Sub
    ''' <summary>
    ''' Replaces one bone's pose matrix and then recomputes every frame's combined matrix from the
    ''' pose matrices under Root.World. It does this even while BindingPose is False, in which case
    ''' the next Update overwrites the result with animated matrices. An unknown name changes
    ''' nothing.
    ''' </summary>
    Public Overloads Sub SetBoneBindingPoseMatrix(ByVal BoneName As String, ByVal BoneMatrix As Matrix, Optional ByVal UpdateChildren As Boolean = False)
        Dim Bone As Frame = Frame.Find(Root, BoneName)
        If Bone IsNot Nothing Then
            CType(Bone, AnimationFrameLayer).PoseMatrix = BoneMatrix
            If UpdateChildren Then
                If Bone.FrameFirstChild IsNot Nothing Then
                    UpdateBoneBindingPoseMatrixChildrens(CType(Bone.FrameFirstChild, AnimationFrameLayer), BoneMatrix)
                End If
            End If
            UpdatePosedFrameMatrices(Me.Root, Me.Root.World)
        End If
    End Sub
    ''' <summary>
    ''' Each descendant's pose is multiplied by its parent's already-updated pose. Siblings share
    ''' the same Parent argument. Child C of the bone gets C.Pose*M, and its child G gets
    ''' G.Pose*(C.Pose*M). Calling this twice multiplies the poses again.
    ''' </summary>
    Private Sub UpdateBoneBindingPoseMatrixChildrens(ByVal bone As AnimationFrameLayer, ByVal Parent As Matrix)
        bone.PoseMatrix *= Parent
        If bone.FrameSibling IsNot Nothing Then
            UpdateBoneBindingPoseMatrixChildrens(bone.FrameSibling, Parent)
        End If
        If bone.FrameFirstChild IsNot Nothing Then
            UpdateBoneBindingPoseMatrixChildrens(bone.FrameFirstChild, bone.PoseMatrix)
        End If
    End Sub
    ''' <summary>
    ''' Counts enabled tracks at indices 0 through NumberAnimationSets-1 and marks the state mixed
    ''' when more than one is on. This method only ever sets the flag. Clearing it happens through
    ''' the current-animation setters or UnMixAnimation.
    ''' </summary>
    Public Sub SetTrackDescription(ByVal Index As Integer, ByVal Track As TrackDescription)
        AnimationMixer.SetTrackDescription(Index, Track)
        Dim IndexedTracks As Integer
        For a As Integer = 0 To AnimationMixer.NumberAnimationSets - 1
            If AnimationMixer.GetTrackDescription(a).Enable = True Then IndexedTracks += 1
        Next
        If IndexedTracks > 1 Then
            IsAnimationMixed = True
        End If
    End Sub
    Public Function GetSkinBindingPoseMatrix(ByVal BoneName As String) As Matrix
        Dim Bone As Frame = Frame.Find(Root, BoneName)
        Dim mx As Matrix
        ' An unknown bone gives an uninitialised Matrix, whose elements are all zero, not the
        ' identity.
        If Bone Is Nothing Then Return mx
        Return CType(Bone, AnimationFrameLayer).PoseMatrix
    End Function
    ''' <summary>
    ''' Builds a key from the bone's current local transform for the current channel. Because mixed
    ''' states exit first, CurrentAnimationIndex here always equals CurrentAnimationIndex1.
    ''' </summary>
    Public Overloads Sub AddKey(ByVal Bone As String, ByVal Time As Double, Optional ByVal Options As AddKeyOptions = AddKeyOptions.All)
        If IsAnimationMixed Then Exit Sub 'No sense to aply a mixed animation to a single bone
        Dim Bone1 As Nimbus.AnimationFrameLayer = Root.Find(Bone)
        If Bone1 Is Nothing Then Exit Sub
        Dim key As ScaleRotatePosition = New ScaleRotatePosition
        key.Time = Time
        key.BoneName = Bone1.Name
        Dim CurrentTransformation As Matrix = CType(Bone1.TransformationMatrix, Matrix)
        If Options = AddKeyOptions.All Or Options = AddKeyOptions.Rotation Then
            ' The rotation is stored inverted and normalised. AddKeyAll stores it inverted without
            ' normalising.
            key.Rotation = Quaternion.Normalize(Quaternion.Invert(CurrentTransformation.QuaternionRotation))
            key.HasRot = True
            ' This flag is overwritten by the scale test below, so the final flags follow Options
            ' alone. With Options = Rotation, HasScl ends False.
            key.HasScl = True
        Else
            key.HasRot = False
        End If
        If Options = AddKeyOptions.All Or Options = AddKeyOptions.Scale Then
            key.Scale = CurrentTransformation.ScaleComponents
            key.HasScl = True
        Else
            key.HasScl = False
        End If
        If Options = AddKeyOptions.All Or Options = AddKeyOptions.Position Then
            key.Position = CurrentTransformation.Position
            key.HasPos = True
        Else
            key.HasPos = False
        End If
        ' An exact time match replaces the whole key, which also clears components that Options
        ' left out. Otherwise the key goes in next to the index GetKeyIndex returned. With keys at
        ' 0, 1 and 2 and FoundIn = 1 at Time 1.5, 1 < 1.5 and 1 is not the last index, so the key
        ' is added at 2. When FoundIn is the last index, or no index is found, the key is added
        ' with -1. OrganizeKeys then runs on the bone after any non-exact insert.
        Dim FoundIn As Integer = Bone1.GetKeyIndex(CurrentAnimationIndex, Time)
        If FoundIn > -1 Then
            ' Times are compared as Doubles with exact equality, so 0.1 + 0.2 does not match a
            ' stored 0.3.
            If Bone1.Key(CurrentAnimationIndex, FoundIn).Time = Time Then
                Bone1.Key(CurrentAnimationIndex, FoundIn) = key
            Else
                If Bone1.Key(CurrentAnimationIndex, FoundIn).Time < Time Then
                    If FoundIn >= Bone1.Channels(CurrentAnimationIndex).Count - 1 Then
                        Bone1.AddKey(CurrentAnimationIndex, key, -1)
                    Else
                        Bone1.AddKey(CurrentAnimationIndex, key, FoundIn + 1)
                    End If
                Else
                    Bone1.AddKey(CurrentAnimationIndex, key, FoundIn)
                End If
                AnimationFrameLayer.OrganizeKeys(Bone1)
            End If
        Else
            Bone1.AddKey(CurrentAnimationIndex, key, -1)
        End If
        Refresh()
    End Sub
    ''' <summary>
    ''' Merges only the components that KeyValue flags into every stored key with exactly the same
    ''' time, keeping the other components of that key. Only when no key shares the time is KeyValue
    ''' appended and the list reorganised.
    ''' </summary>
    Public Overloads Sub AddKey(ByVal Bone As String, ByVal KeyValue As ScaleRotatePosition)
        If IsAnimationMixed Then Exit Sub 'No sense to aply a mixed animation to a single bone
        Dim Bone1 As Nimbus.AnimationFrameLayer = Root.Find(Bone)
        If Bone1 Is Nothing Then Exit Sub
        KeyValue.BoneName = Bone1.Name
        Dim Found As Boolean = False
        For a As Integer = 0 To Bone1.Channels(CurrentAnimationIndex).Count - 1
            If Bone1.Key(CurrentAnimationIndex, a).Time = KeyValue.Time Then
                Found = True
                If KeyValue.HasPos Then
                    ' Each block reads the stored key again, changes one component and writes the
                    ' whole key back, so changes made by an earlier block survive.
                    Dim pos As ScaleRotatePosition = Bone1.Key(CurrentAnimationIndex, a)
                    pos.Position = KeyValue.Position
                    pos.HasPos = True
                    Bone1.Key(CurrentAnimationIndex, a) = pos
                End If
                If KeyValue.HasRot Then
                    Dim rot As ScaleRotatePosition = Bone1.Key(CurrentAnimationIndex, a)
                    rot.Rotation = KeyValue.Rotation
                    rot.HasRot = True
                    Bone1.Key(CurrentAnimationIndex, a) = rot
                End If
                If KeyValue.HasScl Then
                    Dim scl As ScaleRotatePosition = Bone1.Key(CurrentAnimationIndex, a)
                    scl.Scale = KeyValue.Scale
                    scl.HasScl = True
                    Bone1.Key(CurrentAnimationIndex, a) = scl
                End If
            End If
        Next

        If Not Found Then
            Bone1.AddKey(CurrentAnimationIndex1, KeyValue, -1)
            AnimationFrameLayer.OrganizeKeys(Bone1)
        End If
        Refresh()
    End Sub
    ''' <summary>
    ''' Keys the whole tree at one time and calls Refresh once at the end, not once per bone.
    ''' </summary>
    Public Overloads Sub AddKeyAll(ByVal Time As Double, Optional ByVal Options As AddKeyOptions = AddKeyOptions.All)
        If IsAnimationMixed Then Exit Sub 'No sense to aply a mixed animation to all bones
        AddKeyAll(Root, Time, Options)
        Refresh()
    End Sub
    ''' <summary>
    ''' Same merge-or-append rule as the KeyValue overload, applied to the bone, its siblings and
    ''' all descendants. Here the rotation is inverted without normalising.
    ''' </summary>
    Private Overloads Sub AddKeyAll(ByRef bone1 As AnimationFrameLayer, ByVal Time As Double, Optional ByVal Options As AddKeyOptions = AddKeyOptions.All)
        Dim key As ScaleRotatePosition = New ScaleRotatePosition
        key.Time = Time
        key.BoneName = bone1.Name
        Dim CurrentTransformation As Matrix = CType(bone1.TransformationMatrix, Matrix)
        If Options = AddKeyOptions.All Or Options = AddKeyOptions.Position Then
            key.Position = CurrentTransformation.Position
            key.HasPos = True
        Else
            key.HasPos = False
        End If
        If Options = AddKeyOptions.All Or Options = AddKeyOptions.Rotation Then
            key.Rotation = Quaternion.Invert(CurrentTransformation.QuaternionRotation)
            key.HasRot = True
        Else
            key.HasRot = False
        End If
        If Options = AddKeyOptions.All Or Options = AddKeyOptions.Scale Then
            key.Scale = CurrentTransformation.ScaleComponents
            key.HasScl = True
        Else
            key.HasScl = False
        End If

        Dim Found As Boolean = False
        For a As Integer = 0 To bone1.Channels(CurrentAnimationIndex).Count - 1
            If bone1.Key(CurrentAnimationIndex, a).Time = key.Time Then
                Found = True
                If key.HasPos Then
                    Dim pos As ScaleRotatePosition = bone1.Key(CurrentAnimationIndex, a)
                    pos.Position = key.Position
                    pos.HasPos = True
                    bone1.Key(CurrentAnimationIndex, a) = pos
                End If
                If key.HasRot Then
                    Dim rot As ScaleRotatePosition = bone1.Key(CurrentAnimationIndex, a)
                    rot.Rotation = key.Rotation
                    rot.HasRot = True
                    bone1.Key(CurrentAnimationIndex, a) = rot
                End If
                If key.HasScl Then
                    Dim scl As ScaleRotatePosition = bone1.Key(CurrentAnimationIndex, a)
                    scl.Scale = key.Scale
                    scl.HasScl = True
                    bone1.Key(CurrentAnimationIndex, a) = scl
                End If
            End If
        Next

        If Not Found Then
            bone1.AddKey(CurrentAnimationIndex1, key, -1)
            AnimationFrameLayer.OrganizeKeys(bone1)
        End If

        If bone1.FrameSibling IsNot Nothing Then
            AddKeyAll(bone1.FrameSibling, Time, Options)
        End If
        If bone1.FrameFirstChild IsNot Nothing Then
            AddKeyAll(bone1.FrameFirstChild, Time, Options)
        End If
    End Sub
    Public Sub AppendChild(ByVal Child As AnimationFrameLayer)
        ' The child goes under the root frame. Refresh grows the mixer when the bone count now
        ' exceeds its outputs.
        Root.AppendChild(Child)
        Refresh()
    End Sub
    ''' <summary>
    ''' In a mixed state this returns the longest period over all sets, enabled or not. Otherwise it
    ''' returns the current set's period. Both cases need a mixer.
    ''' </summary>
    Public Function GetCurrentAnimationTotalTime() As Double
        If IsAnimationMixed Then
            Dim maxPeriod As Double = 0.0
            For a As Integer = 0 To AnimationMixer.NumberAnimationSets - 1
                maxPeriod = Math.Max(AnimationMixer.GetAnimationSet(a).Period, maxPeriod)
            Next
            Return maxPeriod
        Else
            Return AnimationMixer.GetAnimationSet(CurrentAnimationIndex1).Period
        End If

    End Function
    ''' <summary>
    ''' Same maximum over all sets, but any failure is swallowed and the maximum reached so far is
    ''' returned. With no mixer the result is 0.
    ''' </summary>
    Public Function GetTotalAnimationTime() As Double
        Dim maxPeriod As Double = 0.0
        Try
            For a As Integer = 0 To AnimationMixer.NumberAnimationSets - 1
                maxPeriod = Math.Max(AnimationMixer.GetAnimationSet(a).Period, maxPeriod)
            Next
        Catch ex As Exception

        End Try
        Return maxPeriod

    End Function
    <Browsable(False)> Public ReadOnly Property Mixer() As AnimationController
        Get
            Return AnimationMixer
        End Get
    End Property
    ''' <summary>
    ''' The bone's output is unregistered under its old name first, and a failure is ignored, for
    ''' example when no mixer exists. The mesh container's frame name is kept in step with the bone.
    ''' Refresh then rebuilds every set, so keys registered under the old name are replaced by keys
    ''' under the new one.
    ''' </summary>
    Public Sub RenameBone(ByVal OldName As String, ByVal NewName As String)
        Dim bone As AnimationFrameLayer = Root.Find(OldName)
        If bone IsNot Nothing Then
            Try
                AnimationMixer.UnregisterAnimationOutput(bone)
            Catch ex As Exception

            End Try
            If bone.MeshContainer IsNot Nothing Then
                bone.MeshContainer.AnimFrameName = NewName
            End If
            bone.Name = NewName
            Refresh()
        End If
    End Sub
    Public Sub AdvanceAnimationTime(ByVal time As Double)
        ' Zero or negative steps are ignored, so this never moves backwards; ReverseAnimationTime
        ' does that. TimeElapsed grows even when there is no mixer.
        If time <= 0 Then Exit Sub
        TimeElapsed += time
        If AnimationMixer Is Nothing Then Exit Sub
        AnimationMixer.AdvanceTime(time)
    End Sub
    Public Sub SetCurrentTime(ByVal time As Double)
        ' A time of 0 or less leaves the animation at its start.
        ResetAnimationTime()
        AdvanceAnimationTime(time)
    End Sub

    Public Function GetCurrentTimePosition() As Double
        Return TimeElapsed
    End Function
    Public Sub ReverseAnimationTime(ByVal Time As Double)
        ' A negative argument is treated as its magnitude, so -0.5 behaves like 0.5.
        If Time < 0 Then Time = -Time
        Dim period As Double = GetCurrentAnimationTotalTime()
        ' The mixer is rewound to zero and advanced by period minus the remainder, so it lands
        ' that far before the end of the cycle. Period 2.0 and Time 0.5 give mixer time 1.5.
        ' TimeElapsed still grows by the full Time. A period of 0 (every key at time 0) leaves no
        ' remainder, where Mod would give NaN.
        Dim unit As Double = If(period > 0, Time Mod period, 0)
        AnimationMixer.ResetTime()
        AnimationMixer.AdvanceTime(period - unit)
        TimeElapsed += Time
    End Sub
    Public Sub ResetAnimationTime()
        Dim period As Double = GetCurrentAnimationTotalTime()
        ' Advancing by period minus the remainder first carries the mixer to the next whole
        ' period before ResetTime. For example, mixer time 3.5 with period 2.0 advances 0.5 to
        ' reach 4.0. With a period of 0 (every key at time 0), where Mod would give NaN, the
        ' mixer is carried back to 0, so its tracks keep in step with its time.
        Dim unit As Double = If(period > 0, AnimationMixer.Time Mod period, AnimationMixer.Time)
        AnimationMixer.AdvanceTime(period - unit)
        AnimationMixer.ResetTime()
        ' Combined matrices are rebuilt with an identity parent, leaving Root.World out until the
        ' next Update.
        UpdateFrameMatrices(Root, Matrix.Identity)
        TimeElapsed = 0
    End Sub
    Public Sub AppendChild(ByVal Child As AnimationFrameLayer, ByVal Parent As String)
        Dim parentFrame As AnimationFrameLayer = Root.Find(Parent)
        ' Refresh below grows the mixer and re-registers all sets for the added frame.
        parentFrame.AppendChild(Child)
        Refresh()
    End Sub
    ''' <summary>
    ''' Collects the distinct channel names of the tree into animationNames, which stays Nothing
    ''' when no frame has channels. The first frame with channels sets the starting order, and names
    ''' not seen yet are appended as later frames are met. RefreshAnimation relies on this order.
    ''' </summary>
    Private Sub RecursiveGetNumberOfBoneChannels(ByVal frame As AnimationFrameLayer, ByRef animationNames() As String)
        If frame Is Nothing Then Exit Sub
        If frame.NumberOfChannels > 0 Then
            If animationNames Is Nothing Then
                ReDim animationNames(frame.NumberOfChannels - 1)
                For a As Integer = 0 To animationNames.Length - 1
                    animationNames(a) = frame.GetChannelName(a)
                Next
            ElseIf animationNames.Length = 0 Then
                ReDim animationNames(frame.NumberOfChannels - 1)
                For a As Integer = 0 To animationNames.Length - 1
                    animationNames(a) = frame.GetChannelName(a)
                Next
            ElseIf frame.NumberOfChannels > animationNames.Length Then
                ReDim Preserve animationNames(frame.NumberOfChannels - 1)
                ' When a frame has more channels than the array, the array grows to the frame's
                ' count and empty slots are filled. The inner loop keeps overwriting a slot with
                ' each absent name, so every name is collected but not always in the frame's
                ' order. Starting from {Walk} with a frame holding Walk, Run, Jump and Fly, the
                ' result is Walk, Fly, Jump, Run.
                For a As Integer = 0 To animationNames.Length - 1
                    'look 4 "" confirm that any empty entry is not already registered
                    If animationNames(a) Is Nothing Or animationNames(a) = "" Then
                        For b As Integer = 0 To frame.NumberOfChannels - 1
                            If Array.IndexOf(animationNames, frame.GetChannelName(b)) = -1 Then
                                animationNames(a) = frame.GetChannelName(b)
                            End If
                        Next
                    End If
                Next
            Else
                ' Otherwise each missing name is appended, growing the array by one slot each
                ' time.
                For a As Integer = 0 To frame.NumberOfChannels - 1
                    If Array.IndexOf(animationNames, frame.GetChannelName(a)) = -1 Then
                        ReDim Preserve animationNames(animationNames.Length)
                        animationNames(animationNames.Length - 1) = (frame.GetChannelName(a))
                    End If
                Next
            End If
        End If
        If frame.FrameSibling IsNot Nothing Then
            RecursiveGetNumberOfBoneChannels(frame.FrameSibling, animationNames)
        End If
        If frame.FrameFirstChild IsNot Nothing Then
            RecursiveGetNumberOfBoneChannels(frame.FrameFirstChild, animationNames)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the mixer's animation set of every channel the bones hold, as RefreshAnimation does
    ''' for one channel.
    ''' </summary>
    Public Sub Refresh()
        ' With no root, or no channel in any frame, nothing happens, so the mixer is not even
        ' created. Each channel gets its own RefreshAnimation, and each of those walks the tree
        ' again.
        If ChildBone Is Nothing Then Exit Sub
        Dim names() As String = Nothing
        RecursiveGetNumberOfBoneChannels(ChildBone, names)
        If names Is Nothing Then Exit Sub
        For Each name As String In names
            RefreshAnimation(name)
        Next
    End Sub
    Public Sub RefreshAnimation(ByVal ChannelName As String)
        'must provide the channel name trought refreshChannel Prop
        Dim array() As String = Nothing
        RecursiveGetNumberOfBoneChannels(ChildBone, array)

        ' When no mixer exists, one is created with one output per bone and 255 sets, tracks
        ' and events; when bones were added since, it is cloned with one output per bone.
        If AnimationMixer Is Nothing Then
            AnimationMixer = New AnimationController(ChildBone.NumberOfChilds + 1, 255, 255, 255)
        ElseIf AnimationMixer.MaxNumberAnimationOutputs < NumberOfBones Then
            AnimationMixer = AnimationMixer.Clone(NumberOfBones, 255, 255, 255)
        End If
        If array Is Nothing Then Exit Sub
        Try
            ' Both branches unregister every output, register one set for the channel, fill it
            ' from the frames' keys and register the outputs again. The keys held by the frames
            ' are the only source, and anything stored in the old set is dropped.
            If IsChannelRegistered(ChannelName) Then
                RecursiveUnRegisterFrames(Root, AnimationMixer)
                Dim OldSet As KeyframedAnimationSet = CType(AnimationMixer.GetAnimationSet(ChannelName), KeyframedAnimationSet)
                Dim Playbackmode As PlaybackType = OldSet.PlaybackType
                Dim srctickspersecond As Double = OldSet.SourceTicksPerSecond
                AnimationMixer.UnregisterAnimationSet(AnimationMixer.GetAnimationSet(ChannelName))
                ' The replacement keeps the old set's playback mode and tick rate but starts with
                ' no keys.
                AnimationMixer.RegisterAnimationSet(New Direct3D.KeyframedAnimationSet(ChannelName, srctickspersecond, Playbackmode, NumberOfBones, Nothing))
                ' The sets of the later channels are registered again behind it, so that each set
                ' keeps its channel's index.
                For a As Integer = System.Array.IndexOf(array, ChannelName) + 1 To array.Length - 1
                    Dim LaterSet As AnimationSet = AnimationMixer.GetAnimationSet(array(a))
                    If LaterSet IsNot Nothing Then
                        AnimationMixer.UnregisterAnimationSet(LaterSet)
                        AnimationMixer.RegisterAnimationSet(LaterSet)
                    End If
                Next

                ' The index is found by name. If no set matches, it stays 0.
                Dim setIndex As Integer
                For a As Integer = 0 To AnimationMixer.NumberAnimationSets - 1
                    If AnimationMixer.GetAnimationSet(a).Name = ChannelName Then
                        setIndex = a
                        Exit For
                    End If
                Next

                RecursiveRegisterKeys(Root, AnimationMixer, setIndex)

                RecursiveRegisterFrameOutputs(Root, AnimationMixer)
            Else
                RecursiveUnRegisterFrames(Root, AnimationMixer)
                ' A channel seen for the first time gets a looping set at DefaultTicksPersecond.
                AnimationMixer.RegisterAnimationSet(New Direct3D.KeyframedAnimationSet(ChannelName, DefaultTicksPersecond, PlaybackType.Loop, NumberOfBones, Nothing))
                Dim setIndex As Integer
                For a As Integer = 0 To AnimationMixer.NumberAnimationSets - 1
                    If AnimationMixer.GetAnimationSet(a).Name = ChannelName Then
                        setIndex = a
                        Exit For
                    End If
                Next
                RecursiveRegisterKeys(Root, AnimationMixer, setIndex)
                RecursiveRegisterFrameOutputs(Root, AnimationMixer)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Any exception, including one from a missing mixer, reads as not registered.
    ''' </summary>
    Public Function IsChannelRegistered(ByVal ChannelName As String) As Boolean
        Try
            If AnimationMixer.GetAnimationSet(ChannelName) Is Nothing Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' A failure for one frame is ignored, so the walk still reaches frames that were never
    ''' registered.
    ''' </summary>
    Friend Shared Sub RecursiveUnRegisterFrames(ByRef Frame As AnimationFrameLayer, ByRef Registat As AnimationController)
        Try
            Registat.UnregisterAnimationOutput(Frame)
        Catch ex As Exception

        End Try
        If Frame.FrameSibling IsNot Nothing Then
            RecursiveUnRegisterFrames(Frame.FrameSibling, Registat)
        End If
        If Frame.FrameFirstChild IsNot Nothing Then
            RecursiveUnRegisterFrames(Frame.FrameFirstChild, Registat)
        End If
    End Sub

    ''' <summary>
    ''' Only Direct3DXException is swallowed here, so a registration failure of that type on one
    ''' frame lets the walk continue. Other exceptions propagate to the caller.
    ''' </summary>
    Friend Shared Sub RecursiveRegisterFrameOutputs(ByRef Frame As AnimationFrameLayer, ByRef Registat As AnimationController)
        Try
            Frame.TransformationMatrix = Frame.TransformationMatrix
            Registat.RegisterAnimationOutput(Frame)
        Catch ex As Direct3DXException

        End Try
        If Frame.FrameSibling IsNot Nothing Then
            RecursiveRegisterFrameOutputs(Frame.FrameSibling, Registat)
        End If
        If Frame.FrameFirstChild IsNot Nothing Then
            RecursiveRegisterFrameOutputs(Frame.FrameFirstChild, Registat)
        End If
    End Sub
    ''' <summary>
    ''' Turns the frame's keys in channel AnimationSetIndex into Direct3D scale, rotation and
    ''' translation key arrays. Times are converted from seconds to ticks with the set's
    ''' SourceTicksPerSecond, so 0.5 s at 24 ticks per second becomes 12. The arrays are registered
    ''' under the frame's name. Frames without channels or with an empty channel add nothing, but
    ''' their siblings and children are still visited.
    ''' </summary>
    Private Sub RecursiveRegisterKeys(ByRef Frame As AnimationFrameLayer, ByRef Registat As AnimationController, Optional ByVal AnimationSetIndex As Integer = 0)
        Try
            If Frame.NumberOfChannels <> 0 AndAlso Frame.Channels(AnimationSetIndex).Count > 0 Then
                Dim keyframe As KeyframedAnimationSet = CType(Registat.GetAnimationSet(AnimationSetIndex), KeyframedAnimationSet)
                Dim KeyIndex As Integer

                Dim Scales As New System.Collections.Generic.List(Of Direct3D.KeyVector3)
                Dim Translations As New System.Collections.Generic.List(Of Direct3D.KeyVector3)
                Dim Rotations As New System.Collections.Generic.List(Of Direct3D.KeyQuaternion)
                Dim ticksPersecond As Single = CSng(keyframe.SourceTicksPerSecond)
                Dim indexcoll As New ArrayList
                'Enforce the value ranges for each represented animation set
                For a As Integer = 0 To indexcoll.Count - 1
                    Frame.Channels(AnimationSetIndex).RemoveAt(CInt(indexcoll.Item(a)))
                    For b As Integer = a To indexcoll.Count - 1
                        If CInt(indexcoll.Item(b)) > CInt(indexcoll.Item(a)) Then
                            indexcoll.Item(b) = CInt(indexcoll.Item(b)) - 1
                        End If
                    Next
                Next
                For a As Integer = 0 To Frame.Channels(AnimationSetIndex).Count - 1
                    Dim Prefetched As ScaleRotatePosition = Frame.Channels(AnimationSetIndex).Item(a)
                    Dim scl As New Direct3D.KeyVector3
                    Dim trn As New Direct3D.KeyVector3
                    Dim rot As New KeyQuaternion
                    ' A key adds only the components it flags. A key with just HasRot produces a
                    ' rotation key and no scale or translation key at that time.
                    If Prefetched.HasScl Then
                        scl.Time = CSng(Prefetched.Time * ticksPersecond)
                        scl.Value = CType(Prefetched.Scale, Microsoft.DirectX.Vector3)
                        Scales.Add(scl)
                    End If
                    If Prefetched.HasPos Then
                        trn.Time = CSng(Prefetched.Time * ticksPersecond)
                        trn.Value = CType(Prefetched.Position, Microsoft.DirectX.Vector3)
                        Translations.Add(trn)
                    End If
                    If Prefetched.HasRot Then
                        rot.Time = CSng(Prefetched.Time * ticksPersecond)
                        rot.Value = Prefetched.Rotation
                        Rotations.Add(CType(rot, Direct3D.KeyQuaternion))
                    End If
                    Prefetched = Nothing
                Next
                Try
                    ' Frames with an empty name register no keys.
                    If Frame.Name <> "" Then
                        KeyIndex = keyframe.RegisterAnimationKeys(Frame.Name, Scales.ToArray, _
                        Rotations.ToArray, Translations.ToArray)
                    End If
                Catch ex As Exception
                    'this means that within the channel has more than one frame with the same name
                    MsgBox(KeyIndex.ToString)
                End Try
            End If
        Catch ex As Direct3DXException

        End Try
        If Frame.FrameSibling IsNot Nothing Then
            RecursiveRegisterKeys(Frame.FrameSibling, Registat, AnimationSetIndex)
        End If
        If Frame.FrameFirstChild IsNot Nothing Then
            RecursiveRegisterKeys(Frame.FrameFirstChild, Registat, AnimationSetIndex)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds Root.World from scratch with yaw from xyzRot.Y1, pitch from X1 and roll from Z1. It
    ''' multiplies in rotation, then scaling, then translation, so the skeleton rotates about its
    ''' own origin, scales, and only then moves. Any value set through World is replaced.
    ''' </summary>
    Public Overridable Sub CalculateTransformation()
        Root.World = Matrix.RotationYawPitchRoll(xyzRot.Y1, xyzRot.X1, xyzRot.Z1)
        Root.World = Matrix.Multiply(Root.World, Matrix.Scaling(xyzScale1))
        Root.World = Matrix.Multiply(Root.World, Matrix.Translation(xyzLoc))
        Transformed1 = False
    End Sub
    Public Sub DrawBones()
        ' A disabled layer draws nothing.
        If enabled1 Then
            Root.DrawBones()
        End If
    End Sub
    ''' <summary>
    ''' Each frame's combined matrix is its local transform times the parent's combined matrix.
    ''' Siblings share the same parent, and children receive this frame's result. With world W, a
    ''' root with local T gets T*W and its child with local L gets L*T*W.
    ''' </summary>
    Public Shared Sub UpdateFrameMatrices(ByVal frame As AnimationFrameLayer, ByVal parentMatrix As Matrix)
        frame.CombinedTransformationMatrix = Matrix.Multiply(CType(frame.TransformationMatrix, Matrix), parentMatrix)
        If frame.FrameSibling IsNot Nothing Then
            UpdateFrameMatrices(frame.FrameSibling, parentMatrix)
        End If
        If frame.FrameFirstChild IsNot Nothing Then
            UpdateFrameMatrices(frame.FrameFirstChild, frame.CombinedTransformationMatrix)
        End If
    End Sub
    ''' <summary>
    ''' Same chain as UpdateFrameMatrices, but built from the stored binding-pose matrices instead
    ''' of the animated transforms.
    ''' </summary>
    Friend Sub UpdatePosedFrameMatrices(ByVal frame As AnimationFrameLayer, ByVal Parent As Matrix)
        frame.CombinedTransformationMatrix = Matrix.Multiply(frame.PoseMatrix, (Parent))
        If frame.FrameSibling IsNot Nothing Then
            UpdatePosedFrameMatrices(frame.FrameSibling, Parent)
        End If
        If frame.FrameFirstChild IsNot Nothing Then
            UpdatePosedFrameMatrices(frame.FrameFirstChild, frame.CombinedTransformationMatrix)
        End If
    End Sub
    Public Sub FromAnimatedMesh(ByRef Animation As AnimatedMesh)
        Try

            Dim setIndex As Integer
            BindingPose1 = False
            ' A mesh with no animation sets fails here, before Root is replaced, and the catch
            ' block returns.
            DefaultTicksPersecond = CSng(CType(Animation.AnimationController.GetAnimationSet(0), KeyframedAnimationSet).SourceTicksPerSecond)
            Root = Animation.AnimationRootFrame
            BindingPose = False 'reset any mesh binding pose matrix
            ' Existing channels are removed first so that each source set adds exactly one
            ' channel.
            RecursiveCleanFramesAnimationInfo(Root)
            For a As Integer = Animation.AnimationController.NumberAnimationSets - 1 To 0 Step -1
                RecursiveAddChannel(Root, Animation.AnimationController.GetAnimationSet(a).Name)
            Next
            For a As Integer = Animation.AnimationController.NumberAnimationSets - 1 To 0 Step -1
                RecursiveAddKeysFromAnimationSet(Root, Root, CType(Animation.AnimationController.GetAnimationSet(a), Direct3D.KeyframedAnimationSet))
            Next
            RecursiveOrganizeKeys(Root)
            ' OutNames, OutTick and Playbackmode are filled in the same reversed set order that
            ' the channels were added in. A nameless set becomes Default, matching the channel
            ' name that RecursiveAddKeysFromAnimationSet uses.
            Dim OutNames(Animation.AnimationController.NumberAnimationSets - 1) As String
            Dim OutTick(Animation.AnimationController.NumberAnimationSets - 1) As Double
            Dim Playbackmode(Animation.AnimationController.NumberAnimationSets - 1) As PlaybackType
            For a As Integer = Animation.AnimationController.NumberAnimationSets - 1 To 0 Step -1
                Dim Set_Renamed As KeyframedAnimationSet = CType(Animation.AnimationController.GetAnimationSet(a), Direct3D.KeyframedAnimationSet)
                OutTick(setIndex) = Set_Renamed.SourceTicksPerSecond
                Playbackmode(setIndex) = Set_Renamed.PlaybackType
                If CType(Set_Renamed, AnimationSet).Name Is Nothing Then
                    OutNames(setIndex) = "Default"
                ElseIf CType(Set_Renamed, AnimationSet).Name = "" Then
                    OutNames(setIndex) = "Default"
                Else
                    OutNames(setIndex) = CType(Set_Renamed, AnimationSet).Name
                End If
                setIndex = setIndex + 1
            Next
            Dim numMat As Integer = Frame.GetNumberNamedMatrices(Root)
            ' The mixer gets one output more than the named matrices, one set and one track more
            ' than the source sets, and 255 events.
            AnimationMixer = New AnimationController(numMat + 1, OutNames.Length + 1, OutNames.Length + 1, 255)
            For a As Integer = 0 To OutNames.Length - 1
                If OutTick(a) <= 0 Then OutTick(a) = DefaultTicksPersecond
                ' An unset tick rate or playback mode falls back to DefaultTicksPersecond or Loop
                ' before registration.
                If Playbackmode(a) < 0 Then Playbackmode(a) = PlaybackType.Loop
                AnimationMixer.RegisterAnimationSet(New Direct3D.KeyframedAnimationSet(OutNames(a), OutTick(a), Playbackmode(a), numMat, Nothing))
                RecursiveRegisterKeys(Root, AnimationMixer, a)
            Next
            RecursiveRegisterFrameOutputs(Root, AnimationMixer)
            ' Only track 0 is bound and enabled, so the first registered set plays.
            AnimationMixer.SetTrackAnimationSet(0, AnimationMixer.GetAnimationSet(0))
            AnimationMixer.SetTrackPriority(0, PriorityType.High)
            AnimationMixer.SetTrackSpeed(0, 1) 'default
            AnimationMixer.SetTrackWeight(0, 1)    'default influence
            AnimationMixer.SetTrackEnable(0, True)

        Catch ex As Exception
            ' A failure is only logged, and the steps below are skipped.
            Debugger.Log(1, "Animation", "Invalid Operation while restoring track descriptions.")
            Exit Sub
        End Try
        AdvanceAnimationTime(0) 'forces a single block transformation trough a left handed matrix
        ' The binding pose is captured from the frames' current local transforms, and combined
        ' matrices are then built under Root.World.
        SetSkinBindingPoseMatrix()
        UpdateFrameMatrices(Root, Root.World)
    End Sub
    Public Shared Sub RecursiveOrganizeKeys(ByVal bone As AnimationFrameLayer)
        AnimationFrameLayer.OrganizeKeys(bone)

        If bone.FrameSibling IsNot Nothing Then
            RecursiveOrganizeKeys(bone.FrameSibling)
        End If
        If bone.FrameFirstChild IsNot Nothing Then
            RecursiveOrganizeKeys(bone.FrameFirstChild)
        End If
    End Sub
    ''' <summary>
    ''' Gives every frame an empty channel with this name.
    ''' </summary>
    Private Sub RecursiveAddChannel(ByVal bone As AnimationFrameLayer, ByVal ChannelName As String)
        bone.AddChannel(Nothing, ChannelName)
        If bone.FrameSibling IsNot Nothing Then
            RecursiveAddChannel(bone.FrameSibling, ChannelName)
        End If
        If bone.FrameFirstChild IsNot Nothing Then
            RecursiveAddChannel(bone.FrameFirstChild, ChannelName)
        End If
    End Sub
    Private Sub RecursiveCleanFramesAnimationInfo(ByVal Root As AnimationFrameLayer)
        ' Removing from the highest index down keeps the indices still to be removed valid.
        For a As Integer = Root.NumberOfChannels - 1 To 0 Step -1
            Root.RemoveChannel(a)
        Next
        If Root.FrameSibling IsNot Nothing Then
            RecursiveCleanFramesAnimationInfo(Root.FrameSibling)
        End If
        If Root.FrameFirstChild IsNot Nothing Then
            RecursiveCleanFramesAnimationInfo(Root.FrameFirstChild)
        End If
    End Sub
    Public Sub ToAnimatedMesh(ByRef Animation As AnimatedMesh)
        ' The caller's variable receives a new AnimatedMesh when it was Nothing, because the
        ' parameter is ByRef. The mixer and root frame are assigned by reference and are not
        ' copied, so both objects then share them.
        If Animation Is Nothing Then Animation = New AnimatedMesh
        Animation.AnimationController = AnimationMixer
        Animation.AnimationRootFrame = Root
        Animation.Name = Name
        Animation.Created1 = True
    End Sub
    ''' <summary>
    ''' For each named frame, fills the channel named after the set with keys taken from the set's
    ''' animation of the same name. Tick times are divided by SourceTicksPerSecond, so 12 at 24
    ''' ticks per second becomes 0.5. Scale keys form the channel. A rotation or translation at
    ''' exactly the same time is merged into the existing key, and otherwise a new key is added.
    ''' Frames with an empty name are renamed Unamed and get no keys. Every descendant's RootFrame
    ''' is set to Root.
    ''' </summary>
    Friend Shared Sub RecursiveAddKeysFromAnimationSet(ByRef Bone As AnimationFrameLayer, ByVal Root As AnimationFrameLayer, ByVal Animationset As KeyframedAnimationSet)
        If Bone.Name = "" Then
            Bone.Name = "Unamed"
        Else
            Dim animationindex As Integer = -1
            For a As Integer = 0 To CType(Animationset, AnimationSet).NumberAnimations - 1
                If Bone.Name = CType(Animationset, AnimationSet).GetAnimationName(a) Then
                    animationindex = a
                    Exit For
                End If
            Next
            Dim ChannelName As String = CType(Animationset, AnimationSet).Name
            If ChannelName Is Nothing Then ChannelName = "Default"
            If ChannelName = "" Then ChannelName = "Default"
            Dim ChannelIndex As Integer = Bone.GetChannelIndex(ChannelName)
            If animationindex > -1 Then
                Dim Rot() As Direct3D.KeyQuaternion = Animationset.GetRotationKeys(animationindex)
                Dim Trn() As Direct3D.KeyVector3 = Animationset.GetTranslationKeys(animationindex)
                Dim scl() As Direct3D.KeyVector3 = Animationset.GetScaleKeys(animationindex)

                ' With no scale keys, scl.Length - 1 is -1, which gives an empty array.
                Dim SetsOfScaleKeys(scl.Length - 1) As ScaleRotatePosition
                For a As Integer = 0 To scl.Length - 1
                    Dim tickd As Double = scl(a).Time / Animationset.SourceTicksPerSecond
                    Dim scaler As New ScaleRotatePosition
                    scaler.Time = tickd
                    scaler.Scale = CType(scl(a).Value, Vector3)
                    scaler.HasScl = True
                    SetsOfScaleKeys(a) = scaler
                Next
                Bone.AddChannel(SetsOfScaleKeys, ChannelName)
                For a As Integer = 0 To Rot.Length - 1
                    Dim tickd As Double = Rot(a).Time / Animationset.SourceTicksPerSecond
                    Dim rotator As New ScaleRotatePosition
                    Dim found As Boolean = False
                    For b As Integer = 0 To Bone.Channels(ChannelIndex).Count - 1
                        If Bone.Channels(ChannelIndex).Item(b).Time = tickd Then
                            rotator = Bone.Channels(ChannelIndex).Item(b)
                            rotator.Rotation = CType(Rot(a).Value, Quaternion)
                            rotator.HasRot = True
                            Bone.Channels(ChannelIndex).Item(b) = rotator
                            found = True
                        End If
                    Next
                    If Not found Then
                        rotator.Time = tickd
                        rotator.HasRot = True
                        rotator.Rotation = CType(Rot(a).Value, Quaternion)
                        Bone.AddKey(ChannelName, rotator, -1)
                    End If
                Next
                For a As Integer = 0 To Trn.Length - 1
                    Dim tickd As Double = Trn(a).Time / Animationset.SourceTicksPerSecond
                    Dim positor As New ScaleRotatePosition
                    Dim found As Boolean = False
                    For b As Integer = 0 To Bone.Channels(ChannelIndex).Count - 1
                        If Bone.Channels(ChannelIndex).Item(b).Time = tickd Then
                            positor = Bone.Channels(ChannelIndex).Item(b)
                            positor.Position = CType(Trn(a).Value, Vector3)
                            positor.HasPos = True
                            Bone.Channels(ChannelIndex).Item(b) = positor
                            found = True
                        End If
                    Next
                    If Not found Then
                        positor.Time = tickd
                        positor.HasPos = True
                        positor.Position = CType(Trn(a).Value, Vector3)
                        Bone.AddKey(ChannelName, positor, -1)
                    End If
                Next
            End If
        End If

        If Bone.FrameSibling IsNot Nothing Then
            Bone.FrameSibling.RootFrame = Root
            RecursiveAddKeysFromAnimationSet(Bone.FrameSibling, Root, Animationset)
        End If
        If Bone.FrameFirstChild IsNot Nothing Then
            Bone.FrameFirstChild.RootFrame = Root
            RecursiveAddKeysFromAnimationSet(Bone.FrameFirstChild, Root, Animationset)
        End If
    End Sub

    Public ReadOnly Property Disposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property
    Friend Structure PoseMatrixRef
        Public Name As String
        Public Matrix As Matrix
        Public Color As Integer
        Public BoundingBox As BoundingBox
        Public Parent As String
    End Structure
    ''' <summary>
    ''' The values are not bit flags, so they cannot be combined. Position Or Scale is 0 Or 2 = 2,
    ''' which reads as Scale alone.
    ''' </summary>
    Public Enum AddKeyOptions As Integer
        Position = 0
        Rotation = 1
        Scale = 2
        All = 3
    End Enum

#Region " IDisposable Support "
    Private disposedValue As Boolean = False
    ''' <summary>
    ''' Root is only released, not disposed, and the mixer is disposed unless it already is.
    ''' disposedValue is set even when disposing is False.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                If Root IsNot Nothing Then
                    Root = Nothing
                End If
                If AnimationMixer IsNot Nothing Then
                    If Not AnimationMixer.Disposed Then
                        AnimationMixer.Dispose()
                    End If
                    AnimationMixer = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

#End Region
    Public Sub FromBVHFile(ByVal FileName As String)
        BVHImporter.Import(FileName, Me)
        ' The layer is enabled after the import, and the animated transforms are used instead of
        ' the binding pose.
        enabled1 = True
        BindingPose = False 'bvh motion are always designed to work over a straight skeleton
    End Sub
    ''' <summary>
    ''' True only when the mesh's skin lists a bone with exactly this name. A missing name, geometry
    ''' or skin gives False.
    ''' </summary>
    Public Shared Function IsBoneRegistered(ByVal BoneName As String, ByVal Geometry As GeometryContainerLayer) As Boolean
        If BoneName Is Nothing Then Return False
        If BoneName = "" Then Return False
        If Geometry Is Nothing Then Return False
        If Geometry.SkinInformation Is Nothing Then Return False
        With Geometry.SkinInformation
            For a As Integer = 0 To .NumberBones - 1
                If .GetBoneName(a) = BoneName Then
                    Return True
                End If
            Next
        End With
        Return False
    End Function
    ''' <summary>
    ''' Searches the animation names of every set for the bone. A null set ends the search with
    ''' False, even if later sets would match.
    ''' </summary>
    Public Shared Function IsBoneRegistered(ByVal BoneName As String, ByVal AnimationRoot As AnimationLayerRoot) As Boolean
        If BoneName Is Nothing Then Return False
        If BoneName = "" Then Return False
        If AnimationRoot Is Nothing Then Return False
        If AnimationRoot.ChildBone Is Nothing Then Return False
        If AnimationRoot.AnimationMixer Is Nothing Then Return False
        If AnimationRoot.AnimationMixer.NumberAnimationSets = 0 Then Return False
        With AnimationRoot
            For a As Integer = 0 To .AnimationMixer.NumberAnimationSets - 1
                Dim animationset As AnimationSet = .AnimationMixer.GetAnimationSet(a)
                If animationset Is Nothing Then Return False
                For b As Integer = 0 To animationset.NumberAnimations - 1
                    If BoneName = animationset.GetAnimationName(b) Then Return True
                Next
            Next
        End With
        Return False
    End Function
    ''' <summary>
    ''' Refuses when the bone or any frame below it holds a mesh. Otherwise it rebuilds the tree
    ''' without that bone and its subtree, disposes the old tree and refreshes the mixer. Naming the
    ''' root keeps a copy of the root but drops every frame below it.
    ''' </summary>
    Public Overridable Function RemoveBone(ByVal BoneName As String) As Boolean
        If BoneName Is Nothing Then Return False
        If BoneName = "" Then Return False
        If Root.Find(BoneName) Is Nothing Then Return False
        Dim ChanellAttached As Boolean = False
        CanDelete(Root.Find(BoneName), ChanellAttached)
        If ChanellAttached Then Return False
        RecursiveUnRegisterFrames(Root, AnimationMixer)
        Dim NewRoot As New AnimationFrameLayer(False)

        DeepCopyBones(NewRoot, Nothing, Root, BoneName)
        AnimationFrameLayer.Dispose(Root, True)
        Root = Nothing
        Root = NewRoot
        Refresh()
        Return True
    End Function
    ''' <summary>
    ''' isRoot keeps the starting bone's own siblings out of the check, so only that bone and its
    ''' descendants are examined. The flag stops further recursion once it is True.
    ''' </summary>
    Protected Friend Shared Sub CanDelete(ByVal bone As AnimationFrameLayer, ByRef CanNotDelete As Boolean, Optional ByRef isRoot As Boolean = True)
        If CanNotDelete = True Then Exit Sub
        If bone.MeshContainer IsNot Nothing Then
            CanNotDelete = True
            Exit Sub
        End If
        If Not isRoot Then
            If bone.FrameSibling IsNot Nothing Then CanDelete(bone.FrameSibling, CanNotDelete, False)
        End If
        If bone.FrameFirstChild IsNot Nothing Then CanDelete(bone.FrameFirstChild, CanNotDelete, False)
    End Sub
    ''' <summary>
    ''' Copies the frame's matrices, joint settings, a clone of its mesh container and each
    ''' channel's keys. The copy is attached under Parent unless its name equals exclude. The
    ''' subtree of an excluded frame is not copied, and every frame with that name is dropped.
    ''' Copies of the root's siblings are given a null Parent and are attached nowhere.
    ''' </summary>
    Protected Friend Shared Sub DeepCopyBones(ByRef result As AnimationFrameLayer, ByRef Parent As AnimationFrameLayer, _
                                                ByVal original As AnimationFrameLayer, _
                                                ByVal exclude As String)
        result.Name = original.Name
        result.p_World = original.p_World
        result.Pose = original.Pose
        result.TransformationMatrix = original.TransformationMatrix
        result.CombinedTransformationMatrix = original.CombinedTransformationMatrix
        result.JointColor = original.JointColor
        result.JointSize = original.JointSize
        If original.MeshContainer IsNot Nothing Then
            result.MeshContainer = original.MeshContainer.Clone()
        End If
        For a As Integer = 0 To original.NumberOfChannels - 1
            result.AddChannel( _
                               original.Channels(a).ToArray, original.GetChannelName(a))
        Next
        If Parent IsNot Nothing Then

            If result.Name <> exclude Then
                Parent.AppendChild(result)
            End If
        End If
        If original.FrameSibling IsNot Nothing Then
            Dim ResultSibling As New AnimationFrameLayer(False)
            DeepCopyBones(ResultSibling, Parent, original.FrameSibling, exclude)
        End If

        If result.Name <> exclude Then
            If original.FrameFirstChild IsNot Nothing Then
                Dim ResultChild As New AnimationFrameLayer(False)
                DeepCopyBones(ResultChild, result, original.FrameFirstChild, exclude)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Turns every track off and then turns the given track back on at weight 1. It does not bind a
    ''' set to that track or change CurrentAnimationIndex1, so the index getter keeps reporting the
    ''' earlier value.
    ''' </summary>
    Public Sub UnMixAnimation(Optional ByVal CurrentAnimation As Integer = 0)
        IsAnimationMixed = False
        For a As Integer = 0 To AnimationMixer.NumberAnimationSets - 1
            AnimationMixer.SetTrackEnable(a, False)
        Next
        AnimationMixer.SetTrackEnable(CurrentAnimation, True)
        AnimationMixer.SetTrackWeight(CurrentAnimation, 1)

    End Sub
    ''' <summary>
    ''' The pending placement is applied to World before the mixer advances, so the matrices
    ''' computed next use it. A negative ElapsedTime passes the zero check but is then ignored by
    ''' AdvanceAnimationTime. BindingPose chooses whether combined matrices come from pose matrices
    ''' or animated transforms.
    ''' </summary>
    Public Sub Update(ByVal ElapsedTime As Double)
        If Root Is Nothing Then Exit Sub
        If Transformed1 Then CalculateTransformation()
        If ElapsedTime <> 0 Then
            AdvanceAnimationTime(ElapsedTime)
        End If
        If Not BindingPose1 Then
            UpdateFrameMatrices(Root, Root.World)
        Else
            UpdatePosedFrameMatrices(Root, Me.Root.World)
        End If
    End Sub
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
