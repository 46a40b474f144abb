' Wraps a Direct3D effect: it compiles effect source from a stream, a string or the file at
' FileName, then fills Parameters1 and Techniques1 from the compiled effect. Each Create overload
' follows the same order. If an earlier Create succeeded (Created1), it first releases the
' compiled effect, both lists, the streams and the SAS state, then compiles. If no effect comes
' back it throws NimbusEffectException. Otherwise it loads parameters and techniques into one
' shared error string, sets Created1, and throws NimbusEffectWarningException if that string is
' not empty. The file overload expands #include directives through PerformInclude and IncludeOnce
' before compiling, and Clone rebuilds the lists against a copied device effect.
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX
Imports System.Math
Imports System.IO
Imports WindowsMediaLib
Imports System.Runtime.InteropServices
Imports Microsoft.VisualC
Imports System.ComponentModel

Partial Public Class Effect
    Implements IResource


#Region "Events"
    Private Event Loading As IResource.LoadingEventHandler Implements IResource.Loading
#End Region

#Region "IResource"
    ''' <summary>
    ''' Filled by LoadTechniques and emptied only by the teardown at the top of each Create;
    ''' ActiveTechnique1 is an index into this list.
    ''' </summary>
    Private Techniques1 As New List(Of Technique)
    ''' <summary>
    ''' Stays Nothing until a compile succeeds; every Create uses FX Is Nothing after the compile
    ''' attempt as its sole failure test.
    ''' </summary>
    Friend FX As Direct3D.Effect = Nothing
    Friend FXCompiler As EffectCompiler
    Friend FilePath1 As String
    Private Begined1 As Boolean
    Friend Created1 As Boolean
    Friend StreamReader As FileStream
    Friend Compiled As GraphicsStream
    ''' <summary>
    ''' The stream handed to Create(Stream); this object disposes it on the next Create, and Clone
    ''' gives the copy the same stream object.
    ''' </summary>
    Friend streambackup As Stream
    ''' <summary>
    ''' Source text: set by Create(String) before compiling and, by Create(), to the
    ''' include-expanded text once the compile is attempted.
    ''' </summary>
    Friend stringbackup As String
    ''' <summary>
    ''' Starts as "Effect"; the Name setter keeps it when given an empty string.
    ''' </summary>
    Private Name1 As String = "Effect"
    Friend Parameters1 As New List(Of EffectParameter)
    Private effectType As EffectUsage = EffectUsage.Object
    Private effectOrder1 As EffectOrder = EffectOrder.none
    Public IsSasCompliant As Boolean
    ''' <summary>
    ''' Reset to -1 by every Create teardown, together with IsSasCompliant.
    ''' </summary>
    Private SasVersion As Single
    ''' <summary>
    ''' Position in Techniques1 of the technique last picked by SetActiveTequnique; 0 until then.
    ''' </summary>
    Private ActiveTechnique1 As Integer
    Private enabl As Boolean = True
    Private BuildAutomaticAnnotations1 As Boolean = True
    Private Quad As ScreenAlignedQuad
    Private VertexFormat1 As New List(Of VertexElement)
    Private replacesDepth As Boolean
    Private replacedColor As Boolean
    Private MaxReplacedTarget As Integer
    Private DrawBuffer As Boolean
    Private CurrentPass As Integer
    Private DisposedValue As Boolean

    Public ReadOnly Property SasScriptingVesion() As Single
        Get
            Return SasVersion
        End Get
    End Property

#End Region

#Region "Properties"
    ''' <summary>
    ''' ToArray builds a new array on each read, so changing the result leaves VertexFormat1 as it
    ''' is.
    ''' </summary>
    Public ReadOnly Property RequiredVertexElements() As VertexElement()
        Get
            Return VertexFormat1.ToArray()
        End Get
    End Property

    <Browsable(False)> _
    Public Property BuildAutomaticParameters() As Boolean
        Get
            Return BuildAutomaticAnnotations1
        End Get
        Set(ByVal value As Boolean)
            BuildAutomaticAnnotations1 = value
        End Set
    End Property

    Public Property Enabled() As Boolean Implements IResource.Enabled
        Get
            Return enabl
        End Get
        Set(ByVal value As Boolean)
            enabl = value
        End Set
    End Property

    Public Property EffectOrder() As EffectOrder
        Get
            Return effectOrder1
        End Get
        Set(ByVal value As EffectOrder)
            effectOrder1 = value
        End Set
    End Property

    Public Property EffectUsage() As EffectUsage
        Get
            Return effectType
        End Get
        Set(ByVal value As EffectUsage)
            effectType = value
        End Set
    End Property

    <Browsable(False)> _
    Public Property EffectString() As String
        Get
            ' With no stored source, the compiled effect's disassembly is returned instead, so
            ' this reads Nothing only when neither source nor effect exists.
            If stringbackup Is Nothing AndAlso Not FX Is Nothing Then
                Return FX.Disassemble(True)
            End If
            Return stringbackup
        End Get
        Set(ByVal value As String)
            stringbackup = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return Name1
        End Get
        Set(ByVal value As String)
            ' Empty values are ignored, so this setter can never make Name an empty string.
            If value <> "" Then
                Name1 = value
            End If
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property Created() As Boolean Implements IResource.Created
        Get
            Return Created1
        End Get
    End Property

    <Browsable(False)> _
    Public ReadOnly Property EffectStarted() As Boolean
        Get
            Return Begined1
        End Get
    End Property

    Public ReadOnly Property Techniques() As List(Of Technique)
        Get
            Return Techniques1
        End Get
    End Property

    ''' <summary>
    ''' Case-sensitive linear search; the first technique with the exact name becomes active both
    ''' here and on FX. With no match, neither the index nor FX changes. A match needs FX to be set,
    ''' so call this only after a successful Create.
    ''' </summary>
    Public Sub SetActiveTequnique(ByVal Name As String)
        For a As Integer = 0 To Techniques1.Count - 1
            If Techniques1(a).Name = Name Then
                ActiveTechnique1 = a
                FX.Technique = Techniques1(a).Handle
                Return
            End If
        Next
    End Sub

    <Browsable(False)> _
    Public ReadOnly Property Disposed() As Boolean Implements IResource.Disposed
        Get
            Return DisposedValue
        End Get
    End Property

    <Browsable(False)> _
    Public Property FileName() As String
        Get
            Return FilePath1
        End Get
        Set(ByVal value As String)
            FilePath1 = value
        End Set
    End Property

    ''' <summary>
    ''' The setter swaps in a whole list; LoadParameters appends to whichever list is held at that
    ''' moment.
    ''' </summary>
    <Browsable(False)> _
    Public Property Parameters() As List(Of EffectParameter)
        Get
            Return Parameters1
        End Get
        Set(ByVal value As List(Of EffectParameter))
            Parameters1 = value
        End Set
    End Property

    <Browsable(False)> _
    Default Public Property Parameter(ByVal Index As Integer) As EffectParameter
        Get
            ' Delegates to the list indexer, so an index outside 0 to Count - 1 throws
            ' ArgumentOutOfRangeException.
            Return Parameters(Index)
        End Get
        Set(ByVal value As EffectParameter)
            Parameters(Index) = value
        End Set
    End Property

    <Browsable(False)> _
    Default Public ReadOnly Property Parameter(ByVal ParamName As String) As EffectParameter
        Get
            ' Case-sensitive and first match wins; returns Nothing when absent. For example,
            ' "worldmatrix" finds nothing here when the parameter is named "WorldMatrix", while
            ' GetParameterIndex finds it.
            For a As Integer = 0 To Parameters1.Count - 1
                If Parameters(a).Name = ParamName Then
                    Return Parameters(a)
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Function GetParameterIndex(ByVal ParameterName As String) As Integer
        ' Both sides are lower-cased, so this lookup ignores case, unlike the string indexer; -1
        ' means no parameter has that name.
        Dim a As String = ParameterName.ToLower
        For b As Integer = 0 To Parameters1.Count - 1
            If Parameters(b).Name.ToLower = a Then
                Return b
            End If
        Next
        Return -1
    End Function
