Imports System.Drawing

Namespace Nimbus2D
''' <summary>
''' Holds a texture and a Direct3D sprite. The constructors only record settings and never touch the
''' device. Create builds the device objects, and Free releases them while keeping the settings, so
''' Create can be called again.
''' </summary>
Public Class Sprite 'The Namespace is called: Nimbus.Nimbus2D
    Implements IDisposable

    'NOVEMBER 12 2004
    'Public pass throug objects to be able to stack transformations.
    Friend xloc As Single
    Friend yloc As Single
    Friend zloc As Single
    Friend xrot As Single
    Friend yrot As Single
    Friend zrot As Single
    'The Sprite
    Friend _sprite As Microsoft.DirectX.Direct3D.Sprite


    ' the texture
    Friend _texture As Texture
    Private TransparentColor1 As Color = Color.Transparent
    Private Width1 As Single
    Private Height1 As Single
    Private FilePath1 As String
    Friend SpriteFlags1 As Microsoft.DirectX.Direct3D.SpriteFlags = Microsoft.DirectX.Direct3D.SpriteFlags.AlphaBlend
    Private Rec As New Rectangle
    Friend Created1 As Boolean
    Friend LowRess As Boolean 'for 3.8 threatment is just for compatibility

    'All new friends
    Friend Visible1 As Boolean = True
    Friend Name1 As String = "Sprite"


    Private BitmapCopy As Bitmap
    Private frombitmap As Boolean

    <System.ComponentModel.Category("Misc")> _
 Public Property Name() As String
        Get
            Return Name1
        End Get
        Set(ByVal Value As String)
            ' Empty names are ignored. Nothing is ignored too, because VB compares Nothing as
            ' equal to "".
            If Value <> "" Then Name1 = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property Created() As Boolean
        Get
            Return Created1
        End Get
    End Property
    ''' <summary>Determines if the object sholuld be rendered, you must create manually the sprite before calling this.</summary>
    ''' <value>Boolean Property</value>
    <System.ComponentModel.Category("Behavior")> Public Property Enabled() As Boolean
        Get
            Return Visible1
        End Get
        Set(ByVal Value As Boolean)
            Visible1 = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Property Texture() As Texture
        Get
            Return _texture
        End Get
        Set(ByVal Value As Texture)
            _texture = Value
        End Set
    End Property
    <System.ComponentModel.DisplayName("File"), System.ComponentModel.Category("Misc")> Public Property FilePath() As String
        Get
            Return FilePath1
        End Get
        Set(ByVal Value As String)
            FilePath1 = Value
        End Set
    End Property


    ''' <summary>
    ''' You can change this value this way:     Sprite.TransparentColor = Color.Black
    ''' </summary>
    ''' <remarks>You need to write this BEFORE or AFTER the creation of the sprite</remarks>
    ''' <value>Color</value>
    ''' <returns>Color</returns>
    <System.ComponentModel.Category("Behavior"), System.ComponentModel.DisplayName("Transparent Color")> Public Property TransparentColor() As Color
        Get
            Return TransparentColor1
        End Get
        Set(ByVal Value As Color)
            TransparentColor1 = Value
        End Set
    End Property

    ''' <summary>Change Height of Sprite</summary>
    ''' <returns>Sprite.Height</returns>
    ''' <value>singles value</value>
    <System.ComponentModel.Category("Transformation")> Public Property Height() As Single
        Get
            Return Height1
        End Get
        Set(ByVal Value As Single)
            Height1 = Value
            ' CInt rounds halves to even, so 10.5 gives 10 and 11.5 gives 12. Height1 keeps the
            ' exact value, and that value is the one used for drawing.
            Rec.Height = CInt(Value)
        End Set
    End Property

    ''' <remarks>this value can be changed any time, however the sprite transparent color is determined by this at the creation of the sprite</remarks>
    <System.ComponentModel.Category("Transformation")> Public Property Width() As Single
        Get
            Return Width1
        End Get
        Set(ByVal Value As Single)
            Width1 = Value
            Rec.Width = CInt(Value)
        End Set
    End Property

    ''' <remarks>this value can be changed any time, however some transformations could cause unexpected behavior</remarks>
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Position X")> Public Property X() As Single
        Get
            Return xloc
        End Get
        Set(ByVal value As Single)
            xloc = value
            Rec.X = CInt(value)
        End Set
    End Property
    ''' <remarks>This value can be changed any time, however some transformations could cause unexpected behavior</remarks>
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Position Y")> Public Property Y() As Single
        Get
            Return yloc
        End Get
        Set(ByVal value As Single)
            yloc = value
            Rec.Y = CInt(value)
        End Set
    End Property

    ''' <summary>Changes the impact Of a Transformation depending on the Z axis'</summary>
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Position Z")> Public Property Z() As Single
        Get
            Return zloc
        End Get
        Set(ByVal value As Single)
            zloc = value
        End Set
    End Property

    ''' <summary>Transforms the Sprite on the X plane</summary>
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Rotation X")> Public Property RX() As Single
        Get
            Return xrot
        End Get
        Set(ByVal value As Single)
            xrot = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Property Position() As Vector3
        Get
            Return New Vector3(xloc, yloc, zloc)
        End Get
        Set(ByVal Value As Vector3)
            xloc = Value.X
            yloc = Value.Y
            zloc = Value.Z
            ' CInt throws OverflowException outside the Int32 range, for example at 3E+9. The
            ' catch keeps the new float position. If only Y overflows, Rec.X is already updated
            ' and Rec.Y keeps its old value.
            Try
                Rec.X = CInt(xloc)
                Rec.Y = CInt(yloc)
            Catch Ex As OverflowException
            End Try
        End Set
    End Property

    ''' <summary>Transforms the Sprite on the Y plane</summary>
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Rotation Y")> Public Property RY() As Single
        Get
            Return yrot
        End Get
        Set(ByVal value As Single)
            yrot = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property Rotation() As Vector3
        Get
            Return New Vector3(xrot, yrot, zrot)
        End Get
        Set(ByVal Value As Vector3)
            xrot = Value.X
            yrot = Value.Y
            zrot = Value.Z

        End Set
    End Property
    ''' <summary>
    '''' Transforms the Sprite on the Z plane
    ''' </summary>
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Rotation Z")> Public Property RZ() As Single
        Get
            Return zrot
        End Get
        Set(ByVal value As Single)
            zrot = value
        End Set
    End Property
    ''' <summary>
    ''' Changes the DisplaySize Of a Sprite
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property Scale() As Vector3
        Get
            Return New Vector3(Width1, Height1, 1)
        End Get
        Set(ByVal Value As Vector3)
            ' Changes only the drawn size. Rec keeps its old width and height, and Value.Z is
            ' ignored, so the getter always reports Z as 1.
            Width1 = Value.X
            Height1 = Value.Y
        End Set
    End Property


    <System.ComponentModel.Category("Transformation")> Public Property Size() As Rectangle
        Get
            Return Rec
        End Get
        Set(ByVal value As Rectangle)
            ' Sets only the rectangle. Render reads Width1, Height1, xloc and yloc, so setting
            ' Size does not move or resize what is drawn.
            Rec = value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property Disposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property
    ''' <summary>
    ''' Height comes before width in the arguments, the reverse of the Width and Height order used
    ''' when the texture is loaded.
    ''' </summary>
    Public Sub New(ByVal TextureFilePath As String, ByVal SpriteHeight As Single, ByVal SpriteWidth As Single, Optional ByVal Use4BitChannel As Boolean = False)
        Height1 = SpriteHeight
        Width1 = SpriteWidth
        FilePath1 = TextureFilePath
        TransparentColor1 = Color.Empty
        LowRess = Use4BitChannel
    End Sub

    ''' <summary>
    ''' With this constructor, width and height stay 0 and TransparentColor stays Color.Transparent,
    ''' not Color.Empty. Create therefore takes the colour-keyed branch.
    ''' </summary>
    Public Sub New(ByVal Bitmap As Bitmap)
        frombitmap = True
        BitmapCopy = Bitmap
    End Sub
    Public Sub New(ByVal Bitmap As Bitmap, ByVal SpriteHeight As Single, ByVal SpriteWidth As Single)
        frombitmap = True
        Height1 = SpriteHeight
        Width1 = SpriteWidth
        TransparentColor1 = Color.Empty
        BitmapCopy = Bitmap
    End Sub
    Public Sub New(ByVal Bitmap As Bitmap, ByVal SpriteHeight As Single, ByVal SpriteWidth As Single, ByVal SpriteTransparentColor As Color)
        frombitmap = True
        Height1 = SpriteHeight
        Width1 = SpriteWidth
        TransparentColor1 = SpriteTransparentColor
        BitmapCopy = Bitmap
    End Sub
    Public Sub New(ByVal TextureFilePath As String, ByVal SpriteTransparentColor As Color, ByVal SpriteHeight As Single, ByVal SpriteWidth As Single, Optional ByVal Use4BitChannel As Boolean = False)
        Height1 = SpriteHeight
        Width1 = SpriteWidth
        TransparentColor1 = SpriteTransparentColor
        FilePath1 = TextureFilePath
        LowRess = Use4BitChannel
    End Sub
    Public Sub New(ByVal TextureFilePath As String, ByVal SpriteTransparentColor As Color, ByVal SpriteHeight As Single, ByVal SpriteWidth As Single, ByVal SpriteRenderFlags As Microsoft.DirectX.Direct3D.SpriteFlags, Optional ByVal Use4BitChannel As Boolean = False)
        Height1 = SpriteHeight
        Width1 = SpriteWidth
        TransparentColor1 = SpriteTransparentColor
        SpriteFlags1 = SpriteRenderFlags
        FilePath1 = TextureFilePath
        LowRess = Use4BitChannel
    End Sub
    Public Sub New(ByVal TextureFilePath As String, ByVal SpriteHeight As Single, ByVal SpriteWidth As Single, ByVal SpriteRenderFlags As Microsoft.DirectX.Direct3D.SpriteFlags, Optional ByVal Use4BitChannel As Boolean = False)
        Height1 = SpriteHeight
        Width1 = SpriteWidth
        SpriteFlags1 = SpriteRenderFlags
        FilePath1 = TextureFilePath
        TransparentColor1 = Color.Empty
        LowRess = Use4BitChannel
    End Sub
    ''' <summary>
    ''' If the supplied texture is already created, Create only builds the Direct3D sprite and loads
    ''' nothing.
    ''' </summary>
    Public Sub New(ByVal Texture As Texture, ByVal SpriteHeight As Single, ByVal SpriteWidth As Single)
        Height1 = SpriteHeight
        Width1 = SpriteWidth
        _texture = Texture
    End Sub
    'NOVEMBER 12 2004
    Public Function Clone() As Sprite
        Dim txt As Texture = Nothing
        _texture.CopyTo(txt)
        Dim st As New Sprite(txt, Height, Width)
        st.Created1 = Created1
        st.disposedValue = disposedValue
        st.FilePath1 = FilePath1
        st.Height1 = Me.Height
        st.Name = Me.Name
        st.LowRess = Me.LowRess
        st.Rec = Rec
        st.SpriteFlags1 = SpriteFlags1
        st.TransparentColor1 = TransparentColor1
        st.Visible1 = Visible1
        st.Width1 = Width1
        st._sprite = New Microsoft.DirectX.Direct3D.Sprite(StrongInternals.CoreReference.DeviceVar)
        st.xloc = xloc
        st.xrot = xrot
        st.yloc = yloc
        st.yrot = yrot
        st.zloc = zloc
        st.zrot = zrot
        Return st
    End Function
    ''' <summary>
    ''' Needs the core device. Every call builds a new Direct3D sprite, but the texture is loaded
    ''' only when it is not yet created.
    ''' </summary>
    Public Sub Create()
        If Not _sprite Is Nothing AndAlso Not _sprite.Disposed Then _sprite.Dispose()
        _sprite = New Microsoft.DirectX.Direct3D.Sprite(StrongInternals.CoreReference.Direct3DDevice)
        If _texture Is Nothing Then _texture = New Texture()
        If Not _texture.Created Then
            ' A FilePath of Nothing also counts as empty here, so the bitmap branch is taken.
            If FilePath1 = "" Then 'Works only when the data is loaded from a bitmap
                If Not LowRess Then
                    ' With or without a colour key, only a sprite made from a bitmap loads a texture
                    ' here. Otherwise the texture stays as it was.
                    If TransparentColor1 = Color.Empty Then 'if all alpha
                        If frombitmap Then
                            _texture = Texture.FromBitmap(BitmapCopy, CInt(Width), CInt(Height), 0, Microsoft.DirectX.Direct3D.Usage.AutoGenerateMipMap, Microsoft.DirectX.Direct3D.Format.A8R8G8B8, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Filter.Box)
                        End If

                    ElseIf frombitmap Then 'If transparent and alpha
                        _texture = Texture.FromBitmap(BitmapCopy, CInt(Width), CInt(Height), 0, Microsoft.DirectX.Direct3D.Usage.AutoGenerateMipMap, Microsoft.DirectX.Direct3D.Format.A8R8G8B8, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Filter.Box)
                    End If
                Else 'If working on 16 bit Alpha Mode
                    ' R5G6B5 has no alpha channel. A1R5G5B5 keeps one alpha bit, which is enough
                    ' for on/off transparency from a colour key.
                    If TransparentColor1 = Color.Empty Then 'if all alpha
                        If frombitmap Then
                            _texture = Texture.FromBitmap(BitmapCopy, CInt(Width), CInt(Height), 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Format.R5G6B5, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Filter.Linear)
                        End If
                    ElseIf frombitmap Then 'If transparent and alpha
                        _texture = Texture.FromBitmap(BitmapCopy, CInt(Width), CInt(Height), 1, Microsoft.DirectX.Direct3D.Usage.None, Microsoft.DirectX.Direct3D.Format.A1R5G5B5, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Filter.Linear)
                    End If
                End If
                'Finally creating the texture, unless FromBitmap has made it already
                Try
                    If Not _texture.Created Then _texture.Create()
                Catch NFE As Microsoft.DirectX.Direct3D.NotFoundException
                    MsgBox("File not Found while creating TexturedSprite at: " & FilePath1)
                Catch OOVME As Microsoft.DirectX.Direct3D.OutOfVideoMemoryException
                    MsgBox("System is Out of Memory")
                Catch d3dxe As Microsoft.DirectX.Direct3D.Direct3DXException
                    MsgBox(d3dxe.ToString)
                End Try
            Else
                'If reading from file
                Try
                    If Not LowRess Then
                        ' With a colour key the texture uses A8R8G8B8 so the keyed pixels get
                        ' alpha. Without one, R8G8B8 has no alpha channel.
                        If TransparentColor1 <> Color.Empty Then
                            _texture = Texture.CreateNewTexture(FilePath1, CInt(Width), CInt(Height), TransparentColor1.ToArgb, 0, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Format.A8R8G8B8, Microsoft.DirectX.Direct3D.Filter.Linear, "Unknamed")
                        Else
                            _texture = Texture.CreateNewTexture(FilePath1, CInt(Width), CInt(Height), TransparentColor1.ToArgb, 0, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Format.R8G8B8, Microsoft.DirectX.Direct3D.Filter.Linear, "Unknamed")
                        End If
                    Else 'If working on 16 bit Alpha Mode
                        If TransparentColor1 <> Color.Empty Then
                            _texture = Texture.CreateNewTexture(FilePath1, CInt(Width), CInt(Height), TransparentColor1.ToArgb, 0, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Format.A1R5G5B5, Microsoft.DirectX.Direct3D.Filter.Linear, "Unknamed")
                        Else
                            _texture = Texture.CreateNewTexture(FilePath1, CInt(Width), CInt(Height), TransparentColor1.ToArgb, 0, Microsoft.DirectX.Direct3D.Pool.Managed, Microsoft.DirectX.Direct3D.Format.R5G6B5, Microsoft.DirectX.Direct3D.Filter.Linear, "Unknamed")
                        End If
                    End If
                    _texture.Create()
                Catch NFE As Microsoft.DirectX.Direct3D.NotFoundException
                    MsgBox("File not Found while creating TexturedSprite at: " & FilePath1)
                Catch OOVME As Microsoft.DirectX.Direct3D.OutOfVideoMemoryException
                    MsgBox("System is Out of Memory")
                Catch d3dxe As Microsoft.DirectX.Direct3D.Direct3DXException
                    MsgBox(d3dxe.ToString)
                End Try


            End If
        End If
        ' Set only when the texture ended up created. Render checks only this flag and
        ' Visible1, not the texture's state.
        Created1 = _texture.Created
    End Sub
    'November 12 2004
    Public Sub Reload()
        ' After Free the texture is loaded again. If it is still created, only the Direct3D sprite
        ' is rebuilt.
        Create()
    End Sub
    Public Sub Render()
        ' Each call is its own Begin/End pair. For many sprites, the batch methods share a single
        ' pair.
        If Visible1 And Created1 Then
            _sprite.Begin(SpriteFlags1)
            ' Draw2D takes RX and RY as the rotation centre, RZ as the angle and X, Y as the
            ' position. Z is not used, and Width1 and Height1 give the destination size.
            _sprite.Draw2D(_texture.D3DTexture, Rectangle.Empty, New SizeF(Width1, Height1), New PointF(xrot, yrot), zrot, New PointF(xloc, yloc), Color.White)
            _sprite.End()
        End If
    End Sub
    'October 14 2005
    Public Shared Sub BeginBatchRender(ByVal Flags As Microsoft.DirectX.Direct3D.SpriteFlags)
        If StrongInternals.BatchStarted Then
            Exit Sub
        Else
            StrongInternals.BatchSprite.Begin(Flags)
            StrongInternals.BatchStarted = True
        End If
    End Sub
    ''' <summary>
    ''' Must be called between BeginBatchRender and EndBatchRender. Outside a batch the call is
    ''' logged to the debugger and nothing is drawn. Batched sprites are drawn with Color.White, and
    ''' Enabled and Created are not checked.
    ''' </summary>
    Public Shared Sub RenderToBatch(ByVal Sprite As Sprite)
        If Not StrongInternals.BatchStarted Then
            Debugger.Log(10, "Batch Render Fail", "Calls to batch render should be made only when Sprite.BatchRender Has Being called.")
            Exit Sub
        End If
        StrongInternals.BatchSprite.Draw2D(Sprite.Texture.D3DTexture, Rectangle.Empty, New SizeF(Sprite.Width1, Sprite.Height1), New PointF(Sprite.xrot, Sprite.yrot), Sprite.zrot, New PointF(Sprite.xloc, Sprite.yloc), Color.White)
    End Sub
    ''' <summary>
    ''' Does nothing when no batch is open, so an extra call has no effect.
    ''' </summary>
    Public Shared Sub EndBatchRender()
        If Not StrongInternals.BatchStarted Then
            Exit Sub
        Else
            StrongInternals.BatchSprite.End()
            StrongInternals.BatchStarted = False
        End If

    End Sub
    ''' <summary>
    ''' Created1 is cleared first so Render stops drawing before the objects go. The Nothing checks
    ''' make repeated calls harmless. Position, size and file settings are kept for a later Create.
    ''' </summary>
    Public Sub Free()
        ' Disposes the sprite.
        Created1 = False
        If Not _texture Is Nothing Then
            If Not _texture.Disposed Then _texture.Dispose()
            _texture = Nothing
        End If
        If Not _sprite Is Nothing Then
            If Not _sprite.Disposed Then _sprite.Dispose()
            _sprite = Nothing
        End If
    End Sub


    Private disposedValue As Boolean
    ''' <summary>
    ''' The disposing argument is not used. Once disposedValue is set, later calls skip the cleanup.
    ''' Assigning Nothing to value fields resets them to their defaults: 0, Color.Empty and an empty
    ''' Rectangle.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            Free()
            xloc = Nothing
            yloc = Nothing
            zloc = Nothing
            xrot = Nothing
            yrot = Nothing
            zrot = Nothing

            TransparentColor1 = Nothing
            Width1 = Nothing
            Height1 = Nothing
            FilePath1 = Nothing
            SpriteFlags1 = Nothing
            Rec = Nothing
            Created1 = Nothing
            LowRess = Nothing

        End If
        disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
''' <summary>
''' Wraps a Direct3D font built from a System.Drawing font. No constructor sets the font, so Font
''' must be assigned before Create.
''' </summary>
Public Class Text 'November 4 2004

    Implements IDisposable


    ''' <remarks>You can change this value this way:     Sprite.Font = New Font("Times New Roman", 20)</remarks>
    ''' <remarks>You need to write this BEFORE or AFTER the creation of the Text</remarks>
    ''' <remarks>Use this to Change the Font of the Text. You can Change the value in real time</remarks>
    <System.ComponentModel.Category("Layout")> Public Property Font() As Font
        Get
            Return MyFont
        End Get
        Set(ByVal Value As Font)
            ' Nothing is ignored. The old Direct3D font is disposed and rebuilt only when the text
            ' is already created. Otherwise Create must run before Render. The previous
            ' System.Drawing font is not disposed here.
            If Not Value Is Nothing Then
                MyFont = Value
                If Not Drawingfont Is Nothing AndAlso Not Drawingfont.Disposed Then Drawingfont.Dispose()
                If Created Then Create()
            End If
        End Set
    End Property
    Private Drawingfont As Microsoft.DirectX.Direct3D.Font
    Private MyFont As System.Drawing.Font
    Private Text1 As String
    Private Position1 As Vector2
    Private ForeColor1 As Color
    Friend Created1 As Boolean
    ''' <summary>
    ''' Defaults to False, so Enabled must be set True before any Render draws.
    ''' </summary>
    Friend Visible1 As Boolean

    ''' <summary>
    ''' Text in Font and ForeColor at Position; Create builds its Direct3D font.
    ''' </summary>
    Public Sub New(ByVal Font As Font, ByVal Position As Vector2, ByVal ForeColor As Color)
        MyFont = Font
        Position1 = Position
        ForeColor1 = ForeColor
    End Sub

    <System.ComponentModel.Category("Layout")> Public Property ForeColor() As Color
        Get
            Return ForeColor1
        End Get
        Set(ByVal Value As Color)
            ForeColor1 = Value
        End Set
    End Property

    <System.ComponentModel.Category("Layout")> Public Property Text() As String
        Get
            Return Text1
        End Get
        Set(ByVal Value As String)
            Text1 = Value
        End Set
    End Property
    <System.ComponentModel.Category("Transformation")> Public Property Position() As Vector2
        Get
            Return Position1
        End Get
        Set(ByVal Value As Vector2)
            Position1 = Value
        End Set

    End Property
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property Created() As Boolean
        Get
            Return Created1
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property Disposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property
    <System.ComponentModel.Category("Behavior")> Public Property Enabled() As Boolean
        Get
            Return Visible1
        End Get
        Set(ByVal Value As Boolean)
            Visible1 = Value
        End Set
    End Property
    ''' <summary>This function will draw the text to the screen</summary>
    Public Sub Render()
        If Created AndAlso Visible1 Then
            ' Passing Nothing as the sprite lets the font draw by itself. The position is rounded
            ' with CInt, so 10.5 gives 10.
            Drawingfont.DrawText(Nothing, Text1, CInt(Position1.X), CInt(Position1.Y), ForeColor1)
        End If
    End Sub
    ''' <summary>This function will draw the text to the screen</summary>
    Public Sub Render(ByVal TextColor As Color)
        If Created AndAlso Visible1 Then
            Drawingfont.DrawText(Nothing, Text1, CInt(Position1.X), CInt(Position1.Y), TextColor)
        End If
    End Sub

    ''' <summary>This function will draw the Text to the screen</summary>
    ''' <param name="Sprite">Tells where the value sent to Sprite.Render was invoqued</param>
    Public Sub Render(ByRef Sprite As Sprite)
        If Created AndAlso Visible1 Then
            ' Draws through the given sprite's Direct3D sprite, so that sprite must have been
            ' created.
            Drawingfont.DrawText(Sprite._sprite, Text1, CInt(Position1.X), CInt(Position1.Y), ForeColor1)
        End If
    End Sub

    ''' <summary>This method creates the resources for the Text class, and MUST be invoqued before any call to Text.DrawText</summary>
    ''' <remarks>If the core is not initialized an error will be raised</remarks>
    Public Sub Create()
        'This wont work if there is not a font associated.
        If Not StrongInternals.CoreReference.Direct3DDevice Is Nothing Then
            Drawingfont = New Microsoft.DirectX.Direct3D.Font(StrongInternals.CoreReference.Direct3DDevice, MyFont)
            Created1 = True
        Else
            Throw New NimbusNotInitialized("Could not create the necesary resources for this Text object. The core needs to be initialized to perform this operation.")
        End If
    End Sub

    ''' <summary>This function will free the Text Resources and alow you to change the property Font</summary>
    Public Sub Free()
        If Not disposedValue Then
            'This function will free the resources
            Created1 = False
            If Not Drawingfont Is Nothing AndAlso Not Drawingfont.Disposed Then
                Drawingfont.Dispose()
                Drawingfont = Nothing
            End If
        End If
        ' Disposes the Text (Font). This function must be called before the current text instance is dereferenced.
    End Sub
    ''' <remarks>Summary: gets the rectangle in wich the text will be drawn.</remarks>
    ''' <value>This function also returns the rectangle</value>
    Public Function GetDrawingRectangle() As Rectangle
        ' Works only after Create, because Drawingfont is built there.
        Return Drawingfont.MeasureString(Nothing, Text1, 0, ForeColor1)
    End Function
    ' Disposes the object.

    Private disposedValue As Boolean

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            ' Free must run before disposedValue is set, because Free does nothing once it is
            ' True. MyFont is disposed here, so the Text owns whatever font was assigned last.
            Free()
            If Not MyFont Is Nothing Then MyFont.Dispose()
            Text1 = Nothing
            Position1 = Nothing
            ForeColor1 = Nothing
            Created1 = False
        End If
        disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
End Namespace
