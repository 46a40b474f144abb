Public Class CreateTorusControl : Inherits NimbusBaseControl
    ''' <summary>
    ''' Holds the chosen texture path, and is empty when there is none. It is set only when exactly
    ''' one file is picked, and cleared by DelImage_Click and at the start of every load attempt.
    ''' </summary>
    Public TextureToLoad As String

    Public Property Torus() As Nimbus.Torus
        Get
            Return torus1
        End Get
        Private Set(ByVal value As Nimbus.Torus)
            torus1 = value
        End Set
    End Property
    ''' <summary>
    ''' Backing field for Torus. Load copies the starting control values into it, and the
    ''' ValueChanged handlers keep it in step afterwards.
    ''' </summary>
    Private torus1 As Nimbus.Torus
    ''' <summary>
    ''' Wires the handlers in code, after Load has copied the initial values. Calling this a second
    ''' time would attach every handler twice.
    ''' </summary>
    Private Sub AddAppropiateHandlersFix()
        AddHandler InnerRadius.ValueChanged, AddressOf InnerRadius_ValueChanged
        AddHandler ConeHeight.ValueChanged, AddressOf ConeHeight_ValueChanged
        AddHandler Slices.ValueChanged, AddressOf Slices_ValueChanged
        AddHandler NumericUpDown1.ValueChanged, AddressOf NumericUpDown1_ValueChanged
    End Sub
    Private Sub CreateTorusControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Me.Parent IsNot Nothing Then
            Me.Width = Me.Parent.Width - 2
            Me.Left = 1 'so there are no side lines around.
            Me.Top = 1
        End If
        torus1.InnerRadius = InnerRadius.Value
        ' ConeHeight supplies the outer radius, NumericUpDown1 the rings and Slices the sides.
        torus1.OuterRadius = ConeHeight.Value
        torus1.Rings = NumericUpDown1.Value
        torus1.Sides = Slices.Value
        AddAppropiateHandlersFix()
    End Sub

    Private Sub LoadTexture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadTexture.Click
        Dim fileNames() As String = Nothing
        fileNames = Nothing
        Me.TextureToLoad = "" 'Resets the value, just in case.
        fileNames = Assistant.LoadTexture("Load Texture File", "")

        ' Nothing is taken as a cancelled dialog. TextureToLoad stays empty because it was cleared
        ' above.
        If fileNames Is Nothing Then
            Label5.Text = "File: "
            DelImage.Enabled = False
            Exit Sub
        End If

        ' When several files are chosen, TextureToLoad stays empty and the label shows no file
        ' name.
        If fileNames.Length = 1 Then
            TextureToLoad = fileNames(0)
            DelImage.Enabled = True
        Else
            DelImage.Enabled = False
        End If
        Label5.Text = "File: " & Me.TextureToLoad

    End Sub

    Private Sub DelImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelImage.Click
        Me.TextureToLoad = ""
        Label5.Text = "File: "
        DelImage.Enabled = False
    End Sub

    Private Sub InnerRadius_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Keeps the inner radius 0.001 below the outer one, so with ConeHeight at 2, an inner
        ' value of 2 becomes 1.999. If that assignment throws, ConeHeight is raised instead. The
        ' assignment re-raises this event, and that call takes the Else branch.
        If InnerRadius.Value >= ConeHeight.Value Then
            Try
                InnerRadius.Value = ConeHeight.Value - 0.001D
            Catch ex As Exception
                ConeHeight.Value = InnerRadius.Value + 0.001D
            End Try
            torus1.InnerRadius = InnerRadius.Value
        Else
            torus1.InnerRadius = InnerRadius.Value
        End If
    End Sub

    Private Sub ConeHeight_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Mirror of InnerRadius_ValueChanged: the outer radius is pushed 0.001 above the inner
        ' one, and the inner radius is lowered if that assignment throws.
        If ConeHeight.Value <= InnerRadius.Value Then
            Try
                ConeHeight.Value = InnerRadius.Value + 0.001D
            Catch ex As Exception
                InnerRadius.Value = ConeHeight.Value - 0.001D
            End Try
            torus1.OuterRadius = ConeHeight.Value
        Else
            torus1.OuterRadius = ConeHeight.Value
        End If
    End Sub

    Private Sub Slices_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        torus1.Sides = Slices.Value
    End Sub

    Private Sub NumericUpDown1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        torus1.Rings = NumericUpDown1.Value
    End Sub

End Class
