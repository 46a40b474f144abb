' Simulates and draws a cloud of point-sprite particles as a world object driven by the core's
' frame loop. Create hooks OnFrameMove onto CoreReference.FrameMove, prepares the texture and
' allocates a vertex buffer sized for MaxNumberOfParticles. On each frame move, Effect runs the
' selected effect callback, which may add or change particles, then advances and culls them and
' copies the survivors into the buffer. Render saves the render manager's states, applies this
' system's blend, point-scale and Z settings, draws the live points as a point list under
' LocalWorld, and then restores the saved states. The needsupdate flag links the two paths, so
' Render steps the simulation itself when no frame move has run since the last draw. Free and
' Dispose release the buffer, unhook the handler and drop the texture.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel

Public Class ParticleSystem
    Implements IWorldObject

#Region "Variables and Consts"
    ''' <summary>
    ''' Array returned by VertexBuffer.Lock in Effect, holding one position and colour per surviving
    ''' particle from the last update; BoundingBox and Render read it.
    ''' </summary>
    Friend Vertex() As CustomVertex.PositionColored
    ''' <summary>
    ''' Capacity of the vertex buffer allocated in Create, and the upper bound accepted by
    ''' NumberOfParticles.
    ''' </summary>
    Public Const MaxNumberOfParticles As Integer = 10000
    ''' <summary>
    ''' Requested particle count, kept between 0 and MaxNumberOfParticles by its setter; Effect
    ''' draws whatever the callback leaves in Vertices.
    ''' </summary>
    Friend numpart As Integer
    Friend Texture1 As Texture
    ''' <summary>
    ''' Current particle list; Effect replaces it on every update with a new list that holds only
    ''' the survivors.
    ''' </summary>
    Friend Vertices As List(Of Particle)
    Private Position1 As Vector3
    Private Rotation1 As Vector3
    Private Scale1 As Vector3
    Private LocalWorld As Matrix
    Private ParentMatrix1 As Matrix
    ''' <summary>
    ''' Backs both the Range property and the BoundingSphere radius.
    ''' </summary>
    Private Velocity1 As Single
    Private ColorTransparent As Integer
    Private Name1 As String
    Private TextureFile1 As String
    Private Created1 As Boolean
    Private Visible1 As Boolean
    Private Transformed1 As Boolean
    Private PartSize As Single
    Friend AlphaEnable1, lighting1 As Boolean
    Friend SOURCE As Blend
    Friend dest As Blend
    Friend Scalepoint1 As Boolean
    Friend zenable1 As Boolean
    Friend ScaleA1, scaleb1, scalec1 As Single
    Friend ScaleTexture1 As Boolean
    Friend VertexBuffer As VertexBuffer
    ''' <summary>
    ''' Backs the Velocity property; Range uses Velocity1 instead.
    ''' </summary>
    Friend Velocity2 As Single
    ''' <summary>
    ''' Per-update effect routine bound by PredefinedEffect; Effect invokes it before it moves any
    ''' particle.
    ''' </summary>
    Friend mycallback As UpdateParticles
    ''' <summary>
    ''' Number of particles that survived the last Effect pass, which is also the number of vertices
    ''' written to the buffer.
    ''' </summary>
    Friend numberofleft As Integer
    ''' <summary>
    ''' Effect passes the Vertices field by reference, so a callback that assigns a new list to
    ''' Particles replaces the system's own list before Effect walks it.
    ''' </summary>
    Public Delegate Sub UpdateParticles(ByVal e As ParticleSystem, ByRef Particles As List(Of Particle))
#End Region

#Region "Element(s) Specific Render States"
    Public BlendOperation1 As BlendOperation

#End Region

