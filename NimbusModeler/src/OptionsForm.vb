''' <summary>
''' Tools > Options: the back buffer sizes the device reported at start (Globals.SupportedScreens)
''' and the stored settings. MainForm saves them on OK and reloads them otherwise; a change that the
''' device only takes at start sets RestartNimbus.
''' </summary>
Public Class OptionsForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents ScreenSize As New ComboBox
    Friend WithEvents SettingsGrid As New PropertyGrid
    Friend WithEvents OK_Button As New Button
    Friend WithEvents Cancel_Button As New Button

    ' Read once when the Core starts (MainForm.Initialization.vb Initialize, MainForm.FormEventsAndNewScene.vb Core_ScreenSelected).
    Private Shared ReadOnly StartSettings() As String = {"CoreType", "UseStencilBuffer", "FloatingPoint", "UseFullSceneAntialiasing", "MultipleWindows", "UseWindowVisualStiles", "BackBufferWidth", "BackBufferHeight"}
    Private StartSettingChanged As Boolean

    Public Sub New()
        Text = "Options"
        ClientSize = New Size(420, 500)
        StartPosition = FormStartPosition.CenterParent
        ScreenSize.DropDownStyle = ComboBoxStyle.DropDownList
        ScreenSize.Items.AddRange(Globals.SupportedScreens.ToArray())
        If Globals.SelectedScreenIndex = -1 AndAlso Not String.IsNullOrEmpty(Globals.selectedscreen_name) Then ScreenSize.Items.Add(Globals.selectedscreen_name)
        ScreenSize.SelectedIndex = If(Globals.SelectedScreenIndex = -1, ScreenSize.Items.Count - 1, Globals.SelectedScreenIndex)
        ScreenSize.SetBounds(8, 8, 404, 21)
        SettingsGrid.SetBounds(8, 37, 404, 420)
        SettingsGrid.SelectedObject = My.Settings
        OK_Button.Text = "OK"
        OK_Button.SetBounds(256, 467, 75, 23)
        Cancel_Button.Text = "Cancel"
        Cancel_Button.SetBounds(337, 467, 75, 23)
        Cancel_Button.DialogResult = DialogResult.Cancel
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        Controls.AddRange(New Control() {ScreenSize, SettingsGrid, OK_Button, Cancel_Button})
    End Sub

    Private Sub ScreenSize_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ScreenSize.SelectedIndexChanged
        ' The entry kept by name (no index) is the size already in use.
        If ScreenSize.SelectedIndex < 0 OrElse ScreenSize.SelectedIndex >= Globals.OriginalScreenSize.Length Then Exit Sub
        If ScreenSize.SelectedIndex = Globals.SelectedScreenIndex Then Exit Sub
        My.Settings.BackBufferWidth = Globals.OriginalScreenSize(ScreenSize.SelectedIndex).Width
        My.Settings.BackBufferHeight = Globals.OriginalScreenSize(ScreenSize.SelectedIndex).Height
        StartSettingChanged = True
    End Sub

    Private Sub SettingsGrid_PropertyValueChanged(ByVal s As Object, ByVal e As PropertyValueChangedEventArgs) Handles SettingsGrid.PropertyValueChanged
        If Array.IndexOf(StartSettings, e.ChangedItem.PropertyDescriptor.Name) >= 0 Then StartSettingChanged = True
    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        RestartNimbus = StartSettingChanged
        DialogResult = DialogResult.OK
    End Sub
End Class
