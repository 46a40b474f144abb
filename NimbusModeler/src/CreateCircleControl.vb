''' <summary>
''' Lets the user pick one texture file, keeping its path in TextureToLoad and showing it in Label5;
''' DelImage is enabled only while a path is held.
''' </summary>
Public Class CreateCircleControl

    Public TextureToLoad As String

    Private Sub LoadTexture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadTexture.Click
        'loads a texture from a file
        Dim FilenameToLoad() As String = Nothing
        FilenameToLoad = Nothing
        ' Cleared first so a cancelled or multi-file pick leaves no stale path.
        TextureToLoad = ""

        'loads the texture with the LoadTexture function in the Assistant class
        FilenameToLoad = Assistant.LoadTexture("Load Texture File", "")

        If FilenameToLoad Is Nothing Then
            Label5.Text = "File: "
            DelImage.Enabled = False
            Exit Sub
        End If

        ' Exactly one file is accepted; two or more leave TextureToLoad empty.
        If FilenameToLoad.Length = 1 Then TextureToLoad = FilenameToLoad(0) : DelImage.Enabled = True Else DelImage.Enabled = False

        Label5.Text = "File: " & TextureToLoad
    End Sub

    Private Sub DelImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelImage.Click
        'deletes the selected texture
        TextureToLoad = ""
        Label5.Text = "File: "
        DelImage.Enabled = False
    End Sub

    Private Sub CreateCircleControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Me.Parent IsNot Nothing Then
            ' A 300-pixel-wide parent gives 298, leaving one-pixel margins at left and right.
            Width = Me.Parent.Width - 2
            Left = 1
            Top = 1
        End If
    End Sub
End Class
