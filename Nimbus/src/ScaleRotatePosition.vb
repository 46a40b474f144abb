''' <summary>
''' One animation key that may carry any of a position, a rotation and a scale, each with a flag
''' saying whether it is present. Every setter that writes a part, whole or one component, raises
''' that part's flag. The Contains properties set or clear a flag directly, so callers such as
''' Camera write the value first and clear the unwanted flags afterwards. Time, bone index, key
''' index and bone name are only stored alongside the key.
''' </summary>
Public Class ScaleRotatePosition
    ''' <summary>
    ''' Bone and key indices are stored for callers; only their properties set them.
    ''' </summary>
    Friend Bone1 As Int32
    Friend KeyIndex1 As Int32
    ''' <summary>
    ''' Key time as a Double, whereas KeyVector and KeyQuaternion hold theirs as Single.
    ''' </summary>
    Friend Time1 As Double
    Friend ScaleKey1 As Vector3
    Friend RotationKey1 As Quaternion
    Friend PositionKey1 As Vector3
    Friend BoneName1 As String

    ''' <summary>
    ''' Clearing a flag does not reset the stored value: the vector or quaternion keeps whatever it
    ''' last held.
    ''' </summary>
    Friend HasPos As Boolean
    Friend HasRot As Boolean
    Friend HasScl As Boolean

    Public Property ContainsPosition() As Boolean
        Get
            Return HasPos
        End Get
        Set(ByVal value As Boolean)
            HasPos = value
        End Set
    End Property

    Public Property ContainsRotation() As Boolean
        Get
            Return HasRot
        End Get
        Set(ByVal value As Boolean)
            HasRot = value
        End Set
    End Property

    Public Property ContainsScale() As Boolean
        Get
            Return HasScl
        End Get
        Set(ByVal value As Boolean)
            HasScl = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from property grids by Browsable(False). A grid edits the same value through X, Y and
    ''' Z, which raise HasPos just as this setter does.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
