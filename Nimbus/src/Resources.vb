' Implements the draw-time half of an Effect wrapper over Direct3D effects, plus EffectParameter,
' which holds one effect variable. BeginPass does nothing unless Begined1 and Created1 are already
' set. When they are, it picks the pass, possibly through the technique script, and runs that
' pass's script through ApplyPassScript to clear buffers and swap render or depth targets. It then
' uploads semantics and parameter values and starts the FX pass; EndPass and End close the pass
' and technique, and End undoes the target swaps. The fields replacedColor, replacesDepth,
' MaxReplacedTarget and DrawBuffer carry state from script commands to BeginPass and End. Each
' EffectParameter keeps its value as Object and commits it to its owner through a delegate chosen
' from its type, and Dispose on either class releases the GPU resources it holds.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Windows.Forms


Partial Public Class Effect
    Implements IDisposable, IResource

    ''' <summary>
    ''' Runs each command of the given pass's script in order against the device held by
    ''' StrongInternals.CoreReference. Target changes are recorded in replacedColor, replacesDepth
    ''' and MaxReplacedTarget so that End and RestoreDeviceRenderTargets can undo them. A DrawBuffer
    ''' command only raises a flag, which BeginPass acts on after FX.BeginPass.
    ''' </summary>
    Private Function ApplyPassScript(ByVal PassIndex As Integer) As Boolean
        For i = 0 To Techniques.Item(ActiveTechnique1).Item(PassIndex).Script.Commands.Count - 1
            With Techniques.Item(ActiveTechnique1).Item(PassIndex).Script

                Select Case .Commands(i).Type

                    ' A clear touches the buffer named by ClearFlags. The colour, stencil or depth
                    ' value comes from the effect parameter whose index the command holds, and an
                    ' index of -1 means no parameter, so a default is used.
                    Case CommandType.Clear
                        Dim com As ClearCommand = CType(.Commands(i), ClearCommand)
                        Select Case com.ClearFlags
                            Case ClearFlags.Target
                                ' A colour parameter may be a packed Integer ARGB or a Vector4; a
                                ' parameter of any other type leads to no clear at all.
                                If com.ClearColorParamIndex > -1 Then
                                    If Parameters1(com.ClearColorParamIndex).ParameterType = EffectParameterType.Integer Then
                                        StrongInternals.CoreReference.DeviceVar.Clear(com.ClearFlags, CInt(Parameters1(com.ClearColorParamIndex).ParameterValue), 0, 0)
                                    ElseIf Parameters1(com.ClearColorParamIndex).ParameterType = EffectParameterType.Vector4 Then
                                        Dim colorvec As Vector4 = CType(Parameters1(com.ClearColorParamIndex).ParameterValue, Vector4)
                                        ' Vector4 X, Y, Z and W go into ColorValue as red, green,
                                        ' blue and alpha, and ToArgb packs them. For example, (1,
                                        ' 0, 0, 1) becomes opaque red.
                                        Dim dxColor As New ColorValue(colorvec.X, colorvec.Y, colorvec.Z, colorvec.W)
                                        Dim System_color As System.Drawing.Color
                                        With dxColor
                                            System_color = Color.FromArgb(.ToArgb)
                                        End With
                                        StrongInternals.CoreReference.DeviceVar.Clear(com.ClearFlags, System_color, 0, 0)
                                    End If
                                Else
                                    ' With no colour parameter, the target is cleared to the
                                    ' core's BackColor.
                                    StrongInternals.CoreReference.DeviceVar.Clear(com.ClearFlags, StrongInternals.CoreReference.BackColor, 0, 0)
                                End If
                            Case ClearFlags.Stencil
                                If com.ClearStencilParamIndex > -1 Then
                                    ' The stencil value is the parameter converted with CInt;
                                    ' without a parameter it is 0.
                                    StrongInternals.CoreReference.DeviceVar.Clear(com.ClearFlags, 0, 0, CInt(Parameters1(com.ClearStencilParamIndex).ParameterValue))
                                Else
                                    StrongInternals.CoreReference.DeviceVar.Clear(com.ClearFlags, 0, 0, 0)
                                End If
                            Case ClearFlags.ZBuffer
                                If com.ClearDepthParamIndex > -1 Then
                                    ' The depth value is the parameter converted with CSng;
                                    ' without a parameter it is 1, the far end of the usual 0 to 1
                                    ' depth range.
                                    StrongInternals.CoreReference.DeviceVar.Clear(com.ClearFlags, 0, CSng(Parameters1(com.ClearDepthParamIndex).ParameterValue), 0)
                                Else
                                    StrongInternals.CoreReference.DeviceVar.Clear(com.ClearFlags, 0, 1, 0)
                                End If
                        End Select

                    Case CommandType.SetRenderTarget

                        Dim com As SetTargetCommand = CType(.Commands(i), SetTargetCommand)
                        ' A restore at index 0 puts back both the original colour target and the
                        ' original depth-stencil surface, whichever of the two types the command
                        ' names. A restore at any other index just unbinds that slot by setting it
                        ' to Nothing.
                        If com.RestoreTarget Then
                            If com.TargetType = SetTargetCommand.RenderTargetType.RenderColorTarget Or com.TargetType = SetTargetCommand.RenderTargetType.DepthStencilTarget Then
                                If com.TargetIndex = 0 Then
                                    Me.replacedColor = False
                                    StrongInternals.CoreReference.RestoreOriginalRenderTarget()
                                    Me.replacesDepth = False
                                    StrongInternals.CoreReference.RestoreOriginalDepthStencilSurface()
                                Else
                                    StrongInternals.CoreReference.DeviceVar.SetRenderTarget(com.TargetIndex, Nothing)
                                End If
                            End If
                        Else
                            If com.TargetType = SetTargetCommand.RenderTargetType.RenderColorTarget Then
                                If com.TargetIndex = 0 Then
                                    ' replacedColor is set before the null checks, so a command
                                    ' whose target is missing still makes End call
                                    ' RestoreOriginalRenderTarget.
                                    Me.replacedColor = True
                                    If com.IsSurface Then
                                        If com.RenderTargetSurface IsNot Nothing Then
                                            StrongInternals.CoreReference.DeviceVar.SetRenderTarget(0, com.RenderTargetSurface)
                                        End If
                                    Else
                                        If com.RenderTarget IsNot Nothing Then
                                            ' A texture target is rendered into through its level
                                            ' 0 surface.
                                            StrongInternals.CoreReference.DeviceVar.SetRenderTarget(0, com.RenderTarget.GetSurfaceLavel(0))
                                        End If
                                    End If
                                Else
                                    ' Only the highest slot index used is remembered; End later
                                    ' unbinds every slot from that index down to 1.
                                    Me.MaxReplacedTarget = Math.Max(MaxReplacedTarget, com.TargetIndex)
                                    If com.IsSurface Then
                                        If com.RenderTargetSurface IsNot Nothing Then
                                            StrongInternals.CoreReference.DeviceVar.SetRenderTarget(com.TargetIndex, com.RenderTargetSurface)
                                        End If
                                    Else
                                        If com.RenderTarget IsNot Nothing Then
                                            StrongInternals.CoreReference.DeviceVar.SetRenderTarget(com.TargetIndex, com.RenderTarget.GetSurfaceLavel(0))
                                        End If
                                    End If
                                End If
                            ElseIf com.TargetType = SetTargetCommand.RenderTargetType.DepthStencilTarget Then
                                If com.IsSurface Then
                                    If com.RenderTargetSurface IsNot Nothing Then
                                        ' The parameter at TargetParameterIndex is marked blocked
                                        ' once its surface becomes the depth-stencil buffer.
                                        Me.replacesDepth = True
                                        StrongInternals.CoreReference.DeviceVar.DepthStencilSurface = com.RenderTargetSurface
                                        Parameters1(com.TargetParameterIndex).blocked = True
                                    Else
                                        ' A missing surface clears replacesDepth, even if an
                                        ' earlier command had replaced the depth buffer, so End
                                        ' will not restore it.
                                        Me.replacesDepth = False
                                    End If
                                Else
                                    If com.RenderTarget IsNot Nothing Then
                                        Me.replacesDepth = True
                                        StrongInternals.CoreReference.DeviceVar.DepthStencilSurface = com.RenderTarget.GetSurfaceLavel(0)
                                        Parameters1(com.TargetParameterIndex).blocked = True
                                    Else
                                        Me.replacesDepth = False
                                    End If
                                End If
                            End If
                        End If
                    Case CommandType.DrawBuffer
                        ' This is deferred: BeginPass renders Quad after FX.BeginPass, resets the
                        ' flag and returns -2.
                        DrawBuffer = True

                End Select
            End With
        Next
    End Function

    ''' <summary>
    ''' Closes a begun technique: it ends FX, checks that the technique script reached its ScriptEnd
    ''' command, and rewinds the script's counters. It then undoes the colour, depth and extra-slot
    ''' changes made by pass scripts. If the effect is not begun, it returns at once.
    ''' </summary>
    Public Sub [End](Optional ByVal RestoreRenderState As Boolean = False)
        If Not Begined1 Then Exit Sub
        ' Begined1 is cleared before FX.End, so a second End call returns immediately.
        Begined1 = False
        FX.End()

        If Not Techniques1.Item(ActiveTechnique1).Script Is Nothing Then
            ' This only logs; an unfinished script still has its counters reset below.
            If Not Techniques1.Item(ActiveTechnique1).Script.CurrentCommand.Type = CommandType.ScriptEnd Then
                System.Diagnostics.Debugger.Log(10, "Effect scripting", "Error found while parsing this technique script. Technique command Script End was not the last command in the stack.")
            End If
            Techniques.Item(ActiveTechnique1).Script.ResetCounters()
        End If

        If Me.replacedColor Then
            StrongInternals.CoreReference.RestoreOriginalRenderTarget()
            Me.replacedColor = False
        End If

        If Me.replacesDepth Then
            StrongInternals.CoreReference.RestoreOriginalDepthStencilSurface()
            Me.replacesDepth = False
        End If

        If Me.MaxReplacedTarget > 0 Then
            ' Slots are unbound from the highest down to 1, while slot 0 is handled by
            ' RestoreOriginalRenderTarget above. For example, MaxReplacedTarget 3 unbinds slots 3,
            ' 2 and 1.
            For i = Me.MaxReplacedTarget To 1 Step -1
                StrongInternals.CoreReference.DeviceVar.SetRenderTarget(i, Nothing)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Starts one pass and returns -1 on success, or -2 when a DrawBuffer command made it render
    ''' Quad itself. It returns 0 after a Direct3DX error, and also when the effect is not both
    ''' created and begun, because the Integer default falls through.
    ''' </summary>
    Public Function BeginPass(ByVal PassIndex As Integer, Optional ByVal ApplySemanticsAndParameters As Boolean = True) As Integer
        CurrentPass = PassIndex
        If Begined1 And Created1 Then
            Begined1 = True
            If Not Techniques1.Item(ActiveTechnique1).Script Is Nothing Then
                If Techniques.Item(ActiveTechnique1).Script.NumberOfPasses > 0 Then
                    ' When a technique script declares passes, the script picks the pass; a
                    ' negative result falls back to the caller's PassIndex on the next line.
                    CurrentPass = Me.ApplyTechniqueScript(True)
                End If
            End If
            If CurrentPass < 0 Then CurrentPass = PassIndex
            Try

                ' The pass script runs first, so its clears and target switches happen before
                ' parameters are uploaded and the pass starts.
                If Not Techniques1.Item(ActiveTechnique1).Item(CurrentPass).Script Is Nothing Then
                    ApplyPassScript(CurrentPass)
                End If

                ' Semantics and parameter values are applied before FX.BeginPass. Passing False
                ' leaves whatever values were committed earlier.
                If ApplySemanticsAndParameters Then
                    ApplySemantics(CurrentPass)
                    CommitChanges()
                End If

                FX.BeginPass(CurrentPass)
                ' DrawBuffer is reset after one use, so the next pass draws Quad only if its own
                ' script asks again.
                If Me.DrawBuffer Then
                    Me.Quad.Render()
                    Me.DrawBuffer = False
                    Return -2
                End If
            Catch e As Direct3D.Direct3DXException
                ' The Direct3DX error code is logged by its ResultCode name, and the pass is
                ' reported as failed with 0.
                Dim X As Direct3D.ResultCode = CType(e.ErrorCode, Direct3D.ResultCode)
                System.Diagnostics.Debugger.Log(1, "BeginPass", X.ToString())
                Return 0
            End Try
            Return -1
        End If
    End Function

    ''' <summary>
    ''' Undoes slot 0 colour and depth-stencil replacements without ending the technique. Extra
    ''' slots recorded in MaxReplacedTarget stay bound until End.
    ''' </summary>
    Public Sub RestoreDeviceRenderTargets()
        If Me.replacedColor Then
            StrongInternals.CoreReference.RestoreOriginalRenderTarget()
            Me.replacedColor = False
        End If

        If Me.replacesDepth Then
            StrongInternals.CoreReference.RestoreOriginalDepthStencilSurface()
            Me.replacesDepth = False
        End If

    End Sub


    ''' <summary>
    ''' Ends the current FX pass only while created and begun. Direct3DX errors are swallowed, so a
    ''' caller's pass loop keeps going.
    ''' </summary>
    Public Sub EndPass()
        If Begined1 And Created1 Then
            Try
                FX.EndPass()
            Catch e As Direct3D.Direct3DXException
            End Try
        End If
    End Sub

