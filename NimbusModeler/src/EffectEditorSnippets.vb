''' <summary>
''' The Snippets menu items that had no handler. Each puts its declaration at the caret of
''' EditEffect the way the handlers of EffectEditor.TextureSnippets.vb do: DeleteSelection, insert at
''' SelectionStart, restore the caret. The declarations use the semantics and annotations that
''' the engine binds (NimbusEffectSemantics): an Object annotation ties a parameter to a light,
''' the material or the camera, and the UI annotations choose EffectParameterEditor's widget.
''' </summary>
Partial Public Class EffectEditor

    ''' <summary>
    ''' Keeps the caret in sel and removes the selected text, so a snippet replaces the selection.
    ''' </summary>
    Private Sub DeleteSelection()
        ' The caret position is kept in sel before any edit, because InsertSnippet inserts at
        ' SelectionStart after this returns and then puts the caret back at sel; with no
        ' selection, sel is just the caret and nothing is removed.
        sel = EditEffect.SelectionStart
        If EditEffect.SelectionLength > 0 Then
            ' Removing the range rebuilds the whole Text, and assigning Text moves the caret of a
            ' TextBox, so the next line puts it back where the removed selection began.
            EditEffect.Text = EditEffect.Text.Remove(sel, EditEffect.SelectionLength)
            ' After this line SelectionStart equals sel, so InsertSnippet writes exactly where the
            ' selection used to start, and the snippet replaces the selected text.
            EditEffect.SelectionStart = sel
        End If
    End Sub

    ''' <summary>
    ''' Inserts the lines at the caret, each ended by CR LF, and puts the caret back.
    ''' </summary>
    Private Sub InsertSnippet(ByVal ParamArray Lines() As String)
        ' The deletion must come first: it sets sel and leaves SelectionStart at the start of the
        ' old selection; inserting first would put the snippet in front of the selected text,
        ' which would then be removed or shifted.
        DeleteSelection()
        ' Each argument becomes one line, and an argument may already hold several lines (the
        ' Bound and Widget strings do), because Join only puts CR LF between arguments; for "pass
        ' P0", "{", "}" the inserted text is "pass P0", CR LF, "{", CR LF, "}", CR LF, so the text
        ' after the caret starts on a fresh line.
        EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, String.Join(vbCrLf, Lines) & vbCrLf)
        ' The caret goes back to sel, in front of the inserted snippet rather than after it,
        ' because assigning Text moved it.
        EditEffect.SelectionStart = sel
    End Sub

    ' A parameter the engine fills: Semantic names the value, BoundTo (when given) the object.
    Private Shared Function Bound(ByVal Declaration As String, ByVal Semantic As String, Optional ByVal BoundTo As String = "") As String
        ' The semantic follows a colon and the annotation block opens on the same line; for
        ' example, Bound("float ElapsedTime", "ELAPSEDTIME") starts with "float ElapsedTime :
        ' ELAPSEDTIME <" and a CR LF.
        Dim Text As String = Declaration & " : " & Semantic & " <" & vbCrLf
        ' An empty BoundTo leaves out the Object line, so the value is not tied to a light, the
        ' material or the camera (AmbientColor, the time values and the matrices); BoundTo
        ' "Camera" adds the line string Object = "Camera"; with eight spaces of indent.
        If BoundTo <> "" Then Text &= "        string Object = """ & BoundTo & """;" & vbCrLf
        ' Every engine-filled parameter gets UIWidget "none", and the block closes with ">;" with
        ' no trailing line break, because InsertSnippet adds the CR LF that ends each argument.
        Return Text & "        string UIWidget = ""none"";" & vbCrLf & ">;"
    End Function

    ' A parameter the user edits in EffectParameterEditor through the named widget.
    Private Shared Function Widget(ByVal Declaration As String, ByVal UIName As String, ByVal UIWidget As String, ByVal Value As String, Optional ByVal Range As String = "") As String
        ' The declaration opens the annotation block directly, with no semantic, followed by the
        ' UIName and UIWidget strings, each indented eight spaces and ended by CR LF.
        Dim Text As String = Declaration & " <" & vbCrLf & _
            "        string UIName = """ & UIName & """;" & vbCrLf & _
            "        string UIWidget = """ & UIWidget & """;" & vbCrLf
        ' Range is copied verbatim as extra annotation lines, so a caller passing several lines
        ' joins them with CR LF and indents each one itself; an empty Range adds nothing.
        If Range <> "" Then Text &= Range & vbCrLf
        ' The default value follows the closing bracket; for example, the float slider ends with
        ' "> = 0.5;", which lies inside its UIMin 0.0 to UIMax 1.0 range.
        Return Text & "> = " & Value & ";"
    End Function

    ' The parameters of light 0 of a kind (PointLight, DirectionalLight or SpotLight).
    Private Shared Function LightPosition(ByVal Light As String) As String
        ' The parameter name and the Object value both use light index 0; for example,
        ' "PointLight" gives "float3 PointLight0Position : POSITION" bound to Object
        ' "PointLight0".
        Return Bound("float3 " & Light & "0Position", "POSITION", Light & "0")
    End Function
    Private Shared Function LightDirection(ByVal Light As String) As String
        ' Same shape as LightPosition, with the DIRECTION semantic and a "Direction" suffix, for
        ' example SpotLight0Direction.
        Return Bound("float3 " & Light & "0Direction", "DIRECTION", Light & "0")
    End Function
    Private Shared Function LightColor(ByVal Light As String, ByVal Color As String) As String
        ' The upper-case semantic is kept for the semantic, while the name takes its first letter
        ' and lower-cases the rest: Color "DIFFUSE" gives "float4 PointLight0Diffuse : DIFFUSE";
        ' Color must not be empty, because Substring(0, 1) throws on an empty string.
        Return Bound("float4 " & Light & "0" & Color.Substring(0, 1) & Color.Substring(1).ToLower, Color, Light & "0")
    End Function
    Private Shared Function LightCone(ByVal Cone As String) As String
        ' Cones exist only for the spot light, so the name and the Object are fixed to SpotLight0;
        ' "INNERCONE" gives "float SpotLight0Innercone : INNERCONE" and "OUTERCONE" gives
        ' "SpotLight0Outercone".
        Return Bound("float SpotLight0" & Cone.Substring(0, 1) & Cone.Substring(1).ToLower, Cone, "SpotLight0")
    End Function

    ' A 2D texture made by a Nimbus generator function, with the sampler of the other 2D snippets.
    Private Sub InsertGeneratedTexture2D(ByVal NimbusFunction As String, ByVal Colored As Boolean)
        ' Lines are gathered in a list because the Colored lines are optional and the sampler
        ' lines are appended afterwards; the whole list then goes to InsertSnippet as one
        ' ParamArray.
        Dim Lines As New List(Of String)
        Lines.Add("texture virtualTexture <")
        Lines.Add("        string UIName = ""Virtual Generated Texture"";")
        Lines.Add("        string ResourceType = ""2D"";")
        Lines.Add("        string Format = ""A8R8G8B8""; //Modify this line if needed")
        ' The Function annotation carries the generator as "NimbusFunction : " followed by its
        ' name, for example "NimbusFunction : Noise".
        Lines.Add("        string Function = ""NimbusFunction : " & NimbusFunction & """;")
        ' Only the coloured variant declares Colored and the two end colours, transparent black
        ' (0,0,0,0) and opaque white (1,1,1,1).
        If Colored Then
            Lines.Add("        bool Colored = 1;")
            Lines.Add("        float4 color1 = float4(0,0,0,0);")
            Lines.Add("        float4 color2 = float4(1,1,1,1);")
        End If
        Lines.Add("        float2 Dimensions = { 256, 256 }; //Insert Your Dimension here")
        Lines.Add(">;")
        ' The empty string becomes an empty line between the texture declaration and its sampler.
        Lines.Add("")
        ' The sampler refers to the texture by the same fixed name "virtualTexture" declared
        ' above; only U and V addressing is written, because this is a 2D texture.
        Lines.AddRange(Sampler("sampler2D", "virtualTextureSampler", "virtualTexture", False))
        InsertSnippet(Lines.ToArray())
    End Sub

    ''' <summary>
    ''' Returns the lines as an array so that callers can AddRange them after their texture lines;
    ''' Kind is the HLSL sampler type (sampler2D, sampler or samplerCUBE), and ThreeCoordinates adds
    ''' a third addressing line.
    ''' </summary>
    Private Shared Function Sampler(ByVal Kind As String, ByVal Name As String, ByVal TextureName As String, ByVal ThreeCoordinates As Boolean) As String()
        Dim Lines As New List(Of String)
        Lines.Add(Kind & " " & Name & " = sampler_state")
        Lines.Add("{")
        ' The texture is referenced by name in angle brackets, so TextureName must match the
        ' texture variable the caller declares just above.
        Lines.Add("        Texture = <" & TextureName & ">;")
        Lines.Add("        AddressU = Clamp;")
        Lines.Add("        AddressV = Clamp;")
        ' Volume and cube samplers pass True, so W is also clamped; the 2D samplers pass False and
        ' get only AddressU and AddressV.
        If ThreeCoordinates Then Lines.Add("        AddressW = Clamp;")
        ' Magnification, mip and minification filtering are all Linear, the same for every sampler
        ' built here.
        Lines.Add("        MagFilter = Linear;")
        Lines.Add("        MipFilter = Linear;")
        Lines.Add("        MinFilter = Linear;")
        Lines.Add("};")
        Return Lines.ToArray()
    End Function

