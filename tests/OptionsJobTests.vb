Imports Xunit
Imports Nimbus
Imports NimbusModeler

''' <summary>
''' Tools > Options edits the stored settings; MainForm keeps and applies them on OK and
''' reloads the stored ones on Cancel.
''' </summary>
Public Class OptionsJobTests

    ' Opens Tools > Options through MainForm's item, edits one setting in the window as its grid does, and closes it with Button.
    Private Shared Sub EditOptions(ByVal Main As MainForm, ByVal NormalizeNormals As Boolean, ByVal Press As Func(Of OptionsForm, Button))
        Dim Watch As New Timer With {.Interval = 50}
        AddHandler Watch.Tick, Sub()
                                   For Each Window As OptionsForm In Application.OpenForms.OfType(Of OptionsForm)().ToList()
                                       Watch.Stop()
                                       Assert.Same(NimbusModeler.My.Settings, Window.SettingsGrid.SelectedObject)
                                       NimbusModeler.My.Settings.NormalizeNormals = NormalizeNormals
                                       Press(Window).PerformClick()
                                   Next
                               End Sub
        Watch.Start()
        Try
            Main.OptionsToolStripMenuItem.PerformClick()
        Finally
            Watch.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub OptionsKeepTheirEditsOnOKAndReloadThemOnCancel()
        Dim Main As MainForm = StartModeler()
        Dim Stored As Boolean = NimbusModeler.My.Settings.NormalizeNormals

        EditOptions(Main, Not Stored, Function(Window) Window.OK_Button)
        Assert.Equal(Not Stored, UIRender.Core.NormalizeNormals)
        Assert.False(RestartNimbus)

        EditOptions(Main, Stored, Function(Window) Window.Cancel_Button)
        Assert.Equal(Not Stored, NimbusModeler.My.Settings.NormalizeNormals)
        Assert.Equal(Not Stored, UIRender.Core.NormalizeNormals)
    End Sub
End Class
