' Draws a textured quad with Direct3D and can turn it to face the camera around one axis or fully.
' Create builds the vertex and index buffers from the four corners in Vertx, computes a local
' bounding box and sphere from them, and prepares the texture stage and the alpha-blend render
' state. Render stores the current camera, rebuilds LocalWorld through CalculateTransformation
' (scale, camera-facing rotation, then translation), moves the bounding volumes to match, and
' draws two triangles. Create must run before Render, because Render uses VB, IB and
' billboardRenderState, which only Create assigns. Free and Dispose release the buffers, and
' Dispose also releases the texture.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Nimbus.CollisionDetection
''' <summary>
''' Members tagged ICollidable, IResource and ITransformable are accepted with only IWorldObject
''' listed, so IWorldObject must inherit those interfaces.
''' </summary>
Public Class Billboard
    Implements IWorldObject
    ''' <summary>
    ''' Render binds this texture only while its Created flag is True. Create and the Texture setter
    ''' both replace Nothing with an empty Texture, so after either call this field is set.
    ''' </summary>
    Friend Texture1 As Texture
#Region " Fields "
    ''' <summary>
    ''' Position plus one set of texture coordinates, matching CustomVertex.PositionTextured; Create
    ''' and Render spell out the same flags inline.
    ''' </summary>
    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Texture1
    ' The quad's four corners: a unit square about the origin, scaled by Width and Height in
    ' CalculateTransformation.
    Friend Vertx() As CustomVertex.PositionTextured = New CustomVertex.PositionTextured() {New CustomVertex.PositionTextured(-0.5F, -0.5F, 0, 0, 1), New CustomVertex.PositionTextured(-0.5F, 0.5F, 0, 0, 0), New CustomVertex.PositionTextured(0.5F, 0.5F, 0, 1, 0), New CustomVertex.PositionTextured(0.5F, -0.5F, 0, 1, 1)}
    Friend Pos3() As Microsoft.DirectX.Vector3
    Friend Position1 As Microsoft.DirectX.Vector3
    Friend Rotation1 As Microsoft.DirectX.Vector3
    Friend Size1 As SizeF
    Friend Indices() As Short
    ''' <summary>
    ''' Both buffers are created in Create and released by Free.
    ''' </summary>
    Friend VB As VertexBuffer
    Friend IB As IndexBuffer
    ''' <summary>
    ''' The box and sphere keep a back copy of their local values. CalculateTransformation rebuilds
    ''' the world values from those copies, so the transforms do not pile up from call to call.
    ''' </summary>
    Friend BoundingBox1 As BoundingBox
    Friend boundingsphere1 As BoundingSphere
    Friend Collidable As Boolean
    Friend CollisionMode1 As CollisionMode
    Friend Created1 As Boolean
    Friend Enabled1 As Boolean
    ''' <summary>
    ''' CalculateTransformation and Update set this to False, and the ITransformable.Transformed
    ''' property returns it.
    ''' </summary>
    Friend GotTransformed As Boolean
    Friend LocalWorld As Matrix
    ''' <summary>
    ''' Compared with "=", so a combined value such as X Or Y (3) matches no branch in
    ''' CalculateTransformation and gets only scale and translation.
    ''' </summary>
    Friend Alignment1 As BillboardAlignment
    Private name1 As String
    <CLSCompliantAttribute(False)> _
     Public Property BoundingSphere() As BoundingSphere Implements IWorldObject.BoundingSphere
        Get
            Return boundingsphere1
        End Get
        Set(ByVal value As BoundingSphere)
            boundingsphere1 = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Built in Create: lighting off and source-alpha blending.
    ''' </summary>
    Private billboardRenderState As RenderState
    ''' <summary>
    ''' The last camera passed to Render. It stays Nothing until the first Render, and until then
    ''' CalculateTransformation skips all rotation.
    ''' </summary>
    Private BillboardCamera As Camera
    ''' <summary>
    ''' Values are single bits, so the Flags attribute allows OR-ing them, but the transform code
    ''' only matches exact single values.
    ''' </summary>
    <Flags()> _
    Public Enum BillboardAlignment
        X = 1
        Y = 2
        XYZ = 4
        ' The modeler's name for facing the camera on every axis.
        Face_Camera = XYZ
    End Enum
