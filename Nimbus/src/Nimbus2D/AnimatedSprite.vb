Imports System.Drawing

Namespace Nimbus2D
''' <summary>
''' A sprite that shows its textures one after another, FrameRate frames a second, as Sprite shows
''' its one texture. Files holds the file each frame was loaded from, by the frame's position.
''' </summary>
Public Class AnimatedSprite
    Implements IDisposable

    ''' <summary>
    ''' Render passes xloc and yloc to Draw2D as the screen position. zloc is kept by Position and
    ''' copied by Clone, but it is not read when drawing.
    ''' </summary>
    Friend xloc As Single
    Friend yloc As Single
    Friend zloc As Single
    ''' <summary>
    ''' Render passes xrot and yrot as Draw2D's rotation center and zrot as its rotation angle, so
    ''' RX and RY move the pivot while only RZ turns the sprite.
    ''' </summary>
    Friend xrot As Single
    Friend yrot As Single
    Friend zrot As Single
    ''' <summary>
    ''' Made by Create and released by Free; Render reaches it only while Created1 is True.
    ''' </summary>
    Friend _sprite As Microsoft.DirectX.Direct3D.Sprite
    ''' <summary>
    ''' The frames, in the order they are shown.
    ''' </summary>
    Friend _texture As New List(Of Texture)
    ''' <summary>
    ''' AddTexture does not add to this list, so its count can differ from NumberOfFrames; Clone
    ''' copies it as it stands.
    ''' </summary>
    Friend Files1 As New List(Of String)
    Friend TransparentColor1 As Color = Color.Empty
    ''' <summary>
    ''' Width1 and Height1 are passed to Draw2D as the destination size, and they stay 0 until set.
    ''' </summary>
    Friend Width1 As Single
    Friend Height1 As Single
    Friend SpriteFlags1 As Microsoft.DirectX.Direct3D.SpriteFlags = Microsoft.DirectX.Direct3D.SpriteFlags.AlphaBlend
    Friend Created1 As Boolean
    Friend LowRess As Boolean
    ''' <summary>
    ''' Backs Enabled; when False, Render returns without drawing or advancing frames.
    ''' </summary>
    Friend Visible1 As Boolean = True
    Friend Name1 As String = "Animated Sprite"
    ''' <summary>
    ''' Frames shown per second.
    ''' </summary>
    Friend FrameRate As Integer = 30
    ''' <summary>
    ''' The frame shown now.
    ''' </summary>
    Friend FrameCounter As Integer
    ''' <summary>
    ''' While True, Render keeps drawing the current frame but adds no time, so the leftover
    ''' FrameTime is kept for when play resumes.
    ''' </summary>
    Friend Paused As Boolean
    ''' <summary>
    ''' Seconds carried between Render calls that have not yet filled a whole frame interval.
    ''' </summary>
    Private FrameTime As Double
    Private disposedValue As Boolean

    ''' <summary>
    ''' The file of frame Index, or "" when the frame was not loaded from a file.
    ''' </summary>
    Friend ReadOnly Property FilePath1(ByVal Index As Integer) As String
        Get
            If Index < Files1.Count Then Return Files1(Index)
            Return ""
        End Get
    End Property

    <System.ComponentModel.Category("Misc")> Public Property Name() As String
        Get
            Return Name1
        End Get
        Set(ByVal Value As String)
            ' An empty or Nothing name is ignored and the previous name stays, since VB compares
            ' Nothing as equal to an empty string.
            If Value <> "" Then Name1 = Value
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
    ''' <summary>
    ''' Returns the live list rather than a copy, so changes made through it show in FilePath1.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property Files() As List(Of String)
        Get
            Return Files1
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property NumberOfFrames() As Integer
        Get
            ' Counts Nothing entries as frames; Clone keeps such entries in their positions.
            Return _texture.Count
        End Get
    End Property
    ''' <summary>
    ''' A rate of 0 or less stops frame advance in Render, but the current frame is still drawn.
    ''' </summary>
    <System.ComponentModel.Category("Behavior")> Public Property FlipRate() As Integer
        Get
            Return FrameRate
        End Get
        Set(ByVal Value As Integer)
            FrameRate = Value
        End Set
    End Property
    <System.ComponentModel.Category("Behavior"), System.ComponentModel.DisplayName("Transparent Color")> Public Property TransparentColor() As Color
        Get
            Return TransparentColor1
        End Get
        Set(ByVal Value As Color)
            TransparentColor1 = Value
        End Set
    End Property
    <System.ComponentModel.Category("Transformation")> Public Property Height() As Single
        Get
            Return Height1
        End Get
        Set(ByVal Value As Single)
            Height1 = Value
        End Set
    End Property
    <System.ComponentModel.Category("Transformation")> Public Property Width() As Single
        Get
            Return Width1
        End Get
        Set(ByVal Value As Single)
            Width1 = Value
        End Set
    End Property
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Position X")> Public Property X() As Single
        Get
            Return xloc
        End Get
        Set(ByVal value As Single)
            xloc = value
        End Set
    End Property
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Position Y")> Public Property Y() As Single
        Get
            Return yloc
        End Get
        Set(ByVal value As Single)
            yloc = value
        End Set
    End Property
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Rotation X")> Public Property RX() As Single
        Get
            Return xrot
        End Get
        Set(ByVal value As Single)
            xrot = value
        End Set
    End Property
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Rotation Y")> Public Property RY() As Single
        Get
            Return yrot
        End Get
        Set(ByVal value As Single)
            yrot = value
        End Set
    End Property
    <System.ComponentModel.Category("Transformation"), System.ComponentModel.DisplayName("Rotation Z")> Public Property RZ() As Single
        Get
            Return zrot
        End Get
        Set(ByVal value As Single)
            zrot = value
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
    ''' The drawn size as (Width, Height, 1), as Sprite.Scale.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property Scaling() As Vector3
        Get
            Return New Vector3(Width1, Height1, 1)
        End Get
        Set(ByVal Value As Vector3)
            ' Value.Z is ignored; the getter always reports 1 for Z.
            Width1 = Value.X
            Height1 = Value.Y
        End Set
    End Property

    ''' <summary>
    ''' Adds a frame after the last one.
    ''' </summary>
    Public Sub AddTexture(ByVal Texture As Texture)
        _texture.Add(Texture)
    End Sub

    ''' <summary>
    ''' Needs the core device; builds the Direct3D sprite. Frames are added with AddTexture.
    ''' </summary>
    Public Sub Create()
        ' A previous, undisposed sprite is released first, so calling Create again replaces it
        ' instead of leaving it live.
        If Not _sprite Is Nothing AndAlso Not _sprite.Disposed Then _sprite.Dispose()
        _sprite = New Microsoft.DirectX.Direct3D.Sprite(StrongInternals.CoreReference.Direct3DDevice)
        Created1 = True
    End Sub

    ''' <summary>
    ''' Draws the current frame and, unless paused, moves to the next one each 1 / FrameRate
    ''' seconds, back to the first after the last.
    ''' </summary>
    Public Sub Render(ByVal ElapsedTime As Double)
        ' Returning on an empty list also keeps the Mod below from dividing by zero.
        If Not (Visible1 And Created1) OrElse _texture.Count = 0 Then Return
        If Not Paused AndAlso FrameRate > 0 Then
            ' Example: at FrameRate 20 (0.05 s a frame) with FrameTime 0, an ElapsedTime of 0.125
            ' runs the loop twice, advancing two frames and keeping 0.025 s for the next call. A
            ' long stall skips as many frames as fit.
            FrameTime += ElapsedTime
            While FrameTime >= 1.0 / FrameRate
                FrameTime -= 1.0 / FrameRate
                FrameCounter += 1
            End While
        End If
        ' Wraps the counter back into range: with 5 frames, a counter of 7 gives frame 2. This
        ' also covers a counter carried over by Clone or left high after the list shrank.
        FrameCounter = FrameCounter Mod _texture.Count
        ' A Nothing frame is skipped without drawing, though the counter has already moved on.
        If _texture(FrameCounter) Is Nothing Then Return
        _sprite.Begin(SpriteFlags1)
        ' Rectangle.Empty draws the whole texture, and Color.White leaves its colors unchanged.
        _sprite.Draw2D(_texture(FrameCounter).D3DTexture, Rectangle.Empty, New SizeF(Width1, Height1), New PointF(xrot, yrot), zrot, New PointF(xloc, yloc), Color.White)
        _sprite.End()
    End Sub

    Public Function Clone() As AnimatedSprite
        Dim st As New AnimatedSprite
        For Each t As Texture In _texture
            Dim txt As Texture = Nothing
            ' Each non-Nothing frame is handed to its CopyTo to fill txt. Nothing frames stay
            ' Nothing, so frame positions still line up.
            If t IsNot Nothing Then t.CopyTo(txt)
            st._texture.Add(txt)
        Next
        st.Files1.AddRange(Files1)
        st.Name1 = Name1
        st.TransparentColor1 = TransparentColor1
        st.Width1 = Width1
        st.Height1 = Height1
        st.SpriteFlags1 = SpriteFlags1
        st.LowRess = LowRess
        st.Visible1 = Visible1
        st.FrameRate = FrameRate
        ' FrameCounter and Paused carry over but FrameTime does not, so the clone starts its
        ' current frame with no leftover time.
        st.FrameCounter = FrameCounter
        st.Paused = Paused
        st.xloc = xloc
        st.yloc = yloc
        st.zloc = zloc
        st.xrot = xrot
        st.yrot = yrot
        st.zrot = zrot
        ' The clone gets its own Direct3D sprite from Create rather than sharing this one, and
        ' only when this sprite was created.
        If Created1 Then st.Create()
        Return st
    End Function

    ''' <summary>
    ''' Releases the frames and the Direct3D sprite; the settings stay for a later Create.
    ''' </summary>
    Public Sub Free()
        ' Cleared first, so a later Render returns before touching the lists or the sprite.
        Created1 = False
        For Each t As Texture In _texture
            If t IsNot Nothing AndAlso Not t.Disposed Then t.Dispose()
        Next
        ' Both lists are emptied, so NumberOfFrames becomes 0 and Render returns early until
        ' frames are added again.
        _texture.Clear()
        Files1.Clear()
        If _sprite IsNot Nothing Then
            If Not _sprite.Disposed Then _sprite.Dispose()
            _sprite = Nothing
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Free runs only on the first call; later Dispose calls release nothing more.
        If Not disposedValue Then Free()
        disposedValue = True
        GC.SuppressFinalize(Me)
    End Sub
End Class
End Namespace
