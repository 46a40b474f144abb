' Defines vertex layouts for Direct3D fixed-function rendering. In each structure, the instance
' fields, in declaration order, are the bytes of one vertex, and its Format constant tells
' Direct3D how to read those bytes. The plain seven- and eight-set types keep their data in fields
' and wrap them in Position, Normal and TuN/TvN properties. The Blend variants expose public
' fields and insert one to four blend weights between position and normal. Each Declaration array
' is built once per type from Format, so Format and the field order must change together.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Imports System.ComponentModel

#Region "PositionNormalTextured7"
''' <summary>
''' Instance layout is X, Y, Z, Nx, Ny, Nz, then u, v through u6, v6: 3 + 3 + 14 = 20 singles, 80
''' bytes per vertex. Properties, constants and Shared members take no space in an instance, so the
''' UV fields sit right after the normal in memory even though they are declared at the end. Y is
''' Friend, so code outside this assembly reaches it only through Position.
''' </summary>
<Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)),Browsable(True)> Public Structure FVFPositionNormalTextured7
        Public X As Single 'POSITION
        Friend Y As Single
        Public Z As Single
        Public Nx As Single, Ny As Single, Nz As Single 'Normal coordinate vector. (with Directional illumination : Light direction )
        ''' <summary>
        ''' PositionNormal supplies the six position and normal floats, and Texture7 declares seven
        ''' coordinate sets of the default two components each, which matches the fourteen u/v
        ''' fields.
        ''' </summary>
        Public Const Format As VertexFormats = VertexFormats.PositionNormal Or _
                                               VertexFormats.Texture7 
        ''' <summary>
        ''' Shared, so it is filled once when the type is initialised and every vertex of this type
        ''' uses the same element array derived from Format.
        ''' </summary>
        Public Shared Declaration() As VertexElement = VertexInformation.DeclaratorFromFormat(Format)
        ''' <summary>
        ''' Passes this structure's own type to DXHelp.GetTypeSize, so the result depends only on
        ''' the type, never on the values held in the instance it is read from.
        ''' </summary>
        Public ReadOnly Property StrideSize() As Integer
            Get
                Return DXHelp.GetTypeSize(GetType(FVFPositionNormalTextured7))
            End Get
        End Property
        ''' <summary>
        ''' The getter builds a fresh Vector3 from the three fields, so changing a component of the
        ''' returned value does not touch the vertex; assign a whole Vector3, which the setter
        ''' splits back into X, Y and Z.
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
        ''' Same copy-in, copy-out pattern over Nx, Ny and Nz; the vector is stored as given, with
        ''' no normalisation, so lighting sees whatever length the caller passes.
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
        ''' The first coordinate set lives in u and v; each numbered TuN/TvN pair maps to uN/vN, so
        ''' the number in a property name is the texture set it fills.
        ''' </summary>
        Property Tu() As Single
            Get
                Return u
            End Get
            Set(ByVal Value As Single)
                u = Value
            End Set
        End Property
        Property Tv() As Single
            Get
                Return v
            End Get
            Set(ByVal Value As Single)
                v = Value
            End Set
        End Property

        ''' <summary>
        ''' Sets 1 through 6 follow the same pattern, each pair stored directly after the previous
        ''' set.
        ''' </summary>
        Property Tu1() As Single
            Get
                Return u1
            End Get
            Set(ByVal Value As Single)
                u1 = Value
            End Set
        End Property
        Property Tv1() As Single
            Get
                Return v1
            End Get
            Set(ByVal Value As Single)
                v1 = Value
            End Set
        End Property
        Property Tu2() As Single
            Get
                Return u2
            End Get
            Set(ByVal Value As Single)
                u2 = Value
            End Set
        End Property
        Property Tv2() As Single
            Get
                Return v2
            End Get
            Set(ByVal Value As Single)
                v2 = Value
            End Set
        End Property
        Property Tu3() As Single
            Get
                Return u3
            End Get
            Set(ByVal Value As Single)
                u3 = Value
            End Set
        End Property
        Property Tv3() As Single
            Get
                Return v3
            End Get
            Set(ByVal Value As Single)
                v3 = Value
            End Set
        End Property
        Property Tu4() As Single
            Get
                Return u4
            End Get
            Set(ByVal Value As Single)
                u4 = Value
            End Set
        End Property
        Property Tv4() As Single
            Get
                Return v4
            End Get
            Set(ByVal Value As Single)
                v4 = Value
            End Set
        End Property
        Property Tu5() As Single
            Get
                Return u5
            End Get
            Set(ByVal Value As Single)
                u5 = Value
            End Set
        End Property
        Property Tv5() As Single
            Get
                Return v5
            End Get
            Set(ByVal Value As Single)
                v5 = Value
            End Set
        End Property
        Property Tu6() As Single
            Get
                Return u6
            End Get
            Set(ByVal Value As Single)
                u6 = Value
            End Set
        End Property
        Property Tv6() As Single
            Get
                Return v6
            End Get
            Set(ByVal Value As Single)
                v6 = Value
            End Set
        End Property

        ''' <summary>
        ''' Texture coordinates in the order Direct3D reads them, u then v for each set; reordering
        ''' or inserting a field here shifts every later set and puts the layout out of step with
        ''' Format.
        ''' </summary>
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
        Friend u5 As Single
        Friend v5 As Single
        Friend u6 As Single
        Friend v6 As Single
    End Structure
    ''' <summary>
    ''' Direct3D reads an FVF vertex as position, blend weights, normal, then texture coordinates,
    ''' which is the field order here. One weight gives 3 + 1 + 3 + 14 = 21 singles, 84 bytes per
    ''' vertex. All fields are public, so there are no wrapper properties.
    ''' </summary>
    <Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)),Browsable(True)> Public Structure FVFPositionNormalTextured7Blend1
        Public Position As Vector3
        ''' <summary>
        ''' With a single stored weight, Direct3D derives the second matrix weight as 1 minus W1
        ''' when one-weight vertex blending is on. For example, W1 = 0.25 takes 25% of the first
        ''' matrix and 75% of the second.
        ''' </summary>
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
        Public Tu6 As Single
        Public Tv6 As Single
        ''' <summary>
        ''' The position bits form a counted field rather than independent flags. PositionBlend1
        ''' (0x006) already contains the Position bit (0x002), so OR-ing in PositionNormal leaves
        ''' the position field at one weight.
        ''' </summary>
        Public Const Format As VertexFormats = VertexFormats.PositionNormal Or _
                                               VertexFormats.Texture7 Or _
                                               VertexFormats.PositionBlend1
        ''' <summary>
        ''' Derived from Format in the same once-per-type way; it lists position, one weight, normal
        ''' and seven UV sets.
        ''' </summary>
        Public Shared Declaration() As VertexElement = VertexInformation.DeclaratorFromFormat(Format)
    End Structure
    ''' <summary>
    ''' 3 + 2 + 3 + 14 = 22 singles, 88 bytes per vertex.
    ''' </summary>
    <Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)),Browsable(True)> Public Structure FVFPositionNormalTextured7Blend2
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
        Public Tu6 As Single
        Public Tv6 As Single
        ''' <summary>
        ''' Uses Normal rather than PositionNormal because PositionBlend2 is 0x008. OR-ing in
        ''' Position (0x002) would give 0x00A, the PositionBlend3 code, and Direct3D would then
        ''' expect one more weight than the two fields supply.
        ''' </summary>
        Public Const Format As VertexFormats = VertexFormats.Normal Or _
                                               VertexFormats.Texture7 Or _
                                               VertexFormats.PositionBlend2
        ''' <summary>
        ''' Built from the Format above, so the position bits chosen there decide how many weight
        ''' elements appear here.
        ''' </summary>
        Public Shared Declaration() As VertexElement = VertexInformation.DeclaratorFromFormat(Format)
    End Structure
    ''' <summary>
    ''' 3 + 3 + 3 + 14 = 23 singles, 92 bytes per vertex.
    ''' </summary>
    <Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)),Browsable(True)> Public Structure FVFPositionNormalTextured7Blend3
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
        Public Tu6 As Single
        Public Tv6 As Single
        ''' <summary>
        ''' PositionBlend3 is 0x00A, which already contains the Position bit 0x002, so OR-ing in
        ''' PositionNormal leaves it unchanged here.
        ''' </summary>
        Public Const Format As VertexFormats = VertexFormats.PositionNormal Or _
                                               VertexFormats.Texture7 Or _
                                               VertexFormats.PositionBlend3
        Public Shared Declaration() As VertexElement = VertexInformation.DeclaratorFromFormat(Format)
    End Structure

    ''' <summary>
    ''' 3 + 4 + 3 + 14 = 24 singles, 96 bytes per vertex.
    ''' </summary>
    <Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)),Browsable(True)> Public Structure FVFPositionNormalTextured7Blend4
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
        Public Tu6 As Single
        Public Tv6 As Single
        ''' <summary>
        ''' Normal is used for the same reason as in the two-weight type: PositionBlend4 is 0x00C,
        ''' and OR-ing in Position would make it 0x00E, the five-weight code.
        ''' </summary>
        Public Const Format As VertexFormats = VertexFormats.Normal Or _
                                               VertexFormats.Texture7 Or _
                                               VertexFormats.PositionBlend4
        Public Shared Declaration() As VertexElement = VertexInformation.DeclaratorFromFormat(Format)
    End Structure
