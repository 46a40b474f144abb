' Stand-in for Managed DirectX 9: Direct3D.Font draws nothing; it measures text for real with System.Drawing
' (GDI+ layout, so widths may differ slightly from GDI's) and returns what drawing would cover.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Font
        Implements IDisposable

        Private ReadOnly font1 As System.Drawing.Font
        Private disposedValue As Boolean

        Public Sub New(ByVal device As Device, ByVal font As System.Drawing.Font)
            font1 = CType(font.Clone(), System.Drawing.Font)
        End Sub

        ''' <summary>The rectangle the text covers when drawn at the origin.</summary>
        Public Function MeasureString(ByVal sprite As Sprite, ByVal text As String, ByVal format As DrawTextFormat, ByVal color As Color) As Rectangle
            If String.IsNullOrEmpty(text) Then Return Rectangle.Empty
            Using image As New Bitmap(1, 1), g As Graphics = Graphics.FromImage(image)
                Dim size As SizeF = g.MeasureString(text, font1, PointF.Empty, StringFormat.GenericTypographic)
                Return New Rectangle(0, 0, CInt(Math.Ceiling(size.Width)), CInt(Math.Ceiling(Math.Max(size.Height, font1.GetHeight(g)))))
            End Using
        End Function

        ''' <summary>Draws nothing; returns the height of the text, as Direct3DX does.</summary>
        Public Function DrawText(ByVal sprite As Sprite, ByVal text As String, ByVal x As Integer, ByVal y As Integer, ByVal color As Color) As Integer
            If disposedValue Then Throw New ObjectDisposedException("Font")
            Return MeasureString(sprite, text, DrawTextFormat.None, color).Height
        End Function

        Public ReadOnly Property Disposed As Boolean
            Get
                Return disposedValue
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            disposedValue = True
            font1.Dispose()
        End Sub
    End Class

End Namespace