#Region "ElementGeneral Prtoperties"
    ''' <summary>
    ''' Cache that is reset and refilled on every read of BoundingBox.
    ''' </summary>
    Private bb As BoundingBox

    ''' <summary>
    ''' The box is recomputed on each read from the vertex array last written by Effect, so it
    ''' follows the particles in local coordinates as of the last update. The back corners start
    ''' equal to the live ones, and assignments through the private setter are discarded.
    ''' </summary>
    Public Property BoundingBox() As BoundingBox Implements IPhysics.BoundingBox
        Get
            bb = Nothing
            Dim b As Microsoft.DirectX.Vector3
            Dim a As Microsoft.DirectX.Vector3
            Direct3D.Geometry.ComputeBoundingBox(Vertex, CustomVertex.PositionColored.Format, b, a)
            bb._Min = b
            bb._Max = a
            bb._MaxBack = bb._Max
            bb._MinBack = bb._Min
            Return bb
        End Get
        Private Set(ByVal Value As BoundingBox)

        End Set
    End Property
    ''' <summary>
    ''' The centre is Position and the radius is Range rather than anything measured from the
    ''' particles, so changing Range resizes the sphere.
    ''' </summary>
    Public Property BoundingSphere() As BoundingSphere Implements IPhysics.BoundingSphere
        Get
            Return New BoundingSphere() With {.CenterVar = Position1, .RadiusVar = Velocity1}
        End Get
        Private Set(ByVal Value As BoundingSphere)

        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property NumberOfLiveParticles() As Integer
        Get
            Return numberofleft
        End Get
    End Property

    <Category("Render State Attributes"), DisplayName("Blend Operation")> _
    Public Property BlendOperation() As BlendOperation
        Get
            Return BlendOperation1
        End Get
        Set(ByVal value As BlendOperation)
            BlendOperation1 = value
        End Set
    End Property

    <Browsable(False)> _
      Public ReadOnly Property Created() As Boolean Implements IResource.Created
        Get
            Return Created1
        End Get
    End Property
    <Browsable(False)> _
    Public ReadOnly Property Disposed() As Boolean Implements IResource.Disposed
        Get
            Return disposedValue
        End Get
    End Property
    <Category("Behavior")> _
    Public Property Enabled() As Boolean Implements IRenderable.Enabled
        Get
            Return Visible1
        End Get
        Set(ByVal value As Boolean)
            Visible1 = value
        End Set
    End Property
    Public Property Name() As String Implements IWorldObject.Name
        Get
            Return Name1
        End Get
        Set(ByVal value As String)
            Name1 = value
        End Set
    End Property
    ''' <summary>
    ''' Every transform setter raises Transformed, but LocalWorld changes only when
    ''' CalculateTransformation or Update runs, so owners must call one of them before a new
    ''' position, rotation or scale shows in Render.
    ''' </summary>
    <Browsable(False)> _
    Public Property Position() As Vector3 Implements IWorldObject.Position
        Get
            Return Position1
        End Get
        Set(ByVal value As Vector3)
            Position1 = value
            Transformed1 = True
        End Set
    End Property
    Public Property Rotation() As Vector3 Implements IWorldObject.Rotation
        Get
            Return Rotation1
        End Get
        Set(ByVal value As Vector3)
            Rotation1 = value
            Transformed1 = True
        End Set
    End Property
    <Category("Transformation"), DisplayName("Rotation X")> _
    Public Property RX() As Single
        Get
            Return Rotation1.X1
        End Get
        Set(ByVal value As Single)
            Rotation1.X1 = value
            Transformed1 = True
        End Set
    End Property

    <Category("Transformation"), DisplayName("Rotation Y")> _
    Public Property RY() As Single
        Get
            Return Rotation1.Y1
        End Get
        Set(ByVal value As Single)
            Rotation1.Y1 = value
            Transformed1 = True
        End Set
    End Property

    <Category("Transformation"), DisplayName("Rotation Z")> _
    Public Property RZ() As Single
        Get
            Return Rotation1.Z1
        End Get
        Set(ByVal value As Single)
            Rotation1.Z1 = value
            Transformed1 = True
        End Set
    End Property
    Public Property Scale() As Vector3 Implements IWorldObject.Scale
        Get
            Return Scale1
        End Get
        Set(ByVal value As Vector3)
            Scale1 = value
            Transformed1 = True
        End Set
    End Property
    Property SX() As Single Implements IWorldObject.SX
        Get
            Return Scale1.X1
        End Get
        Set(ByVal value As Single)
            Scale1.X1 = value
            Transformed1 = True
        End Set
    End Property
    Property SY() As Single Implements IWorldObject.SY
        Get
            Return Scale1.Y1
        End Get
        Set(ByVal value As Single)
            Scale1.Y1 = value
            Transformed1 = True
        End Set
    End Property
    <Category("Transformation"), DisplayName("Scale Z")> _
    Public Property SZ() As Single Implements IWorldObject.SZ
        Get
            Return Scale1.Z1
        End Get
        Set(ByVal value As Single)
            Scale1.Z1 = value
            Transformed1 = True
        End Set
    End Property
    <Browsable(False)> _
    Public ReadOnly Property Transformed() As Boolean Implements IWorldObject.Transformed
        Get
            Return Transformed1
        End Get
    End Property
    <Browsable(False)> _
    Public Property World() As Matrix Implements IWorldObject.World
        Get
            Return LocalWorld
        End Get
        Set(ByVal Value As Matrix)

            ' Assigning a matrix directly counts as an up-to-date transform, so Transformed is
            ' cleared and position, rotation and scale are not consulted.
            LocalWorld = Value
            Transformed1 = False
        End Set
    End Property
    <Category("Transformation"), DisplayName("Position X")> _
    Public Property X() As Single Implements IWorldObject.X
        Get
            Return Position1.X1
        End Get
        Set(ByVal value As Single)
            Position1.X1 = value
            Transformed1 = True
        End Set
    End Property
    <Category("Transformation"), DisplayName("Position Y")> _
     Public Property Y() As Single Implements IWorldObject.Y
        Get
            Return Position1.Y1
        End Get
        Set(ByVal value As Single)
            Position1.Y1 = value
            Transformed1 = True
        End Set
    End Property
    <Category("Transformation"), DisplayName("Position Z")> _
    Public Property Z() As Single Implements IWorldObject.Z
        Get
            Return Position1.Z1
        End Get
        Set(ByVal value As Single)
            Position1.Z1 = value
            Transformed1 = True
        End Set
    End Property
    <Browsable(False)> _
     Public Property ParentMatrix() As Matrix
        Get
            Return ParentMatrix1
        End Get
        Set(ByVal Value As Matrix)
            ' A zero matrix is ignored and the previous parent is kept; the constructor starts it
            ' at identity.
            If Value <> Matrix.Zero Then
                ParentMatrix1 = Value
            End If
        End Set
    End Property
#End Region

#Region "Parameters"
    <Category("Behavior")> _
    Public Property Range() As Single
        Get
            Return Velocity1
        End Get
        Set(ByVal value As Single)
            Velocity1 = value
        End Set
    End Property
    <Category("Behavior")> _
    Public Property Velocity() As Single
        Get
            Return Velocity2
        End Get
        Set(ByVal value As Single)
            Velocity2 = value
        End Set
    End Property
    <Browsable(False)> _
   Public Property Texture() As Texture
        Get
            Return Texture1
        End Get
        Set(ByVal value As Texture)
            Texture1 = value
        End Set
    End Property
    <Category("Render State Attributes"), DisplayName("Particle Size")> _
    Public Property ParticleSize() As Single
        Get

            Return PartSize
        End Get
        Set(ByVal Value As Single)
            ' Negative sizes are ignored and the previous size stays.
            If Value >= 0 Then
                PartSize = Value
            End If
        End Set
    End Property
    <Browsable(False)> _
     Public Property TextureFilePath() As String
        Get
            Return TextureFile1
        End Get
        Set(ByVal value As String)
            TextureFile1 = value
        End Set
    End Property
    <Category("Render State Attributes"), DisplayName("Scale Texture")> _
    Public Property ScaleTexture() As Boolean
        Get
            Return ScaleTexture1
        End Get
        Set(ByVal value As Boolean)
            ScaleTexture1 = value
        End Set
    End Property
#End Region

#Region "Renderstate Properties"
    <Category("Render State Attributes"), DisplayName("Enable Point Scale")> _
    Public Property EnablePointScale() As Boolean
        Get

            Return Scalepoint1
        End Get
        Set(ByVal value As Boolean)
            Scalepoint1 = value
        End Set
    End Property
    <Category("Render State Attributes"), DisplayName("Enable Z Writing")> _
    Public Property EnableZWriting() As Boolean
        Get
            Return zenable1
        End Get
        Set(ByVal value As Boolean)
            zenable1 = value
        End Set
    End Property
    <Category("Render State Attributes"), DisplayName("Destination Blend")> _
    Public Property DestinationBlend() As Blend
        Get

            Return dest
        End Get
        Set(ByVal value As Blend)
            dest = value
        End Set
    End Property

    <Category("Render State Attributes"), DisplayName("Source Blend")> _
    Public Property SourceBlend() As Blend
        Get

            Return SOURCE
        End Get
        Set(ByVal value As Blend)
            SOURCE = value
        End Set
    End Property

    <Category("Render State Attributes"), DisplayName("Enable Light Calculations")> _
    Public Property EnableLightCalculations() As Boolean
        Get

            Return lighting1
        End Get
        Set(ByVal value As Boolean)
            lighting1 = value
        End Set
    End Property
    <Category("Render State Attributes"), DisplayName("Alpha Blending Enabled")> _
    Public Property EnableAlphaBlending() As Boolean
        Get

            Return AlphaEnable1
        End Get
        Set(ByVal value As Boolean)
            AlphaEnable1 = value
        End Set
    End Property
#End Region

#Region "Other Properties"
    <Category("Behavior"), DisplayName("Number of Particles")> _
    Public Property NumberOfParticles() As Integer
        Get

            Return numpart
        End Get
        Set(ByVal Value As Integer)
            ' Out-of-range values such as -1 or 10001 are dropped silently and the old count
            ' stays.
            If Value >= 0 And Value <= MaxNumberOfParticles Then
                numpart = Value
            End If
        End Set
    End Property
#End Region

#Region "Other PointScale Properties"
    <Category("Render State Attributes"), DisplayName("Scale A")> _
    Public Property ScaleA() As Single
        Get

            Return ScaleA1
        End Get
        Set(ByVal value As Single)
            ' ScaleA, ScaleB and ScaleC share this rule: negative values are ignored and the
            ' previous factor stays.
            If value >= 0 Then
                ScaleA1 = value
            End If
        End Set
    End Property
    <Category("Render State Attributes"), DisplayName("Scale B")> _
    Public Property ScaleB() As Single
        Get
            Return scaleb1
        End Get
        Set(ByVal value As Single)
            If value >= 0 Then
                scaleb1 = value
            End If
        End Set
    End Property
    <Category("Render State Attributes"), DisplayName("Scale C")> _
    Public Property ScaleC() As Single
        Get
            Return scalec1
        End Get
        Set(ByVal value As Single)
            If value >= 0 Then
                scalec1 = value
            End If
        End Set
    End Property
#End Region

#Region "Create"
    ''' <summary>
    ''' An empty particle system of the predefined effect EffectType, drawn with the texture that
    ''' Create loads from TextureFile (none when "") with TransparentColor as its colour key.
    ''' </summary>
    Public Sub New(ByVal TextureFile As String, ByVal TransparentColor As Integer, ByVal EffectType As CustomParticleEffect.CustomParticleType)
        ' Identity matrices and unit scale make a new system draw at the origin, untransformed,
        ' until Position, Rotation or Scale change.
        Vertices = New List(Of Particle)
        Scale1 = New Vector3(1, 1, 1)
        LocalWorld = Matrix.Identity
        ParentMatrix1 = Matrix.Identity
        Visible1 = True
        TextureFile1 = TextureFile
        ColorTransparent = TransparentColor
        ' Setting the property binds mycallback for the predefined effects, so the callback is
        ' chosen here, before Create.
        PredefinedEffect = EffectType
        ' Fire480 brings its own count, 480 particles, and a range; the modeler's Fire button sets
        ' neither.
        If EffectType = CustomParticleEffect.CustomParticleType.Fire480 Then
            numpart = 480
            Velocity1 = 4
        End If
    End Sub
    ''' <summary>
    ''' As above, drawn with Texture.
    ''' </summary>
    Public Sub New(ByVal Texture As Texture, ByVal EffectType As CustomParticleEffect.CustomParticleType)
        ' Delegates with an empty path and a zero colour key, then stores the supplied texture
        ' over the field.
        Me.New("", 0, EffectType)
        Texture1 = Texture
    End Sub


    Public Sub Create() Implements IResource.Create
        ' The handler is attached first, so if texture creation below throws it is removed again
        ' and a failed Create leaves no FrameMove subscription. Without a core, nothing is
        ' allocated and Created stays False.
        If CoreReference IsNot Nothing Then
            AddHandler CoreReference.FrameMove, AddressOf OnFrameMove
        Else
            Debugger.Log(0, "Particle System Warning", "No instance of the Core Class whas found, this object needs a Initialized Core to work and create resources. You call Create after a valid core has been initialized.")
            Exit Sub
        End If

        ' Only a texture object that is assigned but not yet created is rebuilt, from TextureFile1
        ' and the colour key given to the constructor; a texture that is already created is used
        ' as it is.
        If Me.Texture IsNot Nothing AndAlso Texture1.Created = False Then

            Texture1 = Nothing

            Texture1 = Nimbus.Texture.CreateNewTexture(TextureFile1, 0, 0, ColorTransparent, Usage.None, Pool.Managed, Format.Unknown, Filter.Linear, "Unknamed")

            Try
                Texture1.Create()
            Catch ex As Exception
                RemoveHandler CoreReference.FrameMove, AddressOf OnFrameMove
                Throw New TextureException("Could not create the specified texture resource.")
            End Try

            ' The texture stage modulates the vertex diffuse colour with the texture colour, so
            ' each particle's CurrentColor tints its sprite.
            Me.Texture.TextureStage.AlphaArgument0 = TextureArgument.Diffuse
            Me.Texture.TextureStage.AlphaArgument1 = TextureArgument.TextureColor
            Me.Texture.TextureStage.AlphaOperation = TextureOperation.SelectArg2
            Me.Texture.TextureStage.ColorArgument0 = TextureArgument.Diffuse
            Me.Texture.TextureStage.ColorArgument1 = TextureArgument.TextureColor
            Me.Texture.TextureStage.ColorOperation = TextureOperation.Modulate

        End If
        ' The buffer is sized once for MaxNumberOfParticles, so Effect can write any survivor
        ' count up to that without reallocating. Points usage marks it for point-list drawing, and
        ' WriteOnly matches Effect, which only writes into it.
        VertexBuffer = New VertexBuffer(GetType(CustomVertex.PositionColored), MaxNumberOfParticles, CoreReference.Direct3DDevice, Usage.Points Or Usage.WriteOnly, CustomVertex.PositionColored.Format, Pool.Managed)
        Created1 = True
        ' Raising Transformed makes the owner compute LocalWorld before the first draw.
        Transformed1 = True
    End Sub
