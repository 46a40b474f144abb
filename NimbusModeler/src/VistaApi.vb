' Thin wrappers over Win32 and Desktop Window Manager calls: extending the window frame into the
' client area, querying composition, enabling blur behind a window and loading a cursor file. It
' also supplies hit-test constants and the two structures those calls marshal. Only shared members
' are exposed, because the constructor is private.
Imports System.Runtime.InteropServices
Class VistaApi

    ''' <summary>
    ''' WM_NCHITTEST is the Win32 hit-test message (0x84); HTCLIENT and HTCAPTION are the values a
    ''' handler returns for client area and caption.
    ''' </summary>
    Public Const WM_NCHITTEST As Integer = 132
    Public Const HTCLIENT As Integer = 1
    Public Const HTCAPTION As Integer = 2
    Private Declare Unicode Function LoadCursorFromFile Lib "user32.dll" Alias "LoadCursorFromFileW" (ByVal filename As String) As IntPtr

    Private Sub New()
        'hide constructor
    End Sub

    <DllImport("dwmapi.dll")> _
    Private Shared Sub DwmExtendFrameIntoClientArea(ByVal hWnd As IntPtr, ByRef Margins As Margins)
    End Sub
    <DllImport("dwmapi.dll")> _
    Private Shared Sub DwmIsCompositionEnabled(ByRef isEnabled As Boolean)
    End Sub

    <DllImport("dwmapi.dll")> _
    Private Shared Function DwmEnableBlurBehindWindow(ByVal Hndl As IntPtr, ByRef BBehind As BlurBehind) As Integer
    End Function


    Public Shared Sub ExtendFrameIntoClientArea(ByVal Handle As IntPtr, ByVal Margins As Margins)
        DwmExtendFrameIntoClientArea(Handle, Margins)
    End Sub

    ''' <summary>
    ''' The result comes back through the ByRef argument, not as a return value.
    ''' </summary>
    Public Shared Sub IsCompositionEnabled(ByRef isEnabled As Boolean)
        DwmIsCompositionEnabled(isEnabled)
    End Sub

    Public Shared Sub EnableBlurBehind(ByVal Handle As IntPtr, ByRef BlurBehind As BlurBehind)
        ' The HRESULT returned by DwmEnableBlurBehindWindow is discarded.
        DwmEnableBlurBehindWindow(Handle, BlurBehind)
    End Sub


    Public Shared Function GetCursor(ByVal FileName As String) As IntPtr
        ' LoadCursorFromFileW returns IntPtr.Zero when the file cannot be loaded.
        Dim Result As IntPtr = LoadCursorFromFile(FileName)
        Return Result
    End Function

    ''' <summary>
    ''' Sequential layout keeps the native MARGINS field order of left, right, top and bottom.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Structure Margins
        Public Left As Int32
        Public Right As Int32
        Public Top As Int32
        Public Bottom As Int32
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure BlurBehind
        Public dwFlag As Int32
        ''' <summary>
        ''' Boolean fields in this structure marshal as the 4-byte Win32 BOOL by default, matching
        ''' the native DWM_BLURBEHIND layout.
        ''' </summary>
        Public fEnable As Boolean
        Public hRegion As IntPtr
        Public fTransitionOnMaximized As Boolean
    End Structure
End Class
