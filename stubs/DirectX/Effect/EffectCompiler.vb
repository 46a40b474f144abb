' Stand-in for Managed DirectX 9: EffectCompiler reads an effect's text as Effect does and hands out its functions.
' It compiles nothing: CompileEffect returns the preprocessed text (which Effect.FromStream reads back) and
' CompileShader the source text of the function.
Imports System.IO
Imports System.Text

Namespace Microsoft.DirectX.Direct3D

    Partial Public Class EffectCompiler
        Implements IDisposable

        Private ReadOnly text As EffectText
        Private disposedValue As Boolean

        Private Sub New(ByVal text As EffectText)
            Me.text = text
        End Sub

        ''' <summary>
        ''' The flags argument is ignored here, while the Direct3D factory hands it to the D3DX
        ''' effect compiler.
        ''' </summary>
        Public Shared Function FromString(ByVal sourceData As String, ByVal includeFile As Include, ByVal flags As ShaderFlags, ByRef compilationErrors As String) As EffectCompiler
            Return New EffectCompiler(Effect.Read(sourceData, includeFile, compilationErrors))
        End Function

        Public Shared Function FromString(ByVal sourceData As String, ByVal includeFile As Include, ByVal flags As ShaderFlags) As EffectCompiler
            Dim errors As String = ""
            Return FromString(sourceData, includeFile, flags, errors)
        End Function

        Public Shared Function FromFile(ByVal sourceFile As String, ByVal includeFile As Include, ByVal flags As ShaderFlags) As EffectCompiler
            Dim errors As String = ""
            Return New EffectCompiler(Effect.Read(File.ReadAllText(sourceFile), includeFile, errors, Path.GetDirectoryName(Path.GetFullPath(sourceFile))))
        End Function

        Public Shared Function FromStream(ByVal sourceData As Stream, ByVal includeFile As Include, ByVal flags As ShaderFlags) As EffectCompiler
            Return FromString(EffectText.ReadAll(sourceData), includeFile, flags)
        End Function

        Public Function GetFunction(ByVal name As String) As EffectHandle
            Dim f As EffectNode = text.Functions.Find(Function(n) n.Name = name)
            Return If(f Is Nothing, Nothing, f.Handle)
        End Function

        ''' <summary>
        ''' The target profile and flags are ignored, and no bytecode is produced for the profile as
        ''' Direct3D would produce.
        ''' </summary>
        Public Function CompileShader(ByVal functionHandle As EffectHandle, ByVal target As String, ByVal flags As ShaderFlags, ByRef compilationErrors As String) As GraphicsStream
            If functionHandle Is Nothing OrElse functionHandle.Node Is Nothing OrElse functionHandle.Node.Kind <> EffectNodeKind.Function Then
                compilationErrors = "error X3501: no function to compile"
                Throw New InvalidCallException()
            End If
            compilationErrors = ""
            Return New GraphicsStream(Encoding.UTF8.GetBytes(functionHandle.Node.Source))
        End Function

        Public Function CompileShader(ByVal functionHandle As EffectHandle, ByVal target As String, ByVal flags As ShaderFlags) As GraphicsStream
            Dim errors As String = ""
            Return CompileShader(functionHandle, target, flags, errors)
        End Function

        Public Function CompileEffect(ByVal flags As ShaderFlags, ByRef compilationErrors As String) As GraphicsStream
            compilationErrors = ""
            Return New GraphicsStream(Encoding.UTF8.GetBytes(text.Source))
        End Function

        Public ReadOnly Property Disposed As Boolean
            Get
                Return disposedValue
            End Get
        End Property

        ''' <summary>
        ''' Only sets the flag; the Direct3D class also releases its native compiler object.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            disposedValue = True
        End Sub
    End Class

End Namespace
