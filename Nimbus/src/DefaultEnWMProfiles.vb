''' <summary>
''' Hands out fixed Guid values through shared members: profile identifiers named by bit rate, and
''' the video and audio media-type identifiers. Each call parses its literal into a new Guid, so
''' results compare equal across calls, and changing a literal changes what every caller receives.
''' </summary>
Public Class DefaultEnWMProfiles
    ''' <summary>
    ''' Private, so the class is never instantiated; every member is shared and reached through the
    ''' class name.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Function ProfileVersion_28_56Kbps() As Guid
        Return New Guid("{5B16E74B-4068-45B5-B80E-7BF8C80D2C2F}")
    End Function
    Public Shared Function ProfileVersion_100_768Kbps() As Guid
        Return New Guid("{045880DC-34B6-4CA9-A326-73557ED143F3}")
    End Function

    Public Shared Function ProfileVersion_28_100Kbps() As Guid
        Return New Guid("{07DF7A25-3FE2-4A5B-8B1E-348B0721CA70}")
    End Function
    Public Shared Function ProfileVersion768Kbps() As Guid
        Return New Guid("{0326EBB6-F76E-4964-B0DB-E729978D35EE}")
    End Function

    Public Shared Function ProfileVersion1500Kbps() As Guid
        Return New Guid("{0B89164A-5490-4686-9E37-5A80884E5146}")
    End Function

    Public Shared Function ProfileVersion2Mbps() As Guid
        Return New Guid("{AA980124-BF10-4E4F-9AFD-4329A7395CFF}")
    End Function

    Public Shared Function ProfileVersion56NoAudio() As Guid
        '56 Kbps no audio
        Return New Guid("{6E2A6955-81DF-4943-BA50-68A986A708F6}")
    End Function

    Public Shared ReadOnly Property WMMEDIATYPE_Video_Guid() As Guid
        Get
            Return New Guid("{73646976-0000-0010-8000-00AA00389B71}")
        End Get
    End Property
    Public Shared ReadOnly Property WMMEDIATYPE_Audio_Guid() As Guid
        Get
            Return New Guid("{73647561-0000-0010-8000-00AA00389B71}")
        End Get
    End Property
End Class
