' Stand-in for Managed DirectX 9: the CustomVertex structures, laid out as their vertex formats (FVF) say.
Imports System.Runtime.InteropServices

Namespace Microsoft.DirectX.Direct3D

    Partial Public Class CustomVertex

        <StructLayout(LayoutKind.Sequential)> Partial Public Structure PositionOnly
            ''' <summary>
            ''' CustomVertex here holds only the structures below, while Managed DirectX also
            ''' defines others, such as PositionColoredTextured and TransformedColoredTextured.
            ''' </summary>
            Public X, Y, Z As Single
            Public Const Format As VertexFormats = VertexFormats.Position
            Public Const StrideSize As Integer = 12

            Public Sub New(ByVal position As Vector3)
                X = position.X : Y = position.Y : Z = position.Z
            End Sub

            Public Sub New(ByVal vx As Single, ByVal vy As Single, ByVal vz As Single)
                X = vx : Y = vy : Z = vz
            End Sub

            Public Property Position As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(ByVal value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property
        End Structure

        <StructLayout(LayoutKind.Sequential)> Partial Public Structure PositionNormal
            Public X, Y, Z As Single
            Public Nx, Ny, Nz As Single
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal
            Public Const StrideSize As Integer = 24

            Public Sub New(ByVal position As Vector3, ByVal normal As Vector3)
                X = position.X : Y = position.Y : Z = position.Z
                Nx = normal.X : Ny = normal.Y : Nz = normal.Z
            End Sub

            Public Sub New(ByVal vx As Single, ByVal vy As Single, ByVal vz As Single, ByVal vnx As Single, ByVal vny As Single, ByVal vnz As Single)
                X = vx : Y = vy : Z = vz : Nx = vnx : Ny = vny : Nz = vnz
            End Sub

            Public Property Position As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(ByVal value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property

            Public Property Normal As Vector3
                Get
                    Return New Vector3(Nx, Ny, Nz)
                End Get
                Set(ByVal value As Vector3)
                    Nx = value.X : Ny = value.Y : Nz = value.Z
                End Set
            End Property
        End Structure

        <StructLayout(LayoutKind.Sequential)> Partial Public Structure PositionColored
            Public X, Y, Z As Single
            Public Color As Integer
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Diffuse
            Public Const StrideSize As Integer = 16

            Public Sub New(ByVal position As Vector3, ByVal c As Integer)
                X = position.X : Y = position.Y : Z = position.Z
                Color = c
            End Sub

            Public Sub New(ByVal vx As Single, ByVal vy As Single, ByVal vz As Single, ByVal c As Integer)
                X = vx : Y = vy : Z = vz : Color = c
            End Sub

            Public Property Position As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(ByVal value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property
        End Structure

        <StructLayout(LayoutKind.Sequential)> Partial Public Structure PositionNormalColored
            Public X, Y, Z As Single
            Public Nx, Ny, Nz As Single
            Public Color As Integer
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Diffuse
            Public Const StrideSize As Integer = 28

            Public Sub New(ByVal position As Vector3, ByVal normal As Vector3, ByVal c As Integer)
                X = position.X : Y = position.Y : Z = position.Z
                Nx = normal.X : Ny = normal.Y : Nz = normal.Z
                Color = c
            End Sub

            Public Sub New(ByVal vx As Single, ByVal vy As Single, ByVal vz As Single, ByVal vnx As Single, ByVal vny As Single, ByVal vnz As Single, ByVal c As Integer)
                X = vx : Y = vy : Z = vz : Nx = vnx : Ny = vny : Nz = vnz : Color = c
            End Sub

            Public Property Position As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(ByVal value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property

            Public Property Normal As Vector3
                Get
                    Return New Vector3(Nx, Ny, Nz)
                End Get
                Set(ByVal value As Vector3)
                    Nx = value.X : Ny = value.Y : Nz = value.Z
                End Set
            End Property
        End Structure

        <StructLayout(LayoutKind.Sequential)> Partial Public Structure PositionTextured
            Public X, Y, Z As Single
            Public Tu As Single
            Public Tv As Single
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Texture1
            Public Const StrideSize As Integer = 20

            Public Sub New(ByVal position As Vector3, ByVal tu As Single, ByVal tv As Single)
                X = position.X : Y = position.Y : Z = position.Z
                Tu = tu : Tv = tv
            End Sub

            Public Sub New(ByVal vx As Single, ByVal vy As Single, ByVal vz As Single, ByVal vtu As Single, ByVal vtv As Single)
                X = vx : Y = vy : Z = vz : Tu = vtu : Tv = vtv
            End Sub

            Public Property Position As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(ByVal value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property
        End Structure

        <StructLayout(LayoutKind.Sequential)> Partial Public Structure PositionNormalTextured
            Public X, Y, Z As Single
            Public Nx, Ny, Nz As Single
            Public Tu As Single
            Public Tv As Single
            Public Const Format As VertexFormats = VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1
            Public Const StrideSize As Integer = 32

            Public Sub New(ByVal position As Vector3, ByVal normal As Vector3, ByVal tu As Single, ByVal tv As Single)
                X = position.X : Y = position.Y : Z = position.Z
                Nx = normal.X : Ny = normal.Y : Nz = normal.Z
                Tu = tu : Tv = tv
            End Sub

            Public Sub New(ByVal vx As Single, ByVal vy As Single, ByVal vz As Single, ByVal vnx As Single, ByVal vny As Single, ByVal vnz As Single, ByVal vtu As Single, ByVal vtv As Single)
                X = vx : Y = vy : Z = vz : Nx = vnx : Ny = vny : Nz = vnz : Tu = vtu : Tv = vtv
            End Sub

            Public Property Position As Vector3
                Get
                    Return New Vector3(X, Y, Z)
                End Get
                Set(ByVal value As Vector3)
                    X = value.X : Y = value.Y : Z = value.Z
                End Set
            End Property

            Public Property Normal As Vector3
                Get
                    Return New Vector3(Nx, Ny, Nz)
                End Get
                Set(ByVal value As Vector3)
                    Nx = value.X : Ny = value.Y : Nz = value.Z
                End Set
            End Property
        End Structure

        <StructLayout(LayoutKind.Sequential)> Partial Public Structure TransformedColored
            Public X, Y, Z, Rhw As Single
            Public Color As Integer
            Public Const Format As VertexFormats = VertexFormats.Transformed Or VertexFormats.Diffuse
            Public Const StrideSize As Integer = 20

            Public Sub New(ByVal position As Vector4, ByVal c As Integer)
                X = position.X : Y = position.Y : Z = position.Z : Rhw = position.W
                Color = c
            End Sub

            Public Sub New(ByVal vx As Single, ByVal vy As Single, ByVal vz As Single, ByVal vrhw As Single, ByVal c As Integer)
                X = vx : Y = vy : Z = vz : Rhw = vrhw : Color = c
            End Sub

            Public Property Position As Vector4
                Get
                    Return New Vector4(X, Y, Z, Rhw)
                End Get
                Set(ByVal value As Vector4)
                    X = value.X : Y = value.Y : Z = value.Z : Rhw = value.W
                End Set
            End Property
        End Structure

        <StructLayout(LayoutKind.Sequential)> Partial Public Structure TransformedTextured
            Public X, Y, Z, Rhw As Single
            Public Tu As Single
            Public Tv As Single
            Public Const Format As VertexFormats = VertexFormats.Transformed Or VertexFormats.Texture1
            Public Const StrideSize As Integer = 24

            Public Sub New(ByVal position As Vector4, ByVal tu As Single, ByVal tv As Single)
                X = position.X : Y = position.Y : Z = position.Z : Rhw = position.W
                Tu = tu : Tv = tv
            End Sub

            Public Sub New(ByVal vx As Single, ByVal vy As Single, ByVal vz As Single, ByVal vrhw As Single, ByVal vtu As Single, ByVal vtv As Single)
                X = vx : Y = vy : Z = vz : Rhw = vrhw : Tu = vtu : Tv = vtv
            End Sub

            Public Property Position As Vector4
                Get
                    Return New Vector4(X, Y, Z, Rhw)
                End Get
                Set(ByVal value As Vector4)
                    X = value.X : Y = value.Y : Z = value.Z : Rhw = value.W
                End Set
            End Property
        End Structure

    End Class

End Namespace
