' Stand-in for Managed DirectX 9: Texture, a 2D texture whose levels keep their texels (nothing reaches a GPU).
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Texture
        Inherits BaseTexture

        Public Sub New(ByVal device As Device, ByVal width As Integer, ByVal height As Integer, ByVal numLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool)
            MyBase.New(device, 1, width, height, 1, numLevels, usage, format, pool)
        End Sub

        ''' <summary>A one-level A8R8G8B8 texture holding the bitmap's pixels.</summary>
        Public Sub New(ByVal device As Device, ByVal image As Bitmap, ByVal usage As Usage, ByVal pool As Pool)
            MyBase.New(device, 1, image.Width, image.Height, 1, 1, usage, Format.A8R8G8B8, pool)
            Faces(0)(0) = PixelImage.FromBitmap(image)
        End Sub

        Public Shared Function FromBitmap(ByVal device As Device, ByVal image As Bitmap, ByVal usage As Usage, ByVal pool As Pool) As Texture
            Return New Texture(device, image, usage, pool)
        End Function

        Public Function GetSurfaceLevel(ByVal level As Integer) As Surface
            Return New Surface(Device, LevelImage(0, level), UsageValue, PoolValue)
        End Function

        Public Function GetLevelDescription(ByVal level As Integer) As SurfaceDescription
            Dim d As SurfaceDescription = GetSurfaceLevel(level).Description
            d.Type = ResourceType.Textures
            Return d
        End Function

        Public Function LockRectangle(ByVal level As Integer, ByVal flags As LockFlags) As GraphicsStream
            Return GetSurfaceLevel(level).LockRectangle(flags)
        End Function

        Public Function LockRectangle(ByVal typeLock As Type, ByVal level As Integer, ByVal flags As LockFlags, ByVal ParamArray ranks As Integer()) As Array
            Return GetSurfaceLevel(level).LockRectangle(typeLock, flags, ranks)
        End Function

        Public Sub UnlockRectangle(ByVal level As Integer)
            LevelImage(0, level).Store.Unlock()
        End Sub

    End Class

End Namespace