#Region " Properties "
    <CLSCompliantAttribute(False)> _
    Public Property Name() As String Implements IWorldObject.Name
        Get
            Return name1
        End Get
        Set(ByVal value As String)
            ' In VB, Nothing compares equal to "", so both empty and Nothing are ignored and the
            ' old name is kept.
            If value <> "" Then
                name1 = value
            End If
        End Set
    End Property
    <System.ComponentModel.Category("Behavior")> _
    Public Property Alignment() As BillboardAlignment
        Get
            Return Alignment1
        End Get
        Set(ByVal value As BillboardAlignment)
            Alignment1 = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property Position() As Nimbus.Vector3 Implements IWorldObject.Position
        Get
            Return CType(Position1, Nimbus.Vector3)
        End Get
        Set(ByVal value As Nimbus.Vector3)
            ' Replaces all three components at once, through the conversion between Nimbus.Vector3
            ' and the DirectX vector.
            Position1 = CType(value, Microsoft.DirectX.Vector3)
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property Rotation() As Nimbus.Vector3
        Get
            Return CType(Rotation1, Nimbus.Vector3)
        End Get
        Set(ByVal value As Nimbus.Vector3)
            ' Rotation1 is used twice in CalculateTransformation: it is added to the camera's view
            ' direction, and its components are used as per-axis angles in radians.
            Rotation1 = CType(value, Microsoft.DirectX.Vector3)
        End Set
    End Property
    ''' <summary>
    ''' Changes to RX, RY and RZ show up only at the next CalculateTransformation or Update.
    ''' </summary>
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Rotation X")> _
    Public Property RX() As Single
        Get
            Return Rotation1.X
        End Get
        Set(ByVal Value As Single)
            Rotation1.X = Value

        End Set
    End Property
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Rotation Y")> _
    Public Property RY() As Single
        Get
            Return Rotation1.Y
        End Get
        Set(ByVal Value As Single)
            Rotation1.Y = Value

        End Set
    End Property
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Rotation Z")> _
    Public Property RZ() As Single
        Get
            Return Rotation1.Z
        End Get
        Set(ByVal Value As Single)
            Rotation1.Z = Value

        End Set
    End Property
    ''' <summary>
    ''' Width scales the quad's X and Height scales its Y. Z scale is always 1, since the quad is
    ''' flat.
    ''' </summary>
    <System.ComponentModel.Category("Transformation")> _
    Public Property Scale() As SizeF
        Get
            Return Size1
        End Get
        Set(ByVal Value As SizeF)
            Size1 = Value

        End Set
    End Property
    <System.ComponentModel.Category("Transformation")> _
    Public Property Width() As Single Implements IWorldObject.SX
        Get
            Return Size1.Width
        End Get
        Set(ByVal Value As Single)
            Size1.Width = Value

        End Set
    End Property
    <System.ComponentModel.Category("Transformation")> _
    Public Property Height() As Single Implements IWorldObject.SY
        Get
            Return Size1.Height
        End Get
        Set(ByVal Value As Single)
            Size1.Height = Value

        End Set
    End Property
    ''' <summary>
    ''' A matrix assigned here lasts only until the next CalculateTransformation or Update, which
    ''' rebuild LocalWorld from position, rotation and size.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Property World() As Matrix Implements IWorldObject.World
        Get
            Return LocalWorld
        End Get
        Set(ByVal Value As Matrix)
            LocalWorld = Value
        End Set
    End Property
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Position X")> _
    Public Property X() As Single Implements IWorldObject.X
        Get
            Return Position1.X
        End Get
        Set(ByVal Value As Single)
            Position1.X = Value

        End Set
    End Property
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Position Y")> _
    Public Property Y() As Single Implements IWorldObject.Y
        Get
            Return Position1.Y
        End Get
        Set(ByVal Value As Single)
            Position1.Y = Value

        End Set
    End Property
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Position Z")> _
    Public Property Z() As Single Implements IWorldObject.Z
        Get
            Return Position1.Z
        End Get
        Set(ByVal Value As Single)
            Position1.Z = Value

        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Created() As Boolean Implements Nimbus.IResource.Created
        Get
            Return Created1
        End Get
    End Property
    <System.ComponentModel.Category("Behavior")> _
    Public Property Enabled() As Boolean Implements IResource.Enabled
        Get
            Return Enabled1
        End Get
        Set(ByVal Value As Boolean)
            Enabled1 = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False), CLSCompliantAttribute(False)> _
    Public Property BoundingBox() As BoundingBox Implements ICollidable.BoundingBox
        Get
            Return BoundingBox1
        End Get
        Set(ByVal Value As BoundingBox)
            ' Replacing the box also replaces its _MinBack and _MaxBack, which later transforms
            ' start from.
            BoundingBox1 = Value

        End Set
    End Property
    Public Property TexturePath() As String
        Get
            ' Returns "" when no texture exists yet.
            If Not IsNothing(Texture1) Then
                Return Texture1.FilePath
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            ' With no texture yet, loads one from the path at once. Any exception is dropped,
            ' leaving Texture1 as Nothing and discarding the path.
            If IsNothing(Texture1) Then
                Try
                    Texture1 = Nimbus.Texture.CreateNewTexture(Value, 0, 0, 0, Usage.None, Pool.Managed, Microsoft.DirectX.Direct3D.Format.Unknown, Filter.Linear, "Unknamed")
                Catch e As Exception

                End Try
            Else
                ' An existing texture only records the new path here. Create loads from it only
                ' while that texture is not yet created.
                Texture1.FilePath = Value
            End If
        End Set
    End Property
    Public Property Texture() As Texture
        Get
            Return Texture1
        End Get
        Set(ByVal Value As Texture)
            ' Nothing disposes any current texture and puts an empty Texture in its place, so the
            ' stage setup below never touches Nothing.
            If Value Is Nothing Then
                If Not IsNothing(Texture1) Then
                    Texture1.Dispose()
                    Texture1 = New Texture
                Else
                    Texture1 = New Texture
                End If
            Else
                Texture1 = Value
            End If
            ' Color and alpha both come straight from the texture, so vertex color and lighting
            ' have no effect. Create repeats this because it may itself make a new texture.
            Texture1.TextureStage.AlphaArgument1 = TextureArgument.TextureColor
            Texture1.TextureStage.AlphaOperation = TextureOperation.SelectArg1
            Texture1.TextureStage.ColorArgument1 = TextureArgument.TextureColor
            Texture1.TextureStage.ColorOperation = TextureOperation.SelectArg1
        End Set
    End Property
