''' <summary>
''' Describes one adapter format and what the device supports with it. Height, Width and RefreshRate
''' are parallel lists, so entry j of each describes one display mode.
''' </summary>
Friend Class DisplayFormat


#Region "Fields"

    ''' <summary>
    ''' Operations format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Format As Microsoft.DirectX.Direct3D.Format

    ''' <summary>
    ''' Available Back Buffer formats for the current device.
    ''' </summary>
    ''' <remarks></remarks>
    Public SupportedBackBuffFormats As New List(Of Microsoft.DirectX.Direct3D.Format)
    ''' <summary>
    ''' Available Depth formats for the current device.
    ''' </summary>
    ''' <remarks></remarks>
    Public SupportedDepthFormats As New List(Of Microsoft.DirectX.Direct3D.DepthFormat)

    ''' <summary>
    ''' Available heights for this device on this format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Height As New List(Of Integer)
    ''' <summary>
    ''' Available widths for this device on this format.
    ''' </summary>
    ''' <remarks></remarks>
    Public Width As New List(Of Integer)
    ''' <summary>
    ''' Available refresh rates for this device on this format.
    ''' </summary>
    ''' <remarks></remarks>
    Public RefreshRate As New List(Of Integer)

    ''' <summary>
    ''' Display resolution used to run the application.
    ''' </summary>
    ''' <remarks></remarks>
    Friend SelectedResolution As DisplayResolution = Nothing

    ''' <summary>
    ''' Current display resolution got from the adapter.
    ''' </summary>
    ''' <remarks></remarks>
    Friend CurrentResolution As DisplayResolution = Nothing

#End Region

#Region "Constructor"
    ''' <summary>
    ''' Creates a new instance of this class.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal DispFormat As Microsoft.DirectX.Direct3D.Format)
        Me.Format = DispFormat
        ' Both resolutions start as DisplayResolution.Default, so neither is Nothing after
        ' construction despite the field initializers.
        Me.SelectedResolution = DisplayResolution.Default
        Me.CurrentResolution = DisplayResolution.Default
    End Sub
#End Region

#Region "Overridden Methds"
    ''' <summary>
    ''' Overrides the default ToString method.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overrides Function ToString() As String
        Dim str As String
        str = "Format: " + Me.Format.ToString + ControlChars.CrLf
        ' Output order is fixed: the format, then back buffer formats, then depth formats, then
        ' one line per mode.
        For i As Integer = 0 To Me.SupportedBackBuffFormats.Count - 1
            str = str + "Supported Back Buffer Format: " + Me.SupportedBackBuffFormats(i).ToString() + ControlChars.CrLf
        Next
        For n As Integer = 0 To Me.SupportedDepthFormats.Count - 1
            str = str + "Supported Depth Formats: " + Me.SupportedDepthFormats(n).ToString() + ControlChars.CrLf
        Next
        For j As Integer = 0 To Me.Height.Count - 1
            ' Width and RefreshRate must hold at least as many entries as Height, or the indexer
            ' throws ArgumentOutOfRangeException.
            str = str + "H : " + Me.Height(j).ToString() + " W : " + Me.Width(j).ToString() + " Refresh Rate : " + Me.RefreshRate(j).ToString() + ControlChars.CrLf
        Next
        Return str
    End Function
#End Region

End Class
