' A user control that edits a Sphere: on load it fits itself inside its parent, gives the sphere a
' default radius, slice count, stack count and color, then wires three numeric inputs so each
' change writes straight into the sphere. The texture button asks Assistant.LoadTexture for files
' and keeps a path only when exactly one comes back; the delete button clears it. The handlers are
' attached only after the defaults are in place, so setting the radius input during load does not
' write back into the sphere.
Imports Nimbus
Public Class CreateSphereControl
    Inherits NimbusBaseControl

    Dim sphere1 As Sphere = New Sphere()
    Public Property Sphere() As Sphere

        Get
            Sphere = sphere1

        End Get

        Set(ByVal Value As Sphere)
            sphere1 = Value
        End Set

    End Property


    Private Sub AddAppropiateHandlersFix()
        AddHandler Me.Stacks.ValueChanged, AddressOf Me.Stacks_ValueChanged

        AddHandler Me.InnerRadius.ValueChanged, AddressOf Me.InnerRadius_ValueChanged
        AddHandler Me.Slices.ValueChanged, AddressOf Me.Slices_ValueChanged
    End Sub
    Private Sub CreateSphereControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Me.Parent Is Nothing Then
            Me.Width = Me.Parent.Width - 2
            Me.Left = 1
            Me.Top = 1
        End If
        sphere1.Radius = 1.0
        sphere1.Slices = 20
        sphere1.Stacks = 20
        sphere1.Color = System.Drawing.Color.Aqua
        InnerRadius.Value = CType(Sphere.Radius, Decimal)
        AddAppropiateHandlersFix()
    End Sub

    Public TextureToLoad As String
    Private Sub LoadTexture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadTexture.Click
        Dim Texture As String() = Nothing
        Texture = Nothing
        TextureToLoad = ""
        Texture = Assistant.LoadTexture("Load Texture File", "")
        If Texture Is Nothing Then
            Label5.Text = "File: "
            DelImage.Enabled = False
            Exit Sub
        End If
        ' With zero or several files returned, TextureToLoad stays empty, so the label shows only
        ' "File: ".
        If Texture.Length = 1 Then
            TextureToLoad = Texture(0)
            DelImage.Enabled = True
        Else
            DelImage.Enabled = False
        End If
        Label5.Text = "File: " + TextureToLoad

    End Sub

    Private Sub Stacks_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Convert.ToInt32 rounds a fractional Decimal to the nearest even integer, so 20.5 becomes
        ' 20.
        sphere1.Stacks = Convert.ToInt32(Stacks.Value)
    End Sub

    Private Sub DelImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelImage.Click
        TextureToLoad = ""
        Label5.Text = "File: "
        DelImage.Enabled = False
    End Sub

    Private Sub InnerRadius_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        sphere1.Radius = Convert.ToSingle(InnerRadius.Value)
    End Sub

    Private Sub Slices_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        sphere1.Slices = Convert.ToInt32(Slices.Value)
    End Sub
End Class
