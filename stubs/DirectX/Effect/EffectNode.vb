' Stand-in for Managed DirectX 9: one declaration of an effect's text (parameter, struct member, annotation,
' technique, pass or function) with the values kept for it. Numbers are kept as Singles, one per component.
Namespace Microsoft.DirectX.Direct3D

    Friend Enum EffectNodeKind
        Parameter
        Annotation
        Technique
        Pass
        [Function]
    End Enum

    Friend Class EffectNode
        Public Kind As EffectNodeKind
        Public Name As String
        Public Semantic As String
        Public [Class] As ParameterClass
        Public Type As ParameterType
        Public Rows As Integer = 1
        Public Columns As Integer = 1
        Public Elements As Integer
        ''' <summary>Annotations of a parameter, technique or pass.</summary>
        Public Annotations As New List(Of EffectNode)
        ''' <summary>Members of a struct parameter, or the passes of a technique.</summary>
        Public Members As New List(Of EffectNode)
        Public Values As Single()
        Public Text As String
        Public Obj As Object
        ''' <summary>The identifiers a function body, pass or sampler state block names (for IsParameterUsed).</summary>
        Public Uses As New List(Of String)
        ''' <summary>The source text of a function, from its return type to its closing brace.</summary>
        Public Source As String
        ''' <summary>The functions a pass compiles, or that a shader variable compiles.</summary>
        Public Shaders As New List(Of String)
        Private handle1 As EffectHandle

        Public ReadOnly Property Handle As EffectHandle
            Get
                If handle1 Is Nothing Then handle1 = New EffectHandle(Me)
                Return handle1
            End Get
        End Property

        ''' <summary>Number of numeric components the node holds.</summary>
        Public ReadOnly Property Count As Integer
            Get
                If [Class] = ParameterClass.Object OrElse [Class] = ParameterClass.Struct Then Return 0
                Return Rows * Columns * Math.Max(1, Elements)
            End Get
        End Property

        Public Function Description() As ParameterDescription
            Dim d As New ParameterDescription
            d.Name = Name
            d.Semantic = Semantic
            d.Class = [Class]
            d.Type = Type
            d.Rows = Rows
            d.Columns = Columns
            d.Elements = Elements
            d.Annotations = Annotations.Count
            d.StructMembers = If([Class] = ParameterClass.Struct, Members.Count, 0)
            Return d
        End Function

        ''' <summary>Writes values from the start of the node (struct members in order), as far as both reach.</summary>
        Public Function Store(ByVal data As Single(), ByVal start As Integer) As Integer
            If [Class] = ParameterClass.Struct Then
                Dim used As Integer = 0
                For Each m As EffectNode In Members
                    If start + used >= data.Length Then Exit For
                    used += m.Store(data, start + used)
                Next
                Return used
            End If
            Dim n As Integer = Count
            If Values Is Nothing OrElse Values.Length <> n Then ReDim Preserve Values(n - 1)
            Dim k As Integer = Math.Min(n, data.Length - start)
            For i As Integer = 0 To k - 1
                Values(i) = If(Type = ParameterType.Boolean, If(data(start + i) <> 0, 1.0F, 0.0F), If(Type = ParameterType.Integer, CSng(Math.Truncate(data(start + i))), data(start + i)))
            Next
            Return k
        End Function

        ''' <summary>The first count values (zeros past the end).</summary>
        Public Function Read(ByVal count As Integer) As Single()
            Dim r(Math.Max(0, count) - 1) As Single
            If [Class] = ParameterClass.Struct Then
                Dim all As New List(Of Single)
                For Each m As EffectNode In Members
                    all.AddRange(m.Read(m.Count))
                Next
                For i As Integer = 0 To Math.Min(count, all.Count) - 1
                    r(i) = all(i)
                Next
                Return r
            End If
            If Values IsNot Nothing Then Array.Copy(Values, r, Math.Min(count, Values.Length))
            Return r
        End Function

        Public Function Copy() As EffectNode
            Dim c As EffectNode = CType(MemberwiseClone(), EffectNode)
            c.handle1 = Nothing
            If Values IsNot Nothing Then c.Values = CType(Values.Clone(), Single())
            c.Annotations = New List(Of EffectNode)
            For Each a As EffectNode In Annotations
                c.Annotations.Add(a.Copy())
            Next
            c.Members = New List(Of EffectNode)
            For Each m As EffectNode In Members
                c.Members.Add(m.Copy())
            Next
            Return c
        End Function
    End Class

End Namespace
