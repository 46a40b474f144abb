' Stand-in for Managed DirectX 9: the shape meshes of Direct3DX (Sphere, Cylinder, Torus, Polygon, TextFromFont),
' built as Direct3DX documents them: position and normal vertices, managed, one subset numbered 0.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Mesh

        ''' <summary>A mesh of these positions, normals and faces (three indices each), attribute 0 throughout.</summary>
        Private Shared Function FromShape(ByVal device As Device, ByVal positions As List(Of Vector3), ByVal normals As List(Of Vector3), ByVal indices As List(Of Integer)) As Mesh
            Dim options As MeshFlags = MeshFlags.Managed Or If(positions.Count > 65535, MeshFlags.Use32Bit, CType(0, MeshFlags))
            Dim result As New Mesh(indices.Count \ 3, positions.Count, options, VertexFormats.PositionNormal, device)
            Dim data As Byte() = result.vb.Data
            For v As Integer = 0 To positions.Count - 1
                MeshLayout.WriteVector3(data, v * 24, positions(v))
                MeshLayout.WriteVector3(data, v * 24 + 12, normals(v))
            Next
            result.WriteIndices(indices.ToArray())
            result.attributeTable = New AttributeRange() {New AttributeRange With {.FaceCount = indices.Count \ 3, .VertexCount = positions.Count}}
            Return result
        End Function

        ''' <summary>A sphere about the origin, its poles on the Z axis.</summary>
        Public Shared Function Sphere(ByVal device As Device, ByVal radius As Single, ByVal slices As Integer, ByVal stacks As Integer) As Mesh
            ' Slices, stacks and radius go unchecked here, while Direct3DX rejects slices or
            ' stacks below 2 or a negative radius with an invalid-call error; here stacks of 1
            ' make the face loop index vertices before the top pole.
            Dim p As New List(Of Vector3), n As New List(Of Vector3), idx As New List(Of Integer)
            p.Add(New Vector3(0, 0, radius)) : n.Add(New Vector3(0, 0, 1))
            For st As Integer = 1 To stacks - 1
                Dim phi As Double = Math.PI * st / stacks
                For sl As Integer = 0 To slices - 1
                    Dim theta As Double = 2 * Math.PI * sl / slices
                    Dim dir As New Vector3(CSng(Math.Sin(phi) * Math.Cos(theta)), CSng(Math.Sin(phi) * Math.Sin(theta)), CSng(Math.Cos(phi)))
                    p.Add(dir * radius) : n.Add(dir)
                Next
            Next
            p.Add(New Vector3(0, 0, -radius)) : n.Add(New Vector3(0, 0, -1))
            Dim bottom As Integer = p.Count - 1
            For sl As Integer = 0 To slices - 1
                Dim nx As Integer = (sl + 1) Mod slices
                idx.AddRange(New Integer() {0, 1 + nx, 1 + sl})
                For st As Integer = 0 To stacks - 3
                    Dim a As Integer = 1 + st * slices
                    idx.AddRange(New Integer() {a + sl, a + nx, a + slices + sl})
                    idx.AddRange(New Integer() {a + nx, a + slices + nx, a + slices + sl})
                Next
                Dim last As Integer = 1 + (stacks - 2) * slices
                idx.AddRange(New Integer() {bottom, last + sl, last + nx})
            Next
            Return FromShape(device, p, n, idx)
        End Function

        ''' <summary>A cylinder (or cone) on the Z axis: radius1 at z = -length / 2, radius2 at +length / 2, with caps.</summary>
        Public Shared Function Cylinder(ByVal device As Device, ByVal radius1 As Single, ByVal radius2 As Single, ByVal length As Single, ByVal slices As Integer, ByVal stacks As Integer) As Mesh
            ' Nothing checks the arguments here, whereas Direct3DX refuses a negative radius or
            ' length, slices below 2 or stacks below 1 as an invalid call; stacks of 0 here divide
            ' by zero in the z and radius steps.
            Dim p As New List(Of Vector3), n As New List(Of Vector3), idx As New List(Of Integer)
            Dim half As Single = length / 2
            Dim slope As Single = If(length = 0, 0, (radius1 - radius2) / length)
            For st As Integer = 0 To stacks
                Dim z As Single = -half + length * st / stacks
                Dim r As Single = radius1 + (radius2 - radius1) * st / stacks
                For sl As Integer = 0 To slices - 1
                    Dim theta As Double = 2 * Math.PI * sl / slices
                    Dim c As Single = CSng(Math.Cos(theta)), s As Single = CSng(Math.Sin(theta))
                    p.Add(New Vector3(r * c, r * s, z)) : n.Add(Vector3.Normalize(New Vector3(c, s, slope)))
                Next
            Next
            For st As Integer = 0 To stacks - 1
                For sl As Integer = 0 To slices - 1
                    Dim a As Integer = st * slices, nx As Integer = (sl + 1) Mod slices
                    idx.AddRange(New Integer() {a + sl, a + slices + sl, a + nx})
                    idx.AddRange(New Integer() {a + nx, a + slices + sl, a + slices + nx})
                Next
            Next
            For Each cap As Integer In New Integer() {-1, 1}
                Dim z As Single = cap * half, r As Single = If(cap < 0, radius1, radius2)
                Dim center As Integer = p.Count
                p.Add(New Vector3(0, 0, z)) : n.Add(New Vector3(0, 0, cap))
                For sl As Integer = 0 To slices - 1
                    Dim theta As Double = 2 * Math.PI * sl / slices
                    p.Add(New Vector3(CSng(r * Math.Cos(theta)), CSng(r * Math.Sin(theta)), z)) : n.Add(New Vector3(0, 0, cap))
                Next
                For sl As Integer = 0 To slices - 1
                    Dim a As Integer = center + 1 + sl, b As Integer = center + 1 + (sl + 1) Mod slices
                    If cap < 0 Then idx.AddRange(New Integer() {center, b, a}) Else idx.AddRange(New Integer() {center, a, b})
                Next
            Next
            Return FromShape(device, p, n, idx)
        End Function

        ''' <summary>A torus about the Z axis: a tube of innerRadius around a ring of outerRadius.</summary>
        Public Shared Function Torus(ByVal device As Device, ByVal innerRadius As Single, ByVal outerRadius As Single, ByVal sides As Integer, ByVal rings As Integer) As Mesh
            ' The sizes are used unchecked, while Direct3DX refuses negative radii or sides or
            ' rings below 3 as an invalid call.
            Dim p As New List(Of Vector3), n As New List(Of Vector3), idx As New List(Of Integer)
            For r As Integer = 0 To rings - 1
                Dim theta As Double = 2 * Math.PI * r / rings
                Dim c As Single = CSng(Math.Cos(theta)), s As Single = CSng(Math.Sin(theta))
                For sd As Integer = 0 To sides - 1
                    Dim phi As Double = 2 * Math.PI * sd / sides
                    Dim normal As New Vector3(CSng(Math.Cos(phi)) * c, CSng(Math.Cos(phi)) * s, CSng(Math.Sin(phi)))
                    p.Add(New Vector3(outerRadius * c, outerRadius * s, 0) + normal * innerRadius) : n.Add(normal)
                Next
            Next
            For r As Integer = 0 To rings - 1
                Dim a As Integer = r * sides, b As Integer = ((r + 1) Mod rings) * sides
                For sd As Integer = 0 To sides - 1
                    Dim nx As Integer = (sd + 1) Mod sides
                    idx.AddRange(New Integer() {a + sd, b + sd, a + nx})
                    idx.AddRange(New Integer() {a + nx, b + sd, b + nx})
                Next
            Next
            Return FromShape(device, p, n, idx)
        End Function

        ''' <summary>A regular polygon in the XY plane about the origin, facing +Z, sides of the given length.</summary>
        Public Shared Function Polygon(ByVal device As Device, ByVal length As Single, ByVal sides As Integer) As Mesh
            ' Sides and length go unchecked here, whereas Direct3DX refuses sides below 3 or a
            ' negative length as an invalid call; sides of 0 here make the radius infinite.
            Dim p As New List(Of Vector3), n As New List(Of Vector3), idx As New List(Of Integer)
            Dim radius As Single = CSng(length / (2 * Math.Sin(Math.PI / sides)))
            p.Add(New Vector3()) : n.Add(New Vector3(0, 0, 1))
            For sd As Integer = 0 To sides - 1
                Dim theta As Double = 2 * Math.PI * sd / sides
                p.Add(New Vector3(CSng(radius * Math.Cos(theta)), CSng(radius * Math.Sin(theta)), 0)) : n.Add(New Vector3(0, 0, 1))
                idx.AddRange(New Integer() {0, 1 + sd, 1 + (sd + 1) Mod sides})
            Next
            Return FromShape(device, p, n, idx)
        End Function

        ''' <summary>The text's outline (one unit an em, flattened to within deviation) filled at z = 0 and
        ''' z = -extrusion and joined by side walls.</summary>
        Public Shared Function TextFromFont(ByVal device As Device, ByVal font As System.Drawing.Font, ByVal text As String, ByVal deviation As Single, ByVal extrusion As Single) As Mesh
            Dim p As New List(Of Vector3), n As New List(Of Vector3), idx As New List(Of Integer)
            Using path As New System.Drawing.Drawing2D.GraphicsPath(System.Drawing.Drawing2D.FillMode.Alternate)
                Dim em As Single = 100
                path.AddString(If(text, ""), font.FontFamily, CInt(font.Style), em, New PointF(0, 0), StringFormat.GenericTypographic)
                path.Transform(New System.Drawing.Drawing2D.Matrix(1 / em, 0, 0, -1 / em, 0, 1))
                path.Flatten(Nothing, Math.Max(If(deviation > 0, deviation, 0.01F), 0.001F))
                If path.PointCount = 0 Then Return FromShape(device, p, n, idx)
                Dim contours As List(Of PointF()) = Outlines(path)
                ' Front and back faces: trapezoids between successive vertex heights, filled by the even-odd rule.
                Dim ys As New SortedSet(Of Single)
                For Each c As PointF() In contours
                    For Each pt As PointF In c
                        ys.Add(pt.Y)
                    Next
                Next
                Dim levels As Single() = New List(Of Single)(ys).ToArray()
                For l As Integer = 0 To levels.Length - 2
                    Dim y0 As Single = levels(l), y1 As Single = levels(l + 1), ym As Single = (y0 + y1) / 2
                    Dim crossings As New List(Of KeyValuePair(Of Single, PointF()))
                    For Each c As PointF() In contours
                        For i As Integer = 0 To c.Length - 1
                            Dim a As PointF = c(i), b As PointF = c((i + 1) Mod c.Length)
                            If (a.Y <= ym) = (b.Y <= ym) Then Continue For
                            Dim xm As Single = a.X + (b.X - a.X) * (ym - a.Y) / (b.Y - a.Y)
                            Dim x0 As Single = a.X + (b.X - a.X) * (y0 - a.Y) / (b.Y - a.Y)
                            Dim x1 As Single = a.X + (b.X - a.X) * (y1 - a.Y) / (b.Y - a.Y)
                            crossings.Add(New KeyValuePair(Of Single, PointF())(xm, New PointF() {New PointF(x0, y0), New PointF(x1, y1)}))
                        Next
                    Next
                    crossings.Sort(Function(u, w) u.Key.CompareTo(w.Key))
                    For k As Integer = 0 To crossings.Count - 2 Step 2
                        Dim l0 As PointF() = crossings(k).Value, r0 As PointF() = crossings(k + 1).Value
                        For Each side As Integer In New Integer() {1, -1}
                            Dim z As Single = If(side > 0, 0, -extrusion)
                            Dim b As Integer = p.Count
                            For Each pt As PointF In New PointF() {l0(0), r0(0), r0(1), l0(1)}
                                p.Add(New Vector3(pt.X, pt.Y, z)) : n.Add(New Vector3(0, 0, -side))
                            Next
                            If side > 0 Then idx.AddRange(New Integer() {b, b + 3, b + 1, b + 1, b + 3, b + 2}) Else idx.AddRange(New Integer() {b, b + 1, b + 3, b + 1, b + 2, b + 3})
                        Next
                    Next
                Next
                ' Side walls along every contour edge.
                For Each c As PointF() In contours
                    For i As Integer = 0 To c.Length - 1
                        Dim a As PointF = c(i), b2 As PointF = c((i + 1) Mod c.Length)
                        Dim normal As Vector3 = Vector3.Normalize(New Vector3(b2.Y - a.Y, a.X - b2.X, 0))
                        Dim b As Integer = p.Count
                        p.Add(New Vector3(a.X, a.Y, 0)) : p.Add(New Vector3(b2.X, b2.Y, 0))
                        p.Add(New Vector3(b2.X, b2.Y, -extrusion)) : p.Add(New Vector3(a.X, a.Y, -extrusion))
                        For k As Integer = 0 To 3 : n.Add(normal) : Next
                        idx.AddRange(New Integer() {b, b + 1, b + 2, b, b + 2, b + 3})
                    Next
                Next
            End Using
            Return FromShape(device, p, n, idx)
        End Function

        ''' <summary>The closed figures of a flattened path.</summary>
        Private Shared Function Outlines(ByVal path As System.Drawing.Drawing2D.GraphicsPath) As List(Of PointF())
            Dim result As New List(Of PointF())
            Dim points As PointF() = path.PathPoints
            Dim types As Byte() = path.PathTypes
            Dim current As New List(Of PointF)
            For i As Integer = 0 To points.Length - 1
                If (types(i) And &H7) = 0 AndAlso current.Count > 0 Then
                    If current.Count > 2 Then result.Add(current.ToArray())
                    current = New List(Of PointF)
                End If
                current.Add(points(i))
            Next
            If current.Count > 2 Then result.Add(current.ToArray())
            Return result
        End Function

    End Class

End Namespace