#Region " IDisposable Support "

    ''' <summary>
    ''' Tears the effect down once. The Created1 and Begined1 flags are dropped first, so
    ''' CommitValue, BeginPass and EndPass become no-ops. Then parameters, technique annotations,
    ''' pass descriptions and scripts are disposed, with their slots set to Nothing, and finally FX
    ''' and Compiled are released.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Me.DisposedValue Then Exit Sub

        Me.DisposedValue = True
        Me.Created1 = False
        Me.Begined1 = False

        Dim i, j, k As Integer
        If Not Parameters1 Is Nothing Then
            For i = 0 To Parameters1.Count - 1
                If Not Parameters1.Item(i) Is Nothing Then
                    ' Disposing a parameter also disposes any texture or surface it holds, so
                    ' textures assigned as parameter values are released with the effect.
                    If Not Parameters1.Item(i).Disposed Then Parameters1.Item(i).Dispose()
                    Parameters1.Item(i) = Nothing
                End If
            Next
        End If
        Dim ann As Annotation
        For i = 0 To Me.Techniques1.Count - 1

            For j = 0 To Techniques1.Item(i).Annotat.Count - 1
                ann = Me.Techniques1.Item(i).Annotat.Item(j)
                If ann.Disposed = False Then
                    ann.Dispose()
                End If
                ann = Nothing
                Me.Techniques1.Item(i).Annotat.Item(j) = ann
            Next
            If Not Techniques1.Item(i).Passesdesc Is Nothing Then
                If Not Techniques1.Item(i).Passesdesc Is Nothing Then
                    For k = 0 To Techniques1.Item(i).Passesdesc.Count - 1
                        If Not Techniques1.Item(i).Passesdesc.Item(k) Is Nothing Then
                            If Not Techniques1.Item(i).Passesdesc.Item(k).Disposed Then Techniques1.Item(i).Passesdesc.Item(k).Dispose()
                            Techniques1.Item(i).Passesdesc.Item(k) = Nothing
                        End If
                    Next
                    ' After each entry is disposed and nulled, the pass list is emptied and then
                    ' dropped.
                    Techniques1.Item(i).Passesdesc.Clear()
                End If
                Techniques1.Item(i).Passesdesc = Nothing
            End If
            If Not Techniques1.Item(i).Script Is Nothing Then
                If Not Techniques1.Item(i).Script.Disposed Then
                    Techniques1.Item(i).Script.Dispose()
                End If
                Techniques1.Item(i).Script = Nothing
            End If
        Next
        If Not Me.FX Is Nothing Then
            If Not Me.FX.Disposed Then Me.FX.Dispose()
            Me.FX = Nothing
        End If
        If Not Me.Compiled Is Nothing Then
            ' Errors from disposing Compiled are ignored, and Finally still drops the reference.
            Try
                Compiled.Dispose()
            Catch e As Exception
            Finally
                Me.Compiled = Nothing
            End Try
        End If
    End Sub

#End Region
    Private Sub Free() Implements IResource.Free

    End Sub


End Class

''' <summary>
''' Holds one effect variable: Name1, Semantic1 and Handle identify it in the owner's effect, and
''' Value1 holds its value untyped. CommitValue pushes that value through
''' Owner.SetParameterFromHandle, using the typed call chosen from ParameterType.
''' </summary>
Public Class EffectParameter
    Implements IDisposable

