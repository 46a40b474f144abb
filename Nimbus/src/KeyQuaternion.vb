''' <summary>
''' Keyframe of a rotation at a time, with widening conversions both ways to Direct3D's
''' KeyQuaternion. Each conversion copies the time and converts the quaternion, so either type can
''' be assigned where the other is expected.
''' </summary>
Public Structure KeyQuaternion
    Dim Time As Single
    Dim Value As Quaternion
    Public Shared Widening Operator CType(ByVal KeyQuaternion As KeyQuaternion) As Microsoft.DirectX.Direct3D.KeyQuaternion
        Dim Return_ As New Microsoft.DirectX.Direct3D.KeyQuaternion
        Return_.Time = KeyQuaternion.Time
        Return_.Value = CType(KeyQuaternion.Value, Microsoft.DirectX.Quaternion)
        Return Return_
    End Operator
    Public Shared Widening Operator CType(ByVal KeyQuaternion As Microsoft.DirectX.Direct3D.KeyQuaternion) As KeyQuaternion
        Dim Return_ As New KeyQuaternion
        Return_.Time = KeyQuaternion.Time
        Return_.Value = CType(KeyQuaternion.Value, Quaternion)
        Return Return_
    End Operator
End Structure
