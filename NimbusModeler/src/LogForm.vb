''' <summary>
''' A small window that lists messages for the user, such as an effect's compile errors or the
''' problems found in an imported mesh. AddText appends a line; the user reads and closes it.
''' </summary>
Public Class LogForm
    Inherits System.Windows.Forms.Form

    Private LogText As New TextBox

    Public Sub New()
        MyBase.New()
        Me.Text = "Log"
        Me.Size = New Size(480, 260)
        LogText.Multiline = True
        LogText.ReadOnly = True
        LogText.ScrollBars = ScrollBars.Both
        LogText.WordWrap = True
        LogText.Dock = DockStyle.Fill
        Me.Controls.Add(LogText)
    End Sub

    ''' <summary>
    ''' Appends Text as a new line of the log.
    ''' </summary>
    Public Sub AddText(ByVal Text As String)
        If LogText.TextLength > 0 Then LogText.AppendText(Environment.NewLine)
        LogText.AppendText(Text)
    End Sub

End Class
