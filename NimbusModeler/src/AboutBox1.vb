''' <summary>
''' Help > About: the program's title, version, copyright and description, as the assembly's
''' information gives them, and an OK button that closes the box.
''' </summary>
Public Class AboutBox1
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()
        Me.Text = "About " & My.Application.Info.Title
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(360, 150)
        Dim Info As New Label
        Info.Location = New Point(12, 12)
        Info.Size = New Size(336, 96)
        Info.Text = My.Application.Info.ProductName & vbCrLf & _
            String.Format("Version {0}", My.Application.Info.Version.ToString) & vbCrLf & _
            My.Application.Info.Copyright & vbCrLf & vbCrLf & _
            My.Application.Info.Description
        Dim OKButton As New Button
        OKButton.Text = "OK"
        OKButton.Location = New Point(273, 116)
        OKButton.DialogResult = DialogResult.OK
        AddHandler OKButton.Click, Sub(sender As Object, e As EventArgs) Me.Close()
        Me.AcceptButton = OKButton
        Me.CancelButton = OKButton
        Me.Controls.AddRange(New Control() {Info, OKButton})
    End Sub

End Class