#End Region

    Public Sub Create() Implements Nimbus.IResource.Create
        ' Managed pool, so Direct3D keeps a system copy of the data. WriteOnly, because the data
        ' is only uploaded and never read back.
        VB = New VertexBuffer(GetType(CustomVertex.PositionTextured), Vertx.Length, StrongInternals.CoreReference.Direct3DDevice, Usage.WriteOnly, VertexFormats.Position Or VertexFormats.Texture1, Pool.Managed)
        VB.SetData(Vertx, 0, LockFlags.None)
        ' Two triangles, 0-1-2 (bottom-left, top-left, top-right) and 2-3-0, both clockwise when
        ' seen from negative Z. Direct3D's default culling treats clockwise as the front face.
        Indices = New Short() {0, 1, 2, 2, 3, 0}
        IB = New IndexBuffer(GetType(Short), Indices.Length, StrongInternals.CoreReference.Direct3DDevice, Usage.WriteOnly, Pool.Managed)
        IB.SetData(Indices, 0, LockFlags.None)
        Dim max, min As Microsoft.DirectX.Vector3
        ' For the unit square this gives min (-0.5,-0.5,0) and max (0.5,0.5,0).
        Direct3D.Geometry.ComputeBoundingBox(Vertx, VertexFormats.Position Or VertexFormats.Texture1, min, max)
        BoundingBox1 = New BoundingBox
        BoundingBox1._Min = CType(min, Vector3)
        BoundingBox1._Max = CType(max, Vector3)
        ' The back copies keep the untransformed corners for CalculateTransformation to start from
        ' on every call.
        BoundingBox1._MinBack = BoundingBox1._Min
        BoundingBox1._MaxBack = BoundingBox1._Max
        boundingsphere1 = New BoundingSphere
        Dim centervar As New Microsoft.DirectX.Vector3
        ' The four corners average to the origin, so the center is (0,0,0) and the radius is
        ' sqrt(0.25+0.25) ≈ 0.707. CalculateTransformation later moves only the center; the radius
        ' keeps this local value.
        boundingsphere1.Radius = Direct3D.Geometry.ComputeBoundingSphere(Vertx, VertexFormats.Position Or VertexFormats.Texture1, centervar)
        boundingsphere1.centerback = CType(centervar, Vector3)
        boundingsphere1.CenterVar = CType(centervar, Vector3)
        ' Makes sure Texture1 exists, so the stage setup and Render's Created check have an object
        ' to work on.
        If IsNothing(Texture1) Then
            Texture1 = New Texture
        End If
        ' Loads only a texture that has a path and is not yet loaded. A load error is dropped, so
        ' the billboard is still created, and Render binds the texture only if its Created flag is
        ' True.
        If Not Texture1.Created And Texture1.FilePath <> "" Then
            Try
                Texture1.Create()
            Catch e As Exception
            End Try
        End If
        Texture1.TextureStage.AlphaArgument1 = TextureArgument.TextureColor
        Texture1.TextureStage.AlphaOperation = TextureOperation.SelectArg1
        Texture1.TextureStage.ColorArgument1 = TextureArgument.TextureColor
        Texture1.TextureStage.ColorOperation = TextureOperation.SelectArg1
        ' With lighting off, the texture shows as it is. The blend gives src*a + dest*(1-a); for
        ' example, a texel alpha of 0.25 gives 25% texture over 75% background.
        billboardRenderState = New RenderState
        billboardRenderState.Lighting = False
        billboardRenderState.AlphaBlendEnable = True
        billboardRenderState.SourceBlend = Blend.SourceAlpha
        billboardRenderState.DestinationBlend = Blend.InvSourceAlpha
        ' Set last, after buffers, bounds and state are all in place.
        Created1 = True
    End Sub
    Public Sub Reload()
        ' Runs Create again, which rebuilds the buffers and render state and resets the bounding
        ' volumes to their local values.
        Create()
    End Sub
    ''' <summary>
    ''' Copies the fields into a new instance. Array fields such as Vertx and Indices are copied by
    ''' reference, so both billboards share the same arrays. The texture goes through CopyTo, and
    ''' Create then rebuilds the buffers and overwrites the copied bounding box and sphere with
    ''' local values.
    ''' </summary>
    Public Function Clone() As Billboard
        Dim ReturnBillboard As New Billboard
        ReturnBillboard.Alignment1 = Me.Alignment1
        ReturnBillboard.BillboardCamera = Me.BillboardCamera
        ReturnBillboard.BoundingBox1 = Me.BoundingBox1
        ReturnBillboard.boundingsphere1 = Me.boundingsphere1
        ReturnBillboard.Collidable = Me.Collidable
        ReturnBillboard.CollisionMode1 = Me.CollisionMode1
        ReturnBillboard.Created1 = Me.Created1
        ReturnBillboard.disposedValue = Me.disposedValue
        ReturnBillboard.Enabled1 = Me.Enabled1
        ReturnBillboard.GotTransformed = Me.GotTransformed
        ReturnBillboard.Indices = Me.Indices
        ReturnBillboard.Vertx = Me.Vertx
        ReturnBillboard.LocalWorld = Me.LocalWorld
        ReturnBillboard.name1 = Me.name1
        ReturnBillboard.OuterRotation = Me.OuterRotation
        ReturnBillboard.Pos3 = Me.Pos3
        ReturnBillboard.Position1 = Me.Position1
        ReturnBillboard.Rotation1 = Me.Rotation1
        ReturnBillboard.Size1 = Me.Size1
        Call Texture1.CopyTo(ReturnBillboard.Texture1)
        ReturnBillboard.Create()

        Return ReturnBillboard
    End Function
    Public Sub Render(ByVal CurrentView As Camera)
        ' A disabled billboard draws nothing and does not store the camera.
        If Enabled1 = False Then
            Return
        End If
        ' Stored before CalculateTransformation, which reads this camera's target, position and
        ' view.
        BillboardCamera = CurrentView
        CalculateTransformation()
        ' Sends the freshly built LocalWorld, through the World property, as the device world
        ' transform.
        StrongInternals.CoreReference.World = World
        StrongInternals.CoreReference.Direct3DDevice.VertexFormat = VertexFormats.Position Or VertexFormats.Texture1
        ' Stream 0, offset 0, with the buffer and index list Create built.
        StrongInternals.CoreReference.Direct3DDevice.SetStreamSource(0, VB, 0)
        StrongInternals.CoreReference.Direct3DDevice.Indices = IB
        billboardRenderState.ApplyStage()
        If Texture1.Created = True Then Texture1.Render()
        ' Base vertex 0, min index 0, 4 vertices, start index 0, 2 triangles, which uses all 6
        ' indices.
        StrongInternals.CoreReference.Direct3DDevice.DrawIndexedPrimitives(PrimitiveType.TriangleList, 0, 0, Vertx.Length, 0, 2)
        ' Cleared afterwards, so objects drawn later do not pick up this billboard's texture or
        ' material.
        StrongInternals.CoreReference.Texture = Nothing
        StrongInternals.CoreReference.Material = Nothing
    End Sub
    Public Sub Free() Implements Nimbus.IResource.Free
        ' Checking Disposed allows Free to be called more than once. The texture is left alone;
        ' only Dispose releases it.
        If Not VB Is Nothing AndAlso VB.Disposed = False Then
            VB.Dispose()
        End If
        If Not IB Is Nothing AndAlso IB.Disposed = False Then
            IB.Dispose()
        End If
    End Sub
