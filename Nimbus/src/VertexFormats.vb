' Defines value-type vertex layouts for Managed DirectX, each pairing public fields in the order
' Direct3D reads them with format flags, an element declaration, or both. Constructors and
' Position-style properties copy between the flat Single fields and DirectX vector types, and
' StrideSize reports the byte size of one vertex. FVFPositionColored converts both ways with the
' stock CustomVertex types. FVFPositionNormalTexturedBinormalTangent also holds shared helpers
' that scan element arrays for a usage, and a routine that rebuilds a mesh into its own layout and
' fills in normals, tangents and binormals. Shared declarations built from
' StrongInternals.CoreReference.Direct3DDevice need that device to exist when the structure's
' shared fields are first initialized.
Option Explicit On
Option Strict On
Imports Microsoft.DirectX
Imports System.Runtime.InteropServices

''' <summary> This format is designed for storing tranformed
''' verts with a diffuse color and eight sets of texture coordinates.
''' </summary>
Public Structure FVFTransformedColoredTextured8

    ' Screen space X coordinate of the vertex.
    Public X As Single

    ' Screen space Y coordinate of the vertex.
    Public Y As Single

    ' Screen space Z coordinate of the vertex.
    Public Z As Single

    ' Normalized distance from near clipping plane to
    ' far clipping plane value of this vertex. 
    Public W As Single

    ''' <summary>
    ''' Diffuse color packed as a 32-bit ARGB Integer by Color.ToArgb in the constructor; it sits
    ''' right after W because the Diffuse flag makes Direct3D read the color before the texture
    ''' sets, so moving it would misread the buffer.
    ''' </summary>
    Public C As Integer

    ' Texture coordinate.
    Public Tu As Single
    Public Tv As Single

    ''' <summary>
    ''' Texture sets 1 to 7; the order Tu, Tv, Tu1, Tv1 and so on must stay as is, because Texture8
    ''' tells Direct3D to read eight consecutive two-float pairs after the color.
    ''' </summary>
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


    ' Combination of custom vertex flags.
    Public Const Format As Direct3D.VertexFormats = _
        Direct3D.VertexFormats.Transformed Or Direct3D.VertexFormats.Texture8 Or _
        Direct3D.VertexFormats.Diffuse


    ' Initialize the custom vertex.
    Sub New(ByVal P As Vector4, ByVal Color As Drawing.Color, ByVal U As Single, ByVal V As Single)
        ' Every one of the eight texture sets gets the same U and V, so a caller wanting different
        ' coordinates per stage must set those fields afterwards.
        X = P.X
        Y = P.Y
        Z = P.Z
        W = P.W
        ' ToArgb puts alpha in the high byte, so the stored Integer is negative for any color
        ' whose alpha is 128 or more.
        C = Color.ToArgb()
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
    End Sub 'New

    ''' <summary>
    ''' Gathers or scatters the four position fields as one Vector4; Vector4 is a structure, so
    ''' changing members of the returned value leaves the vertex untouched unless it is assigned
    ''' back.
    ''' </summary>
    Public Property Position() As Vector4
        Get
            Return New Vector4(X, Y, Z, W)
        End Get
        Set(ByVal Value As Vector4)
            X = Value.X
            Y = Value.Y
            Z = Value.Z
            W = Value.W
        End Set
    End Property

    ''' <summary>
    ''' Marshal.SizeOf with the structure's sequential layout: 4 position Singles, the Integer color
    ''' and 16 texture Singles are 21 fields of 4 bytes, 84 bytes.
    ''' </summary>
    Public Shared ReadOnly Property StrideSize() As Integer
        Get
            Return Marshal.SizeOf(GetType(FVFTransformedColoredTextured8))
        End Get
    End Property

End Structure ' FVFTransformedColoredTextured8


''' <summary>
''' This format is designed for storing tranformed
''' verts with eight sets of texture coordinates.
''' </summary>
Public Structure FVFTransformedTextured8

    ' Screen space X coordinate of the vertex.
    Public X As Single

    ' Screen space Y coordinate of the vertex.
    Public Y As Single

    ' Screen space Z coordinate of the vertex.
    Public Z As Single

    ' Normalized distance from near clipping plane to
    ' far clipping plane value of this vertex. 
    Public W As Single

    ' Texture coordinate.
    Public Tu As Single
    Public Tv As Single

    ''' <summary>
    ''' Same eight-pair sequence as the colored variant, but starting straight after W because this
    ''' format has no diffuse member.
    ''' </summary>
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

    ' Combination of custom vertex flags.
    Public Const Format As Direct3D.VertexFormats = _
        Direct3D.VertexFormats.Transformed Or Direct3D.VertexFormats.Texture8


    ' Initialize the custom vertex.
    Sub New(ByVal P As Vector4, ByVal U As Single, ByVal V As Single)
        ' Copies the single U and V pair into all eight texture sets.
        X = P.X
        Y = P.Y
        Z = P.Z
        W = P.W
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
    End Sub 'New

    Public Property Position() As Vector4
        Get
            Return New Vector4(X, Y, Z, W)
        End Get
        Set(ByVal Value As Vector4)
            X = Value.X
            Y = Value.Y
            Z = Value.Z
            W = Value.W
        End Set
    End Property

    ''' <summary>
    ''' With no color field the size is 4 plus 16 Singles, 80 bytes.
    ''' </summary>
    Public Shared ReadOnly Property StrideSize() As Integer
        Get
            Return Marshal.SizeOf(GetType(FVFTransformedTextured8))
        End Get
    End Property

