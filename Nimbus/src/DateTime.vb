Imports System.Runtime.InteropServices
Imports System.Security

''' <summary>
''' Contains methods to handle animation, trough the Core class.
''' </summary>
Public Class DateTime


#Region "Attributes"
    ''' <summary>
    ''' Value found on initialization to calculate animation speed.
    ''' </summary>
    ''' <remarks></remarks>
    Private TicksPerSecond As Long
    ''' <summary>
    ''' Last algorithm reading.
    ''' </summary>
    ''' <remarks></remarks>
    Private LastTime As Long
    ''' <summary>
    ''' Frames counted since the last frame rate update.
    ''' </summary>
    ''' <remarks></remarks>
    Private LastStatsUpdateFrames As Integer
    ''' <summary>
    ''' Last updated time
    ''' </summary>
    ''' <remarks></remarks>
    Private LastStatsUpdateTime As Double
    ''' <summary>
    ''' Contains the current frame rate.
    ''' </summary>
    ''' <remarks></remarks>
    Private CurrentFrameRate As Single

#End Region

#Region "Contructor"
    ''' <summary>
    ''' Constructor and initializer.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' The counter frequency is read once here; every tick-to-second conversion below divides
        ' by it.
        Native.QueryPerformanceFrequency(TicksPerSecond)
    End Sub
#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Retrieves the elapsed time since the last query.
    ''' </summary>
    ''' <returns></returns>
    Public Function GetElapsedTime() As Single
        Dim CurTime As Long, ElapsedTime As Single
        CurTime = 0
        Native.QueryPerformanceCounter(CurTime)
        ' Both operands become Single before dividing so the fraction is kept: 166,667 ticks at
        ' 10,000,000 ticks per second give about 0.0167 seconds.
        ElapsedTime = CType(CurTime - Me.LastTime, Single) / CType(Me.TicksPerSecond, Single)
        ' Each call measures from the previous call. LastTime starts at zero, so the first result
        ' is the whole counter value in seconds.
        Me.LastTime = CurTime
        Return ElapsedTime
    End Function

    ''' <summary>
    ''' Retrieves the current device fps.
    ''' </summary>
    ''' <returns></returns>
    Friend Function FPS() As Single
        Dim Time As Double = Me.GetAbsoluteTimeDouble()
        ' Counts one frame per call, so this must be called exactly once per rendered frame.
        Me.LastStatsUpdateFrames += 1
        ' The rate is recomputed only after more than one second has passed, and the cached value
        ' is returned in between. Example: 61 frames over 1.02 seconds give about 59.8.
        If Time - Me.LastStatsUpdateTime > 1.0F Then
            Dim FrameRate As Single = CType(CType(Me.LastStatsUpdateFrames, Double) / (Time - Me.LastStatsUpdateTime), Single)
            Me.CurrentFrameRate = FrameRate
            Me.LastStatsUpdateFrames = 0
            Me.LastStatsUpdateTime = Time
            Return FrameRate
        Else
            Return Me.CurrentFrameRate
        End If

    End Function

    ''' <summary>
    ''' Gets the system time since system start up to the last time created the system.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetAbsoluteTime() As Single
        Dim Time As Single
        Dim CurTime As Long
        CurTime = 0
        Native.QueryPerformanceCounter(CurTime)
        Time = CType(CType(CurTime, Double) / CType(Me.TicksPerSecond, Double), Single)
        Return Time
    End Function

    ''' <summary>
    ''' Gets the system time since system start up in seconds, at double precision.
    ''' </summary>
    Private Function GetAbsoluteTimeDouble() As Double
        Dim CurTime As Long = 0
        Native.QueryPerformanceCounter(CurTime)
        Return CType(CurTime, Double) / CType(Me.TicksPerSecond, Double)
    End Function
#End Region

End Class

''' <summary>
''' Native class to recieve high-precision metrics.
''' </summary>
''' <remarks></remarks>
Friend Class Native
    ' kernel32's high-resolution counter can't be loaded here; Stopwatch reads that counter on
    ' Windows and the system's monotonic clock elsewhere, with the same frequency and count.
    Public Shared Function QueryPerformanceFrequency(ByRef PerformanceFrequency As Long) As Boolean
        PerformanceFrequency = Stopwatch.Frequency
        Return True
    End Function
    Friend Shared Function QueryPerformanceCounter(ByRef PerformanceCount As Long) As Boolean
        PerformanceCount = Stopwatch.GetTimestamp()
        Return True
    End Function

    ''' <summary>
    ''' Only shared members are declared, and the private constructor prevents instances.
    ''' </summary>
    Private Sub New()
    End Sub
End Class