#Region " Transformation Code "
    Private ReadOnly Property Transformed() As Boolean Implements Nimbus.ITransformable.Transformed
        Get
            Return GotTransformed
        End Get
    End Property
    Public Sub CalculateTransformation() Implements IWorldObject.CalculateTransformation
        ' Trace for Y alignment: camera at (-10,0,0) looking at the origin, with zero Rotation,
        ' gives ProjectedVector (10,0,0). X > 0 and atan(0/10) = 0, so the quad turns π/2 about Y.
        ' When X is 0, the Else branch runs, where Z/X is a floating-point infinity and Atan gives
        ' ±π/2.
        If Not IsNothing(BillboardCamera) Then
            Dim ProjectedVector As Microsoft.DirectX.Vector3 = Rotation1 + Microsoft.DirectX.Vector3.Subtract(CType(BillboardCamera.Target1, Microsoft.DirectX.Vector3), CType(BillboardCamera.Position1, Microsoft.DirectX.Vector3))
            LocalWorld = Matrix.Identity
            ' Managed DirectX uses row vectors, so in Multiply(A, B) A is applied first. The order
            ' is therefore: scale, then rotations, then translation.
            LocalWorld.Scale(Size1.Width, Size1.Height, 1)
            If Alignment1 = BillboardAlignment.Y Then 'y aligned
                If ProjectedVector.X > 0 Then
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationY(-Math.Atan(ProjectedVector.Z / ProjectedVector.X) + (Math.PI / 2)))
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationX(Rotation1.X))
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationZ(Rotation1.Z))
                Else
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationY(-Math.Atan(ProjectedVector.Z / ProjectedVector.X) - (Math.PI / 2)))
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationX(Rotation1.X))
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationZ(Rotation1.Z))
                End If
            ElseIf Alignment1 = BillboardAlignment.X Then 'x aligned
                ' X alignment uses the same scheme around X, with Y in place of X in the ratio.
                ' The user's Y and Z angles come before and after the facing turn.
                If ProjectedVector.Y > 0 Then
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationY(Rotation1.Y))
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationX(Math.Atan(ProjectedVector.Z / ProjectedVector.Y) - (Math.PI / 2)))
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationZ(Rotation1.Z))
                Else
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationY(Rotation1.Y))
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationX(Math.Atan(ProjectedVector.Z / ProjectedVector.Y) + (Math.PI / 2)))
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationZ(Rotation1.Z))
                End If
            ElseIf Alignment1 = BillboardAlignment.XYZ Then 'full billboarding
                ' Inverting the view matrix gives the camera's own orientation. Applying its
                ' rotation after the user's yaw, pitch and roll keeps the quad parallel to the
                ' screen from any angle.
                Dim ViewMtrx As Matrix = Matrix.Invert(BillboardCamera.CameraView)
                LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationYawPitchRoll(Rotation1.Y, Rotation1.X, Rotation1.Z))
                LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationQuaternion(ViewMtrx.QuaternionRotation))
            End If
        Else
            ' Without a camera, Rotation1 and Alignment1 are ignored, and only size and position
            ' apply.
            LocalWorld = Matrix.Identity
            LocalWorld.Scale(Size1.Width, Size1.Height, 1)
        End If
        ' Translation comes last, so all rotation happens about the quad's center.
        LocalWorld = Matrix.Multiply(LocalWorld, Matrix.Translation(CType(Position1, Vector3)))
        ' Both corners are rebuilt from the local back copies with the full world matrix.
        BoundingBox1._Max = Vector3.TransformCoordinate(Me.BoundingBox._MaxBack, LocalWorld)
        BoundingBox1._Min = Vector3.TransformCoordinate(Me.BoundingBox._MinBack, LocalWorld)
        boundingsphere1.CenterVar = Vector3.TransformCoordinate(boundingsphere1.centerback, LocalWorld)
        GotTransformed = False
    End Sub
    Public Sub Update() Implements IWorldObject.Update
        If Not IsNothing(BillboardCamera) Then
            ' Same computation as CalculateTransformation, line for line; any change must be made
            ' in both.
            Dim ProjectedVector As Microsoft.DirectX.Vector3 = Rotation1 + Microsoft.DirectX.Vector3.Subtract(CType(BillboardCamera.Target1, Microsoft.DirectX.Vector3), CType(BillboardCamera.Position1, Microsoft.DirectX.Vector3))
            LocalWorld = Matrix.Identity
            LocalWorld.Scale(Size1.Width, Size1.Height, 1)
            If Alignment1 = BillboardAlignment.Y Then 'y aligned
                If ProjectedVector.X > 0 Then
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationY(-Math.Atan(ProjectedVector.Z / ProjectedVector.X) + (Math.PI / 2)))
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationX(Rotation1.X))
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationZ(Rotation1.Z))
                Else
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationY(-Math.Atan(ProjectedVector.Z / ProjectedVector.X) - (Math.PI / 2)))
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationX(Rotation1.X))
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationZ(Rotation1.Z))
                End If
            ElseIf Alignment1 = BillboardAlignment.X Then 'x aligned
                If ProjectedVector.Y > 0 Then
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationY(Rotation1.Y))
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationX(Math.Atan(ProjectedVector.Z / ProjectedVector.Y) - (Math.PI / 2)))
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationZ(Rotation1.Z))
                Else
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationY(Rotation1.Y))
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationX(Math.Atan(ProjectedVector.Z / ProjectedVector.Y) + (Math.PI / 2)))
                    LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationZ(Rotation1.Z))
                End If
            ElseIf Alignment1 = BillboardAlignment.XYZ Then 'full billboarding
                Dim ViewMtrx As Matrix = Matrix.Invert(BillboardCamera.CameraView)
                LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationYawPitchRoll(Rotation1.Y, Rotation1.X, Rotation1.Z))
                LocalWorld = Matrix.Multiply(LocalWorld, Matrix.RotationQuaternion(ViewMtrx.QuaternionRotation))
            End If
        Else
            LocalWorld = Matrix.Identity
            LocalWorld.Scale(Size1.Width, Size1.Height, 1)
        End If
        LocalWorld = Matrix.Multiply(LocalWorld, Matrix.Translation(CType(Position1, Vector3)))
        BoundingBox1._Max = Vector3.TransformCoordinate(Me.BoundingBox._MaxBack, LocalWorld)
        BoundingBox1._Min = Vector3.TransformCoordinate(Me.BoundingBox._MinBack, LocalWorld)
        boundingsphere1.CenterVar = Vector3.TransformCoordinate(boundingsphere1.centerback, LocalWorld)
        GotTransformed = False
    End Sub
    Private Property TransformableRotation() As Vector3 Implements Nimbus.ITransformable.Rotation

        Set(ByVal Value As Vector3)

        End Set
        Get

        End Get
    End Property
    Private Property SZ() As Single Implements Nimbus.ITransformable.SZ
        Set(ByVal Value As Single)

        End Set
        Get

        End Get
    End Property

    Private Property TransformableScale() As Nimbus.Vector3 Implements Nimbus.ITransformable.Scale
        Set(ByVal Value As Nimbus.Vector3)

        End Set
        Get

        End Get
    End Property
