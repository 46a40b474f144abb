' Reads the techniques, passes and annotations of the compiled Direct3D effect held in FX into
' Technique, Pass and Annotation objects, and turns "script" annotation strings into lists of
' render commands. LoadTechniques drives the work: for each technique and each of its passes it
' converts every annotation into a typed value through FillAnnotation. When
' BuildAutomaticAnnotations1 is set, it hands any annotation named "script" to AddScript, which
' builds commands on the owner's Script object. Validation messages accumulate in a string the
' caller owns. Each parameter in Parameters1 records the position in Techniques1 of every
' technique that uses it, and AddScript resolves names against the parameter lists, so parameters
' must be loaded before techniques.
Imports Microsoft.DirectX
Imports StrongInternals

Partial Public Class Effect
    Implements IResource



    ''' <summary>
    ''' Copies the name and, for supported shapes, the value of one effect annotation into Anot,
    ''' tagging the value with an EffectParameterType so later code knows how to cast Value. Shapes
    ''' that are not handled keep valtype Void and Value unset.
    ''' </summary>
    Private Sub FillAnnotation(ByRef Anot As Annotation, ByRef Desc1 As Microsoft.DirectX.Direct3D.ParameterDescription, ByVal hndl As Microsoft.DirectX.Direct3D.EffectHandle)
        ' Any exception from a getter is swallowed, so Anot keeps only the fields set before the
        ' failure, such as the name and the Void type.
        Try


            Anot.n = Desc1.Name
            ' Void is the default that survives when no Case below assigns a value, for example
            ' matrices, textures or scalar arrays.
            Anot.valtype = EffectParameterType.Void
            Anot.AnnotType = NimbusEffectSemantics.ValidateAnnotation(Anot.Name, Anot.AnotationId)
            ' The parameter class picks the reader: strings from the Object class, single values
            ' from Scalar, and one-row arrays from Vector.
            Select Case Desc1.Class

                Case Direct3D.ParameterClass.Object
                    If Desc1.Type() = Direct3D.ParameterType.String Then
                        Anot.Value = FX.GetValueString(hndl)
                        Anot.valtype = EffectParameterType.String
                        ' Only string annotations get a validated value kind and AnnotValueID, so
                        ' for every other type these fields keep whatever they held before.
                        Anot.AnnotValueType = NimbusEffectSemantics.ValidateAnnotationValue(CStr(Anot.Value), Anot.AnnotValueID)

                    End If

                Case Direct3D.ParameterClass.Scalar
                    If Desc1.Type() = Direct3D.ParameterType.[Boolean] Then
                        ' Arrays of scalars, such as bool flags[2] with Elements 2, leave the
                        ' method early with valtype still Void.
                        If Desc1.Elements > 1 Then Exit Sub
                        Anot.Value = FX.GetValueBoolean(hndl)
                        Anot.valtype = EffectParameterType.Boolean
                    ElseIf Desc1.Type() = Direct3D.ParameterType.Float Then
                        If Desc1.Elements > 1 Then Exit Sub
                        Anot.Value = FX.GetValueFloat(hndl)
                        Anot.valtype = EffectParameterType.Single
                    ElseIf Desc1.Type() = Direct3D.ParameterType.[Integer] Then
                        If Desc1.Elements > 1 Then Exit Sub
                        Anot.Value = FX.GetValueInteger(hndl)
                        Anot.valtype = EffectParameterType.Integer
                    End If
                Case Direct3D.ParameterClass.Vector
                    If Desc1.Type() = Direct3D.ParameterType.[Integer] Then
                        ' Only row vectors are read, and Columns gives the element count: an int3
                        ' has Columns 3 and Rows 1, so a 3-element array is fetched. Because And
                        ' does not short-circuit, both sides are always evaluated.
                        If Desc1.Columns() > 0 And Desc1.Rows() = 1 Then
                            Anot.Value = FX.GetValueIntegerArray(hndl, Desc1.Columns())
                            Anot.valtype = EffectParameterType.ArrayInt
                        End If
                    ElseIf Desc1.Type() = Direct3D.ParameterType.Float Then
                        If Desc1.Columns() > 0 And Desc1.Rows() = 1 Then
                            Anot.Value = FX.GetValueFloatArray(hndl, Desc1.Columns())
                            Anot.valtype = EffectParameterType.ArraySingle

                        End If

                    ElseIf Desc1.Type() = Direct3D.ParameterType.[Boolean] Then
                        If Desc1.Columns() > 0 And Desc1.Rows() = 1 Then
                            Anot.Value = FX.GetValueBooleanArray(hndl, Desc1.Columns())
                            Anot.valtype = EffectParameterType.ArraySingle
                        End If
                    End If
            End Select

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Must run after Parameters1 is filled, because the usage scan at the end of each technique
    ''' and the name lookups inside AddScript only see parameters already in the lists. Errors are
    ''' appended to compilationerrors, and existing text there is kept.
    ''' </summary>
    Friend Sub LoadTechniques(ByRef compilationerrors As String)
        Dim j As Integer
        Dim i As Integer
        Dim TechDesc As Direct3D.TechniqueDescription
        Dim EDesc As Direct3D.EffectDescription = FX.Description

        ' Techniques are visited in effect order, so each one's position in Techniques1 matches
        ' the order they were added here.
        For i = 0 To EDesc.Techniques - 1
            Dim T As New Technique(Me)
            T.Handle = FX.GetTechnique(i)
            TechDesc = FX.GetTechniqueDescription(T.Handle)
            T.Name1 = TechDesc.Name
            ' Each pass stores its handle, shader function handles, name and annotations before it
            ' is added to the technique's pass list.
            For P = 0 To TechDesc.Passes - 1
                Dim pas As New Pass
                pas.HNDL = FX.GetPass(T.Handle, P)

                Dim passD As Direct3D.PassDescription = FX.GetPassDescription(pas.HNDL)

                pas.PixelShaderFunc = passD.PixelShaderFunction

                pas.VertexShaderFunc = passD.VertexShaderFunction
                pas.Name1 = passD.Name
                For l = 0 To passD.Annotations - 1
                    Dim desc1 As Direct3D.ParameterDescription = FX.GetParameterDescription(FX.GetAnnotation(pas.HNDL, l))
                    Dim anot As New Annotation
                    Me.FillAnnotation(anot, desc1, FX.GetAnnotation(pas.HNDL, l))
                    ' A script annotation is parsed only when automatic annotation building is
                    ' enabled. The name test ignores case, so "Script" and "SCRIPT" also match.
                    If BuildAutomaticAnnotations1 Then
                        If anot.Name.ToLower = "script" Then
                            pas.Script = New PassScript
                            ' The pass gets a fresh PassScript first, because AddScript appends
                            ' straight into the owner's Script.Commands.
                            Me.AddScript(pas, anot, compilationerrors)
                        End If
                    End If
                    ' The annotation is stored whether or not it was parsed as a script.
                    pas.annot.Add(anot)

                Next
                T.Passesdesc.Add(pas)
            Next
            For p = 0 To TechDesc.Annotations - 1
                Dim echand As Direct3D.EffectHandle = FX.GetAnnotation(T.Handle, p)

                Dim desc1 As Direct3D.ParameterDescription = FX.GetParameterDescription(echand)
                Dim anot As New Annotation
                Me.FillAnnotation(anot, desc1, echand)
                If BuildAutomaticAnnotations1 Then
                    If anot.Name.ToLower = "script" Then
                        T.Script = New TechniqueScript
                        ' Technique-level scripts are parsed after all passes are added, so
                        ' "pass=name" commands can resolve against the finished pass list.
                        Me.AddScript(T, anot, compilationerrors)
                    End If
                End If
                T.Annotat.Add(anot)
            Next
            TechDesc = New Direct3D.TechniqueDescription
            ' j receives the Direct3D result code, which is cast to ResultCode only to name the
            ' failure in the message. An invalid technique is still added to Techniques1.
            If FX.IsTechniqueValid(T.Handle, j) = False Then
                Dim Rcode As Direct3D.ResultCode = CType(j, Direct3D.ResultCode)
                compilationerrors = compilationerrors & _
                "Technique " & T.Name & " is not valid. : " & Rcode.ToString() & vbCrLf
            End If
            ' Adding before the parameter scan makes Techniques1.Count - 1 the index of this
            ' technique. For example, the third technique loaded is recorded as 2 in every
            ' parameter it uses.
            Techniques1.Add(T)

            For F = 0 To Parameters1.Count - 1
                If FX.IsParameterUsed(Parameters1(F).Handle, T.Handle) Then
                    Parameters1(F).Tecniques.Add(Techniques1.Count - 1)
                End If
            Next


        Next
    End Sub

    ''' <summary>
    ''' Parses a lower-cased, semicolon-separated script into commands on Technique.Script, which
    ''' the caller must create beforehand. Commands between loopbycount and loopend go into that
    ''' LoopCommand's PrivateCommands instead of the top-level list. Unknown commands and unresolved
    ''' names are dropped without notice, and a ScriptEndCommand always closes the top-level list.
    ''' </summary>
    Private Sub AddScript(ByVal Technique As Technique, ByVal annot As Annotation, ByRef WarningString As String)
        ' Lower-casing the whole script is why names are later compared against Name.ToLower.
        Dim Scrip As String = CStr(annot.Value).ToLower
        If Scrip = "" Then Exit Sub

        Dim x As Integer = 0
        Dim StartLoopIndex As Integer = -1
        Dim isloop As Boolean
        Dim clcom As ClearCommand = Nothing

        ' x starts at 0 so the body runs at least once. The loop stops when no ';' remains or the
        ' remaining text is empty.
        Do Until x < 0

            ' Each round cuts one command up to and including the next ';'. For example, "pass=p0;
            ' draw=buffer;" yields "pass=p0;" and then "draw=buffer;" once the leading space is
            ' trimmed. Trailing text without a ';' gives x = -1 and an empty command, so it is
            ' ignored and the loop ends.
            x = Scrip.IndexOf(";")
            Dim Command As String = Scrip.Substring(0, x + 1)
            Command = LTrim(Command)
            Scrip = Scrip.Remove(0, x + 1)

            ' Every branch sends its command either to the top level or, while isloop is True,
            ' into the LoopCommand stored at StartLoopIndex.
            If Command.StartsWith("pass") Then
                Command = Command.Remove(0, Command.IndexOf("=") + 1)
                Command = Command.Replace(";", "")
                Command = LTrim(RTrim(Command))
                If isloop = False Then
                    Dim cm As New PassCommand
                    ' The first pass whose lower-cased name equals the text after '=' wins. With
                    ' no match, no PassCommand is added.
                    For i = 0 To Technique.Passes.Count - 1
                        If Technique(i).Name.ToLower = Command Then
                            cm.PassIndex = i
                            Technique.Script.Commands.Add(cm)
                            Exit For
                        End If
                    Next
                Else
                    Dim cm As New PassCommand
                    For i = 0 To Technique.Passes.Count - 1
                        If Technique(i).Name.ToLower = Command Then
                            cm.PassIndex = i
                            CType(Technique.Script.Commands.Item(StartLoopIndex), LoopCommand).PrivateCommands.Add(cm)
                            Exit For
                        End If
                    Next
                End If
            ElseIf Command.StartsWith("scriptexternal") Or Command.StartsWith("scriptsignature") Then
                Command = Command.Remove(0, Command.IndexOf("=") + 1)
                Command = Command.Replace(";", "")
                Command = LTrim(RTrim(Command))

                Dim cm As New CopySceneCommand
                If isloop = False Then
                    ' Only a value starting with "color" produces a CopySceneCommand; any other
                    ' value adds nothing.
                    If Command.ToLower.StartsWith("color") Then
                        Technique.Script.Commands.Add(cm)
                    End If
                Else
                    If Command.ToLower.StartsWith("color") Then
                        CType(Technique.Script.Commands.Item(StartLoopIndex), LoopCommand).PrivateCommands.Add(cm)
                    End If
                End If
            ElseIf Command.StartsWith("draw") Then

                ' The text left after the '=' is compared to "buffer" with the ';' removed but
                ' without trimming.
                Command = Command.Remove(0, Command.IndexOf("=") + 1)
                Command = Command.Replace(";", "")
                If isloop = False Then
                    If Command.ToLower = "buffer" Then
                        Dim cm As New DrawBufferCommand
                        Technique.Script.Commands.Add(cm)
                    End If
                Else
                    If Command.ToLower = "buffer" Then
                        Dim cm As New DrawBufferCommand
                        CType(Technique.Script.Commands.Item(StartLoopIndex), LoopCommand).PrivateCommands.Add(cm)
                    End If
                End If
            ElseIf Command.StartsWith("rendercolortarget") Then
                ' O1 keeps the full command text so the target slot digits can be read from the
                ' part before '='.
                Dim O1 As String = Command
                Command = Command.Remove(0, Command.IndexOf("=") + 1)
                Dim index As String = ""
                ' Digits are gathered from the keyword up to the first '=' or ';'. For example,
                ' "rendercolortarget1=rt;" gives index "1", and a bare "rendercolortarget=rt;"
                ' gives "", which leaves TargetIndex at its default.
                For I = 0 To O1.Length - 1
                    If CStr(O1(I)) = "=" Then
                        Exit For
                    ElseIf CStr(O1(I)) = ";" Then
                        Exit For
                    ElseIf Char.IsNumber(O1(I)) Then
                        index &= O1(I)
                    End If
                Next
                Dim AI As Integer = 0
                Command = Command.Replace(";", "")
                Command = LTrim(RTrim(Command))
                Dim Com As New SetTargetCommand(SetTargetCommand.RenderTargetType.RenderColorTarget)
                If index <> "" Then
                    If Integer.TryParse(index, AI) Then
                        ' Slots at or above the device maximum are not applied. A warning is
                        ' appended instead, but the command is still added if the target name
                        ' resolves.
                        If AI < CoreReference.CoreCapabilities.MaxNumberOfRenderTargets Then
                            Com.TargetIndex = AI
                        Else
                            WarningString &= "The current Direct3D Device does not provide support for the specified render target Index:" & AI & vbCrLf _
                            & "Maximum Number of Render Targets supported is: " & CoreReference.CoreCapabilities.MaxNumberOfRenderTargets.ToString

                        End If
                    End If
                End If
                If isloop = False Then
                    If LTrim(RTrim(Command)).Length > 0 Then
                        ' The search stops at the first name match even when its type is neither
                        ' texture nor surface, in which case no command is added.
                        For i = 0 To Parameters.Count - 1
                            If Parameters(i).Name.ToLower = Command Then
                                If Parameters(i).ParameterType = EffectParameterType.D3DTEXTURE Then
                                    Com.RenderTarget = CType(Parameters(i).ParameterValue, Microsoft.DirectX.Direct3D.Texture)
                                    Com.TargetParameterIndex = i
                                    Com.IsSurface = False
                                    Technique.Script.Commands.Add(Com)
                                ElseIf Parameters1(i).ParameterType = EffectParameterType.Surface Then
                                    If Not Parameters1(i).ParameterValue Is Nothing Then
                                        If TypeOf Parameters1(i).ParameterValue Is Microsoft.DirectX.Direct3D.Surface Then
                                            Com.RenderTargetSurface = CType(Parameters1(i).ParameterValue, Microsoft.DirectX.Direct3D.Surface)
                                            Com.IsSurface = True
                                            ' A surface target is held directly, so
                                            ' TargetParameterIndex is -1 rather than a parameter
                                            ' slot.
                                            Com.TargetParameterIndex = -1
                                            Technique.Script.Commands.Add(Com)
                                        End If
                                    End If
                                End If
                                Exit For
                            End If
                        Next
                    End If
                Else
                    If LTrim(RTrim(Command)).Length > 0 Then
                        For i = 0 To Parameters.Count - 1
                            If Parameters(i).Name.ToLower = Command Then
                                If Parameters(i).ParameterType = EffectParameterType.D3DTEXTURE Then
                                    Com.RenderTarget = CType(Parameters(i).ParameterValue, Microsoft.DirectX.Direct3D.Texture)
                                    Com.TargetParameterIndex = i
                                    Com.IsSurface = False
                                    CType(Technique.Script.Commands.Item(StartLoopIndex), LoopCommand).PrivateCommands.Add(Com)
                                ElseIf Parameters1(i).ParameterType = EffectParameterType.Surface Then
                                    If Not Parameters1(i).ParameterValue Is Nothing Then
                                        If TypeOf Parameters1(i).ParameterValue Is Microsoft.DirectX.Direct3D.Surface Then
                                            Com.RenderTargetSurface = CType(Parameters1(i).ParameterValue, Microsoft.DirectX.Direct3D.Surface)
                                            Com.IsSurface = True
                                            Com.TargetParameterIndex = -1
                                            CType(Technique.Script.Commands.Item(StartLoopIndex), LoopCommand).PrivateCommands.Add(Com)
                                        End If
                                    End If
                                End If
                                Exit For
                            End If
                        Next
                    End If
                End If
            ElseIf Command.StartsWith("renderdepthstenciltarget") Then
                Command = Command.Remove(0, Command.IndexOf("=") + 1)
                Command = Command.Replace(";", "")
                Command = LTrim(RTrim(Command))
                ' Resolves its target by name in the same way as rendercolortarget, but without
                ' slot digits.
                Dim Com As New SetTargetCommand(SetTargetCommand.RenderTargetType.DepthStencilTarget)
                If isloop = False Then
                    If LTrim(RTrim(Command)).Length > 0 Then
                        For i = 0 To Parameters.Count - 1
                            If Parameters(i).Name.ToLower = Command Then
                                If Parameters(i).ParameterType = EffectParameterType.D3DTEXTURE Then
                                    Com.RenderTarget = CType(Parameters(i).ParameterValue, Microsoft.DirectX.Direct3D.Texture)
                                    Com.TargetParameterIndex = i
                                    Com.IsSurface = False
                                    Technique.Script.Commands.Add(Com)

                                ElseIf Parameters1(i).ParameterType = EffectParameterType.Surface Then
                                    If Not Parameters1(i).ParameterValue Is Nothing Then
                                        If TypeOf Parameters1(i).ParameterValue Is Microsoft.DirectX.Direct3D.Surface Then
                                            Com.RenderTargetSurface = CType(Parameters1(i).ParameterValue, Microsoft.DirectX.Direct3D.Surface)
                                            Com.IsSurface = True
                                            Com.TargetParameterIndex = -1
                                            Technique.Script.Commands.Add(Com)
                                        End If
                                    End If
                                End If
                                Exit For
                            End If
                        Next
                    End If
                Else
                    If LTrim(RTrim(Command)).Length > 0 Then
                        For i = 0 To Parameters.Count - 1
                            If Parameters(i).Name.ToLower = Command Then
                                If Parameters(i).ParameterType = EffectParameterType.D3DTEXTURE Then
                                    Com.RenderTarget = CType(Parameters(i).ParameterValue, Microsoft.DirectX.Direct3D.Texture)
                                    Com.TargetParameterIndex = i
                                    Com.IsSurface = False
                                    CType(Technique.Script.Commands.Item(StartLoopIndex), LoopCommand).PrivateCommands.Add(Com)
                                ElseIf Parameters1(i).ParameterType = EffectParameterType.Surface Then
                                    If Not Parameters1(i).ParameterValue Is Nothing Then
                                        If TypeOf Parameters1(i).ParameterValue Is Microsoft.DirectX.Direct3D.Surface Then
                                            Com.RenderTargetSurface = CType(Parameters1(i).ParameterValue, Microsoft.DirectX.Direct3D.Surface)
                                            Com.IsSurface = True
                                            Com.TargetParameterIndex = -1
                                            CType(Technique.Script.Commands.Item(StartLoopIndex), LoopCommand).PrivateCommands.Add(Com)
                                        End If
                                    End If
                                End If
                                Exit For
                            End If
                        Next
                    End If
                End If
            ElseIf Command.StartsWith("clearsetcolor") Then
                ' The clearset commands add nothing themselves. They only record parameter indexes
                ' on the shared clcom, which the next clear command copies.
                Command = Command.Remove(0, Command.IndexOf("=") + 1)
                Command = Command.Replace(";", "")
                Command = LTrim(RTrim(Command))
                If LTrim(RTrim(Command)).Length > 0 Then
                    For i = 0 To Parameters.Count - 1
                        If Parameters(i).Name.ToLower = Command Then
                            If clcom Is Nothing Then clcom = New ClearCommand
                            clcom.ClearColorParamIndex = i
                            Exit For
                        End If
                    Next
                End If
            ElseIf Command.StartsWith("clearsetdepth") Then
                Command = Command.Remove(0, Command.IndexOf("=") + 1)
                Command = Command.Replace(";", "")
                Command = LTrim(RTrim(Command))
                If LTrim(RTrim(Command)).Length > 0 Then
                    For i = 0 To Parameters.Count - 1
                        If Parameters(i).Name.ToLower = Command Then
                            If Parameters(i).Name.ToLower = Command Then
                                If clcom Is Nothing Then clcom = New ClearCommand
                                clcom.ClearDepthParamIndex = i
                            End If
                            Exit For
                        End If
                    Next
                End If
            ElseIf Command.StartsWith("clearsetstencil") Then
                Command = Command.Remove(0, Command.IndexOf("=") + 1)
                Command = Command.Replace(";", "")
                Command = LTrim(RTrim(Command))
                If LTrim(RTrim(Command)).Length > 0 Then
                    For i = 0 To Parameters.Count - 1
                        If Parameters(i).Name.ToLower = Command Then
                            If clcom Is Nothing Then clcom = New ClearCommand
                            clcom.ClearStencilParamIndex = i
                            Exit For
                        End If
                    Next
                End If
            ElseIf Command.StartsWith("clear") Then
                ' This branch is reached only after the three clearset prefixes fail to match.
                ' Because those also begin with "clear", they must stay tested first.
                Command = Command.Remove(0, Command.IndexOf("=") + 1)
                Command = Command.Replace(";", "")
                Command = LTrim(RTrim(Command))

                If clcom Is Nothing Then clcom = New ClearCommand
                If LTrim(RTrim(Command)).ToLower.StartsWith("color") Then
                    ' Each clear replaces the flags rather than combining them, and a value
                    ' matching none of the three keeps the previous flags.
                    clcom.ClearFlags = Direct3D.ClearFlags.Target
                ElseIf LTrim(RTrim(Command)).StartsWith("depth") Then
                    clcom.ClearFlags = Direct3D.ClearFlags.ZBuffer
                ElseIf LTrim(RTrim(Command)).StartsWith("stencil") Then
                    clcom.ClearFlags = Direct3D.ClearFlags.Stencil
                End If
                If isloop = False Then
                    ' A clone is queued so later clearset or clear commands, which keep changing
                    ' the shared clcom, do not alter commands already queued.
                    Technique.Script.Commands.Add(clcom.Clone)
                Else
                    CType(Technique.Script.Commands.Item(StartLoopIndex), LoopCommand).PrivateCommands.Add(clcom.Clone)
                End If
            ElseIf Command.StartsWith("loopbycount") Then
                ' The value is not trimmed here, so "loopbycount=count;" matches a parameter named
                ' count but "loopbycount= count;" does not.
                Command = Command.Remove(0, Command.IndexOf("=") + 1)
                Command = Command.Replace(";", "")
                If LTrim(RTrim(Command)).Length > 0 Then
                    For i = 0 To Parameters.Count - 1
                        If Parameters(i).Name.ToLower = Command Then
                            isloop = True
                            Dim LC As New LoopCommand
                            LC.RepetitionParameterIndex = Parameters1(i)
                            ' Count before the Add is the index the LoopCommand will occupy. A
                            ' second loopbycount before loopend moves StartLoopIndex to the new
                            ' loop.
                            StartLoopIndex = Technique.Script.Commands.Count
                            Technique.Script.Commands.Add(LC)
                            Exit For
                        End If
                    Next
                End If
            ElseIf Command.StartsWith("loopend") Then
                ' Expects StartLoopIndex to have been set by an earlier loopbycount. The end
                ' marker goes inside the loop, and later commands return to the top level.
                isloop = False
                CType(Technique.Script.Commands.Item(StartLoopIndex), LoopCommand).PrivateCommands.Add(New LoopEndCommand)
            ElseIf Command.StartsWith("loopgetindex") Then
                ' Outside a loop this command is ignored.
                If isloop = True Then
                    Command = Command.Remove(0, Command.IndexOf("=") + 1)
                    Command = Command.Replace(";", "")
                    If LTrim(RTrim(Command)).Length > 0 Then
                        For i = 0 To Parameters.Count - 1
                            If Parameters1(i).Name.ToLower = Command Then
                                ' Only integer, single or boolean parameters can receive the loop
                                ' index. A name match of another type does not stop the search, so
                                ' a later parameter with the same name can still match.
                                If Parameters1(i).ParameterType = EffectParameterType.Integer Or _
                                Parameters1(i).ParameterType = EffectParameterType.Single Or _
                                Parameters1(i).ParameterType = EffectParameterType.Boolean Then
                                    CType(Technique.Script.Commands.Item(StartLoopIndex), LoopCommand).UpdateParameter = Parameters1(i)
                                    ' Marks the parameter as driven by the loop rather than set by
                                    ' the user.
                                    Parameters1(i).Automatic = True
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            ' Stops the loop once the last ';' has been consumed, for example after "draw=buffer;"
            ' leaves Scrip empty.
            If Scrip = "" Then x = -1
        Loop
        ' Appended on every non-empty script, after any open loop, as the final top-level command.
        Technique.Script.Commands.Add(New ScriptEndCommand)

    End Sub
End Class
