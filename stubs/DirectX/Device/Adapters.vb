' Stand-in for Managed DirectX 9: the adapter list (one adapter, the primary screen), its details and display modes.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Structure DisplayMode
        Public Width As Integer
        Public Height As Integer
        Public RefreshRate As Integer
        Public Format As Format
    End Structure

    Partial Public Class AdapterDetails
        ''' <summary>
        ''' Fixed text in this stub, whereas Managed DirectX returns the description that the
        ''' display driver reports.
        ''' </summary>
        Public ReadOnly Property Description As String
            Get
                Return "Direct3D 9 stand-in adapter"
            End Get
        End Property
    End Class

    Partial Public Class AdapterInformation
        Private ReadOnly ordinal As Integer
        Private ReadOnly details As New AdapterDetails

        Friend Sub New(ByVal ordinal As Integer)
            Me.ordinal = ordinal
        End Sub

        Public ReadOnly Property Adapter As Integer
            Get
                Return ordinal
            End Get
        End Property

        Public ReadOnly Property Information As AdapterDetails
            Get
                Return details
            End Get
        End Property

        ''' <summary>The primary screen's size, 32-bit X8R8G8B8 at 60 Hz (1024 x 768 where no screen can be read).</summary>
        Public ReadOnly Property CurrentDisplayMode As DisplayMode
            Get
                Dim size As New Size(1024, 768)
                Try
                    If Screen.PrimaryScreen IsNot Nothing Then size = Screen.PrimaryScreen.Bounds.Size
                Catch
                End Try
                ' The refresh rate and format are fixed here, whereas Direct3D 9 reports the
                ' display's actual mode.
                Return New DisplayMode With {.Width = size.Width, .Height = size.Height, .RefreshRate = 60, .Format = Format.X8R8G8B8}
            End Get
        End Property

        ''' <summary>The usual resolutions up to the current one, plus the current one, in X8R8G8B8 and R5G6B5.</summary>
        Public ReadOnly Property SupportedDisplayModes As DisplayModeCollection
            Get
                Dim current As DisplayMode = CurrentDisplayMode
                Dim modes As New List(Of DisplayMode)
                ' This is a fixed list, not the modes the driver enumerates as in Direct3D 9.
                For Each f As Format In New Format() {Format.X8R8G8B8, Format.R5G6B5}
                    For Each s As Size In New Size() {New Size(640, 480), New Size(800, 600), New Size(1024, 768), New Size(1280, 720), _
                                                      New Size(1280, 1024), New Size(1600, 1200), New Size(1920, 1080)}
                        If s.Width <= current.Width AndAlso s.Height <= current.Height AndAlso s <> New Size(current.Width, current.Height) Then
                            modes.Add(New DisplayMode With {.Width = s.Width, .Height = s.Height, .RefreshRate = 60, .Format = f})
                        End If
                    Next
                    modes.Add(New DisplayMode With {.Width = current.Width, .Height = current.Height, .RefreshRate = 60, .Format = f})
                Next
                Return New DisplayModeCollection(modes)
            End Get
        End Property
    End Class

    Partial Public Class DisplayModeCollection
        Implements IEnumerable

        Private ReadOnly modes As List(Of DisplayMode)

        Friend Sub New(ByVal modes As List(Of DisplayMode))
            Me.modes = modes
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return modes.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return modes.GetEnumerator()
        End Function
    End Class

    Partial Public Class AdapterListCollection
        Implements IEnumerable

        ''' <summary>
        ''' This stub always has exactly one adapter, while Direct3D 9 lists one per display adapter
        ''' in the system.
        ''' </summary>
        Private ReadOnly list As AdapterInformation() = {New AdapterInformation(0)}

        Public ReadOnly Property Count As Integer
            Get
                Return list.Length
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As AdapterInformation
            Get
                Return list(index)
            End Get
        End Property

        Public ReadOnly Property [Default] As AdapterInformation
            Get
                Return list(0)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return list.GetEnumerator()
        End Function
    End Class

End Namespace
