''' <summary>
''' Lets the user set up a box: its height, width, depth, subdivisions, texture tiling and an
''' optional texture file. Whoever hosts the control must assign Box before the control loads. On
''' load, the box's three dimensions are reset to 1 and the value-change handlers are wired, so that
''' each later edit is written straight into the same box object. The chosen texture path is kept
''' apart in TextureToLoad for the caller to read.
''' </summary>
Public Class CreateBoxControl
    Inherits NimbusBaseControl


    ''' <summary>
    ''' Path of the chosen texture file, or an empty string when no file is selected; the load and
    ''' delete buttons keep it in step with Label5 and DelImage.
    ''' </summary>
    Public TextureToLoad As String

    Private box1 As Nimbus.Box
    Public Property Box() As Nimbus.Box
        Get
            Return box1
        End Get
        Set(ByVal value As Nimbus.Box)
            box1 = value
        End Set
    End Property


    Private Sub CreateBoxControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The control fits the parent's width minus 2 pixels, leaving a 1-pixel margin on each
        ' side.
        If Not Me.Parent Is Nothing Then
            Me.Width = Me.Parent.Width - 2
            Me.Left = 1
            Me.Top = 1
        End If

        ' box1 must already be set through Box, or these assignments fail.
        box1.Height = 1.0F
        box1.Width = 1.0F
        box1.Depth = 1.0F

        ' The handlers are attached only after the defaults are set, so value changes raised
        ' before loading never reach the box.
        Me.AddAppropiateHandlersFix()

    End Sub

    Private Sub AddAppropiateHandlersFix()
        AddHandler BoxHeight.ValueChanged, AddressOf Me.BoxHeight_ValueChanged
        AddHandler TileTexture.ValueChanged, AddressOf Me.TileTexture_ValueChanged
        AddHandler Subdivisions.ValueChanged, AddressOf Me.Subdivisions_ValueChanged
        AddHandler BoxWidth.ValueChanged, AddressOf Me.BoxWidth_ValueChanged
        AddHandler BoxDepth.ValueChanged, AddressOf Me.BoxDepth_ValueChanged
    End Sub

    Private Sub LoadTexture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadTexture.Click

        Dim filePaths As String() = Nothing
        filePaths = Nothing
        Me.TextureToLoad = ""
        filePaths = Assistant.LoadTexture("Load Texture File", "")
        ' A cancelled dialog clears both the path and the label.
        If (filePaths Is Nothing) Then
            Me.Label5.Text = "File: "
            Me.DelImage.Enabled = False
            Return
        End If

        ' Only a single selected file is accepted; two or more leave TextureToLoad empty and the
        ' label showing just "File: ".
        If (filePaths.Length = 1) Then
            Me.TextureToLoad = filePaths(0)
            Me.DelImage.Enabled = True
        Else
            Me.DelImage.Enabled = False
        End If

        Me.Label5.Text = "File: " + Me.TextureToLoad
    End Sub

    Private Sub DelImage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DelImage.Click
        Me.TextureToLoad = ""
        Me.Label5.Text = "File: "
        Me.DelImage.Enabled = False
    End Sub

    Private Sub BoxHeight_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        box1.Height = CSng(Me.BoxHeight.Value)
    End Sub

    Private Sub BoxWidth_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        box1.Width = CSng(Me.BoxWidth.Value)
    End Sub

    Private Sub BoxDepth_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        box1.Depth = CSng(Me.BoxDepth.Value)
    End Sub

    Public Sub New()

        ' Llamada requerida por el Diseñador de Windows Forms.
        InitializeComponent()


    End Sub

    Private Sub Subdivisions_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The numeric value is converted to an integer, so a value of 3.6 becomes 4.
        box1.Subdivisions = CInt(Me.Subdivisions.Value)
    End Sub


    Private Sub TileTexture_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        box1.TextureTile = CSng(Me.TileTexture.Value)
    End Sub

End Class
