' Groups what a surface needs to be drawn: a Direct3D base material, a texture with its stage
' settings, a render state and an effect. It converts to and from ExtendedMaterial, loading the
' named texture on the way in. SetTransparencySource sets up source-alpha blending with the alpha
' taken from the material, the texture or the vertices. ContainsTransparency combines the diffuse
' alpha, the render state and the texture to report whether blending is in play.
Imports Microsoft
Imports Microsoft.DirectX.Direct3D
Public Class Material

    Friend BaseMaterial1 As BaseMaterial
    Friend Texture1 As New Texture
    Friend MaterialNameVar As String
    Friend MaterialEffect As Effect

    Friend RenderState1 As New RenderState
    Friend TextRef As Integer = -1
    Friend _UseMaterialRenderState As Boolean

    Public ReadOnly Property ContainsTransparency() As Boolean
        Get
            ' Checked in this order: diffuse alpha below 255, then blending already on, then the
            ' texture's own answer, which is consulted only once the texture is created.
            If BaseMaterial1.DiffuseColor.A < 255 Then Return True
            If Me.RenderState IsNot Nothing AndAlso Me.RenderState.AlphaBlendEnable = True Then Return True
            If Texture1 IsNot Nothing AndAlso Texture1.Created = True Then
                Return Texture1.ContainsTransparency
            End If
            Return False
        End Get
    End Property

    Public Property TextureReference() As Integer
        Get
            Return TextRef
        End Get
        Set(ByVal Value As Integer)
            TextRef = Value
        End Set
    End Property

    Public Property UseMaterialRenderState() As Boolean
        Get
            Return _UseMaterialRenderState
        End Get
        Set(ByVal Value As Boolean)
            _UseMaterialRenderState = Value
        End Set
    End Property

    Public ReadOnly Property RenderState() As RenderState
        Get
            Return RenderState1
        End Get

    End Property
    ''' <summary>
    ''' Gives the texture stage 0, replaces the render state from the field initializer and creates
    ''' a fresh effect.
    ''' </summary>
    Public Sub New()
        Texture1.TextureStage = New TextureStage(0)
        RenderState1 = New RenderState
        MaterialEffect = New Nimbus.Effect
    End Sub
    ''' <summary>
    ''' As New(), named Name.
    ''' </summary>
    Public Sub New(ByVal Name As String)
        Me.New()
        MaterialNameVar = Name
    End Sub
    Public Sub New(ByVal Material As ExtendedMaterial)
        ' An empty filename keeps the default texture from the field initializer.
        If Material.TextureFilename <> "" Then
            Texture1 = Texture.CreateNewTexture(Material.TextureFilename, 0, 0, 0, 0, Pool.Managed, Format.Unknown, Filter.Linear, "Unknamed")
            ' A TextureException is swallowed, so a missing or unreadable file still yields a
            ' material whose texture is not created.
            Try
                Texture1.Create()
            Catch ex As TextureException
            End Try
        End If
        BaseMaterial1 = New BaseMaterial
        ' The extended material's base replaces the instance just made, and ambient then copies
        ' diffuse so the two match.
        BaseMaterial1 = Material.Material3D
        BaseMaterial1.AmbientColor = BaseMaterial1.DiffuseColor
        ' This constructor creates no Effect, so Effect stays Nothing and EffectEnabled reads
        ' False.
        RenderState1 = New RenderState
    End Sub
    Public Sub SetBaseMaterial(ByVal BaseMaterial As BaseMaterial)
        BaseMaterial1 = BaseMaterial
    End Sub
    Public Sub SetTexture(ByVal _texture As Texture)
        Texture1 = _texture
    End Sub

    Public Shared Widening Operator CType(ByVal Mat As ExtendedMaterial) As Material
        Return New Material(Mat)
    End Operator
    ''' <summary>
    ''' Narrowing because only the base material and texture path carry over; the render state,
    ''' stage settings and effect are dropped.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal Mat As Material) As ExtendedMaterial
        Return New ExtendedMaterial With {.Material3D = Mat.BaseMaterial, .TextureFilename = Mat.TexturePath}
    End Operator
    Public Sub SetTransparencySource(ByVal Source As TransparencySource)
        ' Every branch that acts turns on blending with source alpha over inverse source alpha and
        ' sets UseMaterialRenderState. Other source values change nothing.
        If Source = TransparencySource.Material Then
            RenderState.AlphaBlendEnable = True
            UseMaterialRenderState = True
            RenderState.SourceBlend = Blend.SourceAlpha
            RenderState.DestinationBlend = Blend.InvSourceAlpha
            ' SelectArg1 with Diffuse as argument 1 takes the alpha from the material's diffuse
            ' colour alone.
            If Texture IsNot Nothing Then
                Texture.TextureStage.AlphaArgument0 = TextureArgument.Current
                Texture.TextureStage.AlphaArgument1 = TextureArgument.Diffuse
                Texture.TextureStage.AlphaArgument2 = TextureArgument.Current
                Texture.TextureStage.AlphaOperation = TextureOperation.SelectArg1
            End If
        ElseIf Source = TransparencySource.Texture Then
            ' With no texture, this source changes nothing, not even blending.
            If Texture IsNot Nothing Then
                RenderState.AlphaBlendEnable = True
                UseMaterialRenderState = True
                RenderState.SourceBlend = Blend.SourceAlpha
                RenderState.DestinationBlend = Blend.InvSourceAlpha
                Texture.TextureStage.AlphaArgument0 = TextureArgument.Current
                Texture.TextureStage.AlphaArgument1 = TextureArgument.TextureColor
                Texture.TextureStage.AlphaArgument2 = TextureArgument.Diffuse
                Texture.TextureStage.AlphaOperation = TextureOperation.SelectArg1
            End If

        ElseIf Source = TransparencySource.Vertices Then
            ' ColorVertex lets per-vertex colours supply the diffuse alpha. When a texture exists,
            ' Modulate multiplies that alpha with the current stage alpha.
            RenderState.ColorVertex = True
            RenderState.AlphaBlendEnable = True
            UseMaterialRenderState = True
            RenderState.SourceBlend = Blend.SourceAlpha
            RenderState.DestinationBlend = Blend.InvSourceAlpha
            If Texture IsNot Nothing Then
                Texture.TextureStage.AlphaArgument0 = TextureArgument.Current
                Texture.TextureStage.AlphaArgument1 = TextureArgument.Diffuse
                Texture.TextureStage.AlphaArgument2 = TextureArgument.Current
                Texture.TextureStage.AlphaOperation = TextureOperation.Modulate
            End If

        End If
    End Sub
    Public Property BaseMaterial() As BaseMaterial
        Get
            Return BaseMaterial1
        End Get
        Set(ByVal Value As BaseMaterial)
            BaseMaterial1 = Value
        End Set
    End Property
    Public Property MaterialName() As String
        Get
            Return MaterialNameVar
        End Get
        Set(ByVal Value As String)
            MaterialNameVar = Value
        End Set
    End Property
    Public Property Texture() As Texture
        Get
            Return Texture1
        End Get
        Set(ByVal Value As Texture)
            Texture1 = Value
        End Set
    End Property
    Public Property TexturePath() As String
        Get
            ' Returns an empty string when there is no texture; the setter creates a texture if
            ' needed to hold the path.
            If Texture1 IsNot Nothing Then Return Texture1.FilePath
            Return ""
        End Get
        Set(ByVal Value As String)
            If Texture1 IsNot Nothing Then
                Texture1.FilePath = Value
            Else
                Texture1 = New Texture()
                Texture1.FilePath = Value
            End If
        End Set
    End Property
    Public Property TextureTransparentColor() As Drawing.Color
        Get
            ' Without a texture, the getter falls through and returns the default Color.
            If Texture1 IsNot Nothing Then Return Drawing.Color.FromArgb(Texture1.TransparentColorCopy)
        End Get
        Set(ByVal Color As Drawing.Color)
            ' The colour's alpha goes into the diffuse alpha, keeping its RGB, so
            ' ContainsTransparency sees a translucent colour. The full ARGB is stored on the
            ' texture, which is created if absent.
            BaseMaterial1.DiffuseColor = Drawing.Color.FromArgb(Color.A, BaseMaterial1.DiffuseColor.R, BaseMaterial1.DiffuseColor.G, BaseMaterial1.DiffuseColor.B)
            If Texture1 IsNot Nothing Then
                Texture1.TransparentColorCopy = Color.ToArgb
            Else
                Texture1 = New Texture()
                Texture1.TransparentColorCopy = Color.ToArgb
            End If
        End Set
    End Property
    Public Property Effect() As Effect
        Get
            Return MaterialEffect
        End Get
        Set(ByVal Value As Effect)
            MaterialEffect = Value
        End Set
    End Property
    Public Property EffectEnabled() As Boolean
        Get
            ' True only if an effect exists, has been created and is enabled.
            If MaterialEffect IsNot Nothing AndAlso MaterialEffect.Created1 AndAlso MaterialEffect.Enabled Then
                Return True
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            ' Value is ignored until the effect is created. With no effect, a new one is made but
            ' Value is not applied to it.
            If MaterialEffect IsNot Nothing Then
                If MaterialEffect.Created1 Then
                    MaterialEffect.Enabled = Value
                End If
            Else
                MaterialEffect = New Effect
            End If
        End Set
    End Property
End Class
