''' <summary>
''' A small modal dialog that asks for one value, such as an animation channel's name or a time
''' offset. ShowInputBoxModal shows Value in the box and, on OK, hands the typed text back in it.
''' With AllowText False and NumbersOnly True, only a number is accepted.
''' </summary>
Public Class TextInputBox
    Inherits System.Windows.Forms.Form

    Private ValueBox As New TextBox
    Private NumbersOnly As Boolean

    Private Sub New(ByVal Prompt As String, ByVal Value As String, ByVal OKText As String, ByVal CancelText As String, ByVal NumbersOnly As Boolean)
        MyBase.New()
        Me.NumbersOnly = NumbersOnly
        Me.Text = Prompt
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(280, 80)
        Dim PromptLabel As New Label
        PromptLabel.Text = Prompt
        PromptLabel.AutoSize = True
        PromptLabel.Location = New Point(8, 8)
        ValueBox.Text = Value
        ValueBox.Location = New Point(8, 26)
        ValueBox.Width = 264
        Dim OKButton As New Button
        OKButton.Text = OKText
        OKButton.Location = New Point(116, 52)
        OKButton.DialogResult = DialogResult.OK
        Dim CancelButton1 As New Button
        CancelButton1.Text = CancelText
        CancelButton1.Location = New Point(197, 52)
        CancelButton1.DialogResult = DialogResult.Cancel
        Me.AcceptButton = OKButton
        Me.CancelButton = CancelButton1
        Me.Controls.AddRange(New Control() {PromptLabel, ValueBox, OKButton, CancelButton1})
        AddHandler Me.FormClosing, AddressOf CheckValue
    End Sub

    ' A number box keeps the dialog open on OK until the text is a number.
    Private Sub CheckValue(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        Dim Number As Double
        If NumbersOnly AndAlso Me.DialogResult = DialogResult.OK AndAlso Not Double.TryParse(ValueBox.Text, Number) Then
            e.Cancel = True
            ValueBox.SelectAll()
            ValueBox.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Asks for a value over Owner. Value goes in as the box's text and comes back as what was
    ''' typed when the user chose OK; Cancel leaves it as it was.
    ''' </summary>
    Public Shared Function ShowInputBoxModal(ByVal Owner As IWin32Window, ByVal Prompt As String, ByRef Value As String, ByVal OKText As String, ByVal CancelText As String, ByVal AllowText As Boolean, ByVal NumbersOnly As Boolean) As DialogResult
        Using Box As New TextInputBox(Prompt, Value, OKText, CancelText, NumbersOnly AndAlso Not AllowText)
            Dim Result As DialogResult = Box.ShowDialog(Owner)
            If Result = DialogResult.OK Then Value = Box.ValueBox.Text
            Return Result
        End Using
    End Function

End Class
