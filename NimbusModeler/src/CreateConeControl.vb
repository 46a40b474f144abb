''' <summary>
''' Edits the settings of a Nimbus.Cylinder shaped as a cone, and records one texture file path. On
''' load it sizes itself to its parent, writes default geometry into con1, then attaches
''' ValueChanged handlers so each spin box copies its value into the matching con1 field. The
''' texture button accepts only a single chosen file, and the delete button clears it. Callers read
''' the shape through Cone and the path through TextureToLoad.
''' </summary>
Public Class CreateConeControl
    Inherits NimbusBaseControl

    Public TextureToLoad As String

    Private con1 As Nimbus.Cylinder

    Public Property Cone() As Nimbus.Cylinder
        Get
            Return con1
        End Get
        Set(ByVal Value As Nimbus.Cylinder)
        End Set
    End Property

    Private Sub CreateConeControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Me.Parent IsNot Nothing Then
            ' Fills the parent's width less a one-pixel margin on each side, matching Left = 1.
            Me.Width = Me.Parent.Width - 2
            Me.Left = 1
            Me.Top = 1
        End If


        ' A zero Radius2 against a Radius1 of 1 narrows one end to a point, which makes the
        ' cylinder a cone.
        con1.Radius2 = 0
        con1.Radius1 = 1.0!
        con1.Length = 1.0!
        con1.Open = False
        con1.Slices = 20
        con1.Stacks = 20
        ' Handlers are attached only after the defaults are written, so spin boxes change con1
        ' only on later edits; their starting values are never copied in.
        AddAppropiateHandlersFix()
    End Sub
    Private Sub AddAppropiateHandlersFix()
        AddHandler Me.NumericUpDown1.ValueChanged, AddressOf NumericUpDown1_ValueChanged
        AddHandler Me.Slices.ValueChanged, AddressOf Slices_ValueChanged
        AddHandler Me.ConeHeight.ValueChanged, AddressOf ConeHeight_ValueChanged
        AddHandler Me.InnerRadius.ValueChanged, AddressOf InnerRadius_ValueChanged
    End Sub
    Private Sub LoadTexture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadTexture.Click
        Dim FilenameArray() As String = Nothing

        FilenameArray = Nothing
        TextureToLoad = ""
        FilenameArray = Assistant.LoadTexture("Load Texture File", "")

        ' Nothing clears the label and disables deletion, leaving TextureToLoad empty.
        If FilenameArray Is Nothing Then
            Label5.Text = "File: "
            DelImage.Enabled = False
            Exit Sub
        End If

        ' An empty or multi-file array leaves TextureToLoad empty, so the label reads just "File:
        ' ".
        If FilenameArray.Length = 1 Then
            TextureToLoad = FilenameArray(0)
            DelImage.Enabled = True
        Else
            DelImage.Enabled = False
        End If

        Label5.Text = "File: " + TextureToLoad

    End Sub
    ''' <summary>
    ''' Returns the control to the same state as an empty texture pick.
    ''' </summary>
    Private Sub DelImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelImage.Click
        TextureToLoad = ""
        Label5.Text = "File: "
        DelImage.Enabled = False
    End Sub
    Private Sub InnerRadius_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        con1.Radius1 = System.Convert.ToSingle(InnerRadius.Value)
    End Sub
    Private Sub ConeHeight_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        con1.Length = System.Convert.ToSingle(ConeHeight.Value)
    End Sub
    Private Sub Slices_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' ToInt32 rounds a fractional Decimal to the nearest integer, ties to even, so 20.5
        ' becomes 20.
        con1.Slices = System.Convert.ToInt32(Slices.Value)
    End Sub
    ''' <summary>
    ''' NumericUpDown1 is the control that drives Stacks.
    ''' </summary>
    Private Sub NumericUpDown1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        con1.Stacks = System.Convert.ToInt32(NumericUpDown1.Value)
    End Sub
End Class
