' Stand-in for Managed DirectX 9: CubeTexture, six square faces whose levels keep their texels.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class CubeTexture
        Inherits BaseTexture

        Public Sub New(ByVal device As Device, ByVal edgeLength As Integer, ByVal levels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool)
            MyBase.New(device, 6, edgeLength, edgeLength, 1, levels, usage, format, pool)
        End Sub

        Public Function GetCubeMapSurface(ByVal faceType As CubeMapFace, ByVal level As Integer) As Surface
            ' An out-of-range level gives IndexOutOfRangeException here, not the invalid-call
            ' error Direct3D 9 reports.
            Return New Surface(Device, LevelImage(CInt(faceType), level), UsageValue, PoolValue)
        End Function

        Public Function GetLevelDescription(ByVal level As Integer) As SurfaceDescription
            Dim d As SurfaceDescription = GetCubeMapSurface(CubeMapFace.PositiveX, level).Description
            d.Type = ResourceType.CubeTexture
            Return d
        End Function

    End Class

End Namespace
