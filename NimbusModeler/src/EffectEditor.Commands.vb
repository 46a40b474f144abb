' Editor form for effect source text: compiling expands #include directives into a copy of the
' text, builds a Nimbus.Effect from it to report errors and warnings in TextBox1, and then raises
' EffectCompiled with the expanded text and the shader flags chosen in the menus. Expansion
' recurses through PerformInclude and IncludeOnce, which share IncludeStack so that a file already
' being expanded is not expanded inside itself. Open, New, Save and closing share the CHANGED flag
' and the EffectFileLoad path: TextChanged sets CHANGED, and each load or save clears it
' afterwards. The status label follows the caret's one-based line on keys, clicks and scrolls.
Partial Public Class EffectEditor
    Inherits System.Windows.Forms.Form

    ' Full paths of the include files currently being expanded.
    Private IncludeStack As New System.Collections.Generic.List(Of String)

    Private Sub ToolStripButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CompileToolStripButton.Click
        Dim EffectString As String
        Dim MyEffect As Nimbus.Effect = Nothing
        Dim Flags As Microsoft.DirectX.Direct3D.ShaderFlags

        ' Flags starts with no bits set. Debug is assigned rather than OR-ed in, so it must be
        ' applied first; each later check adds its bits to what is already there.
        If DebugginEnabledToolStripMenuItem.Checked Then Flags = Microsoft.DirectX.Direct3D.ShaderFlags.Debug
        If ForceSoftwareShadersToolStripMenuItem.Checked Then Flags = Flags Or Microsoft.DirectX.Direct3D.ShaderFlags.ForcePixelShaderSoftwareNoOptimizations Or Microsoft.DirectX.Direct3D.ShaderFlags.ForceVertexShaderSoftwareNoOptimizations
        If NoPreShadersToolStripMenuItem.Checked Then Flags = Flags Or Microsoft.DirectX.Direct3D.ShaderFlags.NoPreshader
        If NoOptimizationsToolStripMenuItem.Checked Then Flags = Flags Or Microsoft.DirectX.Direct3D.ShaderFlags.SkipOptimization

        ' Empty or whitespace-only text returns before the worker starts or the editor is
        ' disabled, so nothing needs undoing.
        If EditEffect.Text Is Nothing Then Exit Sub
        If LTrim(RTrim(EditEffect.Text)) = "" Then Exit Sub
        ' Every exit after this point calls StopWorker: the include failure path does it
        ' explicitly, and the compile paths do it in Finally.
        Assistant.StartWorker("Compiling Effect...", System.Threading.ThreadPriority.Lowest)

        EditEffect.Enabled = False
        TextBox1.Text = "Compiling..." & vbNewLine
        TextBox1.Refresh()

        MyEffect = New Nimbus.Effect
        ' Only this local copy is expanded, so the editor keeps its #include lines.
        EffectString = EditEffect.Text
        ' If expansion throws, the error is shown and the compile stops, since PerformInclude
        ' edits the text in place.
        Try
            Dim IncludePath As String = ""
            ' The loaded file's folder, with a trailing backslash, becomes the prefix for include
            ' names that are not found as given. With no file loaded the prefix is empty, so names
            ' resolve only from the current directory.
            If Not String.IsNullOrEmpty(EffectFileLoad) Then IncludePath = System.IO.Path.GetDirectoryName(EffectFileLoad) & "\"
            PerformInclude(EffectString, IncludePath)
        Catch ex As Exception
            TextBox1.Text += ex.Message & vbNewLine
            EditEffect.Enabled = True
            Assistant.StopWorker()
            Exit Sub
        End Try

        Try
            Dim ErrorReturn As String = ""

            ' Text that Create leaves in ErrorReturn is shown, but the run still reports success
            ' and raises EffectCompiled; only a thrown NimbusEffectException suppresses the event.
            MyEffect.Create(EffectString, ErrorReturn, Nothing)

            If ErrorReturn <> "" Then
                TextBox1.Text += ErrorReturn & vbNewLine
            End If
            TextBox1.Text += "Effect compiled."
            TextBox1.Refresh()

            ' The effect is built only to validate the source. It is disposed before the event,
            ' which carries the source text and flags, not the compiled object.
            MyEffect.Dispose()
            MyEffect = Nothing

            'Fire off the compile event
            RaiseEvent EffectCompiled(EffectString, Flags)

        Catch ex As Nimbus.NimbusEffectWarningException
            ' A warning exception counts as success: its message is shown and the same event is
            ' raised as on the normal path.
            TextBox1.Text += ex.Message & vbNewLine
            MyEffect.Dispose()
            MyEffect = Nothing
            TextBox1.Text += "Effect compiled."
            TextBox1.Refresh()

            ' We need to create a effect in any case even if we get warning :)
            RaiseEvent EffectCompiled(EffectString, Flags)
        Catch ex As Nimbus.NimbusEffectException
            ' On a compile error the message is shown and no event is raised.
            MyEffect.Dispose()
            MyEffect = Nothing
            TextBox1.Text += ex.Message & vbNewLine
        Finally
            ' Finally runs on success, warning and error alike, so the editor is always re-enabled
            ' and the worker stopped.
            EditEffect.Enabled = True
            Assistant.StopWorker()
        End Try
    End Sub

    ''' <summary>
    ''' Replaces each "#include" directive in EffectFile, in place, with the named file's text
    ''' wrapped in newlines; that text is first expanded the same way through IncludeOnce. A
    ''' directive whose file cannot be found is removed, and nothing is inserted in its place.
    ''' </summary>
    Private Sub PerformInclude(ByRef EffectFile As String, ByVal EffectFilePath As String)
        Dim IncludeCounter As Integer = 0

        Do
            'Returns -1 if the substring is not within the string
            IncludeCounter = EffectFile.IndexOf("#include", IncludeCounter)

            If IncludeCounter >= 0 Then
                'We must seperate the name of the include file
                ' The name stands on the directive's line; a directive without one is left as it is.
                Dim IncludeLineEnd As Integer = EffectFile.IndexOf(vbLf, IncludeCounter)
                ' On a last line with no line feed, the end of the line is the end of the text.
                If IncludeLineEnd < 0 Then IncludeLineEnd = EffectFile.Length
                ' The search is limited to the directive's own line, so a quote or "<" on a later
                ' line is never taken as the name. For "#include "a.fxh"" starting at index 10,
                ' IncludeOpen is 19.
                Dim IncludeOpen As Integer = EffectFile.IndexOfAny(New Char() {"<"c, """"c}, IncludeCounter, IncludeLineEnd - IncludeCounter)
                Dim IncludeIndexEnd As Integer = -1
                If IncludeOpen >= 0 AndAlso EffectFile.Chars(IncludeOpen) = """"c Then
                    ' The closing mark must match the opening one: a quote closes a quote, and ">"
                    ' closes "<".
                    IncludeIndexEnd = EffectFile.IndexOf(""""c, IncludeOpen + 1, IncludeLineEnd - IncludeOpen - 1)
                ElseIf IncludeOpen >= 0 Then
                    IncludeIndexEnd = EffectFile.IndexOf(">"c, IncludeOpen + 1, IncludeLineEnd - IncludeOpen - 1)
                End If
                If IncludeIndexEnd < 0 Then
                    ' Skipping past the keyword keeps the next IndexOf from finding the same
                    ' unclosed directive again.
                    IncludeCounter += "#include".Length
                    Continue Do
                End If
                ' Takes the text from "#include" through the closing ">" or quote. For "#include
                ' <lib//n.fxh>" the name becomes "lib\n.fxh".
                Dim IncludeString As String = EffectFile.Substring(IncludeCounter, IncludeIndexEnd - IncludeCounter + 1)
                ' IncludeBegin is the opening mark's offset inside IncludeString. In the example
                ' above it is 9, IncludeString is 16 characters long, and Substring(10, 5) yields
                ' "a.fxh" without the quotes.
                Dim IncludeBegin As Integer = IncludeOpen - IncludeCounter
                Dim IncludeFileName As String = IncludeString.Substring(IncludeBegin + 1, IncludeString.Length - IncludeBegin - 2)

                If IncludeFileName.Contains("//") Then
                    IncludeFileName = IncludeFileName.Replace("//", "\")
                End If

                ' A doubled backslash is collapsed to one, so both spellings give the same path.
                If IncludeFileName.Contains("\\") Then
                    IncludeFileName = IncludeFileName.Replace("\\", "\")
                End If

                'We can store the include file in a string here...
                Dim IncludeString2 As String = ""
                ' The name is first tried as given (absolute or relative to the current
                ' directory), then with the effect folder prefixed.
                If System.IO.File.Exists(IncludeFileName) = False Then
                    'Try to sneak out the folder under the executable...
                    If System.IO.File.Exists(EffectFilePath & IncludeFileName) = False Then
                        ' IncludeString2 stays empty, so the directive is removed and nothing
                        ' replaces it.
                        TextBox1.Text += "Includ file: " & IncludeFileName & " ---> WAS NOT FOUND" & vbNewLine
                    Else
                        ' The prefixed name is kept so that IncludeOnce derives its full-path key
                        ' from the file actually read.
                        IncludeFileName = EffectFilePath & IncludeFileName
                        ' This read is outside any Try, so a failure here propagates to the
                        ' compile handler's first Catch, which shows it and stops the compile.
                        IncludeString2 = System.IO.File.ReadAllText(IncludeFileName)
                        'Do some RECURSION!!!
                        IncludeOnce(IncludeString2, IncludeFileName, EffectFilePath)
                    End If
                Else
                    Try
                        ' Any exception from this read, or from the nested expansion, is caught
                        ' here and reported as "not found".
                        IncludeString2 = System.IO.File.ReadAllText(IncludeFileName)
                        'Do some RECURSION!!!
                        IncludeOnce(IncludeString2, IncludeFileName, EffectFilePath)
                    Catch ex As Exception
                        TextBox1.Text += "Includ file: " & IncludeFileName & " ---> WAS NOT FOUND" & vbNewLine
                    End Try
                End If

                ' Only the text from "#include" through the closing mark is removed; anything
                ' after it on that line stays.
                EffectFile = EffectFile.Remove(IncludeCounter, IncludeIndexEnd - IncludeCounter + 1)

                ' IncludeCounter is not advanced, so the next search starts at the inserted text.
                ' Nested directives in that text have already been expanded or removed; only
                ' unclosed ones remain, and they are skipped again.
                If IncludeString2 <> "" Then
                    ' The surrounding newlines keep the inserted text off the lines before and
                    ' after the directive.
                    EffectFile = EffectFile.Insert(IncludeCounter, (vbNewLine & IncludeString2) & vbNewLine)
                End If
            End If
        Loop Until IncludeCounter < 0
    End Sub

    ' Expands the includes of a file unless that file is already being expanded.
    Private Sub IncludeOnce(ByRef IncludeString2 As String, ByVal IncludeFileName As String, ByVal EffectFilePath As String)
        ' Lower-cased full paths make different spellings of one file match; for example,
        ' "Lib\N.FXH" and "lib\n.fxh" in the same folder give the same key.
        Dim FullName As String = System.IO.Path.GetFullPath(IncludeFileName).ToLowerInvariant()
        ' A file that is already on the stack is including itself through a chain. Its text is
        ' emptied, so the directive is dropped and the recursion ends.
        If IncludeStack.Contains(FullName) Then
            IncludeString2 = ""
            Return
        End If
        IncludeStack.Add(FullName)
        Try
            PerformInclude(IncludeString2, EffectFilePath)
        Finally
            ' Removing the key in Finally leaves the stack empty even after a failed read. As a
            ' result, the same file can be included several times side by side; only nesting
            ' within itself is blocked.
            IncludeStack.Remove(FullName)
        End Try
    End Sub

    ''' <summary>
    ''' A save is offered only when the loaded file still exists on disk; text that was never saved
    ''' closes without a prompt. OK from the message box is taken as the Save choice.
    ''' </summary>
    Private Sub EffectEditor_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If CHANGED = True Then
            If EffectFileLoad IsNot Nothing AndAlso EffectFileLoad <> "" AndAlso System.IO.File.Exists(EffectFileLoad) Then
                Dim result As System.Windows.Forms.DialogResult = UIMessageBox.MessageBox("Effect", "Will you like to save changes to the file?", MessageType.Exclamation, "Save", "Don't Save")
                If result = Windows.Forms.DialogResult.OK Then
                    System.IO.File.WriteAllLines(EffectFileLoad, EditEffect.Lines, System.Text.Encoding.Unicode)
                    CHANGED = False
                End If
            End If
        End If
        ' The path is cleared on every close, whether or not anything was saved.
        EffectFileLoad = ""
    End Sub

    Private Sub EffectEditor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ToolStripProgressBar1.Alignment = ToolStripItemAlignment.Right
        ' GetLineFromCharIndex is zero-based, so 1 is added for display.
        ToolStripStatusLabel1.Text = "Line: " & (EditEffect.GetLineFromCharIndex(EditEffect.SelectionStart) + 1).ToString
        EditEffect.Focus()
    End Sub

    <System.Security.Permissions.FileIOPermission(System.Security.Permissions.SecurityAction.Demand)> _
    Private Sub SaveToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveToolStripButton.Click
        ' If the loaded file still exists, it is overwritten in place as UTF-16 lines and the
        ' dialog is skipped; otherwise control falls through to Save As.
        If EffectFileLoad IsNot Nothing AndAlso EffectFileLoad <> "" AndAlso System.IO.File.Exists(EffectFileLoad) Then
            Try
                System.IO.File.WriteAllLines(EffectFileLoad, EditEffect.Lines, System.Text.Encoding.Unicode)
                CHANGED = False
                Return
            Catch UnauthEx As UnauthorizedAccessException
                ' We cannot access the path in which we loaded the file (Vista or Windows 7 program files error possibly)
                Dim result As Windows.Forms.DialogResult = UIMessageBox.MessageBox("Unauthorized Access", "The application does not have access to the following path: " & System.IO.Path.GetDirectoryName(EffectFileLoad) & vbNewLine & _
                        "Would you like to save this file to another location?", MessageType.Exclamation, "Ok", "Cancel")
                ' Cancel ends the save; Ok falls through to the Save As dialog.
                If result = Windows.Forms.DialogResult.Cancel Then Return
            End Try
        End If

        ' This dialog is reached when no file is loaded, the loaded file is gone, or access was
        ' denied and the user chose Ok.
        Dim SaveDialog As New SaveFileDialog
        SaveDialog.Title = "Save file as:"
        SaveDialog.Filter = "DirectX Format (*.fx)|*.fx|Fx Include (*.fxh)|*.fxh|All Files (*.*)|*.*"
        SaveDialog.InitialDirectory = My.MySettings.Default.LastEffectFilePath

        Dim SaveResult As Windows.Forms.DialogResult = SaveDialog.ShowDialog(Me)
        If SaveResult = Windows.Forms.DialogResult.OK Then
            ' EffectFileLoad is not updated here, so a later Save shows this dialog again unless a
            ' file has been opened.
            System.IO.File.WriteAllLines(SaveDialog.FileName, EditEffect.Lines, System.Text.Encoding.Unicode)
            CHANGED = False
            ' The folder is remembered with a trailing backslash and used as the starting
            ' directory of both dialogs.
            My.MySettings.Default.LastEffectFilePath = System.IO.Path.GetDirectoryName(SaveDialog.FileName) & "\"
            My.MySettings.Default.Save()
        End If
    End Sub

    Private Sub OpenToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenToolStripButton.Click
        ' The save offer happens before the open dialog. If that dialog is then cancelled, the
        ' save, if any, has already happened.
        If CHANGED = True Then
            Dim result As System.Windows.Forms.DialogResult = UIMessageBox.MessageBox("Effect Editor...", "Would You like to save changes to this effect?", MessageType.Exclamation, "Yes", "No")
            If result = Windows.Forms.DialogResult.OK Then
                SaveToolStripButton_Click(sender, e)
            End If
        End If

        Dim LoadDialog As New OpenFileDialog
        LoadDialog.Title = "Open for Insersion as:"
        LoadDialog.Filter = "DirectX Format (*.fx)|*.fx|Fx Include (*.fxh)|*.fxh|All Files (*.*)|*.*"
        LoadDialog.InitialDirectory = My.MySettings.Default.LastEffectFilePath

        Dim result2 As Windows.Forms.DialogResult = LoadDialog.ShowDialog(Me)
        If result2 = Windows.Forms.DialogResult.OK Then
            ' The path is set before the text, so a Save immediately after opening writes back to
            ' this file.
            EffectFileLoad = LoadDialog.FileName
            ' Setting Lines raises TextChanged, so CHANGED is reset right after a file is
            ' opened.
            EditEffect.Lines = System.IO.File.ReadAllLines(EffectFileLoad)
            CHANGED = False
            ' The last-used folder is shared with the save dialog through the settings.
            My.MySettings.Default.LastEffectFilePath = System.IO.Path.GetDirectoryName(LoadDialog.FileName) & "\"
            My.MySettings.Default.Save()
            EditEffect.Focus()
        End If
    End Sub

    Private Sub NewToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewToolStripButton.Click
        ' If the user declines the save, the current text is discarded without further prompts.
        If CHANGED = True Then
            Dim result As System.Windows.Forms.DialogResult = UIMessageBox.MessageBox("Effect Editor...", "Would You like to save changes to this effect?", MessageType.Exclamation, "Yes", "No")
            If result = Windows.Forms.DialogResult.OK Then
                SaveToolStripButton_Click(sender, e)
            End If
        End If
        ' This sets the property, which raises TextChanged, so CHANGED is reset afterwards.
        ' EffectFileLoad is cleared, so a later Save asks for a file name.
        EffectString = ""
        CHANGED = False
        EffectFileLoad = ""
    End Sub

    ''' <summary>
    ''' Each clipboard handler serves both the toolbar button and the context-menu item.
    ''' </summary>
    Private Sub CutToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CutToolStripButton.Click, ToolStripMenuItemCut.Click
        EditEffect.Cut()
    End Sub

    Private Sub CopyToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopyToolStripButton.Click, ToolStripMenuItemCopy.Click
        EditEffect.Copy()
    End Sub

    Private Sub PasteToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PasteToolStripButton.Click, ToolStripMenuItemPaste.Click
        EditEffect.Paste()
    End Sub

    Private Sub EditEffect_HScroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditEffect.HScroll
        ToolStripStatusLabel1.Text = "Line: " & (EditEffect.GetLineFromCharIndex(EditEffect.SelectionStart) + 1).ToString
    End Sub
    ''' <summary>
    ''' KeyDown, KeyPress and PreviewKeyDown fire before the key moves the caret, so KeyUp is the
    ''' handler that shows the position after the keystroke.
    ''' </summary>
    Private Sub EditEffect_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EditEffect.KeyDown
        ToolStripStatusLabel1.Text = "Line: " & (EditEffect.GetLineFromCharIndex(EditEffect.SelectionStart) + 1).ToString
    End Sub
    Private Sub EditEffect_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles EditEffect.KeyPress
        ToolStripStatusLabel1.Text = "Line: " & (EditEffect.GetLineFromCharIndex(EditEffect.SelectionStart) + 1).ToString
    End Sub
    Private Sub EditEffect_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles EditEffect.KeyUp
        ToolStripStatusLabel1.Text = "Line: " & (EditEffect.GetLineFromCharIndex(EditEffect.SelectionStart) + 1).ToString
    End Sub
    Private Sub EditEffect_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles EditEffect.MouseClick
        ToolStripStatusLabel1.Text = "Line: " & (EditEffect.GetLineFromCharIndex(EditEffect.SelectionStart) + 1).ToString
    End Sub
    Private Sub EditEffect_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles EditEffect.PreviewKeyDown
        ToolStripStatusLabel1.Text = "Line: " & (EditEffect.GetLineFromCharIndex(EditEffect.SelectionStart) + 1).ToString
    End Sub
    Private Sub EditEffect_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditEffect.TextChanged
        ToolStripStatusLabel1.Text = "Line: " & (EditEffect.GetLineFromCharIndex(EditEffect.SelectionStart) + 1).ToString
        ' Every text change, including ones made from code through EffectString or Lines, sets the
        ' flag; this is why loads and New clear it afterwards.
        CHANGED = True
    End Sub
    Private Sub EditEffect_VScroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles EditEffect.VScroll
        ToolStripStatusLabel1.Text = "Line: " & (EditEffect.GetLineFromCharIndex(EditEffect.SelectionStart) + 1).ToString
    End Sub
    Private Sub SelectAllToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectAllToolStripMenuItem.Click
        EditEffect.SelectAll()
    End Sub

    ''' <summary>
    ''' Sets or gets the editable text dedicated to the Effect Editor's main text box.
    ''' </summary>
    ''' <value>A string to which to update the effect editor's text box.</value>
    ''' <returns>The current string in the effect editor's text box.</returns>
    ''' <remarks>Will not refresh any other builders or add data to an effect in ram.</remarks>
    Public Property EffectString() As String
        Get
            Return EditEffect.Text
        End Get
        Set(ByVal value As String)
            ' Setting the text raises TextChanged, which marks the editor as changed.
            EditEffect.Text = value
        End Set
    End Property
End Class
