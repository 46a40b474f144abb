' Stand-in for Managed DirectX 9: Surface, one 2D level of texels (of a texture, a cube face, or a device
' render target / depth buffer / offscreen surface). Nothing draws into it; it keeps what is written.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Surface
        Inherits Resource

        Friend Image As PixelImage
        Private usageValue As Usage
        Private poolValue As Pool
        Private multiSample As MultiSampleType
        Private multiSampleQuality As Integer

        ''' <summary>A new surface (stand-in constructor for the Device and the textures).</summary>
        Friend Sub New(ByVal device As Device, ByVal width As Integer, ByVal height As Integer, ByVal format As Format, ByVal usage As Usage, ByVal pool As Pool, Optional ByVal multiSample As MultiSampleType = MultiSampleType.None, Optional ByVal multiSampleQuality As Integer = 0)
            Me.New(device, New PixelImage(width, height, 1, format), usage, pool)
            Me.multiSample = multiSample
            Me.multiSampleQuality = multiSampleQuality
        End Sub

        ''' <summary>A surface over texels that a texture keeps.</summary>
        Friend Sub New(ByVal device As Device, ByVal image As PixelImage, ByVal usage As Usage, ByVal pool As Pool)
            MyBase.New(device)
            Me.Image = image
            usageValue = usage
            poolValue = pool
        End Sub

        Public ReadOnly Property Description As SurfaceDescription
            Get
                Dim d As SurfaceDescription
                d.Format = Image.Format
                d.Type = ResourceType.Surface
                d.Usage = usageValue
                d.Pool = poolValue
                d.MultiSampleType = multiSample
                d.MultiSampleQuality = multiSampleQuality
                d.Width = Image.Width
                d.Height = Image.Height
                Return d
            End Get
        End Property

        Public Function LockRectangle(ByVal flags As LockFlags) As GraphicsStream
            Return Image.Store.LockStream(0, Image.Data.Length, flags)
        End Function

        Public Function LockRectangle(ByVal typeLock As Type, ByVal flags As LockFlags, ByVal ParamArray ranks As Integer()) As Array
            Return Image.Store.LockArray(0, typeLock, flags, ranks)
        End Function

        Public Sub UnlockRectangle()
            Image.Store.Unlock()
        End Sub

        ''' <summary>Releases the Graphics of GetGraphics; this stand-in hands none out (GetGraphics is not called), so there is nothing to release.</summary>
        Public Sub ReleaseGraphics()
        End Sub

    End Class

End Namespace