#End Region

#Region "Core Dispatch Code"
    Private Sub OnFrameMove(ByVal ElapsedTime As Double)
        ' A zero step would freeze movement and ageing, so it is replaced by 1 and that frame
        ' advances the particles by one whole time unit.
        If ElapsedTime = 0 Then
            ElapsedTime = 1
        End If
        Effect(ElapsedTime)

        ' Clearing the flag tells Render that this frame's update is done, so Render draws without
        ' stepping again.
        needsupdate = False
    End Sub
#End Region

#Region "Descirmentaly Defined Effects"


    Dim MyPrivateParticleeffectType As CustomParticleEffect.CustomParticleType
    ''' <summary>
    ''' The Select binds mycallback only for FireEffect, FireSmoke, SphericalExplosion, Implosion
    ''' and WaveFlare. Other and any unlisted type are stored with the existing callback left in
    ''' place.
    ''' </summary>
    Public Property PredefinedEffect() As CustomParticleEffect.CustomParticleType
        Get
            Return MyPrivateParticleeffectType
        End Get
        Set(ByVal value As CustomParticleEffect.CustomParticleType)
            If Not value = CustomParticleEffect.CustomParticleType.Other Then
                Select Case value
                    Case CustomParticleEffect.CustomParticleType.Other
                        Throw New ArgumentException("This initializer can only create Predefined Particle Effects. Please use the appropiate initializer to create your custom particle effect.")
                    Case CustomParticleEffect.CustomParticleType.FireEffect
                        mycallback = AddressOf CustomParticleEffect.FireEffect

                    Case CustomParticleEffect.CustomParticleType.FireSmoke
                        mycallback = AddressOf CustomParticleEffect.FireSmoke
                    Case CustomParticleEffect.CustomParticleType.SphericalExplosion
                        mycallback = AddressOf CustomParticleEffect.SphericalExplosion
                    Case CustomParticleEffect.CustomParticleType.Implosion
                        mycallback = AddressOf CustomParticleEffect.Implosion
                    Case CustomParticleEffect.CustomParticleType.WaveFlare
                        mycallback = AddressOf CustomParticleEffect.Waveflare
                End Select
            End If
            MyPrivateParticleeffectType = value
        End Set
    End Property
#End Region

#Region "Render effect and render Code"
    Friend Sub Effect(ByVal ElapsedTime As Double)
        ' The callback runs first, so particles it spawns in this step are moved, aged and tested
        ' in the same pass.
        mycallback.Invoke(Me, Vertices)
        Dim w As Integer
        Dim newvertices As New List(Of Particle)
        For Each p As Particle In Vertices
            ' Example: a Direction of length 1, a Velocity of 2, an ElapsedTime of 0.5 and p.t of
            ' 10 add 1 × 2 × 0.5 / 10 = 0.1 to Live, and the next line moves Position by Direction
            ' × 1.
            p.Live += p.Direction.Length() * p.Velocity * ElapsedTime / p.t
            p.Position += p.Direction * p.Velocity * CSng(ElapsedTime)
            ' Live is passed as the blend weight between the initial and final colours.
            p.CurrentColor = ColorOperator.Lerp(p.InitialColor1, p.FinalColor1, p.Live)
            ' Survival is tested on distance from the local origin. A particle at (6, 8, 0) has
            ' length 10, so it is dropped when p.t is 10, because the test is strict.
            p.Alive = p.Position.Length() < p.t
            If p.Alive Then
                newvertices.Add(p)
            End If
        Next
        Vertices = Nothing
        Vertices = newvertices
        numberofleft = newvertices.Count
        ' The lock covers exactly numberofleft vertices, so the returned array has that length and
        ' Render's Vertex.Length test skips drawing when no particle survived.
        Vertex = VertexBuffer.Lock(0, GetType(CustomVertex.PositionColored), 0, numberofleft)

        For w = 0 To newvertices.Count - 1
            With Vertex(w)
                ' The position is copied component by component into a DirectX vector, because the
                ' particle keeps its own vector type.
                .Position = New Microsoft.DirectX.Vector3(newvertices.Item(w).Position.X1, newvertices.Item(w).Position.Y1, newvertices.Item(w).Position.Z1)
                .Color = newvertices.Item(w).CurrentColor
            End With
        Next
        ' The buffer must be unlocked after each Lock before Render can draw from it.
        VertexBuffer.Unlock()
    End Sub

    ''' <summary>
    ''' Render sets this after each draw and OnFrameMove clears it. If it is still set at the next
    ''' Render, no frame move happened in between, so Render steps the effect itself with its own
    ''' ElapsedTime.
    ''' </summary>
    Dim needsupdate As Boolean
    ''' <summary>
    ''' These fields hold the render manager's previous states only during Render, between the save
    ''' block and the restore block.
    ''' </summary>
    Private POINTSCARE1, POINTSCALE2, POINTSCALE3 As Single
    Private AlphaEnable2, lighting2 As Boolean
    Private sourceblend2, destblend2 As Blend
    Private pointspriteenable2, pointscaleenable2 As Boolean
    Private pointsize2 As Single
    Private zenable2 As Boolean
    Private blendop As BlendOperation
    Public Sub Render(ByVal ElapsedTime As Double)
        ' A disabled system neither draws nor advances through Render, and needsupdate keeps its
        ' value.
        If Visible1 Then
            If needsupdate Then
                Effect(ElapsedTime)
            End If
            Dim CLIPPING, COLORVERTEX, FOG As Boolean
            Dim MyWrapCoords As WrapCoordinates
            With CoreReference.RenderManager
                CLIPPING = .Clipping
                COLORVERTEX = .ColorVertex
                MyWrapCoords = CoreReference.RenderManager.Wrap0
                FOG = .FogEnabled
                ' Clipping, vertex colour, wrapping on texture stage 0 and fog are switched off
                ' for the point draw and restored after it.
                .Clipping = False
                .ColorVertex = False
                CoreReference.RenderManager.Wrap0 = WrapCoordinates.Disabled
                .FogEnabled = False

                AlphaEnable2 = .AlphaBlendEnable
                lighting2 = .Lighting
                sourceblend2 = .SourceBlend
                destblend2 = .DestinationBlend
                pointspriteenable2 = .PointSpriteEnable
                pointscaleenable2 = .PointScaleEnable
                pointsize2 = .PointSize
                zenable2 = .ZWriteEnable
                blendop = .BlendOperation
                POINTSCARE1 = .PointScaleA
                POINTSCALE2 = .PointScaleB
                POINTSCALE3 = .PointScaleC
                .AlphaBlendEnable = AlphaEnable1
                .Lighting = lighting1
                .BlendOperation = BlendOperation1
                .ZWriteEnable = zenable1
                .SourceBlend = SOURCE
                .DestinationBlend = dest
                ' Point sprites follow ScaleTexture. PointScaleEnable, together with ScaleA,
                ' ScaleB and ScaleC, lets Direct3D size each point by its distance from the
                ' camera.
                .PointSpriteEnable = ScaleTexture1
                .PointScaleEnable = Scalepoint1
                .PointSize = PartSize

                Dim MinPointSize2 As Single = .MinPointSize
                ' A minimum of 0 lets distance scaling shrink points below the device's previous
                ' minimum; that minimum is kept in MinPointSize2 and restored below.
                .MinPointSize = 0
                .PointScaleA = ScaleA1
                .PointScaleB = scaleb1
                .PointScaleC = scalec1

                If Texture1 IsNot Nothing AndAlso Texture1.Created Then
                    Texture.Render()
                End If

                If Vertex.Length > 0 Then


                    ' The vertex format and stream source must be set before DrawPrimitives; the
                    ' stream reads the buffer that Effect filled.
                    CoreReference.Direct3DDevice.VertexFormat = VertexFormats.Position Or VertexFormats.Diffuse 'This must go before
                    CoreReference.Direct3DDevice.SetStreamSource(0, VertexBuffer, 0) 'This must go before 'DO NOT CHANGE SIZE in this sub, as well with VertexBuffer. Unpredictable
                    CoreReference.World = LocalWorld


                    ' The count comes from Vertices, which Effect keeps equal to the number of
                    ' vertices written, and LocalWorld is the world matrix set above, so the
                    ' object's transform applies to every point.
                    CoreReference.Direct3DDevice.DrawPrimitives(PrimitiveType.PointList, 0, Vertices.Count)

                End If
                ' The saved states are put back so later objects see the device as it was; the
                ' world matrix is reset to identity rather than to its earlier value.
                CoreReference.RenderManager.Wrap0 = MyWrapCoords
                .Clipping = CLIPPING
                .AlphaBlendEnable = AlphaEnable2
                .Lighting = lighting2
                .BlendOperation = blendop
                .ZWriteEnable = zenable2
                .SourceBlend = sourceblend2
                .DestinationBlend = destblend2
                .PointSpriteEnable = pointspriteenable2
                .PointScaleEnable = pointscaleenable2
                .PointSize = pointsize2
                .MinPointSize = MinPointSize2
                .PointScaleA = POINTSCARE1
                .PointScaleB = POINTSCALE2
                .PointScaleC = POINTSCALE3
                CoreReference.World = Matrix.Identity
                .ColorVertex = COLORVERTEX
                .FogEnabled = FOG
            End With

            needsupdate = True
        End If
    End Sub