Public Property Position() As Vector3
        Get
            Return PositionKey1
        End Get
        Set(ByVal value As Vector3)
            PositionKey1 = value
            HasPos = True
        End Set
    End Property

    ''' <summary>
    ''' A grid edits the rotation either as raw components RX to RW or as Pitch, Yaw and Roll. All
    ''' of them write RotationKey1 and raise HasRot.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
Public Property Rotation() As Quaternion
        Get
            Return RotationKey1
        End Get
        Set(ByVal value As Quaternion)
            RotationKey1 = value
            HasRot = True
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
Public Property Scale() As Vector3
        Get
            Return ScaleKey1
        End Get
        Set(ByVal value As Vector3)
            ScaleKey1 = value
            HasScl = True
        End Set
    End Property

    ''' <summary>
    ''' Stored exactly as given; Nothing until set.
    ''' </summary>
    Public Property BoneName() As String
        Get
            Return BoneName1
        End Get
        Set(ByVal value As String)
            BoneName1 = value
        End Set
    End Property

    ''' <summary>
    ''' Converting a Direct3D ScaleRotateTranslate fills all three parts and raises every flag. Time
    ''' and both indices stay 0, and the bone name stays Nothing.
    ''' </summary>
    Public Shared Widening Operator CType(ByVal SRT As Microsoft.DirectX.Direct3D.ScaleRotateTranslate) As ScaleRotatePosition
        Dim Segment As New ScaleRotatePosition
        Segment.ScaleKey1 = CType(SRT.Scaling, Nimbus.Vector3)
        Segment.RotationKey1 = CType(SRT.Rotation, Nimbus.Quaternion)
        Segment.PositionKey1 = CType(SRT.Translation, Nimbus.Vector3)
        Segment.HasPos = True
        Segment.HasRot = True
        Segment.HasScl = True
        Return Segment
    End Operator

    <System.ComponentModel.Category("Time")> _
    Public Property Time() As Double
        Get
            Return Time1
        End Get
        Set(ByVal value As Double)
            Time1 = value
        End Set
    End Property

    <System.ComponentModel.Category("Position")> _
       Public Property X() As Single
        Get
            Return PositionKey1.X
        End Get
        Set(ByVal value As Single)
            ' Writing a single component raises HasPos, so a key whose other components were never
            ' set now counts as containing a whole position.
            PositionKey1.X = value
            HasPos = True
        End Set
    End Property

    <System.ComponentModel.Category("Position")> _
    Public Property Y() As Single
        Get
            Return PositionKey1.Y
        End Get
        Set(ByVal value As Single)
            PositionKey1.Y = value
            HasPos = True
        End Set
    End Property

    <System.ComponentModel.Category("Position")> _
    Public Property Z() As Single
        Get
            Return PositionKey1.Z
        End Get
        Set(ByVal value As Single)
            PositionKey1.Z = value
            HasPos = True
        End Set
    End Property

    <System.ComponentModel.Category("Quaternion Rotation")> _
    <System.ComponentModel.DisplayName("X")> Public Property RX() As Single
        Get
            Return RotationKey1.X
        End Get
        Set(ByVal value As Single)
            RotationKey1.X = value
            HasRot = True
        End Set
    End Property

    <System.ComponentModel.Category("Quaternion Rotation")> _
    <System.ComponentModel.DisplayName("Y")> Public Property RY() As Single
        Get
            Return RotationKey1.Y
        End Get
        Set(ByVal value As Single)
            RotationKey1.Y = value
            HasRot = True
        End Set
    End Property

    <System.ComponentModel.Category("Quaternion Rotation")> _
    <System.ComponentModel.DisplayName("Z")> Public Property RZ() As Single
        Get
            Return RotationKey1.Z
        End Get
        Set(ByVal value As Single)
            RotationKey1.Z = value
            HasRot = True
        End Set
    End Property

    <System.ComponentModel.DisplayName("W")> _
    <System.ComponentModel.Category("Quaternion Rotation")> _
    Public Property RW() As Single
        Get
            Return RotationKey1.W
        End Get
        Set(ByVal value As Single)
            RotationKey1.W = value
            HasRot = True
        End Set
    End Property

    <System.ComponentModel.DisplayName("Pitch")> _
 <System.ComponentModel.Description("Rotation Pitch in Radians")> _
 <System.ComponentModel.Category("Rotation")> _
    Public Property Pitch() As Single
        Get
            Return RotationKey1.Pitch
        End Get
        Set(ByVal value As Single)
            ' Writes through RotationKey1's Pitch, with the same flag rule as the raw components.
            RotationKey1.Pitch = value
            HasRot = True
        End Set
    End Property

    <System.ComponentModel.DisplayName("Yaw")> _
 <System.ComponentModel.Category("Rotation")> _
 <System.ComponentModel.Description("Rotation Yaw in Radians")> _
    Public Property Yaw() As Single
        Get
            Return RotationKey1.Yaw
        End Get
        Set(ByVal value As Single)
            RotationKey1.Yaw = value
            HasRot = True
        End Set
    End Property

    <System.ComponentModel.Description("Rotation Roll in Radians")> _
    <System.ComponentModel.DisplayName("Roll")> _
    <System.ComponentModel.Category("Rotation")> _
    Public Property Roll() As Single
        Get
            Return RotationKey1.Roll
        End Get
        Set(ByVal value As Single)
            RotationKey1.Roll = value
            HasRot = True
        End Set
    End Property

    <System.ComponentModel.Category("Scale")> _
    Public Property SX() As Single
        Get
            Return ScaleKey1.X
        End Get
        Set(ByVal value As Single)
            ' A single scale component raises HasScl, so the other two components then count as
            ' part of the key at their current values.
            ScaleKey1.X = value
            HasScl = True
        End Set
    End Property

    <System.ComponentModel.Category("Scale")> _
    Public Property SY() As Single
        Get
            Return ScaleKey1.Y
        End Get
        Set(ByVal value As Single)
            ScaleKey1.Y = value
            HasScl = True
        End Set
    End Property

    <System.ComponentModel.Category("Scale")> _
    Public Property SZ() As Single
        Get
            Return ScaleKey1.Z
        End Get
        Set(ByVal value As Single)
            ScaleKey1.Z = value
            HasScl = True
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
Public Property BoneIndex() As Int32
        Get
            Return Bone1
        End Get
        Set(ByVal value As Int32)
            Bone1 = value
        End Set
    End Property

    ''' <summary>
    ''' KeyIndex, like BoneIndex, is hidden from property grids and only stored here.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property KeyIndex() As Int32
        Get
            Return KeyIndex1
        End Get
        Set(ByVal value As Int32)
            KeyIndex1 = value
        End Set
    End Property
End Class
