Imports Microsoft.DirectX.Direct3D, Microsoft.DirectX


''' <summary>
''' Represents a pass in the technique... the basic rendering configurations in the effect library
''' </summary>
''' <remarks></remarks>
Public Class Pass
    Implements IDisposable

    Friend VertexShaderFunc As GraphicsStream

    Friend PixelShaderFunc As GraphicsStream

    ''' <summary>
    ''' Represents the vertex shader function find in the HLSL effect string we took a blob of and rebuilt it yes?
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property VertexShaderFunction() As GraphicsStream
        Get
            Return VertexShaderFunc
        End Get
    End Property

    ''' <summary>
    ''' Represents the pixel shader function find in the HLSL effect string we took a blob of and rebuilt it yes?
    ''' </summary>
    ''' <remarks></remarks>
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property PixelShaderFunction() As GraphicsStream
        Get
            Return PixelShaderFunc
        End Get
    End Property

    Friend Name1 As String
    Friend annot As New List(Of Annotation)

    Friend HNDL As Direct3D.EffectHandle
    Friend Script As PassScript

    ''' <summary>
    ''' gets the name of the pass which is find in the library of passes 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Name() As String
        Get
            Return Name1
        End Get

    End Property
    ''' <summary>
    ''' Represents the number of annotations for this pass
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property NumberOfAnnotations() As Integer
        Get
            ' annot is Nothing after Dispose, so this property and Annotations are only usable
            ' before it.
            Return annot.Count
        End Get
    End Property
    ''' <summary>
    ''' Represents the annotations list stored in the pass
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Annotations() As List(Of Annotation)
        Get
            Return annot
        End Get
        Set(ByVal value As List(Of Annotation))
            ' Dispose clears the current list in place, so a list handed in through this
            ' setter is also emptied for anyone else holding it.
            annot = value
        End Set
    End Property
    Private disposedValue As Boolean

    ''' <summary>
    ''' Represents if the pass is disposed
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Disposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)

        If Not Me.disposedValue Then
            If disposing Then
                If annot IsNot Nothing Then
                    For i As Integer = 0 To annot.Count - 1
                        If Not annot(i).Disposed Then
                            annot(i).Dispose()
                        End If
                        ' Each entry is replaced by a default Annotation before the list
                        ' itself is cleared and dropped.
                        annot(i) = Nothing
                    Next
                    annot.Clear()
                    annot = Nothing
                End If
            End If

        End If
        ' The flag is set even when disposing is False, so a later Dispose(True) does nothing.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
