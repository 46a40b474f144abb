' Stand-in for Managed DirectX 9: BaseTexture, the base of Texture, CubeTexture and VolumeTexture. It keeps
' the texels of every face and mip level; GenerateMipSubLevels rebuilds the lower levels from level 0.
' A texture made with Usage.AutoGenerateMipMap has one visible level, as in Direct3D 9.
Namespace Microsoft.DirectX.Direct3D

    Partial Public MustInherit Class BaseTexture
        Inherits Resource

        ''' <summary>Faces(face)(level): one face for Texture and VolumeTexture, six for CubeTexture.</summary>
        Friend Faces As PixelImage()()
        Friend UsageValue As Usage
        Friend PoolValue As Pool
        Private autoFilter As TextureFilter = TextureFilter.Linear

        Friend Sub New(ByVal device As Device, ByVal faceCount As Integer, ByVal width As Integer, ByVal height As Integer, ByVal depth As Integer, ByVal numLevels As Integer, ByVal usage As Usage, ByVal format As Format, ByVal pool As Pool)
            MyBase.New(device)
            UsageValue = usage
            PoolValue = pool
            Dim count As Integer = numLevels
            Dim full As Integer = 1
            Dim largest As Integer = Math.Max(width, Math.Max(height, depth))
            While (1 << full) <= largest
                full += 1
            End While
            If count <= 0 OrElse count > full Then count = full
            If (usage And Usage.AutoGenerateMipMap) <> 0 Then count = 1
            ReDim Faces(faceCount - 1)
            For f As Integer = 0 To faceCount - 1
                ReDim Faces(f)(count - 1)
                For l As Integer = 0 To count - 1
                    Faces(f)(l) = New PixelImage(Math.Max(1, width >> l), Math.Max(1, height >> l), Math.Max(1, depth >> l), format)
                Next
            Next
        End Sub

        Public ReadOnly Property LevelCount As Integer
            Get
                Return Faces(0).Length
            End Get
        End Property

        Public Property AutoGenerateFilterType As TextureFilter
            Get
                Return autoFilter
            End Get
            Set(ByVal value As TextureFilter)
                autoFilter = value
            End Set
        End Property

        Public Sub GenerateMipSubLevels()
            For Each face As PixelImage() In Faces
                For l As Integer = 1 To face.Length - 1
                    PixelImage.Copy(face(l), face(l).FullBox(), face(0), face(0).FullBox(), Filter.Box, 0)
                Next
            Next
        End Sub

        Friend Function LevelImage(ByVal face As Integer, ByVal index As Integer) As PixelImage
            Return Faces(face)(index)
        End Function

    End Class

End Namespace
