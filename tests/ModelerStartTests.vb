Imports Xunit
Imports Nimbus

''' <summary>
''' The modeler's start: MainForm with its menus, scene tree and creation panel, on the engine's Core.
''' </summary>
Public Class ModelerStartTests
    <Fact>
    Public Sub ModelerStartsToItsMainWindowWithTheEngineRunning()
        Dim Main As NimbusModeler.MainForm = StartModeler()
        Assert.True(Main.Visible)
        Assert.True(UIRender.Core.Initialized)
        Assert.NotNull(NimbusModeler.Globals.NimbusScene)
        Assert.True(Main.MainMenuStrip.Items.Count >= 5)
        Assert.True(NimbusModeler.Globals.NimbusScene.CameraCount > 0)
    End Sub
End Class