End Structure ' FVFTransformedTextured8

''' <summary>
''' Carries no Format constant; its layout is given to Direct3D only through the shared dec element
''' array below.
''' </summary>
Public Structure FVFTransformedTextured8AllComponents

    ' Screen space X coordinate of the vertex.
    Public X As Single

    ' Screen space Y coordinate of the vertex.
    Public Y As Single

    ' Screen space Z coordinate of the vertex.
    Public Z As Single

    ' Normalized distance from near clipping plane to
    ' far clipping plane value of this vertex. 
    Public W As Single

    ' Texture coordinate.
    Public Tx As Single
    Public Ty As Single
    Public Tz As Single
    Public Tw As Single
    ''' <summary>
    ''' Each stage takes four Singles (x, y, z, w), 16 bytes, matching the Float4 entries in dec.
    ''' </summary>
    Public Tx1 As Single
    Public Ty1 As Single
    Public Tz1 As Single
    Public Tw1 As Single
    Public Tx2 As Single
    Public Ty2 As Single
    Public Tz2 As Single
    Public Tw2 As Single
    Public Tx3 As Single
    Public Ty3 As Single
    Public Tz3 As Single
    Public Tw3 As Single
    Public Tx4 As Single
    Public Ty4 As Single
    Public Tz4 As Single
    Public Tw4 As Single
    Public Tx5 As Single
    Public Ty5 As Single
    Public Tz5 As Single
    Public Tw5 As Single
    Public Tx6 As Single
    Public Ty6 As Single
    Public Tz6 As Single
    Public Tw6 As Single
    Public Tx7 As Single
    Public Ty7 As Single
    Public Tz7 As Single
    Public Tw7 As Single


    ''' <summary>
    ''' Element table for stream 0: position at offset 0, then texture stage n at 16 + 16·n, e.g.
    ''' stage 7 at 16 + 112 = 128, ending at 144 bytes, which equals StrideSize.
    ''' VertexDeclarationEnd closes the list, and any change to field order or type needs the
    ''' matching entry changed here.
    ''' </summary>
    Public Shared dec() As Microsoft.DirectX.Direct3D.VertexElement = { _
   New Microsoft.DirectX.Direct3D.VertexElement(0, 0, Microsoft.DirectX.Direct3D.DeclarationType.Float4, Microsoft.DirectX.Direct3D.DeclarationMethod.Default, Microsoft.DirectX.Direct3D.DeclarationUsage.PositionTransformed, 0), _
    New Microsoft.DirectX.Direct3D.VertexElement(0, 16, Microsoft.DirectX.Direct3D.DeclarationType.Float4, Microsoft.DirectX.Direct3D.DeclarationMethod.Default, Microsoft.DirectX.Direct3D.DeclarationUsage.TextureCoordinate, 0), _
   New Microsoft.DirectX.Direct3D.VertexElement(0, 32, Microsoft.DirectX.Direct3D.DeclarationType.Float4, Microsoft.DirectX.Direct3D.DeclarationMethod.Default, Microsoft.DirectX.Direct3D.DeclarationUsage.TextureCoordinate, 1), _
   New Microsoft.DirectX.Direct3D.VertexElement(0, 48, Microsoft.DirectX.Direct3D.DeclarationType.Float4, Microsoft.DirectX.Direct3D.DeclarationMethod.Default, Microsoft.DirectX.Direct3D.DeclarationUsage.TextureCoordinate, 2), _
   New Microsoft.DirectX.Direct3D.VertexElement(0, 64, Microsoft.DirectX.Direct3D.DeclarationType.Float4, Microsoft.DirectX.Direct3D.DeclarationMethod.Default, Microsoft.DirectX.Direct3D.DeclarationUsage.TextureCoordinate, 3), _
   New Microsoft.DirectX.Direct3D.VertexElement(0, 80, Microsoft.DirectX.Direct3D.DeclarationType.Float4, Microsoft.DirectX.Direct3D.DeclarationMethod.Default, Microsoft.DirectX.Direct3D.DeclarationUsage.TextureCoordinate, 4), _
   New Microsoft.DirectX.Direct3D.VertexElement(0, 96, Microsoft.DirectX.Direct3D.DeclarationType.Float4, Microsoft.DirectX.Direct3D.DeclarationMethod.Default, Microsoft.DirectX.Direct3D.DeclarationUsage.TextureCoordinate, 5), _
   New Microsoft.DirectX.Direct3D.VertexElement(0, 112, Microsoft.DirectX.Direct3D.DeclarationType.Float4, Microsoft.DirectX.Direct3D.DeclarationMethod.Default, Microsoft.DirectX.Direct3D.DeclarationUsage.TextureCoordinate, 6), _
   New Microsoft.DirectX.Direct3D.VertexElement(0, 128, Microsoft.DirectX.Direct3D.DeclarationType.Float4, Microsoft.DirectX.Direct3D.DeclarationMethod.Default, Microsoft.DirectX.Direct3D.DeclarationUsage.TextureCoordinate, 7), _
   Direct3D.VertexElement.VertexDeclarationEnd}

    ' Initialize the custom vertex.
    Sub New(ByVal P As Vector4, ByVal U As Single, ByVal V As Single)
        ' Only the first two components of each stage are set; Tz, Tw and their numbered copies
        ' stay at the structure default of zero.
        X = P.X
        Y = P.Y
        Z = P.Z
        W = P.W
        Tx = U
        Ty = V
        Tx1 = U
        Ty1 = V
        Tx2 = U
        Ty2 = V
        Tx3 = U
        Ty3 = V
        Tx4 = U
        Ty4 = V
        Tx5 = U
        Ty5 = V
        Tx6 = U
        Ty6 = V
        Tx7 = U
        Ty7 = V
    End Sub 'New

    Public Property Position() As Vector4
        Get
            Return New Vector4(X, Y, Z, W)
        End Get
        Set(ByVal Value As Vector4)
            X = Value.X
            Y = Value.Y
            Z = Value.Z
            W = Value.W
        End Set
    End Property

    ''' <summary>
    ''' The Float4 position and eight Float4 stages are 36 Singles, 144 bytes.
    ''' </summary>
    Public Shared ReadOnly Property StrideSize() As Integer
        Get
            Return Marshal.SizeOf(GetType(FVFTransformedTextured8AllComponents))
        End Get
    End Property

