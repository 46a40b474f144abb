Imports Nimbus

Partial Public Class MainForm

    ''' <summary>
    ''' Joined to the viewer's OnCreate in InitializeCore: the engine's Core has its device. Builds
    ''' what MainForm records and draws with (the undo list, the store of edit-mode render states,
    ''' the selection label and rectangle, the message box symbols, the transformation assistants
    ''' and the orientation indicator), then the first scene the way New Scene makes one.
    ''' ViewerOnCoreLost builds the same helpers again after a lost device.
    ''' </summary>
    Private Sub Core_OnCreate()
        ChangesList = New Changes
        RenderEditModeAssistant = New EditModeAssistant
        UIMessageBox.InitializeMessageBoxMesh()
        BuildSelectionHelpers()

        ' The orientation indicator that AfterRender draws: the world's X, Y and Z axes in red,
        ' green and blue, and a small sphere where they meet.
        OrientationLine = New Nimbus.FVFPositionColored() { _
            New Nimbus.FVFPositionColored(New Nimbus.Vector3(0, 0, 0), Color.Red), New Nimbus.FVFPositionColored(New Nimbus.Vector3(3, 0, 0), Color.Red), _
            New Nimbus.FVFPositionColored(New Nimbus.Vector3(0, 0, 0), Color.Green), New Nimbus.FVFPositionColored(New Nimbus.Vector3(0, 3, 0), Color.Green), _
            New Nimbus.FVFPositionColored(New Nimbus.Vector3(0, 0, 0), Color.Blue), New Nimbus.FVFPositionColored(New Nimbus.Vector3(0, 0, 3), Color.Blue)}
        Dim Ball As New Nimbus.Sphere
        Ball.Radius = 0.3F
        Ball.Slices = 12
        Ball.Stacks = 12
        Ball.Color = Color.White
        OrientationGeometry = New Nimbus.Geometry
        OrientationGeometry.Create(Ball)

        ' New Scene replaces the scene it finds, so it is given an empty one to replace.
        NimbusScene = New MyScene(UIRender.Core)
        NewSceneToolStripMenuItem_Click(Me, EventArgs.Empty)
    End Sub

End Class
