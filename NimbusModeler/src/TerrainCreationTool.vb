' Collects the inputs for a new terrain (a base texture in slot 0, six detail textures in slots 1
' to 6, and an optional height map), shows each in its own picture box, and then builds a Terrain
' from them. Each input can be loaded from a file through Assistant.LoadTexture, edited in a modal
' TextureTool dialog, or disposed and cleared. Before showing the dialog, the edit handlers record
' which input is open in EditingTexture and EditingHeightMap. TextureUpdatedEventCach reads those
' two fields to store each update and refresh the matching preview. Generate_Click builds the
' terrain and raises Done, then drops every input and the terrain reference, so listeners must
' take tr while handling Done.
Imports Nimbus

Public Class TerrainCreationTool
    Inherits NimbusBaseControl

#Region "Data"
    ''' <summary>
    ''' Eight slots. Slot 0 becomes Terrain.Texture and slots 1 to 6 become Terrain.DetailTexture(0)
    ''' to (5). They are previewed in PictureBox1 and in PictureBox3 to PictureBox8 respectively.
    ''' </summary>
    Dim terrainTexture(7) As Nimbus.Texture
    ''' <summary>
    ''' Optional height source, previewed in PictureBox2. When it is Nothing, the non-fractal build
    ''' passes slot 0 to Create instead.
    ''' </summary>
    Dim terrainHeightMap As Nimbus.Texture
    ''' <summary>
    ''' Terrain built by Generate_Click. It is assigned before Done(True) is raised and set to
    ''' Nothing in the Finally block right after, so it can only be read from inside a Done handler.
    ''' </summary>
    Public tr As Terrain
#End Region