End Structure ' FVFTransformedTextured8AllComponents


''' <summary>
''' The Editor attribute makes property grids edit this type with VertexEditor, and Browsable keeps
''' it visible there.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor))> _
<System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionColored

    ' X coordinate of the vertex.
    Public X As Single

    ' Y coordinate of the vertex.
    Public Y As Single

    ' Z coordinate of the vertex.
    Public Z As Single

    ' Lit color to use.
    Public C As Integer

    ' Combination of custom vertex flags.
    Public Const Format As Direct3D.VertexFormats = _
        Direct3D.VertexFormats.Position Or Direct3D.VertexFormats.Diffuse

    ''' <summary>
    ''' Built once with the type's shared fields, on whatever device StrongInternals.CoreReference
    ''' holds at that moment; position is Float3 at offset 0 and the packed Color element sits at
    ''' offset 12, right after the three 4-byte Singles.
    ''' </summary>
    Public Shared Declaration As Direct3D.VertexDeclaration = New Direct3D.VertexDeclaration( _
        StrongInternals.CoreReference.Direct3DDevice, New Direct3D.VertexElement() {New Direct3D.VertexElement( _
        0, 0, Direct3D.DeclarationType.Float3, Direct3D.DeclarationMethod.Default, _
        Direct3D.DeclarationUsage.Position, 0), New Direct3D.VertexElement( _
        0, 12, Direct3D.DeclarationType.Color, Direct3D.DeclarationMethod.Default, _
        Direct3D.DeclarationUsage.Color, 0), Microsoft.DirectX.Direct3D.VertexElement.VertexDeclarationEnd})

    ' Initialize the custom vertex.
    Sub New(ByVal Pos As Vector3, ByVal Color As Drawing.Color)
        X = Pos.X
        Y = Pos.Y
        Z = Pos.Z
        C = Color.ToArgb()
    End Sub 'New


    ' Initialize the custom vertex.
    Sub New(ByVal Pos As Vector3, ByVal Color As Integer)
        ' Takes an already packed ARGB value and stores it as is, with no conversion.
        X = Pos.X
        Y = Pos.Y
        Z = Pos.Z
        C = Color
    End Sub 'New

    ''' <summary>
    ''' Unlike the transformed formats this is an instance property and gets the size from
    ''' DXHelp.GetTypeSize; the fields cover 3 Singles and 1 Integer.
    ''' </summary>
    Public ReadOnly Property StrideSize() As Integer
        Get
            Return DXHelp.GetTypeSize(GetType(FVFPositionColored))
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

    ''' <summary>
    ''' Raw view of the packed value; the Color property below reads and writes the same C through
    ''' Drawing.Color.
    ''' </summary>
    Public Property ARGB() As Integer
        Get
            Return C
        End Get
        Set(ByVal Value As Integer)
            C = Value
        End Set
    End Property

    ''' <summary>
    ''' FromArgb(C) rebuilds the color with its alpha, but as an unnamed color, so Equals against a
    ''' named color such as Color.White is False even with identical bits.
    ''' </summary>
    Public Property Color() As System.Drawing.Color
        Get
            Return Drawing.Color.FromArgb(C)
        End Get
        Set(ByVal Value As System.Drawing.Color)
            C = Value.ToArgb()
        End Set
    End Property

    ''' <summary>
    ''' Narrowing operators need an explicit CType under Option Strict; sources without a color get
    ''' C = -1, which has all 32 ARGB bits set, opaque white.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal From As Direct3D.CustomVertex.PositionOnly) As FVFPositionColored
        Dim New_ As New FVFPositionColored()
        New_.X = From.X
        New_.Y = From.Y
        New_.Z = From.Z
        New_.C = -1
        Return New_
    End Operator 'CType(ByVal From As PositionOnly) As FVFPositionColored

    ''' <summary>
    ''' The normal is dropped because this layout has nowhere to keep it.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal From As Direct3D.CustomVertex.PositionNormal) As FVFPositionColored
        Dim New_ As New FVFPositionColored()
        New_.X = From.X
        New_.Y = From.Y
        New_.Z = From.Z
        New_.C = -1
        Return New_
    End Operator 'CType(ByVal From As PositionNormal) As FVFPositionColored

    ''' <summary>
    ''' The stock type's Color is already a packed Integer, so it is copied straight.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal From As Direct3D.CustomVertex.PositionColored) As FVFPositionColored
        Dim New_ As New FVFPositionColored()
        New_.X = From.X
        New_.Y = From.Y
        New_.Z = From.Z
        New_.C = From.Color
        Return New_
    End Operator 'CType(ByVal From As PositionColored) As FVFPositionColored


    ''' <summary>
    ''' Normal and texture coordinates are discarded; only the position survives, with white as the
    ''' color.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal From As Direct3D.CustomVertex.PositionNormalTextured) As FVFPositionColored
        Dim New_ As New FVFPositionColored()
        New_.X = From.X
        New_.Y = From.Y
        New_.Z = From.Z
        New_.C = -1
        Return New_
    End Operator 'CType(ByVal From As PositionNormalTextured) As FVFPositionColored

    ''' <summary>
    ''' Keeps position and packed color and discards the normal.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal From As Direct3D.CustomVertex.PositionNormalColored) As FVFPositionColored
        Dim New_ As New FVFPositionColored()
        New_.X = From.X
        New_.Y = From.Y
        New_.Z = From.Z
        New_.C = From.Color
        Return New_
    End Operator 'CType(ByVal From As PositionNormalColored) As FVFPositionColored

    ''' <summary>
    ''' The result's normal is left at the zero vector, so anything lit with it needs a normal set
    ''' separately.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal From As FVFPositionColored) As Direct3D.CustomVertex.PositionNormal
        Dim New_ As New Direct3D.CustomVertex.PositionNormal()
        New_.X = From.X
        New_.Y = From.Y
        New_.Z = From.Z
        Return New_
    End Operator 'CType(ByVal From As FVFPositionColored) As PositionNormal

    ''' <summary>
    ''' Keeps only the position; the color is lost.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal From As FVFPositionColored) As Direct3D.CustomVertex.PositionOnly
        Dim New_ As New Direct3D.CustomVertex.PositionOnly()
        New_.X = From.X
        New_.Y = From.Y
        New_.Z = From.Z
        Return New_
    End Operator 'CType(ByVal From As FVFPositionColored) As PositionOnly

    ''' <summary>
    ''' Together with the PositionColored to FVFPositionColored operator this round-trips position
    ''' and color without loss.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal From As FVFPositionColored) As Direct3D.CustomVertex.PositionColored
        Dim New_ As New Direct3D.CustomVertex.PositionColored()
        New_.X = From.X
        New_.Y = From.Y
        New_.Z = From.Z
        New_.Color = From.C
        Return New_
    End Operator 'CType(ByVal From As FVFPositionColored) As PositionColored

    ''' <summary>
    ''' Copies position and color; the normal stays zero.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal From As FVFPositionColored) As Direct3D.CustomVertex.PositionNormalColored
        Dim New_ As New Direct3D.CustomVertex.PositionNormalColored()
        New_.X = From.X
        New_.Y = From.Y
        New_.Z = From.Z
        New_.Color = From.C
        Return New_
    End Operator 
