''' <summary>
''' What NimbusScene.SceneInformation reports of a scene: counts, the size of the last saved file
''' and the time of the last load, as text.
''' </summary>
Public Class SceneInformation
    Public LoadTime As String
    Public NumberOfAnimatedSprites As String
    Public NumberOfAnimations As String
    Public NumberOfGeometries As String
    Public NumberOfParticleSystems As String
    Public NumberOfSprites As String
    Public NumberOfTextures As String
    Public Size As String
End Class
