''' <summary>
''' Lets the user set a polygon's side count and length through two numeric inputs, and pick one
''' texture file path. On load it fits itself to its parent, gives the polygon 5 sides of length 1,
''' and only then attaches the value-change handlers. Input changes made before that point therefore
''' never reach the polygon.
''' </summary>
Public Class CreatePolygonControl
    Inherits NimbusBaseControl

    Private Pol As New Nimbus.Polygon
    Public TextureToLoad As String = ""


    Public Property Polygon() As Nimbus.Polygon
        Get
            Return Pol
        End Get
        Set(ByVal value As Nimbus.Polygon)
            ' Replacing the polygon means later input changes edit the new instance, not the one
            ' held before.
            Pol = value
        End Set
    End Property

    Private Sub AddAppropiateHandlersFix()
        AddHandler NSides.ValueChanged, AddressOf NSides_ValueChanged
        AddHandler NSize.ValueChanged, AddressOf NSize_ValueChanged
    End Sub

    Private Sub NSides_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Pol.Sides = Convert.ToInt32(NSides.Value)
    End Sub

    Private Sub LoadTexture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadTexture.Click
        Dim Files() As String = Nothing
        Files = Nothing
        TextureToLoad = ""
        Files = Assistant.LoadTexture("Load Texture File", "")
        ' Opening the picker clears any earlier path first, so a cancelled pick also drops the
        ' previous texture.
        If Files Is Nothing Then
            Label5.Text = "File: "
            DelImage.Enabled = False
        Else
            ' Only a pick of exactly one file is kept. Several files leave the path empty and the
            ' delete button disabled.
            If Files.Length = 1 Then
                TextureToLoad = Files(0)
                DelImage.Enabled = True
            Else
                DelImage.Enabled = False
            End If
            Label5.Text = "File: " & TextureToLoad
        End If
    End Sub

    Private Sub DelImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelImage.Click
        TextureToLoad = ""
        Label5.Text = "File: "
        DelImage.Enabled = False
    End Sub

    Private Sub NSize_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Pol.Length = Convert.ToSingle(NSize.Value)
    End Sub


    Private Sub CreatePolygonControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Parent Is Nothing Then
            ' Subtracting 2 and placing at left 1 leaves a one-pixel margin on each side inside
            ' the parent.
            Me.Width = Parent.Width - 2
            Me.Left = 1
            Me.Top = 1
        End If

        Pol.Length = 1
        Pol.Sides = 5

        AddAppropiateHandlersFix()
    End Sub
End Class
