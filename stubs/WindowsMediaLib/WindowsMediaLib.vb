' Stand-in for WindowsMediaLib (a Windows Media encoder): see README.md. The interfaces and calls the engine's
' WindowsMediaFile uses; WMUtils hands out the stand-in's own profile manager and writer (Writer.vb).
Namespace WindowsMediaLib

    Public Enum SampleFlag
        None = 0
        CleanPoint = 1
    End Enum

    Public Interface IWMProfile
    End Interface

    Public Interface IWMProfileManager
        Sub LoadProfileByID(ByVal guidProfile As Guid, ByRef ppProfile As IWMProfile)
    End Interface

    Public Interface INSSBuffer
        Sub GetBuffer(ByRef ppdwBuffer As IntPtr)
        Sub SetLength(ByVal dwLength As Integer)
    End Interface

    Public Interface IWMWriter
        Sub SetProfile(ByVal pProfile As IWMProfile)
        Sub SetOutputFilename(ByVal pwszFilename As String)
        Sub BeginWriting()
        Sub AllocateSample(ByVal dwSampleSize As Integer, ByRef ppSample As INSSBuffer)
        Sub WriteSample(ByVal dwInputNum As Integer, ByVal cnsSampleTime As Long, ByVal dwFlags As SampleFlag, ByVal pSample As INSSBuffer)
        Sub EndWriting()
    End Interface

    Public NotInheritable Class WMUtils
        Private Sub New()
        End Sub

        Public Shared Sub WMCreateProfileManager(ByRef ppProfileManager As IWMProfileManager)
            ppProfileManager = New ProfileManager()
        End Sub

        ''' <summary>pUnkCert (a DRM certificate) is not used by the stand-in.</summary>
        Public Shared Sub WMCreateWriter(ByVal pUnkCert As IntPtr, ByRef ppWriter As IWMWriter)
            ppWriter = New Writer()
        End Sub
    End Class

End Namespace
