''' <summary>
''' provides with validation of the entered annotation or
''' semantic from the HLSL script.
''' </summary>
''' <remarks></remarks>
Public Class NimbusEffectSemantics

    ''' <summary>
    ''' combined transformation matricies
    ''' order is important
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared TransformationSemantics() As String = {"WORLD", _
        "VIEW", _
        "PROJECTION", _
        "WORLDVIEW", _
        "VIEWPROJECTION", _
        "WORLDVIEWPROJECTION", _
        "WORLDINVERSE", _
        "VIEWINVERSE", _
        "PROJECTIONINVERSE", _
        "WORLDVIEWINVERSE", _
        "VIEWPROJECTIONINVERSE", _
        "WORLDVIEWPROJECTIONINVERSE", _
        "WORLDTRANSPOSE", _
        "VIEWTRANSPOSE", _
        "PROJECTIONTRANSPOSE", _
        "WORLDVIEWTRANSPOSE", _
        "VIEWPROJECTIONTRANSPOSE", _
        "WORLDVIEWPROJECTIONTRANSPOSE", _
        "WORLDINVERSETRANSPOSE", _
        "VIEWINVERSETRANSPOSE", _
        "PROJECTIONINVERSETRANSPOSE", _
        "WORLDVIEWINVERSETRANSPOSE", _
        "VIEWPROJECTIONINVERSETRANSPOSE", _
        "WORLDVIEWPROJECTIONINVERSETRANSPOSE", _
        "VIEWPOSITION"}


    ''' <summary>
    ''' Non-combined transformation matricies and other standard values
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared StandarObjectSemantic() As String = {"AMBIENT", _
    "DIFFUSE", _
    "SPECULAR", _
    "EMISSIVE", _
    "INNERCONE", _
    "OUTERCONE", _
    "RANGE", _
    "ATTENUATION0", _
    "ATTENUATION1", _
    "ATTENUATION2", _
    "FALLOFF", _
    "POSITION", _
    "DIRECTION", _
    "POWER", _
    "SPECULARPOWER", _
    "CONSTANTATTENUATION", _
    "EMISSION", _
    "OPACITY", _
    "REFRACTION", _
    "ASPECTRATIO", _
    "NEARCLIP", _
    "FARCLIP", _
    "NEARFARCLIP"}
    ''' <summary>
    ''' Represents the standard texture semanticsthat can be attached to a 
    ''' texture object using the semantics system
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Standard_And_Nimbus_TextureSemantics() As String = {"RENDERDEPTHSTENCILTARGET", _
        "RENDERCOLORTARGET", _
        "VIEWPORTPIXELSIZE", _
        "DIFFUSEMAP", _
        "SPECULARMAP", _
        "NORMAL", _
        "ENVIRONMENT", _
    "ENVMAP", _
        "ENVIRONMENTNORMAL", _
        "FUNCTION", _
        "EMPTY", _
        "COLOR"}
    ''' <summary>
    ''' Represents the nimbus standard annotations for creating textures 
    ''' using the return values of 
    ''' the vertex and the pixelshader techiques( SetRenderTarget commmand )
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared HLSLVirtualMachineTextureCreationAnnotations() As String = {"functionname", _
        "width", _
        "height", _
        "format", _
        "usage", _
        "pool", _
        "miplevels", _
        "filter", _
        "color", _
        "Function"}
    ''' <summary>
    ''' Represents the possible annotations for creeating texture resources 
    ''' or loading some textures from disk( virual machine syntax )
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared TextureLoadAnnotations() As String = {"resourcename", _
    "file", _
    "loadfile", _
    "filename", _
    "loadtexture", _
    "filepath", _
    "resourcetype", _
    "texturetype"}
    ''' <summary>
    ''' Represents the standrd annotations hanlded by the virtual machine for loading 
    ''' textures
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared TextureLoadAnnotationsValue() As String = {"texture", "texture2d", "cube", "3d", "volume"}

    ''' <summary>
    ''' Represents the standard timing semantics
    ''' they are handled by the load annotated
    ''' methods
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Standard_And_Nimbus_TimingSemantics() As String = {"ELAPSEDTIME", "TIMEELAPSED", "TIME", "TIMEOFDAY"}
    ''' <summary>
    ''' Represents the List of additional annotation values
    ''' that an annotation can be associated with and by this allows the 
    ''' system to create sub level users views on the Effects added to the Engine
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Standard_And_Nimbus_ObjectsBoundingAnnotation() As String = {"object", "source"}
    ''' <summary>
    ''' Represents the additional values for the object and source annotations
    ''' </summary>
    ''' <remarks></remarks>

    Public Shared StandardObjectsBoundingAnnotationValues() As String = {"material", _
        "directionalLight", _
        "spotlight", _
        "Pointlight", _
        "positionallight", _
        "camera"}

    ''' <summary>
    ''' Represents the supported global annotations semantics defined in the vb library
    ''' the GLOBAL value used by them is filtered by the "version" annotation 
    ''' for backward compatibility
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared GlobalHeatherSupported() As String = {"STANDARDSGLOBAL"}
    ''' <summary>
    ''' Represents the versions in which the annotations are considered globals
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared GlobalHeatherSupportedVersions() As String = {"0.8"}

    'UI headings
    ''' <summary>
    ''' Represents the standard annotations for the ui 
    ''' creation semantic hndling
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared UIAnnotations() As String = {"uiname", _
        "uiwidget", _
        "uimin", _
        "uimax", _
        "uistep"}

    ''' <summary>
    ''' Represents the standard values that can be defined for a ui annotation
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared UIStandardValues() As String = {"none", _
        "slider", _
        "color"}
    ''' <summary>
    ''' Represents the Nimbus specific values that can be defined for a ui annotation
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared UINimbusStandardValues() As String = {"vector", _
        "numericupdown", _
        "checkbox", _
        "openfiledialog", _
        "texture"}

    ''' <summary>
    ''' Retyurn index of standard semantic objects represented by this library
    ''' </summary>
    ''' <param name="Type"></param>
    ''' <param name="Name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetSemanticIndex(ByVal Type As ParameterSemanticType, ByVal Name As String) As Integer
        ' Name = "" is also True for Nothing, so a null name returns -1 before ToUpper is
        ' reached. The name is not trimmed here, unlike in ValidateSemantic: " WORLD " gives
        ' -1 here but Transformation with index 0 there.
        If Name = "" Then Return -1
        ' The lists are searched with the upper-cased name, so their entries must stay
        ' upper-case. The result is the position in the array, so inserting or reordering
        ' entries changes the numbers callers get back.
        If Type = ParameterSemanticType.Texture Then
            Return Array.IndexOf(Standard_And_Nimbus_TextureSemantics, Name.ToUpper)
        ElseIf Type = ParameterSemanticType.Time Then
            Return Array.IndexOf(Standard_And_Nimbus_TimingSemantics, Name.ToUpper)
        ElseIf Type = ParameterSemanticType.Global Then
            Return Array.IndexOf(GlobalHeatherSupported, Name.ToUpper)

        ElseIf Type = ParameterSemanticType.Object Then
            Return Array.IndexOf(StandarObjectSemantic, Name.ToUpper)
        ElseIf Type = ParameterSemanticType.Transformation Then
            Return Array.IndexOf(TransformationSemantics, Name.ToUpper)
        ElseIf Type = ParameterSemanticType.None Then
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Return the index of the custom annotation from the annationCSV collection
    ''' </summary>
    ''' <param name="AnnotationType"></param>
    ''' <param name="Name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetAnnotationIndex(ByVal AnnotationType As AnnotationType, ByVal Name As String) As Integer
        ' The name is lower-cased before the search, so only all-lower-case entries can be
        ' found here, except in the texture creation list, which is searched ignoring case.
        ' ValidateAnnotation upper-cases both sides and also matches mixed-case entries.
        If Name = "" Then Return -1
        If AnnotationType = AnnotationType.BoundToObject Then

            Return Array.IndexOf(Standard_And_Nimbus_ObjectsBoundingAnnotation, Name.ToLower)
        ElseIf AnnotationType = AnnotationType.HLSLVirtualMachineTextureCreationAnnotations Then
            Return Array.FindIndex(HLSLVirtualMachineTextureCreationAnnotations, Function(s) String.Equals(s, Name, StringComparison.OrdinalIgnoreCase))
        ElseIf AnnotationType = AnnotationType.LoadTextureResource Then
            Return Array.IndexOf(TextureLoadAnnotations, Name.ToLower)
        ElseIf AnnotationType = AnnotationType.UIAnnotations Then
            Return Array.IndexOf(UIAnnotations, Name.ToLower)
        End If
        ' Any other annotation type, including None, has no list here and gives -1.
        Return -1
    End Function

    ''' <summary>
    ''' Returns the index of the custom annotationValue in it's library
    ''' </summary>
    ''' <param name="AnnotationValueType"></param>
    ''' <param name="Name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetAnnotationValueIndex(ByVal AnnotationValueType As AnnotationValueType, ByVal Name As String) As Integer
        ' The same lower-case rule as GetAnnotationIndex applies, except in the bounding list,
        ' whose mixed-case entries are searched ignoring case.
        If Name = "" Then Return -1
        If AnnotationValueType = AnnotationValueType.StandardObjectsBoundingAnnotationValues Then

            Return Array.FindIndex(StandardObjectsBoundingAnnotationValues, Function(s) String.Equals(s, Name, StringComparison.OrdinalIgnoreCase))
        ElseIf AnnotationValueType = AnnotationValueType.UINimbusStandardValues Then
            Return Array.IndexOf(UINimbusStandardValues, Name.ToLower)
        ElseIf AnnotationValueType = AnnotationValueType.UIStandardValues Then
            Return Array.IndexOf(UIStandardValues, Name.ToLower)
        End If
        ' Any other value type, including ResourceType and None, has no list here and gives
        ' -1.
        Return -1
    End Function


    ''' <summary>
    ''' Validates a given annotation by checking for it existance in the nimbusInternal libraries
    ''' </summary>
    ''' <param name="Annotation"></param>
    ''' <param name="OutIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function ValidateAnnotation(ByVal Annotation As String, Optional ByRef OutIndex As Integer = -1) As AnnotationType
        ' The lists are tried in this order: bounding, UI, texture creation, texture load. The
        ' first match wins and sets OutIndex. On no match OutIndex keeps the caller's value,
        ' so callers should preset it.
        Dim StrVal As String = Annotation.ToUpper
        Dim i As Integer = 0
        For i = 0 To Standard_And_Nimbus_ObjectsBoundingAnnotation.Length - 1
            If Standard_And_Nimbus_ObjectsBoundingAnnotation(i).ToUpper = StrVal Then
                OutIndex = i

                Return Nimbus.AnnotationType.BoundToObject
            End If
        Next
        For i = 0 To UIAnnotations.Length - 1
            If UIAnnotations(i).ToUpper = StrVal Then
                OutIndex = i
                Return Nimbus.AnnotationType.UIAnnotations
            End If
        Next
        For i = 0 To HLSLVirtualMachineTextureCreationAnnotations.Length - 1
            If HLSLVirtualMachineTextureCreationAnnotations(i).ToUpper = StrVal Then
                OutIndex = i
                Return Nimbus.AnnotationType.HLSLVirtualMachineTextureCreationAnnotations
            End If
        Next
        For i = 0 To TextureLoadAnnotations.Length - 1
            If TextureLoadAnnotations(i).ToUpper = StrVal Then
                OutIndex = i
                Return Nimbus.AnnotationType.LoadTextureResource
            End If
        Next
        Return Nimbus.AnnotationType.None
    End Function

    ''' <summary>
    ''' checks if a given semantic does exists in either the standard directx semantic lists or the 
    ''' nimbus library
    ''' </summary>
    ''' <param name="Semantic">the semantic to be checked</param>
    ''' <param name="OutIndex">the index in the respective arrays</param>
    ''' <returns>the semantic type found in these arrays</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function ValidateSemantic(ByVal Semantic As String, Optional ByRef OutIndex As Integer = -1) As ParameterSemanticType
        Dim i As Integer
        ' Surrounding spaces are trimmed and the value is upper-cased, so " world " matches
        ' WORLD.
        Dim StrVal As String = UCase(LTrim(RTrim(Semantic)))
        If StrVal Is Nothing Then
            Return ParameterSemanticType.None
        ElseIf StrVal = "" Then
            Return ParameterSemanticType.None
        Else
            'check if it's the is in the transformation semantic

            For i = 0 To TransformationSemantics.Length - 1
                ' The search order is transformation, timing, texture, object, global. The
                ' first exact match decides both the type and OutIndex. OutIndex is left
                ' unchanged when nothing matches.
                If TransformationSemantics(i) = StrVal Then
                    OutIndex = i
                    Return ParameterSemanticType.Transformation
                End If
            Next
            For i = 0 To Standard_And_Nimbus_TimingSemantics.Length - 1
                If Standard_And_Nimbus_TimingSemantics(i) = StrVal Then
                    OutIndex = i
                    Return ParameterSemanticType.Time

                End If
            Next
            For i = 0 To Standard_And_Nimbus_TextureSemantics.Length - 1
                If Standard_And_Nimbus_TextureSemantics(i) = StrVal Then
                    OutIndex = i
                    Return ParameterSemanticType.Texture

                End If
            Next
            For i = 0 To StandarObjectSemantic.Length - 1
                If StandarObjectSemantic(i) = StrVal Then
                    OutIndex = i
                    Return ParameterSemanticType.Object

                End If
            Next
            For i = 0 To GlobalHeatherSupported.Length - 1
                If GlobalHeatherSupported(i) = StrVal Then
                    OutIndex = i
                    Return ParameterSemanticType.Global

                End If
            Next
        End If


        Return ParameterSemanticType.None
    End Function

    ''' <summary>
    ''' Validates an annotation value by cheking in the array bounds of the nimbus spectific
    ''' string values. Only standard values are supported!
    ''' </summary>
    ''' <param name="AnnotationValue"></param>
    ''' <param name="OutIndex"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function ValidateAnnotationValue(ByVal AnnotationValue As String, Optional ByRef OutIndex As Integer = -1) As AnnotationValueType
        Dim i As Integer = 0
        ' The comparisons below upper-case both sides, so matching here ignores case.
        Dim StrVal As String = AnnotationValue.ToUpper

        ' This is a substring match, so any value containing one of these words counts.
        ' Example: "MainCamera" gives index 5. These words are checked before the exact-match
        ' lists, so a value containing one of them is never classed as anything else.
        For i = 0 To StandardObjectsBoundingAnnotationValues.Length - 1
            'checking for a loose annotation
            If StrVal.Contains(StandardObjectsBoundingAnnotationValues(i).ToUpper) Then
                OutIndex = i
                Return AnnotationValueType.StandardObjectsBoundingAnnotationValues
            End If

        Next
        ' UINimbusStandardValues is checked before TextureLoadAnnotationsValue, so "texture"
        ' is reported as a UI value with index 4 and never as ResourceType.
        For i = 0 To UINimbusStandardValues.Length - 1
            If UINimbusStandardValues(i).ToUpper = StrVal Then
                OutIndex = i

                Return AnnotationValueType.UINimbusStandardValues
            End If
        Next

        For i = 0 To UIStandardValues.Length - 1

            If UIStandardValues(i).ToUpper = StrVal Then
                OutIndex = i

                Return AnnotationValueType.UIStandardValues
            End If
        Next
        For i = 0 To TextureLoadAnnotationsValue.Length - 1

            If TextureLoadAnnotationsValue(i).ToUpper = StrVal Then
                OutIndex = i

                Return AnnotationValueType.ResourceType
            End If
        Next
        Return AnnotationValueType.None


    End Function

End Class
