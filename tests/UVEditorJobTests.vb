Imports Xunit
Imports Nimbus
Imports NimbusModeler

''' <summary>
''' The UV editor that a geometry's Edit/View UV opens, its points boxed and dragged with the
''' mouse in the editor's viewport, as the user does it.
''' </summary>
Public Class UVEditorJobTests

    ' Raises one of a control's protected input events (OnMouseDown, OnMouseMove...) as Windows would.
    Private Shared Sub Raise(ByVal Target As Control, ByVal OnEvent As String, ByVal X As Integer, ByVal Y As Integer, ByVal Button As MouseButtons)
        TestHost.Raise(Target, OnEvent, New MouseEventArgs(Button, 1, X, Y, 0))
    End Sub

    Private Shared Function Vertices(ByVal G As Geometry) As FVFPositionNormalTextured()
        Dim V() As FVFPositionNormalTextured = Nothing
        G.GetVertices(V)
        Return V
    End Function

    ' A box from the creation panel's Box tool, chosen in the scene tree.
    Private Shared Function NewBox(ByVal Main As MainForm) As Geometry
        Main.CreationType = CreationType.Box
        Main.CreateBoxControl.Visible = True
        Main.AddNewObject(200, 200)
        Dim Geometries As TreeNode = Main.SelectedObjectTree.Nodes("Geometries")
        Main.SelectedObjectTree.SelectedNode = Geometries.Nodes(Geometries.Nodes.Count - 1)
        Return Globals.NimbusScene.Geometry(Globals.NimbusScene.SelectedObject)
    End Function

    ' Edit/View UV opened from the main window; Work runs in the shown editor, on its viewport with the selection
    ' tool chosen, and the editor is closed after it.
    Private Shared Sub InTheEditor(ByVal Main As MainForm, ByVal Work As Action(Of UVEditor, Control))
        Dim Watch As New Timer With {.Interval = 100}
        AddHandler Watch.Tick, Sub()
                                   Dim Editor As UVEditor = Application.OpenForms.OfType(Of UVEditor)().FirstOrDefault(Function(F) F.Visible)
                                   If Editor Is Nothing Then Return
                                   Watch.Stop()
                                   Try
                                       Editor.PaintAll()
                                       Editor.Selector.Checked = True
                                       Work(Editor, Editor.RenderTarget)
                                   Finally
                                       Editor.Close()
                                   End Try
                               End Sub
        Watch.Start()
        Main.EditViewUVToolStripMenuItem.PerformClick()
        Watch.Dispose()
    End Sub

    <Fact>
    Public Sub PointsBoxedAndDraggedInTheEditorMoveTheGeometrysTextureCoordinates()
        Dim Main As MainForm = StartModeler()
        Dim G As Geometry = NewBox(Main)
        Dim Before() As FVFPositionNormalTextured = Vertices(G)

        Dim Picked As String = Nothing
        InTheEditor(Main, Sub(Editor, Panel)
                              ' The selection tool boxes the whole viewport, twice: the second box gives the
                              ' first one's points back their material colour...
                              For Box As Integer = 1 To 2
                                  Raise(Panel, "OnMouseDown", 0, 0, MouseButtons.Left)
                                  Raise(Panel, "OnMouseMove", Panel.Width - 1, Panel.Height - 1, MouseButtons.Left)
                                  Raise(Panel, "OnMouseUp", Panel.Width - 1, Panel.Height - 1, MouseButtons.Left)
                              Next
                              Picked = Editor.Label2.Text
                              ' ...and the move tool drags what it picked 100 pixels to the right.
                              Editor.Translate.Checked = True
                              Raise(Panel, "OnMouseMove", 100, 100, MouseButtons.None)
                              Raise(Panel, "OnMouseMove", 200, 100, MouseButtons.Left)
                              Raise(Panel, "OnMouseUp", 200, 100, MouseButtons.Left)
                          End Sub)
        ' The closed editor hands input back to the main window.
        Assert.True(Main.Enabled)

        Assert.Equal(Before.Length & "  Vertices Selected", Picked)
        Dim After() As FVFPositionNormalTextured = Vertices(G)
        Dim Shift As Single = After(0).Tu - Before(0).Tu
        Assert.True(Shift > 0.05F)
        For i As Integer = 0 To Before.Length - 1
            Assert.Equal(Before(i).Tu + Shift, After(i).Tu, 4)
            Assert.Equal(Before(i).Tv, After(i).Tv, 4)
        Next
    End Sub

    <Fact>
    Public Sub ABoxDraggedUpAndLeftInTwoStepsPicksThePointsItSpans()
        Dim Main As MainForm = StartModeler()
        Dim Count As Integer = NewBox(Main).NumberOfVertices

        Dim Picked As String = Nothing
        InTheEditor(Main, Sub(Editor, Panel)
                              ' From the bottom right corner to the top left one, through the middle.
                              Raise(Panel, "OnMouseDown", Panel.Width - 1, Panel.Height - 1, MouseButtons.Left)
                              Raise(Panel, "OnMouseMove", Panel.Width \ 2, Panel.Height \ 2, MouseButtons.Left)
                              Raise(Panel, "OnMouseMove", 0, 0, MouseButtons.Left)
                              Raise(Panel, "OnMouseUp", 0, 0, MouseButtons.Left)
                              Picked = Editor.Label2.Text
                          End Sub)

        Assert.Equal(Count & "  Vertices Selected", Picked)
    End Sub
End Class
