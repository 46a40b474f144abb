' Stand-in for Managed DirectX 9: the preprocessor of the effect reader (#include through an Include handler or
' file, object-like #define and #undef, #if/#ifdef/#ifndef/#elif/#else/#endif, #error); function-like macros are
' not expanded.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Microsoft.DirectX.Direct3D

    Partial Friend Class EffectText

#Region "Preprocessor"
        Private Shared Function StripComments(ByVal text As String) As String
            Dim sb As New StringBuilder(text.Length)
            Dim i As Integer = 0
            While i < text.Length
                Dim c As Char = text(i)
                If c = """"c Then
                    Dim j As Integer = i + 1
                    While j < text.Length AndAlso text(j) <> """"c AndAlso text(j) <> ControlChars.Lf
                        If text(j) = "\"c Then j += 1
                        j += 1
                    End While
                    j = Math.Min(j, text.Length - 1)
                    sb.Append(text, i, j - i + 1)
                    i = j + 1
                ElseIf c = "/"c AndAlso i + 1 < text.Length AndAlso text(i + 1) = "/"c Then
                    While i < text.Length AndAlso text(i) <> ControlChars.Lf
                        i += 1
                    End While
                ElseIf c = "/"c AndAlso i + 1 < text.Length AndAlso text(i + 1) = "*"c Then
                    i += 2
                    While i < text.Length AndAlso Not (text(i) = "*"c AndAlso i + 1 < text.Length AndAlso text(i + 1) = "/"c)
                        If text(i) = ControlChars.Lf Then sb.Append(ControlChars.Lf)
                        i += 1
                    End While
                    i += 2
                    sb.Append(" "c)
                Else
                    sb.Append(c)
                    i += 1
                End If
            End While
            Return sb.ToString()
        End Function

        Private Function Preprocess(ByVal text As String, ByVal directory As String, ByVal depth As Integer) As String
            If depth > 32 Then Throw New EffectTextException(0, "error X1504: #include nested too deeply")
            Dim lines As String() = StripComments(text).Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(ControlChars.Lf)
            Dim output As New StringBuilder
            Dim stack As New Stack(Of Cond)
            Dim i As Integer = 0
            While i < lines.Length
                Dim line As String = lines(i)
                Dim number As Integer = i + 1
                While line.EndsWith("\") AndAlso i + 1 < lines.Length
                    i += 1
                    line = line.Substring(0, line.Length - 1) & " " & lines(i)
                    output.Append(ControlChars.Lf)
                End While
                Dim active As Boolean = stack.Count = 0 OrElse stack.Peek().Active
                Dim t As String = line.Trim()
                If t.StartsWith("#") Then
                    Dim m As Match = Regex.Match(t.Substring(1).TrimStart(), "^(\w*)\s*(.*)$")
                    Dim word As String = m.Groups(1).Value
                    Dim rest As String = m.Groups(2).Value.Trim()
                    Select Case word
                        Case "if", "ifdef", "ifndef"
                            Dim c As New Cond With {.Parent = active}
                            If active Then
                                If word = "if" Then
                                    c.Active = EvalCondition(rest, number)
                                Else
                                    Dim name As String = Regex.Match(rest, "^\w*").Value
                                    c.Active = defines.ContainsKey(name) = (word = "ifdef")
                                End If
                            End If
                            c.Taken = c.Active
                            stack.Push(c)
                        Case "elif", "else"
                            If stack.Count = 0 Then Throw New EffectTextException(number, "error X1509: #" & word & " without #if")
                            Dim c As Cond = stack.Peek()
                            c.Active = c.Parent AndAlso Not c.Taken AndAlso (word = "else" OrElse EvalCondition(rest, number))
                            c.Taken = c.Taken OrElse c.Active
                        Case "endif"
                            If stack.Count = 0 Then Throw New EffectTextException(number, "error X1509: #endif without #if")
                            stack.Pop()
                        Case Else
                            If active Then
                                Select Case word
                                    Case "define"
                                        Dim d As Match = Regex.Match(rest, "^(\w+)(\(?)\s*(.*)$")
                                        If Not d.Success Then Throw New EffectTextException(number, "error X1508: #define without a name")
                                        If d.Groups(2).Value = "" Then defines(d.Groups(1).Value) = d.Groups(3).Value.Trim()
                                    Case "undef"
                                        defines.Remove(Regex.Match(rest, "^\w*").Value)
                                    Case "include"
                                        Dim f As Match = Regex.Match(rest, "^[""<]([^"">]+)["">]")
                                        If Not f.Success Then Throw New EffectTextException(number, "error X1506: #include expects ""file"" or <file>")
                                        Dim found As String = Nothing
                                        Dim included As String = LoadInclude(f.Groups(1).Value, directory, rest.StartsWith("<"), number, found)
                                        output.Append(Preprocess(included, If(found Is Nothing, directory, Path.GetDirectoryName(found)), depth + 1))
                                    Case "error"
                                        Throw New EffectTextException(number, "error X1503: #error " & rest)
                                End Select
                            End If
                    End Select
                    output.Append(ControlChars.Lf)
                ElseIf active Then
                    output.Append(Expand(line)).Append(ControlChars.Lf)
                Else
                    output.Append(ControlChars.Lf)
                End If
                i += 1
            End While
            If stack.Count > 0 Then Throw New EffectTextException(lines.Length, "error X1510: unexpected end of file in #if")
            Return output.ToString()
        End Function

        Private Function LoadInclude(ByVal name As String, ByVal directory As String, ByVal system As Boolean, ByVal line As Integer, ByRef found As String) As String
            If includer IsNot Nothing Then
                Dim s As Stream = includer.Open(If(system, IncludeType.System, IncludeType.Local), name)
                If s IsNot Nothing Then
                    Try
                        Return ReadAll(s)
                    Finally
                        includer.Close(s)
                    End Try
                End If
            Else
                Dim local As String = name.Replace("\"c, Path.DirectorySeparatorChar).Replace("/"c, Path.DirectorySeparatorChar)
                For Each candidate As String In New String() {Path.Combine(directory.Replace("\"c, Path.DirectorySeparatorChar), local), local}
                    If File.Exists(candidate) Then
                        found = candidate
                        Return File.ReadAllText(candidate)
                    End If
                Next
            End If
            Throw New EffectTextException(line, "error X1507: failed to open source file: '" & name & "'")
        End Function

        ''' <summary>Replaces defined names outside string literals with their values.</summary>
        Private Function Expand(ByVal line As String) As String
            If defines.Count = 0 Then Return line
            Dim parts As String() = line.Split(""""c)
            For p As Integer = 0 To parts.Length - 1 Step 2
                ' A name is rescanned up to eight times, even inside its own value, whereas the C
                ' preprocessor never expands a macro within its own expansion; with #define A A+1,
                ' the line A becomes A+1+1+1+1+1+1+1+1 after the eighth round.
                For pass As Integer = 1 To 8
                    Dim changed As Boolean = False
                    parts(p) = Regex.Replace(parts(p), "\b[A-Za-z_]\w*\b",
                        Function(m As Match)
                            Dim v As String = Nothing
                            If defines.TryGetValue(m.Value, v) Then
                                changed = True
                                Return v
                            End If
                            Return m.Value
                        End Function)
                    If Not changed Then Exit For
                Next
            Next
            Return String.Join("""", parts)
        End Function

        Private condToks As List(Of String)
        Private condPos As Integer

        Private Function EvalCondition(ByVal expr As String, ByVal line As Integer) As Boolean
            expr = Regex.Replace(expr, "defined\s*\(\s*(\w+)\s*\)|defined\s+(\w+)",
                Function(m As Match) If(defines.ContainsKey(m.Groups(1).Value & m.Groups(2).Value), "1", "0"))
            expr = Expand(expr)
            condToks = New List(Of String)
            ' Only these tokens are kept: bitwise operators, shifts and ?: are dropped, so the
            ' parse simply stops there (1 & 0 gives 1), and a hexadecimal literal such as 0x10
            ' splits into 0 and an identifier and yields 0; the C preprocessor evaluates all of
            ' these.
            For Each m As Match In Regex.Matches(expr, "\d+(\.\d*)?|[A-Za-z_]\w*|\|\||&&|==|!=|<=|>=|[()!<>+\-*/%]")
                condToks.Add(m.Value)
            Next
            condPos = 0
            Return CondOr() <> 0
        End Function

        Private Function CondPeek() As String
            Return If(condPos < condToks.Count, condToks(condPos), "")
        End Function

        Private Function CondOr() As Double
            Dim v As Double = CondAnd()
            While CondPeek() = "||"
                condPos += 1
                Dim r As Double = CondAnd()
                v = If(v <> 0 OrElse r <> 0, 1, 0)
            End While
            Return v
        End Function

        Private Function CondAnd() As Double
            Dim v As Double = CondCompare()
            While CondPeek() = "&&"
                condPos += 1
                Dim r As Double = CondCompare()
                v = If(v <> 0 AndAlso r <> 0, 1, 0)
            End While
            Return v
        End Function

        Private Function CondCompare() As Double
            Dim v As Double = CondSum()
            Dim op As String = CondPeek()
            If op = "==" OrElse op = "!=" OrElse op = "<" OrElse op = ">" OrElse op = "<=" OrElse op = ">=" Then
                condPos += 1
                Dim r As Double = CondSum()
                Select Case op
                    Case "==" : Return If(v = r, 1, 0)
                    Case "!=" : Return If(v <> r, 1, 0)
                    Case "<" : Return If(v < r, 1, 0)
                    Case ">" : Return If(v > r, 1, 0)
                    Case "<=" : Return If(v <= r, 1, 0)
                    Case Else : Return If(v >= r, 1, 0)
                End Select
            End If
            Return v
        End Function

        Private Function CondSum() As Double
            Dim v As Double = CondProduct()
            While CondPeek() = "+" OrElse CondPeek() = "-"
                Dim op As String = condToks(condPos)
                condPos += 1
                v = If(op = "+", v + CondProduct(), v - CondProduct())
            End While
            Return v
        End Function

        Private Function CondProduct() As Double
            Dim v As Double = CondUnary()
            While CondPeek() = "*" OrElse CondPeek() = "/" OrElse CondPeek() = "%"
                Dim op As String = condToks(condPos)
                condPos += 1
                Dim r As Double = CondUnary()
                If op = "*" Then
                    v *= r
                ElseIf r <> 0 Then
                    v = If(op = "/", Math.Truncate(v / r), v Mod r)
                End If
            End While
            Return v
        End Function

        Private Function CondUnary() As Double
            Dim t As String = CondPeek()
            condPos += 1
            If t = "!" Then Return If(CondUnary() = 0, 1, 0)
            If t = "-" Then Return -CondUnary()
            If t = "(" Then
                Dim v As Double = CondOr()
                If CondPeek() = ")" Then condPos += 1
                Return v
            End If
            Dim d As Double
            If Double.TryParse(t, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
            ' Unknown names and a missing operand both give 0 without an error, so an empty #if is
            ' false; the C preprocessor also reads unknown names as 0 but rejects an empty or
            ' incomplete expression.
            Return 0
        End Function
#End Region

    End Class

End Namespace
