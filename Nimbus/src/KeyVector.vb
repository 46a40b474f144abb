''' <summary>
''' Keyframe of a vector at a time, with widening conversions both ways to Direct3D's KeyVector3.
''' Each conversion copies the time and converts the vector, so either type converts implicitly to
''' the other.
''' </summary>
Public Structure KeyVector
    Dim Time As Single
    Dim Value As Vector3
    Public Shared Widening Operator CType(ByVal KeyVector As KeyVector) As Microsoft.DirectX.Direct3D.KeyVector3
        Dim Return_ As New Microsoft.DirectX.Direct3D.KeyVector3
        Return_.Time = KeyVector.Time
        Return_.Value = CType(KeyVector.Value, Microsoft.DirectX.Vector3)
        Return Return_
    End Operator
    Public Shared Widening Operator CType(ByVal KeyVector As Microsoft.DirectX.Direct3D.KeyVector3) As KeyVector
        Dim Return_ As New KeyVector
        Return_.Time = KeyVector.Time
        Return_.Value = CType(KeyVector.Value, Vector3)
        Return Return_
    End Operator
End Structure
