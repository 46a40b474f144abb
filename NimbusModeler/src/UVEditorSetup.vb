Imports Nimbus
Imports Nimbus.Nimbus2D

''' <summary>
''' The parts of UVEditor that MainForm and the editor's constructor call and its other file does
''' not hold: SetVertices, which hands the editor a geometry's vertices, faces and materials, the
''' Load that prepares what PaintAll draws with, and the handlers the constructor joins to the
''' four buttons.
''' </summary>
Partial Public Class UVEditor

    ''' <summary>
    ''' Takes a geometry's vertices (their Tu and Tv become the editable UV points), its attribute
    ''' buffer (one material id a face), its indices (32-bit in Indices, or 16-bit in Indices16
    ''' when Indices is Nothing) and its materials. Each material gets a marker colour.
    ''' </summary>
    Public Sub SetVertices(ByVal Vertices() As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured, ByVal Sphere As BoundingSphere, ByVal Attributes() As Integer, ByVal Indices() As Integer, ByVal Indices16() As Short, ByVal SubsetCount As Integer, ByVal GeometryMaterials() As Material)
        ORIGINAL = Vertices
        Me.ATTRIBUTES = Attributes
        ind = Indices
        ind16 = Indices16
        Materials = GeometryMaterials
        colorizer.Clear()
        Dim Palette() As Color = {Color.Blue, Color.Green, Color.Orange, Color.Purple, Color.Brown, Color.Teal, Color.Olive, Color.Magenta}
        For i As Integer = 0 To Math.Max(SubsetCount, 1) - 1
            colorizer.Add(Palette(i Mod Palette.Length))
        Next
        ReDim UV(Vertices.Length - 1)
        ReDim Vertices1(Vertices.Length - 1)
        ReDim Vertices2(Vertices.Length - 1)
        For i As Integer = 0 To Vertices.Length - 1
            UV(i) = New Vector2(Vertices(i).Tu, Vertices(i).Tv)
            Vertices1(i) = New FVFPositionColored(New Vector3(Vertices(i).Tu, Vertices(i).Tv, 0), Color.Blue)
            Vertices2(i) = New FVFPositionColored(New Vector3(Vertices(i).Tu, Vertices(i).Tv, 0), Color.FromArgb(64, Color.LightBlue))
        Next
        ' Each face's vertices take its material's colour.
        For Face As Integer = 0 To ATTRIBUTES.Length - 1
            For Corner As Integer = 0 To 2
                Dim Vertex As Integer = -1
                If ind IsNot Nothing Then
                    Vertex = ind(Face * 3 + Corner)
                ElseIf ind16 IsNot Nothing Then
                    Vertex = ind16(Face * 3 + Corner)
                End If
                If Vertex >= 0 AndAlso Vertex < Vertices1.Length AndAlso ATTRIBUTES(Face) >= 0 Then Vertices1(Vertex).Color = colorizer(ATTRIBUTES(Face) Mod colorizer.Count)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Prepares the scene's render state, the unit panel the texture is drawn on, the grid line,
    ''' the labels and the drag outline, and lists the materials to choose from.
    ''' </summary>
    Private Sub UVEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        myrenderstate = Globals.NimbusScene.GlobalRenderState
        drawWitoutMar = New BaseMaterial(Color.White, Color.White, Color.Empty, Color.Empty, 0)
        ' The texture spans U and V from 0 to 1.
        Dim Panel As New Quad
        Panel.Vertical = True
        Panel.Width = 1
        Panel.Height = 1
        Panel.Position = New Vector3(0.5F, 0.5F, 0)
        drawonmesh = New Geometry
        drawonmesh.Create(Panel)
        l = New ScreenSpaceLine
        l.Create()
        LineRec.Create()
        TEXT1 = New Nimbus2D.Text(New Font(FontFamily.GenericSansSerif, 8), New Vector2, Color.Black)
        TEXT1.Create()
        ComboBox1.Items.Clear()
        ComboBox1.Items.Add("All Materials")
        If Materials IsNot Nothing Then
            For i As Integer = 0 To Materials.Length - 1
                ComboBox1.Items.Add("Material " & i.ToString)
            Next
        End If
        ComboBox1.SelectedIndex = 0
        RenderTarget_Resize(Me, EventArgs.Empty)
    End Sub

    ' Buttons 1 to 3 zoom the view in, out and back to where it started.
    Private Sub Button1_Click_1(ByVal sender As Object, ByVal e As System.EventArgs)
        UVEditor_MouseWheel(Me, New MouseEventArgs(MouseButtons.None, 0, 0, 0, 120))
    End Sub

    Private Sub Button2_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        UVEditor_MouseWheel(Me, New MouseEventArgs(MouseButtons.None, 0, 0, 0, -120))
    End Sub

    Private Sub Button3_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mycam.Target = New Vector3(0, 0, 0)
        mycam.Position = New Vector3(0, 0, -2.5F)
        PaintAll()
    End Sub

    ''' <summary>
    ''' Normalize: moves the selected UV points (all of them when none is selected) into 0 to 1,
    ''' scaling them by the largest of their width and height.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Vertices1 Is Nothing OrElse Vertices1.Length = 0 Then Exit Sub
        Dim Points As New List(Of Integer)(Selection)
        If Points.Count = 0 Then
            For i As Integer = 0 To Vertices1.Length - 1
                Points.Add(i)
            Next
        End If
        Dim MinU As Single = Single.MaxValue, MinV As Single = Single.MaxValue
        Dim MaxU As Single = Single.MinValue, MaxV As Single = Single.MinValue
        For Each i As Integer In Points
            MinU = Math.Min(MinU, Vertices1(i).X) : MaxU = Math.Max(MaxU, Vertices1(i).X)
            MinV = Math.Min(MinV, Vertices1(i).Y) : MaxV = Math.Max(MaxV, Vertices1(i).Y)
        Next
        Dim Size As Single = Math.Max(MaxU - MinU, MaxV - MinV)
        If Size <= 0 Then Size = 1
        For Each i As Integer In Points
            Dim Normalized As New Vector3((Vertices1(i).X - MinU) / Size, (Vertices1(i).Y - MinV) / Size, 0)
            Vertices1(i).Position = Normalized
            Vertices2(i).Position = Normalized
            UV(i) = New Vector2(Normalized.X, Normalized.Y)
        Next
        PaintAll()
    End Sub

End Class