#Region "Methods"
    ''' <summary>
    ''' Loads slot 0 from the first file the user picks and previews it in PictureBox1.
    ''' </summary>
    Private Sub LoadImage1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoadImage1.Click

        ' LoadTexture returns the chosen paths. Nothing and an empty array both mean no choice was
        ' made, and the slot and preview stay untouched.
        Dim images() As String = Assistant.LoadTexture("Select a texture file", "")
        If images Is Nothing Then Exit Sub
        If images.Length = 0 Then Exit Sub
        terrainTexture(0) = Nimbus.Texture.CreateNewTexture(images(0), 0, 0, 0, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Format.Unknown, Microsoft.DirectX.Direct3D.Filter.Linear, "Unknamed")
        ' A TextureException from Create is swallowed and the texture stays in the slot. The
        ' Created check below then decides whether a preview is shown or cleared.
        Try
            terrainTexture(0).Create()
        Catch ex As TextureException

        End Try
        If Not terrainTexture(0) Is Nothing Then
            If terrainTexture(0).Created Then
                PictureBox1.BackgroundImage = terrainTexture(0).ToBitmap
            Else
                PictureBox1.BackgroundImage = Nothing
            End If
        Else
            PictureBox1.BackgroundImage = Nothing
        End If
        ' Invalidate makes the picture box repaint with its new background.
        PictureBox1.Invalidate()
    End Sub

    ''' <summary>
    ''' Resets only the height map and the first two previews. Slots 0 to 6 and previews 3 to 8 keep
    ''' their contents, which is why Generate_Click clears terrainTexture itself. The height map is
    ''' dropped without Dispose.
    ''' </summary>
    Public Sub Close()
        terrainHeightMap = Nothing
        PictureBox1.BackgroundImage = Nothing
        PictureBox2.BackgroundImage = Nothing
        PictureBox1.Invalidate()
        PictureBox2.Invalidate()
    End Sub

    ''' <summary>
    ''' Same flow as LoadImage1_Click, but the picked file becomes the height map, shown in
    ''' PictureBox2.
    ''' </summary>
    Private Sub LoadImage2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LoadImage2.Click

        Dim images() As String = Assistant.LoadTexture("Select a texture file", "")
        If images Is Nothing Then Exit Sub
        If images.Length = 0 Then Exit Sub
        ' Any previous height map is replaced without being disposed.
        terrainHeightMap = Nimbus.Texture.CreateNewTexture(images(0), 0, 0, 0, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Format.Unknown, Microsoft.DirectX.Direct3D.Filter.Linear, "Unknamed")
        Try
            terrainHeightMap.Create()
        Catch ex As TextureException

        End Try
        If Not terrainHeightMap Is Nothing Then
            If terrainHeightMap.Created Then
                PictureBox2.BackgroundImage = terrainHeightMap.ToBitmap
            Else
                PictureBox2.BackgroundImage = Nothing
            End If
        Else
            PictureBox2.BackgroundImage = Nothing
        End If
        PictureBox2.Invalidate()
    End Sub

    ''' <summary>
    ''' Close runs before Done(False), so listeners see the first two previews already cleared.
    ''' </summary>
    Private Sub Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel.Click
        Close()
        RaiseEvent Done(False)
    End Sub

    ''' <summary>
    ''' Opens TextureTool on the height map. EditingHeightMap must be True before the dialog shows,
    ''' because TextureUpdatedEventCach chooses its branch from it on every update.
    ''' </summary>
    Private Sub Generate2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Generate2.Click
        Dim tx As New TextureTool
        EditingHeightMap = True
        AddHandler tx.TextureUpdated, AddressOf TextureUpdatedEventCach

        ' An existing height map is handed to the dialog as it is, without checking Created. Only
        ' a missing one is replaced by a blank A8R8G8B8 texture.
        If Not terrainHeightMap Is Nothing Then
            tx.Texture = terrainHeightMap
        Else
            terrainHeightMap = Nimbus.Texture.InitializeEmptyTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, "Unknamed")
            tx.Texture = terrainHeightMap
        End If

        ' ShowDialog blocks until the dialog closes, and updates arrive meanwhile through
        ' TextureUpdated. The handler is removed before Dispose, so the dialog's event no longer
        ' points back at this control.
        tx.ShowDialog()
        RemoveHandler tx.TextureUpdated, AddressOf TextureUpdatedEventCach
        tx.Dispose()
        tx = Nothing
        PictureBox2.Invalidate()
    End Sub

    ''' <summary>
    ''' Receives each TextureUpdated from the open TextureTool. It stores the dialog's Texture in
    ''' the input the launching click handler chose, then refreshes that input's preview.
    ''' </summary>
    Private Sub TextureUpdatedEventCach(ByVal Sender As Object, ByVal e As EventArgs)
        Dim txx As TextureTool
        Try
            ' A sender that is not a TextureTool ends the handler with nothing changed.
            txx = CType(Sender, TextureTool)
        Catch ex As InvalidCastException
            Exit Sub
        End Try
        If EditingHeightMap = True Then
            ' The height map is replaced by the dialog's Texture, which may be Nothing; in that
            ' case PictureBox2 is cleared.
            terrainHeightMap = txx.Texture
            If terrainHeightMap Is Nothing Then
                PictureBox2.BackgroundImage = Nothing
            Else
                If terrainHeightMap.Created Then
                    PictureBox2.BackgroundImage = terrainHeightMap.ToBitmap
                Else
                    PictureBox2.BackgroundImage = Nothing
                End If
            End If
        Else
            ' The slot now references whatever object the dialog exposes as Texture. The object
            ' previously in the slot is not disposed here.
            terrainTexture(EditingTexture) = txx.Texture
            ' A Nothing result clears PictureBox1 and returns before the slot-to-preview mapping
            ' below.
            If terrainTexture(EditingTexture) Is Nothing Then
                PictureBox1.BackgroundImage = Nothing
                Exit Sub
            End If
            ' Slot 0 maps to PictureBox1, and each slot n from 1 to 6 maps to PictureBox n+2; for
            ' example, EditingTexture = 4 refreshes PictureBox6. Slots 1 to 6 also get Stage set
            ' to their own index once created, while slot 0's Stage is left alone.
            Select Case EditingTexture
                Case 0
                    If terrainTexture(EditingTexture).Created Then
                        PictureBox1.BackgroundImage = terrainTexture(EditingTexture).ToBitmap
                    Else
                        PictureBox1.BackgroundImage = Nothing
                    End If
                Case 1
                    If terrainTexture(EditingTexture).Created Then
                        terrainTexture(EditingTexture).Stage = EditingTexture
                        PictureBox3.BackgroundImage = terrainTexture(EditingTexture).ToBitmap
                    Else
                        PictureBox3.BackgroundImage = Nothing
                    End If
                Case 2
                    If terrainTexture(EditingTexture).Created Then
                        PictureBox4.BackgroundImage = terrainTexture(EditingTexture).ToBitmap
                        terrainTexture(EditingTexture).Stage = EditingTexture
                    Else
                        PictureBox4.BackgroundImage = Nothing
                    End If
                Case 3
                    If terrainTexture(EditingTexture).Created Then
                        PictureBox5.BackgroundImage = terrainTexture(EditingTexture).ToBitmap
                        terrainTexture(EditingTexture).Stage = EditingTexture
                    Else
                        PictureBox5.BackgroundImage = Nothing
                    End If
                Case 4
                    If terrainTexture(EditingTexture).Created Then
                        PictureBox6.BackgroundImage = terrainTexture(EditingTexture).ToBitmap
                        terrainTexture(EditingTexture).Stage = EditingTexture
                    Else
                        PictureBox6.BackgroundImage = Nothing
                    End If
                Case 5
                    If terrainTexture(EditingTexture).Created Then
                        PictureBox7.BackgroundImage = terrainTexture(EditingTexture).ToBitmap
                        terrainTexture(EditingTexture).Stage = EditingTexture
                    Else
                        PictureBox7.BackgroundImage = Nothing
                    End If
                Case 6
                    If terrainTexture(EditingTexture).Created Then
                        PictureBox8.BackgroundImage = terrainTexture(EditingTexture).ToBitmap
                        terrainTexture(EditingTexture).Stage = EditingTexture
                    Else
                        PictureBox8.BackgroundImage = Nothing
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Opens TextureTool on slot 0. EditingTexture is set to 0 and EditingHeightMap to False first,
    ''' so updates land in slot 0 and PictureBox1.
    ''' </summary>
    Private Sub Generate1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Generate1.Click
        EditingTexture = 0
        Dim tx As New TextureTool
        EditingHeightMap = False
        AddHandler tx.TextureUpdated, AddressOf TextureUpdatedEventCach

        If Not terrainTexture(0) Is Nothing Then
            ' A texture that exists but is not Created is replaced by a blank A8R8G8B8 texture.
            ' The dialog therefore gets either a created texture or a fresh blank one.
            If Not terrainTexture(0).Created Then
                terrainTexture(0) = Nimbus.Texture.InitializeEmptyTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, "Unknamed")
            End If
            tx.Texture = terrainTexture(0)
        Else
            terrainTexture(0) = Nimbus.Texture.InitializeEmptyTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, "Unknamed")
            tx.Texture = terrainTexture(0)
        End If

        tx.ShowDialog()
        RemoveHandler tx.TextureUpdated, AddressOf TextureUpdatedEventCach
        tx.Dispose()
        tx = Nothing
        PictureBox1.Invalidate()
    End Sub

    ''' <summary>
    ''' Builds tr and raises Done(True). It raises Done(False) on any exception, or when neither a
    ''' height map nor a base texture exists outside fractal mode.
    ''' </summary>
    Private Sub Generate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Generate.Click
        Try
            ' The worker started here is stopped in the Finally block on every exit path.
            Assistant.StartWorker("Generating Terrain...", System.Threading.ThreadPriority.Lowest)
            ' Fractal mode needs no height source: Create takes the LevelOfDetail,
            ' DeviationOptions and Fractail values instead, and no slot is checked for Nothing
            ' first.
            If FractailOptions.Checked = True Then
                tr = New Terrain("", 0)
                tr.TileU = TileU.Value
                tr.TileV = TileV.Value
                ' Slot 0 becomes the base texture, and slots 1 to 6 fill DetailTexture(0) to (5)
                ' in order.
                tr.Texture = terrainTexture(0)
                tr.DetailTexture(0) = terrainTexture(1)
                tr.DetailTexture(1) = terrainTexture(2)
                tr.DetailTexture(2) = terrainTexture(3)
                tr.DetailTexture(3) = terrainTexture(4)
                tr.DetailTexture(4) = terrainTexture(5)
                tr.DetailTexture(5) = terrainTexture(6)

                tr.Create(LevelOfDetail.Value, DeviationOptions.Value, Fractail.Value)
            Else
                ' And evaluates both operands, and the build aborts only when both inputs are
                ' Nothing.
                If terrainHeightMap Is Nothing And terrainTexture(0) Is Nothing Then
                    ' The Exit Sub below still runs the Finally block, so StopWorker, the slot
                    ' clearing and Close all run a second time on this path.
                    Assistant.StopWorker()

                    Close()
                    RaiseEvent Done(False)
                    For I = 0 To terrainTexture.Length - 1
                        terrainTexture(I) = Nothing
                    Next
                    terrainHeightMap = Nothing
                    Exit Sub
                Else
                    tr = New Terrain("", 0)
                    tr.Texture = terrainTexture(0)
                    tr.DetailTexture(0) = terrainTexture(1)
                    tr.DetailTexture(1) = terrainTexture(2)
                    tr.DetailTexture(2) = terrainTexture(3)
                    tr.DetailTexture(3) = terrainTexture(4)
                    tr.DetailTexture(4) = terrainTexture(5)
                    tr.DetailTexture(5) = terrainTexture(6)
                    ' TileU and TileV are converted to Int32 here, whereas the fractal branch
                    ' assigns them unconverted.
                    tr.TileU = CType(TileU.Value, Int32)
                    tr.TileV = CType(TileV.Value, Int32)

                    ' The height map takes priority. Without one, slot 0 is passed to Create as
                    ' well as being the base texture.
                    If terrainHeightMap Is Nothing Then
                        tr.Create(terrainTexture(0))
                    Else
                        tr.Create(terrainHeightMap)
                    End If
                End If
            End If
            ' Raised before the Finally block sets tr to Nothing, which makes this the only point
            ' where listeners can read the finished terrain.
            RaiseEvent Done(True)
        Catch exp As Exception
            ' Done(False) is raised before tr is disposed, so listeners still see it undisposed.
            RaiseEvent Done(False)
            tr.Dispose()
            tr = Nothing
        Finally
            Assistant.StopWorker()
            ' Inputs are dropped here, not disposed, whether the build succeeded, failed or
            ' aborted.
            For I = 0 To terrainTexture.Length - 1
                terrainTexture(I) = Nothing
            Next
            terrainHeightMap = Nothing
            tr = Nothing
            Close()
        End Try
    End Sub
    ''' <summary>
    ''' Disposes slot 0 unless it is already disposed, then clears the slot and PictureBox1. An
    ''' empty slot only clears the preview.
    ''' </summary>
    Private Sub Delete1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Delete1.Click
        If Not terrainTexture(0) Is Nothing Then
            If Not terrainTexture(0).Disposed Then terrainTexture(0).Dispose()
            terrainTexture(0) = Nothing
        End If
        PictureBox1.BackgroundImage = Nothing
        PictureBox1.Invalidate()
    End Sub

    ''' <summary>
    ''' Same as Delete1_Click, but for the height map and PictureBox2.
    ''' </summary>
    Private Sub Delete2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Delete2.Click
        If Not terrainHeightMap Is Nothing Then
            If Not terrainHeightMap.Disposed Then terrainHeightMap.Dispose()
            terrainHeightMap = Nothing
        End If
        PictureBox2.BackgroundImage = Nothing
        PictureBox2.Invalidate()
    End Sub

    ''' <summary>
    ''' Fires when the Generate button's visibility changes, which includes the whole control being
    ''' hidden. Close runs only when the control itself is hidden.
    ''' </summary>
    Private Sub Generate_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Generate.VisibleChanged
        If Me.Visible = False Then Close()

    End Sub

