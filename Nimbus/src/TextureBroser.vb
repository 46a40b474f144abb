' A picker control that previews a Direct3D texture as a bitmap in its picture box. Setting
' Texture or a file path swaps the preview image and disposes the old bitmap; the path setter also
' replaces the held texture by loading the file. TextureEditor assigns Texture, shows the control
' in a drop-down and reads Texture back once it closes.
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports Microsoft.DirectX.Direct3D

Public Class TextureBroser

    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()

    End Sub

    Private Tex As Texture
    Private TexFile As String

#Region "Properties"
    Public Property Texture() As Texture
        Get
            Return Tex
        End Get
        Set(ByVal value As Texture)
            Tex = value
            ' The preview is cleared first, so Nothing or a texture that is not yet created
            ' leaves it empty instead of showing the previous image, which is disposed.
            Dim OldImage As System.Drawing.Image = PictureBox1.BackgroundImage
            Me.PictureBox1.BackgroundImage = Nothing
            If Not OldImage Is Nothing Then
                OldImage.Dispose()
            End If
            If (Not Tex Is Nothing) AndAlso Tex.Created Then
                Me.PictureBox1.BackgroundImage = Tex.ToBitmap
            End If
        End Set
    End Property


    Public Property TextureFilePath() As String
        Get
            Return TexFile
        End Get
        Set(ByVal value As String)
            TexFile = value
            Try
                ' A path to a file that does not exist only stores the string; the texture and
                ' preview stay as they were.
                If System.IO.File.Exists(TexFile) Then
                    ' The texture held before, which may be the one assigned through Texture, is
                    ' disposed before the file is loaded.
                    If Not Tex Is Nothing Then
                        Tex.Dispose()
                        Tex = Nothing
                    End If
                    Tex = Nimbus.Texture.CreateNewTexture(TexFile, 0, 0, 0, Usage.None, Pool.Managed, Format.Unknown, Filter.Linear, System.IO.Path.GetFileNameWithoutExtension(TexFile))
                    Dim OldImage As System.Drawing.Image = PictureBox1.BackgroundImage
                    PictureBox1.BackgroundImage = Tex.ToBitmap
                    If Not OldImage Is Nothing Then
                        OldImage.Dispose()
                    End If

                End If
            Catch ex As Exception
                Me.PictureBox1.BackgroundImage = Nothing
                Throw
            End Try
        End Set
    End Property

#End Region


End Class
