' Models an effect technique and the command scripts that drive its rendering. A Technique holds
' its passes, its annotations and an optional TechniqueScript. The script is a flat list of
' Command objects; a LoopCommand keeps its own nested list, which must end with a LoopEndCommand.
' TechniqueScript.CurrentCommand returns one command per call. While the current entry is a loop
' it hands control to that loop until the loop gives back its closing command, then moves to the
' next entry, wrapping to the start after the last one. ResetCounters rewinds the script and every
' top-level loop, and Dispose disposes each command before clearing the lists.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
''' <summary>
''' Represents a technique in the effect library, can contain more than one passes
''' </summary>
''' <remarks></remarks>
Public Class Technique

    Friend Name1 As String

    ''' <summary>
    ''' Native handle of this technique inside the owning effect; Active compares it by reference
    ''' with the effect's current technique.
    ''' </summary>
    Friend Handle As Direct3D.EffectHandle

    ''' <summary>
    ''' Owning effect, needed so Active can read and change which technique is current.
    ''' </summary>
    Private owner1 As Effect

    Friend Annotat As New List(Of Annotation)

    ''' <summary>
    ''' Represents the list of annotation objects defined in this 
    ''' effectTechnique declaration
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Annotations() As List(Of Annotation)
        Get
            Return Annotat
        End Get
    End Property


    Friend Passesdesc As New List(Of Pass)


    ''' <summary>
    ''' Optional command script; Nothing when the technique declares none.
    ''' </summary>
    Friend Script As TechniqueScript


    ''' <summary>
    ''' Creates a new instance of the technique class
    ''' </summary>
    ''' <param name="Owner"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal Owner As Effect)
        owner1 = Owner

    End Sub
    ''' <summary>
    ''' Passes the index of an effectPass that you wish to retrieve, and returns its referenced pass object
    ''' </summary>
    ''' <param name="Index"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Property Item(ByVal Index As Integer) As Pass
        Get
            Return Passesdesc(Index)
        End Get
        Set(ByVal value As Pass)
            Passesdesc(Index) = value
        End Set
    End Property

    ''' <summary>
    ''' Represents a list of passes in the Technique
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Passes() As List(Of Pass)
        Get
            Return Passesdesc
        End Get
    End Property




    ''' <summary>
    ''' Represents the name of the technique
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property Name() As String
        Get
            Return Name1
        End Get
    End Property


    ''' <summary>
    ''' Represents the number of passes in the Technique
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property NumberOfPasses() As Integer
        Get
            Return Passesdesc.Count
        End Get
    End Property

    ''' <summary>
    ''' True if the technique is set as active
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Property Active() As Boolean
        Get
            ' Reference comparison, so this is True only when the effect's current technique
            ' handle is this very object.
            Return Handle Is owner1.FX.Technique

        End Get
        Set(ByVal value As Boolean)
            ' Setting False does nothing; a technique is only deactivated by activating another
            ' one through the owner, looked up by name.
            If value = True Then
                owner1.SetActiveTequnique(Me.Name1)
            End If

        End Set
    End Property
End Class


''' <summary>
''' Steps through a technique's script commands, keeping its position between calls so each render
''' call can fetch the next command.
''' </summary>
Friend Class TechniqueScript
    Implements IDisposable

    Public Commands As New List(Of Command)
    ''' <summary>
    ''' Position of the next top-level command; when it points at a loop it stays there until that
    ''' loop finishes.
    ''' </summary>
    Private currentIndex As Integer

    Private disposedValue As Boolean


    Public ReadOnly Property Disposed() As Boolean
        Get

            Return disposedValue

        End Get

    End Property

    Public Function CurrentCommand() As Command
        ' Wraps to the first command once the end is passed, so the script repeats; the list must
        ' hold at least one command because Commands(0) is read after wrapping.
        If currentIndex >= Commands.Count Then
            currentIndex = 0
        End If

        ' A loop entry is not consumed directly; the loop returns its inner commands one by one
        ' while currentIndex stays put.
        If Commands(currentIndex).Type = CommandType.Loop Then
            Dim cmd As Command = CType(Commands(currentIndex), LoopCommand).CurrentCommand

            ' The loop returns its LoopEnd only after all repetitions, so its counters are
            ' cleared, the script moves past it, and the recursion hands the caller the following
            ' real command instead of the LoopEnd.
            If cmd.Type = CommandType.LoopEnd Then
                CType(Commands(currentIndex), LoopCommand).ResetCounters()

                currentIndex += 1
                Return CurrentCommand()
            End If
            Return cmd
        Else

            currentIndex += 1
            Return Commands(currentIndex - 1)
        End If

    End Function


    ''' <summary>
    ''' Reads the upcoming command without moving currentIndex; for a loop it asks the loop's own
    ''' PeekCurrent.
    ''' </summary>
    Public ReadOnly Property PeekCurrent() As Command
        Get
            If Commands(currentIndex).Type = CommandType.Loop Then
                Return CType(Commands(currentIndex), LoopCommand).PeekCurrent
            End If
            Return Commands(currentIndex)
        End Get

    End Property
    ''' <summary>
    ''' Rewinds the script and every top-level loop, so the next CurrentCommand starts again at the
    ''' first command.
    ''' </summary>
    Public Sub ResetCounters()
        currentIndex = 0
        For i As Integer = 0 To Commands.Count - 1

            If Commands(i).Type = CommandType.Loop Then
                CType(Commands(i), LoopCommand).ResetCounters()
            End If
        Next
    End Sub
    ''' <summary>
    ''' Counts pass commands at the top level plus, for each loop, the pass commands placed directly
    ''' inside it times its repeat count; passes inside nested loops are not counted.
    ''' </summary>
    Public ReadOnly Property NumberOfPasses() As Integer
        Get
            Dim i As Integer
            Dim cnt As Integer
            Dim SmallPrec As Integer
            For i = 0 To Commands.Count - 1
                If Commands(i).Type = CommandType.Pass Then
                    cnt += 1
                ElseIf Commands(i).Type = CommandType.Loop Then
                    With CType(Commands(i), LoopCommand)
                        SmallPrec = 0

                        For j As Integer = 0 To .PrivateCommands.Count - 1
                            If .PrivateCommands(j).Type = CommandType.Pass Then
                                SmallPrec += 1
                            End If

                        Next

                        ' A loop adds passes only when its repeat value is a boxed Integer; for
                        ' example 1 top-level pass and a loop holding 2 passes with a value of 3
                        ' give 1 + 2 * 3 = 7.
                        If .RepetitionParameterIndex IsNot Nothing AndAlso .RepetitionParameterIndex.ParameterValue IsNot Nothing AndAlso TypeOf (.RepetitionParameterIndex.ParameterValue) Is Integer Then
                            cnt += SmallPrec * CInt(.RepetitionParameterIndex.ParameterValue)
                        End If

                    End With
                End If
            Next
            Return cnt
        End Get

    End Property

    Public Sub New()
    End Sub
    ''' <summary>
    ''' Disposes each command that is not yet disposed, then clears the list and drops it, so
    ''' Commands is Nothing afterwards.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Commands IsNot Nothing Then
                    For i As Integer = 0 To Commands.Count - 1
                        If Commands(i) IsNot Nothing Then
                            If Not Commands(i).Disposed Then
                                Commands(i).Dispose()
                            End If
                            Commands(i) = Nothing

                        End If


                    Next
                    Commands.Clear()

                    Commands = Nothing

                End If
            End If
        End If
        ' The flag is set even when disposing is False, so any later call does nothing.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class


