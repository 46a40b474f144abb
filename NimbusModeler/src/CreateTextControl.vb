''' <summary>
''' A control that edits a text mesh and records one chosen texture file path. On load it fits
''' itself inside its parent and gives the mesh default depth, deviation and text. It then wires two
''' numeric controls and a text box so that each later edit is written straight into the mesh.
''' TextMesh1 must be assigned before Load, because Load dereferences it.
''' </summary>
Public Class CreateTextControl

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property TextMesh() As Nimbus.TextMesh
        Get
            Return TextMesh1
        End Get
        Set(ByVal value As Nimbus.TextMesh)
            TextMesh1 = value
        End Set
    End Property
    'the textureToload
    Public TextureToLoad As String
    'the textmesh to load
    Public TextMesh1 As Nimbus.TextMesh

    Private Sub AddAppropiateHandlersFix()
        ' The handlers are attached only after Load sets the defaults, so control values set
        ' before then do not overwrite the mesh.
        AddHandler InnerRadius.ValueChanged, AddressOf Me.InnerRadius_ValueChanged
        AddHandler ConeHeight.ValueChanged, AddressOf Me.ConeHeight_ValueChanged
        AddHandler TextBox1.TextChanged, AddressOf Me.TextBox1_TextChanged
    End Sub
    Private Sub CreateTextControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'init the textmesh
        If Not Me.Parent Is Nothing Then
            ' This leaves a one-pixel margin on each side of the parent.
            Me.Width = Me.Parent.Width - 2
            Me.Left = 1
            Me.Top = 1
        End If
        TextMesh1.Depth = 1.0F
        TextMesh1.Deviation = 0.5F
        TextMesh1.Text = "Your Text Here"
        AddAppropiateHandlersFix()
    End Sub

#Region "Button Handlers"
    'loads the texture
    Private Sub LoadTexture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadTexture.Click
        'reset the texture
        Dim filez() As String = Nothing
        filez = Nothing
        ' Clearing the path first means a cancelled or failed pick leaves no texture selected.
        TextureToLoad = ""
        filez = Assistant.LoadTexture("Load Texture File", "")
        If filez Is Nothing Then
            Me.Label5.Text = "File: "
            DelImage.Enabled = False
            Exit Sub
        End If
        ' Only a single returned file is accepted; a multi-file result leaves TextureToLoad empty
        ' and the label showing just "File: ".
        If filez.Length = 1 Then
            'set the texture as last
            TextureToLoad = filez(0)
            DelImage.Enabled = True
        Else
            DelImage.Enabled = False
        End If
        Me.Label5.Text = "File: " & TextureToLoad
    End Sub
    'unloads the texture
    Private Sub DelImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelImage.Click
        TextureToLoad = ""
        Me.Label5.Text = "File: "
        DelImage.Enabled = False
    End Sub
#End Region

#Region "Update Text Mesh"
    Private Sub InnerRadius_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The InnerRadius control drives Deviation, and ConeHeight drives Depth, each converted to
        ' Single.
        TextMesh1.Deviation = Convert.ToSingle(InnerRadius.Value)
    End Sub
    Private Sub ConeHeight_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        TextMesh1.Depth = Convert.ToSingle(ConeHeight.Value)
    End Sub
    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        TextMesh1.Text = TextBox1.Text
    End Sub
#End Region

End Class
