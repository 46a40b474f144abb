' Builds Direct3D textures procedurally: each generator call takes an HLSL function from an
' embedded shader resource, compiles it as a texture shader, and lets Direct3D evaluate it once
' per texel to fill a new 2D or volume texture. Every setting (size, scale, colours, turbulence
' factors and surface formats) lives in a private field exposed through a property. Callers set
' them before calling GenerateTexture or GenerateVolume, which read them at call time and never
' change them. Both generators follow one sequence: load the source, patch the NOISE_LIMIT
' declaration, compile, create the shader, push constants by name, fill, then dispose the
' compiler, compiled stream and shader. GenerateTexture also copies the first level's surface
' description into the returned wrapper.
Option Explicit On
Option Strict On

Imports Microsoft.DirectX

''' <summary>
''' A Texture Generator
''' </summary>
Public Class TextureGenerator

#Region "Attributes"

    ''' <summary>
    ''' Reaches the turbulence shaders as their gain constant through the Frequency property;
    ''' default 0.5.
    ''' </summary>
    Private Freq1 As Single = 0.5
    ''' <summary>
    ''' Reaches the turbulence shaders as their lacunarity constant through the Persistence
    ''' property; default 2.
    ''' </summary>
    Private Pers As Single = 2
    ''' <summary>
    ''' Stored as Single but exposed as Integer through Octaves, whose setter only writes whole
    ''' numbers of at least 1; default 8.
    ''' </summary>
    Private numOct As Single = 8
    ''' <summary>
    ''' Width in texels for both generators; it also becomes NOISE_LIMIT for the solid-colour and
    ''' plain-noise shaders and SPOT_TEX_SIZE for the spot shader.
    ''' </summary>
    Private Ancho As Integer = 256
    ''' <summary>
    ''' Height in texels for both generators; unlike the width, it is never sent to a shader as a
    ''' constant.
    ''' </summary>
    Private Alto As Integer = 256
    ''' <summary>
    ''' Depth in texels; only GenerateVolume reads it, as the third dimension of the volume.
    ''' </summary>
    Private Profundidad As Integer = 256
    ''' <summary>
    ''' Sent as the NOISE_SCALE shader constant by every noise, turbulence and tilable branch in
    ''' both generators; default 5.
    ''' </summary>
    Private Scale1 As Integer = 5
    ''' <summary>
    ''' Color.Empty serves as "not set": the two-colour entry points and the color1/color2 constants
    ''' are used only when both NoiseColor1 and NoiseColor2 differ from it, while the solid-colour
    ''' fills send NoiseColor1 regardless.
    ''' </summary>
    Private NoiseColor1 As Color = Color.Empty
    Private NoiseColor2 As Color = Color.Empty
    ''' <summary>
    ''' Picks the coloured branches in GenerateTexture; GenerateVolume never reads it. Defaults to
    ''' False, so the gray entry points are used unless a caller opts in.
    ''' </summary>
    Private colored As Boolean
    ''' <summary>
    ''' Surface format for every 2D texture; A8R8G8B8 takes 4 bytes per texel, so the default 256 by
    ''' 256 texture needs 256 × 256 × 4 = 262,144 bytes.
    ''' </summary>
    Private Texture2DFormat As Direct3D.Format = Direct3D.Format.A8R8G8B8
    ''' <summary>
    ''' Surface format for volume textures; L8 holds one 8-bit luminance channel, so the default 256
    ''' × 256 × 256 volume needs 16,777,216 bytes at its top level.
    ''' </summary>
    Private Texture3DFormat As Direct3D.Format = Direct3D.Format.L8
    ''' <summary>
    ''' Reads and writes Scale1 without any range check; the value reaches the shaders as the
    ''' integer constant NOISE_SCALE.
    ''' </summary>
    Public Property NoiseScale() As Integer
        Get
            Return Scale1
        End Get
        Set(ByVal value As Integer)
            Scale1 = value
        End Set
    End Property

    ''' <summary>
    ''' No range check; GenerateVolume uses it directly as the depth argument of the VolumeTexture
    ''' constructor.
    ''' </summary>
    Public Property Depth() As Integer
        Get
            Return Profundidad
        End Get
        Set(ByVal value As Integer)
            Profundidad = value
        End Set
    End Property

    ''' <summary>
    ''' The turbulence branches do not send this under its own name: they assign it to the shader
    ''' constant lacunarity.
    ''' </summary>
    Public Property Persistence() As Single
        Get
            Return Pers
        End Get
        Set(ByVal value As Single)
            Pers = value
        End Set
    End Property

    ''' <summary>
    ''' Height of both the 2D texture and the volume; no shader constant carries it.
    ''' </summary>
    Public Property Height() As Integer
        Get
            Return Alto
        End Get
        Set(ByVal value As Integer)
            Alto = value
        End Set
    End Property

    ''' <summary>
    ''' Besides sizing the texture, this value is written into the shader source as NOISE_LIMIT for
    ''' solid and plain noise, and sent as SPOT_TEX_SIZE, so changing it changes the compiled shader
    ''' too.
    ''' </summary>
    Public Property Width() As Integer
        Get
            Return Ancho
        End Get
        Set(ByVal value As Integer)
            Ancho = value
        End Set
    End Property

    ''' <summary>
    ''' The turbulence branches send this value as the shader constant gain.
    ''' </summary>
    Public Property Frequency() As Single
        Get
            Return Freq1
        End Get
        Set(ByVal value As Single)
            Freq1 = value
        End Set
    End Property

    ''' <summary>
    ''' The getter rounds the stored Single with CInt; the setter quietly ignores values below 1, so
    ''' setting 0 or -3 leaves the previous count (8 by default) in place.
    ''' </summary>
    Public Property Octaves() As Integer
        Get
            Return CInt(numOct)
        End Get
        Set(ByVal value As Integer)
            If value >= 1 Then
                numOct = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Every default comes from the field initializers, so the constructor needs no body.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Used for every 2D texture that GenerateTexture creates; GenerateVolume reads VolumeFormat
    ''' instead.
    ''' </summary>
    Public Property TextureFormat() As Direct3D.Format
        Get
            Return Texture2DFormat
        End Get
        Set(ByVal value As Direct3D.Format)
            Texture2DFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Read only by GenerateVolume, which passes it to the VolumeTexture constructor.
    ''' </summary>
    Public Property VolumeFormat() As Direct3D.Format
        Get
            Return Texture3DFormat
        End Get
        Set(ByVal value As Direct3D.Format)
            Texture3DFormat = value
        End Set
    End Property

    ''' <summary>
    ''' First colour; the solid-colour fills use it on its own, while the two-colour shaders need
    ''' Color2 set as well.
    ''' </summary>
    Public Property Color1() As Color
        Get
            Return NoiseColor1
        End Get
        Set(ByVal value As Color)
            NoiseColor1 = value
        End Set
    End Property

    ''' <summary>
    ''' Second colour; unless both it and Color1 differ from Color.Empty, the coloured branches fall
    ''' back to their single-colour entry points and send no colour constants at all.
    ''' </summary>
    Public Property Color2() As Color
        Get
            Return NoiseColor2
        End Get
        Set(ByVal value As Color)
            NoiseColor2 = value
        End Set
    End Property

    ''' <summary>
    ''' Selects which of two branches GenerateTexture runs for the spot, noise, turbulence and
    ''' tilable kinds; the solid-colour fill and GenerateVolume ignore it.
    ''' </summary>
    Public Property GenerateColoredNoise() As Boolean
        Get
            Return colored
        End Get
        Set(ByVal value As Boolean)
            colored = value
        End Set
    End Property

#End Region

#Region "Functions"

    '''<summary>
    '''This function is used to generate 2D textures 
    '''with diferent types of noise algorithms.The generated texture 
    '''depends of the parameters that are set in advance into the generator.
    '''</summary>
    '''<param name="GeneratorAttributes">Represents the texture that will be generated (Solid Color, Noise,turbulence..)</param>
    '''<param name="GradientDirection">Represents the gradient of the color... This parameter is optional.</param>
    '''<returns>Texture</returns>
    Public Function GenerateTexture(ByVal GeneratorAttributes As TextureGeneratorAttributes, Optional ByVal GradientDirection As GradientDirection = GradientDirection.Left_Right) As Texture
        ' Stays Nothing when GeneratorAttributes matches none of the cases below, so the
        ' post-processing step is skipped and the method returns Nothing.
        Dim tex3 As Texture = Nothing
        ' Each case keeps one order: compile the shader, create the empty texture, set constants,
        ' fill, then release. Constants must be assigned before FillTexture, because that call
        ' evaluates the shader for every texel.
        Select Case GeneratorAttributes
            Case TextureGeneratorAttributes.SolidColor
                Dim compiler As Direct3D.EffectCompiler
                Dim entryPoint As String
                Dim compiledShader As Microsoft.DirectX.GraphicsStream
                Dim functionHandle As Direct3D.EffectHandle
                ' Receives the compiler's messages from both FromString and CompileShader.
                Dim errors As String = ""

                ' The solid-colour fill compiles from the same resource as the noise kinds; only
                ' the entry point differs.
                Dim resources As String = My.Resources.noise_2d
                ' Turns the bare declaration into a compile-time constant: with Width 512 the text
                ' becomes "static int NOISE_LIMIT = 512;". If the resource lacks that exact text,
                ' Replace returns it unchanged.
                resources = resources.Replace("static int NOISE_LIMIT;", "static int NOISE_LIMIT = " + Ancho.ToString + ";")
                ' Parses the whole effect source once; the chosen function is then looked up by
                ' name and compiled on its own.
                compiler = Direct3D.EffectCompiler.FromString(resources, Nothing, Direct3D.ShaderFlags.Debug, errors)
                entryPoint = "colorFill"
                functionHandle = compiler.GetFunction(entryPoint)
                ' tx_1_0 is the texture-shader profile, the bytecode kind that
                ' Direct3D.TextureShader is constructed from.
                compiledShader = compiler.CompileShader(functionHandle, "tx_1_0", Direct3D.ShaderFlags.Debug, errors)

                Dim noise As New Direct3D.TextureShader(compiledShader)
                ' One mip level of Width by Height in the managed pool, in the format held by
                ' TextureFormat.
                tex3 = Texture.InitializeEmptyTexture(Texture2DFormat, Ancho, Alto, 1, Direct3D.Usage.None, Direct3D.Pool.Managed, "Unknamed")
                ' Only NoiseColor1 is sent for a solid fill; Color2 and GenerateColoredNoise play
                ' no part in this case.
                noise.SetValue(Direct3D.EffectHandle.FromString("color1"), Direct3D.ColorValue.FromColor(NoiseColor1))
                ' FillTexture runs the compiled function once per texel and writes its result into
                ' the texture. Under Option Strict the cast is required, and it throws if the
                ' wrapped object is not a Direct3D.Texture.
                Direct3D.TextureLoader.FillTexture(CType(tex3.D3DTexture, Direct3D.Texture), noise)
                ' The compiler, compiled stream and shader are released only after the fill,
                ' because FillTexture still uses the shader.
                compiler.Dispose()
                compiler = Nothing
                functionHandle = Nothing
                compiledShader.Dispose()
                compiledShader = Nothing
                noise.Dispose()
                noise = Nothing

            ' Compiles from the separate SpotTexture resource with no NOISE_LIMIT patch; the
            ' shader learns its size through SPOT_TEX_SIZE instead.
            Case TextureGeneratorAttributes.Spot
                If colored = True Then 'coloreds
                    Dim compiler As Direct3D.EffectCompiler
                    Dim entryPoint As String
                    Dim compiledShader As Microsoft.DirectX.GraphicsStream
                    Dim functionHandle As Direct3D.EffectHandle
                    Dim errors As String = ""
                    Dim resource As String = My.Resources.SpotTexture
                    compiler = Direct3D.EffectCompiler.FromString(resource, Nothing, Direct3D.ShaderFlags.Debug, errors)
                    entryPoint = "spot_texel_colored"
                    functionHandle = compiler.GetFunction(entryPoint)
                    compiledShader = compiler.CompileShader(functionHandle, "tx_1_0", Direct3D.ShaderFlags.Debug, errors)

                    Dim noise As New Direct3D.TextureShader(compiledShader)
                    tex3 = Texture.InitializeEmptyTexture(Texture2DFormat, Ancho, Alto, 1, Direct3D.Usage.None, Direct3D.Pool.Managed, "Unknamed")
                    ' Only Width is sent, so a 512 by 256 texture still gives the spot shader a
                    ' size of 512.
                    noise.SetValue(Direct3D.EffectHandle.FromString("SPOT_TEX_SIZE"), Ancho)
                    ' Both colours must be set for either constant to be assigned; with only
                    ' Color1 given, the fill runs without colour constants.
                    If NoiseColor1 <> Color.Empty And NoiseColor2 <> Color.Empty Then
                        noise.SetValue(Direct3D.EffectHandle.FromString("color1"), Direct3D.ColorValue.FromColor(NoiseColor1))
                        noise.SetValue(Direct3D.EffectHandle.FromString("color2"), Direct3D.ColorValue.FromColor(NoiseColor2))
                    End If
                    Direct3D.TextureLoader.FillTexture(CType(tex3.D3DTexture, Direct3D.Texture), noise)
                    compiler.Dispose()
                    compiler = Nothing
                    functionHandle = Nothing
                    compiledShader.Dispose()
                    compiledShader = Nothing
                    noise.Dispose()
                    noise = Nothing
                Else
                    ' The uncoloured spot branch compiles the same entry point as the coloured one
                    ' but assigns only SPOT_TEX_SIZE.
                    Dim compiler As Direct3D.EffectCompiler
                    Dim entryPoint As String
                    Dim compiledShader As Microsoft.DirectX.GraphicsStream
                    Dim functionHandle As Direct3D.EffectHandle
                    Dim errors As String = ""
                    Dim resource As String = My.Resources.SpotTexture
                    compiler = Direct3D.EffectCompiler.FromString(resource, Nothing, Direct3D.ShaderFlags.Debug, errors)
                    entryPoint = "spot_texel_colored"
                    functionHandle = compiler.GetFunction(entryPoint)
                    compiledShader = compiler.CompileShader(functionHandle, "tx_1_0", Direct3D.ShaderFlags.Debug, errors)

                    Dim noise As New Direct3D.TextureShader(compiledShader)
                    tex3 = Texture.InitializeEmptyTexture(Texture2DFormat, Ancho, Alto, 1, Direct3D.Usage.None, Direct3D.Pool.Managed, "Unknamed")
                    noise.SetValue(Direct3D.EffectHandle.FromString("SPOT_TEX_SIZE"), Ancho)
                    Direct3D.TextureLoader.FillTexture(CType(tex3.D3DTexture, Direct3D.Texture), noise)
                    compiler.Dispose()
                    compiler = Nothing
                    functionHandle = Nothing
                    compiledShader.Dispose()
                    compiledShader = Nothing
                    noise.Dispose()
                    noise = Nothing
                End If
            ' Plain noise, like the solid fill, sets NOISE_LIMIT from Width rather than from a
            ' fixed number.
            Case TextureGeneratorAttributes.Noise
                If colored Then
                    Dim compiler As Direct3D.EffectCompiler
                    Dim entryPoint As String
                    Dim compiledShader As Microsoft.DirectX.GraphicsStream
                    Dim functionHandle As Direct3D.EffectHandle
                    Dim errors As String = ""

                    Dim resource As String = My.Resources.noise_2d
                    resource = resource.Replace("static int NOISE_LIMIT;", "static int NOISE_LIMIT = " + Ancho.ToString + ";")
                    compiler = Direct3D.EffectCompiler.FromString(resource, Nothing, Direct3D.ShaderFlags.Debug, errors)
                    ' Default coloured entry point, replaced below by the two-colour one. Example:
                    ' Color1 Red and Color2 Empty keep noise2d_Colored and skip the colour
                    ' constants. With both set, noise2d_2Colors is used and receives them.
                    entryPoint = "noise2d_Colored"
                    If NoiseColor1 <> Color.Empty And NoiseColor2 <> Color.Empty Then
                        entryPoint = "noise2d_2Colors"
                    End If
                    functionHandle = compiler.GetFunction(entryPoint)
                    compiledShader = compiler.CompileShader(functionHandle, "tx_1_0", Direct3D.ShaderFlags.Debug, errors)

                    Dim noise As New Direct3D.TextureShader(compiledShader)
                    tex3 = Texture.InitializeEmptyTexture(Texture2DFormat, Ancho, Alto, 1, Direct3D.Usage.None, Direct3D.Pool.Managed, "Unknamed")
                    noise.SetValue(Direct3D.EffectHandle.FromString("NOISE_SCALE"), Scale1)
                    ' Repeats the entry-point test, so the two-colour function always receives
                    ' both colours and the single-colour one never does.
                    If NoiseColor1 <> Color.Empty And NoiseColor2 <> Color.Empty Then

                        noise.SetValue(Direct3D.EffectHandle.FromString("color1"), Direct3D.ColorValue.FromColor(NoiseColor1))
                        noise.SetValue(Direct3D.EffectHandle.FromString("color2"), Direct3D.ColorValue.FromColor(NoiseColor2))
                    End If
                    Direct3D.TextureLoader.FillTexture(CType(tex3.D3DTexture, Direct3D.Texture), noise)
                    compiler.Dispose()
                    compiler = Nothing
                    functionHandle = Nothing
                    compiledShader.Dispose()
                    compiledShader = Nothing
                    noise.Dispose()
                    noise = Nothing
                Else

                    Dim compiler As Direct3D.EffectCompiler
                    Dim compiledShader As Microsoft.DirectX.GraphicsStream
                    Dim functionHandle As Direct3D.EffectHandle
                    Dim errors As String = ""

                    Dim resource As String = My.Resources.noise_2d
                    resource = resource.Replace("static int NOISE_LIMIT;", "static int NOISE_LIMIT = " + Ancho.ToString + ";")
                    compiler = Direct3D.EffectCompiler.FromString(resource, Nothing, Direct3D.ShaderFlags.Debug, errors)
                    ' Grayscale entry point, named directly because this branch has no variant to
                    ' choose between.
                    functionHandle = compiler.GetFunction("noise2d_gray")

                    compiledShader = compiler.CompileShader(functionHandle, "tx_1_0", Direct3D.ShaderFlags.Debug, errors)

                    Dim noise As New Direct3D.TextureShader(compiledShader)
                    tex3 = Texture.InitializeEmptyTexture(Texture2DFormat, Ancho, Alto, 1, Direct3D.Usage.None, Direct3D.Pool.Managed, "Unknamed")
                    ' Plain noise receives only NOISE_SCALE; Frequency and Persistence are not
                    ' sent here.
                    noise.SetValue(Direct3D.EffectHandle.FromString("NOISE_SCALE"), Scale1)

                    Direct3D.TextureLoader.FillTexture(CType(tex3.D3DTexture, Direct3D.Texture), noise)
                    compiler.Dispose()
                    compiler = Nothing
                    functionHandle = Nothing
                    compiledShader.Dispose()
                    compiledShader = Nothing
                    noise.Dispose()
                    noise = Nothing
                End If
            ' The turbulence branches add the lacunarity and gain constants to the noise setup.
            Case TextureGeneratorAttributes.Turbulence
                If colored Then
                    Dim compiler As Direct3D.EffectCompiler
                    Dim entryPoint As String
                    Dim compiledShader As Microsoft.DirectX.GraphicsStream
                    Dim functionHandle As Direct3D.EffectHandle
                    Dim errors As String = ""

                    Dim resource As String = My.Resources.noise_2d
                    ' Unlike the solid and plain-noise branches, NOISE_LIMIT is fixed at 256
                    ' whatever Width is, so a 512-wide turbulence texture still compiles with a
                    ' limit of 256.
                    resource = resource.Replace("static int NOISE_LIMIT;", "static int NOISE_LIMIT = 256;")
                    compiler = Direct3D.EffectCompiler.FromString(resource, Nothing, Direct3D.ShaderFlags.Debug, errors)
                    ' Coloured fallback when either colour is Color.Empty; it is also the entry
                    ' point the uncoloured branch uses.
                    entryPoint = "turbulence2d"
                    If NoiseColor1 <> Color.Empty And NoiseColor2 <> Color.Empty Then
                        entryPoint = "turbulence2d_2colors"
                    End If
                    functionHandle = compiler.GetFunction(entryPoint)
                    compiledShader = compiler.CompileShader(functionHandle, "tx_1_0", Direct3D.ShaderFlags.Debug, errors)

                    Dim noise As New Direct3D.TextureShader(compiledShader)
                    tex3 = Texture.InitializeEmptyTexture(Texture2DFormat, Ancho, Alto, 1, Direct3D.Usage.None, Direct3D.Pool.Managed, "Unknamed")
                    noise.SetValue(Direct3D.EffectHandle.FromString("NOISE_SCALE"), Scale1)
                    If NoiseColor1 <> Color.Empty And NoiseColor2 <> Color.Empty Then

                        noise.SetValue(Direct3D.EffectHandle.FromString("color1"), Direct3D.ColorValue.FromColor(NoiseColor1))
                        noise.SetValue(Direct3D.EffectHandle.FromString("color2"), Direct3D.ColorValue.FromColor(NoiseColor2))
                    End If
                    ' Persistence feeds lacunarity and Frequency feeds gain; with the defaults,
                    ' that is lacunarity 2 and gain 0.5.
                    noise.SetValue(Direct3D.EffectHandle.FromString("lacunarity"), Persistence)
                    noise.SetValue(Direct3D.EffectHandle.FromString("gain"), Frequency)
                    Direct3D.TextureLoader.FillTexture(CType(tex3.D3DTexture, Direct3D.Texture), noise)
                    compiler.Dispose()
                    compiler = Nothing
                    functionHandle = Nothing
                    compiledShader.Dispose()
                    compiledShader = Nothing
                    noise.Dispose()
                    noise = Nothing
                Else
                    ' Same constants as the coloured branch minus the colours; the resource patch
                    ' is again a fixed 256.
                    Dim compiler As Direct3D.EffectCompiler
                    Dim functionHandle As Direct3D.EffectHandle
                    Dim errors As String = ""
                    Dim compiledShader As Microsoft.DirectX.GraphicsStream
                    Dim resource As String = My.Resources.noise_2d
                    resource = resource.Replace("static int NOISE_LIMIT;", "static int NOISE_LIMIT = 256;")
                    compiler = Direct3D.EffectCompiler.FromString(resource, Nothing, Direct3D.ShaderFlags.Debug, errors)
                    functionHandle = compiler.GetFunction("turbulence2d")

                    compiledShader = compiler.CompileShader(functionHandle, "tx_1_0", Direct3D.ShaderFlags.Debug, errors)

                    Dim noise As New Direct3D.TextureShader(compiledShader)
                    tex3 = Texture.InitializeEmptyTexture(Texture2DFormat, Ancho, Alto, 1, Direct3D.Usage.None, Direct3D.Pool.Managed, "Unknamed")
                    noise.SetValue(Direct3D.EffectHandle.FromString("NOISE_SCALE"), Scale1)

                    noise.SetValue(Direct3D.EffectHandle.FromString("lacunarity"), Persistence)
                    noise.SetValue(Direct3D.EffectHandle.FromString("gain"), Frequency)
                    Direct3D.TextureLoader.FillTexture(CType(tex3.D3DTexture, Direct3D.Texture), noise)
                    compiler.Dispose()
                    compiler = Nothing
                    functionHandle = Nothing
                    compiledShader.Dispose()
                    compiledShader = Nothing
                    noise.Dispose()
                    noise = Nothing
                End If
            ' Same shape as the noise branch, but with tilable entry points and NOISE_LIMIT fixed
            ' at 256; no turbulence factors are sent.
            Case TextureGeneratorAttributes.TilableNoise
                If colored Then
                    Dim compiler As Direct3D.EffectCompiler
                    Dim entryPoint As String
                    Dim compiledShader As Microsoft.DirectX.GraphicsStream
                    Dim functionHandle As Direct3D.EffectHandle
                    Dim errors As String = ""

                    Dim resource As String = My.Resources.noise_2d
                    resource = resource.Replace("static int NOISE_LIMIT;", "static int NOISE_LIMIT = 256;")
                    compiler = Direct3D.EffectCompiler.FromString(resource, Nothing, Direct3D.ShaderFlags.Debug, errors)
                    ' Kept unless both colours are set, in which case the two-colour tilable entry
                    ' point below replaces it.
                    entryPoint = "tilablenoise2d"
                    If NoiseColor1 <> Color.Empty And NoiseColor2 <> Color.Empty Then
                        entryPoint = "tilablenoise2d_2Colors"
                    End If
                    functionHandle = compiler.GetFunction(entryPoint)
                    compiledShader = compiler.CompileShader(functionHandle, "tx_1_0", Direct3D.ShaderFlags.Debug, errors)

                    Dim noise As New Direct3D.TextureShader(compiledShader)
                    tex3 = Texture.InitializeEmptyTexture(Texture2DFormat, Ancho, Alto, 1, Direct3D.Usage.None, Direct3D.Pool.Managed, "Unknamed")
                    noise.SetValue(Direct3D.EffectHandle.FromString("NOISE_SCALE"), Scale1)
                    If NoiseColor1 <> Color.Empty And NoiseColor2 <> Color.Empty Then

                        noise.SetValue(Direct3D.EffectHandle.FromString("color1"), Direct3D.ColorValue.FromColor(NoiseColor1))
                        noise.SetValue(Direct3D.EffectHandle.FromString("color2"), Direct3D.ColorValue.FromColor(NoiseColor2))
                    End If
                    Direct3D.TextureLoader.FillTexture(CType(tex3.D3DTexture, Direct3D.Texture), noise)
                    compiler.Dispose()
                    compiler = Nothing
                    functionHandle = Nothing
                    compiledShader.Dispose()
                    compiledShader = Nothing
                    noise.Dispose()
                    noise = Nothing
                Else
                    ' Gray tilable noise, sharing its entry point with the coloured fallback and
                    ' sending only NOISE_SCALE.
                    Dim compiler As Direct3D.EffectCompiler
                    Dim functionHandle As Direct3D.EffectHandle
                    Dim errors As String = ""
                    Dim compiledShader As Microsoft.DirectX.GraphicsStream
                    Dim resource As String = My.Resources.noise_2d
                    resource = resource.Replace("static int NOISE_LIMIT;", "static int NOISE_LIMIT = 256;")
                    compiler = Direct3D.EffectCompiler.FromString(resource, Nothing, Direct3D.ShaderFlags.Debug, errors)
                    functionHandle = compiler.GetFunction("tilablenoise2d")

                    compiledShader = compiler.CompileShader(functionHandle, "tx_1_0", Direct3D.ShaderFlags.Debug, errors)

                    Dim noise As New Direct3D.TextureShader(compiledShader)
                    tex3 = Texture.InitializeEmptyTexture(Texture2DFormat, Ancho, Alto, 1, Direct3D.Usage.None, Direct3D.Pool.Managed, "Unknamed")
                    noise.SetValue(Direct3D.EffectHandle.FromString("NOISE_SCALE"), Scale1)

                    Direct3D.TextureLoader.FillTexture(CType(tex3.D3DTexture, Direct3D.Texture), noise)
                    compiler.Dispose()
                    compiler = Nothing
                    functionHandle = Nothing
                    compiledShader.Dispose()
                    compiledShader = Nothing
                    noise.Dispose()
                    noise = Nothing
                End If
            ' This kind sends NOISE_SCALE and, when both are set, the colours; unlike the plain
            ' turbulence branches, it never assigns lacunarity or gain.
            Case TextureGeneratorAttributes.TilableTurbulence
                If colored Then
                    Dim compiler As Direct3D.EffectCompiler
                    Dim entryPoint As String
                    Dim compiledShader As Microsoft.DirectX.GraphicsStream
                    Dim functionHandle As Direct3D.EffectHandle
                    Dim errors As String = ""

                    Dim resource As String = My.Resources.noise_2d
                    resource = resource.Replace("static int NOISE_LIMIT;", "static int NOISE_LIMIT = 256;")
                    compiler = Direct3D.EffectCompiler.FromString(resource, Nothing, Direct3D.ShaderFlags.Debug, errors)
                    ' Coloured fallback, switched to tilableturbulence2d_2colors when both colours
                    ' are set.
                    entryPoint = "tilableturbulence2d"
                    If NoiseColor1 <> Color.Empty And NoiseColor2 <> Color.Empty Then
                        entryPoint = "tilableturbulence2d_2colors"
                    End If
                    functionHandle = compiler.GetFunction(entryPoint)
                    compiledShader = compiler.CompileShader(functionHandle, "tx_1_0", Direct3D.ShaderFlags.Debug, errors)

                    Dim noise As New Direct3D.TextureShader(compiledShader)
                    tex3 = Texture.InitializeEmptyTexture(Texture2DFormat, Ancho, Alto, 1, Direct3D.Usage.None, Direct3D.Pool.Managed, "Unknamed")
                    noise.SetValue(Direct3D.EffectHandle.FromString("NOISE_SCALE"), Scale1)
                    If NoiseColor1 <> Color.Empty And NoiseColor2 <> Color.Empty Then
                        noise.SetValue(Direct3D.EffectHandle.FromString("color1"), Direct3D.ColorValue.FromColor(NoiseColor1))
                        noise.SetValue(Direct3D.EffectHandle.FromString("color2"), Direct3D.ColorValue.FromColor(NoiseColor2))
                    End If
                    Direct3D.TextureLoader.FillTexture(CType(tex3.D3DTexture, Direct3D.Texture), noise)
                    compiler.Dispose()
                    compiler = Nothing
                    functionHandle = Nothing
                    compiledShader.Dispose()
                    compiledShader = Nothing
                    noise.Dispose()
                    noise = Nothing
                Else
                    ' Gray tilable turbulence; NOISE_SCALE is the only constant it sets.
                    Dim compiler As Direct3D.EffectCompiler
                    Dim functionHandle As Direct3D.EffectHandle
                    Dim errors As String = ""
                    Dim compiledShader As Microsoft.DirectX.GraphicsStream
                    Dim resource As String = My.Resources.noise_2d
                    resource = resource.Replace("static int NOISE_LIMIT;", "static int NOISE_LIMIT = 256;")
                    compiler = Direct3D.EffectCompiler.FromString(resource, Nothing, Direct3D.ShaderFlags.Debug, errors)
                    functionHandle = compiler.GetFunction("tilableturbulence2d")

                    compiledShader = compiler.CompileShader(functionHandle, "tx_1_0", Direct3D.ShaderFlags.Debug, errors)

                    Dim noise As New Direct3D.TextureShader(compiledShader)
                    tex3 = Texture.InitializeEmptyTexture(Texture2DFormat, Ancho, Alto, 1, Direct3D.Usage.None, Direct3D.Pool.Managed, "Unknamed")
                    noise.SetValue(Direct3D.EffectHandle.FromString("NOISE_SCALE"), Scale1)

                    Direct3D.TextureLoader.FillTexture(CType(tex3.D3DTexture, Direct3D.Texture), noise)
                    compiler.Dispose()
                    compiler = Nothing
                    functionHandle = Nothing
                    compiledShader.Dispose()
                    compiledShader = Nothing
                    noise.Dispose()
                    noise = Nothing

                End If
        End Select
        ' Copies level 0's surface description into the wrapper's cached fields, so callers can
        ' read usage, pool, height and format without querying Direct3D again; it runs only when
        ' some case created a texture.
        If tex3 IsNot Nothing Then
            tex3.Description = CType(tex3.D3DTexture, Direct3D.Texture).GetLevelDescription(0)
            tex3.UsageCopy = tex3.Description.Usage
            tex3.PoolCopy = tex3.Description.Pool
            tex3.HeightCopy = tex3.Description.Height
            tex3.FormatCopy = tex3.Description.Format
        End If
        ' Only the temporary compiler, stream and shader were disposed; the returned texture is
        ' left for the caller to manage.
        Return tex3


    End Function
    '''<summary>
    '''This function is used to generate 3D textures with diferent types 
    '''of noise algorithms.The generated texture depends of the parameters 
    '''that are set in advance into the generator.
    '''</summary>
    '''<param name="GeneratorAttributes">Represents the texture that will be generated (Solid Color, Noise,turbulence..)</param>
    '''<returns>VolumeTexture</returns>
    Public Function GenerateVolume(ByVal GeneratorAttributes As TextureGeneratorAttributes) As VolumeTexture


        Dim noisedata(Width - 1, Height - 1, Depth - 1) As Color
        ' Each case builds its shader as GenerateTexture does, but hands it to the VolumeTexture
        ' constructor instead of filling an existing texture, then returns straight from the case.
        ' A kind with no case here, Spot among them, falls through to Return Nothing.
        Select Case GeneratorAttributes

            Case TextureGeneratorAttributes.SolidColor
                Dim compiler As Direct3D.EffectCompiler
                Dim entryPoint As String
                Dim compiledShader As Microsoft.DirectX.GraphicsStream
                Dim functionHandle As Direct3D.EffectHandle
                Dim errors As String = ""

                Dim resources As String = My.Resources.noise_2d
                resources = resources.Replace("static int NOISE_LIMIT;", "static int NOISE_LIMIT = " + Ancho.ToString + ";")
                compiler = Direct3D.EffectCompiler.FromString(resources, Nothing, Direct3D.ShaderFlags.Debug, errors)
                ' 3D counterpart of colorFill; as in the 2D solid fill, NOISE_LIMIT follows Width.
                entryPoint = "colorFill3D"
                functionHandle = compiler.GetFunction(entryPoint)
                compiledShader = compiler.CompileShader(functionHandle, "tx_1_0", Direct3D.ShaderFlags.Debug, errors)
                Dim noise As New Direct3D.TextureShader(compiledShader)
                noise.SetValue(Direct3D.EffectHandle.FromString("color1"), Direct3D.ColorValue.FromColor(NoiseColor1))
                ' The shader travels into the constructor with Width, Height, Depth and
                ' VolumeFormat; the level count passed is 0 here and for Noise, and 1 for the
                ' other three kinds.
                Dim final As New VolumeTexture(noise, Ancho, Alto, Profundidad, 0, Direct3D.Usage.None, Texture3DFormat, Direct3D.Pool.Managed, "")
                ' noise is disposed as soon as the constructor returns, so VolumeTexture has to
                ' finish using the shader during construction.
                compiler.Dispose()
                compiler = Nothing
                functionHandle = Nothing
                compiledShader.Dispose()
                compiledShader = Nothing
                noise.Dispose()
                noise = Nothing
                Return final
            ' Volumes have no coloured variants: this path always compiles noise3d, and
            ' NOISE_SCALE is its only constant.
            Case TextureGeneratorAttributes.Noise
                Dim compiler As Direct3D.EffectCompiler
                Dim functionHandle As Direct3D.EffectHandle
                Dim errors As String = ""
                Dim compiledShader As Microsoft.DirectX.GraphicsStream
                Dim resource As String = My.Resources.noise_2d
                resource = resource.Replace("static int NOISE_LIMIT;", "static int NOISE_LIMIT = 256;")
                compiler = Direct3D.EffectCompiler.FromString(resource, Nothing, Direct3D.ShaderFlags.Debug, errors)
                functionHandle = compiler.GetFunction("noise3d")

                compiledShader = compiler.CompileShader(functionHandle, "tx_1_0", Direct3D.ShaderFlags.Debug, errors)

                Dim noise As New Direct3D.TextureShader(compiledShader)
                noise.SetValue(Direct3D.EffectHandle.FromString("NOISE_SCALE"), Scale1)

                Dim final As New VolumeTexture(noise, Ancho, Alto, Profundidad, 0, Direct3D.Usage.None, Texture3DFormat, Direct3D.Pool.Managed, "")
                compiler.Dispose()
                compiler = Nothing
                functionHandle = Nothing
                compiledShader.Dispose()
                compiledShader = Nothing
                noise.Dispose()
                noise = Nothing
                Return final
            ' As in the 2D turbulence branch, lacunarity and gain carry Persistence and Frequency,
            ' and NOISE_LIMIT is fixed at 256.
            Case TextureGeneratorAttributes.Turbulence
                Dim compiler As Direct3D.EffectCompiler
                Dim functionHandle As Direct3D.EffectHandle
                Dim errors As String = ""
                Dim compiledShader As Microsoft.DirectX.GraphicsStream
                Dim resource As String = My.Resources.noise_2d
                resource = resource.Replace("static int NOISE_LIMIT;", "static int NOISE_LIMIT = 256;")
                compiler = Direct3D.EffectCompiler.FromString(resource, Nothing, Direct3D.ShaderFlags.Debug, errors)
                functionHandle = compiler.GetFunction("turbulence3d")

                compiledShader = compiler.CompileShader(functionHandle, "tx_1_0", Direct3D.ShaderFlags.Debug, errors)

                Dim noise As New Direct3D.TextureShader(compiledShader)
                noise.SetValue(Direct3D.EffectHandle.FromString("NOISE_SCALE"), Scale1)
                noise.SetValue(Direct3D.EffectHandle.FromString("lacunarity"), Persistence)
                noise.SetValue(Direct3D.EffectHandle.FromString("gain"), Frequency)
                Dim final As New VolumeTexture(noise, Ancho, Alto, Profundidad, 1, Direct3D.Usage.None, Texture3DFormat, Direct3D.Pool.Managed, "")
                compiler.Dispose()
                compiler = Nothing
                functionHandle = Nothing
                compiledShader.Dispose()
                compiledShader = Nothing
                noise.Dispose()
                noise = Nothing
                Return final
            ' Tilable volume noise sends only NOISE_SCALE and passes 1 as the level count.
            Case TextureGeneratorAttributes.TilableNoise
                Dim compiler As Direct3D.EffectCompiler
                Dim functionHandle As Direct3D.EffectHandle
                Dim errors As String = ""
                Dim compiledShader As Microsoft.DirectX.GraphicsStream
                Dim resource As String = My.Resources.noise_2d
                resource = resource.Replace("static int NOISE_LIMIT;", "static int NOISE_LIMIT = 256;")
                compiler = Direct3D.EffectCompiler.FromString(resource, Nothing, Direct3D.ShaderFlags.Debug, errors)
                functionHandle = compiler.GetFunction("tilablenoise3d")

                compiledShader = compiler.CompileShader(functionHandle, "tx_1_0", Direct3D.ShaderFlags.Debug, errors)

                Dim noise As New Direct3D.TextureShader(compiledShader)
                noise.SetValue(Direct3D.EffectHandle.FromString("NOISE_SCALE"), Scale1)

                Dim final As New VolumeTexture(noise, Ancho, Alto, Profundidad, 1, Direct3D.Usage.None, Texture3DFormat, Direct3D.Pool.Managed, "")
                compiler.Dispose()
                compiler = Nothing
                functionHandle = Nothing
                compiledShader.Dispose()
                compiledShader = Nothing
                noise.Dispose()
                noise = Nothing
                Return final
            ' Unlike its 2D counterpart, this branch does assign lacunarity and gain along with
            ' NOISE_SCALE.
            Case TextureGeneratorAttributes.TilableTurbulence
                Dim compiler As Direct3D.EffectCompiler
                Dim functionHandle As Direct3D.EffectHandle
                Dim errors As String = ""
                Dim compiledShader As Microsoft.DirectX.GraphicsStream
                Dim resource As String = My.Resources.noise_2d
                resource = resource.Replace("static int NOISE_LIMIT;", "static int NOISE_LIMIT = 256;")
                compiler = Direct3D.EffectCompiler.FromString(resource, Nothing, Direct3D.ShaderFlags.Debug, errors)
                functionHandle = compiler.GetFunction("tilableturbulence3d")

                compiledShader = compiler.CompileShader(functionHandle, "tx_1_0", Direct3D.ShaderFlags.Debug, errors)

                Dim noise As New Direct3D.TextureShader(compiledShader)
                noise.SetValue(Direct3D.EffectHandle.FromString("NOISE_SCALE"), Scale1)
                noise.SetValue(Direct3D.EffectHandle.FromString("lacunarity"), Persistence)
                noise.SetValue(Direct3D.EffectHandle.FromString("gain"), Frequency)
                Dim final As New VolumeTexture(noise, Ancho, Alto, Profundidad, 1, Direct3D.Usage.None, Texture3DFormat, Direct3D.Pool.Managed, "")
                compiler.Dispose()
                compiler = Nothing
                functionHandle = Nothing
                compiledShader.Dispose()
                compiledShader = Nothing
                noise.Dispose()
                noise = Nothing
                Return final
        End Select
        ' Reached only for kinds with no matching case above, because every case returns its own
        ' VolumeTexture.
        Return Nothing
    End Function

#End Region


End Class