#Region "General, Time, Transformation"

    Private Sub AmbientToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AmbientToolStripMenuItem.Click
        ' No Object annotation: the engine sends the scene's ambient colour.
        InsertSnippet(Bound("float4 AmbientColor", "AMBIENT"))
    End Sub

    ''' <summary>
    ''' TIME and ELAPSEDTIME are given no Object, so these parameters are bound only by their
    ''' semantic.
    ''' </summary>
    Private Sub AbsoluteTimeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AbsoluteTimeToolStripMenuItem.Click
        InsertSnippet(Bound("float AbsoluteTime", "TIME"))
    End Sub

    Private Sub ElapsedTimeToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ElapsedTimeToolStripMenuItem.Click
        InsertSnippet(Bound("float ElapsedTime", "ELAPSEDTIME"))
    End Sub

    ''' <summary>
    ''' Each matrix handler passes only a declaration and a semantic, so each snippet is the
    ''' declaration line plus the UIWidget "none" block.
    ''' </summary>
    Private Sub WorldMatrixToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WorldMatrixToolStripMenuItem.Click
        InsertSnippet(Bound("float4x4 World", "WORLD"))
    End Sub

    Private Sub ViewMatrixToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewMatrixToolStripMenuItem.Click
        InsertSnippet(Bound("float4x4 View", "VIEW"))
    End Sub

    Private Sub ProjectionMatrixToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProjectionMatrixToolStripMenuItem.Click
        InsertSnippet(Bound("float4x4 Projection", "PROJECTION"))
    End Sub

    Private Sub WorldViewMatrixToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WorldViewMatrixToolStripMenuItem.Click
        InsertSnippet(Bound("float4x4 WorldView", "WORLDVIEW"))
    End Sub

    Private Sub WorldViewProjectionMatrixToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WorldViewProjectionMatrixToolStripMenuItem.Click
        InsertSnippet(Bound("float4x4 WorldViewProjection", "WORLDVIEWPROJECTION"))
    End Sub

