' Holds a camera's eye point, look-at target and up vector, plus its lens settings, and turns them
' into the view and projection matrices of the core held by StrongInternals.CoreReference. Setters
' only store values and raise Transformed or LensNeedsUpdate, so nothing reaches the core until
' Update or ApplyLensChanges runs. Update builds the view on every call and rebuilds the
' projection only when the lens flag is set. The three vectors can also be keyframed in an
' AnimationLayerRoot tree that Update samples while Animated is on. Clone copies camera state
' according to CameraType.
Partial Public Class Camera
    ''' <summary>
    ''' Eye point, look-at point and up vector that Update passes to Matrix.LookAtLH. While the
    ''' camera is animated, Update overwrites all three from the animation on every call.
    ''' </summary>
    Friend Position1 As Vector3
    Friend Target1 As Vector3
    Friend Up1 As Vector3
    ''' <summary>
    ''' Last view matrix built by Update. ConstrainedCamera.Zoom reads its Forward, and Clone copies
    ''' it.
    ''' </summary>
    Friend ViewMatrix As Matrix
    ''' <summary>
    ''' Last projection matrix built from FOV, AR, MinDist and MaxDist. CameraLens returns this
    ''' stored matrix, not one recomputed from the current settings, so it lags behind lens changes
    ''' until the next rebuild.
    ''' </summary>
    Friend Lens1 As Matrix
    ''' <summary>
    ''' Lens settings in the form PerspectiveFovLH takes them: vertical field of view in radians,
    ''' width-over-height aspect ratio, then the near and far clip distances.
    ''' </summary>
    Friend FOV As Single
    Friend AR As Single
    Friend MinDist As Single
    Friend MaxDist As Single
    ''' <summary>
    ''' Raised by every Position, Target and Up change and cleared by Update. Update rebuilds the
    ''' view regardless of this flag, so the flag only reports a pending change through
    ''' IsTransformed.
    ''' </summary>
    Protected Friend Transformed As Boolean
    Friend Type1 As CameraType
    Friend cust As Boolean
    ''' <summary>
    ''' Starts True from the typed constructor. Update in this class does not consult it.
    ''' </summary>
    Friend Enab As Boolean
    ''' <summary>
    ''' Set by the four lens setters and by RestoreCamera. Cleared once the projection has been
    ''' rebuilt and sent to the core, either by Update or by ApplyLensChanges.
    ''' </summary>
    Protected Friend LensNeedsUpdate As Boolean
    ''' <summary>
    ''' Created on first use by Animated or AddKey and kept afterwards. Its root keys the position,
    ''' the root's first child keys the target, and that child's sibling keys the up vector.
    ''' </summary>
    Protected Friend p_camAnim As AnimationLayerRoot
    ''' <summary>
    ''' Update samples the animation only when this is True and p_camAnim exists. AddKey can build
    ''' keys while it stays False.
    ''' </summary>
    Dim p_animated As Boolean

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Animation() As AnimationLayerRoot
        Get
            Return p_camAnim
        End Get
    End Property

    Public Property Enabled() As Boolean
        Get
            Return Enab
        End Get
        Set(ByVal value As Boolean)
            Enab = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Property CustomCamera() As Boolean
        Get
            Return cust
        End Get
        Set(ByVal value As Boolean)
            cust = value
        End Set
    End Property

    Public Property Animated() As Boolean
        Get
            Return p_animated
        End Get
        Set(ByVal value As Boolean)
            ' Turning this off keeps the tree and its keys. Turning it back on resumes the same
            ' animation instead of rebuilding it.
            p_animated = value
            If p_animated = True Then
                If p_camAnim Is Nothing = True Then
                    p_camAnim = New AnimationLayerRoot
                    ' Each layer starts at a translation of the current vector and gets one
                    ' position-only key at time 0, so the animation begins at the camera's present
                    ' pose.
                    p_camAnim.ChildBone = New AnimationFrameLayer(True)
                    p_camAnim.CanDeleteBone = False
                    p_camAnim.CanAddChannel = False
                    p_camAnim.BindingPose = False
                    p_camAnim.Root.TransformationMatrix = Microsoft.DirectX.Matrix.Translation(CType(Position1, Microsoft.DirectX.Vector3))
                    p_camAnim.Root.Name = "CameraPosition"
                    Dim CamTar As AnimationFrameLayer
                    CamTar = New AnimationFrameLayer(True)
                    CamTar.TransformationMatrix = Microsoft.DirectX.Matrix.Translation(CType(Target1, Microsoft.DirectX.Vector3))
                    CamTar.Name = "CameraTarget"
                    Dim CamUp As AnimationFrameLayer

                    Dim KVal As New ScaleRotatePosition
                    KVal.Time = 0
                    KVal.Position = Target1
                    KVal.ContainsPosition = True
                    KVal.ContainsRotation = False
                    KVal.ContainsScale = False
                    CamTar.AddKey(0, KVal, -1)

                    KVal = New ScaleRotatePosition
                    KVal.Time = 0
                    KVal.Position = Position1
                    KVal.ContainsPosition = True
                    KVal.ContainsRotation = False
                    KVal.ContainsScale = False


                    CamUp = New AnimationFrameLayer(True)
                    CamUp.TransformationMatrix = Microsoft.DirectX.Matrix.Translation(CType(Up1, Microsoft.DirectX.Vector3))
                    CamUp.Name = "CameraUp"

                    Dim KV As New ScaleRotatePosition
                    KV.Time = 0
                    KV.Position = Up1
                    KV.ContainsPosition = True
                    KV.ContainsRotation = False
                    KV.ContainsScale = False

                    CamUp.AddKey(0, KV, -1)

                    ' The target must be appended before the up layer, because Update reads the
                    ' root's first child as the target and that child's sibling as the up vector.
                    ' Swapping the order swaps them.
                    p_camAnim.Root.AddKey(0, KVal, -1)
                    p_camAnim.Root.AppendChild(CamTar)
                    p_camAnim.Root.AppendChild(CamUp)

                    p_camAnim.Refresh()


                End If
            End If
        End Set
    End Property

    <System.ComponentModel.Category("Behavior")> _
    <System.ComponentModel.DisplayName("Camera Type")> _
    Public ReadOnly Property CameraType() As CameraType
        Get
            Return Type1
        End Get
    End Property

    <System.ComponentModel.Category("Transformation")> _
    Public Overridable Property Position() As Vector3
        Get
            Return Position1
        End Get
        Set(ByVal value As Vector3)
            ' Only stores the value; the view changes on the next Update. While Animated is on,
            ' that Update replaces the value with the animated position.
            Position1 = value
            Transformed = True
        End Set
    End Property

    <System.ComponentModel.Category("Transformation")> _
    Public Overridable Property Target() As Vector3
        Get
            Return Target1
        End Get
        Set(ByVal value As Vector3)
            Target1 = value
            Transformed = True
        End Set
    End Property

    <System.ComponentModel.Category("Transformation")> _
    Public Overridable Property Up() As Vector3
        Get
            Return Up1
        End Get
        Set(ByVal value As Vector3)
            Up1 = value
            Transformed = True
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overridable ReadOnly Property IsTransformed() As Boolean
        Get
            Return Transformed
        End Get
    End Property

    <System.ComponentModel.DisplayName("Field Of View")> _
    <System.ComponentModel.Category("Lens Properties")> _
    Public Overridable Property FieldOfView() As Single
        Get
            Return FOV
        End Get
        Set(ByVal value As Single)
            ' The value is not checked. A FieldOfView of 0, or a NearView that is not below
            ' FarView, reaches PerspectiveFovLH unchanged on the next Update.
            FOV = value
            LensNeedsUpdate = True
        End Set
    End Property

    <System.ComponentModel.Category("Lens Properties")> _
    <System.ComponentModel.DisplayName("Aspect Ratio")> _
    Public Overridable Property AspectRatio() As Single
        Get
            Return AR
        End Get
        Set(ByVal value As Single)
            AR = value
            LensNeedsUpdate = True
        End Set
    End Property

    <System.ComponentModel.DisplayName("Near View")> _
    <System.ComponentModel.Category("Lens Properties")> _
    Public Overridable Property NearView() As Single
        Get
            Return MinDist
        End Get
        Set(ByVal value As Single)
            MinDist = value
            LensNeedsUpdate = True
        End Set
    End Property

    <System.ComponentModel.Category("Lens Properties")> _
    <System.ComponentModel.DisplayName("Far View")> _
    Public Overridable Property FarView() As Single
        Get
            Return MaxDist
        End Get
        Set(ByVal value As Single)
            MaxDist = value
            LensNeedsUpdate = True
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property CameraLens() As Matrix
        Get
            Return Lens1
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property CameraView() As Matrix
        Get
            Return ViewMatrix
        End Get
    End Property

    ''' <summary>
    ''' A camera of the class it is made as: TrackBallCamera and FirstPersonCamera report their own
    ''' type. It starts enabled, with the default view and lens.
    ''' </summary>
    Public Sub New()
        Me.New(CameraType.BaseCamera)
        ' The typed constructor has already run RestoreCamera as a BaseCamera. Only the reported
        ' type is corrected here.
        If TypeOf Me Is TrackBallCamera Then Type1 = CameraType.TrackBall
        If TypeOf Me Is FirstPersonCamera Then Type1 = CameraType.FirstPerson
    End Sub
    Public Sub New(ByVal Type As CameraType)
        Type1 = Type
        Enab = True
        RestoreCamera()
    End Sub
    ''' <summary>
    ''' Puts the camera back to its default view and lens.
    ''' </summary>
    Public Overridable Sub Restore()
        RestoreCamera()
    End Sub
    ''' <summary>
    ''' The default view is the core's first one: from (0, 0, 10) to the origin with Y up. The
    ''' default lens is SetDefaultProjectionMatrix's, with an aspect ratio of 1 while no core is
    ''' created. Both are applied by the next Update.
    ''' </summary>
    Protected Sub RestoreCamera()
        Position1 = New Vector3(0, 0, 10)
        Target1 = New Vector3(0, 0, 0)
        Up1 = New Vector3(0, 1, 0)
        FOV = CSng(Math.PI / 4.0F)
        AR = 1.0F
        MinDist = 1.0F
        MaxDist = 5000.0F
        If StrongInternals.CoreReference IsNot Nothing AndAlso StrongInternals.CoreReference.Created Then SetDefaultProjectionMatrix()
        Transformed = True
        LensNeedsUpdate = True
    End Sub

    ''' <summary>
    ''' Rebuilds the projection and sends it to the core at once, and needs
    ''' StrongInternals.CoreReference to be set. ChaseCamera and ConstrainedCamera skip the lens in
    ''' their Update unless animated, so on them lens changes take effect only through this call.
    ''' </summary>
    Public Sub ApplyLensChanges()
        Lens1 = Matrix.PerspectiveFovLH(FOV, AR, MinDist, MaxDist)
        StrongInternals.CoreReference.Projection = Lens1
        LensNeedsUpdate = False
    End Sub

    ''' <summary>
    ''' Resets the lens to its defaults and takes the aspect ratio from the core's back buffer; for
    ''' example, 1024 by 768 gives 1.333. Only Lens1 is stored: the core's projection is not set and
    ''' LensNeedsUpdate is untouched. A Nothing core leaves every setting as it was.
    ''' </summary>
    Public Sub SetDefaultProjectionMatrix(ByVal Core As Core)
        If Core Is Nothing = False Then
            AR = CType(Core.BackBufferWidth / Core.BackBufferHeight, Single)
            FOV = CSng(Math.PI / 4.0F)
            MinDist = 1.0F
            MaxDist = 5000.0F
            Lens1 = Matrix.PerspectiveFovLH(FOV, AR, MinDist, MaxDist)
        End If
    End Sub

    ''' <summary>
    ''' Same as the overload above, but reads StrongInternals.CoreReference and does nothing while
    ''' that is Nothing.
    ''' </summary>
    Public Sub SetDefaultProjectionMatrix()
        If StrongInternals.CoreReference Is Nothing = False Then
            AR = CType(StrongInternals.CoreReference.BackBufferWidth / StrongInternals.CoreReference.BackBufferHeight, Single)
            FOV = CSng(Math.PI / 4.0F)
            MinDist = 1.0F
            MaxDist = 5000.0F
            Lens1 = Matrix.PerspectiveFovLH(FOV, AR, MinDist, MaxDist)
        End If
    End Sub
    ''' <summary>
    ''' Meant to run once per frame and needs StrongInternals.CoreReference to be set. When
    ''' animated, it advances the animation by the core's elapsed time and copies the sampled
    ''' matrices into position, target and up. It then always rebuilds the view and sends it to the
    ''' core, and rebuilds the projection only when LensNeedsUpdate is set.
    ''' </summary>
    Public Overridable Sub Update()
        If p_animated = True And Not p_camAnim Is Nothing = True Then
            p_camAnim.Update(StrongInternals.CoreReference.ElapsedTime)
            Position1 = CType(MatrixAide.Position(p_camAnim.Root.TransformationMatrix), Vector3)
            Target1 = CType(MatrixAide.Position(p_camAnim.Root.FrameFirstChild.TransformationMatrix), Vector3)
            Up1 = CType(MatrixAide.Position(p_camAnim.Root.FrameFirstChild.FrameSibling.TransformationMatrix), Vector3)
        End If
        ' Built on every call, whether or not Transformed is set. It is left-handed, matching
        ' PerspectiveFovLH.
        ViewMatrix = Matrix.LookAtLH( _
            Position1, _
            Target1, _
            Up1)
        StrongInternals.CoreReference.View = ViewMatrix
        Transformed = False
        If LensNeedsUpdate = True Then
            Lens1 = Matrix.PerspectiveFovLH(FOV, AR, MinDist, MaxDist)
            StrongInternals.CoreReference.Projection = Lens1
            LensNeedsUpdate = False
        End If
    End Sub
    ''' <summary>
    ''' Records the current position, target and up as keys at Time: position on ChildBone, target
    ''' on its first child, up on that child's sibling. If no animation exists yet, it first builds
    ''' the same three-layer tree as Animated, with base keys at time 0. Animated stays off, so the
    ''' keys play only after it is set True.
    ''' </summary>
    Public Sub AddKey(ByVal Time As Double)
        If p_camAnim Is Nothing = True Then
            p_camAnim = New AnimationLayerRoot
            p_camAnim.ChildBone = New AnimationFrameLayer(True)
            p_camAnim.BindingPose = False
            p_camAnim.Root.TransformationMatrix = Microsoft.DirectX.Matrix.Translation(CType(Position1, Microsoft.DirectX.Vector3))
            p_camAnim.CanDeleteBone = False
            p_camAnim.CanAddChannel = False
            p_camAnim.Root.Name = "CameraPosition"
            Dim CamTar As AnimationFrameLayer
            CamTar = New AnimationFrameLayer(True)
            CamTar.TransformationMatrix = Microsoft.DirectX.Matrix.Translation(CType(Target1, Microsoft.DirectX.Vector3))
            CamTar.Name = "CameraTarget"
            Dim CamUp As AnimationFrameLayer

            Dim KVal As New ScaleRotatePosition
            KVal.Time = 0
            KVal.Position = Target1
            KVal.ContainsPosition = True
            KVal.ContainsRotation = False
            KVal.ContainsScale = False
            CamTar.AddKey(0, KVal, -1)

            KVal = New ScaleRotatePosition
            KVal.Time = 0
            KVal.Position = Position1
            KVal.ContainsPosition = True
            KVal.ContainsRotation = False
            KVal.ContainsScale = False


            CamUp = New AnimationFrameLayer(True)
            CamUp.TransformationMatrix = Microsoft.DirectX.Matrix.Translation(CType(Up1, Microsoft.DirectX.Vector3))
            CamUp.Name = "CameraUp"

            Dim KV As New ScaleRotatePosition
            KV.Time = 0
            KV.Position = Up1
            KV.ContainsPosition = True
            KV.ContainsRotation = False
            KV.ContainsScale = False

            CamUp.AddKey(0, KV, -1)

            p_camAnim.Root.AddKey(0, KVal, -1)
            p_camAnim.Root.AppendChild(CamTar)
            p_camAnim.Root.AppendChild(CamUp)

            p_camAnim.Refresh()
        End If
        Dim KVal1 As New ScaleRotatePosition
        Dim KVal2 As New ScaleRotatePosition
        Dim KVal3 As New ScaleRotatePosition
        KVal1.Time = Time
        KVal2.Time = Time
        KVal3.Time = Time
        KVal1.Position = Position1
        KVal2.Position = Target1
        KVal3.Position = Up1
        KVal1.ContainsPosition = True
        KVal2.ContainsPosition = True
        KVal3.ContainsPosition = True
        p_camAnim.ChildBone.AddKey(0, KVal1, -1)
        p_camAnim.ChildBone.FrameFirstChild.AddKey(0, KVal2, -1)
        p_camAnim.ChildBone.FrameFirstChild.FrameSibling.AddKey(0, KVal3, -1)
        p_camAnim.Refresh()
    End Sub

    ''' <summary>
    ''' Removes the keys at Time from all three layers, but only while ChildBone holds more than one
    ''' key, so ChildBone's last key is never removed. Any exception, such as one from a camera with
    ''' no animation yet, is caught and the call returns quietly.
    ''' </summary>
    Public Sub RemoveKey(ByVal Time As Double)
        Try
            If p_camAnim.ChildBone.NumberOfKeys(0) > 1 Then
                p_camAnim.ChildBone.RemoveKey(0, p_camAnim.ChildBone.GetKeyIndex(0, Time))
                p_camAnim.ChildBone.FrameFirstChild.RemoveKey(0, p_camAnim.ChildBone.FrameFirstChild.GetKeyIndex(0, Time))
                p_camAnim.ChildBone.FrameFirstChild.FrameSibling.RemoveKey(0, p_camAnim.ChildBone.FrameFirstChild.FrameSibling.GetKeyIndex(0, Time))
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a new camera of the class that matches CameraType and copies fields into it; the new
    ''' camera's constructor supplies its type. The animation, Animated and LensNeedsUpdate are not
    ''' copied, so the clone starts unanimated. For an unlisted type the same instance is returned,
    ''' not a copy.
    ''' </summary>
    Public Overridable Function Clone() As Camera
        Select Case CameraType
            Case Nimbus.CameraType.BaseCamera
                Dim RetCam As New Camera(CameraType)
                With RetCam
                    .AR = Me.AR
                    .cust = Me.cust
                    .Enab = Me.Enab
                    .FOV = Me.FOV
                    .Lens1 = Me.Lens1
                    .MaxDist = Me.MaxDist
                    .MinDist = Me.MinDist
                    .Position1 = Me.Position1
                    .Target1 = Me.Target1
                    .Transformed = Me.Transformed
                    .Up1 = Me.Up1
                    .ViewMatrix = Me.ViewMatrix
                    .Lens1 = Me.Lens1
                End With
                Return RetCam
            Case Nimbus.CameraType.Chase
                ' Constructed with Nothing so the constructor skips its type check. The chased
                ' object is then shared by reference with this camera.
                Dim RetCam As New ChaseCamera(Nothing)
                With RetCam
                    .AR = CType(Me, ChaseCamera).AR
                    .ChasedObject = CType(Me, ChaseCamera).ChasedObject
                    .Forward = CType(Me, ChaseCamera).Forward
                    .PosTarDist = CType(Me, ChaseCamera).PosTarDist
                    .Right = CType(Me, ChaseCamera).Right
                    .cust = Me.cust
                    .Enab = Me.Enab
                    .FOV = Me.FOV
                    .Lens1 = Me.Lens1
                    .MaxDist = Me.MaxDist
                    .MinDist = Me.MinDist
                    .Position1 = Me.Position1
                    .Target1 = Me.Target1
                    .Transformed = Me.Transformed
                    .Up1 = Me.Up1
                    .ViewMatrix = Me.ViewMatrix
                    .Lens1 = Me.Lens1
                End With
                Return RetCam
            Case Nimbus.CameraType.ConstrainedCamera
                ' Each branch casts Me to the class its type names, so a camera whose CameraType
                ' does not match its class throws InvalidCastException here. ZoomValue is not
                ' copied, so the clone's zoom reads 0 until its Position or Target is set.
                Dim RetCam As New ConstrainedCamera(CType(Me, ConstrainedCamera).Restriction)
                With RetCam
                    .AR = CType(Me, ConstrainedCamera).AR
                    .MyRestriction = CType(Me, ConstrainedCamera).MyRestriction
                    .cust = Me.cust
                    .Enab = Me.Enab
                    .FOV = Me.FOV
                    .Lens1 = Me.Lens1
                    .MaxDist = Me.MaxDist
                    .MinDist = Me.MinDist
                    .Position1 = Me.Position1
                    .Target1 = Me.Target1
                    .Transformed = Me.Transformed
                    .Up1 = Me.Up1
                    .ViewMatrix = Me.ViewMatrix
                    .Lens1 = Me.Lens1
                End With
                Return RetCam
            Case Nimbus.CameraType.FirstPerson
                Dim RetCam As New FirstPersonCamera
                With RetCam
                    .AR = CType(Me, FirstPersonCamera).AR
                    .cust = CType(Me, FirstPersonCamera).cust
                    .Enab = CType(Me, FirstPersonCamera).Enab
                    .FOV = CType(Me, FirstPersonCamera).FOV
                    .Lens1 = CType(Me, FirstPersonCamera).Lens1
                    .MaxDist = CType(Me, FirstPersonCamera).MaxDist
                    .MinDist = CType(Me, FirstPersonCamera).MinDist
                    .Position1 = CType(Me, FirstPersonCamera).Position1
                    .Target1 = CType(Me, FirstPersonCamera).Target1
                    .Transformed = CType(Me, FirstPersonCamera).Transformed
                    .Up1 = CType(Me, FirstPersonCamera).Up1
                    .ViewMatrix = CType(Me, FirstPersonCamera).ViewMatrix
                    .Lens1 = CType(Me, FirstPersonCamera).Lens1
                End With
                Return RetCam
            Case Nimbus.CameraType.TrackBall
                Dim RetCam As New TrackBallCamera
                With RetCam
                    .AR = CType(Me, TrackBallCamera).AR
                    .cust = CType(Me, TrackBallCamera).cust
                    .Enab = CType(Me, TrackBallCamera).Enab
                    .FOV = CType(Me, TrackBallCamera).FOV
                    .Lens1 = CType(Me, TrackBallCamera).Lens1
                    .MaxDist = CType(Me, TrackBallCamera).MaxDist
                    .MinDist = CType(Me, TrackBallCamera).MinDist
                    .Position1 = CType(Me, TrackBallCamera).Position1
                    .Target1 = CType(Me, TrackBallCamera).Target1
                    .Transformed = CType(Me, TrackBallCamera).Transformed
                    .Up1 = CType(Me, TrackBallCamera).Up1
                    .ViewMatrix = CType(Me, TrackBallCamera).ViewMatrix
                    .hRadians = CType(Me, TrackBallCamera).hRadians
                    .vRadians = CType(Me, TrackBallCamera).vRadians
                    .Lens1 = CType(Me, TrackBallCamera).Lens1
                    .Orbit1 = CType(Me, TrackBallCamera).Orbit1
                    .OrbitH = CType(Me, TrackBallCamera).OrbitH
                    .OrbitSpeed = CType(Me, TrackBallCamera).OrbitSpeed
                    .OrbitV = CType(Me, TrackBallCamera).OrbitV
                    .radius = CType(Me, TrackBallCamera).radius
                    .Right = CType(Me, TrackBallCamera).Right
                End With
                Return RetCam
            Case Else
                Return Me
        End Select
    End Function
End Class
