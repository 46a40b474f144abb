' Scene-level exception that hands its message and optional inner exception straight to
' NimbusException.
Option Strict Off
Option Explicit On 

Public Class NimbusSceneException
    Inherits NimbusException

    Public Sub New(ByVal MSG As String)
        MyBase.New(MSG)
    End Sub

    Public Sub New(ByVal MSG As String, ByVal BaseException As Exception)
        MyBase.New(MSG, BaseException)
    End Sub
End Class
