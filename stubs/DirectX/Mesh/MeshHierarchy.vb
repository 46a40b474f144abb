' Stand-in for Managed DirectX 9: Mesh.LoadHierarchyFromFile, Mesh.LoadHierarchy and Mesh.SaveHierarchyToFile on
' the .x TEXT form: frames with their transforms, the meshes of each frame (handed to the AllocateHierarchy with
' their materials, effect instances, adjacency and skin weights) and the animation sets (scale, rotation and
' translation keys). User data is neither loaded nor saved; binary .x is not read or written.
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace Microsoft.DirectX.Direct3D

    Partial Public Structure AnimationRootFrame
        Public Property FrameHierarchy As Frame
        Public Property AnimationController As AnimationController
    End Structure

    Partial Public Class Mesh

        Public Shared Function LoadHierarchyFromFile(ByVal filename As String, ByVal options As MeshFlags, ByVal device As Device, ByVal allocHierarchy As AllocateHierarchy, ByVal userDataLoader As Object) As AnimationRootFrame
            Using stream As New FileStream(filename, FileMode.Open, FileAccess.Read)
                Return LoadHierarchy(stream, options, device, allocHierarchy, userDataLoader)
            End Using
        End Function

        Public Shared Function LoadHierarchy(ByVal stream As Stream, ByVal options As MeshFlags, ByVal device As Device, ByVal allocHierarchy As AllocateHierarchy, ByVal userDataLoader As Object) As AnimationRootFrame
            Dim file As XFileText.XObject = XFileText.Parse(New StreamReader(stream).ReadToEnd())
            Dim frames As New List(Of Frame)
            Dim tops As New List(Of XFileText.XObject)
            For Each c As XFileText.XObject In file.Children
                If XFileText.IsType(c, "Frame") OrElse XFileText.IsType(c, "Mesh") Then tops.Add(c)
            Next
            If tops.Count = 0 Then Throw New LoadedMeshHasNoDataException()
            Dim root As Frame
            If tops.Count = 1 AndAlso XFileText.IsType(tops(0), "Frame") Then
                root = XFileHierarchy.LoadFrame(tops(0), file, options, device, allocHierarchy, frames)
            Else
                root = allocHierarchy.CreateFrame("")
                frames.Add(root)
                root.TransformationMatrix = Matrix.Identity
                XFileHierarchy.LoadContents(root, file, file, options, device, allocHierarchy, frames)
            End If
            Dim result As New AnimationRootFrame With {.FrameHierarchy = root}
            result.AnimationController = XFileHierarchy.LoadAnimations(file, frames)
            Return result
        End Function

        ''' <summary>
        ''' The format argument is never read, so the text form is written even when binary or
        ''' compressed is asked for, which Managed DirectX would honour.
        ''' </summary>
        Public Shared Sub SaveHierarchyToFile(ByVal filename As String, ByVal format As XFileFormat, ByVal frameRoot As Frame, ByVal animationController As AnimationController, ByVal userDataSaver As Object)
            Dim text As New StringBuilder
            text.Append("xof 0303txt 0032").AppendLine().AppendLine()
            Dim f As Frame = frameRoot
            While f IsNot Nothing
                XFileHierarchy.WriteFrame(text, f, "")
                f = f.FrameSibling
            End While
            XFileHierarchy.WriteAnimations(text, animationController)
            File.WriteAllText(filename, text.ToString())
        End Sub

    End Class

    ''' <summary>Frames, skins and animations of the .x text form.</summary>
    Friend Module XFileHierarchy

        Private ReadOnly Invariant As CultureInfo = CultureInfo.InvariantCulture

        Friend Function LoadFrame(ByVal o As XFileText.XObject, ByVal file As XFileText.XObject, ByVal options As MeshFlags, ByVal device As Device, ByVal alloc As AllocateHierarchy, ByVal frames As List(Of Frame)) As Frame
            Dim frame As Frame = alloc.CreateFrame(o.Name)
            frames.Add(frame)
            frame.TransformationMatrix = XFileText.FrameMatrix(o)
            LoadContents(frame, o, file, options, device, alloc, frames)
            Return frame
        End Function

        ''' <summary>Adds the meshes of o as mesh containers of frame, and its frames as children.</summary>
        Friend Sub LoadContents(ByVal frame As Frame, ByVal o As XFileText.XObject, ByVal file As XFileText.XObject, ByVal options As MeshFlags, ByVal device As Device, ByVal alloc As AllocateHierarchy, ByVal frames As List(Of Frame))
            Dim lastContainer As MeshContainer = Nothing
            For Each c As XFileText.XObject In o.Children
                If XFileText.IsType(c, "Frame") Then
                    Frame.AppendChild(frame, LoadFrame(c, file, options, device, alloc, frames))
                ElseIf XFileText.IsType(c, "Mesh") Then
                    Dim loaded As XFileText.LoadedMesh = XFileText.ReadMesh(c, file, Matrix.Identity)
                    Dim mesh As Mesh = loaded.ToMesh(options, device)
                    Dim data As New MeshData With {.Mesh = mesh}
                    Dim adjacency As Integer() = mesh.ConvertPointRepsToAdjacency()
                    Dim bytes(adjacency.Length * 4 - 1) As Byte
                    Buffer.BlockCopy(adjacency, 0, bytes, 0, bytes.Length)
                    Dim container As MeshContainer = alloc.CreateMeshContainer(c.Name, data, loaded.Materials.ToArray(), loaded.Effects.ToArray(), New GraphicsStream(bytes), ReadSkin(c, loaded, mesh))
                    If container Is Nothing Then Continue For
                    If lastContainer Is Nothing Then frame.MeshContainer = container Else lastContainer.NextContainer = container
                    lastContainer = container
                End If
            Next
        End Sub

        ''' <summary>The SkinWeights of a mesh object as a SkinInformation over the loaded vertices, or Nothing.</summary>
        Private Function ReadSkin(ByVal o As XFileText.XObject, ByVal loaded As XFileText.LoadedMesh, ByVal mesh As Mesh) As SkinInformation
            Dim bones As New List(Of XFileText.XObject)
            For Each c As XFileText.XObject In o.Children
                If XFileText.IsType(c, "SkinWeights") Then bones.Add(c)
            Next
            If bones.Count = 0 Then Return Nothing
            Dim copies As New Dictionary(Of Integer, List(Of Integer))
            For v As Integer = 0 To loaded.SourceVertex.Count - 1
                Dim list As List(Of Integer) = Nothing
                If Not copies.TryGetValue(loaded.SourceVertex(v), list) Then
                    list = New List(Of Integer)
                    copies(loaded.SourceVertex(v)) = list
                End If
                list.Add(v)
            Next
            Dim skin As New SkinInformation(mesh.NumberVertices, mesh.Declaration, bones.Count)
            For b As Integer = 0 To bones.Count - 1
                Dim s As XFileText.XObject = bones(b)
                Dim n As Integer = CInt(s.Number(1))
                Dim vertices As New List(Of Integer), weights As New List(Of Single)
                For i As Integer = 0 To n - 1
                    Dim list As List(Of Integer) = Nothing
                    If copies.TryGetValue(CInt(s.Number(2 + i)), list) Then
                        For Each v As Integer In list
                            vertices.Add(v)
                            weights.Add(s.Number(2 + n + i))
                        Next
                    End If
                Next
                skin.SetBoneName(b, s.Text(0))
                skin.SetBoneInfluence(b, vertices.Count, vertices.ToArray(), weights.ToArray())
                Dim m As Integer = 2 + 2 * n
                If s.Values.Count >= m + 16 Then
                    skin.SetBoneOffsetMatrix(b, New Matrix With {.M11 = s.Number(m), .M12 = s.Number(m + 1), .M13 = s.Number(m + 2), .M14 = s.Number(m + 3),
                                                                 .M21 = s.Number(m + 4), .M22 = s.Number(m + 5), .M23 = s.Number(m + 6), .M24 = s.Number(m + 7),
                                                                 .M31 = s.Number(m + 8), .M32 = s.Number(m + 9), .M33 = s.Number(m + 10), .M34 = s.Number(m + 11),
                                                                 .M41 = s.Number(m + 12), .M42 = s.Number(m + 13), .M43 = s.Number(m + 14), .M44 = s.Number(m + 15)})
                End If
            Next
            Return skin
        End Function

        ''' <summary>The AnimationSets of the file as keyframed sets on a controller driving the frames; Nothing when
        ''' the file has none.</summary>
        Friend Function LoadAnimations(ByVal file As XFileText.XObject, ByVal frames As List(Of Frame)) As AnimationController
            Dim sets As New List(Of XFileText.XObject)
            Dim ticks As Double = 4800
            For Each c As XFileText.XObject In file.Children
                If XFileText.IsType(c, "AnimationSet") Then sets.Add(c)
                If XFileText.IsType(c, "AnimTicksPerSecond") AndAlso c.Values.Count > 0 Then ticks = c.Number(0)
            Next
            If sets.Count = 0 Then Return Nothing
            Dim controller As New AnimationController(frames.Count, sets.Count, 2, 30)
            For Each f As Frame In frames
                If Not String.IsNullOrEmpty(f.Name) Then controller.RegisterAnimationOutput(f)
            Next
            For Each s As XFileText.XObject In sets
                Dim animations As New List(Of XFileText.XObject)
                For Each c As XFileText.XObject In s.Children
                    If XFileText.IsType(c, "Animation") Then animations.Add(c)
                Next
                Dim keyed As New KeyframedAnimationSet(s.Name, ticks, PlaybackType.Loop, animations.Count, Nothing)
                For Each a As XFileText.XObject In animations
                    Dim target As String = If(a.References.Count > 0, a.References(0), a.Name)
                    Dim scales As New List(Of KeyVector3), rotations As New List(Of KeyQuaternion), translations As New List(Of KeyVector3)
                    For Each k As XFileText.XObject In a.Children
                        If XFileText.IsType(k, "AnimationKey") Then ReadKeys(k, scales, rotations, translations)
                    Next
                    keyed.RegisterAnimationKeys(target, scales.ToArray(), rotations.ToArray(), translations.ToArray())
                Next
                controller.RegisterAnimationSet(keyed)
            Next
            controller.SetTrackAnimationSet(0, controller.GetAnimationSet(0))
            Return controller
        End Function

        ''' <summary>One AnimationKey: type 0 rotation (w, x, y, z), 1 scale, 2 translation, 4 matrix.</summary>
        Private Sub ReadKeys(ByVal k As XFileText.XObject, ByVal scales As List(Of KeyVector3), ByVal rotations As List(Of KeyQuaternion), ByVal translations As List(Of KeyVector3))
            Dim kind As Integer = CInt(k.Number(0))
            Dim count As Integer = CInt(k.Number(1))
            Dim at As Integer = 2
            For i As Integer = 0 To count - 1
                Dim time As Single = k.Number(at)
                Dim n As Integer = CInt(k.Number(at + 1))
                at += 2
                Select Case kind
                    Case 0
                        rotations.Add(New KeyQuaternion With {.Time = time, .Value = New Quaternion(k.Number(at + 1), k.Number(at + 2), k.Number(at + 3), k.Number(at))})
                    Case 1
                        scales.Add(New KeyVector3 With {.Time = time, .Value = New Vector3(k.Number(at), k.Number(at + 1), k.Number(at + 2))})
                    Case 2
                        translations.Add(New KeyVector3 With {.Time = time, .Value = New Vector3(k.Number(at), k.Number(at + 1), k.Number(at + 2))})
                    Case 4
                        Dim m As New Matrix With {.M11 = k.Number(at), .M12 = k.Number(at + 1), .M13 = k.Number(at + 2), .M21 = k.Number(at + 4), .M22 = k.Number(at + 5), .M23 = k.Number(at + 6),
                                                  .M31 = k.Number(at + 8), .M32 = k.Number(at + 9), .M33 = k.Number(at + 10), .M44 = 1}
                        Dim s As New Vector3(New Vector3(m.M11, m.M12, m.M13).Length(), New Vector3(m.M21, m.M22, m.M23).Length(), New Vector3(m.M31, m.M32, m.M33).Length())
                        If s.X > 0 Then m.M11 /= s.X : m.M12 /= s.X : m.M13 /= s.X
                        If s.Y > 0 Then m.M21 /= s.Y : m.M22 /= s.Y : m.M23 /= s.Y
                        If s.Z > 0 Then m.M31 /= s.Z : m.M32 /= s.Z : m.M33 /= s.Z
                        scales.Add(New KeyVector3 With {.Time = time, .Value = s})
                        rotations.Add(New KeyQuaternion With {.Time = time, .Value = Quaternion.RotationMatrix(m)})
                        translations.Add(New KeyVector3 With {.Time = time, .Value = New Vector3(k.Number(at + 12), k.Number(at + 13), k.Number(at + 14))})
                End Select
                at += n
            Next
        End Sub

        Private Function F(ByVal value As Single) As String
            Return value.ToString("0.000000", Invariant)
        End Function

        Friend Sub WriteFrame(ByVal text As StringBuilder, ByVal frame As Frame, ByVal indent As String)
            text.Append(indent).Append("Frame ").Append(XName(frame.Name)).AppendLine(" {")
            text.Append(indent).Append(" FrameTransformMatrix { ").Append(XFileText.MatrixText(frame.TransformationMatrix)).AppendLine(";; }")
            Dim container As MeshContainer = frame.MeshContainer
            While container IsNot Nothing
                If container.MeshData.Mesh IsNot Nothing Then
                    ' Nothing is passed in place of the container's effect instances, so none
                    ' reach the file, whereas the Direct3DX hierarchy save writes the effect
                    ' instances a container holds.
                    XFileText.WriteMesh(text, container.MeshData.Mesh, XName(container.Name), container.GetMaterials(), Nothing, indent & " ", container.SkinInformation)
                End If
                container = container.NextContainer
            End While
            Dim child As Frame = frame.FrameFirstChild
            While child IsNot Nothing
                WriteFrame(text, child, indent & " ")
                child = child.FrameSibling
            End While
            text.Append(indent).AppendLine("}")
        End Sub

        Friend Sub WriteAnimations(ByVal text As StringBuilder, ByVal controller As AnimationController)
            If controller Is Nothing Then Return
            Dim wroteTicks As Boolean = False
            For i As Integer = 0 To controller.NumberAnimationSets - 1
                Dim keyed As KeyframedAnimationSet = TryCast(controller.GetAnimationSet(i), KeyframedAnimationSet)
                If keyed Is Nothing Then Continue For
                If Not wroteTicks Then
                    text.Append("AnimTicksPerSecond { ").Append(CInt(keyed.SourceTicksPerSecond)).AppendLine("; }")
                    wroteTicks = True
                End If
                text.Append("AnimationSet ").Append(XName(keyed.Name)).AppendLine(" {")
                For a As Integer = 0 To keyed.NumberAnimations - 1
                    text.Append(" Animation {").AppendLine()
                    text.Append("  { ").Append(XName(keyed.GetAnimationName(a))).AppendLine(" }")
                    Dim rotations As KeyQuaternion() = keyed.GetRotationKeys(a)
                    If rotations.Length > 0 Then
                        text.Append("  AnimationKey { 0; ").Append(rotations.Length).AppendLine(";")
                        For r As Integer = 0 To rotations.Length - 1
                            Dim q As Quaternion = rotations(r).Value
                            text.Append("   ").Append(CInt(rotations(r).Time)).Append(";4;").Append(F(q.W)).Append(",").Append(F(q.X)).Append(",").Append(F(q.Y)).Append(",").Append(F(q.Z)).AppendLine(If(r = rotations.Length - 1, ";;;", ";;,"))
                        Next
                        text.AppendLine("  }")
                    End If
                    WriteVectorKeys(text, 1, keyed.GetScaleKeys(a))
                    WriteVectorKeys(text, 2, keyed.GetTranslationKeys(a))
                    text.AppendLine(" }")
                Next
                text.AppendLine("}")
            Next
        End Sub

        Private Sub WriteVectorKeys(ByVal text As StringBuilder, ByVal kind As Integer, ByVal keys As KeyVector3())
            If keys.Length = 0 Then Return
            text.Append("  AnimationKey { ").Append(kind).Append("; ").Append(keys.Length).AppendLine(";")
            For i As Integer = 0 To keys.Length - 1
                Dim v As Vector3 = keys(i).Value
                text.Append("   ").Append(CInt(keys(i).Time)).Append(";3;").Append(F(v.X)).Append(",").Append(F(v.Y)).Append(",").Append(F(v.Z)).AppendLine(If(i = keys.Length - 1, ";;;", ";;,"))
            Next
            text.AppendLine("  }")
        End Sub

        ''' <summary>A name usable in a .x file (no spaces or separators); empty stays empty.</summary>
        Private Function XName(ByVal name As String) As String
            If String.IsNullOrEmpty(name) Then Return ""
            Dim chars As Char() = name.ToCharArray()
            For i As Integer = 0 To chars.Length - 1
                If Char.IsWhiteSpace(chars(i)) OrElse "{};,""<>".IndexOf(chars(i)) >= 0 Then chars(i) = "_"c
            Next
            Return New String(chars)
        End Function

    End Module

End Namespace
