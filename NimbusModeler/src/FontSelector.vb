''' <summary>
''' The font panel that the creation panel shows for 3D text: a list of the installed font families
''' and a size. SelectedFont is the font they make, which MainForm hands to the new text mesh.
''' </summary>
Public Class FontSelector
    Inherits NimbusBaseControl

    Private WithEvents FontList As New ListBox
    Private WithEvents FontSize As New NumericUpDown
    Private SelectedFont1 As Font = New Font(FontFamily.GenericSansSerif, 8.0F)

    Public Sub New()
        MyBase.New()
        FontList.Location = New Point(4, 20)
        FontList.Size = New Size(197, 130)
        FontList.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        For Each Family As FontFamily In FontFamily.Families
            FontList.Items.Add(Family.Name)
        Next
        Dim SizeLabel As New Label
        SizeLabel.Text = "Size"
        SizeLabel.AutoSize = True
        SizeLabel.Location = New Point(4, 157)
        FontSize.Minimum = 1
        FontSize.Maximum = 200
        FontSize.DecimalPlaces = 2
        FontSize.Location = New Point(40, 155)
        FontSize.Width = 60
        Me.Controls.AddRange(New Control() {FontList, SizeLabel, FontSize})
        Me.Size = New Size(205, 182)
        ShowFont()
    End Sub

    Public Property FontListBackColor() As Color
        Get
            Return FontList.BackColor
        End Get
        Set(ByVal value As Color)
            FontList.BackColor = value
        End Set
    End Property

    Public Property FontListForeColor() As Color
        Get
            Return FontList.ForeColor
        End Get
        Set(ByVal value As Color)
            FontList.ForeColor = value
        End Set
    End Property

    Public Property SelectedFont() As Font
        Get
            Return SelectedFont1
        End Get
        Set(ByVal value As Font)
            SelectedFont1 = value
            ShowFont()
        End Set
    End Property

    ' Puts the selected font's family and size into the list and the size box.
    Private Sub ShowFont()
        If SelectedFont1 Is Nothing Then Exit Sub
        FontList.SelectedItem = SelectedFont1.FontFamily.Name
        FontSize.Value = Math.Max(FontSize.Minimum, Math.Min(FontSize.Maximum, CDec(SelectedFont1.Size)))
    End Sub

    ' A change of family or size makes a new font in the selected font's style and unit.
    Private Sub FontChanged_(ByVal sender As Object, ByVal e As EventArgs) Handles FontList.SelectedIndexChanged, FontSize.ValueChanged
        If FontList.SelectedItem Is Nothing OrElse SelectedFont1 Is Nothing Then Exit Sub
        If CStr(FontList.SelectedItem) = SelectedFont1.FontFamily.Name AndAlso CSng(FontSize.Value) = SelectedFont1.Size Then Exit Sub
        SelectedFont1 = New Font(CStr(FontList.SelectedItem), CSng(FontSize.Value), SelectedFont1.Style, SelectedFont1.Unit)
    End Sub

End Class