''' <summary>
''' Command list of a single pass, plus the indices of the effect parameters it uses as render
''' targets.
''' </summary>
Friend Class PassScript
    Implements IDisposable

    Public Commands As New List(Of Command)
    Public Disposedvalue As Boolean
    Public Sub New()
    End Sub

    Public RenderTargetParameterIndices As New List(Of Integer)

    Sub Dispose() Implements IDisposable.Dispose
        If Disposedvalue = False Then
            If Commands IsNot Nothing Then
                For i As Integer = 0 To Commands.Count - 1
                    If Commands(i) IsNot Nothing Then
                        If Not Commands(i).Disposed Then Commands(i).Dispose()

                        Commands(i) = Nothing
                    End If


                Next
                Commands.Clear()
                Commands = Nothing

            End If
        End If
        Disposedvalue = True
    End Sub
End Class


''' <summary>
''' Base script command; Type tells callers which subclass to cast to, as TechniqueScript does for
''' loops.
''' </summary>
Friend Class Command
    Implements IDisposable

    Public Type As CommandType
    Private disposedValue As Boolean

    Sub New(ByVal CommandType As CommandType)
        Type = CommandType

    End Sub

    Public ReadOnly Property Disposed() As Boolean
        Get

            Return disposedValue

        End Get

    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Assigning Nothing resets the enum to its zero value.
                Type = Nothing
            End If

        End If
        Me.disposedValue = True


    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class

