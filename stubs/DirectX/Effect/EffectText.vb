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

    Partial Friend Class EffectText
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
                    ' Each typedef is skipped up to its semicolon and its name is never recorded.
                    ' A later declaration that uses the typedef'd name therefore fails in
                    ' ParseType with "unrecognized identifier". The real HLSL compiler accepts
                    ' typedef names as types.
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

#End Region


    End Class

End Namespace
