' Mesh cleanup for Geometry (dropping vertices no triangle uses, validating, flipping triangle
' winding) sits beside the world-matrix rebuild that Update performs. The mesh edits first move
' the mesh to 32-bit indices so the index buffer can be read as an Integer array, and then call
' UpdateRenderingMesh. ScreenSpaceLine wraps a Direct3D Line that draws a 2D polyline held in
' LinePoints. Create must run before any drawing. Width and antialias values set earlier are
' stored and applied in Create. Points can be changed at any time, and each Draw or Render sends
' the whole array.
Option Strict On
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Partial Public Class Geometry
    Implements IWorldObject

    Public Delegate Sub GeometryModifiedEventHandler(ByVal Sender As Object)
    ''' <summary>
    ''' RemoveUnusedVertices raises this with its own name, a total of the vertex count plus four,
    ''' and a running count that starts at zero and reaches the total at the end.
    ''' </summary>
    Public Delegate Sub ProgressEventHandler(ByVal Method As String, ByVal NumberOfIterations As Integer, ByVal CurrentIteration As Integer)
    Public Delegate Sub TextureNotFoundEventHandler(ByVal Sender As Object, ByVal MaterialID As Integer)

    ''' <summary>
    ''' Removes any vertex which is not referenced by any triangle from the mesh
    ''' </summary>
    ''' <returns>The number of vertices removed</returns>
    ''' <remarks></remarks>
    Public Function RemoveUnusedVertices() As Integer
        ' Hides the mesh while it is rebuilt so it is not drawn half-changed; this is set back to
        ' True on the success path at the end and when the wait below gives up.
        Visible1 = False
        ' Waits for a draw in progress to finish, pumping messages so it can end. A local declared
        ' in a VB loop keeps its value across passes, so c counts up. After 20000 polls the
        ' function gives up and returns 0 with the mesh unchanged.
        If Drawing = True Then
            Do While Drawing = True
                Application.DoEvents()
                Dim c As Integer
                If c >= 20000 Then
                    Visible1 = True
                    Exit Function
                End If
                c += 1
            Loop
        End If
        Dim removed As Integer
        ' The index buffer is locked below as Integer, which needs 32-bit indices. The first clone
        ' converts in system memory, and the second clone rebuilds the mesh with those options.
        If Use32BitIndices = False Then
            Dim tempmesh As Microsoft.DirectX.Direct3D.Mesh = objMesh.Clone(MeshFlags.SystemMemory Or MeshFlags.Use32Bit, objMesh.Declaration, StrongInternals.CoreReference.DeviceVar)
            objMesh.Dispose()
            objMesh = Nothing
            objMesh = tempmesh.Clone(tempmesh.Options.Value, tempmesh.Declaration, StrongInternals.CoreReference.DeviceVar)
            tempmesh.Dispose()
            tempmesh = Nothing
        End If
        ' The progress total is one step per vertex plus the four steps after the loop.
        Dim c1 As Integer = objMesh.NumberVertices + 4
        Dim c2 As Integer = 0
        RaiseEvent Progress("RemoveUnusedVertices", c1, 0)
        Dim attr As New List(Of Integer)
        ' Attributes are copied out before the mesh is replaced. The face count does not change,
        ' so the copy fits the new mesh as it is.
        attr.AddRange(objMesh.LockAttributeBufferArray(LockFlags.ReadOnly))
        objMesh.UnlockAttributeBuffer()
        Dim fillbuffer As Integer() = DirectCast(objMesh.LockIndexBuffer(GetType(Integer), LockFlags.None, (objMesh.NumberFaces * 3)), Integer())
        Dim vertices As FVFPositionNormalTextured() = Nothing
        GetVertices(vertices)

        Dim newbuffer As New List(Of FVFPositionNormalTextured)
        Dim newbuffer2 As New List(Of Integer)
        newbuffer.AddRange(vertices)
        ' i walks the original vertex numbers, and i - removed is that vertex's current index
        ' after earlier removals. A vertex that no index refers to is cut, and every higher index
        ' shifts down by one. Example: four vertices with indices {0,2,3}. At i=1 nothing refers
        ' to 1, so indices become {0,1,2} and removed=1. Then i=2 and i=3 look for 1 and 2, find
        ' both, and the result is 1. The cost is vertices times indices.
        For i As Integer = 0 To vertices.Length - 1
            Dim found As Boolean
            found = False
            For j As Integer = 0 To fillbuffer.Length - 1
                If fillbuffer(j) = i - removed Then
                    found = True
                    Exit For
                End If
            Next
            If found = False Then
                newbuffer.RemoveAt(i - removed)
                For m As Integer = 0 To fillbuffer.Length - 1
                    If fillbuffer(m) > i - removed Then
                        fillbuffer(m) = fillbuffer(m) - 1
                    End If
                Next
                removed += 1
            End If
            c2 += 1
            RaiseEvent Progress("RemoveUnusedVertices", c1, c2)
        Next
        newbuffer2.AddRange(fillbuffer)
        objMesh.UnlockIndexBuffer()

        ' A fresh mesh is sized to the compacted vertex list and the unchanged face count, with
        ' the old options and vertex declaration.
        Dim msh As New Microsoft.DirectX.Direct3D.Mesh(newbuffer2.Count \ 3, newbuffer.Count, objMesh.Options.Value, objMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)

        c2 += 1
        RaiseEvent Progress("RemoveUnusedVertices", c1, c2)

        msh.SetIndexBufferData(newbuffer2.ToArray(), LockFlags.None)
        ' The locked array is swapped for the saved attributes, and unlocking with that array
        ' writes them into the new mesh.
        Dim arr() As Integer = msh.LockAttributeBufferArray(LockFlags.None)
        arr = attr.ToArray
        msh.UnlockAttributeBuffer(arr)

        c2 += 1
        RaiseEvent Progress("RemoveUnusedVertices", c1, c2)

        objMesh.Dispose()
        objMesh = Nothing
        ' objMesh becomes a clone of the rebuilt mesh, and SetVertices then writes the compacted
        ' vertices into it.
        objMesh = msh.Clone(msh.Options.Value, msh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
        SetVertices(newbuffer.ToArray)
        ' Adjacency is taken from the rebuilt mesh before it is disposed. The clone has the same
        ' faces, so this adjacency is reused for the vertex-cache optimisation. The text from
        ' Validate is not read.
        Dim stri() As Integer = msh.ConvertPointRepsToAdjacency(New Integer() {})
        Dim err1 As String = ""
        msh.Validate(stri, err1)
        msh.Dispose()

        objMesh.OptimizeInPlace(MeshFlags.OptimizeVertexCache, stri)

        c2 += 1
        RaiseEvent Progress("RemoveUnusedVertices", c1, c2)

        UpdateRenderingMesh()

        c2 += 1
        RaiseEvent Progress("RemoveUnusedVertices", c1, c2)

        UpdateRenderingMesh()
        Visible1 = True
        Return removed
    End Function

    ''' <summary>
    ''' Validates the mesh
    ''' </summary>
    ''' <returns>An error string</returns>
    ''' <remarks> This function will fail if the mesh was not optimized</remarks>
    Public Function Validate() As String
        ' Adjacency is built from an empty point-representative array. Any Direct3DX failure is
        ' rethrown as GeometryException carrying whatever message Validate wrote. Otherwise that
        ' text is returned.
        Dim errstr As String = ""
        Dim adjacency() As Integer = objMesh.ConvertPointRepsToAdjacency(New Integer() {})
        Try
            objMesh.Validate(adjacency, errstr)
        Catch e As Direct3DXException
            Throw New GeometryException(errstr, e)
        End Try
        Return errstr
    End Function

    ''' <summary>
    ''' Reverses the order of the triangles in the mesh. Usefull for animating "turned inside out" ,
    ''' and for incorrect models
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ReverseTriangleOrder()
        ' Same 32-bit conversion as in RemoveUnusedVertices, needed because the buffer is locked
        ' as Integer.
        If Use32BitIndices = False Then
            Dim tempmesh As Microsoft.DirectX.Direct3D.Mesh = objMesh.Clone(MeshFlags.SystemMemory Or MeshFlags.Use32Bit, objMesh.Declaration, StrongInternals.CoreReference.DeviceVar)
            objMesh.Dispose()
            objMesh = Nothing
            objMesh = tempmesh.Clone(tempmesh.Options.Value, tempmesh.Declaration, StrongInternals.CoreReference.DeviceVar)
            tempmesh.Dispose()
            tempmesh = Nothing
        End If
        Dim tempbuffer() As Integer = DirectCast(objMesh.LockIndexBuffer(GetType(Integer), LockFlags.None, (objMesh.NumberFaces * 3)), Integer())
        Dim c1, temp1, temp2 As Integer
        ' Each face's first and third indices are swapped, which reverses its winding: face
        ' (4,5,6) becomes (6,5,4). Triangles keep their positions in the buffer, but with culling
        ' their front and back sides trade places.
        For c1 = 0 To objMesh.NumberFaces - 1
            temp1 = tempbuffer(c1 * 3)
            temp2 = tempbuffer(c1 * 3 + 2)
            tempbuffer(c1 * 3) = temp2
            tempbuffer(c1 * 3 + 2) = temp1
        Next
        objMesh.UnlockIndexBuffer()
        UpdateRenderingMesh()
    End Sub

    Public Sub Update() Implements IWorldObject.Update
        Dim tempmat, tempmat2 As Matrix
        ' With DirectX row-vector matrices, Multiply(A, B) applies A first. The rotation is
        ' therefore done about the bounding-sphere centre by moving the centre to the origin,
        ' rotating, and moving back. Scaling then acts about the origin, so a scale other than 1
        ' also moves that centre. Next comes the location offset. The outer rotation comes last
        ' and is about the world origin, so it swings the placed mesh around it.
        tempmat = Matrix.Multiply(Matrix.Translation(-BoundingSphere.centerback), Matrix.RotationYawPitchRoll(xyzRot.Y1, xyzRot.X1, xyzRot.Z1))
        tempmat2 = Matrix.RotationYawPitchRoll(outerrot.Y1, outerrot.X1, outerrot.Z1)
        LocalWorld = Matrix.Multiply(tempmat, Matrix.Translation(BoundingSphere.centerback))
        LocalWorld = Matrix.Multiply(LocalWorld, Matrix.Scaling(xyzScale1.X1, xyzScale1.Y1, xyzScale1.Z1))
        LocalWorld = Matrix.Multiply(LocalWorld, Matrix.Translation(xyzloc.X1, xyzloc.Y1, xyzloc.Z1))
        LocalWorld = Matrix.Multiply(LocalWorld, tempmat2)
        ' Cleared every time LocalWorld is rebuilt.
        meshgottransform = False
    End Sub

End Class

''' <summary>
''' Represents a e.g. 3D cursor line
''' </summary>
''' <remarks>Internal class implemented for use in the editor only</remarks>
Public Class ScreenSpaceLine
    Implements IResource

    Friend created1 As Boolean
    Friend enabled1 As Boolean
    Friend name1 As String

    Private Line1 As Microsoft.DirectX.Direct3D.Line
    ''' <summary>
    ''' Color is stored as an ARGB integer and converted back to Color only in the property getter.
    ''' </summary>
    Private color1 As Integer = Color.Black.ToArgb()
    Private linewidth As Single = 1.0F
    Private paternscale As Single = 1.0F
    Private DrawAntialiazed1 As Boolean = True
    ''' <summary>
    ''' Two points by default, start and end. End always refers to the last element, however many
    ''' points are added.
    ''' </summary>
    Friend LinePoints(1) As Microsoft.DirectX.Vector2
    ''' <summary>
    ''' True only between BeginBatch and EndBatch. Draw checks it so it only draws inside a
    ''' Begin/End pair.
    ''' </summary>
    Private begined As Boolean
    Public Sub New(ByVal LineStart As Vector2, ByVal LineEnd As Vector2, ByVal Color As Color, ByVal Width As Single)
        LinePoints(0) = LineStart
        LinePoints(1) = LineEnd
        color1 = Color.ToArgb()
        linewidth = Width
    End Sub

    Public Sub New()

    End Sub


    Public Property Width() As Single
        Get
            Return linewidth
        End Get
        Set(ByVal Value As Single)
            linewidth = Value
            ' Before Create the value is only stored, and Create applies it.
            If created1 = True Then Line1.Width = Value
        End Set
    End Property

    Public Property GLStyle() As Boolean
        Get
            ' Before Create the getter returns False and the setter does nothing. Create does not
            ' reapply this setting, so it must be set after Create, and again after any later
            ' Create.
            If Line1 Is Nothing = False Then Return Line1.GlLines Else Return Nothing
        End Get
        Set(ByVal Value As Boolean)
            If Line1 Is Nothing = False Then Line1.GlLines() = Value
        End Set
    End Property

    ''' <summary>
    ''' BeginBatch, any number of Draw calls, then EndBatch let the points be changed and redrawn
    ''' inside one Begin/End on the line.
    ''' </summary>
    Public Sub BeginBatch()
        begined = True
        Line1.Begin()
    End Sub

    Public Sub Draw()
        If begined = True Then
            Line1.Draw(LinePoints, color1)
        End If
    End Sub

    Public Sub EndBatch()
        If begined Then
            Line1.End()
        End If
        ' The flag is reset even when no batch was open, so an extra EndBatch is harmless.
        begined = False
    End Sub

    ''' <summary>
    ''' Renders the line using the specifed color.
    ''' </summary>
    ''' <param name="Color">Red green and blue components must be from 0 to 255. When developing in the Nimbus
    ''' <see cref="Editor">editor</see> to call this sub from a script you must import System.Drawing.Color</param>
    Public Sub Render(ByVal Color As Color)
        ' Begins and ends on its own and uses the given color for this call only; the stored color
        ' stays the same.
        Line1.Begin()
        Line1.Draw(LinePoints, Color)
        Line1.End()
    End Sub

    Public Sub Render()
        Line1.Begin()
        Line1.Draw(LinePoints, color1)
        Line1.End()
    End Sub

    Public Property Color() As Color
        Get
            Return color.FromArgb(color1)
        End Get
        Set(ByVal Value As Color)
            color1 = Value.ToArgb()
        End Set
    End Property

    Public Property DrawAntialiazed() As Boolean
        Get
            Return DrawAntialiazed1
        End Get
        Set(ByVal Value As Boolean)
            DrawAntialiazed1 = Value
            ' Before Create there is no line yet, so the value is only stored and is applied in
            ' Create.
            If created1 = True Then Line1.Antialias = DrawAntialiazed1
        End Set
    End Property

    Public Property Start() As Vector2
        Get
            Return LinePoints(0)
        End Get
        Set(ByVal Value As Vector2)
            LinePoints(0) = Value
        End Set
    End Property

    ReadOnly Property NumberOfPoints() As Integer
        Get
            Return LinePoints.Length
        End Get
    End Property

    Public Property [End]() As Vector2
        Get
            Return LinePoints(LinePoints.Length - 1)
        End Get
        Set(ByVal Value As Vector2)
            LinePoints(LinePoints.Length - 1) = Value
        End Set
    End Property

    Default Public Property LinePoint(ByVal Index As Integer) As Vector2
        Get
            Return LinePoints(Index)
        End Get
        Set(ByVal Value As Vector2)
            LinePoints(Index) = Value
        End Set
    End Property

    Public Sub AddPoint(ByVal Point As Vector2)
        ' ReDim Preserve to the current length adds exactly one slot at the end, keeping the
        ' existing points.
        ReDim Preserve LinePoints(LinePoints.Length)
        LinePoints(LinePoints.Length - 1) = Point
    End Sub

    Public Sub AddPoints(ByVal Points() As Vector2)
        If Points Is Nothing = True Then Exit Sub
        If Points.Length = 0 Then Exit Sub
        Dim c1 As Integer
        ' c3 is the old length and the first free slot. Example: two points plus three new ones
        ' gives length 5, filled at indices 2, 3 and 4.
        Dim c3 As Integer = LinePoints.Length
        ReDim Preserve LinePoints(LinePoints.Length - 1 + Points.Length)
        c1 = 0
        For c2 As Integer = c3 To LinePoints.Length - 1
            LinePoints(c2) = Points(c1)
            c1 += 1
        Next
    End Sub

    Public Sub RemovePoints(ByVal Indices() As Integer)
        If Indices Is Nothing = True Then Exit Sub
        Dim c3 As Integer
        Dim IsRemoved As Boolean
        ' Removing more than Length - 2 indices collapses the line to two points: the first, kept
        ' by ReDim Preserve, and the old last point.
        If Indices.Length > LinePoints.Length - 2 Then
            Dim o As Microsoft.DirectX.Vector2 = LinePoints(LinePoints.Length - 1)
            ReDim Preserve LinePoints(1)
            LinePoints(1) = o
            Exit Sub
        End If
        ' r ends up holding the old array, and LinePoints is then rebuilt shorter by one slot per
        ' entry in Indices. The entries therefore need to be distinct and within range for the
        ' copy to fill the new array exactly. Example: five points with Indices {1,3} keep old
        ' points 0, 2 and 4.
        Dim r(LinePoints.Length - 1) As Microsoft.DirectX.Vector2
        r = LinePoints
        LinePoints = Nothing
        ReDim LinePoints(r.Length - Indices.Length - 1)
        c3 = 0
        Dim c1, c2 As Integer
        For c1 = 0 To r.Length - 1
            IsRemoved = False
            For c2 = 0 To Indices.Length - 1
                If c1 = Indices(c2) Then
                    IsRemoved = True
                    Exit For
                End If
            Next
            If IsRemoved = True Then Continue For
            LinePoints(c3) = r(c1)
            c3 += 1
        Next
    End Sub

    Public Sub ClearLinePoints()
        LinePoints = Nothing
        ' Leaves two default points, so Start, End and Draw still have the minimum two points.
        ReDim LinePoints(1)
    End Sub


    Public Sub Create() Implements IResource.Create
        ' Any earlier line is disposed first, so Create can be called again, for example to
        ' rebuild on a new device, without leaking the old one.
        If Line1 Is Nothing = False Then
            If Line1.Disposed = False Then Line1.Dispose()
            Line1 = Nothing
        End If
        Line1 = New Microsoft.DirectX.Direct3D.Line(StrongInternals.CoreReference.DeviceVar)
        ' Stored width, pattern scale and antialias values are applied here, because their setters
        ' skip the line until it exists.
        Line1.Width = linewidth
        Line1.Pattern = &HFFFFFFFF
        Line1.PatternScale = paternscale
        Line1.Antialias = DrawAntialiazed1
        created1 = True
    End Sub

    Public ReadOnly Property Created() As Boolean Implements IResource.Created
        Get
            Return created1
        End Get
    End Property

    Public ReadOnly Property Disposed() As Boolean Implements IResource.Disposed
        Get
            Return disposedValue
        End Get
    End Property

    Public Property Enabled() As Boolean Implements IResource.Enabled
        Get
            Return enabled1
        End Get
        Set(ByVal Value As Boolean)
            enabled1 = Value
        End Set
    End Property

    ''' <summary>
    ''' Does nothing; the line is released only through Dispose.
    ''' </summary>
    Public Sub Free() Implements IResource.Free
    End Sub

    Public Event Loading As IResource.LoadingEventHandler Implements IResource.Loading

    Public Property Name() As String
        Get
            Return name1
        End Get
        Set(ByVal Value As String)
            name1 = Value
        End Set
    End Property


    Private disposedValue As Boolean
    ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Managed objects are released only when called through Dispose(). The flag is set in
        ' either case, so later calls do nothing and Disposed reports True.
        If Not Me.disposedValue Then
            If disposing Then
                If Line1 Is Nothing = False Then
                    If Line1.Disposed = False Then Line1.Dispose()
                    Line1 = Nothing
                End If
                LinePoints = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