#End Region

    Private Sub TerrainCreationTool_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' Delete for slot 1 and PictureBox3. Button4, Button7, Button10, Button13 and Button16 do the
    ''' same for slots 2 to 6 and PictureBox4 to PictureBox8.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Not terrainTexture(1) Is Nothing Then
            If Not terrainTexture(1).Disposed Then terrainTexture(1).Dispose()
            terrainTexture(1) = Nothing
        End If
        PictureBox3.BackgroundImage = Nothing
        PictureBox3.Invalidate()
    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        If Not terrainTexture(2) Is Nothing Then
            If Not terrainTexture(2).Disposed Then terrainTexture(2).Dispose()
            terrainTexture(2) = Nothing
        End If
        PictureBox4.BackgroundImage = Nothing
        PictureBox4.Invalidate()
    End Sub

    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        If Not terrainTexture(3) Is Nothing Then
            If Not terrainTexture(3).Disposed Then terrainTexture(3).Dispose()
            terrainTexture(3) = Nothing
        End If
        PictureBox5.BackgroundImage = Nothing
        PictureBox5.Invalidate()
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        If Not terrainTexture(4) Is Nothing Then
            If Not terrainTexture(4).Disposed Then terrainTexture(4).Dispose()
            terrainTexture(4) = Nothing
        End If
        PictureBox6.BackgroundImage = Nothing
        PictureBox6.Invalidate()
    End Sub

    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        If Not terrainTexture(5) Is Nothing Then
            If Not terrainTexture(5).Disposed Then terrainTexture(5).Dispose()
            terrainTexture(5) = Nothing
        End If
        PictureBox7.BackgroundImage = Nothing
        PictureBox7.Invalidate()
    End Sub

    Private Sub Button16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button16.Click
        If Not terrainTexture(6) Is Nothing Then
            If Not terrainTexture(6).Disposed Then terrainTexture(6).Dispose()
            terrainTexture(6) = Nothing
        End If
        PictureBox8.BackgroundImage = Nothing
        PictureBox8.Invalidate()
    End Sub

    ''' <summary>
    ''' Loads slot 1 into PictureBox3. Stage is assigned after Create inside the Try, so if Create
    ''' throws, Stage is never assigned.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim images() As String = Assistant.LoadTexture("Select a texture file", "")
        If images Is Nothing Then Exit Sub
        If images.Length = 0 Then Exit Sub
        terrainTexture(1) = Nimbus.Texture.CreateNewTexture(images(0), 0, 0, 0, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Format.Unknown, Microsoft.DirectX.Direct3D.Filter.Linear, "Unknamed")
        Try
            terrainTexture(1).Create()
            terrainTexture(1).Stage = 1
        Catch ex As TextureException

        End Try
        If Not terrainTexture(1) Is Nothing Then
            If terrainTexture(1).Created Then
                PictureBox3.BackgroundImage = terrainTexture(1).ToBitmap
            Else
                PictureBox3.BackgroundImage = Nothing
            End If
        Else
            PictureBox3.BackgroundImage = Nothing
        End If
        PictureBox3.Invalidate()
    End Sub

    ''' <summary>
    ''' Loads slot 2 into PictureBox4. Here Stage is assigned before Create, so it is set even if
    ''' Create throws.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim images() As String = Assistant.LoadTexture("Select a texture file", "")
        If images Is Nothing Then Exit Sub
        If images.Length = 0 Then Exit Sub
        terrainTexture(2) = Nimbus.Texture.CreateNewTexture(images(0), 0, 0, 0, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Format.Unknown, Microsoft.DirectX.Direct3D.Filter.Linear, "Unknamed")
        terrainTexture(2).Stage = 2
        Try
            terrainTexture(2).Create()
        Catch ex As TextureException

        End Try
        If Not terrainTexture(2) Is Nothing Then
            If terrainTexture(2).Created Then
                PictureBox4.BackgroundImage = terrainTexture(2).ToBitmap
            Else
                PictureBox4.BackgroundImage = Nothing
            End If
        Else
            PictureBox4.BackgroundImage = Nothing
        End If
        PictureBox4.Invalidate()
    End Sub

    ''' <summary>
    ''' Loads slot 3 into PictureBox5, assigning Stage only after Create succeeds.
    ''' </summary>
    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        Dim images() As String = Assistant.LoadTexture("Select a texture file", "")
        If images Is Nothing Then Exit Sub
        If images.Length = 0 Then Exit Sub
        terrainTexture(3) = Nimbus.Texture.CreateNewTexture(images(0), 0, 0, 0, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Format.Unknown, Microsoft.DirectX.Direct3D.Filter.Linear, "Unknamed")
        Try
            terrainTexture(3).Create()
            terrainTexture(3).Stage = 3
        Catch ex As TextureException

        End Try
        If Not terrainTexture(3) Is Nothing Then
            If terrainTexture(3).Created Then
                PictureBox5.BackgroundImage = terrainTexture(3).ToBitmap
            Else
                PictureBox5.BackgroundImage = Nothing
            End If
        Else
            PictureBox5.BackgroundImage = Nothing
        End If
        PictureBox5.Invalidate()
    End Sub

    ''' <summary>
    ''' Loads slot 4 into PictureBox6, assigning Stage only after Create succeeds.
    ''' </summary>
    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        Dim images() As String = Assistant.LoadTexture("Select a texture file", "")
        If images Is Nothing Then Exit Sub
        If images.Length = 0 Then Exit Sub
        terrainTexture(4) = Nimbus.Texture.CreateNewTexture(images(0), 0, 0, 0, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Format.Unknown, Microsoft.DirectX.Direct3D.Filter.Linear, "Unknamed")
        Try
            terrainTexture(4).Create()
            terrainTexture(4).Stage = 4
        Catch ex As TextureException

        End Try
        If Not terrainTexture(4) Is Nothing Then
            If terrainTexture(4).Created Then
                PictureBox6.BackgroundImage = terrainTexture(4).ToBitmap
            Else
                PictureBox6.BackgroundImage = Nothing
            End If
        Else
            PictureBox6.BackgroundImage = Nothing
        End If
        PictureBox6.Invalidate()
    End Sub

    ''' <summary>
    ''' Loads slot 5 into PictureBox7, assigning Stage only after Create succeeds.
    ''' </summary>
    Private Sub Button15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button15.Click
        Dim images() As String = Assistant.LoadTexture("Select a texture file", "")
        If images Is Nothing Then Exit Sub
        If images.Length = 0 Then Exit Sub
        terrainTexture(5) = Nimbus.Texture.CreateNewTexture(images(0), 0, 0, 0, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Format.Unknown, Microsoft.DirectX.Direct3D.Filter.Linear, "Unknamed")
        Try
            terrainTexture(5).Create()
            terrainTexture(5).Stage = 5
        Catch ex As TextureException

        End Try
        If Not terrainTexture(5) Is Nothing Then
            If terrainTexture(5).Created Then
                PictureBox7.BackgroundImage = terrainTexture(5).ToBitmap
            Else
                PictureBox7.BackgroundImage = Nothing
            End If
        Else
            PictureBox7.BackgroundImage = Nothing
        End If
        PictureBox7.Invalidate()
    End Sub
    ''' <summary>
    ''' Loads slot 6 into PictureBox8, assigning Stage before Create as Button6_Click does.
    ''' </summary>
    Private Sub Button18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button18.Click
        Dim images() As String = Assistant.LoadTexture("Select a texture file", "")
        If images Is Nothing Then Exit Sub
        If images.Length = 0 Then Exit Sub
        terrainTexture(6) = Nimbus.Texture.CreateNewTexture(images(0), 0, 0, 0, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Format.Unknown, Microsoft.DirectX.Direct3D.Filter.Linear, "Unknamed")
        terrainTexture(6).Stage = 6
        Try
            terrainTexture(6).Create()
        Catch ex As TextureException

        End Try
        If Not terrainTexture(6) Is Nothing Then
            If terrainTexture(6).Created Then
                PictureBox8.BackgroundImage = terrainTexture(6).ToBitmap
            Else
                PictureBox8.BackgroundImage = Nothing
            End If
        Else
            PictureBox8.BackgroundImage = Nothing
        End If
        PictureBox8.Invalidate()
    End Sub

    ''' <summary>
    ''' Slot index that the open TextureTool is editing, read by TextureUpdatedEventCach. Each edit
    ''' handler sets it before AddHandler, and TerrainCreationTool_VisibleChanged resets it to 0.
    ''' </summary>
    Dim EditingTexture As Integer
    ''' <summary>
    ''' True while the open TextureTool edits the height map, and False while it edits a slot.
    ''' </summary>
    Dim EditingHeightMap As Boolean

    ''' <summary>
    ''' Opens TextureTool on slot 1; Button5, Button8, Button11, Button14 and Button17 do the same
    ''' for slots 2 to 6. A blank made for an empty slot gets Stage equal to its slot index, but a
    ''' blank replacing an uncreated texture does not.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        EditingTexture = 1
        Dim tx As New TextureTool
        EditingHeightMap = False
        AddHandler tx.TextureUpdated, AddressOf TextureUpdatedEventCach

        If Not terrainTexture(EditingTexture) Is Nothing Then
            If Not terrainTexture(EditingTexture).Created Then
                terrainTexture(EditingTexture) = Nimbus.Texture.InitializeEmptyTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, "Unknamed")
            End If
            tx.Texture = terrainTexture(EditingTexture)
        Else
            terrainTexture(EditingTexture) = Nimbus.Texture.InitializeEmptyTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, "Unknamed")
            terrainTexture(EditingTexture).Stage = EditingTexture
            tx.Texture = terrainTexture(EditingTexture)
        End If

        tx.ShowDialog()
        RemoveHandler tx.TextureUpdated, AddressOf TextureUpdatedEventCach
        tx.Dispose()
        tx = Nothing
        PictureBox3.Invalidate()
    End Sub

    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        EditingTexture = 2
        Dim tx As New TextureTool
        EditingHeightMap = False
        AddHandler tx.TextureUpdated, AddressOf TextureUpdatedEventCach

        If Not terrainTexture(EditingTexture) Is Nothing Then
            If Not terrainTexture(EditingTexture).Created Then
                terrainTexture(EditingTexture) = Nimbus.Texture.InitializeEmptyTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, "Unknamed")
            End If
            ' Index 2 is written directly here; it equals EditingTexture in this handler.
            tx.Texture = terrainTexture(2)
        Else
            terrainTexture(2) = Nimbus.Texture.InitializeEmptyTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, "Unknamed")
            terrainTexture(EditingTexture).Stage = EditingTexture
            tx.Texture = terrainTexture(2)
        End If

        tx.ShowDialog()
        RemoveHandler tx.TextureUpdated, AddressOf TextureUpdatedEventCach
        tx.Dispose()
        tx = Nothing
        PictureBox4.Invalidate()
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        EditingTexture = 3
        Dim tx As New TextureTool
        EditingHeightMap = False
        AddHandler tx.TextureUpdated, AddressOf TextureUpdatedEventCach

        If Not terrainTexture(EditingTexture) Is Nothing Then
            If Not terrainTexture(EditingTexture).Created Then
                terrainTexture(EditingTexture) = Nimbus.Texture.InitializeEmptyTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, "Unknamed")
            End If
            tx.Texture = terrainTexture(3)
        Else
            terrainTexture(3) = Nimbus.Texture.InitializeEmptyTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, "Unknamed")
            terrainTexture(EditingTexture).Stage = EditingTexture
            tx.Texture = terrainTexture(3)
        End If

        tx.ShowDialog()
        RemoveHandler tx.TextureUpdated, AddressOf TextureUpdatedEventCach
        tx.Dispose()
        tx = Nothing
        PictureBox5.Invalidate()
    End Sub

    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        EditingTexture = 4
        Dim tx As New TextureTool
        EditingHeightMap = False
        AddHandler tx.TextureUpdated, AddressOf TextureUpdatedEventCach

        If Not terrainTexture(EditingTexture) Is Nothing Then
            If Not terrainTexture(EditingTexture).Created Then
                terrainTexture(EditingTexture) = Nimbus.Texture.InitializeEmptyTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, "Unknamed")
            End If
            tx.Texture = terrainTexture(EditingTexture)
        Else
            terrainTexture(EditingTexture) = Nimbus.Texture.InitializeEmptyTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, "Unknamed")
            terrainTexture(EditingTexture).Stage = EditingTexture
            tx.Texture = terrainTexture(EditingTexture)
        End If

        tx.ShowDialog()
        RemoveHandler tx.TextureUpdated, AddressOf TextureUpdatedEventCach
        tx.Dispose()
        tx = Nothing
        PictureBox6.Invalidate()
    End Sub
    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        EditingTexture = 5
        Dim tx As New TextureTool
        EditingHeightMap = False
        AddHandler tx.TextureUpdated, AddressOf TextureUpdatedEventCach

        If Not terrainTexture(EditingTexture) Is Nothing Then
            If Not terrainTexture(EditingTexture).Created Then
                terrainTexture(EditingTexture) = Nimbus.Texture.InitializeEmptyTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, "Unknamed")
            End If
            tx.Texture = terrainTexture(EditingTexture)
        Else
            terrainTexture(EditingTexture) = Nimbus.Texture.InitializeEmptyTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, "Unknamed")
            terrainTexture(EditingTexture).Stage = EditingTexture
            tx.Texture = terrainTexture(EditingTexture)
        End If

        tx.ShowDialog()
        RemoveHandler tx.TextureUpdated, AddressOf TextureUpdatedEventCach
        tx.Dispose()
        tx = Nothing
        PictureBox7.Invalidate()
    End Sub

    Private Sub Button17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button17.Click
        EditingTexture = 6
        Dim tx As New TextureTool
        EditingHeightMap = False
        AddHandler tx.TextureUpdated, AddressOf TextureUpdatedEventCach

        If Not terrainTexture(EditingTexture) Is Nothing Then
            If Not terrainTexture(EditingTexture).Created Then
                terrainTexture(EditingTexture) = Nimbus.Texture.InitializeEmptyTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, "Unknamed")
            End If
            tx.Texture = terrainTexture(EditingTexture)
        Else
            terrainTexture(EditingTexture) = Nimbus.Texture.InitializeEmptyTexture(Microsoft.DirectX.Direct3D.Format.A8R8G8B8, 512, 512, 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Pool.Managed, "Unknamed")
            terrainTexture(EditingTexture).Stage = EditingTexture
            tx.Texture = terrainTexture(EditingTexture)
        End If

        tx.ShowDialog()
        RemoveHandler tx.TextureUpdated, AddressOf TextureUpdatedEventCach
        tx.Dispose()
        tx = Nothing
        PictureBox8.Invalidate()
    End Sub

    ''' <summary>
    ''' Runs on every show and hide. It clears all eight previews and resets EditingTexture, but
    ''' leaves the slot textures and the height map in place, so a reshown control can hold inputs
    ''' whose previews are blank.
    ''' </summary>
    Private Sub TerrainCreationTool_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        EditingTexture = 0
        PictureBox1.BackgroundImage = Nothing
        PictureBox2.BackgroundImage = Nothing
        PictureBox3.BackgroundImage = Nothing
        PictureBox4.BackgroundImage = Nothing
        PictureBox5.BackgroundImage = Nothing
        PictureBox6.BackgroundImage = Nothing
        PictureBox7.BackgroundImage = Nothing
        PictureBox8.BackgroundImage = Nothing
    End Sub

    ''' <summary>
    ''' Created is True only after tr has been built. Cancel, an aborted build and any exception all
    ''' raise False.
    ''' </summary>
    Public Event Done(ByVal Created As Boolean)

End Class
