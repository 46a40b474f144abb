' Carries multisampling settings: the chosen type and quality, which callers can change, and the
' maximum type, maximum quality and supported types, which callers can only read. The default
' indexer maps a multisample type to its highest quality through two parallel lists.
Imports Microsoft.DirectX.Direct3D

Public Structure MultiSampleInfo
    Friend MultySampleType As MultiSampleType
    Friend MultisampleQuality1 As Integer
    Friend MaxMultisample As MultiSampleType
    Friend MaxQuality As Integer
    Friend Supported As List(Of MultiSampleType)
    Friend supportedQuality As List(Of Integer)

    Public ReadOnly Property SupportedMultisampleTypes() As List(Of MultiSampleType)
        Get
            Return Supported
        End Get
    End Property
    Default Public ReadOnly Property MaxSupportedMultisampleQuality(ByVal Multisample As MultiSampleType) As Integer
        Get
            ' Supported and supportedQuality must be in the same order. A type missing from
            ' Supported gives index -1, and the lookup then throws.
            Return supportedQuality(Supported.IndexOf(Multisample))
        End Get
    End Property

    Public Property Type() As MultiSampleType
        Get
            Return MultySampleType
        End Get
        Set(ByVal value As MultiSampleType)
            MultySampleType = value
        End Set
    End Property
    Public Property MultisampleQuality() As Integer
        Get
            Return MultisampleQuality1
        End Get
        Set(ByVal value As Integer)
            MultisampleQuality1 = value
        End Set
    End Property
    Public ReadOnly Property MaxMyltisampleQuality() As Integer
        Get
            Return MaxQuality
        End Get
    End Property
    Public ReadOnly Property MaximumMultisampleType() As MultiSampleType
        Get
            Return MaxMultisample
        End Get
    End Property

End Structure