#End Region
#Region "PositionNormalTextured8"
''' <summary>
''' Same arrangement as the seven-set type with one more pair: 3 + 3 + 16 = 22 singles, 88 bytes per
''' vertex.
''' </summary>
<Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)),Browsable(True)> Public Structure FVFPositionNormalTextured8
        Public X As Single 'POSITION
        Friend Y As Single
        Public Z As Single
        Public Nx As Single, Ny As Single, Nz As Single 'Normal coordinate vector. (with Directional illumination : Light direction )
        ''' <summary>
        ''' Texture8 is the largest coordinate-set count an FVF can declare, and it matches the
        ''' eight u/v pairs u through v7.
        ''' </summary>
        Public Const Format As VertexFormats = VertexFormats.PositionNormal Or _
                                               VertexFormats.Texture8 
        ''' <summary>
        ''' Filled once per type from Format, so it stays in step with the fields only while Format
        ''' does.
        ''' </summary>
        Public Shared Declaration() As VertexElement = VertexInformation.DeclaratorFromFormat(Format)
        ''' <summary>
        ''' Measures this structure's own type, so any instance, including a default one, gives the
        ''' same stride for creating or binding a buffer.
        ''' </summary>
        Public ReadOnly Property StrideSize() As Integer
            Get
                Return DXHelp.GetTypeSize(GetType(FVFPositionNormalTextured8))
            End Get
        End Property
        ''' <summary>
        ''' Returns a copy; assign a whole Vector3 to change the stored X, Y, Z.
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
        ''' Stores the normal exactly as given, without normalising it.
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
        Property Tu() As Single
            Get
                Return u
            End Get
            Set(ByVal Value As Single)
                u = Value
            End Set
        End Property
        Property Tv() As Single
            Get
                Return v
            End Get
            Set(ByVal Value As Single)
                v = Value
            End Set
        End Property

        Property Tu1() As Single
            Get
                Return u1
            End Get
            Set(ByVal Value As Single)
                u1 = Value
            End Set
        End Property
        Property Tv1() As Single
            Get
                Return v1
            End Get
            Set(ByVal Value As Single)
                v1 = Value
            End Set
        End Property
        Property Tu2() As Single
            Get
                Return u2
            End Get
            Set(ByVal Value As Single)
                u2 = Value
            End Set
        End Property
        Property Tv2() As Single
            Get
                Return v2
            End Get
            Set(ByVal Value As Single)
                v2 = Value
            End Set
        End Property
        Property Tu3() As Single
            Get
                Return u3
            End Get
            Set(ByVal Value As Single)
                u3 = Value
            End Set
        End Property
        Property Tv3() As Single
            Get
                Return v3
            End Get
            Set(ByVal Value As Single)
                v3 = Value
            End Set
        End Property
        Property Tu4() As Single
            Get
                Return u4
            End Get
            Set(ByVal Value As Single)
                u4 = Value
            End Set
        End Property
        Property Tv4() As Single
            Get
                Return v4
            End Get
            Set(ByVal Value As Single)
                v4 = Value
            End Set
        End Property
        Property Tu5() As Single
            Get
                Return u5
            End Get
            Set(ByVal Value As Single)
                u5 = Value
            End Set
        End Property
        Property Tv5() As Single
            Get
                Return v5
            End Get
            Set(ByVal Value As Single)
                v5 = Value
            End Set
        End Property
        Property Tu6() As Single
            Get
                Return u6
            End Get
            Set(ByVal Value As Single)
                u6 = Value
            End Set
        End Property
        Property Tv6() As Single
            Get
                Return v6
            End Get
            Set(ByVal Value As Single)
                v6 = Value
            End Set
        End Property
        ''' <summary>
        ''' Set 7 exists only in the eight-set types; u7 and v7 are the last fields, so they end
        ''' each vertex.
        ''' </summary>
        Property Tu7() As Single
            Get
                Return u7
            End Get
            Set(ByVal Value As Single)
                u7 = Value
            End Set
        End Property
        Property Tv7() As Single
            Get
                Return v7
            End Get
            Set(ByVal Value As Single)
                v7 = Value
            End Set
        End Property

        ''' <summary>
        ''' Same ordering rule as the seven-set type: set N must stay directly after set N-1 to
        ''' match Texture8.
        ''' </summary>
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
        Friend u5 As Single
        Friend v5 As Single
        Friend u6 As Single
        Friend v6 As Single
        Friend u7 As Single
        Friend v7 As Single
    End Structure

    ''' <summary>
    ''' 3 + 1 + 3 + 16 = 23 singles, 92 bytes per vertex; the weight, normal and UV order follows
    ''' the FVF reading order.
    ''' </summary>
    <Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)),Browsable(True)> Public Structure FVFPositionNormalTextured8Blend1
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
        Public Tu6 As Single
        Public Tv6 As Single
        Public Tu7 As Single
        Public Tv7 As Single
        ''' <summary>
        ''' PositionBlend1 (0x006) already holds the Position bit, so PositionNormal does not change
        ''' the weight count.
        ''' </summary>
        Public Const Format As VertexFormats = VertexFormats.PositionNormal Or _
                                               VertexFormats.Texture8 Or _
                                               VertexFormats.PositionBlend1
        Public Shared Declaration() As VertexElement = VertexInformation.DeclaratorFromFormat(Format)
    End Structure
    ''' <summary>
    ''' 3 + 2 + 3 + 16 = 24 singles, 96 bytes per vertex.
    ''' </summary>
    <Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)),Browsable(True)> Public Structure FVFPositionNormalTextured8Blend2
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
        Public Tu6 As Single
        Public Tv6 As Single
        Public Tu7 As Single
        Public Tv7 As Single
        ''' <summary>
        ''' Normal instead of PositionNormal for the same bit-field reason: 0x008 OR 0x002 would
        ''' become the three-weight code 0x00A.
        ''' </summary>
        Public Const Format As VertexFormats = VertexFormats.Normal Or _
                                               VertexFormats.Texture8 Or _
                                               VertexFormats.PositionBlend2
        Public Shared Declaration() As VertexElement = VertexInformation.DeclaratorFromFormat(Format)
    End Structure

    ''' <summary>
    ''' 3 + 3 + 3 + 16 = 25 singles, 100 bytes per vertex.
    ''' </summary>
    <Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)),Browsable(True)> Public Structure FVFPositionNormalTextured8Blend3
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
        Public Tu6 As Single
        Public Tv6 As Single
        Public Tu7 As Single
        Public Tv7 As Single
        ''' <summary>
        ''' PositionBlend3 (0x00A) already holds the Position bit, so the combination keeps three
        ''' weights.
        ''' </summary>
        Public Const Format As VertexFormats = VertexFormats.PositionNormal Or _
                                               VertexFormats.Texture8 Or _
                                               VertexFormats.PositionBlend3
        Public Shared Declaration() As VertexElement = VertexInformation.DeclaratorFromFormat(Format)
    End Structure

    ''' <summary>
    ''' 3 + 4 + 3 + 16 = 26 singles, 104 bytes per vertex.
    ''' </summary>
    <Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)),Browsable(True)> Public Structure FVFPositionNormalTextured8Blend4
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
        Public Tu6 As Single
        Public Tv6 As Single
        Public Tu7 As Single
        Public Tv7 As Single
        ''' <summary>
        ''' Normal keeps the position field at the four-weight code 0x00C; OR-ing in Position would
        ''' turn it into 0x00E.
        ''' </summary>
        Public Const Format As VertexFormats = VertexFormats.Normal Or _
                                               VertexFormats.Texture8 Or _
                                               VertexFormats.PositionBlend4
        Public Shared Declaration() As VertexElement = VertexInformation.DeclaratorFromFormat(Format)
    End Structure