#Region " IDisposable Support "
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' With disposing False, the object is only marked disposed; resources are released only on
        ' the explicit Dispose path.
        If Not Me.disposedValue Then
            If disposing Then
                Mydelegate = Nothing
                ' A parameter owns its texture-like value, so each texture kind is cast to its own
                ' class and disposed. A failed cast or dispose is swallowed and leaves Value1
                ' holding the reference.
                If Me.ParameterType = EffectParameterType.Texture Or Me.ParameterType = EffectParameterType.Texture Then
                    If Not Me.Value1 Is Nothing Then
                        Try
                            If Not CType(Me.Value1, Texture).Disposed Then
                                CType(Me.Value1, Texture).Dispose()
                            End If
                            Me.Value1 = Nothing
                        Catch ex As Exception

                        End Try
                    End If
                ElseIf Me.ParameterType = EffectParameterType.D3DTEXTURE Then
                    If Not Me.Value1 Is Nothing Then
                        Try
                            If Not CType(Me.Value1, Direct3D.Texture).Disposed Then
                                CType(Me.Value1, Direct3D.Texture).Dispose()
                            End If
                            Me.Value1 = Nothing
                        Catch ex As Exception

                        End Try
                    End If
                ElseIf Me.ParameterType = EffectParameterType.D3DCUBETEXTURE Then
                    If Not Me.Value1 Is Nothing Then
                        Try
                            If Not CType(Me.Value1, Direct3D.CubeTexture).Disposed Then
                                CType(Me.Value1, Direct3D.CubeTexture).Dispose()
                            End If
                            Me.Value1 = Nothing
                        Catch ex As Exception

                        End Try
                    End If
                ElseIf Me.ParameterType = EffectParameterType.D3DVOLUMENTEXTURE Then
                    If Not Me.Value1 Is Nothing Then
                        Try
                            If Not CType(Me.Value1, Direct3D.VolumeTexture).Disposed Then
                                CType(Me.Value1, Direct3D.VolumeTexture).Dispose()
                            End If
                            Me.Value1 = Nothing
                        Catch ex As Exception

                        End Try
                    End If
                ElseIf Me.ParameterType = EffectParameterType.Texture3D Then
                    If Not Me.Value1 Is Nothing Then
                        Try
                            If Not CType(Me.Value1, VolumeTexture).Disposed Then
                                CType(Me.Value1, VolumeTexture).Dispose()
                            End If
                            Me.Value1 = Nothing
                        Catch ex As Exception

                        End Try
                    End If
                ElseIf Me.ParameterType = EffectParameterType.TextureCube Then
                    If Not Me.Value1 Is Nothing Then
                        Try
                            If Not CType(Me.Value1, CubeTexture).Disposed Then
                                CType(Me.Value1, CubeTexture).Dispose()
                            End If
                            Me.Value1 = Nothing
                        Catch ex As Exception

                        End Try
                    End If
                ElseIf Me.ParameterType = EffectParameterType.Surface Then
                    ' Surfaces are disposed without a Try, so an exception here leaves Dispose
                    ' before disposedValue is set.
                    If Not Me.Value1 Is Nothing Then
                        If Not CType(Me.Value1, Direct3D.Surface).Disposed Then
                            CType(Me.Value1, Direct3D.Surface).Dispose()
                        End If
                        Me.Value1 = Nothing
                    End If
                Else
                    ' Other types hold plain values, so the reference is simply dropped.
                    Me.Value1 = Nothing
                End If
                Me.Name1 = Nothing
                Me.Semantic1 = Nothing
                Me.Handle = Nothing

                ' With the type set to Void, ParameterType reports no type after disposal.
                Me.valuetype = EffectParameterType.Void

                Me.Owner = Nothing
                If Not Me.Annotat Is Nothing Then
                    Dim ann As Annotation
                    ' Each annotation not yet disposed is disposed and its slot nulled, and then
                    ' the list is cleared and dropped.
                    For i As Integer = 0 To Me.Annotat.Count - 1
                        ann = Me.Annotat.Item(i)
                        If ann.Disposed = False Then
                            ann = Me.Annotat.Item(i)
                            ann.Dispose()
                        End If
                        ann = Nothing
                        Me.Annotat.Item(i) = ann
                    Next
                    Me.Annotat.Clear()
                    Me.Annotat = Nothing
                End If

                Me.auto = False
                ' Assigning Nothing to an Integer field gives 0, so SemanticID ends at 0 rather
                ' than its initial -1.
                Me.SemanticID = Nothing
                Me.SemanticLookUpIndex = Nothing
                Me.SemaType = ParameterSemanticType.None
                Me.AnotObjectType = ParameterObjectType.None
            End If

        End If
        ' This is set whether or not disposing was True, so later Dispose calls do nothing.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Friend Name1 As String
    Friend Semantic1 As String
    ''' <summary>
    ''' The handle passed unchanged to every SetParameterFromHandle call made by the commit
    ''' routines.
    ''' </summary>
    Friend Handle As Direct3D.EffectHandle
    ''' <summary>
    ''' The value's runtime type must be convertible to what the commit routine for ParameterType
    ''' casts to, or the commit throws.
    ''' </summary>
    Friend Value1 As Object
    Private valuetype As EffectParameterType
    ''' <summary>
    ''' The effect that receives committed values; its Created1 flag gates CommitValue.
    ''' </summary>
    Friend Owner As Effect
    Friend Annotat As New List(Of Annotation)
    Private Delegate Sub CommitValueSpecific()
    ''' <summary>
    ''' The type-specific commit routine, picked in New and in the ParameterType setter. When it is
    ''' Nothing, CommitValue does nothing.
    ''' </summary>
    Dim Mydelegate As CommitValueSpecific
    Private auto As Boolean
    Friend SemanticID As Integer = -1
    Friend SemanticLookUpIndex As Integer
    Public Tecniques As New List(Of Integer)
    ''' <summary>
    ''' Set by ApplyPassScript when this parameter's surface becomes the depth-stencil buffer.
    ''' </summary>
    Friend blocked As Boolean
    Friend SemaType As ParameterSemanticType = ParameterSemanticType.None
    Friend AnotObjectType As ParameterObjectType = ParameterObjectType.None

    Public ReadOnly Property Disposed() As Boolean
        Get
            Return disposedValue
        End Get
    End Property

    ''' <summary>
    ''' BoundObjectID, BoundObject and SemanticType expose SemanticLookUpIndex, AnotObjectType and
    ''' SemaType under public names, with no checks on the values.
    ''' </summary>
    Public Property BoundObjectID() As Integer
        Get
            Return SemanticLookUpIndex
        End Get
        Set(ByVal Value As Integer)
            SemanticLookUpIndex = Value
        End Set
    End Property

    Public Property BoundObject() As ParameterObjectType
        Get
            Return AnotObjectType
        End Get
        Set(ByVal Value As ParameterObjectType)
            AnotObjectType = Value
        End Set
    End Property

    Public Property SemanticType() As ParameterSemanticType
        Get
            Return SemaType
        End Get
        Set(ByVal Value As ParameterSemanticType)
            SemaType = Value
        End Set
    End Property

    Public Property Automatic() As Boolean
        Get
            Return auto
        End Get
        Set(ByVal Value As Boolean)
            auto = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores the owner and type and picks the commit delegate. Types with no case here, such as
    ''' Void and Surface, leave Mydelegate as Nothing, so CommitValue ignores them. This table must
    ''' match the one in the ParameterType setter.
    ''' </summary>
    Friend Sub New(ByVal Effect As Effect, ByVal Type As EffectParameterType)
        Me.Owner = Effect
        Me.valuetype = Type
        Select Case Me.valuetype
            Case EffectParameterType.ArrayBoolean
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueArrayBool)
            Case EffectParameterType.ArrayInt
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueArrayInt)
            Case EffectParameterType.ArraySingle
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueArraySingle)
            Case EffectParameterType.Boolean
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueBoolean)
            Case EffectParameterType.Integer
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueInteger)
            Case EffectParameterType.Single
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueSingle)
            Case EffectParameterType.Matrix4x4
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueMatrix4x4)
            Case EffectParameterType.Texture
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueTexture)
            Case EffectParameterType.Vector2
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueVector2)
            Case EffectParameterType.Vector3
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueVector3)
            Case EffectParameterType.Vector4
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueVector4)
            Case EffectParameterType.Texture3D
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueTexture3D)
            Case EffectParameterType.TextureCube
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueCubeTexture)
            Case EffectParameterType.D3DCUBETEXTURE
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueD3DCubeTexture)
            Case EffectParameterType.D3DTEXTURE
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueD3DTexture)
            Case EffectParameterType.D3DVECTOR2
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueD3DVector2)
            Case EffectParameterType.D3DVECTOR3
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueD3DVector3)
            Case EffectParameterType.D3DVECTOR4
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueD3DVector4)
            Case EffectParameterType.D3DVOLUMENTEXTURE
                Mydelegate = New CommitValueSpecific(AddressOf CommitvalueD3DVolume)
        End Select
    End Sub

    Friend Name2 As String
    Public Property UIName() As String
        Get
            Return Name2
        End Get
        Set(ByVal Value As String)
            Name2 = Value
        End Set
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return Me.Name1
        End Get
    End Property
    Public ReadOnly Property Semantic() As String
        Get
            Return Me.Semantic1
        End Get
    End Property
    ''' <summary>
    ''' Out-of-range indexes get an unassigned Annotation, its default value, instead of an
    ''' exception. The setter silently ignores them.
    ''' </summary>
    Default Public Property Annotation(ByVal Index As Integer) As Annotation
        Get
            If Index >= 0 And Index < Annotat.Count Then
                Return Annotat.Item(Index)
            Else
                Dim annot As Annotation
                Return annot
            End If
        End Get
        Set(ByVal Value As Annotation)
            If Index >= 0 And Index < Annotat.Count Then
                Annotat.Item(Index) = Value
            End If
        End Set
    End Property
    Public ReadOnly Property NumberOfAnnotations() As Integer
        Get
            Return Annotat.Count
        End Get
    End Property

    ''' <summary>
    ''' Setting only stores the value; nothing reaches the effect until CommitValue runs.
    ''' </summary>
    Public Property ParameterValue() As Object
        Get
            Return Me.Value1
        End Get
        Set(ByVal Value As Object)
            Me.Value1 = Value
            If Value Is Nothing Then Exit Property
        End Set
    End Property

    ''' <summary>
    ''' Each routine casts Value1 to one type and calls the matching SetParameterFromHandle overload
    ''' on the owner with Handle.
    ''' </summary>
    Private Sub CommitvalueArrayBool()
        Me.Owner.SetParameterFromHandle(Handle, CType(Me.Value1, Boolean()))
    End Sub
    Private Sub CommitvalueArrayInt()
        Me.Owner.SetParameterFromHandle(Handle, CType(Me.Value1, Integer()))
    End Sub
    Private Sub CommitvalueArraySingle()
        Me.Owner.SetParameterFromHandle(Handle, CType(Me.Value1, Single()))
    End Sub
    Private Sub CommitvalueBoolean()
        Me.Owner.SetParameterFromHandle(Handle, CBool(Me.Value1))
    End Sub
    Private Sub CommitvalueInteger()
        Me.Owner.SetParameterFromHandle(Handle, CInt(Me.Value1))
    End Sub
    Private Sub CommitvalueSingle()
        Me.Owner.SetParameterFromHandle(Handle, CSng(Me.Value1))
    End Sub
    Private Sub CommitvalueMatrix4x4()
        Me.Owner.SetParameterFromHandle(Handle, CType(Me.Value1, Matrix), MatrixMethods.None)
    End Sub
    Private Sub CommitvalueTexture()
        Me.Owner.SetParameterFromHandle(Handle, CType(Me.Value1, Texture))
    End Sub
    Private Sub CommitvalueD3DTexture()
        Me.Owner.SetParameterFromHandle(Handle, CType(Me.Value1, Direct3D.Texture))
    End Sub
    Private Sub CommitvalueD3DVolume()
        Me.Owner.SetParameterFromHandle(Handle, CType(Me.Value1, Direct3D.VolumeTexture))
    End Sub
    Private Sub CommitvalueD3DCubeTexture()
        Me.Owner.SetParameterFromHandle(Handle, CType(Me.Value1, Direct3D.CubeTexture))
    End Sub
    Private Sub CommitvalueVector2()
        Me.Owner.SetParameterFromHandle(Handle, CType(Me.Value1, Vector2))
    End Sub
    Private Sub CommitvalueVector3()
        ' Vector3 parameters accept either a System.Drawing.Color, converted with CType, or a
        ' Vector3. Any other value type commits nothing.
        If TypeOf (Value1) Is System.Drawing.Color Then
            Owner.SetParameterFromHandle(Handle, CType(CType(Value1, System.Drawing.Color), Vector3))
        ElseIf TypeOf (Value1) Is Vector3 Then
            Owner.SetParameterFromHandle(Handle, CType(Value1, Vector3))
        End If

    End Sub
    Private Sub CommitvalueVector4()

        ' Vector4 parameters likewise accept a Color, converted with CType, or a Vector4, and skip
        ' any other value type.
        If TypeOf (Value1) Is System.Drawing.Color Then
            Owner.SetParameterFromHandle(Handle, CType(CType(Value1, System.Drawing.Color), Vector4))
        ElseIf TypeOf (Value1) Is Vector4 Then
            Owner.SetParameterFromHandle(Handle, CType(Value1, Vector4))
        End If
    End Sub
    ''' <summary>
    ''' The D3D variants read a Microsoft.DirectX vector and convert it with CType before the call.
    ''' The D3DVECTOR2 case is sent as a Vector3.
    ''' </summary>
    Private Sub CommitvalueD3DVector2()
        Me.Owner.SetParameterFromHandle(Handle, CType(CType(Me.Value1, Microsoft.DirectX.Vector2), Vector3))
    End Sub
    Private Sub CommitvalueD3DVector3()
        Me.Owner.SetParameterFromHandle(Handle, CType(CType(Me.Value1, Microsoft.DirectX.Vector3), Vector3))
    End Sub
    Private Sub CommitvalueD3DVector4()
        Me.Owner.SetParameterFromHandle(Handle, CType(CType(Me.Value1, Microsoft.DirectX.Vector4), Vector4))
    End Sub
    Private Sub CommitvalueTexture3D()
        Me.Owner.SetParameterFromHandle(Handle, CType(Me.Value1, VolumeTexture))
    End Sub
    Private Sub CommitvalueCubeTexture()
        Me.Owner.SetParameterFromHandle(Handle, CType(Me.Value1, CubeTexture))
    End Sub

    ''' <summary>
    ''' Commits only when an owner exists, the owner's effect is created, and a delegate was chosen
    ''' for the type; otherwise it returns quietly.
    ''' </summary>
    Public Sub CommitValue()
        If Not Me.Owner Is Nothing Then
            If Me.Owner.Created1 Then
                If Not Mydelegate Is Nothing Then
                    Me.Mydelegate()
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Setting the type re-selects the delegate using the same table as New. A type with no case
    ''' keeps the previous delegate, so after a change to such a type the old routine still runs on
    ''' commit.
    ''' </summary>
    Public Property ParameterType() As EffectParameterType
        Get
            Return Me.valuetype
        End Get
        Set(ByVal Value As EffectParameterType)
            Me.valuetype = Value
            Select Case Me.valuetype
                Case EffectParameterType.ArrayBoolean
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueArrayBool)
                Case EffectParameterType.ArrayInt
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueArrayInt)
                Case EffectParameterType.ArraySingle
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueArraySingle)
                Case EffectParameterType.Boolean
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueBoolean)
                Case EffectParameterType.Integer
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueInteger)
                Case EffectParameterType.Single
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueSingle)
                Case EffectParameterType.Matrix4x4
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueMatrix4x4)
                Case EffectParameterType.Texture
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueTexture)
                Case EffectParameterType.Vector2
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueVector2)
                Case EffectParameterType.Vector3
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueVector3)
                Case EffectParameterType.Vector4
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueVector4)
                Case EffectParameterType.Texture3D
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueTexture3D)
                Case EffectParameterType.TextureCube
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueCubeTexture)
                Case EffectParameterType.D3DCUBETEXTURE
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueD3DCubeTexture)
                Case EffectParameterType.D3DTEXTURE
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueD3DTexture)
                Case EffectParameterType.D3DVECTOR2
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueD3DVector2)
                Case EffectParameterType.D3DVECTOR3
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueD3DVector3)
                Case EffectParameterType.D3DVECTOR4
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueD3DVector4)
                Case EffectParameterType.D3DVOLUMENTEXTURE
                    Mydelegate = New CommitValueSpecific(AddressOf CommitvalueD3DVolume)
            End Select
        End Set
    End Property

End Class
