#Region "Import"
Imports Microsoft.DirectX.Direct3D
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.DirectX
#End Region

Partial Public Class Effect
    Implements IResource

    ''' <summary>
    ''' Reads the annotations of one effect parameter, chosen by its semantic, and prepares the
    ''' parameter: it fills param.Annotat, binds the parameter to a camera, light, material or
    ''' ambient value, sets Automatic and ParameterValue, and may create depth-stencil targets,
    ''' render targets or textures on the device. Problems are appended to ErrorMessage, which is
    ''' never cleared here, so one string can gather messages from many parameters. Several paths
    ''' end early with Exit Sub. Exceptions from compiling texture shaders, and from some texture
    ''' constructors, are not caught and reach the caller.
    ''' </summary>
    Public Sub LoadAnnotations(ByRef param As EffectParameter, ByVal desc As ParameterDescription, ByRef ErrorMessage As String)
        ' SemanticID receives this -1 unless ValidateSemantic writes an ID back through its second
        ' argument. The Texture branch later compares SemanticID with GetSemanticIndex results, so
        ' whatever value ends up here decides which texture sub-path a Texture parameter takes.
        Dim semanticId As Integer = -1
        ' The type returned here is the only input to the Select Case below. The semantic's text
        ' is looked at again only inside the Object branch, for the four material names and for
        ' "ambient". Every other branch works from this type, the stored SemanticID or
        ' ParameterType.
        Dim annotType As ParameterSemanticType = NimbusEffectSemantics.ValidateSemantic(param.Semantic, semanticId)
        ' SemanticType is stored here so that the Case Else branch can test it. The Object branch
        ' may set it again for ambient parameters.
        param.SemanticType = annotType
        ' This must stay ahead of the Select Case. The Texture branch picks the pixel-size,
        ' depth-target, colour-target or file path by comparing param.SemanticID with
        ' NimbusEffectSemantics.GetSemanticIndex. If this line moved below, those comparisons
        ' would read whatever SemanticID held before the call.
        param.SemanticID = semanticId
        ' Global, Object and Texture semantics have branches of their own; every other type goes
        ' to Case Else.
        Select Case annotType
            ' Besides the parameter, this branch writes effect-wide members: IsSasCompliant,
            ' SasVersion, EffectUsage and EffectOrder. When LoadAnnotations runs for two Global
            ' parameters of one effect, the second can overwrite SasVersion and, through its
            ' string annotations, the usage and order chosen by the first.
            Case ParameterSemanticType.Global
                ' The effect is marked SAS compliant before anything is read, and stays marked
                ' even if reading the version or the annotations fails.
                IsSasCompliant = True
                ' In this branch annotType is already Global, so this repeats the value stored
                ' before the Select Case. The parameter's semantic type is therefore Global
                ' however the Try below ends.
                param.SemanticType = ParameterSemanticType.Global
                ' FillAnnotation is not called for these annotations, so this branch never sets
                ' AnnotType, AnnotValueType or AnnotValueID. Only the name, value and valtype
                ' assigned below are filled in here for a Global parameter's annotations.
                Try
                    ' Any exception in this block, from converting Value1 or from reading an
                    ' annotation, sets SasVersion to -1. Annotations added before the failure stay
                    ' in param.Annotat, and Automatic is left unchanged.
                    SasVersion = CSng(param.Value1)
                    ' When the parameter has no annotations the loop body never runs. Automatic is
                    ' then cleared straight away, as long as converting Value1 did not throw.
                    For i As Integer = 0 To desc.Annotations - 1
                        ' Annotation handles are looked up in FX from the parameter's own handle
                        ' and a zero-based index, so FX has to be the loaded effect that
                        ' param.Handle came from. Index i runs from 0 to desc.Annotations - 1,
                        ' matching the count in the description passed in.
                        Dim h As EffectHandle = FX.GetAnnotation(param.Handle, i)
                        ' Only the description's Type decides whether the annotation is kept. Its
                        ' Name is copied into the new Annotation for the case-insensitive
                        ' ScriptClass and ScriptOrder tests.
                        Dim d As ParameterDescription = FX.GetParameterDescription(h)

                        Dim a As New Annotation
                        a.n = d.Name

                        ' A Global parameter keeps only its string annotations; all others are
                        ' read and dropped. These annotations are built here directly rather than
                        ' through FillAnnotation.
                        If d.Type = ParameterType.String Then
                            ' GetValueString is only called after the type test, so an annotation
                            ' of any other type is never read as a string and never reaches the
                            ' name tests.
                            a.Value = FX.GetValueString(h)
                            a.valtype = EffectParameterType.String

                            ' Names and values compare case-insensitively. An unrecognised
                            ' ScriptClass or ScriptOrder value leaves EffectUsage or EffectOrder
                            ' as it was, and a later annotation of the same name overrides an
                            ' earlier one.
                            If a.Name.ToLower = "scriptclass" Then
                                If CStr(a.Value).ToLower = "object" Then
                                    ' EffectUsage belongs to the effect rather than to param. A
                                    ' ScriptClass annotation on any Global parameter therefore
                                    ' sets the usage for the whole effect, and the last one read
                                    ' wins.
                                    EffectUsage = EffectUsage.Object
                                ElseIf CStr(a.Value).ToLower = "scene" Then
                                    EffectUsage = EffectUsage.Scene
                                ElseIf CStr(a.Value).ToLower = "sceneorobject" Then
                                    ' The value has to match the whole word "sceneorobject" once
                                    ' lower-cased. "Scene Or Object" with spaces, or
                                    ' "scene_or_object", matches none of the three values and
                                    ' leaves EffectUsage as it was.
                                    EffectUsage = EffectUsage.SceneOrObject
                                End If
                            ElseIf a.Name.ToLower = "scriptorder" Then
                                If CStr(a.Value).ToLower = "standard" Then
                                    ' The annotation text and the enum names differ: "standard"
                                    ' maps to EffectOrder.Normal, "preprocess" to PreScene and
                                    ' "postprocess" to PostScene. Renaming either side needs both
                                    ' kept in step.
                                    EffectOrder = EffectOrder.Normal
                                ElseIf CStr(a.Value).ToLower = "preprocess" Then
                                    EffectOrder = EffectOrder.PreScene
                                ElseIf CStr(a.Value).ToLower = "postprocess" Then
                                    EffectOrder = EffectOrder.PostScene
                                End If
                            End If
                            ' The Add follows both name tests and is not conditional on them.
                            ' Every string annotation is kept, including ScriptClass and
                            ' ScriptOrder themselves and any unrelated string annotation, in the
                            ' order the effect lists them.
                            param.Annotat.Add(a)
                        End If
                    Next
                    ' Automatic is cleared only when every annotation was read without an
                    ' exception.
                    param.Automatic = False
                Catch ex As Exception
                    ' -1 marks a failed read of the version or the annotations. IsSasCompliant,
                    ' set True at the start of the branch, is not reverted, so the effect reads as
                    ' SAS compliant with a version of -1.
                    SasVersion = -1
                End Try
            ' No Try covers this branch. An exception from FillAnnotation, from a CStr conversion
            ' or from ValidateAnnotationValue leaves LoadAnnotations, and the annotations handled
            ' before it stay in param.Annotat.
            Case ParameterSemanticType.Object
                ' These four semantic names bind to the material by name alone. A BoundToObject
                ' annotation in the loop below can still replace the binding.
                If param.Semantic.ToLower = "diffuse" Then
                    ' For the four material semantic names, Automatic is cleared at once. For any
                    ' other Object semantic, Automatic keeps the value it had on entry unless a
                    ' BoundToObject annotation with the value "MATERIAL" clears it in the loop
                    ' below.
                    param.BoundObject = ParameterObjectType.Material
                    param.Automatic = False
                ElseIf param.Semantic.ToLower = "diffusemap" Then
                    param.BoundObject = ParameterObjectType.Material
                    param.Automatic = False
                ElseIf param.Semantic.ToLower = "diffusetexture" Then
                    param.BoundObject = ParameterObjectType.Material
                    param.Automatic = False
                ElseIf param.Semantic.ToLower = "texture" Then
                    param.BoundObject = ParameterObjectType.Material
                    param.Automatic = False
                End If
                ' Unlike the Global branch, every annotation is kept here. Each path through the
                ' loop body ends in exactly one param.Annotat.Add, so this loop adds
                ' desc.Annotations entries in the effect's order.
                For i As Integer = 0 To desc.Annotations - 1
                    Dim ah As EffectHandle = FX.GetAnnotation(param.Handle, i)
                    Dim d As ParameterDescription = FX.GetParameterDescription(ah)
                    Dim a As New Annotation
                    ' The tests that follow read AnnotType, ValueType and AnnotValueType, so they
                    ' depend on what FillAnnotation stores for annotation i. It gets a second
                    ' handle fetched with the same index rather than ah.
                    FillAnnotation(a, d, FX.GetAnnotation(param.Handle, i))
                    ' Only BoundToObject annotations with a string value of the standard bounding
                    ' type are read as bindings. Other BoundToObject strings are stored unchanged.
                    ' Every other annotation has its value type and ID looked up again from its
                    ' text, replacing what it held.
                    If a.AnnotType = AnnotationType.BoundToObject Then
                        ' A BoundToObject annotation whose value is not a string goes to the Else
                        ' further down. There its text form is validated the same way as an
                        ' ordinary annotation, and no binding is made from it.
                        If a.ValueType = EffectParameterType.String Then
                            If a.AnnotValueType = AnnotationValueType.StandardObjectsBoundingAnnotationValues Then
                                ' The checks run in a fixed order against the upper-cased value:
                                ' an exact "MATERIAL", then the substrings "CAMERA", "DIR", "SPO",
                                ' and "POS" or "POI". A value such as "SPOTDIR" binds a
                                ' directional light, so reordering these branches changes which
                                ' object the parameter follows.
                                If CStr(a.Value).ToUpper = "MATERIAL" Then
                                    ' MATERIAL is compared whole, after upper-casing. "material"
                                    ' and "Material" bind the material, but "MaterialCamera" fails
                                    ' this test and binds the camera through the substring checks
                                    ' below.
                                    param.BoundObject = ParameterObjectType.Material
                                    param.Automatic = False
                                Else
                                    ' The camera and light branches leave Automatic as it stands;
                                    ' only the material match clears it. A value matching none of
                                    ' the substrings keeps the binding chosen from the semantic
                                    ' name above.
                                    If CStr(a.Value).ToUpper.Contains("CAMERA") Then
                                        ' The camera test comes before every light test, so
                                        ' "CameraDir" or "CameraSpot" binds the camera, not a
                                        ' light. Any other value containing CAMERA anywhere, in
                                        ' any case, does the same.
                                        param.BoundObject = ParameterObjectType.Camera
                                        ' A camera binding carries no index, so -1 is stored
                                        ' whatever digits the value holds.
                                        param.BoundObjectID = -1
                                    ElseIf CStr(a.Value).ToUpper.Contains("DIR") Then
                                        ' DIR is searched anywhere in the upper-cased value.
                                        ' "Directional3", "LightDir3" and "dir3" all bind
                                        ' directional light 3, and this test runs before SPO, so
                                        ' "SpotDir2" also lands here.
                                        param.BoundObject = ParameterObjectType.DLight
                                        ' Every digit character in the value is joined in order,
                                        ' wherever it appears, so "Dir1_2" gives "12" and binds
                                        ' light 12, not light 1.
                                        Dim s As String = CStr(a.Value) : Dim ee As String = ""
                                        ' The scan covers every character from index 0 to Length -
                                        ' 1. An empty value cannot reach this loop, because it
                                        ' contains none of the substrings tested above.
                                        For c As Integer = 0 To s.Length - 1
                                            If Char.IsNumber(s(c)) Then ee += s(c)
                                        Next
                                        ' Integer.TryParse writes 0 into BoundObjectID whenever it
                                        ' fails. A value with no digits, a digit run too long for
                                        ' an Integer, or digits that Char.IsNumber accepts but the
                                        ' parser rejects therefore all bind object 0.
                                        If Integer.TryParse(ee, param.BoundObjectID) Then
                                            If param.BoundObjectID < 0 Then param.BoundObjectID = 0
                                        End If
                                    ElseIf CStr(a.Value).ToUpper.Contains("SPO") Then
                                        ' As for directional lights, every digit in the value is
                                        ' joined to form the index, and a failed parse stores 0.
                                        param.BoundObject = ParameterObjectType.SLight
                                        ' Spot lights are recognised by the three letters SPO
                                        ' anywhere in the value. "Spot2" and "SpotLight2" both
                                        ' give SLight with index 2, and "Spot" with no digits
                                        ' gives index 0.
                                        Dim s As String = CStr(a.Value) : Dim ee As String = ""
                                        For c As Integer = 0 To s.Length - 1
                                            If Char.IsNumber(s(c)) Then ee += s(c)
                                        Next
                                        If Integer.TryParse(ee, param.BoundObjectID) Then
                                            If param.BoundObjectID < 0 Then param.BoundObjectID = 0
                                        End If
                                    ElseIf CStr(a.Value).ToUpper.Contains("POS") = True Or CStr(a.Value).ToUpper.Contains("POI") = True Then
                                        ' "POS" and "POI" both select a point light. Because they
                                        ' are tested after "DIR" and "SPO", "SpotPoint1" binds
                                        ' spot light 1.
                                        param.BoundObject = ParameterObjectType.PLight
                                        ' Point-light indexes come from the same digit scan.
                                        ' "PointLight4" gives PLight 4 and "Pos10" gives PLight
                                        ' 10, while "SpotPos1" never reaches here because SPO is
                                        ' tested first.
                                        Dim s As String = CStr(a.Value) : Dim ee As String = ""
                                        For c As Integer = 0 To s.Length - 1
                                            If Char.IsNumber(s(c)) Then ee += s(c)
                                        Next
                                        If Integer.TryParse(ee, param.BoundObjectID) Then
                                            If param.BoundObjectID < 0 Then param.BoundObjectID = 0
                                        End If
                                    End If
                                End If
                                ' The annotation is stored after its binding has been applied,
                                ' whether or not any substring matched.
                                param.Annotat.Add(a)
                            Else : param.Annotat.Add(a)
                            End If
                        Else
                            ' This is reached by a BoundToObject annotation whose value is not a
                            ' string. CStr turns a number or Boolean into text first, so an
                            ' Integer 2 is validated as "2". The annotation is stored with the
                            ' looked-up type and ID, and no binding is made.
                            Dim T As AnnotationValueType
                            Dim V As Integer = -1
                            ' The value type and ID are looked up from the value's text and
                            ' replace any the annotation held before it is stored.
                            T = NimbusEffectSemantics.ValidateAnnotationValue(CStr(a.Value), V)
                            ' V starts at -1, so AnnotValueID is -1 whenever
                            ' ValidateAnnotationValue writes no ID back through its second
                            ' argument.
                            a.AnnotValueID = V
                            a.AnnotValueType = T
                            param.Annotat.Add(a)
                        End If
                    Else
                        Dim T As AnnotationValueType
                        Dim V As Integer = -1
                        ' CStr is applied to every ordinary annotation, whatever its declared
                        ' type. A value that CStr cannot convert, such as an array, throws here
                        ' and leaves the method, because this branch has no Try.
                        T = NimbusEffectSemantics.ValidateAnnotationValue(CStr(a.Value), V)
                        a.AnnotValueID = V
                        a.AnnotValueType = T
                        param.Annotat.Add(a)
                    End If
                Next
                ' An "ambient" parameter binds to the ambient value only when none of its
                ' collected annotations has the BoundToObject type. An explicit binding always
                ' wins over this default.
                If param.Semantic.ToLower = "ambient" Then
                    ' found starts False. An "ambient" parameter with no annotations at all
                    ' therefore binds to the ambient value.
                    Dim found As Boolean
                    ' The scan covers every entry in param.Annotat, which includes all the
                    ' annotations the loop above has just added for this parameter.
                    For I As Integer = 0 To param.Annotat.Count - 1
                        If param.Annotat(I).AnnotationType = AnnotationType.BoundToObject Then found = True
                    Next
                    If found = False Then
                        param.SemanticType = ParameterSemanticType.Object
                        ' Automatic and BoundObjectID are not touched for ambient, so both keep
                        ' the values they had on entry.
                        param.BoundObject = ParameterObjectType.Ambient
                    End If
                End If
            ' Texture semantics split four ways on SemanticID: the viewport pixel size, a
            ' depth-stencil target, a colour render target, and every other texture, which is
            ' loaded from a file or generated from a function.
            Case ParameterSemanticType.Texture
                ' The pixel size is read once, here, from the back buffer: a 1280 x 720 back
                ' buffer gives (1280, 720). It is committed at load time, and nothing in this
                ' method refreshes it when the back buffer changes size.
                If param.SemanticID = NimbusEffectSemantics.GetSemanticIndex(ParameterSemanticType.Texture, "VIEWPORTPIXELSIZE") Then
                    ' The pixel-size parameter's annotations are converted and stored, but none of
                    ' them changes its value. The size always comes from the back buffer, whatever
                    ' the annotations say.
                    For i As Integer = 0 To desc.Annotations - 1
                        Dim ah As EffectHandle = FX.GetAnnotation(param.Handle, i)
                        Dim d As ParameterDescription = FX.GetParameterDescription(ah)
                        Dim a As New Annotation
                        FillAnnotation(a, d, FX.GetAnnotation(param.Handle, i))
                        param.Annotat.Add(a)
                    Next
                    ' Automatic is cleared even when the parameter has no annotations, so a
                    ' pixel-size parameter always leaves this branch with Automatic False.
                    param.Automatic = False
                    ' The back-buffer width and height are Integers, stored as the two components
                    ' of the vector.
                    param.Value1 = New Vector2(StrongInternals.CoreReference.BackBufferWidth, StrongInternals.CoreReference.BackBufferHeight)
                    ' CommitValue is called only after Value1 holds the new vector. What it
                    ' commits is therefore the back-buffer size, not the value Value1 had on
                    ' entry.
                    param.CommitValue()
                ElseIf param.SemanticID = NimbusEffectSemantics.GetSemanticIndex(ParameterSemanticType.Texture, "RENDERDEPTHSTENCILTARGET") Then
                    ' The depth-stencil target is sized and formatted from its annotations. The
                    ' device's current depth-stencil surface fills in anything left unset.
                    Dim Width As Integer
                    ' Width and Height start at 0 and ratio at (0, 0). The loop only overwrites
                    ' them, so an effect with no size annotations reaches the fallback after the
                    ' loop with both still 0.
                    Dim Height As Integer
                    ' depthFormat starts at the enum's zero value. It changes only when a "format"
                    ' annotation's text names a Format member.
                    Dim depthFormat As DepthFormat
                    Dim ratio As Vector2
                    ' The type is set before any annotation is read so that it stands when
                    ' creation below is skipped or fails. Only the unsupported-format paths change
                    ' it, to Surface or Void.
                    param.ParameterType = EffectParameterType.D3DTEXTURE
                    ' Default sizes and format come from the device's current depth-stencil
                    ' surface, not from the back buffer.
                    Dim RenderBufferRef As SurfaceDescription = StrongInternals.CoreReference.Direct3DDevice.DepthStencilSurface.Description
                    ' Unlike the other Texture sub-paths, this loop never adds the annotations to
                    ' param.Annotat. They are read only to settle the target's size and format.
                    For i As Integer = 0 To desc.Annotations - 1
                        Dim ah As EffectHandle = FX.GetAnnotation(param.Handle, i)
                        Dim d As ParameterDescription = FX.GetParameterDescription(ah)
                        Dim a As New Annotation : FillAnnotation(a, d, FX.GetAnnotation(param.Handle, i))
                        ' Annotations are applied in the effect's order, and each may overwrite
                        ' what an earlier one set. A later "dimensions" replaces a size from
                        ' "viewportratio" and the reverse, while "width" and "height" replace only
                        ' their own axis.
                        If a.Name.ToLower = "format" Then
                            ' Enum.GetNames and Enum.GetValues list members in the same order, so
                            ' vn(z) and v(z) describe the same member. The Integer() cast relies
                            ' on Format having an Integer underlying type. Names match whole and
                            ' case-insensitively: "a8r8g8b8" matches, "D3DFMT_A8R8G8B8" does not.
                            Dim vn() As String = System.Enum.GetNames(GetType(Format))
                            Dim v As Integer() = CType(System.Enum.GetValues(GetType(Format)), Integer())
                            ' A later "format" annotation runs the search again, but replaces the
                            ' earlier choice only when its name matches. An unmatched later name
                            ' leaves an earlier match in place.
                            For z As Integer = 0 To vn.Length - 1
                                Dim s As String = vn(z).ToLower
                                ' The name is looked up among Format members and the value then
                                ' cast to DepthFormat, so only depth formats that Format also
                                ' names are recognised. An unmatched name leaves depthFormat at
                                ' zero, which the default below replaces.
                                If s = CStr(a.Value).ToLower Then depthFormat = CType(v(z), DepthFormat) : Exit For
                            Next
                        ElseIf a.Name.ToLower = "width" Then
                            ' CInt throws on text that is not a number and rounds halves to even.
                            ' No Try covers this loop, so a bad "width" or "height" value leaves
                            ' the method.
                            Width = CInt(a.Value)
                        ElseIf a.Name.ToLower = "height" Then
                            ' Height follows the same rules as width. "256" gives 256, "256.5"
                            ' gives 256 because CInt rounds halves to even, and "abc" throws out
                            ' of the method.
                            Height = CInt(a.Value)
                        ElseIf a.Name.ToLower = "viewportratio" Then
                            ' A ratio given as an array, an integer array or a vector scales both
                            ' axes. A ratio of any other value type keeps the ratio found so far,
                            ' which starts as (0, 0) and means full size.
                            If a.ValueType = EffectParameterType.ArraySingle Then
                                Dim s() As Single = CType(a.Value, Single())
                                ratio = CType(s, Vector2)
                            ElseIf a.ValueType = EffectParameterType.ArrayInt Then
                                Dim s() As Integer = CType(a.Value, Integer())
                                ratio = CType(s, Vector2)
                            ElseIf a.valtype = EffectParameterType.Vector2 Then
                                ratio = CType(a.Value, Vector2)
                            End If
                            ' Vector2.Empty is (0, 0), so a ratio with only one zero component
                            ' still counts as given. For (0.5, 0) on a 1024 x 768 depth buffer,
                            ' the width becomes 512 and the zero height is replaced by 768 further
                            ' down. Storing Integer times Single in an Integer rounds halves to
                            ' even: 765 * 0.5 = 382.5 becomes 382.
                            If ratio <> Vector2.Empty Then
                                Height = RenderBufferRef.Height * ratio.Y
                                Width = RenderBufferRef.Width * ratio.X
                            Else
                                ' A ratio of (0, 0) sets the full depth-buffer size explicitly. A
                                ' viewportratio of a type none of the three tests accept reaches
                                ' the same place when no earlier ratio was read. A later width or
                                ' height annotation can still replace either axis.
                                Height = RenderBufferRef.Height
                                Width = RenderBufferRef.Width
                            End If
                        ElseIf a.Name.ToLower = "dimensions" Then
                            ' The forms of "dimensions" are chosen by the declared value type
                            ' alone. A string such as "512 256" matches none of them and changes
                            ' nothing.
                            If a.ValueType = EffectParameterType.ArrayInt Then
                                Dim s() As Integer = CType(a.Value, Integer())
                                ' Arrays with any length other than two are ignored, so the size
                                ' set by earlier annotations stands.
                                If s.Length = 2 Then
                                    ' An integer array {512, 256} gives a target 512 wide and 256
                                    ' high. A three-element array is ignored as a whole; its first
                                    ' two values are not used.
                                    Width = s(0) : Height = s(1)
                                End If
                            ElseIf a.ValueType = EffectParameterType.ArraySingle Then
                                Dim s() As Single = CType(a.Value, Single())
                                If s.Length = 2 Then
                                    ' CInt rounds each float with halves to even, so {511.5,
                                    ' 255.5} gives 512 by 256, and {0.4, 0.4} gives 0 by 0, which
                                    ' the fallback then replaces with the depth buffer's size.
                                    Width = CInt(s(0)) : Height = CInt(s(1))
                                End If
                            ElseIf a.ValueType = EffectParameterType.D3DVECTOR2 Then
                                Dim v As Vector2 = CType(CType(a.Value, Microsoft.DirectX.Vector2), Vector2)
                                ' Floating-point sizes are rounded to the nearest Integer, with
                                ' halves going to even.
                                Width = v.X : Height = v.Y
                            ElseIf a.ValueType = EffectParameterType.Single Then
                                ' A single number gives a target that many texels wide and 1 high.
                                Width = CSng(a.Value) : Height = 1
                            ElseIf a.ValueType = EffectParameterType.Integer Then
                                ' An Integer "dimensions" of 1024 gives a 1024 x 1 depth target,
                                ' the same result as the Single form just above.
                                Width = CInt(a.Value) : Height = 1
                            ElseIf a.ValueType = EffectParameterType.Vector2 Then
                                Dim v As Vector2 = CType(a.Value, Vector2)
                                Width = v.X : Height = v.Y
                            ElseIf a.ValueType = EffectParameterType.Vector3 Then
                                Dim v As Vector3 = CType(a.Value, Vector3)
                                ' For a three-component vector only X and Y are used; Z is ignored
                                ' for this target.
                                Width = v.X : Height = v.Y
                            ElseIf a.ValueType = EffectParameterType.D3DVECTOR3 Then
                                Dim v As Microsoft.DirectX.Vector3 = CType(a.Value, Microsoft.DirectX.Vector3)
                                Width = v.X : Height = v.Y
                            End If
                        End If
                    Next
                    ' Each axis falls back on its own: an effect giving only width = 512 gets 512
                    ' by the current depth-stencil height. A ratio or dimension that rounds to 0
                    ' also falls back to the full size.
                    If Height = 0 Then Height = RenderBufferRef.Height
                    If Width = 0 Then Width = RenderBufferRef.Width
                    ' Comparing an enum with Nothing tests for its zero value. With no matching
                    ' "format" annotation, the depth target copies the format of the device's
                    ' current depth-stencil surface.
                    If depthFormat = Nothing Then depthFormat = CType(RenderBufferRef.Format, DepthFormat)
                    ' With BuildAutomaticAnnotations1 off, the size and format are still worked
                    ' out but no resource is made. The parameter keeps the D3DTEXTURE type set
                    ' above and no value.
                    If BuildAutomaticAnnotations1 = True Then
                        Try
                            ' The capability query runs only after size and format are final, so
                            ' each support test checks exactly the format that creation will
                            ' request.
                            Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                            Dim TextureCap As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                            ' A depth-stencil texture is tried first because only a texture can be
                            ' bound to the shader parameter. The surface fallback still gives a
                            ' depth buffer, but the shader receives no depth data through it.
                            If TextureCap.IsTextureDepthStecilSupported(CType(depthFormat, Format)) = True Then
                                ' ParameterType is set to D3DTEXTURE again, the same value given
                                ' before the loop. A successful texture path therefore always ends
                                ' with that type.
                                param.ParameterType = EffectParameterType.D3DTEXTURE
                                ' Depth-stencil and render-target usage require Pool.Default in
                                ' Direct3D 9, and such resources are lost when the device is
                                ' reset. Only one mip level is requested.
                                param.ParameterValue = New Microsoft.DirectX.Direct3D.Texture(StrongInternals.CoreReference.DeviceVar, Width, Height, 1, Usage.DepthStencil, CType(depthFormat, Format), Pool.Default)
                                ' Automatic is cleared only after the constructor returns. If the
                                ' constructor throws, the outer Catch clears it instead.
                                param.Automatic = False
                            Else
                                Capabilities = StrongInternals.CoreReference.CoreCapabilities
                                TextureCap = Capabilities.GeneralTextureCapabilities
                                ' The surface fallback is tried only when the texture test rejects
                                ' the format. A texture constructor that throws goes straight to
                                ' the outer Catch, and no surface is tried after it.
                                If TextureCap.IsSurfaceDepthStencilSupported(CType(depthFormat, Format)) = True Then
                                    Try
                                        ' ParameterType becomes Surface before the create call, so
                                        ' it already reads Surface whenever a surface is stored as
                                        ' the value.
                                        param.ParameterType = EffectParameterType.Surface
                                        ' The surface copies the multisample type and quality of
                                        ' the current depth buffer, because Direct3D 9 requires
                                        ' the depth-stencil and render-target multisampling to
                                        ' match when used together. The final True lets its
                                        ' contents be discarded after Present or after another
                                        ' depth surface is set.
                                        param.ParameterValue = StrongInternals.CoreReference.DeviceVar.CreateDepthStencilSurface(Width, Height, depthFormat, RenderBufferRef.MultiSampleType, RenderBufferRef.MultiSampleQuality, True)
                                        param.Automatic = False
                                        ' This message is appended even though the surface was
                                        ' created, to report that the shader sees no depth data.
                                        ' Only a failure of this creation sets the type to Void,
                                        ' and that failure adds no message.
                                        ErrorMessage &= vbCrLf & "Could not create Depth Stencil Texture with format: " & depthFormat.ToString() & vbCrLf & "This Texture format is not supported by the current Graphic card." & vbCrLf & "The application will create a DepthStencil surface but" & vbCrLf & "shader will not recive the DepthStencil data is requiring. through this Parameter."
                                    Catch ex As Exception
                                        param.ParameterType = EffectParameterType.Void
                                    End Try
                                Else
                                    ' When neither a depth-stencil texture nor a surface is
                                    ' supported, no value is made, ParameterType becomes Void, and
                                    ' Automatic keeps the value it had on entry.
                                    ErrorMessage &= vbCrLf & "Could not create Depth Stencil Texture with format: " & depthFormat.ToString() & vbCrLf & "This Texture format is not supported by the current Graphic card"
                                    param.ParameterType = EffectParameterType.Void
                                End If
                            End If
                        Catch ex As Exception
                            ' Any exception from the capability query or from creation keeps
                            ' ParameterType at D3DTEXTURE with no value. Automatic is cleared, and
                            ' the failure goes to ErrorMessage and to an attached debugger.
                            param.Automatic = False
                            ErrorMessage &= vbCrLf & "Could not create Depth Stencil Texture with format: " & depthFormat.ToString() & vbCrLf
                            Debugger.Log(1, "Effect Parameter creation Loading", "Could not create Depth Stencil Texture with format: " & depthFormat.ToString())
                        End Try
                    End If
                ElseIf param.SemanticID = NimbusEffectSemantics.GetSemanticIndex(ParameterSemanticType.Texture, "RENDERCOLORTARGET") Then
                    ' The colour render target follows the same annotation rules as the depth
                    ' target, but the format default and the size references differ as noted
                    ' below.
                    Dim Width As Integer
                    ' As in the depth branch, Width and Height start at 0 and only annotations
                    ' fill them. targetFormat starts at the zero Format value until a "format"
                    ' annotation matches a Format member name.
                    Dim Height As Integer
                    Dim targetFormat As Format
                    Dim ratio As Vector2

                    ' The type is fixed at D3DTEXTURE before the annotations are read. Nothing in
                    ' this branch changes it afterwards, even when no texture is made.
                    param.ParameterType = EffectParameterType.D3DTEXTURE
                    ' Zero sizes fall back to RenderTargetDescription, while a viewportratio
                    ' scales BackBufferWidth and BackBufferHeight. When those two differ, an
                    ' omitted size and a ratio of (1, 1) give targets of different sizes.
                    Dim RenderBufferRef As SurfaceDescription = StrongInternals.CoreReference.RenderTargetDescription
                    ' These annotations, like the depth target's, are used only for size and
                    ' format. They are not added to param.Annotat.
                    For i As Integer = 0 To desc.Annotations - 1
                        Dim ah As EffectHandle = FX.GetAnnotation(param.Handle, i)
                        Dim d As ParameterDescription = FX.GetParameterDescription(ah)
                        Dim a As New Annotation : FillAnnotation(a, d, FX.GetAnnotation(param.Handle, i))
                        If a.Name.ToLower = "format" Then
                            Dim vn() As String = System.Enum.GetNames(GetType(Format))
                            Dim v As Integer() = CType(System.Enum.GetValues(GetType(Format)), Integer())
                            For z As Integer = 0 To vn.Length - 1
                                Dim s As String = vn(z).ToLower
                                ' The matched name gives the Format directly, with no cast to
                                ' another enum, so any Format member name is accepted at this
                                ' point. Whether the card can render to that format is checked
                                ' later.
                                If s = CStr(a.Value).ToLower Then targetFormat = CType(v(z), Format) : Exit For
                            Next
                        ElseIf a.Name.ToLower = "width" Then
                            ' As for the depth target, CInt throws on non-numeric text, and no Try
                            ' covers this loop.
                            Width = CInt(a.Value)
                        ElseIf a.Name.ToLower = "height" Then
                            Height = CInt(a.Value)
                        ElseIf a.Name.ToLower = "viewportratio" Then
                            ' A later viewportratio replaces both axes, even when width or height
                            ' came earlier. For ratio (0.25, 0.25) on a 1280 x 720 back buffer,
                            ' the target becomes 320 x 180.
                            If a.ValueType = EffectParameterType.ArraySingle Then
                                Dim s() As Single = CType(a.Value, Single())
                                ratio = CType(s, Vector2)
                            ElseIf a.ValueType = EffectParameterType.ArrayInt Then
                                Dim s() As Integer = CType(a.Value, Integer())
                                ratio = CType(s, Vector2)
                            ElseIf a.valtype = EffectParameterType.Vector2 Then
                                ratio = CType(a.Value, Vector2)
                            End If
                            If ratio <> Vector2.Empty Then
                                Height = StrongInternals.CoreReference.BackBufferHeight * ratio.Y
                                Width = StrongInternals.CoreReference.BackBufferWidth * ratio.X
                            Else
                                Height = StrongInternals.CoreReference.BackBufferHeight
                                Width = StrongInternals.CoreReference.BackBufferWidth
                            End If
                        ElseIf a.Name.ToLower = "dimensions" Then
                            ' The forms of "dimensions" are the same as for the depth target. An
                            ' integer array {640, 480} gives a 640 x 480 target, however large the
                            ' back buffer is.
                            If a.ValueType = EffectParameterType.ArrayInt Then
                                Dim s() As Integer = CType(a.Value, Integer())
                                If s.Length = 2 Then
                                    Width = s(0) : Height = s(1)
                                End If
                            ElseIf a.ValueType = EffectParameterType.ArraySingle Then
                                Dim s() As Single = CType(a.Value, Single())
                                If s.Length = 2 Then
                                    Width = CInt(s(0)) : Height = CInt(s(1))
                                End If
                            ElseIf a.ValueType = EffectParameterType.D3DVECTOR2 Then
                                Dim v As Vector2 = CType(CType(a.Value, Microsoft.DirectX.Vector2), Vector2)
                                Width = v.X : Height = v.Y
                            ElseIf a.ValueType = EffectParameterType.Single Then
                                ' A lone Single such as 300.0 gives a 300 x 1 target. A fractional
                                ' value rounds with halves to even when it is stored in the
                                ' Integer Width.
                                Width = CSng(a.Value) : Height = 1
                            ElseIf a.ValueType = EffectParameterType.Integer Then
                                Width = CInt(a.Value) : Height = 1
                            ElseIf a.ValueType = EffectParameterType.Vector2 Then
                                Dim v As Vector2 = CType(a.Value, Vector2)
                                Width = v.X : Height = v.Y
                            ElseIf a.ValueType = EffectParameterType.Vector3 Then
                                Dim v As Vector3 = CType(a.Value, Vector3)
                                Width = v.X : Height = v.Y
                            ElseIf a.ValueType = EffectParameterType.D3DVECTOR3 Then
                                Dim v As Microsoft.DirectX.Vector3 = CType(a.Value, Microsoft.DirectX.Vector3)
                                ' A Managed DirectX Vector3 is read like the project's Vector3: X
                                ' gives the width, Y the height, and Z is not used for a colour
                                ' target.
                                Width = v.X : Height = v.Y
                            End If
                        End If
                    Next
                    ' Each axis falls back on its own to the current render target's size. An
                    ' effect with only "height" = 128 gets the render target's width by 128.
                    If Height = 0 Then Height = RenderBufferRef.Height
                    If Width = 0 Then Width = RenderBufferRef.Width
                    ' With no recognised "format" annotation, the colour target uses X8R8G8B8.
                    ' Names must match Format member names whole, as for the depth target.
                    If targetFormat = Nothing Then
                        targetFormat = Format.X8R8G8B8
                        ' Debugger.Log only produces output when a debugger is attached. In a
                        ' normal run, the only trace of a missing or misspelled format is the
                        ' changed format.
                        Debugger.Log(0, "Loading annotations for a render target parameter.", "Format specified in rendertarget could not be found. Please note that  Nimbus annotation validator only conciders format naming convensions from MANAGED Direct3D.Format enumerator or Microsoft.DirectX.Direct3D.Format enumerator.")
                    End If
                    ' With BuildAutomaticAnnotations1 off, the size and format are worked out but
                    ' no texture is made, and ParameterValue keeps the value it had on entry.
                    If BuildAutomaticAnnotations1 = True Then
                        Try
                            Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                            Dim TextureCap As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                            ' An unsupported format appends a message and creates nothing.
                            ' ParameterType stays D3DTEXTURE with no value, and Automatic is left
                            ' as it was.
                            If TextureCap.IsTextureRenderTargetSupported(targetFormat) = True Then
                                ' Render-target textures must live in Pool.Default, which is lost
                                ' on device reset. Only one mip level is requested.
                                Dim s As New Microsoft.DirectX.Direct3D.Texture(StrongInternals.CoreReference.DeviceVar, Width, Height, 1, Usage.RenderTarget, targetFormat, Pool.Default)
                                ' The texture is stored only after its constructor returns. A
                                ' constructor that throws leaves ParameterValue as it was and goes
                                ' to the Catch below.
                                param.ParameterValue = s
                                param.Automatic = False
                            Else
                                ' No texture is made when the card rejects the format for
                                ' render-target use, and the parameter keeps no value.
                                ErrorMessage &= vbCrLf & "Could not create Render Target Texture with format: " & targetFormat.ToString() & vbCrLf & "This Texture format is not supported by the current Graphic card for the specified Usage"
                            End If
                        Catch ex As Exception
                            ' A thrown exception clears Automatic and appends a shorter message
                            ' without the support note. The parameter keeps type D3DTEXTURE.
                            param.Automatic = False
                            ErrorMessage &= vbCrLf & "Could not create Render Target Texture with format: " & targetFormat.ToString() & vbCrLf
                            Debugger.Log(1, "Effect Parameter creation Loading", "Could not create Render Target Texture with format: " & targetFormat.ToString())
                        End Try
                    End If
                Else
                    ' Texture semantics other than the two targets and the pixel size load
                    ' textures named in annotations. When none loads, they may generate one from a
                    ' function annotation.
                    For i As Integer = 0 To desc.Annotations - 1
                        Dim ah As EffectHandle = FX.GetAnnotation(param.Handle, i)
                        Dim d As ParameterDescription = FX.GetParameterDescription(ah)
                        Dim a As New Annotation
                        FillAnnotation(a, d, FX.GetAnnotation(param.Handle, i))
                        ' ResourceType ID 2 selects a cube texture, and 3 or 4 a volume texture. A
                        ' later annotation overrides an earlier one, and any other ID leaves
                        ' ParameterType unchanged. The type must be settled here, because the next
                        ' loop picks the loader from it.
                        If a.AnnotType = AnnotationType.LoadTextureResource Then
                            If a.AnnotValueType = AnnotationValueType.ResourceType Then
                                If a.AnnotValueID = 2 Then
                                    param.ParameterType = EffectParameterType.TextureCube
                                ElseIf a.AnnotValueID = 3 Or a.AnnotValueID = 4 Then
                                    param.ParameterType = EffectParameterType.Texture3D
                                End If
                            End If
                        End If
                        param.Annotat.Add(a)
                    Next
                    ' param.Annotat is read with the same index i used for the effect's
                    ' annotations. This holds only while the list contains exactly this
                    ' parameter's annotations from index 0, in the order the loop above added
                    ' them.
                    For i As Integer = 0 To desc.Annotations - 1
                        If param.Annotat(i).AnnotType <> AnnotationType.UIAnnotations Then
                            ' Each resource annotation is loaded in turn, so with several of them
                            ' the last one that loads replaces any earlier value.
                            If param.Annotat(i).AnnotType = AnnotationType.LoadTextureResource Then
                                ' The loader is chosen from ParameterType as the first pass left
                                ' it. Any type other than Texture3D and TextureCube, including one
                                ' set before this call, takes the 2D texture path at the end.
                                If param.ParameterType = EffectParameterType.Texture3D Then
                                    Dim a As Annotation = param.Annotat(i)
                                    ' The VolumeTexture is constructed outside the Try, so an
                                    ' exception from its constructor leaves this method. Only
                                    ' Create failures lead to the retry.
                                    Dim vt As New VolumeTexture(CStr(a.Value), "")
                                    Try
                                        ' A Create that returns without throwing counts as
                                        ' success: the wrapper is stored and Automatic is set. A
                                        ' later resource annotation can replace it.
                                        vt.Create()
                                        param.ParameterValue = vt
                                        param.Automatic = True
                                    Catch ex As Exception
                                        ' A failed load is retried once relative to the effect
                                        ' file's folder. Without FilePath1 there is no retry, and
                                        ' ParameterValue keeps any value it already had.
                                        If FilePath1 <> "" Then
                                            Try
                                                ' GetDirectoryName drops the file name. For a bare
                                                ' FilePath1 such as "water.fx" it returns an empty
                                                ' string, so the retry path becomes "\maps\w.dds",
                                                ' which is rooted at the current drive.
                                                Dim p As String = Path.GetDirectoryName(FilePath1)
                                                a = param.Annotat(i)
                                                ' A leading backslash avoids a doubled separator:
                                                ' with FilePath1 "fx\water.fx", both "maps\w.dds"
                                                ' and "\maps\w.dds" become "fx\maps\w.dds".
                                                If CStr(a.Value).StartsWith("\") Then
                                                    ' The value is read again from param.Annotat(i) here
                                                    ' rather than from a. Both name the same annotation,
                                                    ' because a was reassigned just above.
                                                    p &= CStr(param.Annotat(i).Value)
                                                Else
                                                    p &= "\" & CStr(a.Value)
                                                End If
                                                ' The retry reuses the same VolumeTexture object. It
                                                ' changes only FilePath and then calls Create a
                                                ' second time.
                                                vt.FilePath = p
                                                vt.Create()
                                                param.ParameterValue = vt
                                                param.Automatic = True
                                            Catch ex2 As Exception
                                                ' A failed retry is swallowed without a message. The
                                                ' procedural path below may still fill the
                                                ' parameter.
                                                vt = Nothing
                                            End Try
                                        Else
                                            ' Setting the local to Nothing drops only this
                                            ' method's reference. ParameterValue is not touched,
                                            ' so a value stored from an earlier resource
                                            ' annotation survives a later failure.
                                            vt = Nothing
                                        End If
                                    End Try
                                ElseIf param.ParameterType = EffectParameterType.TextureCube Then
                                    ' Cube maps are loaded from the annotation's text alone. The
                                    ' constructor takes only the path, so no size annotation
                                    ' reaches a cube loaded from a file in this branch.
                                    Dim a As Annotation = param.Annotat(i)
                                    ' As for volumes, the CubeTexture is made before the Try, so
                                    ' only a Create failure is retried.
                                    Dim vt As New CubeTexture(CStr(a.Value))
                                    Try
                                        ' A cube Create that succeeds replaces any value stored
                                        ' from an earlier resource annotation of this parameter.
                                        vt.Create()
                                        param.ParameterValue = vt
                                        param.Automatic = True
                                    Catch ex As Exception
                                        If FilePath1 <> "" Then
                                            Try
                                                ' The cube retry builds its effect-relative path the
                                                ' same way as the volume retry: the effect's folder,
                                                ' a single backslash, then the annotation text.
                                                Dim p As String = Path.GetDirectoryName(FilePath1)
                                                a = param.Annotat(i)
                                                If CStr(a.Value).StartsWith("\") Then
                                                    p &= CStr(param.Annotat(i).Value)
                                                Else
                                                    p &= "\" & CStr(a.Value)
                                                End If
                                                vt.FilePath = p
                                                vt.Create()
                                                param.ParameterValue = vt
                                                param.Automatic = True
                                            Catch ex2 As Exception
                                                vt = Nothing
                                            End Try
                                        Else
                                            vt = Nothing
                                        End If
                                    End Try
                                Else
                                    ' The Case Else loader passes the annotation width and height
                                    ' in its second and third arguments; this call passes 0 in
                                    ' those positions. So no size annotation affects a 2D texture
                                    ' loaded from a file here.
                                    Dim a As Annotation = param.Annotat(i)
                                    ' The Texture object is made before the Try, so an exception
                                    ' from CreateNewTexture leaves the method. Only a Create
                                    ' failure is retried from the effect folder.
                                    Dim nt As Texture = Texture.CreateNewTexture(CStr(a.Value), 0, 0, 0, Usage.None, Pool.Managed, Format.Unknown, Filter.Linear, "Unknamed")
                                    Try
                                        nt.Create()
                                        param.ParameterValue = nt
                                        param.Automatic = True
                                    Catch ex As Exception
                                        If FilePath1 <> "" Then
                                            Try
                                                Dim p As String = Path.GetDirectoryName(FilePath1)
                                                a = param.Annotat(i)
                                                If CStr(a.Value).StartsWith("\") Then
                                                    p &= CStr(param.Annotat(i).Value)
                                                Else
                                                    p &= "\" & CStr(a.Value)
                                                End If
                                                ' The retry points the same Texture object at the
                                                ' effect-relative path. A failure there is swallowed
                                                ' like the volume and cube retries, and the method
                                                ' carries on to the procedural path.
                                                nt.FilePath = p
                                                nt.Create()
                                                param.ParameterValue = nt
                                                param.Automatic = True
                                            Catch ex2 As Exception
                                                nt = Nothing
                                            End Try
                                        Else
                                            nt = Nothing
                                        End If
                                    End Try
                                End If
                            End If
                        End If
                    Next
                    ' Any ParameterValue set by the loads above ends the method here. The size,
                    ' format and function annotations below only matter when no file could be
                    ' loaded.
                    If Not param.ParameterValue Is Nothing Then Exit Sub
                    ' ts is declared outside the source branches so that each Finally can dispose
                    ' it once a shader has been made.
                    Dim ts As TextureShader = Nothing
                    ' With no size annotations, the generated texture is 256 x 256 with depth 0,
                    ' in A8R8G8B8.
                    Dim width As Single = 256
                    Dim height As Single = 256
                    ' funcn stays empty unless a "function" or "functionname" annotation is
                    ' present. An empty funcn skips generation entirely.
                    Dim funcn As String = ""
                    Dim textureFormat As Format = Format.A8R8G8B8
                    Dim depth As Single = 0
                    ' colored defaults to False. color1 and color2 then have no effect on the
                    ' generators unless a Boolean "colored" annotation is true.
                    Dim colored As Boolean = False
                    Dim color1 As System.Drawing.Color = Color.Empty
                    Dim color2 As System.Drawing.Color = Color.Empty
                    ' Annotations apply in order, and a later one overwrites an earlier one. For
                    ' example, a "dimensions" after "width" replaces it, and a single-number
                    ' "dimensions" also sets the height to 1.
                    For i As Integer = 0 To param.Annotat.Count - 1
                        Dim a As Annotation = param.Annotat(i)
                        If a.Name.ToLower = "width" Then
                            If a.ValueType = EffectParameterType.String Then
                                ' Single.TryParse reads decimal marks and digit grouping in the
                                ' current culture. A failed parse restores 256 for width and
                                ' height, and 0 for depth.
                                If Not Single.TryParse(CStr(a.Value), width) Then width = 256
                            ElseIf a.ValueType = EffectParameterType.Single Or a.ValueType = EffectParameterType.Integer Then
                                width = CSng(a.Value)
                            End If
                        End If
                        ' "colored" is read only from a Boolean annotation; any other value type
                        ' leaves it False.
                        If a.Name.ToLower = "colored" Then
                            If a.valtype = EffectParameterType.Boolean Then
                                colored = CBool(a.Value)
                            End If
                        End If
                        ' Color.Empty marks a colour as not given. A colour taken from an
                        ' annotation never equals Color.Empty, not even fully transparent black,
                        ' because Color equality also compares how the colour was made. Only a
                        ' missing annotation, or one of an unsupported type, keeps the generator's
                        ' own colour.
                        If a.Name.ToLower = "color1" Then
                            If a.ValueType = EffectParameterType.Vector4 Then
                                ' A Vector4 colour is read as red, green, blue and alpha from X,
                                ' Y, Z and W. (1, 0, 0, 1) gives opaque red, &HFFFF0000, and (0,
                                ' 0, 1, 0.5) gives blue at about half opacity.
                                Dim v As Vector4 = CType(a.Value, Vector4)
                                ' Vector components are taken as 0 to 1 floats and packed by
                                ' ColorValue.ToArgb.
                                Dim V2 As New ColorValue(v.X, v.Y, v.Z, v.W)
                                color1 = Color.FromArgb(V2.ToArgb)
                            ElseIf a.ValueType = EffectParameterType.Vector3 Then
                                Dim v As Vector3 = CType(a.Value, Vector3)
                                ' With three components, blue comes from Z. The alpha is whatever
                                ' the three-argument ColorValue constructor supplies.
                                Dim V2 As New ColorValue(v.X, v.Y, v.Z)
                                color1 = Color.FromArgb(V2.ToArgb)
                            ElseIf a.ValueType = EffectParameterType.D3DVECTOR4 Then
                                ' Managed DirectX vectors are converted exactly like the project's
                                ' own vector types; only the cast to the vector differs.
                                Dim v As Microsoft.DirectX.Vector4 = CType(a.Value, Microsoft.DirectX.Vector4)
                                Dim V2 As New ColorValue(v.X, v.Y, v.Z, v.W)
                                color1 = Color.FromArgb(V2.ToArgb)
                            ElseIf a.ValueType = EffectParameterType.D3DVECTOR3 Then
                                Dim v As Microsoft.DirectX.Vector3 = CType(a.Value, Microsoft.DirectX.Vector3)
                                Dim V2 As New ColorValue(v.X, v.Y, v.Z)
                                color1 = Color.FromArgb(V2.ToArgb)
                            ElseIf a.ValueType = EffectParameterType.Integer Then
                                ' An Integer is read as packed ARGB, so &HFF00FF00 is opaque
                                ' green.
                                color1 = Color.FromArgb(CInt(a.Value))
                            End If
                        End If
                        If a.Name.ToLower = "color2" Then
                            If a.ValueType = EffectParameterType.Vector4 Then
                                ' color2 follows exactly the same rules as color1. The two may be
                                ' given in different forms, for example color1 as a Vector4 and
                                ' color2 as a packed ARGB Integer.
                                Dim v As Vector4 = CType(a.Value, Vector4)
                                Dim V2 As New ColorValue(v.X, v.Y, v.Z, v.W)
                                color2 = Color.FromArgb(V2.ToArgb)
                            ElseIf a.ValueType = EffectParameterType.Vector3 Then
                                Dim v As Vector3 = CType(a.Value, Vector3)
                                Dim V2 As New ColorValue(v.X, v.Y, v.Z)
                                color2 = Color.FromArgb(V2.ToArgb)
                            ElseIf a.ValueType = EffectParameterType.D3DVECTOR4 Then
                                Dim v As Microsoft.DirectX.Vector4 = CType(a.Value, Microsoft.DirectX.Vector4)
                                Dim V2 As New ColorValue(v.X, v.Y, v.Z, v.W)
                                color2 = Color.FromArgb(V2.ToArgb)
                            ElseIf a.ValueType = EffectParameterType.D3DVECTOR3 Then
                                Dim v As Microsoft.DirectX.Vector3 = CType(a.Value, Microsoft.DirectX.Vector3)
                                Dim V2 As New ColorValue(v.X, v.Y, v.Z)
                                color2 = Color.FromArgb(V2.ToArgb)
                            ElseIf a.ValueType = EffectParameterType.Integer Then
                                color2 = Color.FromArgb(CInt(a.Value))
                            End If
                        End If
                        ' Names and values are paired as for the depth target. An unmatched name
                        ' keeps A8R8G8B8.
                        If a.Name.ToLower = "format" Then
                            Dim vn() As String = System.Enum.GetNames(GetType(Format))
                            Dim v As Integer() = CType(System.Enum.GetValues(GetType(Format)), Integer())
                            For z As Integer = 0 To vn.Length - 1
                                Dim s As String = vn(z).ToLower
                                If s = CStr(a.Value).ToLower Then textureFormat = CType(v(z), Format) : Exit For
                            Next
                        End If
                        If a.Name.ToLower = "height" Then
                            If a.ValueType = EffectParameterType.String Then
                                ' Height parses like width in the current culture. In a culture
                                ' that groups thousands with commas, "1,024" gives 1024, and "abc"
                                ' restores 256.
                                If Not Single.TryParse(CStr(a.Value), height) Then height = 256
                            ElseIf a.ValueType = EffectParameterType.Single Or a.ValueType = EffectParameterType.Integer Then
                                height = CSng(a.Value)
                            End If
                        End If
                        If a.Name.ToLower = "depth" Then
                            If a.ValueType = EffectParameterType.String Then
                                If Not Single.TryParse(CStr(a.Value), depth) Then depth = 0
                            ElseIf a.ValueType = EffectParameterType.Single Or a.ValueType = EffectParameterType.Integer Then
                                depth = CSng(a.Value)
                            End If
                        End If
                        ' Either annotation name sets the function, and the later one wins. A
                        ' value starting with "nimbusfunction", in any case and after leading
                        ' spaces, selects a built-in generator. Any other value names a function
                        ' in the effect source.
                        If a.Name.ToLower = "function" Or a.Name.ToLower = "functionname" Then
                            funcn = CType(a.Value, String)
                        End If
                        ' Only two- and three-element arrays are used; other lengths are ignored.
                        ' Three components, whether from an array or a vector, also set depth.
                        If a.Name.ToLower = "dimensions" Then
                            ' A three-element integer array such as {64, 64, 16} gives a 64 x 64 x
                            ' 16 volume size. For a 2D or cube parameter the depth is just not
                            ' used, since neither of their creation calls takes one.
                            If a.ValueType = EffectParameterType.ArrayInt Then
                                Dim s() As Integer = CType(a.Value, Integer())
                                If s.Length = 2 Then
                                    width = s(0) : height = s(1)
                                ElseIf s.Length = 3 Then
                                    width = s(0) : height = s(1) : depth = s(2)
                                End If
                            ElseIf a.ValueType = EffectParameterType.ArraySingle Then
                                Dim s() As Single = CType(a.Value, Single())
                                If s.Length = 2 Then
                                    width = s(0) : height = s(1)
                                ElseIf s.Length = 3 Then
                                    width = s(0) : height = s(1) : depth = s(2)
                                End If
                            ElseIf a.ValueType = EffectParameterType.D3DVECTOR2 Then
                                Dim s As Vector2 = CType(CType(a.Value, Microsoft.DirectX.Vector2), Vector2)
                                width = s.X : height = s.Y
                            ElseIf a.ValueType = EffectParameterType.Single Then
                                Dim s As Single = CSng(a.Value)
                                ' A lone number, Single or Integer, makes a strip one texel high:
                                ' 512 gives 512 x 1. It overrides any earlier "height" annotation.
                                width = s : height = 1
                            ElseIf a.ValueType = EffectParameterType.Integer Then
                                Dim s As Integer = CInt(a.Value)
                                width = s : height = 1
                            ElseIf a.ValueType = EffectParameterType.Vector2 Then
                                Dim s As Vector2 = CType(a.Value, Vector2)
                                width = s.X : height = s.Y
                            ElseIf a.ValueType = EffectParameterType.Vector3 Then
                                Dim s As Vector3 = CType(a.Value, Vector3)
                                ' A vector's Z sets the depth here, unlike in the two
                                ' render-target branches, which ignore it.
                                width = s.X : height = s.Y : depth = s.Z
                            ElseIf a.ValueType = EffectParameterType.D3DVECTOR3 Then
                                Dim s As Microsoft.DirectX.Vector3 = CType(a.Value, Microsoft.DirectX.Vector3)
                                width = s.X : height = s.Y : depth = s.Z
                            End If
                        End If
                    Next
                    ' Nothing is generated unless automatic building is on and a function was
                    ' named. Otherwise the parameter stays without a value.
                    If BuildAutomaticAnnotations1 = True Then
                        ' Generation runs only when no file was loaded and a function was named.
                        ' An empty funcn leaves the parameter without a value and appends no
                        ' message.
                        If funcn <> "" Then
                            ' The prefix test ignores leading spaces and case. "
                            ' NimbusFunction:noise" takes the built-in generator path further
                            ' down, while plain "noise" is treated as the name of a function in
                            ' the effect source.
                            If Not LTrim(funcn).ToLower.StartsWith("nimbusfunction") Then
                                ' The texture shader is compiled from the first available of
                                ' Compiled, FilePath1, streambackup and stringbackup. A later
                                ' source is not tried when an earlier one fails.
                                If Not Compiled Is Nothing Then
                                    ' The stream may already have been read to its end when the
                                    ' effect was made, so it is rewound before it is compiled
                                    ' again.
                                    Compiled.Position = 0
                                    ' The compiler is created from the stream before the Try. If
                                    ' FromStream throws, the method is left with nothing yet to
                                    ' dispose.
                                    Dim vmc As EffectCompiler = EffectCompiler.FromStream(Compiled, Nothing, ShaderFlags.Debug)
                                    ' evmc starts as Nothing so that the Finally can tell whether
                                    ' compilation produced a stream to release.
                                    Dim evmc As GraphicsStream = Nothing
                                    Try
                                    ' In this source GetFunction runs inside the Try, so the
                                    ' compiler is disposed even when the function lookup throws.
                                    Dim vsf As EffectHandle = vmc.GetFunction(funcn)
                                    ' tx_1_0 is the D3DX texture-shader profile. The compiled
                                    ' function is evaluated for each texel by
                                    ' TextureLoader.FillTexture. No Catch handles this, so any
                                    ' exception from compiling or filling leaves the method.
                                    evmc = vmc.CompileShader(vsf, "tx_1_0", ShaderFlags.Debug)
                                    ' The TextureShader is built from the compiled stream before
                                    ' any FillTexture call. The Finally disposes it only after
                                    ' every fill in this block has returned.
                                    ts = New TextureShader(evmc)
                                    If param.ParameterType = EffectParameterType.Texture Or param.ParameterType = EffectParameterType.D3DTEXTURE Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        ' An unsupported format is reported and replaced by
                                        ' A8R8G8B8, so the texture is still made.
                                        If CoreTextureCaps.IsTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        ' The texture is created with one level, Usage.None and
                                        ' Pool.Managed. A managed texture keeps a system-memory
                                        ' copy and survives a device reset, unlike the
                                        ' Pool.Default targets made above.
                                        Dim tex As Texture = Texture.InitializeEmptyTexture(textureFormat, width, height, 1, Usage.None, Pool.Managed, "Unknamed")
                                        ' FillTexture runs the texture shader over the whole
                                        ' texture. It is given the texture's D3DTexture member,
                                        ' not the wrapper itself.
                                        TextureLoader.FillTexture(tex.D3DTexture, ts)
                                        param.ParameterValue = tex
                                    ElseIf param.ParameterType = EffectParameterType.Texture3D Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsVolumeTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Volume Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        ' A volume gets a depth other than 0 only from a "depth"
                                        ' annotation or a three-part "dimensions" annotation.
                                        Dim vt As New VolumeTexture(width, height, depth, 1, Usage.None, textureFormat, Pool.Managed, "")
                                        ' The fill targets vt.Texture1. Created1 is then set by
                                        ' hand, since the wrapper's Create is not called on this
                                        ' path.
                                        TextureLoader.FillTexture(vt.Texture1, ts)
                                        vt.Created1 = True
                                        param.ParameterValue = vt
                                    ElseIf param.ParameterType = EffectParameterType.TextureCube Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsCubeTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Cube Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        Dim cbt As New CubeTexture
                                        ' A cube texture takes its edge length from width alone,
                                        ' so a 256 x 128 request gives 256-texel faces.
                                        cbt.Texture1 = New Microsoft.DirectX.Direct3D.CubeTexture(StrongInternals.CoreReference.DeviceVar, width, 1, Usage.None, textureFormat, Pool.Managed)
                                        ' The cube is filled the same way as the 2D texture,
                                        ' through TextureLoader.FillTexture, on the Direct3D cube
                                        ' texture built on the line above.
                                        TextureLoader.FillTexture(cbt.Texture1, ts)
                                        cbt.Created1 = True
                                        param.ParameterValue = cbt
                                    End If
                                    ' Automatic is set for any ParameterType here, including one
                                    ' that matched none of the three kinds and received no value.
                                    param.Automatic = True
                                    Finally
                                    ' The compiler, the compiled code and the shader are released
                                    ' when this block ends, whether or not the texture was filled;
                                    ' the texture keeps the result.
                                    vmc.Dispose()
                                    If Not evmc Is Nothing Then evmc.Dispose()
                                    If Not ts Is Nothing Then ts.Dispose()
                                    End Try
                                ElseIf FilePath1 <> "" Then
                                    ' The effect file is compiled again from disk, so the function
                                    ' must exist in that file.
                                    Dim VmCo As EffectCompiler = EffectCompiler.FromFile(FilePath1, Nothing, ShaderFlags.Debug)
                                    Dim vsf As EffectHandle = VmCo.GetFunction(funcn)
                                    Dim err As String = ""
                                    Dim evmc As GraphicsStream = Nothing
                                    Try
                                    evmc = VmCo.CompileShader(vsf, "tx_1_0", ShaderFlags.Debug, err)
                                    ' The compiled stream becomes a TextureShader exactly as in
                                    ' the Compiled source. Only where the effect text comes from
                                    ' differs.
                                    ts = New TextureShader(evmc)
                                    If param.ParameterType = EffectParameterType.Texture Or param.ParameterType = EffectParameterType.Texture Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        ' The generated 2D texture uses the size annotations and
                                        ' the format that survived the support check above.
                                        Dim tex As Texture = Texture.InitializeEmptyTexture(textureFormat, width, height, 1, Usage.None, Pool.Managed, "Unknamed")
                                        TextureLoader.FillTexture(tex.D3DTexture, ts)
                                        param.ParameterValue = tex
                                    ElseIf param.ParameterType = EffectParameterType.Texture3D Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsVolumeTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Volume Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        ' The volume gets its depth from a "depth" or three-part
                                        ' "dimensions" annotation. Width, height and depth are
                                        ' passed as Singles.
                                        Dim vt As New VolumeTexture(width, height, depth, 1, Usage.None, textureFormat, Pool.Managed, "")
                                        TextureLoader.FillTexture(vt.Texture1, ts)
                                        vt.Created1 = True
                                        param.ParameterValue = vt
                                    ElseIf param.ParameterType = EffectParameterType.TextureCube Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsCubeTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Cube Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        Dim cbt As New CubeTexture
                                        ' The cube again takes width as its edge length and
                                        ' requests one level.
                                        cbt.Texture1 = New Microsoft.DirectX.Direct3D.CubeTexture(StrongInternals.CoreReference.DeviceVar, width, 1, Usage.None, textureFormat, Pool.Managed)
                                        TextureLoader.FillTexture(cbt.Texture1, ts)
                                        cbt.Created1 = True
                                        param.ParameterValue = cbt
                                    End If
                                    ' Automatic is set inside the Try after the type tests, so it
                                    ' stays unchanged when compilation or filling throws before
                                    ' this point.
                                    param.Automatic = True
                                    Finally
                                    VmCo.Dispose()
                                    If Not evmc Is Nothing Then evmc.Dispose()
                                    If Not ts Is Nothing Then ts.Dispose()
                                    End Try
                                ElseIf Not streambackup Is Nothing Then
                                    ' Rewound for the same reason as Compiled above.
                                    streambackup.Position = 0
                                    ' streambackup is compiled only when Compiled is Nothing and
                                    ' FilePath1 is empty.
                                    Dim vmc As EffectCompiler = EffectCompiler.FromStream(streambackup, Nothing, ShaderFlags.Debug)
                                    Dim vsf As EffectHandle = vmc.GetFunction(funcn)
                                    Dim evmc As GraphicsStream = Nothing
                                    Try
                                    evmc = vmc.CompileShader(vsf, "tx_1_0", ShaderFlags.Debug)
                                    ts = New TextureShader(evmc)
                                    If param.ParameterType = EffectParameterType.Texture Or param.ParameterType = EffectParameterType.Texture Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        Dim tex As Texture = Texture.InitializeEmptyTexture(textureFormat, width, height, 1, Usage.None, Pool.Managed, "Unknamed")
                                        TextureLoader.FillTexture(tex.D3DTexture, ts)
                                        param.ParameterValue = tex
                                    ElseIf param.ParameterType = EffectParameterType.Texture3D Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsVolumeTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Volume Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        Dim vt As New VolumeTexture(width, height, depth, 1, Usage.None, textureFormat, Pool.Managed, "")
                                        TextureLoader.FillTexture(vt.Texture1, ts)
                                        vt.Created1 = True
                                        param.ParameterValue = vt
                                    ElseIf param.ParameterType = EffectParameterType.TextureCube Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsCubeTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Cube Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        Dim cbt As New CubeTexture
                                        cbt.Texture1 = New Microsoft.DirectX.Direct3D.CubeTexture(StrongInternals.CoreReference.DeviceVar, width, 1, Usage.None, textureFormat, Pool.Managed)
                                        TextureLoader.FillTexture(cbt.Texture1, ts)
                                        cbt.Created1 = True
                                        param.ParameterValue = cbt
                                    End If
                                    param.Automatic = True
                                    Finally
                                    vmc.Dispose()
                                    If Not evmc Is Nothing Then evmc.Dispose()
                                    If Not ts Is Nothing Then ts.Dispose()
                                    End Try
                                Else
                                    ' With no source available, the function annotation is ignored
                                    ' and no message is appended.
                                    If Not stringbackup Is Nothing Then
                                        If stringbackup <> "" Then
                                            ' The stored effect text is compiled again from the
                                            ' string with debug flags, as for the other three
                                            ' sources.
                                            Dim VmCo As EffectCompiler = EffectCompiler.FromString(stringbackup, Nothing, ShaderFlags.Debug)
                                            Dim vsf As EffectHandle = VmCo.GetFunction(funcn)
                                            Dim evmc As GraphicsStream = Nothing
                                            Try
                                            evmc = VmCo.CompileShader(vsf, "tx_1_0", ShaderFlags.Debug)
                                            ts = New TextureShader(evmc)
                                            If param.ParameterType = EffectParameterType.Texture Or param.ParameterType = EffectParameterType.Texture Then
                                                Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                                Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                                If CoreTextureCaps.IsTextureFormatSupported(textureFormat) = False Then
                                                    ErrorMessage &= vbCrLf & param.Name & " Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                                    textureFormat = Format.A8R8G8B8
                                                End If
                                                Dim tex As Texture = Texture.InitializeEmptyTexture(textureFormat, width, height, 1, Usage.None, Pool.Managed, "Unknamed")
                                                TextureLoader.FillTexture(tex.D3DTexture, ts)
                                                param.ParameterValue = tex
                                            ElseIf param.ParameterType = EffectParameterType.Texture3D Then
                                                Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                                Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                                If CoreTextureCaps.IsVolumeTextureFormatSupported(textureFormat) = False Then
                                                    ErrorMessage &= vbCrLf & param.Name & " Volume Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                                    textureFormat = Format.A8R8G8B8
                                                End If
                                                Dim vt As New VolumeTexture(width, height, depth, 1, Usage.None, textureFormat, Pool.Managed, "")
                                                TextureLoader.FillTexture(vt.Texture1, ts)
                                                vt.Created1 = True
                                                param.ParameterValue = vt
                                            ElseIf param.ParameterType = EffectParameterType.TextureCube Then
                                                Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                                Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                                If CoreTextureCaps.IsCubeTextureFormatSupported(textureFormat) = False Then
                                                    ErrorMessage &= vbCrLf & param.Name & " Cube Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                                    textureFormat = Format.A8R8G8B8
                                                End If
                                                Dim cbt As New CubeTexture
                                                cbt.Texture1 = New Microsoft.DirectX.Direct3D.CubeTexture(StrongInternals.CoreReference.DeviceVar, width, 1, Usage.None, textureFormat, Pool.Managed)
                                                TextureLoader.FillTexture(cbt.Texture1, ts)
                                                cbt.Created1 = True
                                                param.ParameterValue = cbt
                                            End If
                                            ' As for the other sources, Automatic is set only when
                                            ' the Try body reaches this line.
                                            param.Automatic = True
                                            Finally
                                            VmCo.Dispose()
                                            If Not evmc Is Nothing Then evmc.Dispose()
                                            If Not ts Is Nothing Then ts.Dispose()
                                            End Try
                                        End If
                                    End If
                                End If
                            ElseIf (param.ParameterType = EffectParameterType.Texture Or param.ParameterType = EffectParameterType.Texture Or param.ParameterType = EffectParameterType.D3DTEXTURE) Then
                                ' A "nimbusfunction:<name>" value makes a 2D texture for Texture
                                ' or D3DTEXTURE parameters and a volume for Texture3D or
                                ' D3DVOLUMENTEXTURE parameters. A cube parameter matches neither
                                ' and gets no generated value.
                                Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                If CoreTextureCaps.IsTextureFormatSupported(textureFormat) = False Then
                                    ErrorMessage &= vbCrLf & param.Name & " Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                    textureFormat = Format.A8R8G8B8
                                End If
                                ' The prefix is removed from the same trimmed, lower-cased text
                                ' tested above, so the Remove length always fits. For example, "
                                ' NimbusFunction : TilableNoise " becomes " : tilablenoise ", then
                                ' "  tilablenoise " once the first colon is removed, then
                                ' "tilablenoise".
                                Dim f As String = LTrim(funcn).ToLower.Remove(0, "nimbusfunction".Length)
                                ' A value with no colon ends the method without a texture. A name
                                ' other than the five below also leaves no value. In both cases
                                ' the format message may already have been appended.
                                If f.Contains(":") = False Then Exit Sub
                                ' Only the first colon is removed, wherever it is.
                                ' "nimbusfunctionnoise:" becomes "noise:" and then "noise", which
                                ' matches. "nimbusfunction:noise:2" becomes ":noise:2" and then
                                ' "noise:2", which matches nothing.
                                f = f.Remove(f.IndexOf(":"), 1)
                                ' LTrim and RTrim remove spaces only, not tabs. A tab between the
                                ' colon and the name leaves the text unmatched.
                                f = LTrim(RTrim(f))
                                ' Names are compared exactly after lower-casing: noise,
                                ' tilablenoise, turbulence, tilableturbulence and solidcolor. A
                                ' spelling such as "tileablenoise" matches none of them.
                                If f = "noise" Then
                                    ' Each kind gets a fresh TextureGenerator set up with the
                                    ' annotation width and height, the checked format and the
                                    ' colouring options, so no settings carry over between
                                    ' parameters.
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    ' Noise is generated uncoloured unless "colored" is true.
                                    ' Color1 and Color2 are set only when given. All 2D generators
                                    ' use a left-to-right gradient.
                                    tg.GenerateColoredNoise = False
                                    tg.TextureFormat = textureFormat
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    ' GenerateTexture receives the noise kind and a left-to-right
                                    ' gradient. The returned Texture wrapper becomes the parameter
                                    ' value.
                                    Dim tx As Texture = tg.GenerateTexture(TextureGeneratorAttributes.Noise, GradientDirection.Left_Right)
                                    ' Automatic and ParameterValue are both set only after
                                    ' GenerateTexture returns. An exception from the generator
                                    ' leaves the method with neither changed.
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                ElseIf f = "tilablenoise" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.GenerateColoredNoise = False
                                    tg.TextureFormat = textureFormat
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    ' Tilable noise differs from plain noise only in the attribute
                                    ' passed. Size, format and colours are set in the same way.
                                    Dim tx As Texture = tg.GenerateTexture(TextureGeneratorAttributes.TilableNoise, GradientDirection.Left_Right)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                ElseIf f = "turbulence" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.TextureFormat = textureFormat
                                    tg.GenerateColoredNoise = False
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    ' Turbulence uses the same size, format and colour settings as
                                    ' the noise kinds; only the generator attribute changes.
                                    Dim tx As Texture = tg.GenerateTexture(TextureGeneratorAttributes.Turbulence, GradientDirection.Left_Right)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                ElseIf f = "tilableturbulence" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.TextureFormat = textureFormat
                                    tg.GenerateColoredNoise = False
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    Dim tx As Texture = tg.GenerateTexture(TextureGeneratorAttributes.TilableTurbulence, GradientDirection.Left_Right)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                ElseIf f = "solidcolor" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.GenerateColoredNoise = False
                                    tg.TextureFormat = textureFormat
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    ' Solid colour also goes through GenerateTexture with a
                                    ' gradient direction and the colouring options. With colored
                                    ' False, no annotation colour reaches the generator.
                                    Dim tx As Texture = tg.GenerateTexture(TextureGeneratorAttributes.SolidColor, GradientDirection.Left_Right)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                End If
                            ElseIf (param.ParameterType = EffectParameterType.Texture3D Or param.ParameterType = EffectParameterType.D3DVOLUMENTEXTURE) Then
                                ' The volume generators follow the same name rules as the 2D ones
                                ' but check volume format support.
                                Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                ' The volume path checks IsVolumeTextureFormatSupported, so a
                                ' format the card accepts for 2D textures can still be reported
                                ' and replaced here.
                                Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                If CoreTextureCaps.IsVolumeTextureFormatSupported(textureFormat) = False Then
                                    ErrorMessage &= vbCrLf & param.Name & " Volume Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                    textureFormat = Format.A8R8G8B8
                                End If
                                ' The name is parsed from funcn exactly as for 2D textures. A
                                ' value without a colon also ends the method here.
                                Dim f As String = LTrim(funcn).ToLower.Remove(0, "nimbusfunction".Length)
                                If f.Contains(":") = False Then Exit Sub
                                f = f.Remove(f.IndexOf(":"), 1)
                                f = LTrim(RTrim(f))
                                If f = "noise" Then
                                    Dim tg As New TextureGenerator
                                    ' Width, height and depth come straight from the Single
                                    ' annotation values. With no depth annotation the generator
                                    ' receives 0.
                                    tg.Width = width
                                    tg.Height = height
                                    ' Volume generators also take depth, and write VolumeFormat
                                    ' instead of TextureFormat.
                                    tg.Depth = depth
                                    tg.VolumeFormat = textureFormat
                                    tg.GenerateColoredNoise = False
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    ' GenerateVolume takes only the generator attribute, with no
                                    ' gradient direction, and returns a VolumeTexture wrapper.
                                    Dim tx As VolumeTexture = tg.GenerateVolume(TextureGeneratorAttributes.Noise)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                ElseIf f = "tilablenoise" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.Depth = depth
                                    tg.VolumeFormat = textureFormat
                                    tg.GenerateColoredNoise = False
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    Dim tx As VolumeTexture = tg.GenerateVolume(TextureGeneratorAttributes.TilableNoise)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                ElseIf f = "turbulence" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.Depth = depth
                                    tg.GenerateColoredNoise = False
                                    tg.VolumeFormat = textureFormat
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    ' Volume turbulence, like the other volume kinds, stores its
                                    ' result with Automatic set.
                                    Dim tx As VolumeTexture = tg.GenerateVolume(TextureGeneratorAttributes.Turbulence)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                ElseIf f = "tilableturbulence" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.Depth = depth
                                    tg.VolumeFormat = textureFormat
                                    tg.GenerateColoredNoise = False
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    Dim tx As VolumeTexture = tg.GenerateVolume(TextureGeneratorAttributes.TilableTurbulence)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                ElseIf f = "solidcolor" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.Depth = depth
                                    tg.VolumeFormat = textureFormat
                                    tg.GenerateColoredNoise = False
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    ' A solid-colour volume uses the same depth and colour
                                    ' handling as the noise volumes.
                                    Dim tx As VolumeTexture = tg.GenerateVolume(TextureGeneratorAttributes.SolidColor)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                End If
                            End If
                        End If
                    End If
                End If
            ' Here ParameterType, not the semantic, decides whether a texture is loaded or
            ' generated. A Time or None parameter whose ParameterType falls in the tested range
            ' also gets a texture.
            Case Else
                ' Time parameters are not automatic, Transformation parameters may bind to a
                ' light, and None parameters are automatic. Every type here then passes through
                ' the shared annotation loop below.
                If param.SemanticType = ParameterSemanticType.Time Then
                    ' Beyond clearing Automatic, nothing here is specific to Time parameters.
                    ' Their annotations are stored by the shared loop below.
                    param.Automatic = False
                ElseIf param.SemanticType = ParameterSemanticType.Transformation Then
                    ' Transformation parameters are not automatic here, whether or not a light
                    ' binding is found.
                    param.Automatic = False
                    For i As Integer = 0 To desc.Annotations - 1
                        Dim h As EffectHandle = FX.GetAnnotation(param.Handle, i)
                        Dim d As ParameterDescription = FX.GetParameterDescription(h)
                        Dim a As New Annotation
                        ' Each annotation is converted and stored in this loop. The shared loop
                        ' below fetches them again but does not store them a second time.
                        FillAnnotation(a, d, FX.GetAnnotation(param.Handle, i))
                        ' Only "frustum" and "object" annotations bind. Their values are checked
                        ' as upper-cased substrings in the order DIR, SPO, POS or POI, then for a
                        ' "light" prefix. "SpotLight2" binds spot light 2 and "Light3" binds
                        ' directional light 3. No camera binding is made here.
                        If a.Name.ToLower = "frustum" Or a.Name.ToLower = "object" Then
                            ' The light words are searched in upper case and "light" in lower
                            ' case, so both matches ignore case. "LIGHT5" and "light5" both bind
                            ' directional light 5.
                            If CStr(a.Value).ToUpper.Contains("DIR") Then
                                param.BoundObject = ParameterObjectType.DLight
                                Dim s As String = CStr(a.Value) : Dim ee As String = ""
                                For c As Integer = 0 To s.Length - 1
                                    If Char.IsNumber(s(c)) Then ee += s(c)
                                Next
                                If Integer.TryParse(ee, param.BoundObjectID) Then
                                    If param.BoundObjectID < 0 Then param.BoundObjectID = 0
                                End If
                            ElseIf CStr(a.Value).ToUpper.Contains("SPO") Then
                                ' A spot-light word in a frustum or object annotation binds SLight
                                ' with the index taken from its digits, as in the Object branch.
                                param.BoundObject = ParameterObjectType.SLight
                                Dim s As String = CStr(a.Value) : Dim ee As String = ""
                                For c As Integer = 0 To s.Length - 1
                                    If Char.IsNumber(s(c)) Then ee += s(c)
                                Next
                                If Integer.TryParse(ee, param.BoundObjectID) Then
                                    If param.BoundObjectID < 0 Then param.BoundObjectID = 0
                                End If
                            ElseIf CStr(a.Value).ToUpper.Contains("POS") = True Or CStr(a.Value).ToUpper.Contains("POI") = True Then
                                ' Point lights match POS or POI: "PointLight0" binds point light
                                ' 0, and "Pos3" binds point light 3.
                                param.BoundObject = ParameterObjectType.PLight
                                Dim s As String = CStr(a.Value) : Dim ee As String = ""
                                For c As Integer = 0 To s.Length - 1
                                    If Char.IsNumber(s(c)) Then ee += s(c)
                                Next
                                If Integer.TryParse(ee, param.BoundObjectID) Then
                                    If param.BoundObjectID < 0 Then param.BoundObjectID = 0
                                End If
                            ElseIf CStr(a.Value).ToLower.StartsWith("light") = True Then
                                ' A value that starts with "light" but names no light kind binds a
                                ' directional light, with its index taken from its digits.
                                param.BoundObject = ParameterObjectType.DLight
                                ' Only the prefix counts. "MyLight2" contains "light" but does not
                                ' start with it, so it binds nothing, though Automatic is still
                                ' cleared.
                                Dim s As String = CStr(a.Value) : Dim ee As String = ""
                                For c As Integer = 0 To s.Length - 1
                                    If Char.IsNumber(s(c)) Then ee += s(c)
                                Next
                                If Integer.TryParse(ee, param.BoundObjectID) Then
                                    If param.BoundObjectID < 0 Then param.BoundObjectID = 0
                                End If
                            End If
                            ' Automatic is cleared for every frustum or object annotation, even
                            ' one whose value matched no light.
                            param.Automatic = False
                        End If
                        ' Every Transformation annotation is stored here in effect order, whether
                        ' or not it is a frustum or object annotation.
                        param.Annotat.Add(a)
                    Next
                ElseIf param.SemanticType = ParameterSemanticType.None Then
                    ' None parameters are marked automatic before the shared loop. A texture load
                    ' or generation below sets Automatic True again.
                    param.Automatic = True
                End If

                ' Case Else parameters collect their annotations here, converted by
                ' FillAnnotation; Transformation parameters already stored theirs above.
                For i As Integer = 0 To desc.Annotations - 1
                    ' For a Transformation parameter, whose annotations were stored in the loop
                    ' above, this pass only applies the ResourceType switch.
                    Dim h As EffectHandle = FX.GetAnnotation(param.Handle, i)
                    Dim d As ParameterDescription = FX.GetParameterDescription(h)
                    Dim a As New Annotation
                    FillAnnotation(a, d, FX.GetAnnotation(param.Handle, i))
                    ' This test and the one below use the same ParameterType range. Changing one
                    ' without the other lets a parameter switch type without being loaded, or be
                    ' loaded without the ResourceType switch.
                    If param.ParameterType >= 5 And param.ParameterType <= 9 Then
                        ' Only annotations whose AnnotValueType is ResourceType can switch the
                        ' type. The annotation's name is not checked.
                        If a.AnnotValueType = AnnotationValueType.ResourceType Then
                            If a.AnnotValueID = 2 Then
                                param.ParameterType = EffectParameterType.TextureCube
                            ElseIf a.AnnotValueID = 3 Or a.AnnotValueID = 4 Then
                                param.ParameterType = EffectParameterType.Texture3D
                            End If
                        End If
                    End If
                    If param.SemanticType <> ParameterSemanticType.Transformation Then param.Annotat.Add(a)
                Next
                ' isTextureResource becomes True only for a LoadTextureResource annotation with
                ' AnotationId below 6. With a non-string value it is True, but resourcePath stays
                ' empty and nothing is loaded.
                Dim isTextureResource As Boolean = False
                If param.ParameterType >= 5 And param.ParameterType <= 9 Then
                    ' The defaults match the Texture branch: 256 x 256, depth 0, A8R8G8B8, no
                    ' colours and no function.
                    Dim ts As TextureShader = Nothing
                    Dim width As Single = 256
                    Dim height As Single = 256
                    ' This loop reads no "format" annotation, so textureFormat stays A8R8G8B8 for
                    ' every Case Else texture.
                    Dim textureFormat As Format = Format.A8R8G8B8
                    Dim funcn As String = ""
                    Dim depth As Single = 0
                    Dim colored As Boolean = False
                    Dim color1 As Color = Color.Empty
                    Dim color2 As Color = Color.Empty
                    ' resourcePath stays empty unless a string-valued resource annotation is
                    ' found, and an empty path skips all loading.
                    Dim resourcePath As String = ""
                    ' param.Annotat is read here. For a Transformation parameter, the resource and
                    ' size annotations come from the list built in its frustum loop.
                    For i As Integer = 0 To param.Annotat.Count - 1
                        Dim a As Annotation = param.Annotat(i)
                        If a.AnnotType = AnnotationType.LoadTextureResource Then
                            ' The last string-valued resource annotation sets the path that is
                            ' loaded.
                            If a.AnotationId < 6 Then
                                ' isTextureResource is set even for a resource annotation whose
                                ' value is not a string. resourcePath then keeps any path set by
                                ' an earlier annotation.
                                isTextureResource = True
                                If a.ValueType = EffectParameterType.String Then
                                    resourcePath = CStr(a.Value)
                                End If
                            End If
                        End If
                        If a.Name.ToLower = "width" Then
                            If a.ValueType = EffectParameterType.String Then
                                If Not Single.TryParse(CStr(a.Value), width) Then width = 256
                            ElseIf a.ValueType = EffectParameterType.Single Or a.ValueType = EffectParameterType.Integer Then
                                width = CSng(a.Value)
                            End If
                        End If
                        If a.Name.ToLower = "height" Then
                            If a.ValueType = EffectParameterType.String Then
                                If Not Single.TryParse(CStr(a.Value), height) Then height = 256
                            ElseIf a.ValueType = EffectParameterType.Single Or a.ValueType = EffectParameterType.Integer Then
                                height = CSng(a.Value)
                            End If
                        End If
                        If a.Name.ToLower = "colored" Then
                            If a.valtype = EffectParameterType.Boolean Then
                                colored = CBool(a.Value)
                            End If
                        End If
                        If a.Name.ToLower = "color1" Then
                            If a.ValueType = EffectParameterType.Vector4 Then
                                Dim v As Vector4 = CType(a.Value, Vector4)
                                Dim V2 As New ColorValue(v.X, v.Y, v.Z, v.W)
                                color1 = Color.FromArgb(V2.ToArgb)
                            ElseIf a.ValueType = EffectParameterType.Vector3 Then
                                Dim v As Vector3 = CType(a.Value, Vector3)
                                Dim V2 As New ColorValue(v.X, v.Y, v.Z)
                                color1 = Color.FromArgb(V2.ToArgb)
                            ElseIf a.ValueType = EffectParameterType.D3DVECTOR4 Then
                                Dim v As Microsoft.DirectX.Vector4 = CType(a.Value, Microsoft.DirectX.Vector4)
                                Dim V2 As New ColorValue(v.X, v.Y, v.Z, v.W)
                                color1 = Color.FromArgb(V2.ToArgb)
                            ElseIf a.ValueType = EffectParameterType.D3DVECTOR3 Then
                                Dim v As Microsoft.DirectX.Vector3 = CType(a.Value, Microsoft.DirectX.Vector3)
                                Dim V2 As New ColorValue(v.X, v.Y, v.Z)
                                color1 = Color.FromArgb(V2.ToArgb)
                            ElseIf a.ValueType = EffectParameterType.Integer Then
                                ' A packed Integer such as &H80FF0000 gives red at about half
                                ' opacity for color1.
                                color1 = Color.FromArgb(CInt(a.Value))
                            End If
                        End If
                        If a.Name.ToLower = "color2" Then
                            If a.ValueType = EffectParameterType.Vector4 Then
                                Dim v As Vector4 = CType(a.Value, Vector4)
                                Dim V2 As New ColorValue(v.X, v.Y, v.Z, v.W)
                                color2 = Color.FromArgb(V2.ToArgb)
                            ElseIf a.ValueType = EffectParameterType.Vector3 Then
                                Dim v As Vector3 = CType(a.Value, Vector3)
                                Dim V2 As New ColorValue(v.X, v.Y, v.Z)
                                color2 = Color.FromArgb(V2.ToArgb)
                            ElseIf a.ValueType = EffectParameterType.D3DVECTOR4 Then
                                Dim v As Microsoft.DirectX.Vector4 = CType(a.Value, Microsoft.DirectX.Vector4)
                                Dim V2 As New ColorValue(v.X, v.Y, v.Z, v.W)
                                color2 = Color.FromArgb(V2.ToArgb)
                            ElseIf a.ValueType = EffectParameterType.D3DVECTOR3 Then
                                Dim v As Microsoft.DirectX.Vector3 = CType(a.Value, Microsoft.DirectX.Vector3)
                                Dim V2 As New ColorValue(v.X, v.Y, v.Z)
                                color2 = Color.FromArgb(V2.ToArgb)
                            ElseIf a.ValueType = EffectParameterType.Integer Then
                                color2 = Color.FromArgb(CInt(a.Value))
                            End If
                        End If
                        If a.Name.ToLower = "depth" Then
                            If a.ValueType = EffectParameterType.String Then
                                If Not Single.TryParse(CStr(a.Value), depth) Then depth = 0
                            ElseIf a.ValueType = EffectParameterType.Single Or a.ValueType = EffectParameterType.Integer Then
                                depth = CSng(a.Value)
                            End If
                        End If
                        If a.Name.ToLower = "function" Or a.Name.ToLower = "functionname" Then
                            ' The function name is read as in the Texture branch. It is used only
                            ' if no resource was loaded.
                            funcn = CType(a.Value, String)
                        End If
                        If a.Name.ToLower = "dimensions" Then
                            If a.ValueType = EffectParameterType.ArrayInt Then
                                Dim s() As Integer = CType(a.Value, Integer())
                                If s.Length = 2 Then
                                    ' Dimensions work as in the Texture branch. {128, 64} gives a
                                    ' 128 x 64 texture, or a cube with 128-texel faces, because
                                    ' cubes take only the width.
                                    width = s(0) : height = s(1)
                                ElseIf s.Length = 3 Then
                                    width = s(0) : height = s(1) : depth = s(2)
                                End If
                            ElseIf a.ValueType = EffectParameterType.ArraySingle Then
                                Dim s() As Single = CType(a.Value, Single())
                                If s.Length = 2 Then
                                    width = s(0) : height = s(1)
                                ElseIf s.Length = 3 Then
                                    width = s(0) : height = s(1) : depth = s(2)
                                End If
                            ElseIf a.ValueType = EffectParameterType.D3DVECTOR2 Then
                                Dim s As Vector2 = CType(CType(a.Value, Microsoft.DirectX.Vector2), Vector2)
                                width = s.X : height = s.Y
                            ElseIf a.ValueType = EffectParameterType.Single Then
                                Dim s As Single = CSng(a.Value)
                                width = s : height = 1
                            ElseIf a.ValueType = EffectParameterType.Integer Then
                                Dim s As Integer = CInt(a.Value)
                                width = s : height = 1
                            ElseIf a.ValueType = EffectParameterType.Vector2 Then
                                Dim s As Vector2 = CType(a.Value, Vector2)
                                width = s.X : height = s.Y
                            ElseIf a.ValueType = EffectParameterType.Vector3 Then
                                Dim s As Vector3 = CType(a.Value, Vector3)
                                width = s.X : height = s.Y : depth = s.Z
                            ElseIf a.ValueType = EffectParameterType.D3DVECTOR3 Then
                                Dim s As Microsoft.DirectX.Vector3 = CType(a.Value, Microsoft.DirectX.Vector3)
                                width = s.X : height = s.Y : depth = s.Z
                            End If
                        End If
                    Next
                    ' The sizes from the annotations are passed to the loaders, so a resource can
                    ' be loaded at a size other than its file's own.
                    If isTextureResource = True Then
                        ' Both tests are needed: a resource annotation must exist, and a string
                        ' path must have been read from one.
                        If resourcePath <> "" Then
                            ' Here volume loading covers both Texture3D and D3DVOLUMENTEXTURE,
                            ' while the Texture branch tests only Texture3D.
                            If param.ParameterType = EffectParameterType.Texture3D Or param.ParameterType = EffectParameterType.D3DVOLUMENTEXTURE Then
                                ' vt starts as Nothing so that it has a value even if the
                                ' constructor throws.
                                Dim vt As VolumeTexture = Nothing
                                Try
                                    ' Sizes are rounded with CInt, which rounds halves to even:
                                    ' 255.5 becomes 256 and 254.5 becomes 254. The resource name
                                    ' comes from the effect's FileName.
                                    vt = New VolumeTexture(resourcePath, CInt(width), CInt(height), CInt(depth), 0, Usage.None, Format.Unknown, Pool.Managed, Filter.Linear, System.IO.Path.GetFileNameWithoutExtension(FileName))
                                    vt.Create()
                                    param.ParameterValue = vt
                                    param.Automatic = True
                                Catch ex As Exception
                                    ' The retry from the effect's folder happens only when
                                    ' FilePath1 is set. With an empty FilePath1 a failure leaves
                                    ' ParameterValue untouched.
                                    If FilePath1 <> "" Then
                                        Try
                                            ' The effect-relative path is built as in the Texture
                                            ' branch: "\vol\fog.dds" and "vol\fog.dds" both give
                                            ' the effect's folder followed by "\vol\fog.dds".
                                            Dim pat As String = Path.GetDirectoryName(FilePath1)
                                            If resourcePath.StartsWith("\") Then
                                                pat &= resourcePath
                                            Else
                                                pat &= ("\" & resourcePath)
                                            End If
                                            vt.FilePath = pat
                                            vt.Create()
                                            param.ParameterValue = vt
                                            param.Automatic = True
                                        Catch ex2 As Exception
                                            vt = Nothing
                                        End Try
                                    Else
                                        vt = Nothing
                                    End If
                                End Try
                                ' ParameterType becomes Texture3D whether or not the load worked,
                                ' so D3DVOLUMENTEXTURE parameters reach the generator below as
                                ' Texture3D.
                                param.ParameterType = EffectParameterType.Texture3D
                            ElseIf param.ParameterType = EffectParameterType.TextureCube Or param.ParameterType = EffectParameterType.D3DCUBETEXTURE Then
                                ' The cube wrapper receives the path, width as its edge length,
                                ' Format.Unknown and linear filtering.
                                Dim vt As CubeTexture = Nothing
                                Try
                                    ' A cube takes only width as its edge length.
                                    vt = New CubeTexture(resourcePath, CInt(width), 0, Usage.None, Format.Unknown, Pool.Managed, Filter.Linear)
                                    vt.Create()
                                    param.ParameterValue = vt
                                    param.Automatic = True
                                Catch ex As Exception
                                    If FilePath1 <> "" Then
                                        Try
                                            Dim pat As String = Path.GetDirectoryName(FilePath1)
                                            If resourcePath.StartsWith("\") Then
                                                pat &= resourcePath
                                            Else
                                                pat &= ("\" & resourcePath)
                                            End If
                                            vt.FilePath = pat
                                            vt.Create()
                                            param.ParameterValue = vt
                                            param.Automatic = True
                                        Catch ex2 As Exception
                                            vt = Nothing
                                        End Try
                                    Else
                                        vt = Nothing
                                    End If
                                End Try
                                ' As for volumes, D3DCUBETEXTURE is turned into TextureCube
                                ' whether or not the load worked.
                                param.ParameterType = EffectParameterType.TextureCube
                            Else
                                ' The 2D load catches only TextureException; any other exception
                                ' from creating or loading leaves this method.
                                Dim nt As Texture = Nothing
                                Try
                                    Dim ss As Microsoft.DirectX.Direct3D.Format = 0
                                    ' The texture is named after the resource file, without its
                                    ' extension.
                                    nt = Texture.CreateNewTexture(resourcePath, CInt(width), CInt(height), 0, Usage.None, Pool.Managed, ss, Filter.Linear, System.IO.Path.GetFileNameWithoutExtension(resourcePath))
                                    nt.Create()
                                    param.ParameterValue = nt
                                    param.Automatic = True
                                Catch ex As TextureException
                                    If FilePath1 <> "" Then
                                        Try
                                            Dim pat As String = Path.GetDirectoryName(FilePath1)
                                            If resourcePath.StartsWith("\") Then
                                                pat &= resourcePath
                                            Else
                                                pat &= ("\" & resourcePath)
                                            End If
                                            ' The retry changes FilePath on the same Texture
                                            ' object and calls Create again.
                                            nt.FilePath = pat
                                            nt.Create()
                                            param.ParameterValue = nt
                                            param.Automatic = True
                                        Catch ex2 As Exception
                                            nt = Nothing
                                        End Try
                                    Else
                                        nt = Nothing
                                    End If
                                End Try
                            End If
                        End If
                    End If
                    ' As in the Texture branch, a loaded resource ends the method, and generation
                    ' is only attempted when nothing was loaded.
                    If Not param.ParameterValue Is Nothing Then Exit Sub
                    ' Generation follows the same source order and the same rules as in the
                    ' Texture branch above.
                    If BuildAutomaticAnnotations1 = True Then
                        ' A resource annotation whose file failed to load does not stop
                        ' generation. A function annotation can still supply the value.
                        If funcn <> "" Then
                            ' The built-in generator prefix is recognised as in the Texture
                            ' branch, ignoring leading spaces and case.
                            If Not LTrim(funcn).ToLower.StartsWith("nimbusfunction") Then
                                If Not Compiled Is Nothing Then
                                    ' Rewound because the stream may already have been read to its
                                    ' end.
                                    Compiled.Position = 0
                                    ' Every source in both branches is compiled with
                                    ' ShaderFlags.Debug, this stream included.
                                    Dim vmc As EffectCompiler = EffectCompiler.FromStream(Compiled, Nothing, ShaderFlags.Debug)
                                    Dim vsf As EffectHandle = vmc.GetFunction(funcn)
                                    Dim evmc As GraphicsStream = Nothing
                                    Try
                                    evmc = vmc.CompileShader(vsf, "tx_1_0", ShaderFlags.Debug)
                                    ts = New TextureShader(evmc)
                                    ' This source accepts D3DTEXTURE, D3DVOLUMENTEXTURE and
                                    ' D3DCUBETEXTURE alongside Texture, Texture3D and TextureCube.
                                    If param.ParameterType = EffectParameterType.Texture Or param.ParameterType = EffectParameterType.D3DTEXTURE Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        Dim tex As Texture = Texture.InitializeEmptyTexture(Format.A8R8G8B8, width, height, 1, Usage.None, Pool.Managed, "Unknamed")
                                        TextureLoader.FillTexture(tex.D3DTexture, ts)
                                        param.ParameterValue = tex
                                    ElseIf param.ParameterType = EffectParameterType.Texture3D Or param.ParameterType = EffectParameterType.D3DVOLUMENTEXTURE Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsVolumeTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Volume Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        Dim vt As New VolumeTexture(CInt(width), CInt(height), CInt(depth), 1, Usage.None, Format.A8R8G8B8, Pool.Managed, "")
                                        TextureLoader.FillTexture(vt.Texture1, ts)
                                        vt.Created1 = True
                                        param.ParameterValue = vt
                                    ElseIf param.ParameterType = EffectParameterType.TextureCube Or param.ParameterType = EffectParameterType.D3DCUBETEXTURE Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsCubeTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Cube Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        Dim cbt As New CubeTexture
                                        cbt.Texture1 = New Microsoft.DirectX.Direct3D.CubeTexture(StrongInternals.CoreReference.DeviceVar, width, 1, Usage.None, Format.A8R8G8B8, Pool.Managed)
                                        TextureLoader.FillTexture(cbt.Texture1, ts)
                                        cbt.Created1 = True
                                        param.ParameterValue = cbt
                                    End If
                                    param.Automatic = True
                                    Finally
                                    vmc.Dispose()
                                    If Not evmc Is Nothing Then evmc.Dispose()
                                    If Not ts Is Nothing Then ts.Dispose()
                                    End Try
                                ElseIf FilePath1 <> "" Then
                                    ' The effect file is compiled again from disk, so the function
                                    ' must exist in that file.
                                    Dim VmCo As EffectCompiler = EffectCompiler.FromFile(FilePath1, Nothing, ShaderFlags.Debug)
                                    Dim vsf As EffectHandle = VmCo.GetFunction(funcn)
                                    Dim err As String = ""
                                    Dim evmc As GraphicsStream = Nothing
                                    Try
                                    evmc = VmCo.CompileShader(vsf, "tx_1_0", ShaderFlags.Debug, err)
                                    ' The shader from the file source is built and disposed
                                    ' exactly like the one from Compiled.
                                    ts = New TextureShader(evmc)
                                    If param.ParameterType = EffectParameterType.Texture Or param.ParameterType = EffectParameterType.Texture Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        Dim tex As Texture = Texture.InitializeEmptyTexture(Format.A8R8G8B8, width, height, 1, Usage.None, Pool.Managed, "Unknamed")
                                        TextureLoader.FillTexture(tex.D3DTexture, ts)
                                        param.ParameterValue = tex
                                    ElseIf param.ParameterType = EffectParameterType.Texture3D Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsVolumeTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Volume Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        Dim vt As New VolumeTexture(CInt(width), CInt(height), CInt(depth), 1, Usage.None, Format.A8R8G8B8, Pool.Managed, "")
                                        TextureLoader.FillTexture(vt.Texture1, ts)
                                        vt.Created1 = True
                                        param.ParameterValue = vt
                                    ElseIf param.ParameterType = EffectParameterType.TextureCube Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsCubeTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Cube Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        Dim cbt As New CubeTexture
                                        cbt.Texture1 = New Microsoft.DirectX.Direct3D.CubeTexture(StrongInternals.CoreReference.DeviceVar, width, 1, Usage.None, Format.A8R8G8B8, Pool.Managed)
                                        TextureLoader.FillTexture(cbt.Texture1, ts)
                                        cbt.Created1 = True
                                        param.ParameterValue = cbt
                                    End If
                                    param.Automatic = True
                                    Finally
                                    VmCo.Dispose()
                                    If Not evmc Is Nothing Then evmc.Dispose()
                                    If Not ts Is Nothing Then ts.Dispose()
                                    End Try
                                ElseIf Not streambackup Is Nothing Then
                                    ' Rewound for the same reason as Compiled above.
                                    streambackup.Position = 0
                                    ' streambackup is compiled only when neither Compiled nor
                                    ' FilePath1 is available.
                                    Dim vmc As EffectCompiler = EffectCompiler.FromStream(streambackup, Nothing, ShaderFlags.Debug)
                                    Dim vsf As EffectHandle = vmc.GetFunction(funcn)
                                    Dim evmc As GraphicsStream = Nothing
                                    Try
                                    evmc = vmc.CompileShader(vsf, "tx_1_0", ShaderFlags.Debug)
                                    ts = New TextureShader(evmc)
                                    If param.ParameterType = EffectParameterType.Texture Or param.ParameterType = EffectParameterType.Texture Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        Dim tex As Texture = Texture.InitializeEmptyTexture(Format.A8R8G8B8, width, height, 1, Usage.None, Pool.Managed, "Unknamed")
                                        TextureLoader.FillTexture(tex.D3DTexture, ts)
                                        param.ParameterValue = tex
                                    ElseIf param.ParameterType = EffectParameterType.Texture3D Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsVolumeTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Volume Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        Dim vt As New VolumeTexture(CInt(width), CInt(height), CInt(depth), 1, Usage.None, Format.A8R8G8B8, Pool.Managed, "")
                                        TextureLoader.FillTexture(vt.Texture1, ts)
                                        vt.Created1 = True
                                        param.ParameterValue = vt
                                    ElseIf param.ParameterType = EffectParameterType.TextureCube Then
                                        Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                        Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                        If CoreTextureCaps.IsCubeTextureFormatSupported(textureFormat) = False Then
                                            ErrorMessage &= vbCrLf & param.Name & " Cube Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                            textureFormat = Format.A8R8G8B8
                                        End If
                                        Dim cbt As New CubeTexture
                                        cbt.Texture1 = New Microsoft.DirectX.Direct3D.CubeTexture(StrongInternals.CoreReference.DeviceVar, width, 1, Usage.None, Format.A8R8G8B8, Pool.Managed)
                                        TextureLoader.FillTexture(cbt.Texture1, ts)
                                        cbt.Created1 = True
                                        param.ParameterValue = cbt
                                    End If
                                    param.Automatic = True
                                    Finally
                                    vmc.Dispose()
                                    If Not evmc Is Nothing Then evmc.Dispose()
                                    If Not ts Is Nothing Then ts.Dispose()
                                    End Try
                                Else
                                    ' stringbackup is tested for Nothing before it is compared
                                    ' with an empty string. In both cases generation ends and the
                                    ' parameter is left without a value.
                                    If Not stringbackup Is Nothing Then
                                        If stringbackup <> "" Then
                                            ' The stored effect text is compiled again so that
                                            ' GetFunction can find the named function.
                                            Dim VmCo As EffectCompiler = EffectCompiler.FromString(stringbackup, Nothing, ShaderFlags.Debug)
                                            Dim vsf As EffectHandle = VmCo.GetFunction(funcn)
                                            Dim evmc As GraphicsStream = Nothing
                                            Try
                                            evmc = VmCo.CompileShader(vsf, "tx_1_0", ShaderFlags.Debug)
                                            ts = New TextureShader(evmc)
                                            If param.ParameterType = EffectParameterType.Texture Or param.ParameterType = EffectParameterType.Texture Then
                                                Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                                Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                                If CoreTextureCaps.IsTextureFormatSupported(textureFormat) = False Then
                                                    ErrorMessage &= vbCrLf & param.Name & " Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                                    textureFormat = Format.A8R8G8B8
                                                End If
                                                Dim tex As Texture = Texture.InitializeEmptyTexture(Format.A8R8G8B8, width, height, 1, Usage.None, Pool.Managed, "Unknamed")
                                                TextureLoader.FillTexture(tex.D3DTexture, ts)
                                                param.ParameterValue = tex
                                            ElseIf param.ParameterType = EffectParameterType.Texture3D Then
                                                Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                                Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                                If CoreTextureCaps.IsVolumeTextureFormatSupported(textureFormat) = False Then
                                                    ErrorMessage &= vbCrLf & param.Name & " Volume Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                                    textureFormat = Format.A8R8G8B8
                                                End If
                                                Dim vt As New VolumeTexture(CInt(width), CInt(height), CInt(depth), 1, Usage.None, Format.A8R8G8B8, Pool.Managed, "")
                                                TextureLoader.FillTexture(vt.Texture1, ts)
                                                vt.Created1 = True
                                                param.ParameterValue = vt
                                            ElseIf param.ParameterType = EffectParameterType.TextureCube Then
                                                Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                                Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                                If CoreTextureCaps.IsCubeTextureFormatSupported(textureFormat) = False Then
                                                    ErrorMessage &= vbCrLf & param.Name & " Cube Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                                    textureFormat = Format.A8R8G8B8
                                                End If
                                                Dim cbt As New CubeTexture
                                                cbt.Texture1 = New Microsoft.DirectX.Direct3D.CubeTexture(StrongInternals.CoreReference.DeviceVar, width, 1, Usage.None, Format.A8R8G8B8, Pool.Managed)
                                                TextureLoader.FillTexture(cbt.Texture1, ts)
                                                cbt.Created1 = True
                                                param.ParameterValue = cbt
                                            End If
                                            param.Automatic = True
                                            Finally
                                            VmCo.Dispose()
                                            If Not evmc Is Nothing Then evmc.Dispose()
                                            If Not ts Is Nothing Then ts.Dispose()
                                            End Try
                                        End If
                                    End If
                                End If
                            ElseIf (param.ParameterType = EffectParameterType.Texture Or param.ParameterType = EffectParameterType.Texture Or param.ParameterType = EffectParameterType.D3DTEXTURE) Then
                                ' Built-in 2D generation in Case Else reads no format annotation,
                                ' so textureFormat is A8R8G8B8 when it reaches this support check.
                                Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                If CoreTextureCaps.IsTextureFormatSupported(textureFormat) = False Then
                                    ErrorMessage &= vbCrLf & param.Name & " Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                    textureFormat = Format.A8R8G8B8
                                End If
                                ' The generator name is parsed as in the Texture branch: prefix,
                                ' first colon and surrounding spaces are removed.
                                Dim f As String = LTrim(funcn).ToLower.Remove(0, "nimbusfunction".Length)
                                ' A value with no colon ends the method without a texture, after
                                ' any format message has been appended.
                                If f.Contains(":") = False Then Exit Sub
                                f = f.Remove(f.IndexOf(":"), 1)
                                f = LTrim(RTrim(f))
                                ' The five generator names are compared after the prefix and the
                                ' first colon are removed. "nimbusfunction:solidcolor" selects the
                                ' solid-colour generator.
                                If f = "noise" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.GenerateColoredNoise = False
                                    tg.TextureFormat = textureFormat
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    Dim tx As Texture = tg.GenerateTexture(TextureGeneratorAttributes.Noise, GradientDirection.Left_Right)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                ElseIf f = "tilablenoise" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.GenerateColoredNoise = False
                                    tg.TextureFormat = textureFormat
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    Dim tx As Texture = tg.GenerateTexture(TextureGeneratorAttributes.TilableNoise, GradientDirection.Left_Right)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                ElseIf f = "turbulence" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.TextureFormat = textureFormat
                                    tg.GenerateColoredNoise = False
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    ' Turbulence is generated from the same width and height
                                    ' annotations as the other kinds.
                                    Dim tx As Texture = tg.GenerateTexture(TextureGeneratorAttributes.Turbulence, GradientDirection.Left_Right)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                ElseIf f = "tilableturbulence" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.TextureFormat = textureFormat
                                    tg.GenerateColoredNoise = False
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    Dim tx As Texture = tg.GenerateTexture(TextureGeneratorAttributes.TilableTurbulence, GradientDirection.Left_Right)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                ElseIf f = "solidcolor" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.GenerateColoredNoise = False
                                    tg.TextureFormat = textureFormat
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    Dim tx As Texture = tg.GenerateTexture(TextureGeneratorAttributes.SolidColor, GradientDirection.Left_Right)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                End If
                            ElseIf (param.ParameterType = EffectParameterType.Texture3D Or param.ParameterType = EffectParameterType.D3DVOLUMENTEXTURE) Then
                                ' This volume path is reached for Texture3D and D3DVOLUMENTEXTURE.
                                ' That includes a parameter that the resource-loading step above
                                ' turned from D3DVOLUMENTEXTURE into Texture3D after a failed
                                ' load.
                                Dim Capabilities As CoreCapabilities = StrongInternals.CoreReference.CoreCapabilities
                                Dim CoreTextureCaps As GeneralTextureCapabilities = Capabilities.GeneralTextureCapabilities
                                If CoreTextureCaps.IsVolumeTextureFormatSupported(textureFormat) = False Then
                                    ErrorMessage &= vbCrLf & param.Name & " Volume Texture with format: " & textureFormat.ToString() & " is not supported by the current Graphic card. Defaulting to supported texture format A8R8G8B8."
                                    textureFormat = Format.A8R8G8B8
                                End If
                                ' The volume generator name is parsed the same way. A name other
                                ' than the five below leaves the parameter without a value.
                                Dim f As String = LTrim(funcn).ToLower.Remove(0, "nimbusfunction".Length)
                                If f.Contains(":") = False Then Exit Sub
                                f = f.Remove(f.IndexOf(":"), 1)
                                f = LTrim(RTrim(f))
                                If f = "noise" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.Depth = depth
                                    tg.VolumeFormat = textureFormat
                                    tg.GenerateColoredNoise = False
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    ' GenerateVolume returns a VolumeTexture wrapper. It becomes
                                    ' the parameter value, and the method ends with Automatic set.
                                    Dim tx As VolumeTexture = tg.GenerateVolume(TextureGeneratorAttributes.Noise)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                ElseIf f = "tilablenoise" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.Depth = depth
                                    tg.VolumeFormat = textureFormat
                                    tg.GenerateColoredNoise = False
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    Dim tx As VolumeTexture = tg.GenerateVolume(TextureGeneratorAttributes.TilableNoise)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                ElseIf f = "turbulence" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.Depth = depth
                                    tg.GenerateColoredNoise = False
                                    tg.VolumeFormat = textureFormat
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    Dim tx As VolumeTexture = tg.GenerateVolume(TextureGeneratorAttributes.Turbulence)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                ElseIf f = "tilableturbulence" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.Depth = depth
                                    tg.VolumeFormat = textureFormat
                                    tg.GenerateColoredNoise = False
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    Dim tx As VolumeTexture = tg.GenerateVolume(TextureGeneratorAttributes.TilableTurbulence)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                ElseIf f = "solidcolor" Then
                                    Dim tg As New TextureGenerator
                                    tg.Width = width
                                    tg.Height = height
                                    tg.Depth = depth
                                    tg.VolumeFormat = textureFormat
                                    tg.GenerateColoredNoise = False
                                    If colored = True Then
                                        tg.GenerateColoredNoise = True
                                        If color1 <> Color.Empty Then tg.Color1 = color1
                                        If color2 <> Color.Empty Then tg.Color2 = color2
                                    End If
                                    ' Solid colour is the last recognised name. Any other name
                                    ' leaves ParameterValue Nothing when the method returns.
                                    Dim tx As VolumeTexture = tg.GenerateVolume(TextureGeneratorAttributes.SolidColor)
                                    param.Automatic = True
                                    param.ParameterValue = tx
                                End If
                            End If
                        End If
                    End If
                End If
        End Select
    End Sub
End Class