#End Region
#Region "PositionTextured8"
    ''' <summary>
    ''' Position plus eight texture sets and no normal. X, Y, Z, Tu and Tv come first, and Tu1
    ''' through Tv7 follow because later field declarations still follow earlier ones in memory,
    ''' giving 3 + 16 = 19 singles, 76 bytes. Unlike the types above, it has no Declaration array
    ''' and no Editor attribute.
    ''' </summary>
    Public Structure FVFPositionTextured8
        Public X As Single, Y As Single, Z As Single 'POSITION
        Public Tu As Single, Tv As Single 'u,v at vertex,just for managed texturing one UV

        ''' <summary>
        ''' Position alone with no normal bit, so vertices of this type carry no lighting normal.
        ''' </summary>
        Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Texture8

        ''' <summary>
        ''' Copies the single U, V pair into all eight sets. For example, New
        ''' FVFPositionTextured8(p, 0.5, 0.25) gives Tu = Tu1 = ... = Tu7 = 0.5 and every Tv = 0.25,
        ''' so every set addresses the same texel position until a caller overwrites one.
        ''' </summary>
        Public Sub New(ByVal P As Vector3, ByVal U As Single, ByVal V As Single)
            X = P.X
            Y = P.Y
            Z = P.Z
            Tu = U
            Tv = V
            Tu1 = U
            Tv1 = V
            Tu2 = U
            Tv2 = V
            Tu3 = U
            Tv3 = V
            Tu4 = U
            Tv4 = V
            Tu5 = U
            Tv5 = V
            Tu6 = U
            Tv6 = V

            Tu7 = U
            Tv7 = V
        End Sub

        ''' <summary>
        ''' The getter returns a new Vector3 built from X, Y, Z; write back by assigning a whole
        ''' vector.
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
        ''' Shared here, so it is read from the type without needing a vertex. Marshal.SizeOf
        ''' measures the marshalled sequential layout, which gives 76 bytes for the nineteen
        ''' singles.
        ''' </summary>
        Public Shared ReadOnly Property StrideSize() As Integer
            Get
                Return System.Runtime.InteropServices.Marshal.SizeOf(GetType(FVFPositionTextured8))
            End Get
        End Property

        ''' <summary>
        ''' Declared after the members above, yet stored right after Tv; sets 1 through 7 must keep
        ''' this order to match Texture8.
        ''' </summary>
        Public Tu1 As Single, Tv1 As Single 'u1,v1 at vertex,just for multi texturing  
        Public Tu2 As Single, Tv2 As Single 'u2,v2 at vertex,just for multi texturing 
        Public Tu3 As Single, Tv3 As Single 'u3,v3 at vertex,just for multi texturing  
        Public Tu4 As Single, Tv4 As Single 'u4,v4 at vertex,just for multi texturing 
        Public Tu5 As Single, Tv5 As Single 'u5,v5 at vertex,just for multi texturing  
        Public Tu6 As Single, Tv6 As Single 'u6,v6 at vertex,just for multi texturing 
        Public Tu7 As Single, Tv7 As Single 'u7,v7 at vertex,just for multi texturing 

    End Structure
#End Region
