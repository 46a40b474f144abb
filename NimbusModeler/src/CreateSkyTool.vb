Imports Nimbus
''' <summary>
''' Toolbox Dialog.
''' </summary>
''' <remarks>Helps creating various Sky Box Types.</remarks>
Public Class CreateSkyTool
    Inherits NimbusModeler.NimbusBaseControl
    ''' <summary>
    ''' String containing the Texture Path, can be null of no create Texture.
    ''' </summary>
    ''' <remarks></remarks>
    Public TextureToLoad As String

    ''' <summary>
    ''' Parameters for the Dynamic Clouds Technique.
    ''' </summary>
    ''' <remarks></remarks>
    Dim skyparams As SkyDome.DynamicCloud

    'Create sky returns one of these.
    Public Sky As SkyDome

    Public Event Done(ByVal Created As Boolean)

    ''' <summary>
    ''' Adds the appropriate event handlers.
    ''' </summary>
    ''' <remarks>Fix for VS Bug.</remarks>
    Private Sub AddAppropiateHandlersFix()
        AddHandler ComboBox1.SelectedIndexChanged, AddressOf Me.ComboBox1_SelectedIndexChanged
    End Sub
    Private Sub LoadTexture_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoadTexture.Click
        Dim result() As String = Nothing

        result = Nothing


        ' Cleared first, so a cancelled or multi-file pick also drops the earlier texture.
        TextureToLoad = ""
        result = Assistant.LoadTexture("Load Texture File", "")

        'Check how many files we got.

        'No file, reset the Load Texture.
        If result Is Nothing Then

            'Reset to default.
            Label5.Text = "File: "
            DelImage.Enabled = False
            Exit Sub

            'If it's one carry on with load.
        ElseIf result.Length = 1 Then


            TextureToLoad = result(0)
            DelImage.Enabled = True


        Else
            ' More than one file keeps no texture, and the label shows no path.
            DelImage.Enabled = False
        End If

        Label5.Text = "File: " & TextureToLoad


    End Sub

    Private Sub DelImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelImage.Click
        TextureToLoad = ""

        'Set Text File.
        Label5.Text = "File: "
        DelImage.Enabled = False

    End Sub

    Private Sub CreateSkyTool_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'SetupComboBox
        ComboBox1.Items.Add("Dynamic Clouds")
        ComboBox1.Items.Add("Sky Box")

        ' Sky Box is the default. The change handler is not attached yet, so this selection does
        ' not fire it and the grid stays hidden.
        ComboBox1.SelectedIndex = 1

        'Init
        skyparams = SkyDome.DynamicCloud.CreateDefault


        ' Attached only after the items and initial selection are set, so only later user choices
        ' run ComboBox1_SelectedIndexChanged.
        AddAppropiateHandlersFix()
    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Select Case ComboBox1.SelectedIndex
            Case 0
                'The grid edits its own boxed copy of the structure; Button2_Click reads it back from there.
                PropertyGrid1.SelectedObject = skyparams
                PropertyGrid1.Visible = True
            Case 1
                PropertyGrid1.Visible = False
        End Select
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Select Case ComboBox1.SelectedIndex
            Case 0
                'Dynamic Clouds.
                'Start the background worker.
                Assistant.StartWorker("Generating Sky...", Threading.ThreadPriority.Lowest)

                'Now we can create the sky.

                Sky = New SkyDome
                Sky.BlueSkyTechniqueParamters = CType(PropertyGrid1.SelectedObject, SkyDome.DynamicCloud)
                Sky.Technique = SkyDome.SkyTechnique.BuildinBlueSkyDynamicClouds

                'Try to create it.
                Try
                    Sky.Create()
                Catch ex As Exception

                    ' This runs before the Finally block, so Done(False) listeners see the worker
                    ' still running. Sky keeps the failed instance.
                    RaiseEvent Done(False)
                    Exit Sub
                Finally
                    Assistant.StopWorker()
                End Try

                ' Raised only when Create returned without an exception, after the worker has
                ' stopped.
                RaiseEvent Done(True)

            Case 1
                'Sky Box.
                'Start the background worker.
                Assistant.StartWorker("Generating Sky...", Threading.ThreadPriority.Lowest)
                Sky = New SkyDome
                Sky.Technique = SkyDome.SkyTechnique.Texture
                ' Empty when no texture was loaded or it was cleared.
                Sky.TexturePath = TextureToLoad
                'Try to create it.
                Try
                    Sky.Create()
                Catch ex As Exception

                    RaiseEvent Done(False)
                    Exit Sub
                Finally
                    Assistant.StopWorker()
                End Try

                RaiseEvent Done(True)

        End Select
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' Sky is left as any earlier Generate set it.
        RaiseEvent Done(False)
    End Sub
End Class
