''' <summary>
''' Holds the path of one user-chosen texture in TextureToLoad, empty when none; loading sets it and
''' the label, deleting clears both, and DelImage stays enabled only while a path is held.
''' </summary>
Public Class CreateTriangleControl
    Public TextureToLoad As String
    Private Sub LoadTexture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadTexture.Click

        Dim Results() As String
        Results = Nothing

        TextureToLoad = ""

        Results = Assistant.LoadTexture("Load Texture File", "")

        If Results Is Nothing Then
            Me.Label5.Text = "File: "
            Me.DelImage.Enabled = False
            Exit Sub
        End If

        ' A result with more or fewer than one entry is not taken, so TextureToLoad stays empty
        ' and the label shows no file.
        If Results.Length = 1 Then
            TextureToLoad = Results(0)
            DelImage.Enabled = True
        Else
            DelImage.Enabled = False
        End If

        Me.Label5.Text = "File: " & TextureToLoad

    End Sub

    Private Sub DelImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelImage.Click

        TextureToLoad = ""
        Me.Label5.Text = "File: "
        DelImage.Enabled = False

    End Sub

    Private Sub CreateTriangleControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Stretches the control across its parent with a one-pixel margin.
        If Me.Parent IsNot Nothing Then
            Me.Width = Me.Parent.Width - 2
            Me.Left = 1
            Me.Top = 1
        End If

    End Sub
End Class
