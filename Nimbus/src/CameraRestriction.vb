Imports Microsoft.DirectX

''' <summary>
''' Limits on camera movement, turning and zoom. The fields carry Category("Behavior") so a
''' PropertyGrid lists them together.
''' </summary>
Public Structure CameraRestriction
    Private tag As CameraTag
    ''' <summary>
    ''' The tag this restriction is based of.
    ''' </summary>
    <ComponentModel.Category("Behavior")> _
    Public Property RestrictionTemplate() As CameraTag
        Get
            Return tag
        End Get
        Set(ByVal value As CameraTag)
            tag = value
            ' A template leaves every range open; its view is kept by the caller moving Position
            ' and Target together. Right is chosen so that ConstrainedCamera.Update's up vector,
            ' Position crossed with Right, is +Z for the top and bottom views and +Y for the others.
            Dim Open As New Range With {.Min = Single.MinValue, .Max = Single.MaxValue}
            RestrictX = Open : RestrictY = Open : RestrictZ = Open
            RestrictTX = Open : RestrictTY = Open : RestrictTZ = Open
            Select Case value
                Case CameraTag.TopCamera, CameraTag.FrontCamera, CameraTag.Limit2DMovement : Right = New Vector3(-1, 0, 0)
                Case CameraTag.BottomCamera, CameraTag.BackCamera : Right = New Vector3(1, 0, 0)
                Case CameraTag.LeftCamera : Right = New Vector3(0, 0, 1)
                Case CameraTag.RightCamera : Right = New Vector3(0, 0, -1)
            End Select
        End Set
    End Property
    ''' <summary>
    ''' Per-axis ranges for the camera position; the T-prefixed ranges below apply to the T axes in
    ''' the same way.
    ''' </summary>
    <ComponentModel.Category("Behavior")> Public RestrictX As Range
    <ComponentModel.Category("Behavior")> Public RestrictY As Range
    <ComponentModel.Category("Behavior")> Public RestrictZ As Range

    <ComponentModel.Category("Behavior")> Public RestrictTX As Range
    <ComponentModel.Category("Behavior")> Public RestrictTY As Range
    <ComponentModel.Category("Behavior")> Public RestrictTZ As Range

    ''' <summary>
    ''' Largest change allowed per axis; in a new instance these are all 0.
    ''' </summary>
    <ComponentModel.Category("Behavior")> Public MaxChangeX As Single
    <ComponentModel.Category("Behavior")> Public MaxChangeY As Single
    <ComponentModel.Category("Behavior")> Public MaxChangeZ As Single

    <ComponentModel.Category("Behavior")> Public MaxChangeTX As Single
    <ComponentModel.Category("Behavior")> Public MaxChangeTY As Single
    <ComponentModel.Category("Behavior")> Public MaxChangeTZ As Single

    <ComponentModel.Category("Behavior")> Public MaxChangeZoom As Single
    <ComponentModel.Category("Behavior")> Public RestrictZoom As Range
    ''' <summary>
    ''' Friend, so other code in this assembly can set it; Forward stays private.
    ''' </summary>
    Friend Right As Vector3
    Private Forward As Vector3
    Private restrot As RestrictRotation
    <ComponentModel.Category("Behavior")> Public Property RotationRestrictions() As RestrictRotation
        Get
            Return restrot
        End Get
        Set(ByVal value As RestrictRotation)
            restrot = value
        End Set
    End Property
End Structure
