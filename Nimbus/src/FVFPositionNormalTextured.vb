' Describes Direct3D vertex layouts that combine a position, zero to five blend weights, a normal,
' and two to six sets of two-component texture coordinates. Every structure pairs its fields with
' a Format constant of VertexFormats flags. It also has a shared Declaration array built from the
' same flags by VertexInformation.DeclaratorFromFormat, so one layout can be described either as
' an FVF code or as a vertex declaration. Direct3D reads vertex data as it lies in memory, so each
' structure's field order has to follow the order its flags imply: position, weights, normal, then
' texture sets. The blend variants expose public fields. The variants without weights keep loose
' Single fields behind Vector3 and texture-coordinate properties and report a StrideSize.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' Holds a position, two blend weights, a normal and two texture sets, which is 3 + 2 + 3 + 4
''' Singles, or 12 × 4 = 48 bytes per vertex. A VB Structure lays out its fields sequentially by
''' default, so the declaration order below is the byte order Direct3D sees.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured2Blend2
    ''' <summary>
    ''' Position comes first and the weights follow it directly, because the position-blend flags
    ''' place the weights between the position and the normal.
    ''' </summary>
    Public Position As Vector3
    ''' <summary>
    ''' W1 and W2 are the two weights counted by PositionBlend2; reordering them or inserting a
    ''' field between them shifts every later offset.
    ''' </summary>
    Public W1 As Single
    Public W2 As Single
    ''' <summary>
    ''' The normal sits after all the weights and before the first texture set, matching the Normal
    ''' flag's position in the FVF order.
    ''' </summary>
    Public Normal As Vector3
    ''' <summary>
    ''' Tu/Tv is coordinate set 0 and Tu1/Tv1 is set 1; Texture2 declares two sets of two Singles
    ''' each.
    ''' </summary>
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single

    ''' <summary>
    ''' Declaration repeats this flag expression instead of reading Format, so a change to one has
    ''' to be copied to the other, or FVF-based and declaration-based drawing will disagree about
    ''' the layout.
    ''' </summary>
    Public Const Format As VertexFormats = VertexFormats.Normal Or VertexFormats.PositionBlend2 Or VertexFormats.Texture2
    ''' <summary>
    ''' The shared field is initialised once for the type, and DeclaratorFromFormat turns the flags
    ''' into the VertexElement list that a vertex declaration is created from.
    ''' </summary>
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Normal Or VertexFormats.PositionBlend2 Or VertexFormats.Texture2)
End Structure
''' <summary>
''' Holds three blend weights, which is 3 + 3 + 3 + 4 = 13 Singles, or 52 bytes per vertex, laid out
''' in declaration order.
''' </summary>
<System.ComponentModel.Browsable(True), _
System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Structure FVFPositionNormalTextured2Blend3
    Public Position As Vector3
    ''' <summary>
    ''' W1 to W3 are the three weights counted by PositionBlend3 and must stay contiguous, directly
    ''' after Position.
    ''' </summary>
    Public W1 As Single
    Public W2 As Single
    Public W3 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single

    ''' <summary>
    ''' Format and Declaration share the same flags, including the extra Position flag here; keep
    ''' both expressions identical when editing either.
    ''' </summary>
    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend3 Or VertexFormats.Texture2
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend3 Or VertexFormats.Texture2)
End Structure
''' <summary>
''' Holds four blend weights, which is 3 + 4 + 3 + 4 = 14 Singles, or 56 bytes per vertex.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured2Blend4
    Public Position As Vector3
    Public W1 As Single
    Public W2 As Single
    Public W3 As Single
    ''' <summary>
    ''' W4 is the last of the four weights counted by PositionBlend4; the normal must follow it
    ''' immediately.
    ''' </summary>
    Public W4 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single

    ''' <summary>
    ''' Any change to these flags has to be repeated in the Declaration expression below, because
    ''' neither is derived from the other.
    ''' </summary>
    Public Const Format As VertexFormats = VertexFormats.Normal Or VertexFormats.PositionBlend4 Or VertexFormats.Texture2
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Normal Or VertexFormats.PositionBlend4 Or VertexFormats.Texture2)
End Structure
''' <summary>
''' Holds four Single weights plus one packed Integer, which is 3 + 4 + 1 + 3 + 4 = 15 four-byte
''' fields, or 60 bytes per vertex.
''' </summary>
<System.ComponentModel.Browsable(True), _
System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Structure FVFPositionNormalTextured2Blend5
    Public Position As Vector3
    Public W1 As Single
    Public W2 As Single
    Public W3 As Single
    Public W4 As Single
    ''' <summary>
    ''' W5 is an Integer because LastBetaUByte4 makes Direct3D read the last blend slot as four
    ''' unsigned bytes instead of a float. The lowest byte is read first on little-endian machines:
    ''' bytes 1, 2, 3 and 4 pack as 1 Or (2 &lt;&lt; 8) Or (3 &lt;&lt; 16) Or (4 &lt;&lt; 24) =
    ''' 67305985.
    ''' </summary>
    Public W5 As Integer
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single

    ''' <summary>
    ''' LastBetaUByte4 changes only how the fifth slot is read. Without it, the Integer bits in W5
    ''' would be taken as a float weight, so the flag and the Integer field belong together.
    ''' </summary>
    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend5 Or VertexFormats.Texture2 Or VertexFormats.LastBetaUByte4
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend5 Or VertexFormats.Texture2 Or VertexFormats.LastBetaUByte4)
End Structure
''' <summary>
''' Holds a position, a normal and three texture sets as twelve loose Singles, which is 48 bytes per
''' vertex. Properties reassemble the loose fields into Vector3 values and expose the texture
''' coordinates.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured3
    ''' <summary>
    ''' X, Y, Z must stay first and in this order. Because Y is Friend, code outside this assembly
    ''' can set Y only through Position.
    ''' </summary>
    Public X As Single
    Friend Y As Single
    Public Z As Single
    ''' <summary>
    ''' The normal components follow the position directly, as the Normal flag requires.
    ''' </summary>
    Public Nx As Single
    Public Ny As Single
    Public Nz As Single
    ''' <summary>
    ''' The u/v, u1/v1 and u2/v2 pairs are coordinate sets 0, 1 and 2 of Texture3. They are Friend,
    ''' so outside code reaches them only through Tu to Tv2.
    ''' </summary>
    Friend u As Single
    Friend v As Single
    Friend u1 As Single
    Friend v1 As Single
    Friend u2 As Single
    Friend v2 As Single
    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture3
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture3)
    ''' <summary>
    ''' Copies each component of Pos and Nor into the loose fields and stores the three coordinate
    ''' pairs in order. For example, New(New Vector3(1, 2, 3), New Vector3(0, 1, 0), 0, 0, 0.5, 0.5,
    ''' 1, 1) gives X = 1, Y = 2, Z = 3, Ny = 1, u1 = v1 = 0.5 and u2 = v2 = 1. The parameterless
    ''' form still exists and leaves every field at zero.
    ''' </summary>
    Public Sub New(ByVal Pos As Vector3, ByVal Nor As Vector3, ByVal TextureU As Single, ByVal TextureV As Single, ByVal TextureU1 As Single, ByVal TextureV1 As Single, ByVal TextureU2 As Single, ByVal TextureV2 As Single)
        Me.X = Pos.X
        Me.Y = Pos.Y
        Me.Z = Pos.Z
        Me.Nx = Nor.X
        Me.Ny = Nor.Y
        Me.Nz = Nor.Z
        u = TextureU
        v = TextureV
        u1 = TextureU1
        v1 = TextureV1
        u2 = TextureU2
        v2 = TextureV2
    End Sub
    ''' <summary>
    ''' Returns what DXHelp.GetTypeSize reports for this structure's type. The value does not depend
    ''' on the instance's field values, so a default instance gives the same stride as a filled one.
    ''' </summary>
    Public ReadOnly Property StrideSize() As Integer
        Get
            Return DXHelp.GetTypeSize(GetType(FVFPositionNormalTextured3))
        End Get
    End Property
    ''' <summary>
    ''' The getter builds a new Vector3 on every read, so a change to the returned copy never
    ''' reaches the vertex; to move one coordinate, read Position, change the copy and assign it
    ''' back.
    ''' </summary>
    Public Property Position() As Vector3
        Get
            Return New Vector3(X, Y, Z)
        End Get
        Set(ByVal Value As Vector3)
            X = Value.X
            Y = Value.Y
            Z = Value.Z
        End Set
    End Property
    ''' <summary>
    ''' The normal is returned and stored exactly as given, with no normalisation, so its length is
    ''' whatever the caller supplied.
    ''' </summary>
    Public Property Normal() As Vector3
        Get
            Return New Vector3(Nx, Ny, Nz)
        End Get
        Set(ByVal Value As Vector3)
            Nx = Value.X
            Ny = Value.Y
            Nz = Value.Z
        End Set
    End Property
    ''' <summary>
    ''' Tu to Tv2 pass straight through to u to v2 with no clamping or wrapping, so values outside 0
    ''' to 1 are stored unchanged.
    ''' </summary>
    Public Property Tu() As Single
        Get
            Return u
        End Get
        Set(ByVal Value As Single)
            u = Value
        End Set
    End Property
    Public Property Tv() As Single
        Get
            Return v
        End Get
        Set(ByVal Value As Single)
            v = Value
        End Set
    End Property
    Public Property Tu1() As Single
        Get
            Return u1
        End Get
        Set(ByVal Value As Single)
            u1 = Value
        End Set
    End Property
    Public Property Tv1() As Single
        Get
            Return v1
        End Get
        Set(ByVal Value As Single)
            v1 = Value
        End Set
    End Property
    Public Property Tu2() As Single
        Get
            Return u2
        End Get
        Set(ByVal Value As Single)
            u2 = Value
        End Set
    End Property
    Public Property Tv2() As Single
        Get
            Return v2
        End Get
        Set(ByVal Value As Single)
            v2 = Value
        End Set
    End Property
End Structure

''' <summary>
''' Holds one blend weight and three texture sets, which is 3 + 1 + 3 + 6 = 16 Singles, or 64 bytes
''' per vertex.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured3Blend1
    Public Position As Vector3
    ''' <summary>
    ''' W1 is the single weight counted by PositionBlend1 and sits between Position and Normal.
    ''' </summary>
    Public W1 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    ''' <summary>
    ''' Tu2/Tv2 is the third coordinate set, the last one declared by Texture3.
    ''' </summary>
    Public Tu2 As Single
    Public Tv2 As Single

    ''' <summary>
    ''' Declaration repeats these flags; keep the two expressions identical.
    ''' </summary>
    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend1 Or VertexFormats.Texture3
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend1 Or VertexFormats.Texture3)
End Structure
''' <summary>
''' Holds two weights and three texture sets, which is 3 + 2 + 3 + 6 = 14 Singles, or 56 bytes per
''' vertex.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured3Blend2
    Public Position As Vector3
    Public W1 As Single
    Public W2 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single

    ''' <summary>
    ''' Keep this flag set identical to the one passed to DeclaratorFromFormat on the next line.
    ''' </summary>
    Public Const Format As VertexFormats = VertexFormats.Normal Or VertexFormats.PositionBlend2 Or VertexFormats.Texture3
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Normal Or VertexFormats.PositionBlend2 Or VertexFormats.Texture3)
End Structure
''' <summary>
''' Holds three weights and three texture sets, which is 3 + 3 + 3 + 6 = 15 Singles, or 60 bytes per
''' vertex.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured3Blend3
    Public Position As Vector3
    Public W1 As Single
    Public W2 As Single
    Public W3 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single

    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend3 Or VertexFormats.Texture3
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend3 Or VertexFormats.Texture3)
End Structure
''' <summary>
''' Holds four weights and three texture sets, which is 3 + 4 + 3 + 6 = 16 Singles, or 64 bytes per
''' vertex.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured3Blend4
    Public Position As Vector3
    Public W1 As Single
    Public W2 As Single
    Public W3 As Single
    Public W4 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single

    Public Const Format As VertexFormats = VertexFormats.Normal Or VertexFormats.PositionBlend4 Or VertexFormats.Texture3
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Normal Or VertexFormats.PositionBlend4 Or VertexFormats.Texture3)
End Structure
''' <summary>
''' Holds four Single weights, one packed Integer and three texture sets, which is 3 + 4 + 1 + 3 + 6
''' = 17 four-byte fields, or 68 bytes per vertex.
''' </summary>
<System.ComponentModel.Browsable(True), System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Structure FVFPositionNormalTextured3Blend5
    Public Position As Vector3
    Public W1 As Single
    Public W2 As Single
    Public W3 As Single
    Public W4 As Single
    ''' <summary>
    ''' This slot holds four unsigned bytes packed into one Integer, lowest byte first, as
    ''' LastBetaUByte4 requires. Storing a float here would be reinterpreted as bytes.
    ''' </summary>
    Public W5 As Integer
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single

    ''' <summary>
    ''' Both this constant and the declaration below carry LastBetaUByte4; dropping it from either
    ''' one changes how W5 is read.
    ''' </summary>
    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend5 Or VertexFormats.Texture3 Or VertexFormats.LastBetaUByte4
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend5 Or VertexFormats.Texture3 Or VertexFormats.LastBetaUByte4)
End Structure
''' <summary>
''' Holds a position, a normal and four texture sets as fourteen loose Singles, which is 56 bytes
''' per vertex, with properties over the loose fields.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured4
    Public X As Single
    Friend Y As Single
    Public Z As Single
    Public Nx As Single
    Public Ny As Single
    Public Nz As Single
    Friend u As Single
    Friend v As Single
    Friend u1 As Single
    Friend v1 As Single
    Friend u2 As Single
    Friend v2 As Single
    ''' <summary>
    ''' The u3/v3 pair is the fourth coordinate set declared by Texture4.
    ''' </summary>
    Friend u3 As Single
    Friend v3 As Single

    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture4
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture4)
    ''' <summary>
    ''' Copies Pos and Nor component by component and stores the four coordinate pairs in argument
    ''' order. The parameterless form leaves every field at zero.
    ''' </summary>
    Public Sub New(ByVal Pos As Vector3, ByVal Nor As Vector3, ByVal TextureU As Single, ByVal TextureV As Single, ByVal TextureU1 As Single, ByVal TextureV1 As Single, ByVal TextureU2 As Single, ByVal TextureV2 As Single, ByVal TextureU3 As Single, ByVal TextureV3 As Single)
        Me.X = Pos.X
        Me.Y = Pos.Y
        Me.Z = Pos.Z
        Me.Nx = Nor.X
        Me.Ny = Nor.Y
        Me.Nz = Nor.Z
        u = TextureU
        v = TextureV
        u1 = TextureU1
        v1 = TextureV1
        u2 = TextureU2
        v2 = TextureV2
        u3 = TextureU3
        v3 = TextureV3
    End Sub
    ''' <summary>
    ''' The value depends only on the structure type, so any instance, including a default one,
    ''' returns the same stride.
    ''' </summary>
    Public ReadOnly Property StrideSize() As Integer
        Get
            Return DXHelp.GetTypeSize(GetType(FVFPositionNormalTextured4))
        End Get
    End Property
    ''' <summary>
    ''' The getter returns a new Vector3 copy on each read, so assign a whole vector to change the
    ''' stored position.
    ''' </summary>
    Public Property Position() As Vector3
        Get
            Return New Vector3(X, Y, Z)
        End Get
        Set(ByVal Value As Vector3)
            X = Value.X
            Y = Value.Y
            Z = Value.Z
        End Set
    End Property
    ''' <summary>
    ''' The normal is stored as given, without normalisation.
    ''' </summary>
    Public Property Normal() As Vector3
        Get
            Return New Vector3(Nx, Ny, Nz)
        End Get
        Set(ByVal Value As Vector3)
            Nx = Value.X
            Ny = Value.Y
            Nz = Value.Z
        End Set
    End Property
    Public Property Tu() As Single
        Get
            Return u
        End Get
        Set(ByVal Value As Single)
            u = Value
        End Set
    End Property
    Public Property Tv() As Single
        Get
            Return v
        End Get
        Set(ByVal Value As Single)
            v = Value
        End Set
    End Property
    Public Property Tu1() As Single
        Get
            Return u1
        End Get
        Set(ByVal Value As Single)
            u1 = Value
        End Set
    End Property
    Public Property Tv1() As Single
        Get
            Return v1
        End Get
        Set(ByVal Value As Single)
            v1 = Value
        End Set
    End Property
    Public Property Tu2() As Single
        Get
            Return u2
        End Get
        Set(ByVal Value As Single)
            u2 = Value
        End Set
    End Property
    Public Property Tv2() As Single
        Get
            Return v2
        End Get
        Set(ByVal Value As Single)
            v2 = Value
        End Set
    End Property
    ''' <summary>
    ''' Tu3 and Tv3 read and write the fourth set unchanged, with no range checks.
    ''' </summary>
    Public Property Tu3() As Single
        Get
            Return u3
        End Get
        Set(ByVal Value As Single)
            u3 = Value
        End Set
    End Property
    Public Property Tv3() As Single
        Get
            Return v3
        End Get
        Set(ByVal Value As Single)
            v3 = Value
        End Set
    End Property

End Structure
''' <summary>
''' Holds one weight and four texture sets, which is 3 + 1 + 3 + 8 = 15 Singles, or 60 bytes per
''' vertex.
''' </summary>
<System.ComponentModel.Browsable(True), _
System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Structure FVFPositionNormalTextured4Blend1
    Public Position As Vector3
    Public W1 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single
    ''' <summary>
    ''' Tu3/Tv3 is the fourth coordinate set and closes the vertex; any field added after it would
    ''' lie outside the layout the flags describe.
    ''' </summary>
    Public Tu3 As Single
    Public Tv3 As Single

    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend1 Or VertexFormats.Texture4
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend1 Or VertexFormats.Texture4)
End Structure
''' <summary>
''' Holds two weights and four texture sets, which is 3 + 2 + 3 + 8 = 16 Singles, or 64 bytes per
''' vertex.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured4Blend2
    Public Position As Vector3
    Public W1 As Single
    Public W2 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single
    Public Tu3 As Single
    Public Tv3 As Single

    Public Const Format As VertexFormats = VertexFormats.Normal Or VertexFormats.PositionBlend2 Or VertexFormats.Texture4
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Normal Or VertexFormats.PositionBlend2 Or VertexFormats.Texture4)
End Structure
''' <summary>
''' Holds three weights and four texture sets, which is 3 + 3 + 3 + 8 = 17 Singles, or 68 bytes per
''' vertex.
''' </summary>
<System.ComponentModel.Browsable(True), System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Structure FVFPositionNormalTextured4Blend3
    Public Position As Vector3
    Public W1 As Single
    Public W2 As Single
    Public W3 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single
    Public Tu3 As Single
    Public Tv3 As Single

    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend3 Or VertexFormats.Texture4
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend3 Or VertexFormats.Texture4)
End Structure
''' <summary>
''' Holds four weights and four texture sets, which is 3 + 4 + 3 + 8 = 18 Singles, or 72 bytes per
''' vertex.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured4Blend4
    Public Position As Vector3
    Public W1 As Single
    Public W2 As Single
    Public W3 As Single
    Public W4 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single
    Public Tu3 As Single
    Public Tv3 As Single

    Public Const Format As VertexFormats = VertexFormats.Normal Or VertexFormats.PositionBlend4 Or VertexFormats.Texture4
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Normal Or VertexFormats.PositionBlend4 Or VertexFormats.Texture4)
End Structure
''' <summary>
''' Holds four Single weights, one packed Integer and four texture sets, which is 3 + 4 + 1 + 3 + 8
''' = 19 four-byte fields, or 76 bytes per vertex.
''' </summary>
<System.ComponentModel.Browsable(True), _
System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Structure FVFPositionNormalTextured4Blend5
    Public Position As Vector3
    Public W1 As Single
    Public W2 As Single
    Public W3 As Single
    Public W4 As Single
    ''' <summary>
    ''' The four unsigned bytes read under LastBetaUByte4 are packed here, lowest byte first. For
    ''' example, bytes 0, 0, 1 and 2 give 0 Or (0 &lt;&lt; 8) Or (1 &lt;&lt; 16) Or (2 &lt;&lt; 24)
    ''' = 33619968.
    ''' </summary>
    Public W5 As Integer
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single
    Public Tu3 As Single
    Public Tv3 As Single

    ''' <summary>
    ''' Keep this flag set, including LastBetaUByte4, identical to the one in Declaration.
    ''' </summary>
    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend5 Or VertexFormats.Texture4 Or VertexFormats.LastBetaUByte4
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend5 Or VertexFormats.Texture4 Or VertexFormats.LastBetaUByte4)
End Structure
''' <summary>
''' Holds a position, a normal and five texture sets as sixteen loose Singles, which is 64 bytes per
''' vertex. With no parameterized constructor, a new instance starts at all zeros and is filled
''' through Position, Normal and Tu to Tv4.
''' </summary>
<System.ComponentModel.Browsable(True), _
System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Structure FVFPositionNormalTextured5
    Public X As Single
    Friend Y As Single
    Public Z As Single
    Public Nx As Single
    Public Ny As Single
    Public Nz As Single
    Friend u As Single
    Friend v As Single
    Friend u1 As Single
    Friend v1 As Single
    Friend u2 As Single
    Friend v2 As Single
    Friend u3 As Single
    Friend v3 As Single
    ''' <summary>
    ''' The u4/v4 pair is the fifth coordinate set declared by Texture5.
    ''' </summary>
    Friend u4 As Single
    Friend v4 As Single

    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture5
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture5)
    ''' <summary>
    ''' The stride comes from the type alone, not from field values.
    ''' </summary>
    Public ReadOnly Property StrideSize() As Integer
        Get
            Return DXHelp.GetTypeSize(GetType(FVFPositionNormalTextured5))
        End Get
    End Property
    ''' <summary>
    ''' The getter builds a new Vector3 copy each time; write back a whole vector to change the
    ''' stored position.
    ''' </summary>
    Public Property Position() As Vector3
        Get
            Return New Vector3(X, Y, Z)
        End Get
        Set(ByVal Value As Vector3)
            X = Value.X
            Y = Value.Y
            Z = Value.Z
        End Set
    End Property
    Public Property Normal() As Vector3
        Get
            Return New Vector3(Nx, Ny, Nz)
        End Get
        Set(ByVal Value As Vector3)
            Nx = Value.X
            Ny = Value.Y
            Nz = Value.Z
        End Set
    End Property
    Public Property Tu() As Single
        Get
            Return u
        End Get
        Set(ByVal Value As Single)
            u = Value
        End Set
    End Property
    Public Property Tv() As Single
        Get
            Return v
        End Get
        Set(ByVal Value As Single)
            v = Value
        End Set
    End Property
    Public Property Tu1() As Single
        Get
            Return u1
        End Get
        Set(ByVal Value As Single)
            u1 = Value
        End Set
    End Property
    Public Property Tv1() As Single
        Get
            Return v1
        End Get
        Set(ByVal Value As Single)
            v1 = Value
        End Set
    End Property
    Public Property Tu2() As Single
        Get
            Return u2
        End Get
        Set(ByVal Value As Single)
            u2 = Value
        End Set
    End Property
    Public Property Tv2() As Single
        Get
            Return v2
        End Get
        Set(ByVal Value As Single)
            v2 = Value
        End Set
    End Property
    Public Property Tu3() As Single
        Get
            Return u3
        End Get
        Set(ByVal Value As Single)
            u3 = Value
        End Set
    End Property
    Public Property Tv3() As Single
        Get
            Return v3
        End Get
        Set(ByVal Value As Single)
            v3 = Value
        End Set
    End Property
    ''' <summary>
    ''' Tu4 and Tv4 pass straight through to the fifth set's fields.
    ''' </summary>
    Public Property Tu4() As Single
        Get
            Return u4
        End Get
        Set(ByVal Value As Single)
            u4 = Value
        End Set
    End Property
    Public Property Tv4() As Single
        Get
            Return v4
        End Get
        Set(ByVal Value As Single)
            v4 = Value
        End Set
    End Property

End Structure
''' <summary>
''' Holds one weight and five texture sets, which is 3 + 1 + 3 + 10 = 17 Singles, or 68 bytes per
''' vertex.
''' </summary>
<System.ComponentModel.Browsable(True), _
System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Structure FVFPositionNormalTextured5Blend1
    Public Position As Vector3
    Public W1 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single
    Public Tu3 As Single
    Public Tv3 As Single
    Public Tu4 As Single
    Public Tv4 As Single

    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend1 Or VertexFormats.Texture5
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend1 Or VertexFormats.Texture5)
End Structure
''' <summary>
''' Holds two weights and five texture sets, which is 3 + 2 + 3 + 10 = 18 Singles, or 72 bytes per
''' vertex.
''' </summary>
<System.ComponentModel.Browsable(True), System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Structure FVFPositionNormalTextured5Blend2
    Public Position As Vector3
    Public W1 As Single
    Public W2 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single
    Public Tu3 As Single
    Public Tv3 As Single
    Public Tu4 As Single
    Public Tv4 As Single

    Public Const Format As VertexFormats = VertexFormats.Normal Or VertexFormats.PositionBlend2 Or VertexFormats.Texture5
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Normal Or VertexFormats.PositionBlend2 Or VertexFormats.Texture5)
End Structure
''' <summary>
''' Holds three weights and five texture sets, which is 3 + 3 + 3 + 10 = 19 Singles, or 76 bytes per
''' vertex.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured5Blend3
    Public Position As Vector3
    Public W1 As Single
    Public W2 As Single
    Public W3 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single
    Public Tu3 As Single
    Public Tv3 As Single
    Public Tu4 As Single
    Public Tv4 As Single

    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend3 Or VertexFormats.Texture5
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend3 Or VertexFormats.Texture5)
End Structure
''' <summary>
''' Holds four weights and five texture sets, which is 3 + 4 + 3 + 10 = 20 Singles, or 80 bytes per
''' vertex.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured5Blend4
    Public Position As Vector3
    Public W1 As Single
    Public W2 As Single
    Public W3 As Single
    Public W4 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single
    Public Tu3 As Single
    Public Tv3 As Single
    Public Tu4 As Single
    Public Tv4 As Single

    Public Const Format As VertexFormats = VertexFormats.Normal Or VertexFormats.PositionBlend4 Or VertexFormats.Texture5
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Normal Or VertexFormats.PositionBlend4 Or VertexFormats.Texture5)
End Structure
''' <summary>
''' Holds a position, a normal and six texture sets as eighteen loose Singles, which is 72 bytes per
''' vertex. A new instance starts at all zeros and is filled through its properties.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured6
    Public X As Single
    Friend Y As Single
    Public Z As Single
    Public Nx As Single
    Public Ny As Single
    Public Nz As Single
    Friend u As Single
    Friend v As Single
    Friend u1 As Single
    Friend v1 As Single
    Friend u2 As Single
    Friend v2 As Single
    Friend u3 As Single
    Friend v3 As Single
    Friend u4 As Single
    Friend v4 As Single
    ''' <summary>
    ''' The u5/v5 pair is the sixth coordinate set declared by Texture6 and must remain the last
    ''' field.
    ''' </summary>
    Friend u5 As Single
    Friend v5 As Single

    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture6
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture6)
    ''' <summary>
    ''' The stride is the same for every instance because it is computed from the type.
    ''' </summary>
    Public ReadOnly Property StrideSize() As Integer
        Get
            Return DXHelp.GetTypeSize(GetType(FVFPositionNormalTextured6))
        End Get
    End Property
    Public Property Position() As Vector3
        Get
            Return New Vector3(X, Y, Z)
        End Get
        Set(ByVal Value As Vector3)
            X = Value.X
            Y = Value.Y
            Z = Value.Z
        End Set
    End Property
    Public Property Normal() As Vector3
        Get
            Return New Vector3(Nx, Ny, Nz)
        End Get
        Set(ByVal Value As Vector3)
            Nx = Value.X
            Ny = Value.Y
            Nz = Value.Z
        End Set
    End Property
    Public Property Tu() As Single
        Get
            Return u
        End Get
        Set(ByVal Value As Single)
            u = Value
        End Set
    End Property
    Public Property Tv() As Single
        Get
            Return v
        End Get
        Set(ByVal Value As Single)
            v = Value
        End Set
    End Property
    Public Property Tu1() As Single
        Get
            Return u1
        End Get
        Set(ByVal Value As Single)
            u1 = Value
        End Set
    End Property
    Public Property Tv1() As Single
        Get
            Return v1
        End Get
        Set(ByVal Value As Single)
            v1 = Value
        End Set
    End Property
    Public Property Tu2() As Single
        Get
            Return u2
        End Get
        Set(ByVal Value As Single)
            u2 = Value
        End Set
    End Property
    Public Property Tv2() As Single
        Get
            Return v2
        End Get
        Set(ByVal Value As Single)
            v2 = Value
        End Set
    End Property
    Public Property Tu3() As Single
        Get
            Return u3
        End Get
        Set(ByVal Value As Single)
            u3 = Value
        End Set
    End Property
    Public Property Tv3() As Single
        Get
            Return v3
        End Get
        Set(ByVal Value As Single)
            v3 = Value
        End Set
    End Property
    Public Property Tu4() As Single
        Get
            Return u4
        End Get
        Set(ByVal Value As Single)
            u4 = Value
        End Set
    End Property
    Public Property Tv4() As Single
        Get
            Return v4
        End Get
        Set(ByVal Value As Single)
            v4 = Value
        End Set
    End Property
    ''' <summary>
    ''' Tu5 and Tv5 pass straight through to the sixth set, with no range checks.
    ''' </summary>
    Public Property Tu5() As Single
        Get
            Return u5
        End Get
        Set(ByVal Value As Single)
            u5 = Value
        End Set
    End Property
    Public Property Tv5() As Single
        Get
            Return v5
        End Get
        Set(ByVal Value As Single)
            v5 = Value
        End Set
    End Property

