''' <summary>
''' Value type holding one animation sample: position, rotation, scale and a time. Equals returns
''' False for anything that is not an AnimationData, including Nothing. Otherwise it compares all
''' four parts, the time by exact Double equality.
''' </summary>
Public Structure AnimationData
    Dim Position As Vector3
    Dim Rotation As Quaternion
    Dim Scale As Vector3
    Dim Time As Double
    Public Sub New(ByVal Pos As Vector3, ByVal Rot As Quaternion, ByVal Sca As Vector3, ByVal AnimationTime As Double)
        Position = Pos
        Rotation = Rot
        Scale = Sca
        Time = AnimationTime
    End Sub
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If Not TypeOf obj Is AnimationData Then Return False
        Dim RHS As AnimationData
        RHS = obj
        If Not RHS.Position = Position Then Return False
        If Not Rotation = RHS.Rotation Then Return False
        If Not Scale = RHS.Scale Then Return False
        If Time <> RHS.Time Then Return False
        Return True
    End Function
End Structure
