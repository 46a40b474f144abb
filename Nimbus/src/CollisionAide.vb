' Selection hit-testing: vertices of several vertex formats, or raw positions read from a vertex
' stream, are projected to screen pixels with Vector3.Project through a viewport, projection, view
' and world matrix, and their X and Y are tested against a selection rectangle or circle. The
' array overloads walk the vertices in order and append the index of each hit to a caller-supplied
' list. Some also collect the matching vertices, and each reports whether that list ends
' non-empty. Overloads taking a Core read the viewport, projection and view from it at call time,
' while the rest take them as arguments. Separate helpers test a point against a RectangleF that
' may have negative sizes, and against an axis-aligned bounding box.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Class CollisionAide

#Region "Rectangle"

    ''' <summary>
    ''' The recorded index i is the vertex's position in Vertices, so IntersectedVertices and the
    ''' newly added IntersectedIndices entries stay pairwise aligned when both lists start empty.
    ''' Viewport, projection and view come from Core and only World is per call. The projected Z
    ''' (depth) is never tested; only screen X and Y decide a hit.
    ''' </summary>
    Public Shared Function RectangleContainsVertices( _
        ByVal Vertices() As FVFPosition, _
        ByVal Core As Core, _
        ByVal World As Matrix, _
        ByVal MouseRect As Rectangle, _
        ByRef IntersectedVertices As List(Of FVFPosition), _
        ByVal IntersectedIndices As List(Of Integer)) As Boolean

        Dim V As Vector3
        Dim P, Ww As Matrix
        Dim VP As New Viewport
        VP = Core.ViewPort
        P = Core.Projection
        Ww = Core.View

        ' An empty Vertices array skips the loop, so the result then depends only on what
        ' IntersectedIndices already held.
        For i As Integer = 0 To Vertices.Length - 1
            V = Vertices(i).Position
            V = Vector3.Project(V, VP, P, Ww, World)
            If MouseRect.Contains(V.X, V.Y) Then
                IntersectedVertices.Add(Vertices(i))
                IntersectedIndices.Add(i)
            End If
        Next

        ' The result counts the whole list, not just this call's additions: a list passed in with
        ' entries makes this return True even when no vertex hit.
        Return (IntersectedIndices.Count > 0)

    End Function

    ''' <summary>
    ''' Same projection and rectangle test as the FVFPosition overload; only the Position field of
    ''' each coloured vertex is used.
    ''' </summary>
    Public Shared Function RectangleContainsVertices( _
           ByVal Vertices() As FVFPositionColored, _
           ByVal Core As Core, _
           ByVal World As Matrix, _
           ByVal MouseRect As Rectangle, _
           ByRef IntersectedVertices As List(Of FVFPositionColored), _
           ByVal IntersectedIndices As List(Of Integer)) As Boolean

        Dim V As Vector3
        Dim P, Ww As Matrix
        Dim VP As New Viewport
        VP = Core.ViewPort
        P = Core.Projection
        Ww = Core.View

        For i As Integer = 0 To Vertices.Length - 1
            V = Vertices(i).Position
            V = Vector3.Project(V, VP, P, Ww, World)
            If MouseRect.Contains(V.X, V.Y) Then
                IntersectedVertices.Add(Vertices(i))
                IntersectedIndices.Add(i)
            End If
        Next

        Return (IntersectedIndices.Count > 0)

    End Function

    ''' <summary>
    ''' Same test for vertices carrying a normal; the normal plays no part in the hit.
    ''' </summary>
    Public Shared Function RectangleContainsVertices( _
         ByVal Vertices() As FVFPositionNormal, _
         ByVal Core As Core, _
         ByVal World As Matrix, _
         ByVal MouseRect As Rectangle, _
         ByRef IntersectedVertices As List(Of FVFPositionNormal), _
         ByVal IntersectedIndices As List(Of Integer)) As Boolean

        Dim V As Vector3
        Dim P, Ww As Matrix
        Dim VP As New Viewport
        VP = Core.ViewPort
        P = Core.Projection
        Ww = Core.View

        For i As Integer = 0 To Vertices.Length - 1
            V = Vertices(i).Position
            V = Vector3.Project(V, VP, P, Ww, World)
            If MouseRect.Contains(V.X, V.Y) Then
                IntersectedVertices.Add(Vertices(i))
                IntersectedIndices.Add(i)
            End If
        Next

        Return (IntersectedIndices.Count > 0)

    End Function

    ''' <summary>
    ''' Same test again; colour and normal are carried through to IntersectedVertices untouched by
    ''' the test.
    ''' </summary>
    Public Shared Function RectangleContainsVertices( _
         ByVal Vertices() As FVFPositionNormalColored, _
         ByVal Core As Core, _
         ByVal World As Matrix, _
         ByVal MouseRect As Rectangle, _
         ByRef IntersectedVertices As List(Of FVFPositionNormalColored), _
         ByVal IntersectedIndices As List(Of Integer)) As Boolean

        Dim V As Vector3
        Dim P, Ww As Matrix
        Dim VP As New Viewport
        VP = Core.ViewPort
        P = Core.Projection
        Ww = Core.View

        For i As Integer = 0 To Vertices.Length - 1
            V = Vertices(i).Position
            V = Vector3.Project(V, VP, P, Ww, World)
            If MouseRect.Contains(V.X, V.Y) Then
                IntersectedVertices.Add(Vertices(i))
                IntersectedIndices.Add(i)
            End If
        Next

        Return (IntersectedIndices.Count > 0)

    End Function


    ''' <summary>
    ''' Same test for textured vertices; texture coordinates do not affect the hit.
    ''' </summary>
    Public Shared Function RectangleContainsVertices( _
         ByVal Vertices() As FVFPositionNormalTextured, _
         ByVal Core As Core, _
         ByVal World As Matrix, _
         ByVal MouseRect As Rectangle, _
         ByRef IntersectedVertices As List(Of FVFPositionNormalTextured), _
         ByVal IntersectedIndices As List(Of Integer)) As Boolean

        Dim V As Vector3
        Dim P, Ww As Matrix
        Dim VP As New Viewport
        VP = Core.ViewPort
        P = Core.Projection
        Ww = Core.View

        For i As Integer = 0 To Vertices.Length - 1
            V = Vertices(i).Position
            V = Vector3.Project(V, VP, P, Ww, World)
            If MouseRect.Contains(V.X, V.Y) Then
                IntersectedVertices.Add(Vertices(i))
                IntersectedIndices.Add(i)
            End If
        Next

        Return (IntersectedIndices.Count > 0)

    End Function

    ''' <summary>
    ''' For bare positions the array element itself is projected, and the hit is recorded as that
    ''' same vector.
    ''' </summary>
    Public Shared Function RectangleContainsVertices( _
          ByVal Vertices() As Vector3, _
          ByVal Core As Core, _
          ByVal World As Matrix, _
          ByVal MouseRect As Rectangle, _
          ByRef IntersectedVertices As List(Of Vector3), _
          ByVal IntersectedIndices As List(Of Integer)) As Boolean

        Dim V As Vector3
        Dim P, Ww As Matrix
        Dim VP As New Viewport
        VP = Core.ViewPort
        P = Core.Projection
        Ww = Core.View

        For i As Integer = 0 To Vertices.Length - 1
            V = Vertices(i)
            V = Vector3.Project(V, VP, P, Ww, World)
            If MouseRect.Contains(V.X, V.Y) Then
                IntersectedVertices.Add(Vertices(i))
                IntersectedIndices.Add(i)
            End If
        Next

        Return (IntersectedIndices.Count > 0)

    End Function


    ''' <summary>
    ''' Index-only form of the Vector3 test: only the positions in Vertices of hits are appended,
    ''' with no vertex list to fill.
    ''' </summary>
    Public Shared Function RectangleContainsVertices( _
           ByVal Vertices() As Vector3, _
           ByVal Core As Core, _
           ByVal World As Matrix, _
           ByVal MouseRect As Rectangle, _
           ByVal IntersectedIndices As List(Of Integer)) As Boolean

        Dim V As Vector3
        Dim P, Ww As Matrix
        Dim VP As New Viewport
        VP = Core.ViewPort
        P = Core.Projection
        Ww = Core.View

        For i As Integer = 0 To Vertices.Length - 1
            V = Vertices(i)
            V = Vector3.Project(V, VP, P, Ww, World)
            If MouseRect.Contains(V.X, V.Y) Then
                IntersectedIndices.Add(i)
            End If
        Next

        Return (IntersectedIndices.Count > 0)

    End Function

    ''' <summary>
    ''' View and Projection come from the arguments here, so they may differ from Core's matrices,
    ''' but the viewport is still read from Core.
    ''' </summary>
    Public Shared Function RectangleContainsVertices( _
      ByVal Vertices() As FVFPosition, _
      ByVal Rec As Rectangle, _
      ByVal Core As Core, _
      ByVal World As Matrix, _
      ByVal View As Matrix, _
      ByVal Projection As Matrix, _
      ByRef IntersectedIndices As List(Of Integer)) As Boolean

        For i As Integer = 0 To Vertices.Length - 1
            Dim V As Vector3 = Vertices(i).Position
            V = Vector3.Project(V, Core.ViewPort, Projection, View, World)
            If Rec.Contains(V.X, V.Y) Then
                IntersectedIndices.Add(i)
            End If
        Next
        Return (IntersectedIndices.Count > 0)

    End Function

    ''' <summary>
    ''' Fully explicit form: nothing is read from Core, so any viewport and matrix set can be
    ''' supplied.
    ''' </summary>
    Public Shared Function RectangleContainsVertices( _
    ByVal Vertices() As FVFPosition, _
    ByVal Rec As Rectangle, _
    ByVal ViewPort As Viewport, _
    ByVal World As Matrix, _
    ByVal View As Matrix, _
    ByVal Projection As Matrix, _
    ByRef IntersectedIndices As List(Of Integer)) As Boolean

        For i As Integer = 0 To Vertices.Length - 1
            Dim V As Vector3 = Vertices(i).Position
            V = Vector3.Project(V, ViewPort, Projection, View, World)
            If Rec.Contains(V.X, V.Y) Then
                IntersectedIndices.Add(i)
            End If
        Next
        Return (IntersectedIndices.Count > 0)

    End Function

    Public Shared Function RectangleContainsVertices( _
        ByVal Vertices() As FVFPositionColored, _
        ByVal Rec As Rectangle, _
        ByVal Core As Core, _
        ByVal World As Matrix, _
        ByVal View As Matrix, _
        ByVal Projection As Matrix, _
        ByRef IntersectedIndices As List(Of Integer)) As Boolean

        For i As Integer = 0 To Vertices.Length - 1
            Dim V As Vector3 = Vertices(i).Position
            V = Vector3.Project(V, Core.ViewPort, Projection, View, World)
            If Rec.Contains(V.X, V.Y) Then
                IntersectedIndices.Add(i)
            End If
        Next
        Return (IntersectedIndices.Count > 0)

    End Function


    ''' <summary>
    ''' Hits from this call are all kept or all dropped: an OverflowException during projection or
    ''' the rectangle test, such as a point projecting far outside Integer range when its Single
    ''' coordinates are converted for Contains, undoes this call's additions.
    ''' </summary>
    Public Shared Function RectangleContainsVertices( _
        ByVal Vertices() As FVFPositionColored, _
        ByVal Rec As Rectangle, _
        ByVal ViewPort As Viewport, _
        ByVal World As Matrix, _
        ByVal View As Matrix, _
        ByVal Projection As Matrix, _
        ByRef IntersectedIndices As List(Of Integer)) As Boolean
        ' startCount marks where this call's entries begin, so a failure removes only those and
        ' keeps whatever the caller had already stored.
        Dim startCount As Integer = IntersectedIndices.Count
        Try
            For i As Integer = 0 To Vertices.Length - 1
                Dim V As Vector3 = Vertices(i).Position
                V = Vector3.Project(V, ViewPort, Projection, View, World)
                If Rec.Contains(V.X, V.Y) Then
                    IntersectedIndices.Add(i)
                End If
            Next
        Catch ex As OverflowException
            ' If the list held 3 entries and 2 hits were added before the overflow, RemoveRange(3,
            ' 2) restores the original 3 and the method reports False.
            IntersectedIndices.RemoveRange(startCount, IntersectedIndices.Count - startCount)
            Return False
        End Try
        Return (IntersectedIndices.Count > 0)

    End Function


    ''' <summary>
    ''' Explicit-matrix test for bare positions; each element is projected as is.
    ''' </summary>
    Public Shared Function RectangleContainsVertices( _
        ByVal Vertices() As Vector3, _
        ByVal Rec As Rectangle, _
        ByVal ViewPort As Viewport, _
        ByVal World As Matrix, _
        ByVal View As Matrix, _
        ByVal Projection As Matrix, _
        ByRef IntersectedIndices As List(Of Integer)) As Boolean

        For i As Integer = 0 To Vertices.Length - 1
            Dim V As Vector3 = Vertices(i)
            V = Vector3.Project(V, ViewPort, Projection, View, World)
            If Rec.Contains(V.X, V.Y) Then
                IntersectedIndices.Add(i)
            End If
        Next
        Return (IntersectedIndices.Count > 0)

    End Function

    ''' <summary>
    ''' Explicit-matrix test for vertices with normals; only Position is projected.
    ''' </summary>
    Public Shared Function RectangleContainsVertices( _
       ByVal Vertices() As FVFPositionNormal, _
       ByVal Rec As Rectangle, _
       ByVal ViewPort As Viewport, _
       ByVal World As Matrix, _
       ByVal View As Matrix, _
       ByVal Projection As Matrix, _
       ByRef IntersectedIndices As List(Of Integer)) As Boolean

        For i As Integer = 0 To Vertices.Length - 1
            Dim V As Vector3 = Vertices(i).Position
            V = Vector3.Project(V, ViewPort, Projection, View, World)
            If Rec.Contains(V.X, V.Y) Then
                IntersectedIndices.Add(i)
            End If
        Next
        Return (IntersectedIndices.Count > 0)

    End Function

    ''' <summary>
    ''' Explicit-matrix test for coloured vertices with normals; only Position is projected.
    ''' </summary>
    Public Shared Function RectangleContainsVertices( _
    ByVal Vertices() As FVFPositionNormalColored, _
    ByVal Rec As Rectangle, _
    ByVal ViewPort As Viewport, _
    ByVal World As Matrix, _
    ByVal View As Matrix, _
    ByVal Projection As Matrix, _
    ByRef IntersectedIndices As List(Of Integer)) As Boolean

        For i As Integer = 0 To Vertices.Length - 1
            Dim V As Vector3 = Vertices(i).Position
            V = Vector3.Project(V, ViewPort, Projection, View, World)
            If Rec.Contains(V.X, V.Y) Then
                IntersectedIndices.Add(i)
            End If
        Next
        Return (IntersectedIndices.Count > 0)

    End Function

    ''' <summary>
    ''' IntersectedIndices is ByVal here, but List is a reference type, so the caller's list still
    ''' receives the added indices.
    ''' </summary>
    Public Shared Function RectangleContainsVertices( _
  ByVal Vertices() As FVFPositionNormalTextured, _
  ByVal Rec As Rectangle, _
  ByVal ViewPort As Viewport, _
  ByVal World As Matrix, _
  ByVal View As Matrix, _
  ByVal Projection As Matrix, _
  ByVal IntersectedIndices As List(Of Integer)) As Boolean

        For i As Integer = 0 To Vertices.Length - 1
            Dim V As Vector3 = Vertices(i).Position
            V = Vector3.Project(V, ViewPort, Projection, View, World)
            If Rec.Contains(V.X, V.Y) Then
                IntersectedIndices.Add(i)
            End If
        Next
        Return (IntersectedIndices.Count > 0)

    End Function

    ''' <summary>
    ''' Unlike the coloured overload's all-or-nothing rollback, a failure here affects one vertex
    ''' only.
    ''' </summary>
    Public Shared Function RectangleContainsVertices( _
   ByVal Vertices() As FVFPositionNormalTextured, _
   ByVal Rec As Rectangle, _
   ByVal Core As Core, _
   ByVal World As Matrix, _
   ByVal View As Matrix, _
   ByVal Projection As Matrix, _
   ByVal IntersectedIndices As List(Of Integer)) As Boolean
        For i As Integer = 0 To Vertices.Length - 1
            ' Any exception for this vertex is swallowed, so that vertex is simply treated as a
            ' miss and earlier hits stay in the list.
            Try
                Dim V As Vector3 = Vertices(i).Position
                V = Vector3.Project(V, Core.ViewPort, Projection, View, World)
                If Rec.Contains(V.X, V.Y) Then
                    IntersectedIndices.Add(i)
                End If
            Catch ex As Exception
            End Try
        Next
        Return (IntersectedIndices.Count > 0)

    End Function

    ''' <summary>
    ''' Reads positions straight from a vertex stream: each vertex must begin with three Singles for
    ''' X, Y and Z, and VertexSize is the full stride in bytes, so NumVertices * VertexSize bytes
    ''' must be readable.
    ''' </summary>
    Public Shared Function RectangleContainsVertices( _
         ByVal Vertices As GraphicsStream, _
        ByVal NumVertices As Integer, _
        ByVal VertexSize As Integer, _
       ByVal Rec As Rectangle, _
         ByVal Core As Core, _
         ByVal World As Matrix, _
         ByVal View As Matrix, _
         ByVal Projection As Matrix, _
         ByVal IntersectedIndices As List(Of Integer)) As Boolean

        ' Rewinding to 0 makes the result independent of where the caller left the stream;
        ' afterwards the stream sits just past the last vertex.
        Vertices.Position = 0

        Dim V As Microsoft.DirectX.Vector3
        Dim Pr As Microsoft.DirectX.Matrix = Projection

        Dim WO As Microsoft.DirectX.Matrix = World
        Dim VI As Microsoft.DirectX.Matrix = View

        ' Bytes to skip after the position: for a 24-byte position-plus-normal vertex this is 12,
        ' so vertex i's position is read at byte offset 24 * i.
        Dim strideNums As Integer = VertexSize - 12 ' 12 bytes are 3 singles, x,y,z

        For i As Integer = 0 To NumVertices - 1
            ' VB evaluates arguments left to right, so the three Read calls take X, Y and Z in
            ' stream order. The viewport comes from the device rather than Core.ViewPort.
            V = Microsoft.DirectX.Vector3.Project(New Microsoft.DirectX.Vector3(Vertices.Read(GetType(Single)), _
                                            Vertices.Read(GetType(Single)), _
                                            Vertices.Read(GetType(Single))), _
                                            Core.Direct3DDevice.Viewport, Pr, VI, WO)
            If Rec.Contains(V.X, V.Y) Then
                IntersectedIndices.Add(i)
            End If
            ' Skipping the rest of the vertex after the test, whether or not it hit, keeps the
            ' stream aligned to the start of the next vertex.
            Vertices.Position += strideNums
        Next
        Return (IntersectedIndices.Count > 0)

    End Function
#End Region

#Region "Vertex"

    ''' <summary>
    ''' Single-vertex form of the Core-based test: one vertex's Position is projected and its screen
    ''' X and Y are checked against MouseRect.
    ''' </summary>
    Public Shared Function RectangleContainVertex( _
     ByVal Vertices As FVFPosition, _
     ByVal Core As Core, _
     ByVal World As Matrix, _
     ByVal MouseRect As Rectangle) As Boolean

        Dim P, Ww As Matrix
        Dim V As Vector3
        Dim VP As New Viewport
        VP = Core.ViewPort
        P = Core.Projection
        Ww = Core.View
        V = Vertices.Position
        V = Vector3.Project(V, VP, P, Ww, World)
        If MouseRect.Contains(V.X, V.Y) Then
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' The R flag only relays the Contains result, so the outcome matches the FVFPosition version.
    ''' </summary>
    Public Shared Function RectangleContainVertex( _
    ByVal Vertices As FVFPositionColored, _
    ByVal Core As Core, _
    ByVal World As Matrix, _
    ByVal MouseRect As Rectangle) As Boolean

        Dim R As Boolean
        Dim P, Ww As Matrix
        Dim V As Vector3
        Dim VP As New Viewport
        VP = Core.ViewPort
        P = Core.Projection
        Ww = Core.View
        V = Vertices.Position
        V = Vector3.Project(V, VP, P, Ww, World)
        If MouseRect.Contains(V.X, V.Y) Then
            R = True
        End If
        If R Then
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Same single-vertex test for vertices with normals.
    ''' </summary>
    Public Shared Function RectangleContainVertex( _
    ByVal Vertices As FVFPositionNormal, _
    ByVal Core As Core, _
    ByVal World As Matrix, _
    ByVal MouseRect As Rectangle) As Boolean

        Dim R As Boolean
        Dim P, Ww As Matrix
        Dim V As Vector3
        Dim VP As New Viewport
        VP = Core.ViewPort
        P = Core.Projection
        Ww = Core.View
        V = Vertices.Position
        V = Vector3.Project(V, VP, P, Ww, World)
        If MouseRect.Contains(V.X, V.Y) Then
            R = True
        End If
        If R Then
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Same single-vertex test for coloured vertices with normals.
    ''' </summary>
    Public Shared Function RectangleContainVertex( _
ByVal Vertices As FVFPositionNormalColored, _
ByVal Core As Core, _
ByVal World As Matrix, _
ByVal MouseRect As Rectangle) As Boolean

        Dim R As Boolean
        Dim P, Ww As Matrix
        Dim V As Vector3
        Dim VP As New Viewport
        VP = Core.ViewPort
        P = Core.Projection
        Ww = Core.View
        V = Vertices.Position
        V = Vector3.Project(V, VP, P, Ww, World)
        If MouseRect.Contains(V.X, V.Y) Then
            R = True
        End If
        If R Then
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Same single-vertex test for textured vertices with normals.
    ''' </summary>
    Public Shared Function RectangleContainVertex( _
ByVal Vertices As FVFPositionNormalTextured, _
ByVal Core As Core, _
ByVal World As Matrix, _
ByVal MouseRect As Rectangle) As Boolean

        Dim R As Boolean
        Dim P, Ww As Matrix
        Dim V As Vector3
        Dim VP As New Viewport
        VP = Core.ViewPort
        P = Core.Projection
        Ww = Core.View
        V = Vertices.Position
        V = Vector3.Project(V, VP, P, Ww, World)
        If MouseRect.Contains(V.X, V.Y) Then
            R = True
        End If
        If R Then
            Return True
        End If
        Return False

    End Function

#End Region

#Region "Structures"

    ''' <summary>
    ''' Point-in-rectangle test on Singles that accepts a negative Width or Height, treating the
    ''' span as running from X + Width up to X. With a positive size the near edge is excluded and
    ''' the far edge included: X = 2 and Width = 5 pass 2 &lt; x &lt;= 7. With a negative size both
    ''' ends are included: X = 10 and Width = -4 pass 6 &lt;= x &lt;= 10, so x = 8 fails Vector.X
    ''' &gt; X and is then accepted by the Width &lt; 0 branch.
    ''' </summary>
    Public Shared Function RectanglefContains(ByVal Vector As Vector2, _
            ByVal Rectangle As RectangleF) As Boolean

        ' X is checked first. Only a pass jumps to NextCheck, and any miss on X falls through to
        ' the False below.
        If Rectangle.X < 0 Then
            If Vector.X > Rectangle.X Then
                If Rectangle.Width >= 0 Then
                    If Vector.X <= Rectangle.X + Rectangle.Width Then _
                        GoTo NextCheck
                End If
            ElseIf Rectangle.Width <= 0 Then
                If Vector.X >= Rectangle.X + Rectangle.Width Then _
                    GoTo NextCheck
            End If
        ElseIf Vector.X > Rectangle.X Then
            If Rectangle.Width > 0 Then
                If Vector.X <= Rectangle.X + Rectangle.Width Then _
                    GoTo NextCheck
            End If
        ElseIf Rectangle.Width < 0 Then
            If Vector.X >= Rectangle.X + Rectangle.Width Then _
                GoTo NextCheck
        End If
        Return False

