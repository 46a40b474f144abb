' Stand-in for Managed DirectX 9: Material, the lighting colours of a surface, kept as set.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Structure Material
        Public DiffuseColor As ColorValue
        Public AmbientColor As ColorValue
        Public SpecularColor As ColorValue
        Public EmissiveColor As ColorValue
        Public SpecularSharpness As Single

        Public Property Diffuse As Color
            Get
                Return Color.FromArgb(DiffuseColor.ToArgb())
            End Get
            Set(ByVal value As Color)
                DiffuseColor = ColorValue.FromColor(value)
            End Set
        End Property

        Public Property Ambient As Color
            Get
                Return Color.FromArgb(AmbientColor.ToArgb())
            End Get
            Set(ByVal value As Color)
                AmbientColor = ColorValue.FromColor(value)
            End Set
        End Property

        Public Property Specular As Color
            Get
                Return Color.FromArgb(SpecularColor.ToArgb())
            End Get
            Set(ByVal value As Color)
                SpecularColor = ColorValue.FromColor(value)
            End Set
        End Property

        Public Property Emissive As Color
            Get
                Return Color.FromArgb(EmissiveColor.ToArgb())
            End Get
            Set(ByVal value As Color)
                EmissiveColor = ColorValue.FromColor(value)
            End Set
        End Property
    End Structure

End Namespace
