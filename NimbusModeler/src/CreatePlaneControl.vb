Public Class CreatePlaneControl
    Inherits NimbusBaseControl

    'Plane object
    Public Plane1 As Nimbus.Quad = New Nimbus.Quad

    ''' <summary>
    ''' Handlers write to Plane1, so an instance assigned here gets all later edits.
    ''' </summary>
    Public Property Plane() As Nimbus.Quad
        Get
            Return Plane1
        End Get
        Set(ByVal value As Nimbus.Quad)
            Plane1 = value
        End Set
    End Property

    ''' <summary>
    ''' An empty string means no texture is chosen. It stays Nothing until Load Texture is first
    ''' clicked.
    ''' </summary>
    Public TextureToLoad As String

    Private Sub CreatePlaneControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not (Me.Parent Is Nothing) Then
            'Set control position to specific location on parent control
            Me.Width = Me.Parent.Width - 2
            Me.Left = 1
            Me.Top = 1
        End If

        'Assign defaults
        Plane1.Divisions = 1
        Plane1.Height = 1
        Plane1.Width = 1
        Plane1.Vertical = False
        Plane1.TextureTile = 1

        ' Handlers are attached only after the defaults are set, so the Value assignments made in
        ' InitializeComponent never reach Plane1. Calling this twice would attach each handler
        ' twice.
        AddAppropiateHandlersFix()
    End Sub

    Private Sub AddAppropiateHandlersFix()
        AddHandler Subdivisions.ValueChanged, AddressOf Subdivisions_ValueChanged
        AddHandler PlaneHeight.ValueChanged, AddressOf PlaneHeight_ValueChanged
        AddHandler PlaneWidth.ValueChanged, AddressOf PlaneWidth_ValueChanged
        AddHandler TileTexture.ValueChanged, AddressOf TileTexture_ValueChanged
        AddHandler VerticalPlane.CheckedChanged, AddressOf VerticalPlane_CheckedChanged
    End Sub

    'Change subdivisions
    Private Sub Subdivisions_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The spinner's minimum of 1 keeps Divisions at least 1.
        Plane1.Divisions = Subdivisions.Value
    End Sub

    'Change height of plane
    Private Sub PlaneHeight_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Height and Width are kept between 0.00001 and 1000 by the spinner limits.
        Plane1.Height = PlaneHeight.Value
    End Sub

    'Change width of plane
    Private Sub PlaneWidth_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Plane1.Width = PlaneWidth.Value
    End Sub

    'Change texture tile of plane
    Private Sub TileTexture_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Plane1.TextureTile = TileTexture.Value
    End Sub

    'Change vertical state of plane
    Private Sub VerticalPlane_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Plane1.Vertical = VerticalPlane.Checked
    End Sub

    'User wants to load a texture file
    Private Sub LoadTexture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadTexture.Click
        ' TextureToLoad is cleared first, so a cancelled or multi-file pick also drops any earlier
        ' texture choice.
        Dim sArray() As String = Nothing
        sArray = Nothing
        TextureToLoad = ""

        'Get filenames of texture/image files
        sArray = Assistant.LoadTexture("Load Texture File", "")

        'Check if any were returned
        If sArray Is Nothing Then
            'No filenames selected or an error occured, exit subroutine
            Label5.Text = "File: "
            DelImage.Enabled = False
            Exit Sub
        Else
            'Extract filenames from array sent from grab command
            If sArray.Length = 1 Then
                'Only one image file selected, so display and save it
                'Set current object instance details to the set image
                TextureToLoad = sArray(0)

                'Allow user to delete image file
                DelImage.Enabled = True
            Else
                'Too many images/texture files selected to process
                DelImage.Enabled = False
            End If
        End If

        ' When more than one file was picked, TextureToLoad is still empty here, so the label
        ' shows no file.
        Label5.Text = "File: " & TextureToLoad
    End Sub

    'Remove image
    Private Sub DelImage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DelImage.Click
        'Remove image from object and display
        TextureToLoad = ""
        Label5.Text = "File: "

        'Disable image deletion
        DelImage.Enabled = False
    End Sub
End Class
