''' <summary>
''' Holds a display mode: display format, back-buffer and depth formats, size and refresh rate.
''' Default returns a 16-bit 800x600 mode at 60 Hz with a 16-bit depth buffer. ToString lists each
''' field on its own line. ToString shadows rather than overrides Object.ToString, so that text
''' appears only through a DisplayResolution-typed reference.
''' </summary>
Friend Structure DisplayResolution
    Friend Format As Microsoft.DirectX.Direct3D.Format

    Public BackBufferFormat As Microsoft.DirectX.Direct3D.Format
    Public DepthFormat As Microsoft.DirectX.Direct3D.DepthFormat
    Public Height As Integer
    Public Width As Integer
    Public RefreshRate As Integer

#Region "Default Creation"
    Public Shared Function [Default]() As DisplayResolution
        Dim x As New DisplayResolution
        x.Format = Microsoft.DirectX.Direct3D.Format.R5G6B5
        x.BackBufferFormat = Microsoft.DirectX.Direct3D.Format.R5G6B5
        x.DepthFormat = Microsoft.DirectX.Direct3D.DepthFormat.D16
        x.Height = 600
        x.Width = 800
        x.RefreshRate = 60
        Return x
    End Function

#End Region


    Public Shadows Function ToString() As String
        Dim S As String = ""
        S = "Format : " + Me.Format.ToString + vbNewLine
        S += "Back Buffer Format: " + Me.BackBufferFormat.ToString + vbNewLine
        S += "Depth Stencil Format: " + Me.DepthFormat.ToString + vbNewLine
        S += "Screen Height: " + Me.Height.ToString + vbNewLine
        S += "Screen Width: " + Me.Width.ToString + vbNewLine
        S += "Screen Refresh Rate: " + Me.RefreshRate.ToString + vbNewLine
        Return S
    End Function


End Structure