End Structure
''' <summary>
''' Holds one weight and six texture sets, which is 3 + 1 + 3 + 12 = 19 Singles, or 76 bytes per
''' vertex.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured6Blend1
    Public Position As Vector3
    Public W1 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single
    Public Tu3 As Single
    Public Tv3 As Single
    Public Tu4 As Single
    Public Tv4 As Single
    Public Tu5 As Single
    Public Tv5 As Single

    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend1 Or VertexFormats.Texture6
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend1 Or VertexFormats.Texture6)
End Structure
''' <summary>
''' Holds two weights and six texture sets, which is 3 + 2 + 3 + 12 = 20 Singles, or 80 bytes per
''' vertex.
''' </summary>
<System.ComponentModel.Browsable(True), System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Structure FVFPositionNormalTextured6Blend2
    Public Position As Vector3
    Public W1 As Single
    Public W2 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single
    Public Tu3 As Single
    Public Tv3 As Single
    Public Tu4 As Single
    Public Tv4 As Single
    Public Tu5 As Single
    Public Tv5 As Single

    Public Const Format As VertexFormats = VertexFormats.Normal Or VertexFormats.PositionBlend2 Or VertexFormats.Texture6
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Normal Or VertexFormats.PositionBlend2 Or VertexFormats.Texture6)
End Structure
''' <summary>
''' Holds three weights and six texture sets, which is 3 + 3 + 3 + 12 = 21 Singles, or 84 bytes per
''' vertex.
''' </summary>
<System.ComponentModel.Browsable(True), System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor))> _
Public Structure FVFPositionNormalTextured6Blend3
    Public Position As Vector3
    Public W1 As Single
    Public W2 As Single
    Public W3 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single
    Public Tu3 As Single
    Public Tv3 As Single
    Public Tu4 As Single
    Public Tv4 As Single
    Public Tu5 As Single
    Public Tv5 As Single

    Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend3 Or VertexFormats.Texture6
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.PositionBlend3 Or VertexFormats.Texture6)
End Structure
''' <summary>
''' Holds four weights and six texture sets, which is 3 + 4 + 3 + 12 = 22 Singles, or 88 bytes per
''' vertex, the largest layout defined here.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured6Blend4
    Public Position As Vector3
    Public W1 As Single
    Public W2 As Single
    Public W3 As Single
    Public W4 As Single
    Public Normal As Vector3
    Public Tu As Single
    Public Tv As Single
    Public Tu1 As Single
    Public Tv1 As Single
    Public Tu2 As Single
    Public Tv2 As Single
    Public Tu3 As Single
    Public Tv3 As Single
    Public Tu4 As Single
    Public Tv4 As Single
    Public Tu5 As Single
    Public Tv5 As Single

    ''' <summary>
    ''' Keep this flag set identical to the one passed to DeclaratorFromFormat below.
    ''' </summary>
    Public Const Format As VertexFormats = VertexFormats.Normal Or VertexFormats.PositionBlend4 Or VertexFormats.Texture6
    Public Shared Declaration As VertexElement() = VertexInformation.DeclaratorFromFormat(VertexFormats.Normal Or VertexFormats.PositionBlend4 Or VertexFormats.Texture6)
End Structure