' Y follows the same rule with Height. Reaching here means X already passed, so a Y pass alone
' returns True.
NextCheck:
        If Rectangle.Y < 0 Then
            If Vector.Y > Rectangle.Y Then
                If Rectangle.Height >= 0 Then
                    If Vector.Y <= Rectangle.Y + Rectangle.Height Then
                        Return True
                    End If
                End If
            ElseIf Rectangle.Height < 0 Then
                If Vector.Y >= Rectangle.Y + Rectangle.Height Then
                    Return True
                End If
            End If
        ElseIf Vector.Y > Rectangle.Y Then
            If Rectangle.Height > 0 Then
                If Vector.Y <= Rectangle.Y + Rectangle.Height Then
                    Return True
                End If
            End If
        ElseIf Rectangle.Height < 0 Then
            If Vector.Y >= Rectangle.Y + Rectangle.Height Then
                Return True
            End If
        End If
        Return False
    End Function


#End Region

#Region "BoundingBox"
    ''' <summary>
    ''' Comparisons are strict, so a point on any face of the box counts as outside: with Min.X = 0
    ''' and Max.X = 10, X = 10 fails. Each axis returns False as soon as it misses, so Y and Z are
    ''' only checked for points that pass X.
    ''' </summary>
    Public Shared Function IsVertexInsideBox(ByVal Box As BoundingBox, ByVal vertex As Vector3) As Boolean
        If vertex.X < Box.Max.X Then
            If vertex.X > Box.Min.X Then
            Else : Return False
            End If
        Else : Return False
        End If
        If vertex.Y < Box.Max.Y Then
            If vertex.Y > Box.Min.Y Then
            Else : Return False
            End If
        Else : Return False
        End If
        If vertex.Z < Box.Max.Z Then
            If vertex.Z > Box.Min.Z Then
            Else : Return False
            End If
        Else : Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Per-vertex form of IsVertexInsideBox with the same strict bounds. The result array is
    ''' parallel to vertex, with one flag per input point, and is empty for an empty input.
    ''' </summary>
    Public Shared Function AreVerticesInsideBox(ByVal Box As BoundingBox, ByVal vertex() As Vector3) As Boolean()
        Dim bool(vertex.Length - 1) As Boolean
        For i As Integer = 0 To vertex.Length - 1
            ' Or evaluates both comparisons, but neither has side effects, so the flag equals the
            ' short-circuit result.
            If Not (vertex(i).X < Box.Max.X) Or Not (vertex(i).X > Box.Min.X) Then
                bool(i) = False
            ElseIf Not (vertex(i).Y < Box.Max.Y) Or Not (vertex(i).Y > Box.Min.Y) Then
                bool(i) = False
            ElseIf Not (vertex(i).Z < Box.Max.Z) Or Not (vertex(i).Z > Box.Min.Z) Then
                bool(i) = False
            Else
                bool(i) = True
            End If
        Next
        Return bool
    End Function
#End Region

    ''' <summary>
    ''' Projects one point to the screen and tests it against a circle in pixel coordinates; the
    ''' projected depth is not used.
    ''' </summary>
    Public Shared Function VectorCircleTest(ByVal CircleCenter As Vector2, ByVal CircleRadius As Single, ByVal Vector As Vector3, _
            ByVal CoreViewPort As Viewport, ByVal VectorWorld As Matrix, _
            ByVal View As Matrix, ByVal Projection As Matrix) As Boolean
        Dim V2 As Vector2
        Dim Val As Microsoft.DirectX.Vector3 = Microsoft.DirectX.Vector3.Project(Vector, CoreViewPort, Projection, View, VectorWorld)
        V2.X = Val.X ' convert from c#DX vector to VB.NET DX vector
        V2.Y = Val.Y ' convert from c#DX vector to VB.NET DX vector
        ' Unit is the projected point's distance from the circle centre in screen coordinates.
        ' For example, with the centre at (30, 40) and a radius of 5, any point within 5 pixels
        ' of (30, 40) passes. A negative radius passes nothing.
        Dim Unit As Single = (V2 - CircleCenter).Length
        ' Length is never negative, so this branch only sees a point exactly at the centre, which
        ' passes whenever the radius is zero or more.
        If Unit <= 0.0F Then
            If Unit >= -CircleRadius Then
                Return True
            End If
        ElseIf Unit <= CircleRadius Then
            Return True
        End If
        Return False
    End Function
End Class
