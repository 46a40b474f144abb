Imports System.ComponentModel
Imports System.Net
Imports System.Security.Permissions
Imports System.IO
Imports System.Threading
Imports Nimbus

''' <summary>
''' Supplies the modeler's helper UI: an update check that compares a downloaded version record with
''' the local ver.info and can download and launch an installer, a fading splash screen, and shared
''' file dialogs plus a busy window for scenes, geometry, textures and movies. UpdateManager runs
''' its whole check on the caller's thread, pumping messages in a polling loop while WebClient
''' downloads, and reports through UpdateCompleted. MainSplash and Assistant each run a window on a
''' background thread, coordinated by shared Working and Shown flags: the Show or Start call waits
''' until Shown is set or the thread dies, and the Close or Stop call clears Working and joins the
''' thread. Each window's FormClosing handler refuses ordinary closes while Working is set, and lets
''' task-manager, application-exit and shutdown closes through after clearing the flag.
''' </summary>
Public Class UpdateManager
    ''' <summary>
    ''' Set at the start of StartDownloader. It is cleared by downloadedEvent, StopWorker or an
    ''' allowed close, and the download wait loop runs only while it is True.
    ''' </summary>
    Private Working As Boolean
    ''' <summary>
    ''' Recomputed by every downloadedEvent call, and read after the wait loop to decide the event
    ''' argument and whether the installer is started.
    ''' </summary>
    Private DownloadFailed As Boolean

    ''' <summary>
    ''' Raised with False when the network is unavailable or no update is needed. After a download
    ''' it is raised with True only if the download finished without error or cancellation. It is
    ''' not raised when the user answers No.
    ''' </summary>
    Public Event UpdateCompleted(ByVal ShutDown As Boolean)
    ''' <summary>
    ''' Holds the latest percentage (0 to 100) from downloadProgress. The wait loop copies it into
    ''' the progress bar, whose range is also 0 to 100.
    ''' </summary>
    Public ProgressDownloaded As Integer

    ''' <summary>
    ''' Clears Working so the download wait loop exits on its next pass. It does not wait for the
    ''' download itself.
    ''' </summary>
    Public Sub StopWorker()
        Working = False
    End Sub

    ''' <summary>
    ''' Handles WebClient's DownloadFileCompleted event. StartDownloader also calls it directly with
    ''' a synthesized error when starting the download throws, so the wait loop ends at once with
    ''' DownloadFailed set.
    ''' </summary>
    Public Sub downloadedEvent(ByVal sender As Object, ByVal Compleated As System.ComponentModel.AsyncCompletedEventArgs)
        DownloadFailed = Compleated.Cancelled OrElse Compleated.Error IsNot Nothing
        Working = False
    End Sub

    ''' <summary>
    ''' Handles WebClient's DownloadProgressChanged event. It only records the percentage, and the
    ''' polling loop in StartDownloader does the drawing.
    ''' </summary>
    Public Sub downloadProgress(ByVal sender As Object, ByVal progress As System.Net.DownloadProgressChangedEventArgs)
        ProgressDownloaded = progress.ProgressPercentage

    End Sub

    ''' <summary>
    ''' A Nothing sender forces the close through and clears Working. Otherwise, while Working is
    ''' set, only task-manager, application-exit and Windows-shutdown closes are allowed, and each
    ''' of these also clears Working so the wait loop ends.
    ''' </summary>
    Private Sub TempFormClosing2(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        If sender Is Nothing Then
            e.Cancel = False
            Working = False
        End If

        If Working Then
            If e.CloseReason = CloseReason.TaskManagerClosing Then
                e.Cancel = False
                Working = False
            ElseIf e.CloseReason = CloseReason.ApplicationExitCall Then
                e.Cancel = False
                Working = False
            ElseIf e.CloseReason = CloseReason.WindowsShutDown Then
                e.Cancel = False
                Working = False
            Else

                ' Any other reason, such as the user or the owner form closing, is cancelled so
                ' the progress window stays up during the download.
                e.Cancel = True
            End If
        Else
            e.Cancel = False
        End If
    End Sub

    ''' <summary>
    ''' Returns True once an update is found to be needed, whatever the user answers or however the
    ''' download ends. It returns False when no update is needed, or when an exception occurs before
    ''' that point. The progress window is always disposed on exit.
    ''' </summary>
    Public Function StartDownloader(ByVal Text As String, ByVal Owner As Form) As Boolean
        Dim TempForm As Form = New Form()
        Try
            Working = True

            ' Sizes the window to a fifth of the screen's working width and a tenth of its height;
            ' for example, 1920x1040 gives 384x104.
            TempForm.Height = My.Computer.Screen.WorkingArea.Height / 10
            TempForm.Width = My.Computer.Screen.WorkingArea.Width / 5
            TempForm.StartPosition = FormStartPosition.CenterScreen

            TempForm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
            TempForm.MinimizeBox = False
            TempForm.MaximizeBox = False
            TempForm.ControlBox = False
            TempForm.ShowIcon = False
            TempForm.ShowInTaskbar = False
            TempForm.TopMost = True
            TempForm.Opacity = 0.7

            Dim MyProgressBar As ProgressBar = New ProgressBar
            MyProgressBar.Width = TempForm.ClientRectangle.Width - 8
            MyProgressBar.Height = 14
            MyProgressBar.Left = 4
            MyProgressBar.Top = (TempForm.ClientRectangle.Height / 2) - (MyProgressBar.Top / 2)
            MyProgressBar.Style = ProgressBarStyle.Continuous
            MyProgressBar.Maximum = 100
            MyProgressBar.Minimum = 0
            MyProgressBar.Step = 1
            MyProgressBar.PerformLayout()


            Dim LabelText As Label = New Label()
            LabelText.Text = Text
            LabelText.Left = MyProgressBar.Left
            LabelText.AutoSize() = True
            ' Places the label just above the bar: its top is the bar's top minus the label's
            ' height minus 2 pixels.
            LabelText.Top = MyProgressBar.Top - LabelText.Height - 2

            TempForm.Controls.Add(MyProgressBar)
            TempForm.Controls.Add(LabelText)

            AddHandler TempForm.FormClosing, AddressOf TempFormClosing2
            ' Shown modeless and owned by Owner. The rest of this method keeps running on the same
            ' thread and paints the window through explicit Refresh calls.
            TempForm.Show(Owner)
            TempForm.Visible = True
            MyProgressBar.Visible = True
            LabelText.Visible = True

            ' Paints the window before the synchronous version download blocks this thread.
            TempForm.Refresh()
            Try

                ' Without a network connection, no download is tried and UpdateCompleted(False) is
                ' raised.
                If My.Computer.Network.IsAvailable Then
                    MyProgressBar.Value = 1
                    MyProgressBar.Refresh()
                    ' check to see if there is an update available..
                    Dim info As VerInfo = ReadDownloadInfo()
                    ' If any step from here to the comparison throws, for example when ver.info is
                    ' missing next to the executable, the catch below swallows the exception.
                    ' UpdateCompleted is then not raised, and the method returns False because no
                    ' result has been assigned yet.
                    MyProgressBar.Value = 5
                    MyProgressBar.Refresh()
                    Dim UpdateInfo As VerInfo

                    ' lets get the path, and look for the file that has the data we want in it,  a bit late in development
                    ' here to change the way we store our version data, but just keeping it cleener, for now

                    Dim Fiop As New FileIOPermission(FileIOPermissionAccess.Read, My.Application.Info.DirectoryPath)
                    Fiop.AddPathList(FileIOPermissionAccess.Read, My.Application.Info.DirectoryPath & "\ver.info")
                    ' A failed permission demand throws here, so the local file is never opened.
                    Fiop.Demand()

                    ' look for an update file, if we dont have it, dont update,  we are preparing for installer updates.. so 
                    MyProgressBar.Value = 20
                    MyProgressBar.Refresh()
                    Dim InfoFile As StreamReader = New StreamReader(My.Application.Info.DirectoryPath & "\ver.info")
                    UpdateInfo = New VerInfo()
                    MyProgressBar.Value = 30
                    MyProgressBar.Refresh()
                    ' The local file is read in the same four-line layout as the remote one: N,
                    ' then Major, Minor and Build. A line that is missing or not a number leaves
                    ' that field at 0, because TryParse fails and writes 0.
                    UpdateInfo.N = InfoFile.ReadLine()
                    Integer.TryParse(InfoFile.ReadLine(), UpdateInfo.Major)
                    Integer.TryParse(InfoFile.ReadLine(), UpdateInfo.Minor)
                    Integer.TryParse(InfoFile.ReadLine(), UpdateInfo.Build)
                    InfoFile.Close()
                    ' Versions are compared only when the remote record downloaded fully and its N
                    ' line matches the local one. Otherwise NeedsUpdate stays False.
                    If info.filled Then
                        ' we were able to get the version stuff

                        If info.N = UpdateInfo.N Then
                            If info.Major > UpdateInfo.Major Then
                                UpdateInfo.NeedsUpdate = True
                            End If


                            ' Worked example: remote 1.6.0 against local 1.5.9 passes this test.
                            ' Remote 2.0.0 against local 1.9.9 already passed the Major test, and
                            ' remote 1.4.9 against local 1.5.3 passes none of the three tests.
                            If info.Minor > UpdateInfo.Minor And info.Major >= UpdateInfo.Major Then
                                UpdateInfo.NeedsUpdate = True

                            End If

                            ' A newer build counts only when neither minor nor major is behind.
                            ' For example, remote 1.5.4 against local 1.5.3 needs an update.
                            If info.Build > UpdateInfo.Build And info.Minor >= UpdateInfo.Minor And info.Major >= UpdateInfo.Major Then
                                UpdateInfo.NeedsUpdate = True

                            End If
                        End If

                    End If

                    MyProgressBar.Value = 50
                    MyProgressBar.Refresh()
                    If UpdateInfo.NeedsUpdate Then
                        StartDownloader = True
                        Dim UpdateLocation As Uri = _
                                               New Uri("https://updates.example/nimbus/update//update.exe", UriKind.RelativeOrAbsolute)
                        Try
                            Dim result As Global.Microsoft.VisualBasic.MsgBoxResult = MsgBox("There is a new Update available that needs to be installed. Would you like to download, and install it now?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "Update")
                            If result = MsgBoxResult.Yes Then
                                ' From here on, the bar shows the download percentage instead of
                                ' the fixed stage markers used above.
                                MyProgressBar.Value = 0
                                MyProgressBar.Refresh()

                                LabelText.Text = "Downloading Updates"
                                TempForm.Refresh()

                                Dim MyClient As WebClient = New WebClient()
                                Try


                                    Dim IOP As New FileIOPermission(FileIOPermissionAccess.Read Or FileIOPermissionAccess.Write, My.Computer.FileSystem.SpecialDirectories.Temp)
                                    '  Allow write access to application directory in Vista
                                    IOP.AddPathList(FileIOPermissionAccess.Write, My.Application.Info.DirectoryPath & "\NimbusDownload\")
                                    IOP.AddPathList(FileIOPermissionAccess.Write, My.Application.Info.DirectoryPath & "\NimbusDownload\update.exe")

                                    ' If this demand or the download start throws, the catch below
                                    ' reports the failure through downloadedEvent. Working becomes
                                    ' False, so the wait loop is skipped and no installer is run.
                                    IOP.Demand()

                                    ' The handlers are attached before the download starts so that
                                    ' no progress or completion callback is missed.
                                    AddHandler MyClient.DownloadProgressChanged, AddressOf downloadProgress
                                    AddHandler MyClient.DownloadFileCompleted, AddressOf downloadedEvent
                                    MyClient.DownloadFileAsync(UpdateLocation, My.Computer.FileSystem.SpecialDirectories.Temp & "\update.exe")
                                Catch ex As Exception
                                    downloadedEvent(MyClient, New AsyncCompletedEventArgs(ex, False, Nothing))
                                End Try
                                ' Polls every 300 ms. DoEvents lets queued window messages run on
                                ' this thread, including WebClient callbacks posted to it, so that
                                ' downloadedEvent can clear Working. The window is re-shown if
                                ' something hid it.
                                Do While Working
                                    Application.DoEvents()
                                    Threading.Thread.Sleep(300)
                                    MyProgressBar.Value = ProgressDownloaded
                                    MyProgressBar.Refresh()
                                    TempForm.Refresh()
                                    If TempForm.Visible = False Then
                                        TempForm.Visible = True
                                    End If
                                Loop
                                ' The event is raised before the installer starts, so handlers can
                                ' prepare to shut down. The argument is True only for a download
                                ' that succeeded.
                                RaiseEvent UpdateCompleted(Not DownloadFailed)
                                If Not DownloadFailed Then
                                    ' Runs the downloaded file from the temp directory through the
                                    ' shell.
                                    Dim Process As New ProcessStartInfo(My.Computer.FileSystem.SpecialDirectories.Temp & "\update.exe")
                                    Process.UseShellExecute = True

                                    Diagnostics.Process.Start(Process)
                                End If
                            End If
                        Catch ex As Exception
                        Finally

                        End Try
                    Else
                        ' Not updating
                        StartDownloader = False
                        RaiseEvent UpdateCompleted(False)
                    End If
                Else
                    RaiseEvent UpdateCompleted(False)

                End If
            Catch ex As Exception
            End Try
            ' Reached even after the inner catch has swallowed an exception; the form itself is
            ' disposed in the outer Finally.
            MyProgressBar.Dispose()
            LabelText.Dispose()
        Catch ex As Exception
            ' Only exceptions thrown while building or showing the window, or while disposing its
            ' controls, reach this catch.
            Return False
        Finally
            TempForm.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Downloads the remote version record synchronously into the temp directory, then reads its
    ''' first four lines as N, Major, Minor and Build. filled is set True only after every step
    ''' succeeds; on any exception it stays False, and the caller then skips the comparison.
    ''' </summary>
    Private Shared Function ReadDownloadInfo() As VerInfo

        Dim UpdateLocation As Uri = New Uri("http://updates.example/nimbus/update/ver.info", UriKind.RelativeOrAbsolute)

        Dim DownloadReader As StreamReader
        Dim Vinfo As VerInfo = New VerInfo()
        Vinfo.filled = False

        Dim MyClient As WebClient = New WebClient()

        DownloadReader = Nothing
        Try
            Dim IOP As New FileIOPermission(FileIOPermissionAccess.Read Or FileIOPermissionAccess.Write, My.Computer.FileSystem.SpecialDirectories.Temp)
            IOP.AddPathList(FileIOPermissionAccess.Read Or FileIOPermissionAccess.Write, My.Computer.FileSystem.SpecialDirectories.Temp & "\ver.info")

            IOP.Demand()

            MyClient.DownloadFile(UpdateLocation, My.Computer.FileSystem.SpecialDirectories.Temp & "\ver.info")

            DownloadReader = New StreamReader(My.Computer.FileSystem.SpecialDirectories.Temp & "\ver.info")


            Vinfo.N = DownloadReader.ReadLine()
            ' A line that is not a number leaves the field at 0 but does not stop filled from
            ' being set.
            Integer.TryParse(DownloadReader.ReadLine(), Vinfo.Major)
            Integer.TryParse(DownloadReader.ReadLine(), Vinfo.Minor)
            Integer.TryParse(DownloadReader.ReadLine(), Vinfo.Build)
            Vinfo.filled = True
        Catch ex As Exception
        Finally

            ' The reader is closed only if it was opened, so a failed download or a failed
            ' permission demand leaves nothing to close.
            If Not (DownloadReader Is Nothing) Then
                DownloadReader.Close()
                DownloadReader.Dispose()

            End If
        End Try
        Return Vinfo

    End Function

End Class

''' <summary>
''' Runs a SceneSplash window on its own thread. The window fades in, stays until CloseSplash clears
''' Working, then fades out and closes.
''' </summary>
Public Class MainSplash

    ''' <summary>
    ''' Set by ShowSplash and cleared by CloseSplash or an allowed close. The splash thread holds
    ''' the window open only while it is True.
    ''' </summary>
    Private Shared Working As Boolean
    ' As with Assistant's progress window, the splash's thread works its window only while it fades
    ' in, with ShowSplash waiting, and while it fades out, with CloseSplash waiting for it to end.
    Private Shared Shown As Boolean
    ''' <summary>
    ''' The running splash thread, kept so that CloseSplash can join it. It is Nothing before
    ''' ShowSplash and after CloseSplash.
    ''' </summary>
    Private Shared Splash As Thread

    ''' <summary>
    ''' TextToShow is not read; ShowSplash passes Nothing.
    ''' </summary>
    Private Shared Sub Progress(ByVal TextToShow As Object)

        Dim time As Single
        Dim DeltaTime As Single
        Dim NewC As New SceneSplash()
        NewC.Opacity = 0.0
        NewC.TopMost = True
        NewC.Show()
        NewC.Focus()
        Dim mTimer As New Nimbus.DateTime
        Dim LastElapsed As Single = mTimer.GetElapsedTime()

        ' The opacity steps by 0.04 each time the accumulated values from GetElapsedTime reach
        ' 1/30. A full fade therefore takes 25 steps, about 25/30 of a second when the timer
        ' reports seconds.
        DeltaTime = 1 / 30

        While NewC.Opacity < 1
            LastElapsed = mTimer.GetElapsedTime()
            time += LastElapsed
            If time >= DeltaTime Then
                NewC.Opacity += 0.04
                NewC.Refresh()
                time = 0
            End If
        End While


        Try
            ' The closing guard is attached only after the fade-in, just before Shown releases the
            ' waiting ShowSplash.
            AddHandler NewC.FormClosing, AddressOf TempFormClosing
            Shown = True
            While Working
                ' Idles without pumping messages until CloseSplash or an allowed close clears
                ' Working.
                Threading.Thread.Sleep(100)
            End While
        Catch ex As Exception
        Finally
            ' The fade-out runs in Finally, so the window still fades and closes if the wait
            ' throws.
            time = 0
            Do While NewC.Opacity > 0
                LastElapsed = mTimer.GetElapsedTime()
                time += LastElapsed
                If time >= DeltaTime Then
                    NewC.Opacity -= 0.04
                    NewC.Refresh()
                    time = 0
                End If
            Loop

            NewC.Close()
            NewC = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' While Working is set, only task-manager, application-exit and Windows-shutdown closes are
    ''' allowed, and each clears Working so the splash thread starts its fade-out. Any other close
    ''' is cancelled.
    ''' </summary>
    Private Shared Sub TempFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        If Working Then
            If e.CloseReason = CloseReason.TaskManagerClosing Then
                e.Cancel = False
                Working = False
            ElseIf e.CloseReason = CloseReason.ApplicationExitCall Then
                e.Cancel = False
                Working = False
            ElseIf e.CloseReason = CloseReason.WindowsShutDown Then
                e.Cancel = False
                Working = False
            Else

                e.Cancel = True
            End If
        Else
            e.Cancel = False
        End If
    End Sub
    ''' <summary>
    ''' Returns only after the splash thread has faded the window out and closed it. Calling it
    ''' again, or before ShowSplash, does nothing beyond clearing Working.
    ''' </summary>
    Public Shared Sub CloseSplash()
        Working = False
        If Not Splash Is Nothing Then Splash.Join()
        Splash = Nothing
    End Sub
    ''' <summary>
    ''' Blocks the caller, polling every 10 ms, until the window has faded in or the thread has
    ''' died. This way an exception in the thread cannot hang startup.
    ''' </summary>
    Public Shared Sub ShowSplash(Optional ByVal Priority As ThreadPriority = Threading.ThreadPriority.Lowest)
        Dim MyThread As Thread = New Thread(New ParameterizedThreadStart(AddressOf Progress))
        Working = True
        Shown = False
        MyThread.Priority = Priority
        MyThread.Start(Nothing)
        Do Until Shown OrElse Not MyThread.IsAlive
            Thread.Sleep(10)
        Loop
        Splash = MyThread
    End Sub


End Class

''' <summary>
''' Holds shared file dialogs and a background busy window. Its members are all Shared.
''' </summary>
Public Class Assistant
    ''' <summary>
    ''' The busy window's loop in Progress runs while this is True; StartWorker sets it and
    ''' StopWorker or an allowed close clears it.
    ''' </summary>
    Private Shared Working As Boolean
    ' Mono's X11 driver lets one thread at a time read the X events: the progress window's thread reads
    ' them only while it opens its window, with StartWorker waiting, and StopWorker waits for it to end.
    Private Shared Shown As Boolean
    Private Shared Worker As Thread
    ''' <summary>
    ''' Read by LoadTexture to decide whether several textures can be picked at once.
    ''' </summary>
    Public Shared MultipleTextures As Boolean = False
    ''' <summary>
    ''' One open dialog shared by ImportGeometry, OpenScene and LoadTexture. Each of them calls
    ''' Reset first, so no settings carry over from another caller.
    ''' </summary>
    Friend Shared OpenXFileDialog As OpenFileDialog = New OpenFileDialog()
    ''' <summary>
    ''' Shared by SaveTexture and SaveMovie, and never reset, so a filter index or file name left by
    ''' one caller carries into the next.
    ''' </summary>
    Friend Shared TextureDialog As SaveFileDialog = New SaveFileDialog
    ''' <summary>
    ''' A private constructor means no instance can be created; all members are used through the
    ''' class.
    ''' </summary>
    Private Sub New()

    End Sub
    ''' <summary>
    ''' Returns every selected file, or Nothing on cancel. On OK, the folder of the first selected
    ''' file, with a trailing backslash, and the chosen filter are saved to settings for the next
    ''' import.
    ''' </summary>
    Public Shared Function ImportGeometry(ByVal LoadingDialogCaption As String) As String()
        OpenXFileDialog.Reset()
        OpenXFileDialog.AddExtension = True
        OpenXFileDialog.Filter = "Nimbus Scene File Format (*.ns)|*.ns|X File Format (*.x)|*.x|WaveFront File Format (*.obj)|*.obj|3D Studio File Format [ BETA VERSION ] (*.3ds)|*.3ds"
        OpenXFileDialog.FilterIndex = My.Settings.LastFileTypeIndex
        OpenXFileDialog.Multiselect = True
        OpenXFileDialog.InitialDirectory = My.Settings.LastImportFilePath
        Dim TheResult As DialogResult = OpenXFileDialog.ShowDialog()
        If TheResult = Windows.Forms.DialogResult.OK Then
            My.Settings.LastImportFilePath = IO.Path.GetDirectoryName(OpenXFileDialog.FileName) & "\"
            My.Settings.LastFileTypeIndex = OpenXFileDialog.FilterIndex
            My.Settings.Save()
            Return OpenXFileDialog.FileNames
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Returns one .ns path, or Nothing on cancel. Only the folder is remembered.
    ''' </summary>
    Public Shared Function OpenScene(ByVal LoadingDialogCaption As String) As String
        OpenXFileDialog.Reset()
        OpenXFileDialog.AddExtension = True
        OpenXFileDialog.Filter = "Nimbus Scene File Format (*.ns)|*.ns"
        OpenXFileDialog.Multiselect = False
        OpenXFileDialog.InitialDirectory = My.Settings.LastSceneFilePath
        Dim TheResult As DialogResult = OpenXFileDialog.ShowDialog()
        If TheResult = Windows.Forms.DialogResult.OK Then
            My.Settings.LastSceneFilePath = IO.Path.GetDirectoryName(OpenXFileDialog.FileName) & "\"
            My.Settings.Save()
            Return OpenXFileDialog.FileName
        Else
            Return Nothing
        End If

    End Function
    ''' <summary>
    ''' Returns the selected paths, or Nothing on cancel. With the default image list, the last
    ''' filter index is restored. A caller's filter starts at the index set by Reset.
    ''' </summary>
    Public Shared Function LoadTexture(ByVal LoadDialogCaption As String, Optional ByVal Filter As String = "") As String()
        Dim FilesToReturn As String() = Nothing
        OpenXFileDialog.Reset()
        OpenXFileDialog.Title = LoadDialogCaption


        OpenXFileDialog.InitialDirectory = My.Settings.LastTextureFilePath
        OpenXFileDialog.Multiselect = MultipleTextures
        If Filter = "" Then
            OpenXFileDialog.Filter = "BitMap (*.bmp)|*.bmp|Direct3D Textures (*.dds)|*.dds|Dib (*.dib)|*.dib|HDR(*.hdr)|*.hdr|Jpg (*.jpg)|*.jpg|PFM (*.pfm)|*.pfm|Portable Network Graphics (*.png)|*.png|PPM (*.ppm)|*.ppm|TGA (*.tga)|*.tga|All Image Files(*.bmp;*.dds;*.dib;*.hdr;*.jpg;*.pfm;*.png;*.ppm;*.tga)|*.bmp;*.dds;*.dib;*.hdr;*.jpg;*.pfm;*.png;*.ppm;*.tga"
            OpenXFileDialog.FilterIndex = My.Settings.LastTextureFileTypeIndex
        Else

            OpenXFileDialog.Filter = Filter
        End If


        If OpenXFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            FilesToReturn = OpenXFileDialog.FileNames
            My.Settings.LastTextureFilePath = IO.Path.GetDirectoryName(OpenXFileDialog.FileName) & "\"
            My.Settings.LastTextureFileTypeIndex = OpenXFileDialog.FilterIndex
            My.Settings.Save()


        End If
        Return FilesToReturn
    End Function

    ''' <summary>
    ''' Chooses an image format from the chosen extension for a plain texture. Any other resource
    ''' type is handed to its own Save with just the path.
    ''' </summary>
    Public Shared Sub SaveTexture(ByVal Texture As Nimbus.ITextureResource, ByVal SaveDialogCaption As String, Optional ByVal Filter As String = "")
        Dim TheResult As DialogResult

        If Filter = "" Then
            TextureDialog.Filter = "BMP (*.bmp)|*.bmp|DDS (*.dds)|*.dds|DIB (*.dib)|*.dib|HDR(*.hdr)|*.hdr|JPG (*.jpg)|*.jpg|PFM (*.pfm)|*.pfm|" & _
            "PNG (*.png)|*.png|PPM (*.ppm)|*.ppm|TGA (*.tga)|*.tga"
            TextureDialog.FilterIndex = My.Settings.LastTextureFileTypeIndex
        Else

            TextureDialog.Filter = Filter
            ' With a caller-supplied filter, the index is reset instead of using the remembered
            ' one.
            TextureDialog.FilterIndex = 0
        End If

        TextureDialog.InitialDirectory = My.Settings.LastTextureFilePath
        TextureDialog.Title = SaveDialogCaption
        TheResult = TextureDialog.ShowDialog()
        If TheResult = Windows.Forms.DialogResult.OK Then


            Dim Extension As String = IO.Path.GetExtension(TextureDialog.FileName)
            If Texture.TextureHandle.GetResourceType = Nimbus.TextureType.Texture Then
                ' a texture...
                Dim AcutalTexture As Nimbus.Texture = CType(Texture, Nimbus.Texture)
                ' The match is exact and case-sensitive, so a name whose extension is none of
                ' these nine lower-case forms saves nothing.
                Select Case Extension
                    Case ".bmp"
                        AcutalTexture.Save(TextureDialog.FileName, Microsoft.DirectX.Direct3D.ImageFileFormat.Bmp, False, -1)
                    Case ".dds"
                        AcutalTexture.Save(TextureDialog.FileName, Microsoft.DirectX.Direct3D.ImageFileFormat.Dds, False, -1)
                    Case ".dib"
                        AcutalTexture.Save(TextureDialog.FileName, Microsoft.DirectX.Direct3D.ImageFileFormat.Dib, False, -1)
                    Case ".hdr"
                        AcutalTexture.Save(TextureDialog.FileName, Microsoft.DirectX.Direct3D.ImageFileFormat.Hdr, False, -1)
                    Case ".jpg"
                        AcutalTexture.Save(TextureDialog.FileName, Microsoft.DirectX.Direct3D.ImageFileFormat.Jpg, False, -1)
                    Case ".pfm"
                        AcutalTexture.Save(TextureDialog.FileName, Microsoft.DirectX.Direct3D.ImageFileFormat.Pfm, False, -1)
                    Case ".png"
                        AcutalTexture.Save(TextureDialog.FileName, Microsoft.DirectX.Direct3D.ImageFileFormat.Png, False, -1)
                    Case ".ppm"
                        AcutalTexture.Save(TextureDialog.FileName, Microsoft.DirectX.Direct3D.ImageFileFormat.Ppm, False, -1)
                    Case ".tga"
                        AcutalTexture.Save(TextureDialog.FileName, Microsoft.DirectX.Direct3D.ImageFileFormat.Tga, False, -1)

                End Select
                If TextureDialog.FileName <> "" Then
                    ' Unlike the load dialogs, this folder is stored without a trailing backslash.
                    ' Settings are updated only in the plain-texture branch.
                    My.Settings.LastTextureFilePath = IO.Path.GetDirectoryName(TextureDialog.FileName)
                    My.Settings.LastTextureFileTypeIndex = TextureDialog.FilterIndex
                    My.Settings.Save()
                End If
            Else

                ' a cubemap
                Texture.Save(TextureDialog.FileName)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the chosen .asf or .wmv path, or an empty string on cancel. Settings are not
    ''' updated.
    ''' </summary>
    Public Shared Function SaveMovie(ByVal SaveDialogCaption As String) As String

        TextureDialog.Filter = "ASF (*.asf)|*.asf|WMV (*.wmv)|*.wmv"
        TextureDialog.InitialDirectory = My.Settings.LastTextureFilePath
        TextureDialog.Title = SaveDialogCaption
        Dim TheResult As DialogResult = TextureDialog.ShowDialog()
        If TheResult = Windows.Forms.DialogResult.OK Then
            Return TextureDialog.FileName
        Else
            Return ""
        End If

    End Function
    ''' <summary>
    ''' Body of the busy window's thread. It builds the same window as StartDownloader, pumps
    ''' messages briefly so the window appears, then sets Shown and animates the bar until Working
    ''' is cleared.
    ''' </summary>
    Public Shared Sub Progress(ByVal TextToShow As Object)
        Dim TempForm As Form = New Form
        Try

            TempForm.Height = My.Computer.Screen.WorkingArea.Height / 10
            TempForm.Width = My.Computer.Screen.WorkingArea.Width / 5
            TempForm.StartPosition = FormStartPosition.CenterScreen

            TempForm.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
            TempForm.MinimizeBox = False
            TempForm.MaximizeBox = False
            TempForm.ControlBox = False
            TempForm.ShowIcon = False
            TempForm.ShowInTaskbar = False
            TempForm.TopMost = True
            TempForm.Opacity = 0.7

            Dim MyProgressBar As ProgressBar = New ProgressBar
            MyProgressBar.Width = TempForm.ClientRectangle.Width - 8
            MyProgressBar.Height = 14
            MyProgressBar.Left = 4
            MyProgressBar.Top = (TempForm.ClientRectangle.Height / 2) - (MyProgressBar.Top / 2)
            MyProgressBar.Style = ProgressBarStyle.Continuous
            MyProgressBar.Maximum = 100
            MyProgressBar.Minimum = 0
            MyProgressBar.Step = 1
            MyProgressBar.PerformLayout()

            Dim LabelText As Label = New Label
            LabelText.Text = TextToShow
            LabelText.Left = MyProgressBar.Left
            LabelText.AutoSize() = True
            LabelText.Top = MyProgressBar.Top - LabelText.Height - 2

            TempForm.Controls.Add(MyProgressBar)
            TempForm.Controls.Add(LabelText)

            AddHandler TempForm.FormClosing, AddressOf TempFormClosing
            TempForm.Show()
            TempForm.Visible = True
            MyProgressBar.Visible = True
            LabelText.Visible = True

            TempForm.Refresh()
            ' Ten passes of DoEvents plus a 10 ms sleep let the window paint before Shown releases
            ' StartWorker.
            For Pump As Integer = 1 To 10
                Application.DoEvents()
                Thread.Sleep(10)
            Next
            Shown = True
            Dim Tick As Integer = 0
            Do While Working
                Tick += 1
                ' The bar advances once every 30 ticks of 10 ms, about every 300 ms. After 100 it
                ' wraps back to 0 and then to 1, so a full sweep takes about 30 seconds.
                If Tick >= 30 Then
                    Tick = 0
                    If MyProgressBar.Value = MyProgressBar.Maximum Then
                        MyProgressBar.Value = 0
                    End If
                    MyProgressBar.Value += 1
                    MyProgressBar.Refresh()
                    TempForm.Refresh()
                    If TempForm.Visible = False Then
                        TempForm.Visible = True
                    End If
                End If
                Thread.Sleep(10)
            Loop
            MyProgressBar.Dispose()
            LabelText.Dispose()
        Catch ex As Exception
        Finally
            TempForm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Same rule as the splash's guard: while Working is set, only task-manager, application-exit
    ''' and shutdown closes pass, and each clears Working; any other close is cancelled.
    ''' </summary>
    Private Shared Sub TempFormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs)
        If Working Then
            If e.CloseReason = CloseReason.TaskManagerClosing Then
                e.Cancel = False
                Working = False
            ElseIf e.CloseReason = CloseReason.ApplicationExitCall Then
                e.Cancel = False
                Working = False
            ElseIf e.CloseReason = CloseReason.WindowsShutDown Then
                e.Cancel = False
                Working = False
            Else

                e.Cancel = True
            End If
        Else
            e.Cancel = False
        End If
    End Sub
    ''' <summary>
    ''' Waits until the busy window's thread has disposed its window. Calling it again, or without
    ''' StartWorker, only clears Working.
    ''' </summary>
    Public Shared Sub StopWorker()
        Working = False
        If Not Worker Is Nothing Then Worker.Join()
        Worker = Nothing
    End Sub
    ''' <summary>
    ''' Blocks the caller in 10 ms polls until the window is shown or its thread has ended.
    ''' </summary>
    Public Shared Sub StartWorker(ByVal Text As String, Optional ByVal Priority As ThreadPriority = Threading.ThreadPriority.Lowest)
        Dim MyThread As Thread = New Thread(New ParameterizedThreadStart(AddressOf Progress))
        Working = True
        Shown = False
        MyThread.Priority = Priority
        MyThread.Start(Text)
        Do Until Shown OrElse Not MyThread.IsAlive
            Thread.Sleep(10)
        Loop
        Worker = MyThread
    End Sub
    ''' <summary>
    ''' Disposes both shared dialogs. The fields keep their references afterwards.
    ''' </summary>
    Public Shared Sub Dispose()
        If Not OpenXFileDialog Is Nothing Then
            OpenXFileDialog.Dispose()
        End If
        If Not TextureDialog Is Nothing Then
            TextureDialog.Dispose()
        End If
    End Sub

End Class
