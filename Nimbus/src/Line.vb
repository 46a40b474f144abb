' Builds and draws a flat ribbon as a triangle strip of position-coloured vertices, shaped as a
' straight line, a Catmull-Rom curve or a ring. Create only sets a flag, and MakeLine, MakeCurve
' and MakeCircle do nothing until it has run. Each Make method refills Points in pairs and records
' the untransformed bounds in the box's back fields and the sphere's centerback. Setting position,
' rotation or scale marks the object dirty, and Render then rebuilds the world matrix through
' CalculateTransformation before drawing with temporarily changed device states. Free drops the
' vertices and clears the flag, so Render stops drawing.
Imports Microsoft
Imports Microsoft.DirectX
Imports System.Drawing
Partial Public Class Line
    Implements IWorldObject
    ''' <summary>
    ''' Vertices come in pairs. In MakeLine and MakeCurve, index i sits W/2 toward +X of the path
    ''' point and i+1 sits W/2 toward −X, so the strip zigzags across the ribbon. MakeCircle instead
    ''' puts the outer ring on odd indices and the inner ring on even ones.
    ''' </summary>
    Private Points() As Direct3D.CustomVertex.PositionColored
    Private Col As Color
    ''' <summary>
    ''' Full ribbon width for lines and curves, where each side is offset by half of it. For circles
    ''' it is the ring thickness, and the inner radius is Radius − W.
    ''' </summary>
    Private W As Single
    ''' <summary>
    ''' Set by Create and cleared by Free. The Make methods and Render do nothing while it is False.
    ''' </summary>
    Private Created1 As Boolean
    Public Property Width() As Single
        Get
            Return W
        End Get
        Set(ByVal Value As Single)
            ' Before Create there are no vertices to move, so only the stored width changes and
            ' the next Make call applies it.
            If Created1 Then
                If W <> Value Then
                    ' Shifts each pair in place rather than rebuilding it: the old half-width
                    ' offset is undone, then the new one is applied. For example, going from W 2
                    ' to Value 4, an even point moves −1 then +2 along X (net +1) and its partner
                    ' moves net −1, so the pair spreads from 2 apart to 4 apart.
                    For i As Int32 = 0 To Points.Length - 1 Step 2
                        Points(i).Position -= New DirectX.Vector3(W / 2, 0, 0)
                        Points(i + 1).Position += New DirectX.Vector3(W / 2, 0, 0)
                        Points(i).Position += New DirectX.Vector3(Value / 2, 0, 0)
                        Points(i + 1).Position -= New DirectX.Vector3(Value / 2, 0, 0)
                    Next
                    W = Value
                End If
            Else
                W = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Only stores the colour and width. The empty box and sphere give the bound properties objects
    ''' to return before any Make call fills them.
    ''' </summary>
    Public Sub New(ByVal LineWidth As Single, ByVal LineColor As Color)
        Col = LineColor
        W = LineWidth
        bbOX = New BoundingBox
        BBSPHERE = New BoundingSphere
    End Sub
    ''' <summary>
    ''' Allocates nothing; it only enables the Make methods, so it must come before MakeLine,
    ''' MakeCurve or MakeCircle.
    ''' </summary>
    Public Sub Create() Implements IResource.Create
        Created1 = True
    End Sub
    ''' <summary>
    ''' Undoes Create: the line is no longer drawn and its vertices are dropped.
    ''' </summary>
    Public Sub Free() Implements IResource.Free
        Created1 = False
        Points = Nothing
    End Sub
    Public Sub MakeLine(ByVal NumberOfVertices As Int32, ByVal Start As Vector3, ByVal [End] As Vector3)
        ' Start at the opposite extremes of the Single range so the first vertex folded in with
        ' Min and Max replaces them.
        Dim Minimum As New Vector3(Single.MaxValue, Single.MaxValue, Single.MaxValue)
        Dim Maximum As New Vector3(Single.MinValue, Single.MinValue, Single.MinValue)
        If Created1 Then
            ' Replaces any earlier vertices. The loop writes i and i+1 on each step, so an even
            ' count of at least four fills every slot.
            ReDim Points(NumberOfVertices - 1)
            For i As Int32 = 0 To (Points.Length - 1) Step 2
                ' The parameter is even i divided by Length − 2, so the first pair lands on Start
                ' and the last on End. With 6 vertices, i = 0, 2, 4 gives t = 0, 0.5, 1; VB's /
                ' divides in floating point, so nothing truncates.
                Points(i).Position = Vector3.Lerp(Start, [End], i / (Points.Length - 2))
                Points(i + 1).Position = Points(i).Position
                ' The width is laid along world X whatever the direction from Start to End.
                Points(i).Position += New DirectX.Vector3(W / 2, 0, 0)
                Points(i + 1).Position -= New DirectX.Vector3(W / 2, 0, 0)

                Minimum = Vector3.Min(Minimum, Points(i).Position)
                Minimum = Vector3.Min(Minimum, Points(i + 1).Position)
                Maximum = Vector3.Max(Maximum, Points(i).Position)
                Maximum = Vector3.Max(Maximum, Points(i + 1).Position)
            Next
            ' The back fields keep the untransformed bounds. CalculateTransformation derives the
            ' live _Min, _Max and sphere centre from them each time, so all four must be set
            ' together.
            bbOX._Min = Minimum
            bbOX._Max = Maximum
            bbOX._MinBack = Minimum
            bbOX._MaxBack = Maximum
            ' The sphere encloses the box: its centre is the midpoint and its radius is half the
            ' diagonal. For example, a box from (0,0,0) to (2,2,1) gives centre (1,1,0.5) and
            ' radius 1.5.
            BBSPHERE.CenterVar = (Minimum + Maximum) * 0.5F
            BBSPHERE.centerback = BBSPHERE.CenterVar
            BBSPHERE.Radius = MathAide.Distance(Minimum, Maximum) / 2
        End If
    End Sub
    ''' <summary>
    ''' Same pairing and bounds as MakeLine, but each pair follows a Catmull-Rom spline. The two
    ''' control points shape only the tangents at the ends.
    ''' </summary>
    Public Sub MakeCurve(ByVal NumberOfVertices As Int32, ByVal ControlPointStart As Vector3, ByVal Start As Vector3, ByVal [End] As Vector3, ByVal ControlPointEnd As Vector3)
        Dim Minimum As New Vector3(Single.MaxValue, Single.MaxValue, Single.MaxValue)
        Dim Maximum As New Vector3(Single.MinValue, Single.MinValue, Single.MinValue)
        If Created1 Then
            ReDim Points(NumberOfVertices - 1)
            For i As Int32 = 0 To (Points.Length - 1) Step 2
                ' Catmull-Rom passes through its second and third arguments at t = 0 and t = 1, so
                ' the strip still starts at Start and ends at End.
                Points(i).Position = Vector3.CatmullRom(ControlPointStart, Start, [End], ControlPointEnd, i / (Points.Length - 2))
                Points(i + 1).Position = Points(i).Position
                Points(i).Position += New DirectX.Vector3(W / 2, 0, 0)
                Points(i + 1).Position -= New DirectX.Vector3(W / 2, 0, 0)

                Minimum = Vector3.Min(Minimum, Points(i).Position)
                Minimum = Vector3.Min(Minimum, Points(i + 1).Position)
                Maximum = Vector3.Max(Maximum, Points(i).Position)
                Maximum = Vector3.Max(Maximum, Points(i + 1).Position)
            Next
            bbOX._Min = Minimum
            bbOX._Max = Maximum
            bbOX._MinBack = Minimum
            bbOX._MaxBack = Maximum
            BBSPHERE.CenterVar = (Minimum + Maximum) * 0.5F
            BBSPHERE.centerback = BBSPHERE.CenterVar
            BBSPHERE.Radius = MathAide.Distance(Minimum, Maximum) / 2
        End If
    End Sub
    ''' <summary>
    ''' Matrix used for drawing. It starts as identity, so Render draws untransformed geometry if
    ''' nothing has set a transform.
    ''' </summary>
    Private Mat As DirectX.Matrix = DirectX.Matrix.Identity
    ''' <summary>
    ''' Dirty flag. Every position, rotation, scale, outer-rotation or World setter sets it, and
    ''' CalculateTransformation or Update clears it.
    ''' </summary>
    Private trans As Boolean

    ''' <summary>
    ''' Composes in DirectX row-vector order: move the untransformed sphere centre to the origin,
    ''' rotate by Rotation (Y yaw, X pitch, Z roll), move back, scale, translate by Position, then
    ''' rotate about the world origin by OuterRotation. Rotation therefore spins the shape about its
    ''' own centre, while OuterRotation swings it around the origin.
    ''' </summary>
    Public Sub CalculateTransformation() Implements IWorldObject.CalculateTransformation

        Dim inner As DirectX.Matrix = DirectX.Matrix.Multiply(DirectX.Matrix.Translation(-BBSPHERE.centerback), DirectX.Matrix.RotationYawPitchRoll(rot.Y, rot.X, rot.Z))
        Dim outer As DirectX.Matrix = DirectX.Matrix.RotationYawPitchRoll(outterRot.Y, outterRot.X, outterRot.Z)
        Mat = DirectX.Matrix.Multiply(inner, DirectX.Matrix.Translation(Me.BoundingSphere.centerback))
        ' Scaling follows the restored centre, so it acts about the world origin and also scales
        ' the centre's offset.
        Mat = DirectX.Matrix.Multiply(Mat, DirectX.Matrix.Scaling(sca.X, sca.Y, sca.Z))
        Mat = DirectX.Matrix.Multiply(Mat, DirectX.Matrix.Translation(pos.X, pos.Y, pos.Z))
        Mat = DirectX.Matrix.Multiply(Mat, outer)
        ' The box corners are scaled and then only moved by a translation built from Mat's
        ' Position, so rotations neither turn nor enlarge the box.
        bbOX._Max = Vector3.TransformCoordinate(bbOX._MaxBack * sca, Matrix.Translation(CType(Mat, Matrix).Position))
        bbOX._Min = Vector3.TransformCoordinate(bbOX._MinBack * sca, Matrix.Translation(CType(Mat, Matrix).Position))
        ' The sphere centre goes through the full matrix, while its radius keeps the untransformed
        ' value.
        BBSPHERE.CenterVar = Vector3.TransformCoordinate(BBSPHERE.centerback, Mat)
        ' Also pushes the result to the device's world transform, so any draw issued after this
        ' call uses it.
        CoreReference.World = Mat
        trans = False
    End Sub
    ''' <summary>
    ''' Performs exactly the same steps as CalculateTransformation; keep the two in step when
    ''' changing either.
    ''' </summary>
    Public Sub Update() Implements IWorldObject.Update
        Dim inner As DirectX.Matrix = DirectX.Matrix.Multiply(DirectX.Matrix.Translation(-BBSPHERE.centerback), DirectX.Matrix.RotationYawPitchRoll(rot.Y, rot.X, rot.Z))
        Dim outer As DirectX.Matrix = DirectX.Matrix.RotationYawPitchRoll(outterRot.Y, outterRot.X, outterRot.Z)
        Mat = DirectX.Matrix.Multiply(inner, DirectX.Matrix.Translation(Me.BoundingSphere.centerback))
        Mat = DirectX.Matrix.Multiply(Mat, DirectX.Matrix.Scaling(sca.X, sca.Y, sca.Z))
        Mat = DirectX.Matrix.Multiply(Mat, DirectX.Matrix.Translation(pos.X, pos.Y, pos.Z))
        Mat = DirectX.Matrix.Multiply(Mat, outer)
        bbOX._Max = Vector3.TransformCoordinate(bbOX._MaxBack * sca, Matrix.Translation(CType(Mat, Matrix).Position))
        bbOX._Min = Vector3.TransformCoordinate(bbOX._MinBack * sca, Matrix.Translation(CType(Mat, Matrix).Position))
        BBSPHERE.CenterVar = Vector3.TransformCoordinate(BBSPHERE.centerback, Mat)
        CoreReference.World = Mat
        trans = False
    End Sub
    ''' <summary>
    ''' Odd indices form the outer ring and even indices from 2 form the inner ring, so the strip
    ''' zigzags between them. Index 0 sits at angle 0. All points lie in a plane parallel to XZ through Center.
    ''' </summary>
    Public Sub MakeCircle(ByVal NumberOfVertices As Int32, ByVal Center As Vector3, ByVal Radius As Single, ByVal Axis As Vector3)
        Dim q As Int32
        Dim Minimum As New Vector3(Single.MaxValue, Single.MaxValue, Single.MaxValue)
        Dim Maximum As New Vector3(Single.MinValue, Single.MinValue, Single.MinValue)

        If Created1 Then
            ReDim Points(NumberOfVertices - 1)
            ' Angular step per ring point, using integer division of the vertex count. With 10
            ' vertices, theta = 2π / 5, or 72°.
            Dim theta As Single = 2 * Math.PI / (Points.Length \ 2)
            ' Index 0 starts the strip on the outer ring at angle 0. Angles are measured from +Z
            ' toward +X, since sin gives x and cos gives z.
            Dim x As Single = Math.Sin(0)
            Dim z As Single = Math.Cos(0)
            Points(0).Position = New DirectX.Vector3(x * Radius + Center.X, Center.Y, z * Radius + Center.Z)
            q = 1
            'Disc
            For i As Int32 = 1 To Points.Length - 1 Step 2
                ' Outer ring from q = 1. With 10 vertices, odd indices 1, 3, 5, 7 and 9 get 72°,
                ' 144°, 216°, 288° and 360°.
                x = Math.Sin(q * theta)
                z = Math.Cos(q * theta)
                Points(i).Position = New DirectX.Vector3(x * Radius + Center.X, Center.Y, z * Radius + Center.Z)
                q += 1
                Minimum = Vector3.Min(Minimum, Points(i).Position)
                Maximum = Vector3.Max(Maximum, Points(i).Position)
            Next
            ' q restarts so that inner point 2 shares the angle of outer point 1, and so on,
            ' giving the zigzag matched pairs.
            q = 1
            theta = 2 * Math.PI / (Points.Length \ 2)
            'Inside
            For i As Int32 = 2 To (Points.Length - 1) Step 2
                x = Math.Sin(q * theta)
                z = Math.Cos(q * theta)
                ' Inner radius is Radius − W; a W of Radius or more puts the inner ring at or past
                ' the centre.
                Points(i).Position = New DirectX.Vector3(x * (Radius - W) + Center.X, Center.Y, z * (Radius - W) + Center.Z)
                q += 1
                Minimum = Vector3.Min(Minimum, Points(i).Position)
                Maximum = Vector3.Max(Maximum, Points(i).Position)
            Next
            bbOX._Min = Minimum
            bbOX._Max = Maximum
            bbOX._MinBack = Minimum
            bbOX._MaxBack = Maximum
            BBSPHERE.CenterVar = (Minimum + Maximum) * 0.5F
            BBSPHERE.centerback = BBSPHERE.CenterVar
            BBSPHERE.Radius = MathAide.Distance(Minimum, Maximum) / 2
        End If
    End Sub

    ''' <summary>
    ''' Draws only while created and enabled, rebuilding the matrix first if a transform property
    ''' changed. Afterwards it restores the cull mode, vertex-colour and alpha-blend states it
    ''' overrides.
    ''' </summary>
    Public Sub Render()
        If Created1 And enabl Then
            ' Both branches end with the device world set to Mat, because the colon keeps the
            ' assignment inside the Then branch too.
            If trans Then CalculateTransformation() : CoreReference.World = Mat Else CoreReference.World = Mat
            Dim CullMode As Direct3D.Cull = CoreReference.CullMode
            Dim ColorVertex As Boolean = CoreReference.RenderManager.ColorVertex
            Dim AlphaBlendEnable As Boolean = CoreReference.RenderManager.AlphaBlendEnable
            ' Culling is off so the flat strip is visible from either side.
            CoreReference.CullMode = Direct3D.Cull.None
            ' Vertex colours drive the output rather than the material, which is set to an empty
            ' Material just below.
            CoreReference.RenderManager.ColorVertex = True
            Dim Mater As New Direct3D.Material
            CoreReference.DeviceVar.Material = Mater
            ' Blending is turned on only when the line colour's alpha is below 255, for example A
            ' = 128. An opaque colour forces it off for this draw.
            If Col.A < 255 Then
                CoreReference.RenderManager.AlphaBlendEnable = True
            Else
                CoreReference.RenderManager.AlphaBlendEnable = False
            End If

            CoreReference.DeviceVar.VertexFormat = Direct3D.CustomVertex.PositionColored.Format
            ' A strip of n vertices yields n − 2 triangles, so 6 vertices draw 4.
            CoreReference.DeviceVar.DrawUserPrimitives(Direct3D.PrimitiveType.TriangleStrip, Points.Length - 2, Points)
            ' Restores the saved states so later draws by other objects see them unchanged.
            CoreReference.CullMode = CullMode
            CoreReference.RenderManager.ColorVertex = ColorVertex
            CoreReference.RenderManager.AlphaBlendEnable = AlphaBlendEnable
        End If
    End Sub
    ''' <summary>
    ''' Holds the live bounds in _Min and _Max and the untransformed ones in _MinBack and _MaxBack.
    ''' </summary>
    Private bbOX As BoundingBox
    Public Property BoundingBox() As BoundingBox Implements IWorldObject.BoundingBox
        Get
            Return bbOX
        End Get
        Set(ByVal Value As BoundingBox)
            bbOX = Value
        End Set
    End Property

    ''' <summary>
    ''' centerback is the untransformed centre, and CenterVar is the transformed one.
    ''' </summary>
    Private BBSPHERE As BoundingSphere
    Public Property BoundingSphere() As BoundingSphere Implements IWorldObject.BoundingSphere
        Get
            Return BBSPHERE
        End Get
        Set(ByVal Value As BoundingSphere)
            BBSPHERE = Value
        End Set
    End Property
    Public ReadOnly Property Created() As Boolean Implements IResource.Created
        Get
            Return Created1
        End Get
    End Property
    Public ReadOnly Property Disposed() As Boolean Implements IResource.Disposed
        Get
            Return disposedValue
        End Get
    End Property
    Private enabl As Boolean = True
    Public Property Enabled() As Boolean Implements IResource.Enabled
        Get
            Return enabl
        End Get
        Set(ByVal Value As Boolean)
            enabl = Value
        End Set
    End Property
    Public Event Loading As IResource.LoadingEventHandler Implements IResource.Loading
    Private Lname As String
    Public Property Name() As String Implements IWorldObject.Name
        Get
            Return Lname
        End Get
        Set(ByVal Value As String)
            Lname = Value
        End Set
    End Property
    Private outterRot As Vector3
    ''' <summary>
    ''' Each transform setter from here on only sets the dirty flag; the matrix is rebuilt on the
    ''' next Render, not at assignment.
    ''' </summary>
    Public Property ORX() As Single Implements IWorldObject.ORX
        Get
            Return outterRot.X
        End Get
        Set(ByVal Value As Single)
            outterRot.X = Value
            trans = True
        End Set
    End Property
    Public Property ORY() As Single Implements IWorldObject.ORY
        Get
            Return outterRot.Y
        End Get
        Set(ByVal Value As Single)
            outterRot.Y = Value
            trans = True
        End Set
    End Property
    Public Property ORZ() As Single Implements IWorldObject.ORZ
        Get
            Return outterRot.Z
        End Get
        Set(ByVal Value As Single)
            outterRot.Z = Value
            trans = True
        End Set
    End Property
    Public Property OuterRotation() As Vector3 Implements IWorldObject.OuterRotation
        Get
            Return outterRot
        End Get
        Set(ByVal Value As Vector3)
            outterRot = Value
            trans = True
        End Set
    End Property
    Private pos As Vector3
    Public Property Position() As Vector3 Implements IWorldObject.Position
        Get
            Return pos
        End Get
        Set(ByVal Value As Vector3)
            pos = Value
            trans = True
        End Set
    End Property
    Private rot As Vector3
    Public Property Rotation() As Vector3 Implements IWorldObject.Rotation
        Get
            Return rot
        End Get
        Set(ByVal Value As Vector3)
            rot = Value
            trans = True
        End Set
    End Property
    Public Property RX() As Single
        Get
            Return rot.X
        End Get
        Set(ByVal Value As Single)
            rot.X = Value
            trans = True
        End Set
    End Property
    Public Property RY() As Single
        Get
            Return rot.Y
        End Get
        Set(ByVal Value As Single)
            rot.Y = Value
            trans = True
        End Set
    End Property
    Public Property RZ() As Single
        Get
            Return rot.Z
        End Get
        Set(ByVal Value As Single)
            rot.Z = Value
            trans = True
        End Set
    End Property
    Private sca As Vector3
    Public Property Scale() As Vector3 Implements IWorldObject.Scale
        Get
            Return sca
        End Get
        Set(ByVal Value As Vector3)
            sca = Value
            trans = True
        End Set
    End Property
    Public Property SX() As Single Implements IWorldObject.SX
        Get
            Return sca.X
        End Get
        Set(ByVal Value As Single)
            sca.X = Value
            trans = True
        End Set
    End Property
    Public Property SY() As Single Implements IWorldObject.SY
        Get
            Return sca.Y
        End Get
        Set(ByVal Value As Single)
            sca.Y = Value
            trans = True
        End Set
    End Property
    Public Property SZ() As Single Implements IWorldObject.SZ
        Get
            Return sca.Z
        End Get
        Set(ByVal Value As Single)
            sca.Z = Value
            trans = True
        End Set
    End Property
    Public ReadOnly Property Transformed() As Boolean Implements IWorldObject.Transformed
        Get
            Return trans
        End Get
    End Property
    ''' <summary>
    ''' Reading returns the last composed matrix. Setting marks the object dirty, so the next Render
    ''' rebuilds Mat from position, rotation and scale and replaces the assigned value.
    ''' </summary>
    Public Property World() As Matrix Implements IWorldObject.World
        Get
            Return Mat
        End Get
        Set(ByVal Value As Matrix)
            Mat = Value
            trans = True
        End Set
    End Property
    Public Property X() As Single Implements IWorldObject.X
        Get
            Return pos.X
        End Get
        Set(ByVal Value As Single)
            pos.X = Value
            trans = True
        End Set
    End Property
    Public Property Y() As Single Implements IWorldObject.Y
        Get
            Return pos.Y
        End Get
        Set(ByVal Value As Single)
            pos.Y = Value
            trans = True
        End Set
    End Property
    Public Property Z() As Single Implements IWorldObject.Z
        Get
            Return pos.Z
        End Get
        Set(ByVal Value As Single)
            pos.Z = Value
            trans = True
        End Set
    End Property
#Region "IDisposable Support"
    ''' <summary>
    ''' Free runs only for an explicit Dispose. The flag is set either way, so later calls do
    ''' nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Me.Free()
            End If
        End If
        Me.disposedValue = True
    End Sub
    Private disposedValue As Boolean

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
