' Turns a pass's script annotation into render commands, compiles effect source into a compiled
' stream, and forwards typed values to effect parameters. The two Compile overloads share the
' fields Compiled, FXCompiler, StreamReader, stringbackup, streambackup and FilePath1. They open a
' compiler from one source, jump to the label there to compile, then dispose the compiler and the
' reader so the next call starts clean. Every parameter setter ends in FX.SetValue, either with a
' given handle or with a handle built from a name, so FX must already exist. The matrix setters
' can invert and/or transpose before uploading.
Imports Microsoft.DirectX.Direct3D 'Used for ShaderFlags
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices

Partial Public Class Effect
    Implements IResource

    ''' <summary>
    ''' Reads the annotation as a list of commands, each ending in ";", and appends SetTarget,
    ''' DrawBuffer and Clear commands to Pass.Script in the order they appear. Device-limit problems
    ''' are appended to WarningString; unknown keywords and unmatched names are skipped without any
    ''' message.
    ''' </summary>
    Private Sub AddScript(ByVal Pass As Pass, ByVal annot As Annotation, ByRef WarningString As String)
        ' Lowercasing here makes keyword checks case-insensitive, and parameter names are
        ' lowercased before they are compared, so names match regardless of case.
        Dim remain As String = CStr(annot.Value).ToLower()
        Dim pos As Integer = 0
        Dim clear As ClearCommand = Nothing
        ' Text after the last ";" is never handled. For "clear=color;draw=buffer", the first pass
        ' takes "clear=color;" and leaves "draw=buffer". On the next pass IndexOf gives -1,
        ' tosearch becomes "", and the loop ends, so the draw is dropped.
        While (pos >= 0)
            pos = remain.IndexOf(";")
            ' When pos is -1, Substring(0, 0) gives an empty string that matches no keyword, and
            ' Remove(0, 0) leaves remain unchanged.
            Dim tosearch As String = LTrim(remain.Substring(0, pos + 1))
            remain = remain.Remove(0, pos + 1)
            ' Only the value "buffer" produces a command; any other draw value is ignored.
            If tosearch.StartsWith("draw") Then
                tosearch = tosearch.Remove(0, tosearch.IndexOf("=") + 1)
                tosearch = tosearch.Replace(";", "")
                tosearch = LTrim(RTrim(tosearch))
                If tosearch.ToLower = "buffer" Then
                    Dim DrawBuffer As New DrawBufferCommand
                    Pass.Script.Commands.Add(DrawBuffer)
                End If
            ElseIf tosearch.StartsWith("rendercolortarget") Then
                ' Keeps the full entry so the target index can be read from the keyword part
                ' before "=".
                Dim tosearch1 As String = tosearch
                tosearch = tosearch.Remove(0, tosearch.IndexOf("=") + 1)
                Dim index As String = ""
                ' Collects every digit before the first "=" or ";". For example
                ' "rendercolortarget1=tex;" gives "1", while "rendercolortarget=tex;" gives "" and
                ' TargetIndex is left unset.
                For i As Integer = 0 To tosearch1.Length - 1
                    If (tosearch1.Chars(i) = "=") Then Exit For
                    If (tosearch1.Chars(i) = ";") Then Exit For
                    If Char.IsNumber(tosearch1.Chars(i)) Then index = index & tosearch1.Chars(i)
                Next
                Dim index1 As Integer = 0
                tosearch = tosearch.Replace(";", "")
                tosearch = LTrim(RTrim(tosearch))
                Dim cmd As New SetTargetCommand(SetTargetCommand.RenderTargetType.RenderColorTarget)
                If Not index = "" Then
                    If Integer.TryParse(index, index1) Then
                        ' The index must be below the device's MaxNumberOfRenderTargets. If it is
                        ' not, a warning is added, TargetIndex stays unset, and the command is
                        ' still processed below.
                        If index1 < StrongInternals.CoreReference.CoreCapabilities.MaxNumberOfRenderTargets Then
                            cmd.TargetIndex = index1
                        Else
                            WarningString = WarningString & "The current Direct3D Device does not provide support for the specified render target Index:" & index1 & vbNewLine & "Maximum Number of Render Targets supported is: " & StrongInternals.CoreReference.CoreCapabilities.MaxNumberOfRenderTargets.ToString
                        End If
                    End If
                End If
                ' An empty value after "=" means restore the default target, so no parameter
                ' lookup happens.
                If tosearch = "" Then
                    cmd.RestoreTarget = True
                    cmd.IsSurface = False
                    Pass.Script.Commands.Add(cmd)
                ElseIf (LTrim(RTrim(tosearch)).Length) > 0 Then
                    ' Parameters and Parameters1 are read at the same index j, so both lists must
                    ' describe the same parameter at each position. The first name match ends the
                    ' search whether or not a command was added.
                    For j As Integer = 0 To Parameters.Count - 1
                        If Parameters(j).Name.ToLower = tosearch Then
                            If Parameters(j).ParameterType = EffectParameterType.D3DTEXTURE Then
                                ' A texture parameter with no value adds nothing, so this entry
                                ' produces no command.
                                If Parameters1(j).ParameterValue Is Nothing Then
                                Else
                                    cmd.TargetParameterIndex = j
                                    cmd.RenderTarget = Parameters1(j).ParameterValue
                                    cmd.IsSurface = False
                                    Pass.Script.Commands.Add(cmd)
                                    ' Records which parameter is bound as a target for this pass's
                                    ' script.
                                    Pass.Script.RenderTargetParameterIndices.Add(j)
                                End If
                            ElseIf Parameters1(j).ParameterType = EffectParameterType.Surface Then
                                ' A surface parameter is used only when its value really is a
                                ' Direct3D Surface; otherwise the entry produces no command.
                                If Not Parameters1(j).ParameterValue Is Nothing AndAlso TypeOf (Parameters1(j).ParameterValue) Is Microsoft.DirectX.Direct3D.Surface Then
                                    cmd.TargetParameterIndex = j
                                    cmd.RenderTargetSurface = Parameters1(j).ParameterValue
                                    cmd.IsSurface = True
                                    Pass.Script.RenderTargetParameterIndices.Add(j)
                                    Pass.Script.Commands.Add(cmd)
                                Else
                                End If
                            Else
                            End If
                            Exit For
                        End If
                    Next
                End If
            ElseIf tosearch.StartsWith("renderdepthstenciltarget") Then
                ' Same handling as the colour target, except that no index is parsed from the
                ' keyword.
                tosearch = tosearch.Remove(0, tosearch.IndexOf("=") + 1)
                tosearch = tosearch.Replace(";", "")
                tosearch = LTrim(RTrim(tosearch))
                Dim cmd As New SetTargetCommand(SetTargetCommand.RenderTargetType.DepthStencilTarget)
                If tosearch = "" Then
                    cmd.RestoreTarget = True
                    cmd.IsSurface = False
                    Pass.Script.Commands.Add(cmd)
                ElseIf (LTrim(RTrim(tosearch)).Length) > 0 Then
                    For j As Integer = 0 To Parameters.Count - 1
                        If Parameters(j).Name.ToLower = tosearch Then
                            If Parameters(j).ParameterType = EffectParameterType.D3DTEXTURE Then
                                If Parameters1(j).ParameterValue Is Nothing Then
                                Else
                                    cmd.TargetParameterIndex = j
                                    cmd.RenderTarget = Parameters1(j).ParameterValue
                                    cmd.IsSurface = False
                                    Pass.Script.Commands.Add(cmd)
                                    Pass.Script.RenderTargetParameterIndices.Add(j)
                                End If
                            ElseIf Parameters1(j).ParameterType = EffectParameterType.Surface Then
                                If Not (Parameters1(j).ParameterValue Is Nothing) AndAlso TypeOf (Parameters1(j).ParameterValue) Is Microsoft.DirectX.Direct3D.Surface Then
                                    cmd.TargetParameterIndex = j
                                    cmd.RenderTargetSurface = Parameters1(j).ParameterValue
                                    cmd.IsSurface = True
                                    Pass.Script.Commands.Add(cmd)
                                    Pass.Script.RenderTargetParameterIndices.Add(j)
                                Else

                                End If
                            Else

                            End If
                            Exit For
                        End If
                    Next
                End If
            ElseIf tosearch.StartsWith("clearsetcolor") Then
                ' The clearset entries only store a parameter index on the shared clear object.
                ' Nothing is queued until a later plain "clear" entry.
                tosearch = tosearch.Remove(0, tosearch.IndexOf("=") + 1)
                tosearch = tosearch.Replace(";", "")
                tosearch = LTrim(RTrim(tosearch))
                If (LTrim(RTrim(tosearch)).Length) > 0 Then
                    For j As Integer = 0 To Parameters.Count - 1
                        If Parameters(j).Name.ToLower = tosearch Then
                            If Parameters(j).Name.ToLower = tosearch Then
                                ' The clear object is created once and reused for the rest of the
                                ' script, so settings from earlier clearset entries carry into
                                ' every later clear.
                                If clear Is Nothing Then clear = New ClearCommand
                                clear.ClearColorParamIndex = j
                            End If
                            Exit For
                        End If
                    Next
                End If
            ElseIf tosearch.StartsWith("clearsetdepth") Then
                tosearch = tosearch.Remove(0, tosearch.IndexOf("=") + 1)
                tosearch = tosearch.Replace(";", "")
                tosearch = LTrim(RTrim(tosearch))
                ' The second strip finds no further "=" in a plain value, so Remove(0, 0) leaves
                ' it unchanged. For example "clearsetdepth = d;" still ends as "d".
                tosearch = tosearch.Remove(0, tosearch.IndexOf("=") + 1)
                tosearch = tosearch.Replace(";", "")
                tosearch = LTrim(RTrim(tosearch))
                If (LTrim(RTrim(tosearch)).Length) > 0 Then
                    For j As Integer = 0 To Parameters.Count - 1
                        If Parameters(j).Name.ToLower = tosearch Then
                            If Parameters(j).Name.ToLower = tosearch Then
                                If clear Is Nothing Then clear = New ClearCommand
                                clear.ClearDepthParamIndex = j
                            End If
                            Exit For
                        End If
                    Next
                End If
            ElseIf tosearch.StartsWith("clearsetstencil") Then
                tosearch = tosearch.Remove(0, tosearch.IndexOf("=") + 1)
                tosearch = tosearch.Replace(";", "")
                tosearch = LTrim(RTrim(tosearch))
                tosearch = tosearch.Remove(0, tosearch.IndexOf("=") + 1)
                tosearch = tosearch.Replace(";", "")
                tosearch = LTrim(RTrim(tosearch))
                If (LTrim(RTrim(tosearch)).Length) > 0 Then
                    For j As Integer = 0 To Parameters.Count - 1
                        If Parameters(j).Name.ToLower = tosearch Then
                            If Parameters(j).Name.ToLower = tosearch Then
                                If clear Is Nothing Then clear = New ClearCommand
                                clear.ClearStencilParamIndex = j
                            End If
                            Exit For
                        End If
                    Next
                End If
            ElseIf tosearch.StartsWith("clear") Then
                ' This test must stay last because every clearset keyword also starts with
                ' "clear".
                tosearch = tosearch.Remove(0, tosearch.IndexOf("=") + 1)
                tosearch = tosearch.Replace(";", "")
                tosearch = LTrim(RTrim(tosearch))
                If clear Is Nothing Then clear = New ClearCommand
                ' Each match assigns ClearFlags rather than combining flags, so one entry selects
                ' a single buffer. A value matching none of these keeps the flags from an earlier
                ' clear entry.
                If LTrim(RTrim(tosearch)).ToLower.StartsWith("color") = True Then clear.ClearFlags = Microsoft.DirectX.Direct3D.ClearFlags.Target
                If LTrim(RTrim(tosearch)).ToLower.StartsWith("depth") = True Then clear.ClearFlags = Microsoft.DirectX.Direct3D.ClearFlags.ZBuffer
                If LTrim(RTrim(tosearch)).ToLower.StartsWith("stencil") = True Then clear.ClearFlags = Microsoft.DirectX.Direct3D.ClearFlags.Stencil
                ' The clone is what gets queued, while the shared clear object stays available for
                ' later clearset and clear entries.
                Pass.Script.Commands.Add(clear.Clone)
            End If
            If remain = "" Then pos = -1
        End While
        ' An end marker is appended even when the annotation held no usable commands.
        Pass.Script.Commands.Add(New ScriptEndCommand)
    End Sub
    ''' <summary>
    ''' Returns False if the effect has not been created, or if getting or validating the named
    ''' technique throws. It returns True only when both calls succeed.
    ''' </summary>
    Public Function ValidateTechnique(ByVal Technique As String) As Boolean
        If Created1 = True Then
            Try
                FX.ValidateTechnique(FX.GetTechnique(Technique))
                Return True
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Compiles only when Compiled is still Nothing. The source order is stringbackup, then the
    ''' file at FilePath1, then streambackup. An effect that is already compiled is only saved.
    ''' Returns the compiler's warning text, or a message string when no source could be read.
    ''' </summary>
    Public Function Compile(Optional ByVal SaveToFile As String = "", Optional ByVal CompileFlags As ShaderFlags = Nothing) As String
        Dim Warning As String = ""
        If Compiled Is Nothing Then
            Try
                ' A stored source string takes priority; the file is tried only when stringbackup
                ' is Nothing.
                If stringbackup Is Nothing Then
                    If FilePath1 <> "" Then
                        If File.Exists(FilePath1) Then
                            ' The reader is kept in a field so the cleanup after the label there
                            ' can dispose it.
                            StreamReader = New FileStream(FilePath1, FileMode.Open)
                            FXCompiler = Microsoft.DirectX.Direct3D.EffectCompiler.FromStream(StreamReader, Nothing, CompileFlags)
                            GoTo there
                        Else
                            'Damn!, no easy way out

                        End If
                    Else      'We need to take another way out
                    End If
                Else
                    Dim source As String
                    source = stringbackup
                    ' The source after PerformInclude is compiled and written back to
                    ' stringbackup, so later compiles start from that text.
                    PerformInclude(source, FilePath1, Warning)
                    FXCompiler = Microsoft.DirectX.Direct3D.EffectCompiler.FromString(source, Nothing, CompileFlags)
                    stringbackup = source
                    GoTo there
                End If
                ' Reached only when there is no stored string and the file path is empty or
                ' missing. Rewinding lets the same stream be compiled again.
                If Not streambackup Is Nothing Then
                    streambackup.Position = 0
                    FXCompiler = Microsoft.DirectX.Direct3D.EffectCompiler.FromStream(streambackup, Nothing, CompileFlags)
                    GoTo there
                Else
                End If
            Catch e As IOException
                ' A file-system error is reported as a returned message instead of an exception.
                ' Any other error disposes the reader and is rethrown.
                Debugger.Log(10, "Effect", "File System Error")
                Return "Could not find original file"
            Catch ex As Exception
                If Not StreamReader Is Nothing Then StreamReader.Dispose()
                StreamReader = Nothing
                Throw
            End Try
            ' Reached when none of the three sources exists.
            Return "No source found for this effect." 'No source found for this Effect
        Else
        End If
        ' This branch runs only when Compiled already exists, so it saves the existing result
        ' without recompiling.
        If Not SaveToFile = "" Then
            Dim dir As String
            dir = Path.GetDirectoryName(SaveToFile)
            Dim result As Boolean
            result = System.IO.Directory.Exists(dir)
            Dim SaveStream As FileStream
            If result = True Then
                ' FileMode.Create replaces any existing file at this path.
                SaveStream = File.Open(SaveToFile, FileMode.Create)
            Else
                Throw New IOException("Invalid Path: " & dir)
            End If
            Try
                ' Rewinding is needed because Read starts from the stream's current position.
                ' Length is converted to Integer for both the read size and the write count.
                Compiled.Position = 0
                SaveStream.Write(Compiled.Read(GetType(Byte), {CInt(Compiled.Length)}), 0, CInt(Compiled.Length))
            Catch o As OverflowException
            End Try
            SaveStream.Flush()
            SaveStream.Close()
            SaveStream.Dispose()
        End If
        ' In the already-compiled branch no compiler runs, so Warning is still "".
        Return Warning
there:
        Try
            ' Compile errors are swallowed here. If compiling fails, Compiled stays Nothing, the
            ' save below is skipped, and Warning is returned.
            Compiled = FXCompiler.CompileEffect(CompileFlags, Warning)
        Catch ex As Exception
        End Try
        ' The compiler is released and cleared on every path that reaches the label.
        FXCompiler.Dispose()
        FXCompiler = Nothing
        If Not SaveToFile = "" AndAlso Not Compiled Is Nothing Then
            Dim dir As String
            dir = Path.GetDirectoryName(SaveToFile)
            Dim result As Boolean
            result = System.IO.Directory.Exists(dir)
            Dim SaveStream As FileStream
            If result = True Then
                SaveStream = File.Open(SaveToFile, FileMode.Create)
            Else
                Throw New IOException("Invalid Path: " & dir)
            End If
            Try
                SaveStream.Write(Compiled.Read(GetType(Byte), {CInt(Compiled.Length)}), 0, CInt(Compiled.Length))
            Catch o As OverflowException
            End Try
            SaveStream.Flush()
            SaveStream.Close()
            SaveStream.Dispose()
        End If
        ' Disposal errors are ignored, and the Finally always clears the field so the next compile
        ' opens a fresh reader.
        If Not StreamReader Is Nothing Then
            Try
                Try
                Catch ex As Exception
                    StreamReader.Close()
                End Try
                StreamReader.Dispose()
            Catch ex As Exception
            Finally
                StreamReader = Nothing
            End Try
        Else

        End If


        Return Warning
    End Function
    ''' <summary>
    ''' Returns the compiled stream through CompiledFile and does not store it in Compiled. This
    ''' overload tries the file first, then streambackup, then stringbackup, and it runs no include
    ''' step.
    ''' </summary>
    Public Function Compile(ByRef CompiledFile As Microsoft.DirectX.GraphicsStream, Optional ByVal CompileFlags As ShaderFlags = Nothing) As String
        Dim Warning As String = ""
        If Compiled Is Nothing Then
            Try
                ' The file is used when FilePath1 is set and exists; otherwise the stored stream
                ' and string are tried in turn.
                If Not FilePath1 = "" Then
                    If File.Exists(FilePath1) Then
                        StreamReader = New FileStream(FilePath1, FileMode.Open)
                        FXCompiler = Microsoft.DirectX.Direct3D.EffectCompiler.FromStream(StreamReader, Nothing, CompileFlags)
                        GoTo there
                    Else
                        'Damn!, no easy way out
                    End If
                Else      'We need to take another way out

                End If
                If Not streambackup Is Nothing Then
                    streambackup.Position = 0
                    FXCompiler = Microsoft.DirectX.Direct3D.EffectCompiler.FromStream(streambackup, Nothing, CompileFlags)
                    GoTo there
                Else
                End If
                ' In Visual Basic a Nothing string equals "", so a missing source string counts as
                ' empty here.
                If Not stringbackup = "" Then
                    ' If FromString fails, the error is swallowed and control falls through to the
                    ' "No source" message.
                    Try
                        FXCompiler = Microsoft.DirectX.Direct3D.EffectCompiler.FromString(stringbackup, Nothing, CompileFlags)
                        GoTo there
                    Catch ex As Exception
                    End Try
                Else
                End If
            Catch e As IOException
                Debugger.Log(10, "Effect", "File System Error")
                Return "Could not find original file"
            Catch ex As Exception
                If Not StreamReader Is Nothing Then StreamReader.Dispose()
                StreamReader = Nothing
                Throw
            End Try
            Return "No source found for this effect." 'No source found for this Effect
        Else
            ' An effect that is already compiled is handed back as is, with an empty warning.
            CompiledFile = Compiled
            Return ""
            'We could generate the source at this point, but why bother, just return the compiled file, no harm done
        End If
