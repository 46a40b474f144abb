''' <summary>
''' Holds application-wide state shared across forms: the main form, the scene, the screen list and
''' its selection, the selected bone and container, and the current special action and vertex
''' editing mode. RestartNimbusApplication shows a small translucent notice in the top-left corner,
''' saves the scene through MainForm, closes it and restarts the application, so MainForm must be
''' assigned before it is called.
''' </summary>
Module Globals
    Public MultisampleInfo As Nimbus.MultiSampleInfo
    Public RestartNimbus As Boolean
    Public MainForm As MainForm

    Public NimbusScene As MyScene

    Public SelectedContainer As Integer

    Public SupportedScreens As New List(Of String)
    Public SelectedScreenIndex As Integer

    Public selectedBoneName As String = ""
    Public selectedscreen_name As String

    Public OriginalScreenSize As Nimbus.SupportedScreens.ScreensSizes()

    Public Enum SpecialAction
        None
        MovingBone
        linkbonesTOselected
    End Enum
    Public Action As SpecialAction = SpecialAction.None

    Public Enum EditingMode
        None
        Vertices
    End Enum

    Public EditMode As EditingMode = EditingMode.None

    Public Sub RestartNimbusApplication()

        Dim restartform As New Form
        Dim RestartLable As New Label
        ' The division yields a Double that is rounded on assignment, giving a notice one tenth as
        ' tall and one eighth as wide as the working area.
        restartform.Height = My.Computer.Screen.WorkingArea.Height / 10
        restartform.Width = My.Computer.Screen.WorkingArea.Width / 8
        restartform.ShowInTaskbar = False
        restartform.ShowIcon = False
        restartform.ControlBox = False
        restartform.FormBorderStyle = FormBorderStyle.FixedToolWindow
        restartform.Opacity = 0.7
        restartform.StartPosition = FormStartPosition.Manual
        restartform.Left = 2
        restartform.Top = 2
        RestartLable.Text = "Nimbus is Restarting..."
        RestartLable.Left = (restartform.Width - RestartLable.Width) / 2
        RestartLable.Top = (restartform.Height - RestartLable.Height) / 2
        restartform.Controls.Add(RestartLable)

        ' The scene is saved while MainForm is still open, before Close and Restart tear the
        ' application down.
        MainForm.SaveScene()

        ' The notice is shown before the main form closes, so it stays visible while the restart
        ' is under way.
        restartform.Show()
        MainForm.Close()
        Application.Restart()
    End Sub

End Module