Friend Class PassCommand
    Inherits Command


    ''' <summary>
    ''' -1 marks a pass command whose pass has not been assigned.
    ''' </summary>
    Public PassIndex As Integer = -1
    Sub New()
        MyBase.New(CommandType.Pass)
    End Sub


    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        PassIndex = Nothing

    End Sub

End Class

''' <summary>
''' Switches rendering to a color or depth-stencil target held either as a texture or as a surface,
''' depending on IsSurface.
''' </summary>
Friend Class SetTargetCommand
    Inherits Command

    Public TargetParameterIndex As Integer = -1

    Public RenderTarget As Texture
    Public RenderTargetSurface As Surface
    Public IsSurface As Boolean
    Public RestoreTarget As Boolean
    Public TargetType As RenderTargetType = RenderTargetType.RenderColorTarget
    Public TargetIndex As Integer

    Public Enum RenderTargetType
        RenderColorTarget = 1
        DepthStencilTarget = 2
    End Enum

    Sub New(ByVal TypeOfTarget As RenderTargetType)
        MyBase.New(CommandType.SetRenderTarget)

        TargetType = TypeOfTarget
    End Sub
    ''' <summary>
    ''' Disposed is checked before the base call, since the base sets the flag, so the texture and
    ''' surface are released at most once.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Disposed = False Then


            If RenderTarget IsNot Nothing Then
                If Not RenderTarget.Disposed Then RenderTarget.Dispose()
                RenderTarget = Nothing
            End If
            If RenderTargetSurface IsNot Nothing Then
                If Not RenderTargetSurface.Disposed Then RenderTargetSurface.Dispose()
                RenderTargetSurface = Nothing
            End If

            TargetParameterIndex = Nothing
            TargetType = Nothing
            IsSurface = Nothing
            RestoreTarget = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class

Friend Class ClearCommand
    Inherits Command


    Public ClearColorParamIndex As Integer = -1
    Public ClearFlags As ClearFlags
    Public ClearDepthParamIndex As Integer = -1
    Public ClearStencilParamIndex As Integer = -1

    ''' <summary>
    ''' Copies only the parameter indices whose clear flag is set; for Target plus ZBuffer the color
    ''' and depth indices are copied and the stencil index stays -1.
    ''' </summary>
    Public Function Clone() As ClearCommand
        Dim cc As New ClearCommand
        If (ClearFlags And Direct3D.ClearFlags.Target) = Direct3D.ClearFlags.Target Then
            cc.ClearColorParamIndex = ClearColorParamIndex
        End If
        If (ClearFlags And Direct3D.ClearFlags.ZBuffer) = Direct3D.ClearFlags.ZBuffer Then
            cc.ClearDepthParamIndex = ClearDepthParamIndex
        End If
        If (ClearFlags And Direct3D.ClearFlags.Stencil) = Direct3D.ClearFlags.Stencil Then
            cc.ClearStencilParamIndex = ClearStencilParamIndex
        End If
        cc.ClearFlags = ClearFlags
        Return cc
    End Function

    Sub New()
        MyBase.New(CommandType.Clear)
    End Sub

End Class