End Structure ' FVFPositionColored
''' <summary>
''' Textured vertex with a tangent frame: position, normal, one UV pair, binormal and tangent, the
''' layout GenerateTangents rebuilds meshes into.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor))> _
<System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTexturedBinormalTangent

    ' Position
    Public P As Vector3
    ' Normal
    Public N As Vector3
    ' U-coordinate
    Public Tu As Single
    ' V-coordinate
    Public Tv As Single
    ''' <summary>
    ''' Binormal sits at byte 32 and Tangent at byte 44, after the 12-byte position, 12-byte normal
    ''' and 8-byte UV, for a 56-byte vertex; these offsets must match both Declaration and
    ''' CreateTangentVertexElements.
    ''' </summary>
    Public Binormal As Vector3
    Public Tangent As Vector3

    ' Combination of custom vertex flags.
    Public Const Format As Direct3D.VertexFormats = _
        Direct3D.VertexFormats.Position Or _
       Direct3D.VertexFormats.Normal Or _
       Direct3D.VertexFormats.Texture3

    ''' <summary>
    ''' Device-bound declaration with the same five elements as CreateTangentVertexElements, created
    ''' from CoreReference's device when the shared fields initialize.
    ''' </summary>
    Public Shared Declaration As Direct3D.VertexDeclaration = New Direct3D.VertexDeclaration( _
    StrongInternals.CoreReference.Direct3DDevice, New Direct3D.VertexElement() { _
    New Direct3D.VertexElement(0, 0, Direct3D.DeclarationType.Float3, Direct3D.DeclarationMethod.Default, Direct3D.DeclarationUsage.Position, 0), _
    New Direct3D.VertexElement(0, 12, Direct3D.DeclarationType.Float3, Direct3D.DeclarationMethod.Default, Direct3D.DeclarationUsage.Normal, 0), _
    New Direct3D.VertexElement(0, 24, Direct3D.DeclarationType.Float2, Direct3D.DeclarationMethod.Default, Direct3D.DeclarationUsage.TextureCoordinate, 0), _
    New Direct3D.VertexElement(0, 32, Direct3D.DeclarationType.Float3, Direct3D.DeclarationMethod.Default, Direct3D.DeclarationUsage.BiNormal, 0), _
    New Direct3D.VertexElement(0, 44, Direct3D.DeclarationType.Float3, Direct3D.DeclarationMethod.Default, Direct3D.DeclarationUsage.Tangent, 0), _
    Microsoft.DirectX.Direct3D.VertexElement.VertexDeclarationEnd})


    ''' <summary>
    ''' Size comes from DXHelp.GetTypeSize; the fields add up to 14 Singles.
    ''' </summary>
    Public ReadOnly Property StrideSize() As Integer
        Get
            Return DXHelp.GetTypeSize(GetType(FVFPositionNormalTexturedBinormalTangent))
        End Get
    End Property

    Public Property Position() As Vector3
        Get
            Return P
        End Get
        Set(ByVal Value As Vector3)
            P = Value
        End Set
    End Property

    Public Property Normal() As Vector3
        Get
            Return N
        End Get
        Set(ByVal Value As Vector3)
            N = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns a fresh, device-independent element array on each call, which is what Mesh.Clone
    ''' takes in GenerateTangents; offsets 0, 12, 24, 32 and 44 follow the field order.
    ''' </summary>
    Public Shared Function CreateTangentVertexElements() As Direct3D.VertexElement()
        ' Textured vnBT
        Return New Direct3D.VertexElement() { _
      New Direct3D.VertexElement(0, 0, _
      Direct3D.DeclarationType.Float3, Direct3D.DeclarationMethod.Default, _
      Direct3D.DeclarationUsage.Position, 0), _
      New Direct3D.VertexElement(0, 12, _
      Direct3D.DeclarationType.Float3, Direct3D.DeclarationMethod.Default, _
      Direct3D.DeclarationUsage.Normal, 0), _
      New Direct3D.VertexElement(0, 24, _
      Direct3D.DeclarationType.Float2, Direct3D.DeclarationMethod.Default, _
      Direct3D.DeclarationUsage.TextureCoordinate, 0), _
      New Direct3D.VertexElement(0, 32, _
      Direct3D.DeclarationType.Float3, Direct3D.DeclarationMethod.Default, _
      Direct3D.DeclarationUsage.BiNormal, 0), _
      New Direct3D.VertexElement(0, 44, _
      Direct3D.DeclarationType.Float3, Direct3D.DeclarationMethod.Default, _
      Direct3D.DeclarationUsage.Tangent, 0), _
      Microsoft.DirectX.Direct3D.VertexElement.VertexDeclarationEnd}
    End Function

    ''' <summary>
    ''' Given a vertex declaration it tells whether it contains tangents
    ''' </summary>
    ''' <param name="declaration">array of VertexElement</param>
    ''' <returns>true if it contains a vertex element of type Tangent</returns>
    Public Shared Function ContainsTangent(ByVal declaration() As Direct3D.VertexElement) As Boolean
        Dim i As Integer
        ' Linear scan that stops at the first Tangent element; an empty array gives False, and
        ' Nothing throws when Length is read.
        For i = 0 To declaration.Length - 1
            If declaration(i).DeclarationUsage = Direct3D.DeclarationUsage.Tangent Then
                Return True
            End If
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Given a vertex declaration it tells whether it contains binormals
    ''' </summary>
    ''' <param name="declaration">array of VertexElement</param>
    ''' <returns>true if it contains a vertex element of type BiNormal</returns>
    Public Shared Function ContainsBinormal(ByVal declaration() As Direct3D.VertexElement) As Boolean
        Dim i As Integer
        ' Same scan, looking for BiNormal.
        For i = 0 To declaration.Length - 1
            If declaration(i).DeclarationUsage = Direct3D.DeclarationUsage.BiNormal Then
                Return True
            End If
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Given a vertex declaration it tells whether it contains normals
    ''' </summary>
    ''' <param name="declaration">array of VertexElement</param>
    ''' <returns>true if it contains a vertex element of type Normal</returns>
    Public Shared Function ContainsNormal(ByVal declaration() As Direct3D.VertexElement) As Boolean
        Dim i As Integer
        ' Same scan for Normal; the usage index is not checked, so any normal set counts.
        For i = 0 To declaration.Length - 1
            If declaration(i).DeclarationUsage = Direct3D.DeclarationUsage.Normal Then
                Return True
            End If
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Given a vertex declaration it tells whether it contains textures
    ''' </summary>
    ''' <param name="declaration">array of VertexElement</param>
    ''' <returns>True if it contains a vertex element of type TextureCoordinate</returns>
    Public Shared Function ContainsTexture(ByVal declaration() As Direct3D.VertexElement) As Boolean
        Dim i As Integer
        ' Any texture stage counts, whatever its usage index.
        For i = 0 To declaration.Length - 1
            If declaration(i).DeclarationUsage = Direct3D.DeclarationUsage.TextureCoordinate Then
                Return True
            End If
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Given a vertex declaration it tells whether it contains colors
    ''' </summary>
    ''' <param name="declaration">array of VertexElement</param>
    ''' <returns>True if it contains a vertex element of type Color</returns>
    Public Shared Function ContainsColor(ByVal declaration() As Direct3D.VertexElement) As Boolean
        Dim i As Integer
        ' Any Color element matches, whatever its usage index.
        For i = 0 To declaration.Length - 1
            If declaration(i).DeclarationUsage = Direct3D.DeclarationUsage.Color Then
                Return True
            End If
        Next i
        Return False
    End Function

    ''' <summary>
    ''' To create tangents you require that the mesh have a declaration that contains 
    ''' Positions, normals and texture coordinates. If any of them are absent they will be generated
    ''' </summary>
    ''' <param name="objmesh">Mesh to generate normals and tangents for</param>
    Public Shared Sub GenerateTangents(ByRef objmesh As Microsoft.DirectX.Direct3D.Mesh)
        Dim i As Integer
        ' A missing mesh is rejected before anything is touched.
        If objmesh Is Nothing Then
            Throw New ArgumentNullException("Mesh", "Can't generate normals and tangents without valid mesh.")
        End If


        Dim Declarations() As Direct3D.VertexElement = objmesh.Declaration
        ' A mesh that already has a Tangent element is left unchanged, so the caller keeps the
        ' same object and declaration.
        If ContainsTangent(Declarations) Then
            Return
        End If

        Dim HasNormals As Boolean = False
        Dim HasTexture As Boolean = False
        Dim TempMesh As Microsoft.DirectX.Direct3D.Mesh

        ' Records whether the original declaration has a Normal element; the loop ends early once
        ' both flags are set.
        For i = 0 To Declarations.Length - 1
            If Declarations(i).DeclarationUsage = Direct3D.DeclarationUsage.Normal Then
                HasNormals = True
            End If
            If Declarations(i).DeclarationUsage = Direct3D.DeclarationUsage.Tangent Then
                HasTexture = True
            End If
            If HasNormals And HasTexture Then
                Exit For
            End If
        Next i

        ' update mesh to contain tangents
        Declarations = FVFPositionNormalTexturedBinormalTangent.CreateTangentVertexElements()

        ' clone mesh to new declaration
        TempMesh = objmesh.Clone(objmesh.Options.Value, Declarations, StrongInternals.CoreReference.Direct3DDevice)
        ' The original mesh is disposed and the ByRef variable replaced, so any other reference
        ' the caller kept to the old mesh now points at a disposed object.
        objmesh.Dispose()
        objmesh = Nothing
        ' The final mesh is a second clone of the temporary one in the same layout, after which
        ' the temporary is disposed; the caller ends up owning only this mesh.
        objmesh = TempMesh.Clone(TempMesh.Options.Value, Declarations, StrongInternals.CoreReference.Direct3DDevice)
        TempMesh.Dispose()
        TempMesh = Nothing

        ' now generate normals and tangents if necessary
        Dim nMissingNormals As Boolean = False
        ' Flags for the vertex data scan; by the code, MissingTextures turns False when some
        ' vertex has a zero tangent, which later forces tangent generation.
        Dim MissingTextures As Boolean = True
        Dim HasNormalData As Boolean = True
        ' Locks all NumberVertices vertices as an array of this structure, which lines up only
        ' because the clone above put the mesh in exactly this layout.
        Dim verts() As FVFPositionNormalTexturedBinormalTangent = _
            CType(objmesh.LockVertexBuffer(GetType(FVFPositionNormalTexturedBinormalTangent), Direct3D.LockFlags.None, objmesh.NumberVertices), FVFPositionNormalTexturedBinormalTangent())

        For i = 0 To verts.Length - 1
            ' Zero length means an all-zero vector, e.g. a normal of (0, 0, 0); one such vertex is
            ' enough to recompute normals for the whole mesh.
            If verts(i).Normal.Length() = Vector3.Empty.Length() Then HasNormalData = False
            If verts(i).Tangent.Length() = Vector3.Empty.Length() Then MissingTextures = False
            If nMissingNormals And Not HasNormalData And Not MissingTextures Then Exit For
        Next i

        ' The vertex data can override the declaration flags: normals are recomputed if the
        ' declaration lacked them or any vertex has a zero normal, and tangents if any vertex has
        ' a zero tangent.
        If Not HasNormalData Then HasNormals = False
        If Not MissingTextures Then HasTexture = False

        ' Unlocks before the mesh-wide computations below work on the same buffer.
        objmesh.UnlockVertexBuffer()

        If Not HasNormals Then
            ' ComputeNormals takes face adjacency, built here by ConvertPointRepsToAdjacency from
            ' an empty array.
            Dim rgdwAdjacency() As Integer = objmesh.ConvertPointRepsToAdjacency(New Integer() {})
            Try
                objmesh.ComputeNormals(rgdwAdjacency)

            Catch ex As Direct3D.Direct3DXException
                ' A failure is shown in a message box and the method carries on to tangents with
                ' whatever normals the mesh holds.
                MsgBox(ex.ToString)
            End Try

        End If
        If Not HasTexture Then

            ' Tangents are computed from texture stage 0 into tangent index 0; the binormal index
            ' of -1 leaves binormals to the loop below, and the last 0 turns off wrapping.
            objmesh.ComputeTangent(0, 0, -1, 0)

            ' compute binormals
            verts = CType(objmesh.LockVertexBuffer(GetType(FVFPositionNormalTexturedBinormalTangent), Direct3D.LockFlags.None, objmesh.NumberVertices), FVFPositionNormalTexturedBinormalTangent())

            For i = 0 To verts.Length - 1
                ' Binormal = Tangent × Normal; e.g. tangent (1, 0, 0) and normal (0, 0, 1) give
                ' (0, -1, 0), and swapping the operands would flip its sign.
                verts(i).Binormal = Vector3.Cross(verts(i).Tangent, verts(i).N)
            Next i

            objmesh.UnlockVertexBuffer()
            Try
                ' Faces are re-sorted by attribute using fresh adjacency; any exception here is
                ' swallowed, leaving the mesh unoptimized but otherwise as computed.
                Dim rgdwAdjacency() As Integer = objmesh.ConvertPointRepsToAdjacency(New Integer() {})
                objmesh.OptimizeInPlace(Direct3D.MeshFlags.OptimizeAttributeSort, rgdwAdjacency)
                rgdwAdjacency = Nothing
            Catch ex As Exception

            End Try
        End If

    End Sub 

End Structure ' FVFPositionNormalTexturedBinormalTangent

''' <summary>
''' Position, normal and two UV sets; Y and the UV fields are Friend, so code outside the assembly
''' reaches them only through Position and the Tu, Tv, Tu1 and Tv1 properties.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured2

    ' Position
    Public X As Single
    Friend Y As Single
    Public Z As Single
    ' Normal
    Public Nx As Single
    Public Ny As Single
    Public Nz As Single
    ' U-coordinate
    Friend u As Single
    Friend v As Single
    Friend u1 As Single
    Friend v1 As Single

    ' Combination of custom vertex flags.
    Public Const Format As Direct3D.VertexFormats = Direct3D.VertexFormats.Position Or Direct3D.VertexFormats.Normal Or Direct3D.VertexFormats.Texture2

    ''' <summary>
    ''' Derived from Format, so it is device independent and follows the format order: position,
    ''' normal, then two Float2 sets, 40 bytes in all.
    ''' </summary>
    Public Shared Declaration() As Direct3D.VertexElement = Direct3D.VertexInformation.DeclaratorFromFormat(Format)
    ' Initialize the custom vertex.
    Sub New(ByVal Pos As Vector3, ByVal Nor As Vector3, ByVal TextureU As Single, ByVal TextureV As Single, ByVal TextureU1 As Single, ByVal TextureV1 As Single)
        X = Pos.X
        Y = Pos.Y
        Z = Pos.Z
        Nx = Nor.X
        Ny = Nor.Y
        Nz = Nor.Z
        u = TextureU
        v = TextureV
        u1 = TextureU1
        v1 = TextureV1
    End Sub 'New

    ''' <summary>
    ''' Size comes from DXHelp.GetTypeSize; the ten Singles come to 40 bytes.
    ''' </summary>
    Public ReadOnly Property StrideSize() As Integer
        Get
            Return DXHelp.GetTypeSize(GetType(FVFPositionNormalTextured2))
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

    ''' <summary>
    ''' Tu, Tv, Tu1 and Tv1 wrap the Friend fields u, v, u1 and v1 one to one.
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

End Structure 

''' <summary>
''' Position with one blend weight, a normal and two UV sets, as plain public fields with no
''' constructor or size property.
''' </summary>
<System.ComponentModel.Editor(GetType(VertexEditor), GetType(System.Drawing.Design.UITypeEditor)), System.ComponentModel.Browsable(True)> _
Public Structure FVFPositionNormalTextured2Blend1
    ' Position
    Public Position As Vector3
    ''' <summary>
    ''' W1 comes right after Position because the PositionBlend1 flag places one blend weight
    ''' between position and normal.
    ''' </summary>
    Public W1 As Single

    Public Normal As Vector3

    ' U-coordinate
    Public Tu As Single
    ' V-coordinate
    Public Tv As Single
    Public Tu1 As Single
    ' V-coordinate
    Public Tv1 As Single

    ' Combination of custom vertex flags.
    Public Const Format As Direct3D.VertexFormats = Direct3D.VertexFormats.Position Or Direct3D.VertexFormats.Normal Or Direct3D.VertexFormats.Texture2 Or Direct3D.VertexFormats.PositionBlend1
    ''' <summary>
    ''' Built from Format, so the offsets are position 0, weight 12, normal 16, and the UV sets at
    ''' 28 and 36, a 44-byte vertex; the field order above must stay in this sequence.
    ''' </summary>
    Public Shared Declaration() As Direct3D.VertexElement = Direct3D.VertexInformation.DeclaratorFromFormat(Format)
End Structure ' FVFPositionNormalTextured2Blend1
