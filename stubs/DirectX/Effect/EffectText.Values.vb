' Stand-in for Managed DirectX 9: the effect reader's initial values (strings, numbers, constructors, lists,
' arithmetic on literals and constants, sampler_state and compile) and its techniques and passes.
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Microsoft.DirectX.Direct3D

    Partial Friend Class EffectText

#Region "Values"
        ''' <summary>Reads "= value" after a declaration: a string, numbers, a constructor or list, sampler_state, compile.</summary>
        Private Sub ParseInitializer(ByVal n As EffectNode)
            If Not AtEnd() AndAlso toks(pos).Kind = "s"c Then
                Dim sb As New StringBuilder
                While Not AtEnd() AndAlso toks(pos).Kind = "s"c
                    sb.Append(Take().Text)
                End While
                n.Text = sb.ToString()
                Return
            End If
            Dim t As String = Peek()
            ' The block's contents are not evaluated, only the names inside are kept; the Direct3D
            ' effect builds the sampler states or assembles the shader.
            If t = "sampler_state" OrElse t = "asm" Then
                pos += 1
                n.Uses.AddRange(SkipBlock("{", "}"))
                Return
            End If
            Dim values As List(Of Single) = InitList(n)
            If n.Count > 0 Then
                n.Values = New Single(n.Count - 1) {}
                n.Store(values.ToArray(), 0)
            ElseIf n.Class = ParameterClass.Struct Then
                n.Store(values.ToArray(), 0)
            End If
        End Sub

        Private Function InitList(ByVal n As EffectNode) As List(Of Single)
            If Peek() = "{" Then
                pos += 1
                Dim all As New List(Of Single)
                While Peek() <> "}"
                    all.AddRange(InitList(n))
                    If Peek() = "," Then
                        pos += 1
                    ElseIf Peek() <> "}" Then
                        Throw Unexpected()
                    End If
                End While
                pos += 1
                Return all
            End If
            If Peek() = "compile" Then
                pos += 1
                Dim profile As String = TakeName()
                CheckProfile(profile)
                compiled.Add(New KeyValuePair(Of String, Integer)(Peek(), Line()))
                n.Shaders.Add(TakeName())
                If Peek() = "(" Then SkipBlock("(", ")")
                Return New List(Of Single)
            End If
            Return Expression()
        End Function

        Private Sub CheckProfile(ByVal profile As String)
            If Not Regex.IsMatch(profile, "^(vs_(1_1|2_0|2_a|2_sw|3_0|3_sw)|ps_(1_[1-4]|2_0|2_a|2_b|2_sw|3_0|3_sw)|tx_1_0|fx_2_0)$") Then
                Throw New EffectTextException(Line(), "error X3087: unknown shader profile '" & profile & "'")
            End If
        End Sub

        Private Function Expression() As List(Of Single)
            Dim v As List(Of Single) = Product()
            While Peek() = "+" OrElse Peek() = "-"
                Dim op As String = Take().Text
                v = Combine(v, Product(), op)
            End While
            Return v
        End Function

        Private Function Product() As List(Of Single)
            Dim v As List(Of Single) = Factor()
            While Peek() = "*" OrElse Peek() = "/"
                Dim op As String = Take().Text
                v = Combine(v, Factor(), op)
            End While
            Return v
        End Function

        Private Shared Function Combine(ByVal a As List(Of Single), ByVal b As List(Of Single), ByVal op As String) As List(Of Single)
            Dim n As Integer = Math.Max(a.Count, b.Count)
            Dim r As New List(Of Single)
            For i As Integer = 0 To n - 1
                ' A one-element side is broadcast, and otherwise the shorter side is padded with
                ' zeros to the longer length: (1,2,3)+(10,20) gives (11,22,3), where HLSL would
                ' truncate to (11,22) with a warning.
                Dim x As Single = If(a.Count = 1, a(0), If(i < a.Count, a(i), 0))
                Dim y As Single = If(b.Count = 1, b(0), If(i < b.Count, b(i), 0))
                Select Case op
                    Case "+" : r.Add(x + y)
                    Case "-" : r.Add(x - y)
                    Case "*" : r.Add(x * y)
                    ' Division by zero folds to 0 here rather than to an IEEE infinity.
                    Case Else : r.Add(If(y = 0, 0, x / y))
                End Select
            Next
            Return r
        End Function

        Private Function Factor() As List(Of Single)
            If AtEnd() Then Throw Unexpected()
            Dim t As Token = toks(pos)
            If t.Text = "-" OrElse t.Text = "+" Then
                pos += 1
                Dim v As List(Of Single) = Factor()
                If t.Text = "-" Then
                    For i As Integer = 0 To v.Count - 1
                        v(i) = -v(i)
                    Next
                End If
                Return v
            End If
            If t.Text = "(" Then
                pos += 1
                Dim v As List(Of Single) = Expression()
                Expect(")")
                Return v
            End If
            If t.Kind = "n"c Then
                pos += 1
                Return New List(Of Single) From {ParseNumber(t.Text)}
            End If
            If t.Kind = "i"c Then
                pos += 1
                If t.Text = "true" Then Return New List(Of Single) From {1}
                If t.Text = "false" OrElse t.Text = "NULL" Then Return New List(Of Single) From {0}
                ' Any name followed by parentheses just concatenates its arguments, so
                ' float3(1,2,3) works but an intrinsic such as sin(0.5) yields 0.5 instead of
                ' being evaluated.
                If Peek() = "(" Then
                    pos += 1
                    Dim all As New List(Of Single)
                    While Peek() <> ")"
                        all.AddRange(Expression())
                        If Peek() = "," Then
                            pos += 1
                        ElseIf Peek() <> ")" Then
                            Throw Unexpected()
                        End If
                    End While
                    pos += 1
                    Return all
                End If
                Dim known As Single() = Nothing
                If constants.TryGetValue(t.Text, known) Then Return New List(Of Single)(known)
                Throw New EffectTextException(t.Line, "error X3004: undeclared identifier '" & t.Text & "'")
            End If
            Throw Unexpected()
        End Function

        Private Shared Function ParseNumber(ByVal text As String) As Single
            Dim s As String = text.TrimEnd("f"c, "F"c, "h"c, "H"c, "l"c, "L"c, "u"c, "U"c)
            If s.StartsWith("0x") OrElse s.StartsWith("0X") Then Return CSng(Convert.ToInt64(s.Substring(2), 16))
            Return Single.Parse(s, NumberStyles.Float, CultureInfo.InvariantCulture)
        End Function
#End Region

#Region "Techniques"
        Private Sub ParseTechnique()
            pos += 1
            Dim tech As New EffectNode With {.Kind = EffectNodeKind.Technique, .Class = ParameterClass.Object}
            If Not AtEnd() AndAlso toks(pos).Kind = "i"c Then tech.Name = Take().Text
            If Peek() = "<" Then ParseAnnotations(tech)
            Expect("{")
            While Peek() <> "}"
                If Peek().ToLowerInvariant() <> "pass" Then Throw Unexpected()
                pos += 1
                Dim pass As New EffectNode With {.Kind = EffectNodeKind.Pass, .Class = ParameterClass.Object}
                If Not AtEnd() AndAlso toks(pos).Kind = "i"c Then pass.Name = Take().Text
                If Peek() = "<" Then ParseAnnotations(pass)
                Expect("{")
                While Peek() <> "}"
                    If AtEnd() Then Throw Unexpected()
                    ParseState(pass)
                End While
                pos += 1
                tech.Members.Add(pass)
            End While
            pos += 1
            Techniques.Add(tech)
        End Sub

        ''' <summary>One "State[index] = value;" of a pass; shader states record the functions they compile.</summary>
        Private Sub ParseState(ByVal pass As EffectNode)
            Dim state As String = TakeName()
            If Peek() = "[" Then SkipBlock("[", "]")
            Expect("=")
            Dim isShader As Boolean = state.ToLowerInvariant() = "vertexshader" OrElse state.ToLowerInvariant() = "pixelshader"
            ' Neither the state name nor its value is checked or applied; only the names mentioned
            ' and the compiled functions are recorded, whereas Direct3D applies the value when the
            ' pass is set.
            While Peek() <> ";"
                If AtEnd() OrElse Peek() = "}" Then Throw Unexpected()
                Dim t As Token = Take()
                If t.Text = "compile" Then
                    CheckProfile(TakeName())
                    compiled.Add(New KeyValuePair(Of String, Integer)(Peek(), Line()))
                    pass.Shaders.Add(TakeName())
                    If Peek() = "(" Then pass.Uses.AddRange(SkipBlock("(", ")"))
                ElseIf t.Text = "asm" OrElse t.Text = "{" Then
                    If t.Text = "{" Then pos -= 1
                    SkipBlock("{", "}")
                ElseIf t.Kind = "i"c Then
                    pass.Uses.Add(t.Text)
                    Dim shaders As List(Of String) = Nothing
                    If isShader AndAlso shaderVars.TryGetValue(t.Text, shaders) Then pass.Shaders.AddRange(shaders)
                End If
            End While
            pos += 1
        End Sub
#End Region

    End Class

End Namespace