#End Region

#Region "Destructors"
    Private disposedValue As Boolean

    ''' <summary>
    ''' Free runs first to release the buffer and the frame handler. The vertex array and texture
    ''' are dropped only when disposing is True, while the disposed flag is set on either path.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Me.Free()
                If Vertex IsNot Nothing AndAlso Vertex.Length Then
                    Vertex = Nothing
                End If
                If Texture IsNot Nothing Then
                    If Not Texture.Disposed Then
                        Texture.Dispose()
                    End If
                    Texture = Nothing
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IResource.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Releases only the device buffer and the frame subscription, leaving the texture and all
    ''' settings in place.
    ''' </summary>
    Public Sub Free() Implements IResource.Free
        If VertexBuffer IsNot Nothing Then
            If Not VertexBuffer.Disposed Then
                VertexBuffer.Dispose()
            End If
            VertexBuffer = Nothing
        End If
        If CoreReference IsNot Nothing Then
            RemoveHandler CoreReference.FrameMove, AddressOf OnFrameMove
        End If

    End Sub
    Public Event Loading As IResource.LoadingEventHandler Implements IResource.Loading
#End Region

    Dim OuterRot As Vector3
#Region "Member Functions"
    ''' <summary>
    ''' Calculates an internal transformation Matrix within the Object instance and Sets it to the World properti and sets Transformed to False.
    ''' </summary>
    Public Sub CalculateTransformation() Implements IWorldObject.CalculateTransformation
        ' RotationYawPitchRoll takes yaw, pitch and roll, so the Y angle is yaw, X is pitch and Z
        ' is roll. With DirectX row vectors, the product rotates a vertex first, then scales it
        ' along the world axes, then translates it. For example, Position (5, 0, 0) with unit
        ' scale and zero rotation gives a pure translation matrix.
        Dim m As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.RotationYawPitchRoll(Rotation1.Y1, Rotation1.X1, Rotation1.Z1)
        LocalWorld = Microsoft.DirectX.Matrix.Multiply(m, Microsoft.DirectX.Matrix.Scaling(Scale1.X1, Scale1.Y1, Scale1.Z1))

        LocalWorld = Microsoft.DirectX.Matrix.Multiply(LocalWorld, Microsoft.DirectX.Matrix.Translation(Position1.X1, Position1.Y1, Position1.Z1))
        Transformed1 = False
    End Sub
    Public Sub Update() Implements IWorldObject.Update
        ' Recomputes LocalWorld and clears Transformed through CalculateTransformation.
        CalculateTransformation()
    End Sub

    ''' <summary>
    ''' The outer rotation setters raise Transformed in the same way as the other transform setters.
    ''' </summary>
    Private Property ITransformable_ORX() As Single Implements ITransformable.ORX
        Get
            Return OuterRot.X1
        End Get
        Set(ByVal value As Single)
            OuterRot.X1 = value
            Transformed1 = True
        End Set
    End Property

    Private Property ITransformable_ORY() As Single Implements ITransformable.ORY
        Get
            Return OuterRot.Y1
        End Get
        Set(ByVal value As Single)
            OuterRot.Y1 = value
            Transformed1 = True
        End Set
    End Property

    Private Property ITransformable_ORZ() As Single Implements ITransformable.ORZ
        Get
            Return OuterRot.Z1
        End Get
        Set(ByVal value As Single)
            OuterRot.Z1 = value
            Transformed1 = True
        End Set
    End Property

    Private Property ITransformable_OuterRotation() As Vector3 Implements ITransformable.OuterRotation
        Get
            Return OuterRot
        End Get
        Set(ByVal value As Vector3)
            OuterRot = value
            Transformed1 = True
        End Set
    End Property

#End Region
End Class
