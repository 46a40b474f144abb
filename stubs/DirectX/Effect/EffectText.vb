' Stand-in for Managed DirectX 9: reads the declarations of an effect's HLSL text (after #include, #define and
' #if/#ifdef) into parameters with their semantics, annotations and initial values, techniques with their passes,
' and functions. It checks only what a declaration reader sees (balanced brackets, known types, declared shader
' functions and profiles); it does not compile or type-check shader code.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Microsoft.DirectX.Direct3D

    Friend Class EffectTextException
        Inherits Exception
        Public Sub New(ByVal line As Integer, ByVal message As String)
            MyBase.New("memory(" & line.ToString() & "): " & message)
        End Sub
    End Class

    Friend Class EffectText
        Public Parameters As New List(Of EffectNode)
        Public Techniques As New List(Of EffectNode)
        Public Functions As New List(Of EffectNode)
        ''' <summary>The text after preprocessing.</summary>
        Public Source As String

        Private Class Token
            Public Text As String
            Public Kind As Char ' i identifier, n number, s string, p punctuation
            Public Line As Integer
        End Class

        Private Class Cond
            Public Parent As Boolean
            Public Taken As Boolean
            Public Active As Boolean
        End Class

        Private ReadOnly defines As New Dictionary(Of String, String)
        Private ReadOnly includer As Include
        Private toks As New List(Of Token)
        Private pos As Integer
        Private ReadOnly structs As New Dictionary(Of String, List(Of EffectNode))
        Private ReadOnly constants As New Dictionary(Of String, Single())
        Private ReadOnly shaderVars As New Dictionary(Of String, List(Of String))
        ''' <summary>Each function named after "compile", with its line.</summary>
        Private ReadOnly compiled As New List(Of KeyValuePair(Of String, Integer))

        Private Sub New(ByVal includer As Include)
            Me.includer = includer
        End Sub

        ''' <summary>Reads an effect's text; a problem the reader sees raises EffectTextException.</summary>
        Public Shared Function Parse(ByVal text As String, ByVal includer As Include, ByVal directory As String) As EffectText
            Dim r As New EffectText(includer)
            r.Source = r.Preprocess(If(text, ""), If(directory, ""), 0)
            r.Tokenize(r.Source)
            r.ParseAll()
            Return r
        End Function

        ''' <summary>A copy with its own nodes and values.</summary>
        Public Function Copy() As EffectText
            Dim c As New EffectText(includer)
            c.Source = Source
            For Each n As EffectNode In Parameters
                c.Parameters.Add(n.Copy())
            Next
            For Each n As EffectNode In Techniques
                c.Techniques.Add(n.Copy())
            Next
            For Each n As EffectNode In Functions
                c.Functions.Add(n.Copy())
            Next
            Return c
        End Function

        ''' <summary>Reads the text of a stream (the stand-in's compiled form is the text itself).</summary>
        Public Shared Function ReadAll(ByVal stream As Stream) As String
            If stream.CanSeek Then stream.Position = 0
            Dim reader As New StreamReader(stream, Encoding.UTF8, True, 4096)
            Return reader.ReadToEnd()
        End Function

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
            Return 0
        End Function
#End Region

#Region "Tokens"
        Private Sub Tokenize(ByVal text As String)
            toks = New List(Of Token)
            Dim line As Integer = 1
            Dim i As Integer = 0
            While i < text.Length
                Dim c As Char = text(i)
                If c = ControlChars.Lf Then
                    line += 1
                    i += 1
                ElseIf Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf c = """"c Then
                    Dim sb As New StringBuilder
                    i += 1
                    While i < text.Length AndAlso text(i) <> """"c
                        If text(i) = ControlChars.Lf Then Throw New EffectTextException(line, "error X3000: newline in string constant")
                        If text(i) = "\"c AndAlso i + 1 < text.Length Then
                            i += 1
                            sb.Append(If(text(i) = "n"c, ControlChars.Lf, If(text(i) = "t"c, ControlChars.Tab, text(i))))
                        Else
                            sb.Append(text(i))
                        End If
                        i += 1
                    End While
                    If i >= text.Length Then Throw New EffectTextException(line, "error X3000: unterminated string constant")
                    i += 1
                    toks.Add(New Token With {.Text = sb.ToString(), .Kind = "s"c, .Line = line})
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < text.Length AndAlso Char.IsDigit(text(i + 1))) Then
                    Dim m As Match = Regex.Match(text.Substring(i, Math.Min(64, text.Length - i)), "^(0[xX][0-9a-fA-F]+|(\d+\.?\d*|\.\d+)([eE][+-]?\d+)?)[fFhHlLuU]?")
                    toks.Add(New Token With {.Text = m.Value, .Kind = "n"c, .Line = line})
                    i += m.Length
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    Dim j As Integer = i
                    While j < text.Length AndAlso (Char.IsLetterOrDigit(text(j)) OrElse text(j) = "_"c)
                        j += 1
                    End While
                    toks.Add(New Token With {.Text = text.Substring(i, j - i), .Kind = "i"c, .Line = line})
                    i = j
                Else
                    toks.Add(New Token With {.Text = c.ToString(), .Kind = "p"c, .Line = line})
                    i += 1
                End If
            End While
            pos = 0
        End Sub

        Private Function Peek(Optional ByVal ahead As Integer = 0) As String
            Return If(pos + ahead < toks.Count, toks(pos + ahead).Text, "")
        End Function

        Private Function AtEnd() As Boolean
            Return pos >= toks.Count
        End Function

        Private Function Line() As Integer
            If toks.Count = 0 Then Return 1
            Return toks(Math.Min(pos, toks.Count - 1)).Line
        End Function

        Private Function Unexpected() As EffectTextException
            If AtEnd() Then Return New EffectTextException(Line(), "error X3000: syntax error: unexpected end of file")
            Return New EffectTextException(Line(), "error X3000: syntax error: unexpected token '" & Peek() & "'")
        End Function

        Private Function Take() As Token
            If AtEnd() Then Throw Unexpected()
            pos += 1
            Return toks(pos - 1)
        End Function

        Private Sub Expect(ByVal text As String)
            If Peek() <> text OrElse toks(pos).Kind = "s"c Then Throw Unexpected()
            pos += 1
        End Sub

        Private Function TakeName() As String
            If AtEnd() OrElse toks(pos).Kind <> "i"c Then Throw Unexpected()
            Return Take().Text
        End Function

        ''' <summary>Skips a bracketed block starting at the current opening token; returns the identifiers inside.</summary>
        Private Function SkipBlock(ByVal open As String, ByVal close As String) As List(Of String)
            Dim names As New List(Of String)
            Expect(open)
            Dim depth As Integer = 1
            While depth > 0
                If AtEnd() Then Throw Unexpected()
                Dim t As Token = Take()
                If t.Kind = "p"c Then
                    If t.Text = open Then depth += 1
                    If t.Text = close Then depth -= 1
                    If (t.Text = "}" OrElse t.Text = ")") AndAlso t.Text <> close AndAlso depth = 1 AndAlso open <> "{" Then Throw New EffectTextException(t.Line, "error X3000: syntax error: unexpected token '" & t.Text & "'")
                ElseIf t.Kind = "i"c Then
                    names.Add(t.Text)
                End If
            End While
            Return names
        End Function
#End Region

#Region "Declarations"
        Private Shared ReadOnly Modifiers As String() = {"static", "uniform", "extern", "shared", "const", "volatile", "row_major", "column_major", "inline", "precise", "nointerpolation", "linear", "centroid", "noperspective", "in", "out", "inout"}

        Private Sub ParseAll()
            While Not AtEnd()
                Dim t As String = Peek()
                If t = ";" Then
                    pos += 1
                ElseIf t = "struct" Then
                    ParseStruct()
                ElseIf t = "typedef" Then
                    While Peek() <> ";"
                        Take()
                    End While
                ElseIf t = "technique" OrElse t = "Technique" OrElse t = "technique9" Then
                    ParseTechnique()
                Else
                    ParseDeclaration()
                End If
            End While
            For Each use As KeyValuePair(Of String, Integer) In compiled
                If Not Functions.Exists(Function(n) n.Name = use.Key) Then Throw New EffectTextException(use.Value, "error X3004: undeclared identifier '" & use.Key & "'")
            Next
        End Sub

        Private Sub ParseStruct()
            Expect("struct")
            Dim name As String = TakeName()
            Dim members As New List(Of EffectNode)
            Expect("{")
            While Peek() <> "}"
                If AtEnd() Then Throw Unexpected()
                While Array.IndexOf(Modifiers, Peek()) >= 0
                    pos += 1
                End While
                Dim template As EffectNode = ParseType(False)
                Do
                    Dim m As EffectNode = template.Copy()
                    m.Name = TakeName()
                    ParseDeclaratorTail(m, False)
                    m.Values = New Single(Math.Max(0, m.Count - 1)) {}
                    If m.Count = 0 Then m.Values = Nothing
                    members.Add(m)
                    If Peek() <> "," Then Exit Do
                    pos += 1
                Loop
                Expect(";")
            End While
            Expect("}")
            structs(name) = members
            If Not AtEnd() AndAlso toks(pos).Kind = "i"c Then
                pos -= 1
                toks(pos) = New Token With {.Text = name, .Kind = "i"c, .Line = Line()}
                ParseDeclaration()
            End If
        End Sub

        ''' <summary>Reads a type name into a node template (class, type, rows, columns, struct members).</summary>
        Private Function ParseType(ByVal allowVoid As Boolean) As EffectNode
            Dim n As New EffectNode With {.Kind = EffectNodeKind.Parameter}
            Dim ln As Integer = Line()
            Dim t As String = TakeName()
            Dim m As Match = Regex.Match(t, "^(bool|int|uint|dword|half|float|double|min16float|min10float|min16int|min12int|min16uint)([1-4])?(x([1-4]))?$")
            If m.Success Then
                n.Type = ScalarType(m.Groups(1).Value)
                If m.Groups(4).Success Then
                    n.Class = ParameterClass.MatrixRows
                    n.Rows = CInt(m.Groups(2).Value)
                    n.Columns = CInt(m.Groups(4).Value)
                ElseIf m.Groups(2).Success Then
                    n.Class = ParameterClass.Vector
                    n.Columns = CInt(m.Groups(2).Value)
                Else
                    n.Class = ParameterClass.Scalar
                End If
                Return n
            End If
            Select Case t.ToLowerInvariant()
                Case "vector", "matrix"
                    Dim isMatrix As Boolean = t.ToLowerInvariant() = "matrix"
                    n.Type = ParameterType.Float
                    n.Class = If(isMatrix, ParameterClass.MatrixRows, ParameterClass.Vector)
                    n.Rows = If(isMatrix, 4, 1)
                    n.Columns = 4
                    If Peek() = "<" Then
                        pos += 1
                        n.Type = ScalarType(TakeName())
                        Expect(",")
                        If isMatrix Then
                            n.Rows = CInt(Take().Text)
                            Expect(",")
                        End If
                        n.Columns = CInt(Take().Text)
                        Expect(">")
                    End If
                    Return n
                Case "string"
                    n.Type = ParameterType.String
                Case "texture" : n.Type = ParameterType.Texture
                Case "texture1d" : n.Type = ParameterType.Texture1D
                Case "texture2d" : n.Type = ParameterType.Texture2D
                Case "texture3d" : n.Type = ParameterType.Texture3D
                Case "texturecube" : n.Type = ParameterType.TextureCube
                Case "sampler", "sampler_state", "samplerstate" : n.Type = ParameterType.Sampler
                Case "sampler1d" : n.Type = ParameterType.Sampler1D
                Case "sampler2d" : n.Type = ParameterType.Sampler2D
                Case "sampler3d" : n.Type = ParameterType.Sampler3D
                Case "samplercube" : n.Type = ParameterType.SamplerCube
                Case "pixelshader" : n.Type = ParameterType.PixelShader
                Case "vertexshader" : n.Type = ParameterType.VertexShader
                Case "void"
                    If Not allowVoid Then Throw New EffectTextException(ln, "error X3000: syntax error: unexpected token 'void'")
                    n.Type = ParameterType.Void
                Case Else
                    Dim members As List(Of EffectNode) = Nothing
                    If Not structs.TryGetValue(t, members) Then Throw New EffectTextException(ln, "error X3000: unrecognized identifier '" & t & "'")
                    n.Class = ParameterClass.Struct
                    n.Type = ParameterType.Void
                    For Each member As EffectNode In members
                        n.Members.Add(member.Copy())
                    Next
                    Return n
            End Select
            n.Class = ParameterClass.Object
            Return n
        End Function

        Private Shared Function ScalarType(ByVal name As String) As ParameterType
            If name = "bool" Then Return ParameterType.Boolean
            If name.Contains("int") OrElse name = "dword" Then Return ParameterType.Integer
            Return ParameterType.Float
        End Function

        ''' <summary>Array size, semantic or register binding, and annotations after a declared name.</summary>
        Private Sub ParseDeclaratorTail(ByVal n As EffectNode, ByVal allowAnnotations As Boolean)
            While Peek() = "["
                pos += 1
                Dim size As Integer = 1
                If Peek() <> "]" Then size = CInt(Expression()(0))
                Expect("]")
                n.Elements = Math.Max(1, n.Elements) * size
            End While
            While Peek() = ":"
                pos += 1
                Dim s As String = TakeName()
                If s = "register" OrElse s = "packoffset" Then
                    SkipBlock("(", ")")
                Else
                    n.Semantic = s
                End If
            End While
            If allowAnnotations AndAlso Peek() = "<" Then ParseAnnotations(n)
        End Sub

        Private Sub ParseAnnotations(ByVal owner As EffectNode)
            Expect("<")
            While Peek() <> ">"
                If AtEnd() Then Throw Unexpected()
                Dim a As EffectNode = ParseType(False)
                a.Kind = EffectNodeKind.Annotation
                a.Name = TakeName()
                ParseDeclaratorTail(a, False)
                Expect("=")
                ParseInitializer(a)
                Expect(";")
                owner.Annotations.Add(a)
            End While
            Expect(">")
        End Sub

        Private Sub ParseDeclaration()
            Dim isStatic As Boolean = False
            Dim columnMajor As Boolean = False
            While Array.IndexOf(Modifiers, Peek()) >= 0
                Dim m As String = Take().Text
                If m = "static" Then isStatic = True
                If m = "column_major" Then columnMajor = True
            End While
            Dim template As EffectNode = ParseType(True)
            Dim name As String = TakeName()
            If Peek() = "(" Then
                ParseFunction(name)
                Return
            End If
            If template.Type = ParameterType.Void AndAlso template.Class <> ParameterClass.Struct Then Throw New EffectTextException(Line(), "error X3038: '" & name & "': variables cannot be void")
            If columnMajor AndAlso template.Class = ParameterClass.MatrixRows Then template.Class = ParameterClass.MatrixColumns
            Do
                Dim n As EffectNode = template.Copy()
                n.Name = name
                ParseDeclaratorTail(n, True)
                If n.Count > 0 Then n.Values = New Single(n.Count - 1) {}
                If Peek() = "=" Then
                    pos += 1
                    ParseInitializer(n)
                ElseIf Peek() = "{" Then
                    n.Uses.AddRange(SkipBlock("{", "}"))
                End If
                If n.Values IsNot Nothing Then constants(n.Name) = n.Values
                If n.Shaders.Count > 0 Then shaderVars(n.Name) = n.Shaders
                If Not isStatic Then Parameters.Add(n)
                If Peek() <> "," Then Exit Do
                pos += 1
                name = TakeName()
            Loop
            Expect(";")
        End Sub

        Private Sub ParseFunction(ByVal name As String)
            Dim startLine As Integer = Line()
            Dim f As New EffectNode With {.Kind = EffectNodeKind.Function, .Name = name, .Class = ParameterClass.Object}
            f.Uses.AddRange(SkipBlock("(", ")"))
            While Peek() = ":"
                pos += 1
                TakeName()
            End While
            If Peek() = ";" Then
                pos += 1
                Return
            End If
            Dim first As Integer = pos
            f.Uses.AddRange(SkipBlock("{", "}"))
            Dim src As New StringBuilder
            For i As Integer = first To pos - 1
                src.Append(If(toks(i).Kind = "s"c, """" & toks(i).Text & """", toks(i).Text)).Append(" "c)
            Next
            f.Source = src.ToString()
            Functions.Add(f)
        End Sub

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
                Dim x As Single = If(a.Count = 1, a(0), If(i < a.Count, a(i), 0))
                Dim y As Single = If(b.Count = 1, b(0), If(i < b.Count, b(i), 0))
                Select Case op
                    Case "+" : r.Add(x + y)
                    Case "-" : r.Add(x - y)
                    Case "*" : r.Add(x * y)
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
