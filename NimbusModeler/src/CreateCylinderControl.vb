' Edits the shape settings of a cylinder held in the Cylinder property and picks an optional
' texture file for it. On load the control fits itself inside its parent, writes default shape
' values into that cylinder and only then wires the numeric boxes and checkbox, so each later
' change copies straight into the matching cylinder field. The texture buttons keep TextureToLoad
' and the file label in step, enabling DelImage only while a single file is chosen.
Imports Nimbus
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing

Public Class CreateCylinderControl
    Inherits NimbusBaseControl


    ''' <summary>
    ''' Empty when no texture is chosen; it is set only when LoadTexture_Click gets back exactly one
    ''' file.
    ''' </summary>
    Public TextureToLoad As String 'texture that will be loaded to the model

#Region "Properties"

    Private con1 As Cylinder
    'cylinder object
    Public Property Cylinder() As Cylinder
        Get
            Return con1
        End Get
        Set(ByVal Value As Cylinder)
            con1 = Value
        End Set
    End Property

#End Region

#Region "Form Load Event"

    Private Sub CreateCylinderControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Me.Parent Is Nothing Then

            ' Leaves a one-pixel margin on each side: a parent 200 wide gives a width of 198 at
            ' left 1.
            Me.Width = (Me.Parent.Width) - 2
            Me.Left = 1
            Me.Top = 1
        End If

        ' Writes directly into the held cylinder, so the Cylinder property must be assigned before
        ' the control loads.
        con1.Stacks = 20
        con1.Slices = 20
        con1.Radius1 = 1
        con1.Radius2 = 1
        con1.Length = 1
        con1.Open = False

        AddAppropiateHandlersFix()
    End Sub

    ''' <summary>
    ''' Handlers are attached here rather than with Handles, so value changes raised before Load
    ''' never reach the cylinder.
    ''' </summary>
    Private Sub AddAppropiateHandlersFix()
        AddHandler InnerRadius.ValueChanged, AddressOf InnerRadius_ValueChanged
        AddHandler NumericUpDown2.ValueChanged, AddressOf NumericUpDown2_ValueChanged
        AddHandler ConeHeight.ValueChanged, AddressOf ConeHeight_ValueChanged
        AddHandler Slices.ValueChanged, AddressOf Slices_ValueChanged
        AddHandler NumericUpDown1.ValueChanged, AddressOf NumericUpDown1_ValueChanged
        AddHandler CheckBox1.CheckedChanged, AddressOf CheckBox1_CheckedChanged
    End Sub

#End Region

    Private Sub LoadTexture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadTexture.Click
        Dim str() As String = Nothing

        str = Nothing
        TextureToLoad = "" 'texture erase if another texture will be loaded
        str = Assistant.LoadTexture("Load Texture File", "")
        If str Is Nothing Then
            Label5.Text = "File: "
            DelImage.Enabled = False
            Exit Sub
        Else
            ' Picking two or more files leaves TextureToLoad empty, so the label ends as plain
            ' "File: " and there is nothing to delete.
            If str.Length = 1 Then 'if only 1 texture is loaded from the dialog
                'then load it to the 3dobject
                TextureToLoad = str(0)
                DelImage.Enabled = True
            Else
                DelImage.Enabled = False
            End If
        End If
        Label5.Text = "File: " & TextureToLoad
    End Sub

    Private Sub DelImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelImage.Click
        TextureToLoad = "" 'erase the texture file
        Label5.Text = "File: "
        DelImage.Enabled = False
    End Sub

    Private Sub InnerRadius_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The up-down Value is a Decimal and is converted with CSng here; Slices and Stacks use
        ' CInt, which rounds to the nearest whole number.
        con1.Radius1 = CSng(Me.InnerRadius.Value)
    End Sub

    Private Sub NumericUpDown2_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        con1.Radius2 = CSng(Me.NumericUpDown2.Value)
    End Sub

    Private Sub ConeHeight_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        con1.Length = CSng(Me.ConeHeight.Value)
    End Sub

    Private Sub Slices_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        con1.Slices = CInt(Me.Slices.Value)
    End Sub

    Private Sub NumericUpDown1_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        con1.Stacks = CInt(Me.NumericUpDown1.Value)
    End Sub


    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        con1.Open = Me.CheckBox1.Checked
    End Sub
End Class
