''' <summary>
''' Dialog that picks an output video size and a time length. On load it fills a list of preset
''' sizes, and SelectedVideoSize indexes that list by ComboBox1's SelectedIndex, so the list order
''' must match the combo box items. When custom size is chosen, the width and height spinners give
''' the size instead. The two radio-button handlers switch which of these controls are enabled.
''' </summary>
Public Class VideoOptions
    Private SIZES As New ObjectModel.Collection(Of Size)


    Private Sub VideoOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Clearing first keeps the presets from doubling if Load runs again on the same form
        ' instance.
        SIZES.Clear()
        SIZES.Add(New Size(320, 240))
        SIZES.Add(New Size(640, 480))
        SIZES.Add(New Size(720, 480))
        SIZES.Add(New Size(720, 576))

        SIZES.Add(New Size(800, 600))
        SIZES.Add(New Size(1024, 768))
        SIZES.Add(New Size(1152, 864))
        SIZES.Add(New Size(1280, 720))
        SIZES.Add(New Size(1280, 768))
        SIZES.Add(New Size(1280, 800))
        SIZES.Add(New Size(1280, 960))
        SIZES.Add(New Size(1280, 1024))
        SIZES.Add(New Size(1360, 768))
        SIZES.Add(New Size(1440, 900))
        SIZES.Add(New Size(1680, 1050))

    End Sub


    Public ReadOnly Property SelectedVideoSize() As Size
        Get
            If RegularSize.Checked Then
                If SIZES Is Nothing Then Return Nothing
                If ComboBox1 Is Nothing Then Return Nothing
                ' Typed text that names no item leaves SelectedIndex at -1; 1024x768 is then used.
                If ComboBox1.SelectedIndex < 0 Then Return New Size(1024, 768)
                Return SIZES.Item(ComboBox1.SelectedIndex)
            Else
                ' The spinner values are Decimal and are rounded to Integer for Size, so 640.5
                ' becomes 640 under banker's rounding.
                Return New Size(Me.SizeWidth.Value, Me.SizeHeight.Value)
            End If

        End Get
    End Property

    Public ReadOnly Property SelectedTimeLength() As Single
        Get
            If NumericUpDown1 Is Nothing Then Return -1
            If CheckBox1 Is Nothing Then Return -1
            ' A value of -1 means no fixed length, whether because CheckBox1 is checked or the
            ' controls are missing, so callers must treat negatives that way.
            If CheckBox1.Checked Then Return -1
            Return Convert.ToSingle(NumericUpDown1.Value)
        End Get
    End Property


    Private Sub RegularSize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegularSize.Click
        If RegularSize.Checked Then
            SizeHeight.Enabled = False
            SizeWidth.Enabled = False
            ComboBox1.Enabled = True
        Else
            SizeHeight.Enabled = True
            SizeWidth.Enabled = True
            ComboBox1.Enabled = False
        End If
    End Sub

    Private Sub CustomSize_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CustomSize.CheckedChanged
        If CustomSize.Checked Then
            SizeHeight.Enabled = True
            SizeWidth.Enabled = True
            ComboBox1.Enabled = False
        Else
            SizeHeight.Enabled = False
            SizeWidth.Enabled = False
            ComboBox1.Enabled = True
        End If
    End Sub
End Class
