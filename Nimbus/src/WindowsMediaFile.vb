Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports WindowsMediaLib

''' <summary>
''' A Windows Media video file written frame by frame through the Windows Media writer, with the
''' profile and frame rate given when it is created. Each frame is handed to the writer as
''' 32-bit RGB rows, one frame period after the one before it.
''' </summary>
Public Class WindowsMediaFile
    Private Writer As IWMWriter
    ''' <summary>
    ''' Sample times are in 100-nanosecond units.
    ''' </summary>
    Private FrameDuration As Long
    Private SampleTime As Long

    Private Sub New()
    End Sub

    Public Shared Function CreateWindowsMediaFile(ByVal FileName As String, ByVal ProfileID As Guid, ByVal FramesPerSecond As Integer) As WindowsMediaFile
        Dim ProfileManager As IWMProfileManager = Nothing
        Dim Profile As IWMProfile = Nothing
        Dim File As New WindowsMediaFile
        WMUtils.WMCreateProfileManager(ProfileManager)
        ProfileManager.LoadProfileByID(ProfileID, Profile)
        WMUtils.WMCreateWriter(IntPtr.Zero, File.Writer)
        File.Writer.SetProfile(Profile)
        File.Writer.SetOutputFilename(FileName)
        File.FrameDuration = 10000000L \ FramesPerSecond
        File.Writer.BeginWriting()
        Return File
    End Function

    Public Sub AppendNewFrame(ByVal Frame As Bitmap)
        Dim Data As BitmapData = Frame.LockBits(New Rectangle(0, 0, Frame.Width, Frame.Height), ImageLockMode.ReadOnly, PixelFormat.Format32bppRgb)
        Dim Size As Integer = Data.Stride * Frame.Height
        Dim Pixels(Size - 1) As Byte
        Marshal.Copy(Data.Scan0, Pixels, 0, Size)
        Frame.UnlockBits(Data)
        Dim Sample As INSSBuffer = Nothing
        Dim Buffer As IntPtr
        Writer.AllocateSample(Size, Sample)
        Sample.GetBuffer(Buffer)
        Marshal.Copy(Pixels, 0, Buffer, Size)
        Sample.SetLength(Size)
        Writer.WriteSample(0, SampleTime, SampleFlag.CleanPoint, Sample)
        SampleTime += FrameDuration
    End Sub

    ''' <summary>
    ''' Finishes the file. The object can't be written to afterwards.
    ''' </summary>
    Public Sub Close()
        If Writer Is Nothing Then Return
        Writer.EndWriting()
        Writer = Nothing
    End Sub
End Class
