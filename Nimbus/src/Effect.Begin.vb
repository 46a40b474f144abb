' Wraps a Direct3D effect held in FX so that the engine can set parameters on it and run technique
' scripts before drawing. The parameter setters turn engine values (Color, vectors, texture
' resources, Boolean values) into the forms that Effect.SetValue accepts, either by name or by an
' existing handle. The conversion operators and functions wrap or unwrap the same Direct3D object.
' Begin walks the active technique's script commands (clears, scene copy, render-target changes,
' draw-buffer marking) up to the first pass, then starts the effect. Along the way it records what
' the script changed in the fields replacedColor, MaxReplacedTarget, replacesDepth and DrawBuffer.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Strings
Imports WindowsMediaLib
Imports Direct3D = Microsoft.DirectX.Direct3D

Partial Public Class Effect
    Implements IResource
#Region "State Variables"

#End Region
#Region "Methods"

    ''' <summary>
    ''' ColorValue.FromColor turns the packed Color into float RGBA components before the value is
    ''' sent to the effect.
    ''' </summary>
    Public Sub SetParameterFromHandle(ByVal Param As Direct3D.EffectHandle, ByVal Parameter As Color)
        Dim a As New Direct3D.ColorValue
        a = Direct3D.ColorValue.FromColor(Parameter)
        FX.SetValue(Param, a)
    End Sub
    ''' <summary>
    ''' Same conversion as the handle overload, but the parameter is looked up by name with
    ''' EffectHandle.FromString on every call; the handle overloads instead take a handle the caller
    ''' already holds.
    ''' </summary>
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As Color)
        Dim a As New Direct3D.ColorValue
        a = Direct3D.ColorValue.FromColor(Parameter)
        FX.SetValue(Direct3D.EffectHandle.FromString(ParamName), a)
    End Sub
    Public Sub SetParameterFromHandle(ByVal Param As Direct3D.EffectHandle, ByVal Parameter As Direct3D.ColorValue())
        FX.SetValue(Param, Parameter)
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As Direct3D.ColorValue())
        FX.SetValue(Direct3D.EffectHandle.FromString(ParamName), Parameter)
    End Sub
    ''' <summary>
    ''' The vector is sent as a three-element Single array in X, Y, Z order, so it fills a float3
    ''' component by component.
    ''' </summary>
    Public Sub SetParameterFromHandle(ByVal Param As Direct3D.EffectHandle, ByVal Parameter As Vector3)
        FX.SetValue(Param, New Single() {Parameter.X, Parameter.Y, Parameter.Z})
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As Vector3)
        FX.SetValue(Direct3D.EffectHandle.FromString(ParamName), New Single() {Parameter.X, Parameter.Y, Parameter.Z})
    End Sub
    ''' <summary>
    ''' Takes the fully qualified Microsoft.DirectX.Vector2, which must be a different type from the
    ''' unqualified Vector2 overload below, otherwise the two signatures would collide.
    ''' </summary>
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As Microsoft.DirectX.Vector2)
        FX.SetValue(Direct3D.EffectHandle.FromString(ParamName), New Single() {Parameter.X, Parameter.Y})
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As Direct3D.ColorValue)
        FX.SetValue(Direct3D.EffectHandle.FromString(ParamName), Parameter)
    End Sub
    Public Sub SetParameterFromHandle(ByVal Param As Direct3D.EffectHandle, ByVal Parameter As Vector2)
        FX.SetValue(Param, New Single() {Parameter.X, Parameter.Y})
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As Vector2)
        FX.SetValue(Direct3D.EffectHandle.FromString(ParamName), New Single() {Parameter.X, Parameter.Y})
    End Sub
    ''' <summary>
    ''' Each element goes through the engine Vector4's CType conversion into a new DirectX array of
    ''' the same length; an empty input gives a zero-length array, and a Nothing array throws when
    ''' Length is read.
    ''' </summary>
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As Vector4())
        Dim a(Parameter.Length - 1) As Microsoft.DirectX.Vector4
        For b As Integer = 0 To Parameter.Length - 1
            a(b) = CType(Parameter(b), Microsoft.DirectX.Vector4)
        Next
        FX.SetValue(Direct3D.EffectHandle.FromString(ParamName), a)
    End Sub
    Public Sub SetParameterFromHandle(ByVal Param As Direct3D.EffectHandle, ByVal Parameter As Vector4())
        Dim a(Parameter.Length - 1) As Microsoft.DirectX.Vector4
        For b As Integer = 0 To Parameter.Length - 1
            a(b) = CType(Parameter(b), Microsoft.DirectX.Vector4)
        Next
        FX.SetValue(Param, a)
    End Sub
    ''' <summary>
    ''' A single vector is passed after the same CType conversion used for the array overloads.
    ''' </summary>
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As Vector4)
        FX.SetValue(Direct3D.EffectHandle.FromString(ParamName), CType(Parameter, Microsoft.DirectX.Vector4))
    End Sub
    Public Sub SetParameterFromHandle(ByVal Param As Direct3D.EffectHandle, ByVal Parameter As Vector4)
        FX.SetValue(Param, CType(Parameter, Microsoft.DirectX.Vector4))
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As Boolean)
        FX.SetValue(Direct3D.EffectHandle.FromString(ParamName), Parameter)
    End Sub
    ''' <summary>
    ''' The effect receives the resource's underlying D3DTexture; a Nothing resource throws before
    ''' SetValue is reached.
    ''' </summary>
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As ITextureResource)
        FX.SetValue(Direct3D.EffectHandle.FromString(ParamName), Parameter.D3DTexture)
    End Sub
    Public Sub SetParameterFromHandle(ByVal Param As Direct3D.EffectHandle, ByVal Parameter As ITextureResource)
        FX.SetValue(Param, Parameter.D3DTexture)
    End Sub
    Public Sub SetParameterFromHandle(ByVal Param As Direct3D.EffectHandle, ByVal Parameter As Boolean)
        FX.SetValue(Param, Parameter)
    End Sub
    Public Sub SetEffectParameter(ByVal ParamName As String, ByVal Parameter As Boolean())
        FX.SetValue(Direct3D.EffectHandle.FromString(ParamName), Parameter)
    End Sub
    Public Sub SetParameterFromHandle(ByVal Param As Direct3D.EffectHandle, ByVal Parameter As Boolean())
        FX.SetValue(Param, Parameter)
    End Sub
    ''' <summary>
    ''' Pushes parameter values changed inside an active pass to the device; Direct3D needs this
    ''' between BeginPass and EndPass for those changes to take effect.
    ''' </summary>
    Public Sub CommitChanges()
        FX.CommitChanges()
    End Sub
    ''' <summary>
    ''' Unwraps to the same Direct3D effect object that FX holds, with no clone.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal Source As Effect) As Microsoft.DirectX.Direct3D.Effect
        Return Source.FX
    End Operator
    ''' <summary>
    ''' Wraps the given Direct3D effect by reference in a new Effect instance.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal Source As Microsoft.DirectX.Direct3D.Effect) As Effect
        Dim a As New Effect
        a.FX = Source
        Return a
    End Operator
    Public Shared Function FromDirect3DEffect(ByVal Source As Microsoft.DirectX.Direct3D.Effect) As Effect
        Dim a As New Effect
        a.FX = Source
        Return a
    End Function
    ''' <summary>
    ''' Unlike the shared overload and the CType operator, this returns a Clone made on the core
    ''' device, so later changes to it do not reach FX.
    ''' </summary>
    Public Function ToDirect3DEffect() As Microsoft.DirectX.Direct3D.Effect
        Return FX.Clone(StrongInternals.CoreReference.DeviceVar)
    End Function
    Public Shared Function ToDirect3DEffect(ByVal FX As Effect) As Microsoft.DirectX.Direct3D.Effect
        Return FX.FX
    End Function
    ''' <summary>
    ''' Returns 0 without calling FX.Begin when there are no techniques. When the active technique
    ''' has a script whose NumberOfPasses is positive, FX.Begin is still called but its result is
    ''' discarded. For example, a script reporting 3 passes makes Begin return 3. Without a script,
    ''' or with 0 passes, FX.Begin's own pass count is returned.
    ''' </summary>
    Public Function Begin(Optional ByVal Flags As Microsoft.DirectX.Direct3D.FX = Microsoft.DirectX.Direct3D.FX.None) As Integer
        If Techniques.Count = 0 Then Return 0
        Begined1 = True
        If Techniques(ActiveTechnique1).Script IsNot Nothing Then
            ' The return value is ignored here. Because FromPass is False, the walk stops in front
            ' of the first Pass command without consuming it.
            ApplyTechniqueScript()
            Dim Passes As Integer = Techniques(ActiveTechnique1).Script.NumberOfPasses
            If Passes > 0 Then
                FX.Begin(Flags)
                Return Passes
            End If
        End If
        Return FX.Begin(Flags)
    End Function
    ''' <summary>
    ''' Runs commands from the script's current position. Each iteration peeks the next command,
    ''' handles it, and consumes it through CurrentCommand, which the loop relies on to move
    ''' forward. The walk stops when a Pass or ScriptEnd command is at the front. With FromPass set,
    ''' the Pass command is consumed and its PassIndex is returned; in every other case the result
    ''' is -1.
    ''' </summary>
    Private Function ApplyTechniqueScript(Optional ByVal FromPass As Boolean = False) As Integer
        Dim CurrentCommand As Command = Techniques1(ActiveTechnique1).Script.PeekCurrent
        Dim TechniqueScript As TechniqueScript = Techniques1(ActiveTechnique1).Script
        Dim ScriptFinished As Boolean = False
        Do Until ScriptFinished
            ' A Pass or ScriptEnd already at the front matches no case, so the first iteration
            ' leaves it in place and the loop then stops.
            Select Case CurrentCommand.Type
                Case CommandType.Clear
                    Dim CurrentClearCommand As ClearCommand = TechniqueScript.CurrentCommand
                    ' Flags are compared by exact value, so each case clears one buffer, and
                    ' Device.Clear ignores the arguments that belong to the other buffers.
                    Select Case CurrentClearCommand.ClearFlags
                        Case Direct3D.ClearFlags.Target
                            ' An index of -1 means no parameter was bound, and the core BackColor
                            ' is used. An Integer parameter is treated as packed ARGB. A parameter
                            ' of any other type than Integer or Vector4 causes no clear.
                            If CurrentClearCommand.ClearColorParamIndex > -1 Then
                                If Parameters1(CurrentClearCommand.ClearColorParamIndex).ParameterType = EffectParameterType.Integer Then
                                    StrongInternals.CoreReference.DeviceVar.Clear(CurrentClearCommand.ClearFlags, CInt(Parameters1(CurrentClearCommand.ClearColorParamIndex).ParameterValue), 0, 0)
                                ElseIf Parameters1(CurrentClearCommand.ClearColorParamIndex).ParameterType = EffectParameterType.Vector4 Then
                                    Dim x As Vector4 = CType(Parameters1(CurrentClearCommand.ClearColorParamIndex).ParameterValue, Vector4)
                                    ' The Vector4 is read as r, g, b, a floats; for example (1, 0,
                                    ' 0, 1) becomes opaque red, &HFFFF0000, through ToArgb.
                                    Dim c As Color = Color.FromArgb(New Direct3D.ColorValue(x.X, x.Y, x.Z, x.W).ToArgb())
                                    StrongInternals.CoreReference.DeviceVar.Clear(CurrentClearCommand.ClearFlags, c, 0, 0)
                                End If
                            Else
                                StrongInternals.CoreReference.DeviceVar.Clear(CurrentClearCommand.ClearFlags, StrongInternals.CoreReference.BackColor, 0, 0)
                            End If
                        Case Direct3D.ClearFlags.Stencil
                            If CurrentClearCommand.ClearStencilParamIndex > -1 Then
                                StrongInternals.CoreReference.DeviceVar.Clear(CurrentClearCommand.ClearFlags, 0, 0, CInt(Parameters1(CurrentClearCommand.ClearStencilParamIndex).ParameterValue))
                            Else
                                StrongInternals.CoreReference.DeviceVar.Clear(CurrentClearCommand.ClearFlags, 0, 0, 0)
                            End If
                        Case Direct3D.ClearFlags.ZBuffer
                            If CurrentClearCommand.ClearDepthParamIndex > -1 Then
                                StrongInternals.CoreReference.DeviceVar.Clear(CurrentClearCommand.ClearFlags, 0, CSng(Parameters1(CurrentClearCommand.ClearDepthParamIndex).ParameterValue), 0)
                            Else
                                ' When no parameter is bound, depth is cleared to 1, the far end
                                ' of the depth range.
                                StrongInternals.CoreReference.DeviceVar.Clear(CurrentClearCommand.ClearFlags, 0, 1, 0)
                            End If
                        Case Direct3D.ClearFlags.Target Or Direct3D.ClearFlags.ZBuffer 'Target is color buffer
                    End Select
                Case CommandType.CopyScene
                    ' Consumes the command, renders the scene, then renders the post-process quad.
                    TechniqueScript.CurrentCommand()
                    StrongInternals.CoreReference.PostProcessQuad1.Scene.Render()
                    StrongInternals.CoreReference.PostProcessQuad1.Render(True)
                Case CommandType.SetRenderTarget
                    Dim CurrentSetTargetCommand As SetTargetCommand = TechniqueScript.CurrentCommand
                    ' Index 0 sets replacedColor, even when no surface is supplied. Higher indices
                    ' raise MaxReplacedTarget to the largest index seen: targets 2 then 1 leave it
                    ' at 2.
                    If CurrentSetTargetCommand.TargetType = SetTargetCommand.RenderTargetType.RenderColorTarget Then
                        If CurrentSetTargetCommand.TargetIndex = 0 Then
                            replacedColor = True
                            If CurrentSetTargetCommand.IsSurface Then
                                If CurrentSetTargetCommand.RenderTargetSurface IsNot Nothing Then
                                    StrongInternals.CoreReference.DeviceVar.SetRenderTarget(0, CurrentSetTargetCommand.RenderTargetSurface)
                                End If
                            Else
                                If CurrentSetTargetCommand.RenderTarget IsNot Nothing Then
                                    ' A render-target texture is bound through its top-level
                                    ' surface; a Nothing target leaves the device's binding as it
                                    ' was.
                                    StrongInternals.CoreReference.DeviceVar.SetRenderTarget(0, CurrentSetTargetCommand.RenderTarget.GetSurfaceLavel(0))
                                End If
                            End If
                        Else
                            MaxReplacedTarget = Math.Max(MaxReplacedTarget, CurrentSetTargetCommand.TargetIndex)
                            If CurrentSetTargetCommand.IsSurface Then
                                If CurrentSetTargetCommand.RenderTargetSurface IsNot Nothing Then
                                    StrongInternals.CoreReference.DeviceVar.SetRenderTarget(CurrentSetTargetCommand.TargetIndex, CurrentSetTargetCommand.RenderTargetSurface)
                                End If
                            Else
                                If CurrentSetTargetCommand.RenderTarget IsNot Nothing Then
                                    StrongInternals.CoreReference.DeviceVar.SetRenderTarget(CurrentSetTargetCommand.TargetIndex, CurrentSetTargetCommand.RenderTarget.GetSurfaceLavel(0))
                                End If
                            End If
                        End If
                    ElseIf CurrentSetTargetCommand.TargetType = SetTargetCommand.RenderTargetType.DepthStencilTarget Then
                        ' replacesDepth reflects only the latest depth command: it is True when a
                        ' surface was actually assigned. When the surface is Nothing, the device's
                        ' depth-stencil surface is left unchanged and the flag is set to False.
                        If CurrentSetTargetCommand.IsSurface Then
                            If CurrentSetTargetCommand.RenderTargetSurface IsNot Nothing Then
                                replacesDepth = True
                                StrongInternals.CoreReference.DeviceVar.DepthStencilSurface = CurrentSetTargetCommand.RenderTargetSurface
                            Else
                                replacesDepth = False
                            End If
                        Else
                            If CurrentSetTargetCommand.RenderTarget IsNot Nothing Then
                                replacesDepth = True
                                StrongInternals.CoreReference.DeviceVar.DepthStencilSurface = CurrentSetTargetCommand.RenderTarget.GetSurfaceLavel(0)
                            Else
                                replacesDepth = False
                            End If
                        End If
                    End If
                Case CommandType.DrawBuffer
                    TechniqueScript.CurrentCommand()
                    ' Only marks the flag; no drawing happens in this walk.
                    DrawBuffer = True
                Case CommandType.LoopEnd
                    TechniqueScript.CurrentCommand()
            End Select
            CurrentCommand = TechniqueScript.PeekCurrent
            ' The loop ends on the first Pass or ScriptEnd, so any commands after a pass are left
            ' for a later walk.
            ScriptFinished = CurrentCommand.Type = CommandType.Pass Or CurrentCommand.Type = CommandType.ScriptEnd
        Loop
        If CurrentCommand.Type = CommandType.Pass Then
            If FromPass Then
                Dim PassCurrentCommand As PassCommand = TechniqueScript.CurrentCommand
                Return PassCurrentCommand.PassIndex
            Else
                Return -1
            End If
        ElseIf CurrentCommand.Type = CommandType.ScriptEnd Then
            ' Resetting the counters makes the next Begin walk the script again from its first
            ' command.
            Techniques1(ActiveTechnique1).Script.ResetCounters() 'Reset for Next Draw
            Return -1
        End If
        TechniqueScript = Nothing
    End Function
    ''' <summary>
    ''' When CurrentPass is negative, no semantics are applied.
    ''' </summary>
    Public Sub SubmitSemanticAnnotations()
        If CurrentPass >= 0 Then ApplySemantics(CurrentPass)
    End Sub
#End Region
End Class
