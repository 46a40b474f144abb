' Stand-in for Managed DirectX 9: Light and the device's LightsCollection; lights are kept as set and light nothing.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Light
        Public Type As LightType = LightType.Point
        Private DiffuseColor As ColorValue
        Private SpecularColor As ColorValue
        Private AmbientColor As ColorValue
        Public Position As Vector3
        Public Direction As Vector3
        Public Range As Single
        Public Falloff As Single
        Public Attenuation0 As Single
        Public Attenuation1 As Single
        Public Attenuation2 As Single
        Public InnerConeAngle As Single
        Public OuterConeAngle As Single
        Public Enabled As Boolean

        Public Property Diffuse As Color
            Get
                Return Color.FromArgb(DiffuseColor.ToArgb())
            End Get
            Set(ByVal value As Color)
                DiffuseColor = ColorValue.FromColor(value)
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

        Public Property Ambient As Color
            Get
                Return Color.FromArgb(AmbientColor.ToArgb())
            End Get
            Set(ByVal value As Color)
                AmbientColor = ColorValue.FromColor(value)
            End Set
        End Property

        ''' <summary>Copies every setting of source into this light.</summary>
        Public Sub FromLight(ByVal source As Light)
            Type = source.Type
            DiffuseColor = source.DiffuseColor
            SpecularColor = source.SpecularColor
            AmbientColor = source.AmbientColor
            Position = source.Position
            Direction = source.Direction
            Range = source.Range
            Falloff = source.Falloff
            Attenuation0 = source.Attenuation0
            Attenuation1 = source.Attenuation1
            Attenuation2 = source.Attenuation2
            InnerConeAngle = source.InnerConeAngle
            OuterConeAngle = source.OuterConeAngle
            Enabled = source.Enabled
        End Sub
    End Class

    Partial Public Class LightsCollection
        Private ReadOnly items As New List(Of Light)

        ''' <summary>A slot for each light the device can keep on at once.</summary>
        Friend Sub New(ByVal count As Integer)
            For i As Integer = 1 To count
                items.Add(New Light())
            Next
        End Sub

        ''' <summary>The light at index; slots past the last are added on first use, as the device keeps any index.</summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As Light
            Get
                While items.Count <= index
                    items.Add(New Light())
                End While
                Return items(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property
    End Class

End Namespace