''' <summary>
''' Repeats its inner commands a number of times read from an effect parameter; PrivateCommands must
''' end with a LoopEndCommand.
''' </summary>
Friend Class LoopCommand
    Inherits Command

    Public PrivateCommands As New List(Of Command)
    ''' <summary>
    ''' Effect parameter whose value is the repeat count; CurrentCommand converts it with CInt, so
    ''' it must be set before the loop runs.
    ''' </summary>
    Public RepetitionParameterIndex As EffectParameter = Nothing
    ''' <summary>
    ''' Optional parameter that receives the completed iteration count each time the loop wraps.
    ''' </summary>
    Public UpdateParameter As EffectParameter = Nothing

    Public CurrentIndex As Integer
    Public CurrentLoopCounter As Integer

    Public Sub ResetCounters()
        CurrentIndex = 0
        CurrentLoopCounter = 0
    End Sub

    ''' <summary>
    ''' With [A, B, LoopEnd] and a count of 2, successive calls return A, B, A, B and then LoopEnd,
    ''' after which both counters are back to zero.
    ''' </summary>
    Public Function CurrentCommand() As Command


        ' Reaching LoopEnd ends one iteration: the counter rises, UpdateParameter receives it, and
        ' the index wraps to the first inner command.
        If PrivateCommands(CurrentIndex).Type = CommandType.LoopEnd Then
            CurrentLoopCounter += 1
            If UpdateParameter IsNot Nothing Then
                UpdateParameter.ParameterValue = CurrentLoopCounter

            End If
            CurrentIndex = 0
        End If
        CurrentIndex += 1

        ' Checked after each step, so with a count of 0 the very first call returns the closing
        ' command.
        If CurrentLoopCounter >= CInt(RepetitionParameterIndex.ParameterValue) Then
            CurrentLoopCounter = 0

            CurrentIndex = 0
            'return the closing command of the loop and restart the loop on the next call
            Return PrivateCommands(PrivateCommands.Count - 1)

        End If
        Return PrivateCommands(CurrentIndex - 1)

    End Function

    ''' <summary>
    ''' Predicts the next inner command without changing any counter: at LoopEnd it gives LoopEnd
    ''' when the count is reached, otherwise the first inner command.
    ''' </summary>
    Public ReadOnly Property PeekCurrent() As Command
        Get
            If PrivateCommands(CurrentIndex).Type = CommandType.LoopEnd Then
                If CurrentLoopCounter >= CInt(RepetitionParameterIndex.ParameterValue) Then
                    Return PrivateCommands(CurrentIndex)
                Else
                    Return PrivateCommands(0)
                End If

            Else
                Return PrivateCommands(CurrentIndex)


            End If
        End Get

    End Property

    Sub New()
        MyBase.New(CommandType.Loop)

    End Sub

    ''' <summary>
    ''' Disposes every inner command, then clears the references and counters before the base marks
    ''' the loop disposed.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not Disposed AndAlso PrivateCommands IsNot Nothing Then
            For i As Integer = 0 To PrivateCommands.Count - 1

                If Not PrivateCommands(i).Disposed Then PrivateCommands(i).Dispose()
                PrivateCommands(i) = Nothing
            Next
            PrivateCommands.Clear()
            PrivateCommands = Nothing
            RepetitionParameterIndex = Nothing
            UpdateParameter = Nothing

            CurrentIndex = 0
            CurrentLoopCounter = 0
        End If
        MyBase.Dispose(disposing)
    End Sub
End Class

Friend Class CopySceneCommand
    Inherits Command

    Public Sub New()
        MyBase.New(CommandType.CopyScene)
    End Sub
End Class

Friend Class DrawBufferCommand
    Inherits Command

    Public Sub New()
        MyBase.New(CommandType.DrawBuffer)

    End Sub
End Class


Friend Class LoopEndCommand
    Inherits Command

    Sub New()
        MyBase.New(CommandType.LoopEnd)

    End Sub

End Class

Friend Class ScriptEndCommand
    Inherits Command

    Public Sub New()

        MyBase.New(CommandType.ScriptEnd)

    End Sub

End Class