there:
        ' Unlike the first overload, compile errors reach the caller here. The Finally still
        ' releases the compiler and the reader first.
        Try
            CompiledFile = FXCompiler.CompileEffect(CompileFlags, Warning)
        Finally
            FXCompiler.Dispose()
            FXCompiler = Nothing
            If Not StreamReader Is Nothing Then
                Try
                    Try
                    Catch ex As Exception
                        StreamReader.Close()
                    End Try
                    StreamReader.Dispose()
                Catch ex As Exception
                Finally
                    StreamReader = Nothing
                End Try
            Else
            End If
        End Try
        Return Warning
    End Function
    ''' <summary>
    ''' Prefers the disassembly of the live effect, then the source text, then the name, and finally
    ''' the literal "Effect".
    ''' </summary>
    Public Overrides Function ToString() As String
        If Not FX Is Nothing Then Return FX.Disassemble(False)
        If Not stringbackup Is Nothing Then Return stringbackup
        If Not Name1 Is Nothing Then Return Name1
        Return "Effect"
    End Function
    ''' <summary>
    ''' Reloading simply runs Create again, which rebuilds the effect in place.
    ''' </summary>
    Public Sub Reload()
        Me.Create()
    End Sub
    ''' <summary>
    ''' A missing Texture or a missing D3DTexture is silently ignored, and the parameter keeps its
    ''' old value.
    ''' </summary>
    Public Sub SetParameterFromHandle(ByVal Param As Microsoft.DirectX.Direct3D.EffectHandle, ByVal Parameter As Texture)
        If Parameter Is Nothing Then Exit Sub
        If Parameter.D3DTexture Is Nothing Then Exit Sub
        FX.SetValue(Param, Parameter.D3DTexture)
    End Sub
    Public Sub SetParameterFromHandle(ByVal Param As Microsoft.DirectX.Direct3D.EffectHandle, ByVal Parameter As Microsoft.DirectX.Direct3D.BaseTexture)
        FX.SetValue(Param, Parameter)
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As Texture)
        ' Unlike the handle overload, this one does not check Parameter or its D3DTexture before
        ' use.
        FX.SetValue(Microsoft.DirectX.Direct3D.EffectHandle.FromString(ParamName), Parameter.D3DTexture)
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter() As Microsoft.DirectX.Matrix)
        FX.SetValue(Microsoft.DirectX.Direct3D.EffectHandle.FromString(ParamName), Parameter)
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As Microsoft.DirectX.Direct3D.Texture)
        FX.SetValue(Microsoft.DirectX.Direct3D.EffectHandle.FromString(ParamName), Parameter)
    End Sub
    Public Sub SetParameterFromHandle(ByVal Param As Microsoft.DirectX.Direct3D.EffectHandle, ByVal Parameter As VolumeTexture)
        FX.SetValue(Param, Parameter.Texture1)
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As VolumeTexture)
        FX.SetValue(Microsoft.DirectX.Direct3D.EffectHandle.FromString(ParamName), Parameter.Texture1)
    End Sub
    Public Sub SetParameterFromHandle(ByVal Param As Microsoft.DirectX.Direct3D.EffectHandle, ByVal Parameter As CubeTexture)
        FX.SetValue(Param, Parameter.Texture1)
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As CubeTexture)
        FX.SetValue(Microsoft.DirectX.Direct3D.EffectHandle.FromString(ParamName), Parameter.Texture1)
    End Sub
    ''' <summary>
    ''' SelectProjection uploads Lens1 instead of ViewMatrix. With InvertTranspose the matrix is
    ''' inverted first and the result transposed. None uploads the matrix unchanged.
    ''' </summary>
    Public Sub SetParameterFromHandle(ByVal Param As Microsoft.DirectX.Direct3D.EffectHandle, ByVal Parameter As Camera, Optional ByVal SelectProjection As Boolean = False, Optional ByVal MatrixMethod As MatrixMethods = MatrixMethods.None)
        Dim mat As Matrix
        If SelectProjection = True Then mat = Parameter.Lens1 Else mat = Parameter.ViewMatrix
        If MatrixMethod = MatrixMethods.Invert Then mat = Matrix.Invert(mat)
        If MatrixMethod = MatrixMethods.Transpose Then mat = Matrix.TransposeMatrix(mat)
        If MatrixMethod = MatrixMethods.InvertTranspose Then mat = Matrix.TransposeMatrix(Matrix.Invert(mat))
        FX.SetValue(Param, mat)
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As Camera, Optional ByVal SelectProjection As Boolean = False, Optional ByVal MatrixMethod As MatrixMethods = MatrixMethods.None)
        Dim mat As Matrix
        If SelectProjection = True Then mat = Parameter.Lens1 Else mat = Parameter.ViewMatrix
        If MatrixMethod = MatrixMethods.Invert Then mat = Matrix.Invert(mat)
        If MatrixMethod = MatrixMethods.Transpose Then mat = Matrix.TransposeMatrix(mat)
        If MatrixMethod = MatrixMethods.InvertTranspose Then mat = Matrix.TransposeMatrix(Matrix.Invert(mat))
        FX.SetValue(Microsoft.DirectX.Direct3D.EffectHandle.FromString(ParamName), mat)
    End Sub
    ''' <summary>
    ''' Parameter is passed ByVal, so applying MatrixMethod only rebinds the local copy and never
    ''' changes the caller's variable.
    ''' </summary>
    Public Sub SetParameterFromHandle(ByVal Param As Microsoft.DirectX.Direct3D.EffectHandle, ByVal Parameter As Matrix, Optional ByVal MatrixMethod As MatrixMethods = MatrixMethods.None)
        If MatrixMethod = MatrixMethods.Invert Then Parameter = Matrix.Invert(Parameter)
        If MatrixMethod = MatrixMethods.Transpose Then Parameter = Matrix.TransposeMatrix(Parameter)
        If MatrixMethod = MatrixMethods.InvertTranspose Then Parameter = Matrix.TransposeMatrix(Matrix.Invert(Parameter))
        FX.SetValue(Param, Parameter)
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As Matrix, Optional ByVal MatrixMethod As MatrixMethods = MatrixMethods.None)
        If MatrixMethod = MatrixMethods.Invert Then Parameter = Matrix.Invert(Parameter)
        If MatrixMethod = MatrixMethods.Transpose Then Parameter = Matrix.TransposeMatrix(Parameter)
        If MatrixMethod = MatrixMethods.InvertTranspose Then Parameter = Matrix.TransposeMatrix(Matrix.Invert(Parameter))
        FX.SetValue(Microsoft.DirectX.Direct3D.EffectHandle.FromString(ParamName), Parameter)
    End Sub
    Public Sub SetParameterFromHandle(ByVal Param As Microsoft.DirectX.Direct3D.EffectHandle, ByVal Parameter As IWorldObject, Optional ByVal MatrixMethod As MatrixMethods = MatrixMethods.None)
        ' When the Transformed flag is set, the world matrix is recalculated first so an
        ' up-to-date World is uploaded.
        If Parameter.Transformed = True Then Parameter.CalculateTransformation()
        Dim mat As Matrix
        mat = Parameter.World
        If MatrixMethod = MatrixMethods.Invert Then mat = Matrix.Invert(mat)
        If MatrixMethod = MatrixMethods.Transpose Then mat = Matrix.TransposeMatrix(mat)
        If MatrixMethod = MatrixMethods.InvertTranspose Then mat = Matrix.TransposeMatrix(Matrix.Invert(mat))
        FX.SetValue(Param, mat)
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As IWorldObject, Optional ByVal MatrixMethod As MatrixMethods = MatrixMethods.None)
        If Parameter.Transformed = True Then Parameter.CalculateTransformation()
        Dim mat As Matrix
        mat = Parameter.World
        If MatrixMethod = MatrixMethods.Invert Then mat = Matrix.Invert(mat)
        If MatrixMethod = MatrixMethods.Transpose Then mat = Matrix.TransposeMatrix(mat)
        If MatrixMethod = MatrixMethods.InvertTranspose Then mat = Matrix.TransposeMatrix(Matrix.Invert(mat))
        FX.SetValue(Microsoft.DirectX.Direct3D.EffectHandle.FromString(ParamName), mat)
    End Sub
    ''' <summary>
    ''' The array goes through Matrix.CTypeArray before upload, while the by-name matrix array
    ''' overload passes DirectX matrices straight through.
    ''' </summary>
    Public Sub SetParameterFromHandle(ByVal Param As Microsoft.DirectX.Direct3D.EffectHandle, ByVal Parameter() As Matrix)
        FX.SetValue(Param, Matrix.CTypeArray(Parameter))
    End Sub
    ''' <summary>
    ''' The scalar and array overloads below forward the value unchanged; the by-name versions build
    ''' a new handle from the name on each call.
    ''' </summary>
    Public Sub SetParameterFromHandle(ByVal Param As Microsoft.DirectX.Direct3D.EffectHandle, ByVal Parameter As Integer)
        FX.SetValue(Param, Parameter)
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As Integer)
        FX.SetValue(Microsoft.DirectX.Direct3D.EffectHandle.FromString(ParamName), Parameter)
    End Sub
    Public Sub SetParameterFromHandle(ByVal Param As Microsoft.DirectX.Direct3D.EffectHandle, ByVal Parameter() As Integer)
        FX.SetValue(Param, Parameter)
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter() As Integer)
        FX.SetValue(Microsoft.DirectX.Direct3D.EffectHandle.FromString(ParamName), Parameter)
    End Sub
    Public Sub SetParameterFromHandle(ByVal Param As Microsoft.DirectX.Direct3D.EffectHandle, ByVal Parameter As Single)
        FX.SetValue(Param, Parameter)
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As Single)
        FX.SetValue(Microsoft.DirectX.Direct3D.EffectHandle.FromString(ParamName), Parameter)
    End Sub
    Public Sub SetParameterFromHandle(ByVal Param As Microsoft.DirectX.Direct3D.EffectHandle, ByVal Parameter() As Single)
        FX.SetValue(Param, Parameter)
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter() As Single)
        FX.SetValue(Microsoft.DirectX.Direct3D.EffectHandle.FromString(ParamName), Parameter)
    End Sub
End Class