#End Region

#Region "Technique/Pass"

    ''' <summary>
    ''' Declares a technique named Technique0 holding one empty pass P0, with the pass indented
    ''' eight spaces and its braces on lines of their own.
    ''' </summary>
    Private Sub TechniqueToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TechniqueToolStripMenuItem1.Click
        InsertSnippet("technique Technique0", "{", "        pass P0", "        {", "        }", "}")
    End Sub

    Private Sub EmptyPassToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EmptyPassToolStripMenuItem.Click
        ' A bare pass for pasting inside an existing technique; the name P0 is fixed, so a second
        ' pass in the same technique needs renaming by hand.
        InsertSnippet("pass P0", "{", "}")
    End Sub

#End Region

#Region "Variables"

    Private Sub FloatSliderWidgetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FloatSliderWidgetToolStripMenuItem.Click
        ' The three range lines are joined with CR LF and each carries the eight-space indent,
        ' because Widget inserts Range verbatim; the default 0.5 lies between UIMin and UIMax.
        InsertSnippet(Widget("float FloatSlider", "Float Slider", "slider", "0.5", _
            "        float UIMin = 0.0;" & vbCrLf & "        float UIMax = 1.0;" & vbCrLf & "        float UIStep = 0.01;"))
    End Sub

    Private Sub FloatNumericUpDownWidgetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FloatNumericUpDownWidgetToolStripMenuItem.Click
        ' The numeric up-down widget gets only a step of 0.1 here, with no UIMin or UIMax lines.
        InsertSnippet(Widget("float FloatNumeric", "Float Numeric", "numericupdown", "0.0", "        float UIStep = 0.1;"))
    End Sub

    Private Sub Float3VectorWidgetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Float3VectorWidgetToolStripMenuItem.Click
        ' The vector and colour variants below differ only in the UIWidget string and the default:
        ' vectors start at zero, colours at white.
        InsertSnippet(Widget("float3 Float3Vector", "Float3 Vector", "vector", "{ 0.0, 0.0, 0.0 }"))
    End Sub

    Private Sub Float3ColorWidgetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Float3ColorWidgetToolStripMenuItem.Click
        InsertSnippet(Widget("float3 Float3Color", "Float3 Color", "color", "{ 1.0, 1.0, 1.0 }"))
    End Sub

    Private Sub Float4VectorWidgetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Float4VectorWidgetToolStripMenuItem.Click
        InsertSnippet(Widget("float4 Float4Vector", "Float4 Vector", "vector", "{ 0.0, 0.0, 0.0, 0.0 }"))
    End Sub

    Private Sub Float4ColorWidgetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Float4ColorWidgetToolStripMenuItem.Click
        ' The four-component colour defaults to opaque white, with alpha set to 1.0.
        InsertSnippet(Widget("float4 Float4Color", "Float4 Color", "color", "{ 1.0, 1.0, 1.0, 1.0 }"))
    End Sub

    Private Sub BoolToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BoolToolStripMenuItem.Click
        ' The checkbox widget with a default of true; no Range is passed.
        InsertSnippet(Widget("bool BoolValue", "Bool Value", "checkbox", "true"))
    End Sub

    Private Sub IntegerSliderWidgetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IntegerSliderWidgetToolStripMenuItem.Click
        ' The integer slider uses int annotations, 0 to 10 in steps of 1, with the default 5
        ' inside that range.
        InsertSnippet(Widget("int IntegerSlider", "Integer Slider", "slider", "5", _
            "        int UIMin = 0;" & vbCrLf & "        int UIMax = 10;" & vbCrLf & "        int UIStep = 1;"))
    End Sub

    Private Sub IntegerNumericUpDownWidgetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles IntegerNumericUpDownWidgetToolStripMenuItem.Click
        InsertSnippet(Widget("int IntegerNumeric", "Integer Numeric", "numericupdown", "0", "        int UIStep = 1;"))
    End Sub

