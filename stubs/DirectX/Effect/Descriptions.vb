' Stand-in for Managed DirectX 9: the descriptions an effect gives of itself, its parameters, techniques and passes.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Structure EffectDescription
        Public Property Creator As String
        Public Property Parameters As Integer
        Public Property Techniques As Integer
        Public Property Functions As Integer
    End Structure

    Partial Public Structure ParameterDescription
        Public Property Name As String
        Public Property Semantic As String
        Public Property [Class] As ParameterClass
        Public Property Type As ParameterType
        Public Property Rows As Integer
        Public Property Columns As Integer
        Public Property Elements As Integer
        Public Property Annotations As Integer
        Public Property StructMembers As Integer
    End Structure

    Partial Public Structure TechniqueDescription
        Public Property Name As String
        Public Property Passes As Integer
        Public Property Annotations As Integer
    End Structure

    Partial Public Structure PassDescription
        Public Property Name As String
        Public Property Annotations As Integer
        ''' <summary>Nothing: the stand-in compiles no shaders, so a pass has no shader byte code.</summary>
        Public Property VertexShaderFunction As GraphicsStream
        ''' <summary>Nothing: the stand-in compiles no shaders, so a pass has no shader byte code.</summary>
        Public Property PixelShaderFunction As GraphicsStream
    End Structure

End Namespace