#End Region
#Region " Disposing "
    Dim disposedValue As Boolean = False        ' To detect redundant calls
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property Disposed() As Boolean Implements IResource.Disposed
        Get
            Return disposedValue
        End Get
    End Property


    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IResource.Dispose
        ' Dispose(True) frees the buffers and a created texture. SuppressFinalize tells the
        ' garbage collector that no finalizer run is needed.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Only the first call releases anything; later calls do nothing.
        If Not Me.disposedValue Then
            If disposing Then
                Free()
                ' The texture is disposed only if it was created; an empty or failed texture is
                ' skipped.
                If Not IsNothing(Texture1) AndAlso Texture1.Created Then
                    Texture1.Dispose()
                End If
            End If
        End If
        ' Set even when disposing is False, so a later Dispose(True) will not release the buffers
        ' or the texture.
        Me.disposedValue = True
    End Sub
#End Region

    Private Property ORX() As Single Implements Nimbus.ITransformable.ORX
        Set(ByVal Value As Single)

        End Set
        Get

        End Get
    End Property

    Private Property ORY() As Single Implements Nimbus.ITransformable.ORY
        Set(ByVal Value As Single)

        End Set
        Get

        End Get
    End Property

    Private Property ORZ() As Single Implements Nimbus.ITransformable.ORZ
        Set(ByVal Value As Single)

        End Set
        Get

        End Get
    End Property

    Private Property OuterRotation() As Nimbus.Vector3 Implements Nimbus.ITransformable.OuterRotation
        Set(ByVal Value As Nimbus.Vector3)

        End Set
        Get

        End Get
    End Property

    Public Event Loading As IResource.LoadingEventHandler Implements IResource.Loading

End Class
