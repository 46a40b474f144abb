' Stand-in for Managed DirectX 9: Mesh.Save, Mesh.FromFile and Mesh.FromStream in the DirectX .x TEXT form
' (vertices, faces, normals, texture coordinates, vertex colors, the material list with texture file names and
' effect instances). Binary and compressed .x are not written: every file is written as text, and only text
' .x files are read.
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Mesh

        Public Sub Save(ByVal filename As String, ByVal adjacency As Integer(), ByVal materials As ExtendedMaterial(), ByVal format As XFileFormat)
            Save(filename, adjacency, materials, Nothing, format)
        End Sub

        Public Sub Save(ByVal filename As String, ByVal adjacency As Integer(), ByVal materials As ExtendedMaterial(), ByVal effects As EffectInstance(), ByVal format As XFileFormat)
            Dim text As New StringBuilder
            text.Append("xof 0303txt 0032").AppendLine().AppendLine()
            XFileText.WriteMesh(text, Me, "", materials, effects, "")
            File.WriteAllText(filename, text.ToString())
        End Sub

        Public Shared Function FromFile(ByVal filename As String, ByVal options As MeshFlags, ByVal device As Device, ByRef materials As ExtendedMaterial()) As Mesh
            Using stream As New FileStream(filename, FileMode.Open, FileAccess.Read)
                Return FromStream(stream, options, device, materials)
            End Using
        End Function

        ''' <summary>Every mesh of the file (those in frames moved by the frame transforms) as one mesh.</summary>
        Public Shared Function FromStream(ByVal stream As Stream, ByVal options As MeshFlags, ByVal device As Device, ByRef materials As ExtendedMaterial()) As Mesh
            Dim root As XFileText.XObject = XFileText.Parse(New StreamReader(stream).ReadToEnd())
            Dim parts As New List(Of KeyValuePair(Of XFileText.XObject, Matrix))
            XFileText.CollectMeshes(root, Matrix.Identity, parts)
            If parts.Count = 0 Then Throw New LoadedMeshHasNoDataException()
            Dim loaded As New List(Of XFileText.LoadedMesh)
            For Each part As KeyValuePair(Of XFileText.XObject, Matrix) In parts
                loaded.Add(XFileText.ReadMesh(part.Key, root, part.Value))
            Next
            Dim merged As XFileText.LoadedMesh = XFileText.Merge(loaded)
            materials = merged.Materials.ToArray()
            Return merged.ToMesh(options, device)
        End Function

    End Class

    ''' <summary>Reading and writing the .x text form.</summary>
    Friend Module XFileText

        Private ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

        ''' <summary>A data object of the file: its template name, its name, its data values in order (strings
        ''' keep their quotes), the objects inside it and the names it references.</summary>
        Friend Class XObject
            Friend TypeName As String = ""
            Friend Name As String = ""
            Friend Values As New List(Of String)
            Friend Children As New List(Of XObject)
            Friend References As New List(Of String)

            Friend Function Number(ByVal i As Integer) As Single
                Return Single.Parse(Values(i), NumberStyles.Float, Invariant)
            End Function

            Friend Function Text(ByVal i As Integer) As String
                Return Values(i).Trim(""""c)
            End Function

            Friend Function Child(ByVal typeName As String) As XObject
                For Each c As XObject In Children
                    If String.Equals(c.TypeName, typeName, StringComparison.OrdinalIgnoreCase) Then Return c
                Next
                Return Nothing
            End Function
        End Class

#Region "Parse"
        Private Function Tokens(ByVal source As String) As List(Of String)
            Dim result As New List(Of String)
            Dim i As Integer = 0
            While i < source.Length
                Dim ch As Char = source(i)
                If Char.IsWhiteSpace(ch) OrElse ch = ","c OrElse ch = ";"c Then
                    i += 1
                ElseIf ch = "#"c OrElse (ch = "/"c AndAlso i + 1 < source.Length AndAlso source(i + 1) = "/"c) Then
                    While i < source.Length AndAlso source(i) <> vbLf
                        i += 1
                    End While
                ElseIf ch = "{"c OrElse ch = "}"c Then
                    result.Add(ch)
                    i += 1
                ElseIf ch = """"c Then
                    Dim j As Integer = source.IndexOf(""""c, i + 1)
                    If j < 0 Then j = source.Length - 1
                    result.Add(source.Substring(i, j - i + 1))
                    i = j + 1
                ElseIf ch = "<"c Then
                    Dim j As Integer = source.IndexOf(">"c, i)
                    i = If(j < 0, source.Length, j + 1)
                Else
                    Dim j As Integer = i
                    While j < source.Length AndAlso Not Char.IsWhiteSpace(source(j)) AndAlso ",;{}""".IndexOf(source(j)) < 0
                        j += 1
                    End While
                    result.Add(source.Substring(i, j - i))
                    i = j
                End If
            End While
            Return result
        End Function

        ''' <summary>The file as a root object holding its top-level objects (templates are skipped).</summary>
        Friend Function Parse(ByVal source As String) As XObject
            Dim list As List(Of String) = Tokens(source)
            Dim at As Integer = 0
            If list.Count > 0 AndAlso list(0) = "xof" Then
                If list.Count < 2 OrElse Not list(1).EndsWith("txt", StringComparison.OrdinalIgnoreCase) Then Throw New InvalidDataException("Only text .x files are read.")
                at = Math.Min(list.Count, 3)
            End If
            Dim root As New XObject
            ReadBody(list, at, root, False)
            Return root
        End Function

        Private Sub ReadBody(ByVal list As List(Of String), ByRef at As Integer, ByVal owner As XObject, ByVal nested As Boolean)
            While at < list.Count
                Dim t As String = list(at)
                If t = "}" Then
                    at += 1
                    If nested Then Return
                ElseIf t = "{" Then
                    ' A reference: { name }
                    at += 1
                    While at < list.Count AndAlso list(at) <> "}"
                        owner.References.Add(list(at))
                        at += 1
                    End While
                    at += 1
                ElseIf String.Equals(t, "template", StringComparison.OrdinalIgnoreCase) Then
                    ' A template declares members, not data: skipped to its closing brace (templates hold no braces)
                    at = list.IndexOf("}", at) + 1
                    If at = 0 Then at = list.Count
                ElseIf IsNumber(t) OrElse t.StartsWith("""") Then
                    owner.Values.Add(t)
                    at += 1
                Else
                    ' An object: TypeName [Name] { ... }
                    Dim child As New XObject With {.TypeName = t}
                    at += 1
                    If at < list.Count AndAlso list(at) <> "{" Then
                        child.Name = list(at)
                        at += 1
                    End If
                    If at < list.Count AndAlso list(at) = "{" Then at += 1
                    ReadBody(list, at, child, True)
                    owner.Children.Add(child)
                End If
            End While
        End Sub

        Friend Function IsType(ByVal o As XObject, ByVal typeName As String) As Boolean
            Return String.Equals(o.TypeName, typeName, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Function IsNumber(ByVal t As String) As Boolean
            Dim d As Double
            Return Double.TryParse(t, NumberStyles.Float, Invariant, d)
        End Function

        ''' <summary>The Mesh objects under o with the transform of the frames around them.</summary>
        Friend Sub CollectMeshes(ByVal o As XObject, ByVal transform As Matrix, ByVal parts As List(Of KeyValuePair(Of XObject, Matrix)))
            For Each c As XObject In o.Children
                If String.Equals(c.TypeName, "Mesh", StringComparison.OrdinalIgnoreCase) Then
                    parts.Add(New KeyValuePair(Of XObject, Matrix)(c, transform))
                ElseIf String.Equals(c.TypeName, "Frame", StringComparison.OrdinalIgnoreCase) Then
                    CollectMeshes(c, FrameMatrix(c) * transform, parts)
                End If
            Next
        End Sub

        ''' <summary>The FrameTransformMatrix of a frame (identity when it has none).</summary>
        Friend Function FrameMatrix(ByVal frame As XObject) As Matrix
            Dim m As XObject = frame.Child("FrameTransformMatrix")
            If m Is Nothing OrElse m.Values.Count < 16 Then Return Matrix.Identity
            Return New Matrix With {.M11 = m.Number(0), .M12 = m.Number(1), .M13 = m.Number(2), .M14 = m.Number(3),
                                    .M21 = m.Number(4), .M22 = m.Number(5), .M23 = m.Number(6), .M24 = m.Number(7),
                                    .M31 = m.Number(8), .M32 = m.Number(9), .M33 = m.Number(10), .M34 = m.Number(11),
                                    .M41 = m.Number(12), .M42 = m.Number(13), .M43 = m.Number(14), .M44 = m.Number(15)}
        End Function
#End Region

#Region "Read a mesh"
        ''' <summary>A mesh read from a file, before it becomes a Mesh: per-vertex data and triangles.</summary>
        Friend Class LoadedMesh
            Friend Positions As New List(Of Vector3)
            Friend Normals As New List(Of Vector3)
            Friend TexCoords As New List(Of Single())
            Friend Colors As New List(Of Single())
            Friend Indices As New List(Of Integer)
            Friend Attributes As New List(Of Integer)
            Friend Materials As New List(Of ExtendedMaterial)
            Friend Effects As New List(Of EffectInstance)
            ''' <summary>For each vertex, the position index of the file it came from.</summary>
            Friend SourceVertex As New List(Of Integer)

            Friend Function Format() As VertexFormats
                Dim f As VertexFormats = VertexFormats.Position
                If Normals.Count > 0 Then f = f Or VertexFormats.Normal
                If Colors.Count > 0 Then f = f Or VertexFormats.Diffuse
                If TexCoords.Count > 0 Then f = f Or VertexFormats.Texture1
                Return f
            End Function

            Friend Function ToMesh(ByVal options As MeshFlags, ByVal device As Device) As Mesh
                If Positions.Count > 65535 Then options = options Or MeshFlags.Use32Bit
                Dim result As New Mesh(Indices.Count \ 3, Positions.Count, options, Format(), device)
                Dim data As Byte() = result.vb.Data
                Dim nOff As Integer = result.ElementOffset(DeclarationUsage.Normal, 0)
                Dim cOff As Integer = result.ElementOffset(DeclarationUsage.Color, 0)
                Dim tOff As Integer = result.ElementOffset(DeclarationUsage.TextureCoordinate, 0)
                For v As Integer = 0 To Positions.Count - 1
                    Dim at As Integer = v * result.stride
                    MeshLayout.WriteVector3(data, at, Positions(v))
                    If nOff >= 0 Then MeshLayout.WriteVector3(data, at + nOff, Normals(v))
                    If cOff >= 0 Then MeshLayout.WriteFloats(data, at + cOff, DeclarationType.Color, Colors(v))
                    If tOff >= 0 Then MeshLayout.WriteFloats(data, at + tOff, DeclarationType.Float2, TexCoords(v))
                Next
                result.WriteIndices(Indices.ToArray())
                result.faceAttributes = Attributes.ToArray()
                result.OptimizeInPlace(MeshFlags.OptimizeAttributeSort, Nothing)
                Return result
            End Function
        End Class

        ''' <summary>Reads a Mesh object: polygons become triangle fans, and a vertex is split where its faces
        ''' give it different normals.</summary>
        Friend Function ReadMesh(ByVal o As XObject, ByVal root As XObject, ByVal transform As Matrix) As LoadedMesh
            Try
                Return ReadMeshData(o, root, transform)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is ArgumentOutOfRangeException OrElse TypeOf ex Is IndexOutOfRangeException
                Throw New InvalidDataException("The .x mesh data is incomplete.")
            End Try
        End Function

        Private Function ReadMeshData(ByVal o As XObject, ByVal root As XObject, ByVal transform As Matrix) As LoadedMesh
            Dim m As New LoadedMesh
            Dim at As Integer = 0
            Dim nv As Integer = CInt(o.Number(at)) : at += 1
            Dim positions(nv - 1) As Vector3
            For v As Integer = 0 To nv - 1
                positions(v) = Vector3.TransformCoordinate(New Vector3(o.Number(at), o.Number(at + 1), o.Number(at + 2)), transform)
                at += 3
            Next
            Dim nf As Integer = CInt(o.Number(at)) : at += 1
            Dim faces As New List(Of Integer())
            For f As Integer = 0 To nf - 1
                Dim count As Integer = CInt(o.Number(at)) : at += 1
                Dim face(count - 1) As Integer
                For k As Integer = 0 To count - 1
                    face(k) = CInt(o.Number(at)) : at += 1
                Next
                faces.Add(face)
            Next
            ' Here only the MeshNormals, MeshTextureCoords, MeshVertexColors and MeshMaterialList
            ' children of a mesh are read. DeclData and FVFData children, which the DirectX loader
            ' turns into further vertex elements, are skipped.
            Dim normalObj As XObject = o.Child("MeshNormals")
            Dim normals As Vector3() = Nothing
            Dim normalFaces As New List(Of Integer())
            If normalObj IsNot Nothing Then
                Dim k As Integer = 0
                Dim nn As Integer = CInt(normalObj.Number(k)) : k += 1
                ReDim normals(nn - 1)
                For i As Integer = 0 To nn - 1
                    normals(i) = Vector3.Normalize(Vector3.TransformNormal(New Vector3(normalObj.Number(k), normalObj.Number(k + 1), normalObj.Number(k + 2)), transform))
                    k += 3
                Next
                Dim nnf As Integer = CInt(normalObj.Number(k)) : k += 1
                For f As Integer = 0 To nnf - 1
                    Dim count As Integer = CInt(normalObj.Number(k)) : k += 1
                    Dim face(count - 1) As Integer
                    For j As Integer = 0 To count - 1
                        face(j) = CInt(normalObj.Number(k)) : k += 1
                    Next
                    normalFaces.Add(face)
                Next
            End If
            Dim tex As Single()() = Nothing
            Dim texObj As XObject = o.Child("MeshTextureCoords")
            If texObj IsNot Nothing Then
                ReDim tex(nv - 1)
                For v As Integer = 0 To Math.Min(nv, CInt(texObj.Number(0))) - 1
                    tex(v) = New Single() {texObj.Number(1 + v * 2), texObj.Number(2 + v * 2), 0, 0}
                Next
            End If
            Dim colors As Single()() = Nothing
            Dim colorObj As XObject = o.Child("MeshVertexColors")
            If colorObj IsNot Nothing Then
                ReDim colors(nv - 1)
                For i As Integer = 0 To CInt(colorObj.Number(0)) - 1
                    Dim v As Integer = CInt(colorObj.Number(1 + i * 5))
                    If v < nv Then colors(v) = New Single() {colorObj.Number(2 + i * 5), colorObj.Number(3 + i * 5), colorObj.Number(4 + i * 5), colorObj.Number(5 + i * 5)}
                Next
            End If
            Dim faceMaterial(nf - 1) As Integer
            Dim listObj As XObject = o.Child("MeshMaterialList")
            If listObj IsNot Nothing Then
                Dim nm As Integer = CInt(listObj.Number(1))
                For f As Integer = 0 To nf - 1
                    faceMaterial(f) = If(nm = 0, 0, CInt(listObj.Number(2 + Math.Min(f, nm - 1))))
                Next
                For Each c As XObject In listObj.Children
                    If String.Equals(c.TypeName, "Material", StringComparison.OrdinalIgnoreCase) Then AddMaterial(m, c)
                Next
                For Each reference As String In listObj.References
                    Dim named As XObject = FindNamed(root, reference)
                    If named IsNot Nothing Then AddMaterial(m, named)
                Next
            End If
            If m.Materials.Count = 0 Then
                Dim white As New Material
                white.DiffuseColor = New ColorValue(1, 1, 1, 1)
                m.Materials.Add(New ExtendedMaterial With {.Material3D = white})
            End If
            ' Vertices: one per (position, normal) pair the faces use.
            Dim vertexOf As New Dictionary(Of Long, Integer)
            For f As Integer = 0 To nf - 1
                Dim corners As New List(Of Integer)
                For k As Integer = 0 To faces(f).Length - 1
                    Dim p As Integer = faces(f)(k)
                    Dim n As Integer = If(normals IsNot Nothing AndAlso f < normalFaces.Count AndAlso k < normalFaces(f).Length, normalFaces(f)(k), -1)
                    Dim key As Long = (CLng(p) << 32) Or CLng(n And &H7FFFFFFF)
                    Dim v As Integer
                    If Not vertexOf.TryGetValue(key, v) Then
                        v = m.Positions.Count
                        vertexOf(key) = v
                        m.Positions.Add(positions(p))
                        m.SourceVertex.Add(p)
                        If normals IsNot Nothing Then m.Normals.Add(If(n >= 0 AndAlso n < normals.Length, normals(n), New Vector3()))
                        If tex IsNot Nothing Then m.TexCoords.Add(If(tex(p), New Single(3) {}))
                        If colors IsNot Nothing Then m.Colors.Add(If(colors(p), New Single() {1, 1, 1, 1}))
                    End If
                    corners.Add(v)
                Next
                For k As Integer = 1 To corners.Count - 2
                    m.Indices.AddRange(New Integer() {corners(0), corners(k), corners(k + 1)})
                    m.Attributes.Add(faceMaterial(f))
                Next
            Next
            Return m
        End Function

        Private Function FindNamed(ByVal o As XObject, ByVal name As String) As XObject
            For Each c As XObject In o.Children
                If c.Name = name Then Return c
                Dim found As XObject = FindNamed(c, name)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function

        Private Sub AddMaterial(ByVal m As LoadedMesh, ByVal c As XObject)
            Dim mat As New Material
            If c.Values.Count >= 11 Then
                mat.DiffuseColor = New ColorValue(c.Number(0), c.Number(1), c.Number(2), c.Number(3))
                mat.SpecularSharpness = c.Number(4)
                mat.SpecularColor = New ColorValue(c.Number(5), c.Number(6), c.Number(7), 1)
                mat.EmissiveColor = New ColorValue(c.Number(8), c.Number(9), c.Number(10), 1)
            End If
            Dim ext As New ExtendedMaterial With {.Material3D = mat}
            Dim texture As XObject = c.Child("TextureFilename")
            If texture IsNot Nothing AndAlso texture.Values.Count > 0 Then ext.TextureFilename = texture.Text(0)
            m.Materials.Add(ext)
            Dim effect As XObject = c.Child("EffectInstance")
            m.Effects.Add(New EffectInstance With {.EffectFilename = If(effect IsNot Nothing AndAlso effect.Values.Count > 0, effect.Text(0), Nothing)})
        End Sub

        ''' <summary>Several meshes as one; materials are appended and the attribute ids shifted to them.</summary>
        Friend Function Merge(ByVal parts As List(Of LoadedMesh)) As LoadedMesh
            If parts.Count = 1 Then Return parts(0)
            Dim all As New LoadedMesh
            Dim anyNormals As Boolean = parts.Exists(Function(p) p.Normals.Count > 0)
            Dim anyTex As Boolean = parts.Exists(Function(p) p.TexCoords.Count > 0)
            Dim anyColors As Boolean = parts.Exists(Function(p) p.Colors.Count > 0)
            For Each p As LoadedMesh In parts
                Dim baseVertex As Integer = all.Positions.Count
                Dim baseMaterial As Integer = all.Materials.Count
                For v As Integer = 0 To p.Positions.Count - 1
                    all.Positions.Add(p.Positions(v))
                    all.SourceVertex.Add(p.SourceVertex(v))
                    If anyNormals Then all.Normals.Add(If(p.Normals.Count > v, p.Normals(v), New Vector3()))
                    If anyTex Then all.TexCoords.Add(If(p.TexCoords.Count > v, p.TexCoords(v), New Single(3) {}))
                    If anyColors Then all.Colors.Add(If(p.Colors.Count > v, p.Colors(v), New Single() {1, 1, 1, 1}))
                Next
                For Each i As Integer In p.Indices
                    all.Indices.Add(i + baseVertex)
                Next
                For Each a As Integer In p.Attributes
                    all.Attributes.Add(a + baseMaterial)
                Next
                all.Materials.AddRange(p.Materials)
                all.Effects.AddRange(p.Effects)
            Next
            Return all
        End Function
#End Region

#Region "Write"
        Private Function F(ByVal value As Single) As String
            Return value.ToString("0.000000", Invariant)
        End Function

        ''' <summary>Writes a Mesh object (with its normals, texture coordinates, colors and material list).</summary>
        Friend Sub WriteMesh(ByVal text As StringBuilder, ByVal mesh As BaseMesh, ByVal name As String, ByVal materials As ExtendedMaterial(), ByVal effects As EffectInstance(), ByVal indent As String, Optional ByVal skin As SkinInformation = Nothing)
            Dim positions As Vector3() = mesh.ReadPositions()
            Dim indices As Integer() = mesh.ReadIndices()
            Dim data As Byte() = mesh.vb.Data
            Dim nv As Integer = positions.Length, nf As Integer = indices.Length \ 3
            text.Append(indent).Append("Mesh ").Append(name).AppendLine(" {")
            text.Append(indent).Append(" ").Append(nv).AppendLine(";")
            For v As Integer = 0 To nv - 1
                text.Append(indent).Append(" ").Append(F(positions(v).X)).Append(";").Append(F(positions(v).Y)).Append(";").Append(F(positions(v).Z)).Append(";").AppendLine(If(v = nv - 1, ";", ","))
            Next
            WriteFaces(text, indices, indent)
            Dim nOff As Integer = mesh.ElementOffset(DeclarationUsage.Normal, 0)
            If nOff >= 0 Then
                text.Append(indent).AppendLine(" MeshNormals {")
                text.Append(indent).Append("  ").Append(nv).AppendLine(";")
                For v As Integer = 0 To nv - 1
                    Dim n As Vector3 = MeshLayout.ReadVector3(data, v * mesh.stride + nOff)
                    text.Append(indent).Append("  ").Append(F(n.X)).Append(";").Append(F(n.Y)).Append(";").Append(F(n.Z)).Append(";").AppendLine(If(v = nv - 1, ";", ","))
                Next
                WriteFaces(text, indices, indent & " ")
                text.Append(indent).AppendLine(" }")
            End If
            Dim tex As VertexElement? = MeshLayout.Find(mesh.vertexDecl, DeclarationUsage.TextureCoordinate, 0)
            If tex.HasValue Then
                text.Append(indent).AppendLine(" MeshTextureCoords {")
                text.Append(indent).Append("  ").Append(nv).AppendLine(";")
                For v As Integer = 0 To nv - 1
                    Dim uv As Single() = MeshLayout.ReadFloats(data, v * mesh.stride + tex.Value.Offset, tex.Value.DeclarationType)
                    text.Append(indent).Append("  ").Append(F(uv(0))).Append(";").Append(F(uv(1))).Append(";").AppendLine(If(v = nv - 1, ";", ","))
                Next
                text.Append(indent).AppendLine(" }")
            End If
            Dim color As VertexElement? = MeshLayout.Find(mesh.vertexDecl, DeclarationUsage.Color, 0)
            If color.HasValue Then
                text.Append(indent).AppendLine(" MeshVertexColors {")
                text.Append(indent).Append("  ").Append(nv).AppendLine(";")
                For v As Integer = 0 To nv - 1
                    Dim c As Single() = MeshLayout.ReadFloats(data, v * mesh.stride + color.Value.Offset, color.Value.DeclarationType)
                    text.Append(indent).Append("  ").Append(v).Append(";").Append(F(c(0))).Append(";").Append(F(c(1))).Append(";").Append(F(c(2))).Append(";").Append(F(c(3))).Append(";").AppendLine(If(v = nv - 1, ";;", ";,"))
                Next
                text.Append(indent).AppendLine(" }")
            End If
            Dim count As Integer = If(materials Is Nothing, 0, materials.Length)
            For Each a As Integer In mesh.faceAttributes
                count = Math.Max(count, a + 1)
            Next
            text.Append(indent).AppendLine(" MeshMaterialList {")
            text.Append(indent).Append("  ").Append(count).AppendLine(";")
            text.Append(indent).Append("  ").Append(nf).AppendLine(";")
            For f As Integer = 0 To nf - 1
                text.Append(indent).Append("  ").Append(mesh.faceAttributes(f)).AppendLine(If(f = nf - 1, ";", ","))
            Next
            For i As Integer = 0 To count - 1
                Dim mat As ExtendedMaterial = If(materials IsNot Nothing AndAlso i < materials.Length, materials(i), New ExtendedMaterial With {.Material3D = New Material With {.DiffuseColor = New ColorValue(1, 1, 1, 1)}})
                Dim d As ColorValue = mat.Material3D.DiffuseColor, s As ColorValue = mat.Material3D.SpecularColor, e As ColorValue = mat.Material3D.EmissiveColor
                text.Append(indent).AppendLine("  Material {")
                text.Append(indent).Append("   ").Append(F(d.Red)).Append(";").Append(F(d.Green)).Append(";").Append(F(d.Blue)).Append(";").Append(F(d.Alpha)).AppendLine(";;")
                text.Append(indent).Append("   ").Append(F(mat.Material3D.SpecularSharpness)).AppendLine(";")
                text.Append(indent).Append("   ").Append(F(s.Red)).Append(";").Append(F(s.Green)).Append(";").Append(F(s.Blue)).AppendLine(";;")
                text.Append(indent).Append("   ").Append(F(e.Red)).Append(";").Append(F(e.Green)).Append(";").Append(F(e.Blue)).AppendLine(";;")
                If Not String.IsNullOrEmpty(mat.TextureFilename) Then
                    text.Append(indent).Append("   TextureFilename { """).Append(mat.TextureFilename).AppendLine("""; }")
                End If
                If effects IsNot Nothing AndAlso i < effects.Length AndAlso Not String.IsNullOrEmpty(effects(i).EffectFilename) Then
                    text.Append(indent).Append("   EffectInstance { """).Append(effects(i).EffectFilename).AppendLine("""; }")
                End If
                text.Append(indent).AppendLine("  }")
            Next
            text.Append(indent).AppendLine(" }")
            If skin IsNot Nothing Then WriteSkin(text, skin, indent)
            text.Append(indent).AppendLine("}")
        End Sub

        ''' <summary>The SkinWeights objects of a skin (written inside its mesh).</summary>
        Friend Sub WriteSkin(ByVal text As StringBuilder, ByVal skin As SkinInformation, ByVal indent As String)
            For b As Integer = 0 To skin.NumberBones - 1
                Dim influence As BoneInfluences = skin.GetBoneInfluence(b)
                Dim n As Integer = influence.GetVertices().Length
                text.Append(indent).AppendLine(" SkinWeights {")
                text.Append(indent).Append("  """).Append(skin.GetBoneName(b)).AppendLine(""";")
                text.Append(indent).Append("  ").Append(n).AppendLine(";")
                If n > 0 Then
                    text.Append(indent).Append("  ").Append(String.Join(",", Array.ConvertAll(influence.GetVertices(), Function(v) v.ToString(Invariant)))).AppendLine(";")
                    text.Append(indent).Append("  ").Append(String.Join(",", Array.ConvertAll(influence.GetWeights(), Function(w) F(w)))).AppendLine(";")
                End If
                text.Append(indent).Append("  ").Append(MatrixText(skin.GetBoneOffsetMatrix(b))).AppendLine(";;")
                text.Append(indent).AppendLine(" }")
            Next
        End Sub

        Friend Function MatrixText(ByVal m As Matrix) As String
            Dim values As Single() = {m.M11, m.M12, m.M13, m.M14, m.M21, m.M22, m.M23, m.M24, m.M31, m.M32, m.M33, m.M34, m.M41, m.M42, m.M43, m.M44}
            Return String.Join(",", Array.ConvertAll(values, Function(v) F(v)))
        End Function

        Private Sub WriteFaces(ByVal text As StringBuilder, ByVal indices As Integer(), ByVal indent As String)
            Dim nf As Integer = indices.Length \ 3
            text.Append(indent).Append(" ").Append(nf).AppendLine(";")
            For f As Integer = 0 To nf - 1
                text.Append(indent).Append(" 3;").Append(indices(f * 3)).Append(",").Append(indices(f * 3 + 1)).Append(",").Append(indices(f * 3 + 2)).AppendLine(If(f = nf - 1, ";;", ";,"))
            Next
        End Sub
#End Region

    End Module

End Namespace