#End Region

#Region "Camera, Material"

    Private Sub CameraWorldPositionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CameraWorldPositionToolStripMenuItem.Click
        ' POSITION is the same semantic the light positions use; the Object "Camera" is what makes
        ' this the camera's position rather than a light's.
        InsertSnippet(Bound("float3 CameraPosition", "POSITION", "Camera"))
    End Sub

    Private Sub MaterialAmbientColorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MaterialAmbientColorToolStripMenuItem.Click
        ' Unlike AmbientColor, which has no Object, this AMBIENT is bound to the material, so the
        ' same semantic gives the material's ambient colour.
        InsertSnippet(Bound("float4 MaterialAmbient", "AMBIENT", "Material"))
    End Sub

    Private Sub DiffuseColorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DiffuseColorToolStripMenuItem.Click
        InsertSnippet(Bound("float4 MaterialDiffuse", "DIFFUSE", "Material"))
    End Sub

    Private Sub SpecularColorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpecularColorToolStripMenuItem.Click
        InsertSnippet(Bound("float4 MaterialSpecular", "SPECULAR", "Material"))
    End Sub

    Private Sub EmmisiveColorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EmmisiveColorToolStripMenuItem.Click
        InsertSnippet(Bound("float4 MaterialEmissive", "EMISSIVE", "Material"))
    End Sub

    Private Sub SpecularPowerToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpecularPowerToolStripMenuItem.Click
        ' A single float bound to the material, with the SPECULARPOWER semantic.
        InsertSnippet(Bound("float MaterialPower", "SPECULARPOWER", "Material"))
    End Sub

#End Region

