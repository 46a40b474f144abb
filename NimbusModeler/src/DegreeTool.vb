''' <summary>
''' The Degree/Radian Converter of the Tools menu: typing an angle in either box shows it in the
''' other unit.
''' </summary>
Public Class DegreeTool
    Inherits System.Windows.Forms.Form

    Private WithEvents DegreesBox As New TextBox
    Private WithEvents RadiansBox As New TextBox
    Private Converting As Boolean

    Public Sub New()
        MyBase.New()
        Me.Text = "Degree/Radian Converter"
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.ClientSize = New Size(230, 66)
        Dim DegreesLabel As New Label
        DegreesLabel.Text = "Degrees"
        DegreesLabel.Location = New Point(8, 11)
        DegreesLabel.AutoSize = True
        Dim RadiansLabel As New Label
        RadiansLabel.Text = "Radians"
        RadiansLabel.Location = New Point(8, 39)
        RadiansLabel.AutoSize = True
        DegreesBox.Location = New Point(70, 8)
        DegreesBox.Width = 150
        RadiansBox.Location = New Point(70, 36)
        RadiansBox.Width = 150
        Me.Controls.AddRange(New Control() {DegreesLabel, DegreesBox, RadiansLabel, RadiansBox})
    End Sub

    Private Sub DegreesBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DegreesBox.TextChanged
        Convert(DegreesBox, RadiansBox, Math.PI / 180)
    End Sub

    Private Sub RadiansBox_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles RadiansBox.TextChanged
        Convert(RadiansBox, DegreesBox, 180 / Math.PI)
    End Sub

    ' Writes From's angle times Factor into Into; text that is no number leaves Into as it is.
    Private Sub Convert(ByVal From As TextBox, ByVal Into As TextBox, ByVal Factor As Double)
        If Converting Then Exit Sub
        Dim Angle As Double
        If Not Double.TryParse(From.Text, Angle) Then Exit Sub
        Converting = True
        Into.Text = (Angle * Factor).ToString()
        Converting = False
    End Sub

End Class