#End Region

#Region "New"
    Public Sub New()
        ' Neither constructor compiles anything; FX stays Nothing until one of the Create
        ' overloads runs.
        Quad = New ScreenAlignedQuad()
    End Sub

    Public Sub New(ByVal FilePath As String)
     
        FilePath1 = FilePath
        Quad = New ScreenAlignedQuad()
    End Sub
#End Region

#Region "Create"

    ''' <summary>
    ''' Leaving CompileFlags out gives the enum's zero value, meaning no flags. CompilationErrors is
    ''' overwritten on each call and comes back holding compiler output plus any parameter-loading
    ''' messages.
    ''' </summary>
    Public Sub Create(ByVal Stream As Stream, Optional ByRef CompilationErrors As String = "", Optional ByVal CompileFlags As ShaderFlags = Nothing)

        ' Teardown runs only after a successful Create, because a failed Create leaves Created1
        ' False. A failed attempt therefore leaves its stream in streambackup, which is why the
        ' check after this block exists.
        If Created1 Then
            If Not FX Is Nothing Then
                If Not (FX.Disposed) Then FX.Dispose()
                FX = Nothing
            End If

            For i As Integer = 0 To Parameters1.Count - 1
                Parameters1(i) = Nothing
            Next

            Parameters1.Clear()

            For i As Integer = 0 To Techniques1.Count - 1
                Techniques1(i) = Nothing
            Next

            Techniques1.Clear()

            ' Each Dispose call is wrapped so that a failure while releasing one resource does not
            ' stop the rest of the teardown.
            If Not Compiled Is Nothing Then
                Try
                    Compiled.Dispose()
                Catch ex As Exception

                End Try
                Compiled = Nothing
            End If

            If Not FXCompiler Is Nothing Then
                If Not FXCompiler.Disposed Then FXCompiler.Dispose()
                FXCompiler = Nothing
            End If

            IsSasCompliant = False
            SasVersion = -1

            If Not streambackup Is Nothing Then
                Try
                    streambackup.Dispose()
                Catch ex As Exception

                End Try
                streambackup = Nothing
            End If

            If Not StreamReader Is Nothing Then


                Try
                    StreamReader.Dispose()
                Catch ex As Exception

                End Try
                StreamReader = Nothing
            End If

        End If

        ' Set after the teardown, so the teardown disposes the previous stream and not this one.
        ' A stream kept by a failed compile had no teardown, so it is released here.
        If Not streambackup Is Nothing AndAlso Not streambackup Is Stream Then
            Try
                streambackup.Dispose()
            Catch ex As Exception

            End Try
        End If
        streambackup = Stream
       
        ' Cleared before compiling so that text from an earlier call cannot leak into this call's
        ' error or warning decision.
        CompilationErrors = ""
        ' Any exception from the compiler is swallowed and leaves FX as Nothing, so the test below
        ' turns it into NimbusEffectException carrying whatever error text was produced.
        Try
            FX = Direct3D.Effect.FromStream(StrongInternals.CoreReference.Direct3DDevice, Stream, Nothing, Nothing, CompileFlags, Nothing, CompilationErrors)
        Catch ex As Exception

        End Try
        If FX Is Nothing Then
            Debugger.Log(1, "Effect", "Errors: " & CompilationErrors)
            Created1 = False
            Throw New NimbusEffectException(CompilationErrors)
        End If

       
        ' Created1 is set before the warning check, so a caller that catches
        ' NimbusEffectWarningException still holds a usable effect with its parameters and
        ' techniques loaded.
        LoadParameters(CompilationErrors)
        LoadTechniques(CompilationErrors)
        Created1 = True

        If CompilationErrors <> "" Then
            Debugger.Log(1, "Effect", "Errors: " & CompilationErrors)
            Throw New NimbusEffectWarningException(CompilationErrors)
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the stream overload, except Nothing or empty source is rejected with
    ''' NimbusException before any state changes, and no stream is kept.
    ''' </summary>
    Public Sub Create(ByVal Shader As String, Optional ByRef CompilationErrors As String = "", Optional ByVal CompileFlags As ShaderFlags = Nothing)

        If Shader Is Nothing Then Throw New NimbusException("")
        If Shader = "" Then Throw New NimbusException("")



        ' Stored before the compile, so EffectString returns this text even when compilation then
        ' fails.
        stringbackup = Shader

        CompilationErrors = ""

        If Created1 Then
            If Not FX Is Nothing Then
                If Not (FX.Disposed) Then FX.Dispose()
                FX = Nothing
            End If

            For i As Integer = 0 To Parameters1.Count - 1
                Parameters1(i) = Nothing
            Next

            Parameters1.Clear()

            For i As Integer = 0 To Techniques1.Count - 1
                Techniques1(i) = Nothing
            Next

            Techniques1.Clear()

            If Not Compiled Is Nothing Then
                Try
                    Compiled.Dispose()
                Catch ex As Exception

                End Try
                Compiled = Nothing
            End If

            If Not FXCompiler Is Nothing Then
                If Not FXCompiler.Disposed Then FXCompiler.Dispose()
                FXCompiler = Nothing
            End If

            IsSasCompliant = False
            SasVersion = -1

            ' This also drops a stream left by an earlier Create(Stream), so after a string
            ' compile streambackup is Nothing.
            If Not streambackup Is Nothing Then
                Try
                    streambackup.Dispose()
                Catch ex As Exception

                End Try
                streambackup = Nothing
            End If

            If Not StreamReader Is Nothing Then


                Try
                    StreamReader.Dispose()
                Catch ex As Exception

                End Try
                StreamReader = Nothing
            End If

        End If

        Try
            FX = Direct3D.Effect.FromString(StrongInternals.CoreReference.Direct3DDevice, Shader, Nothing, Nothing, CompileFlags, Nothing, CompilationErrors)
        Catch ex As Exception

        End Try

        If FX Is Nothing Then
            Debugger.Log(1, "Effect", "Errors: " & CompilationErrors)
            Created1 = False
            Throw New NimbusEffectException(CompilationErrors)
        End If

        LoadParameters(CompilationErrors)

        LoadTechniques(CompilationErrors)

        Created1 = True

        If CompilationErrors <> "" Then
            Debugger.Log(1, "Effect", "Errors: " & CompilationErrors)
            Throw New NimbusEffectWarningException(CompilationErrors)
        End If
    End Sub

    ''' <summary>
    ''' Compiles the file at FilePath1 with no compile flags. Its includes are expanded relative to
    ''' the file's own directory, and include errors go at the front of the error text.
    ''' </summary>
    Public Sub Create() Implements IResource.Create

        Dim OutputErrors As String
        Dim IncludeErrors As String = ""

        If Created1 Then
            If Not FX Is Nothing Then
                If Not (FX.Disposed) Then FX.Dispose()
                FX = Nothing
            End If

            For i As Integer = 0 To Parameters1.Count - 1
                Parameters1(i) = Nothing
            Next

            Parameters1.Clear()

            For i As Integer = 0 To Techniques1.Count - 1
                Techniques1(i) = Nothing
            Next

            Techniques1.Clear()

            If Not Compiled Is Nothing Then
                Try
                    Compiled.Dispose()
                Catch ex As Exception

                End Try
                Compiled = Nothing
            End If

            If Not FXCompiler Is Nothing Then
                If Not FXCompiler.Disposed Then FXCompiler.Dispose()
                FXCompiler = Nothing
            End If

            IsSasCompliant = False
            SasVersion = -1

            If Not streambackup Is Nothing Then
                Try
                    streambackup.Dispose()
                Catch ex As Exception

                End Try
                streambackup = Nothing
            End If

            If Not StreamReader Is Nothing Then


                Try
                    StreamReader.Dispose()
                Catch ex As Exception

                End Try
                StreamReader = Nothing
            End If

        End If

        ' Reset here; the compiler writes its errors into this string through its ByRef argument.
        OutputErrors = ""

        Try
            ' A missing file puts a not-found message in OutputErrors and leaves FX as Nothing,
            ' which produces NimbusEffectException below.
            If File.Exists(FilePath1) Then

                ' Goes through the EffectString setter, so stringbackup briefly holds the raw file
                ' text before the expanded text replaces it.
                EffectString = File.ReadAllText(FilePath1)
                ' PerformInclude rewrites its first argument in place, so it works on this copy
                ' and the expanded result is stored only after the compile call.
                Dim CopyString As String = stringbackup
                ' The trailing backslash lets a relative include name be appended directly, so
                ' "lib.fxh" becomes "<dir>\lib.fxh".
                PerformInclude(CopyString, System.IO.Path.GetDirectoryName(FilePath1) & "\", IncludeErrors)

                FX = Direct3D.Effect.FromString(StrongInternals.CoreReference.Direct3DDevice, CopyString, Nothing, Nothing, Nothing, Nothing, OutputErrors)
                EffectString = CopyString
            Else
                OutputErrors = "File: " & FilePath1 & " Not Found"
            End If
        Catch ex As Exception

        End Try
        ' The compiler writes its own errors over OutputErrors, so the include errors go first.
        OutputErrors = IncludeErrors & OutputErrors

        ' Any exception in the block above, including a failed read of an include file in the
        ' effect's folder, lands in the empty catch and shows up only as FX being Nothing.
        If FX Is Nothing Then
            Debugger.Log(1, "Effect", "Errors: " & OutputErrors)
            Created1 = False
            Throw New NimbusEffectException(OutputErrors)
        End If


        LoadParameters(OutputErrors)
        LoadTechniques(OutputErrors)
        Created1 = True

        If OutputErrors <> "" Then
            Debugger.Log(1, "Effect", "Errors: " & OutputErrors)
            Throw New NimbusEffectWarningException(OutputErrors)
        End If
    End Sub
#End Region

#Region "Clone"

    ''' <summary>
    ''' Any exception while copying is swallowed, so the caller still gets a copy, possibly only
    ''' partly filled.
    ''' </summary>
    Public Function Clone() As Effect
        Clone = New Effect

        Try
            Dim ErrorString As String = ""


            ' When Name is Nothing or empty, both the copy and this instance are set to "Effect".
            If Name Is Nothing Then
                Clone.Name = "Effect"
                Name = "Effect"
            ElseIf Name <> "" Then
                Clone.Name = Name
            Else
                Clone.Name = "Effect"
                Name = "Effect"
            End If
            Clone.FilePath1 = FilePath1
            Clone.stringbackup = stringbackup
            If Not streambackup Is Nothing Then
                Clone.streambackup = streambackup
            End If

            ' The copy gets its own device effect, and its parameters and techniques are reloaded
            ' from it, so their handles belong to the copy; load errors go to a local string and
            ' are dropped.
            If Not FX Is Nothing Then Clone.FX = FX.Clone(StrongInternals.CoreReference.DeviceVar)
            If Created1 Then Clone.Created1 = True
            If Enabled Then Clone.Enabled = Enabled


            If Not FX Is Nothing Then
                Clone.LoadParameters(ErrorString)
                Clone.LoadTechniques(ErrorString)
            End If

        Catch ex As Exception

        End Try
    End Function


    ''' <summary>
    ''' Expands #include directives in place. Each directive is removed and replaced by the named
    ''' file's text wrapped in newlines, and scanning resumes at the same position. A directive with
    ''' no delimited name is stepped over and kept. Nested includes are resolved against
    ''' EffectFilePath, the top effect's folder, not the folder of the file that contains them.
    ''' </summary>
    Private Sub PerformInclude(ByRef EffectFile As String, ByVal EffectFilePath As String, ByRef CompilationErrors As String)

        Dim searchInt As Integer = 0
        Do
            ' The search ends once IndexOf returns -1, which is the loop's exit condition.
            searchInt = EffectFile.IndexOf("#include", searchInt)

            If searchInt >= 0 Then
                ' The name runs from the first "<" or quote after the directive to its closing ">"
                ' or quote, on the directive's line; a directive without them is left as it is.
                Dim lineEnd As Integer = EffectFile.IndexOf(vbLf, searchInt)
                ' A directive on the last line has no line feed after it, so the end of the text
                ' bounds the search.
                If lineEnd < 0 Then lineEnd = EffectFile.Length
                Dim searchIntOpen As Integer = EffectFile.IndexOfAny(New Char() {"<"c, """"c}, searchInt, lineEnd - searchInt)
                Dim searchIntEnd As Integer = -1
                If searchIntOpen >= 0 AndAlso EffectFile.Chars(searchIntOpen) = """"c Then
                    searchIntEnd = EffectFile.IndexOf(""""c, searchIntOpen + 1, lineEnd - searchIntOpen - 1)
                ElseIf searchIntOpen >= 0 Then
                    searchIntEnd = EffectFile.IndexOf(">"c, searchIntOpen + 1, lineEnd - searchIntOpen - 1)
                End If
                If searchIntEnd < 0 Then
                    searchInt += "#include".Length
                    Continue Do
                End If

                ' Worked example: "#include \"a.fx\"" at 10 has its open quote at 19 and close at
                ' 24, so the slice is 15 characters. _startPos is 9, and Substring(10, 15 - 9 - 2)
                ' gives "a.fx".
                Dim IncludeName As String = EffectFile.Substring(searchInt, searchIntEnd - searchInt + 1)
                Dim _startPos As Integer = searchIntOpen - searchInt
                IncludeName = IncludeName.Substring(_startPos + 1, IncludeName.Length - _startPos - 2)
                ' Doubled slashes and doubled backslashes both collapse to one backslash, so
                ' "fx//lib.fxh" becomes "fx\lib.fxh".
                If (IncludeName.Contains("//")) Then
                    IncludeName = IncludeName.Replace("//", "\")
                End If
                If (IncludeName.Contains("\\")) Then
                    IncludeName = IncludeName.Replace("\\", "\")
                End If
                Dim includeFile As String = ""

                ' The name is tried first as given, which for a relative name means the process's
                ' current directory, then under the effect file's folder. If both miss, a
                ' not-found line is appended and the directive is removed with nothing inserted.
                If Not File.Exists(IncludeName) Then
                    If File.Exists(EffectFilePath & IncludeName) Then
                        IncludeName = EffectFilePath & IncludeName
                        includeFile = File.ReadAllText(IncludeName)
                        IncludeOnce(includeFile, IncludeName, EffectFilePath, CompilationErrors)
                    Else
                        CompilationErrors &= "Includ file: " & IncludeName & " ---> WAS NOT FOUND" & vbNewLine
                    End If
                Else
                    ' In this branch a read failure is reported with the same not-found message
                    ' rather than an exception.
                    Try
                        includeFile = File.ReadAllText(IncludeName)
                        IncludeOnce(includeFile, IncludeName, EffectFilePath, CompilationErrors)
                    Catch ex As System.Exception
                        CompilationErrors &= "Includ file: " & IncludeName & " ---> WAS NOT FOUND" & vbNewLine
                    End Try

                End If

                ' Removes from '#' through the closing delimiter only, so any text after it on the
                ' same line stays in place.
                EffectFile = EffectFile.Remove(searchInt, searchIntEnd - searchInt + 1)

                If Not includeFile = "" Then
                    ' The newlines keep the inserted text off the lines around the directive.
                    EffectFile = EffectFile.Insert(searchInt, vbNewLine & includeFile & vbNewLine)
                End If
            End If
        Loop Until searchInt <= -1


    End Sub

    ' Full paths of the include files currently being expanded.
    Private IncludeStack As New List(Of String)

    ' Expands the includes of a file unless that file is already being expanded.
    Private Sub IncludeOnce(ByRef includeFile As String, ByVal IncludeName As String, ByVal EffectFilePath As String, ByRef CompilationErrors As String)
        ' Full, lower-cased paths let different spellings of one file match, such as a relative
        ' name and its absolute form.
        Dim FullName As String = Path.GetFullPath(IncludeName).ToLowerInvariant()
        ' A file already being expanded higher up is replaced by nothing, so a cycle such as a
        ' including b including a inserts the inner a as empty text instead of recursing forever.
        If IncludeStack.Contains(FullName) Then
            includeFile = ""
            Return
        End If
        IncludeStack.Add(FullName)
        Try
            PerformInclude(includeFile, EffectFilePath, CompilationErrors)
        Finally
            ' Removed in Finally so an exception cannot leave a stale entry that would blank that
            ' file in a later Create.
            IncludeStack.Remove(FullName)
        End Try
    End Sub
#End Region

#Region "Parameters"
    ''' <summary>
    ''' Appends one EffectParameter for each top-level parameter of FX whose class and type it
    ''' handles; it never clears Parameters1, so callers need an empty list first. FX must be set.
    ''' Failures are per parameter: the parameter is skipped, and only invalid casts add text to
    ''' compilationerrors.
    ''' </summary>
    Friend Sub LoadParameters(ByRef compilationerrors As String)


        For i As Integer = 0 To FX.Description.Parameters - 1
            ' A Nothing parent handle indexes the effect's top-level parameters.
            Dim ParamHandle As EffectHandle = FX.GetParameter(Nothing, i)
            Dim parameterDescription As Direct3D.ParameterDescription = FX.GetParameterDescription(ParamHandle)

            Dim Value As Object
            Dim paramType As EffectParameterType
            Try
                Value = Nothing
                ' Shader and sampler parameters never get a wrapper.
                If parameterDescription.Type = ParameterType.PixelShader Then Continue For
                If parameterDescription.Type = ParameterType.Sampler Then Continue For
                If parameterDescription.Type = ParameterType.Sampler1D Then Continue For
                If parameterDescription.Type = ParameterType.Sampler2D Then Continue For
                If parameterDescription.Type = ParameterType.Sampler3D Then Continue For
                If parameterDescription.Type = ParameterType.SamplerCube Then Continue For
                If parameterDescription.Type = ParameterType.VertexShader Then Continue For


                Select Case parameterDescription.Class
                    Case ParameterClass.MatrixRows
                        ' Only 4x4 row-major matrices are kept; a failed read still adds the
                        ' parameter, with Value left as Nothing.
                        If parameterDescription.Columns = 4 And parameterDescription.Rows = 4 Then
                            paramType = EffectParameterType.Matrix4x4
                            Try
                                Value = CType(FX.GetValueMatrix(ParamHandle), Matrix)
                            Catch ex As Exception

                            End Try
                        Else
                            Continue For
                        End If
                    Case ParameterClass.Object
                        ' Texture objects carry no value here; plain, 1D and 2D textures all map
                        ' to EffectParameterType.Texture.
                        If parameterDescription.Type = ParameterType.Texture Then
                            paramType = EffectParameterType.Texture
                        ElseIf parameterDescription.Type = ParameterType.Texture1D Then
                            paramType = EffectParameterType.Texture
                        ElseIf parameterDescription.Type = ParameterType.Texture2D Then
                            paramType = EffectParameterType.Texture
                        ElseIf parameterDescription.Type = ParameterType.Texture3D Then
                            paramType = EffectParameterType.Texture3D
                        ElseIf parameterDescription.Type = ParameterType.TextureCube Then
                            paramType = EffectParameterType.TextureCube
                        Else
                            Continue For
                        End If
                    Case ParameterClass.Scalar
                        If parameterDescription.Type = ParameterType.Boolean Then
                            ' Scalars count as arrays only when Elements > 1, so "float a[1]"
                            ' loads as a single value; vectors below count as arrays from Elements
                            ' > 0.
                            If parameterDescription.Elements > 1 Then
                                paramType = EffectParameterType.ArrayBoolean
                                Value = FX.GetValueBooleanArray(ParamHandle, parameterDescription.Elements)
                            Else
                                paramType = EffectParameterType.Boolean
                                Value = FX.GetValueBoolean(ParamHandle)
                            End If
                        ElseIf parameterDescription.Type = ParameterType.Float Then
                            If parameterDescription.Elements > 1 Then
                                paramType = EffectParameterType.ArraySingle
                                Value = FX.GetValueFloatArray(ParamHandle, parameterDescription.Elements)
                            Else
                                paramType = EffectParameterType.Single
                                Value = FX.GetValueFloat(ParamHandle)
                            End If
                        ElseIf parameterDescription.Type = ParameterType.Integer Then
                            If parameterDescription.Elements > 1 Then
                                paramType = EffectParameterType.ArrayInt
                                Value = FX.GetValueIntegerArray(ParamHandle, parameterDescription.Elements)
                            Else
                                paramType = EffectParameterType.Integer
                                Value = FX.GetValueInteger(ParamHandle)
                            End If
                        Else
                            Continue For
                        End If
                    Case ParameterClass.Vector
                        If parameterDescription.Type = ParameterType.Float Then
                            ' This throw is caught by the generic catch below, which only logs it,
                            ' so single-column float vectors are left out of Parameters1 and no
                            ' error text is added.
                            If parameterDescription.Columns = 1 Then
                                paramType = EffectParameterType.ArraySingle
                                Throw New System.Exception("Error while loading parameter values " & ControlChars.NewLine & _
                                                            " Parameter Type: " & parameterDescription.Type.ToString & ControlChars.NewLine & _
                                                            "Parameter Class: " & parameterDescription.Class.ToString & ControlChars.NewLine & _
                                                            "Number of elements: " & parameterDescription.Elements.ToString)

                            ElseIf parameterDescription.Columns = 2 Then

                                If parameterDescription.Elements > 0 Then
                                    paramType = EffectParameterType.Vector2Array
                                    ' Array elements are read as Vector4s and only X and Y are
                                    ' copied into the Vector2 array, which has one slot per
                                    ' element.
                                    Dim aux() As Vector4 = Vector4.FromDirectXVector4Array(FX.GetValueVectorArray(ParamHandle, parameterDescription.Elements))
                                    Dim v2 As Vector2() = New Vector2(0 To parameterDescription.Elements - 1) {}
                                    For j As Integer = 0 To aux.Length - 1
                                        v2(j).X = aux(j).X
                                        v2(j).Y = aux(j).Y
                                    Next
                                    Value = v2
                                Else
                                    paramType = EffectParameterType.Vector2

                                    ' Non-array vectors are read as Columns floats, here 2, and
                                    ' converted through the Vector2 conversion operator.
                                    Dim array As Single() = FX.GetValueFloatArray(ParamHandle, parameterDescription.Columns)
                                    Value = CType(array, Vector2)
                                End If
                            ElseIf parameterDescription.Columns = 3 Then
                                If parameterDescription.Elements > 0 Then
                                    paramType = EffectParameterType.Vector3Array
                                    Value = Vector3.FromDirectXVector4Array(FX.GetValueVectorArray(ParamHandle, parameterDescription.Elements))
                                Else
                                    paramType = EffectParameterType.Vector3

                                    Dim array As Single() = FX.GetValueFloatArray(ParamHandle, parameterDescription.Columns)
                                    Value = CType(array, Vector3)
                                End If
                            ElseIf parameterDescription.Columns = 4 Then
                                If parameterDescription.Elements > 0 Then
                                    paramType = EffectParameterType.Vector4Array
                                    Value = Vector4.FromDirectXVector4Array(FX.GetValueVectorArray(ParamHandle, parameterDescription.Elements))
                                Else
                                    paramType = EffectParameterType.Vector4

                                    Value = CType(FX.GetValueVector(ParamHandle), Vector4)
                                End If
                            Else
                                Continue For
                            End If
                        Else
                            Continue For
                        End If
                    Case ParameterClass.MatrixColumns
                        Continue For
                    Case Else
                        Continue For
                End Select

                ' The parameter is given this Effect as its owner along with its type; the handle
                ' identifies it inside FX.
                Dim EffectParameter1 As New EffectParameter(Me, paramType)


                EffectParameter1.Handle = ParamHandle
                EffectParameter1.Name1 = parameterDescription.Name
                ' A missing semantic is stored as an empty string rather than Nothing.
                If parameterDescription.Semantic Is Nothing Then
                    EffectParameter1.Semantic1 = ""
                Else
                    EffectParameter1.Semantic1 = parameterDescription.Semantic
                End If

                EffectParameter1.Value1 = Value
                EffectParameter1.ParameterType = paramType


                LoadAnnotations(EffectParameter1, parameterDescription, compilationerrors)

                ' A string annotation named "uiname" or "name", in any case, sets Name2; if
                ' several match, the last one wins.
                For a As Integer = 0 To EffectParameter1.Annotat.Count - 1
                    Dim tempAnnotation As Annotation = EffectParameter1.Annotat(a)
                    If tempAnnotation.Name.ToLower = "uiname" Or tempAnnotation.Name.ToLower = "name" Then
                        If TypeOf tempAnnotation.Value Is String AndAlso Not tempAnnotation.Value Is Nothing Then

                            EffectParameter1.Name2 = CType(tempAnnotation.Value, String)
                        End If
                    End If
                Next
                ' Reached only when nothing above threw, so a parameter is either added complete
                ' or not at all.
                Parameters1.Add(EffectParameter1)

            Catch ex As InvalidCastException

                ' Only an invalid cast adds a line naming the parameter to compilationerrors,
                ' which makes Create throw its warning exception; null references and other
                ' exceptions are only logged to the debugger.
                Debugger.Log(0, "Invalid Cast Exception", ex.Source)
                Debugger.Log(0, "Invalid Cast Exception", ex.StackTrace)
                compilationerrors &= "Parameter: " & parameterDescription.Name & "There was an error loading the semantics or value for this parameter. Please contact Contoso Graphics about this." & ControlChars.NewLine
            Catch ex As NullReferenceException
                Debugger.Log(0, "Invalid Cast Exception", ex.Source)
                Debugger.Log(0, "Invalid Cast Exception", ex.StackTrace)
            Catch ex As Exception
                Debugger.Log(0, "Invalid Cast Exception", ex.Source)
                Debugger.Log(0, "Invalid Cast Exception", ex.StackTrace)
            End Try

        Next
    End Sub

#End Region

End Class