#Region "Lights"

    Private Sub LightStructureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightStructureToolStripMenuItem.Click
        ' Each helper returns a complete multi-line declaration, and passing them as separate
        ' arguments makes InsertSnippet end each with CR LF; a point light gets a position but no
        ' direction.
        InsertSnippet(LightPosition("PointLight"), LightColor("PointLight", "DIFFUSE"), LightColor("PointLight", "AMBIENT"), LightColor("PointLight", "SPECULAR"))
    End Sub

    Private Sub LightStructureToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightStructureToolStripMenuItem1.Click
        ' A directional light gets a direction instead of a position, followed by the same three
        ' colours.
        InsertSnippet(LightDirection("DirectionalLight"), LightColor("DirectionalLight", "DIFFUSE"), LightColor("DirectionalLight", "AMBIENT"), LightColor("DirectionalLight", "SPECULAR"))
    End Sub

    Private Sub LightStructureToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightStructureToolStripMenuItem2.Click
        ' The spot light needs both position and direction plus the two cone angles, so it inserts
        ' seven declarations, all bound to SpotLight0.
        InsertSnippet(LightPosition("SpotLight"), LightDirection("SpotLight"), LightCone("INNERCONE"), LightCone("OUTERCONE"), _
                      LightColor("SpotLight", "DIFFUSE"), LightColor("SpotLight", "AMBIENT"), LightColor("SpotLight", "SPECULAR"))
    End Sub

    ''' <summary>
    ''' The numbered menu items choose the light kind: the Position items insert PointLight (1) and
    ''' SpotLight (2), and the Direction items below insert DirectionalLight (no number) and
    ''' SpotLight (1).
    ''' </summary>
    Private Sub LightPositionToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightPositionToolStripMenuItem1.Click
        InsertSnippet(LightPosition("PointLight"))
    End Sub

    Private Sub LightPositionToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightPositionToolStripMenuItem2.Click
        InsertSnippet(LightPosition("SpotLight"))
    End Sub

    Private Sub LightDirectionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightDirectionToolStripMenuItem.Click
        InsertSnippet(LightDirection("DirectionalLight"))
    End Sub

    Private Sub LightDirectionToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightDirectionToolStripMenuItem1.Click
        InsertSnippet(LightDirection("SpotLight"))
    End Sub

    Private Sub InnerConeAngleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InnerConeAngleToolStripMenuItem.Click
        InsertSnippet(LightCone("INNERCONE"))
    End Sub

    Private Sub OutterConeAngleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OutterConeAngleToolStripMenuItem.Click
        InsertSnippet(LightCone("OUTERCONE"))
    End Sub

    ''' <summary>
    ''' For the colour items, no number means PointLight, 1 means DirectionalLight and 2 means
    ''' SpotLight; the Ambient and Specular groups below follow the same order.
    ''' </summary>
    Private Sub LightDiffuseColorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightDiffuseColorToolStripMenuItem.Click
        InsertSnippet(LightColor("PointLight", "DIFFUSE"))
    End Sub

    Private Sub LightDiffuseColorToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightDiffuseColorToolStripMenuItem1.Click
        InsertSnippet(LightColor("DirectionalLight", "DIFFUSE"))
    End Sub

    Private Sub LightDiffuseColorToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightDiffuseColorToolStripMenuItem2.Click
        InsertSnippet(LightColor("SpotLight", "DIFFUSE"))
    End Sub

    Private Sub LightAmbientColorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightAmbientColorToolStripMenuItem.Click
        InsertSnippet(LightColor("PointLight", "AMBIENT"))
    End Sub

    Private Sub LightAmbientColorToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightAmbientColorToolStripMenuItem1.Click
        InsertSnippet(LightColor("DirectionalLight", "AMBIENT"))
    End Sub

    Private Sub LightAmbientColorToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightAmbientColorToolStripMenuItem2.Click
        InsertSnippet(LightColor("SpotLight", "AMBIENT"))
    End Sub

    Private Sub LightSpecularColorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightSpecularColorToolStripMenuItem.Click
        InsertSnippet(LightColor("PointLight", "SPECULAR"))
    End Sub

    Private Sub LightSpecularColorToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightSpecularColorToolStripMenuItem1.Click
        InsertSnippet(LightColor("DirectionalLight", "SPECULAR"))
    End Sub

    Private Sub LightSpecularColorToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LightSpecularColorToolStripMenuItem2.Click
        InsertSnippet(LightColor("SpotLight", "SPECULAR"))
    End Sub

#End Region

#Region "Vertex"

    Private Sub PositionOnlyToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PositionOnlyToolStripMenuItem.Click
        ' Vertex input structs use the standard vertex semantics; each struct name lists its
        ' members, so the four snippets can sit together in one effect without clashing.
        InsertSnippet("struct VS_INPUT_POSITION", "{", "        float4 Position : POSITION;", "};")
    End Sub

    Private Sub PositionNormalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PositionNormalToolStripMenuItem.Click
        InsertSnippet("struct VS_INPUT_POSITION_NORMAL", "{", "        float4 Position : POSITION;", "        float3 Normal : NORMAL;", "};")
    End Sub

    Private Sub PositionNormalTexturedToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PositionNormalTexturedToolStripMenuItem.Click
        ' The texture coordinates use set TEXCOORD0 as a float2.
        InsertSnippet("struct VS_INPUT_POSITION_NORMAL_TEXTURED", "{", "        float4 Position : POSITION;", "        float3 Normal : NORMAL;", _
                      "        float2 TexCoord : TEXCOORD0;", "};")
    End Sub

    Private Sub PositionNormalTangentBinormalTextureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PositionNormalTangentBinormalTextureToolStripMenuItem.Click
        ' The tangent frame adds TANGENT and BINORMAL, both float3, between the normal and the
        ' texture coordinates.
        InsertSnippet("struct VS_INPUT_POSITION_NORMAL_TANGENT_BINORMAL_TEXTURED", "{", "        float4 Position : POSITION;", "        float3 Normal : NORMAL;", _
                      "        float3 Tangent : TANGENT;", "        float3 Binormal : BINORMAL;", "        float2 TexCoord : TEXCOORD0;", "};")
    End Sub

#End Region

#Region "Texture"

    Private Sub NoiseToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NoiseToolStripMenuItem1.Click
        ' Plain noise passes Colored False, so no colour annotations are written.
        InsertGeneratedTexture2D("Noise", False)
    End Sub

    Private Sub ColoredNoiseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColoredNoiseToolStripMenuItem.Click
        ' The same generator with Colored True, which adds the two end colours.
        InsertGeneratedTexture2D("Noise", True)
    End Sub

    Private Sub RenderTargetToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RenderTargetToolStripMenuItem.Click
        Dim Lines As New List(Of String)
        ' RENDERCOLORTARGET with ViewportRatio 1.0, 1.0 declares a colour target tied to the
        ' viewport size, and UIWidget "none" keeps it out of the parameter widgets; the empty
        ' string is the blank line before the sampler.
        Lines.AddRange(New String() {"texture RenderTarget : RENDERCOLORTARGET <", "        float2 ViewportRatio = { 1.0, 1.0 };", _
                                     "        string Format = ""A8R8G8B8"";", "        string UIWidget = ""none"";", ">;", ""})
        Lines.AddRange(Sampler("sampler2D", "RenderTargetSampler", "RenderTarget", False))
        InsertSnippet(Lines.ToArray())
    End Sub

    Private Sub DepthStencilToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DepthStencilToolStripMenuItem.Click
        ' A depth-stencil target with format D24S8 gets no sampler, because no sampler lines are
        ' added.
        InsertSnippet("texture DepthStencil : RENDERDEPTHSTENCILTARGET <", "        float2 ViewportRatio = { 1.0, 1.0 };", _
                      "        string Format = ""D24S8"";", "        string UIWidget = ""none"";", ">;")
    End Sub

    Private Sub DiffuseTexutreToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DiffuseTexutreToolStripMenuItem.Click
        ' The material's first texture, sent by the engine for a DIFFUSE texture bound to the
        ' material.
        Dim Lines As New List(Of String)
        ' Bound returns one multi-line string, added as a single list element; InsertSnippet still
        ' ends it with CR LF.
        Lines.Add(Bound("texture DiffuseTexture", "DIFFUSE", "Material"))
        Lines.Add("")
        Lines.AddRange(Sampler("sampler2D", "DiffuseTextureSampler", "DiffuseTexture", False))
        InsertSnippet(Lines.ToArray())
    End Sub

    Private Sub HLSLVirtualMachineFunctionToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HLSLVirtualMachineFunctionToolStripMenuItem.Click
        ' Filled texel by texel by the effect's own function (see Texture Function 2D).
        Dim Lines As New List(Of String)
        ' The Function annotation names TextureFunction2D, the same function the Texture Function
        ' 2D snippet declares, so both snippets have to be in the effect together; the default
        ' size is 256 by 256.
        Lines.AddRange(New String() {"texture functionTexture <", "        string UIName = ""Function Generated Texture"";", _
                                     "        string ResourceType = ""2D"";", "        string Format = ""A8R8G8B8""; //Modify this line if needed", _
                                     "        string Function = ""TextureFunction2D"";", "        float2 Dimensions = { 256, 256 }; //Insert Your Dimension here", ">;", ""})
        Lines.AddRange(Sampler("sampler2D", "functionTextureSampler", "functionTexture", False))
        InsertSnippet(Lines.ToArray())
    End Sub

    Private Sub HLSL3DVirtualMachineToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HLSL3DVirtualMachineToolStripMenuItem.Click
        ' Filled texel by texel by the effect's own function (see Texture Function 3D).
        Dim Lines As New List(Of String)
        ' The 3D version declares a float3 Dimensions of 64 by 64 by 64 and names
        ' TextureFunction3D.
        Lines.AddRange(New String() {"texture functionVolumeTexture <", "        string UIName = ""Function Generated Volume Texture"";", _
                                     "        string ResourceType = ""3D"";", "        string Format = ""A8R8G8B8""; //Modify this line if needed", _
                                     "        string Function = ""TextureFunction3D"";", "        float3 Dimensions = { 64, 64, 64 }; //Insert Your Dimension here", ">;", ""})
        ' A volume texture uses the plain "sampler" type and clamps all three coordinates.
        Lines.AddRange(Sampler("sampler", "functionVolumeTextureSampler", "functionVolumeTexture", True))
        InsertSnippet(Lines.ToArray())
    End Sub

    Private Sub TextureFunction2DToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextureFunction2DToolStripMenuItem.Click
        ' The function receives a texel's Position and TexelSize and returns its colour; the
        ' sample body writes x into red and y into green, giving a gradient with blue 0 and alpha
        ' 1.
        InsertSnippet("float4 TextureFunction2D(float2 Position : POSITION, float2 TexelSize : PSIZE) : COLOR", "{", _
                      "        return float4(Position.x, Position.y, 0.0, 1.0);", "}")
    End Sub

    Private Sub TextureFunction3DToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextureFunction3DToolStripMenuItem.Click
        ' Same as the 2D function, with a float3 Position and with z written into blue.
        InsertSnippet("float4 TextureFunction3D(float3 Position : POSITION, float3 TexelSize : PSIZE) : COLOR", "{", _
                      "        return float4(Position.x, Position.y, Position.z, 1.0);", "}")
    End Sub

    Private Sub DTextureToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DTextureToolStripMenuItem1.Click
        ' A volume texture loaded from the file that ResourceName names.
        Dim Lines As New List(Of String)
        Lines.AddRange(New String() {"texture volumeTexture <", "        string UIName = ""Volume Texture"";", _
                                     "        string ResourceName = ""volume.dds""; //Insert your file here", "        string ResourceType = ""3D"";", ">;", ""})
        ' The volume sampler clamps U, V and W and uses the plain sampler type, as the function
        ' volume texture does.
        Lines.AddRange(Sampler("sampler", "volumeTextureSampler", "volumeTexture", True))
        InsertSnippet(Lines.ToArray())
    End Sub

    Private Sub CubeTextureToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CubeTextureToolStripMenuItem.Click
        ' A cube texture loaded from the file that ResourceName names.
        Dim Lines As New List(Of String)
        ' ResourceType "Cube" with a file name, paired below with a samplerCUBE.
        Lines.AddRange(New String() {"texture cubeTexture <", "        string UIName = ""Cube Texture"";", _
                                     "        string ResourceName = ""cube.dds""; //Insert your file here", "        string ResourceType = ""Cube"";", ">;", ""})
        ' Cube sampling uses three coordinates, so ThreeCoordinates is True and AddressW is
        ' written as well.
        Lines.AddRange(Sampler("samplerCUBE", "cubeTextureSampler", "cubeTexture", True))
        InsertSnippet(Lines.ToArray())
    End Sub

#End Region

End Class
