Imports Microsoft.DirectX

''' <summary>
''' Represents the information a effect can contain in HLSL it can be used to store additional info such as thumbnails, descriptions and UI info
''' </summary>
''' <remarks></remarks>
Public Structure Annotation
    Implements IDisposable


    Friend n As String
    Friend val As Object
    Friend valtype As EffectParameterType
    Friend AnotationId As Integer
    Friend AnnotType As AnnotationType
    Friend AnnotValueType As AnnotationValueType
    Friend AnnotValueID As Integer


    ''' <summary>
    ''' Annotation is a structure, so every copy, including one read out of a List, carries its
    ''' own fields and its own disposed flag.
    ''' </summary>
    Friend diposedvalue As Boolean

    ''' <summary>
    ''' Represents if the annotation is disposed
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Disposed() As Boolean
        Get
            Return diposedvalue
        End Get
    End Property

    ''' <summary>
    ''' Represents the index of the annotation in the effect's library of annotations
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property AnnotationID() As Integer
        Get
            Return AnotationId
        End Get
    End Property

    ''' <summary>
    ''' Represents the index of this annotation value in the effect's library of annotationValues
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property AnnotationValueID() As Integer
        Get
            Return AnnotValueID
        End Get
    End Property

    ''' <summary>
    ''' Represents the name of an annotation
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Name() As String
        Get
            Return n
        End Get
    End Property

    ''' <summary>
    ''' Represents the value of the annotation
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Value() As Object
        Get
            Return val
        End Get
        Set(ByVal value As Object)
            ' Value is the only member that can change after construction. The new value is
            ' not checked against ValueType.
            val = value
        End Set
    End Property


    ''' <summary>
    ''' Represents the Nimbus specific annotation 
    ''' type, which has been assigned to this annotation.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property AnnotationType() As Nimbus.AnnotationType
        Get
            Return AnnotType
        End Get
    End Property

    ''' <summary>
    ''' Represents the nimbus specific value type 
    ''' which has been assigned to this annotation.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property AnnotationValueType() As Nimbus.AnnotationValueType
        Get
            Return AnnotValueType
        End Get
    End Property

    ''' <summary>
    ''' Represents the DirectX 9, DirectX 9 Namespace Microsoft.DirectX.Direct3D EffectParameter class compliant, 
    ''' parameter type of this annotation
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ValueType() As EffectParameterType
        Get
            Return valtype
        End Get
    End Property

    ''' <summary>
    '''  disposed the struct freeing the allocated resources
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Only the first call clears the fields. Later calls just set the flag again, so
        ' calling Dispose twice is harmless.
        If diposedvalue = False Then
            n = Nothing
            val = Nothing
            valtype = Nothing
            ' Assigning Nothing to an Integer field stores 0. After Dispose, AnnotationID and
            ' AnnotationValueID therefore read 0, the same as the first library entry, not -1.
            AnotationId = Nothing
            AnnotType = Nimbus.AnnotationType.None
            AnnotValueType = Nimbus.AnnotationValueType.None
            AnnotValueID = Nothing

        End If

        diposedvalue = True
    End Sub
End Structure
