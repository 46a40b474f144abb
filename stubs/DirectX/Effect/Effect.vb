' Stand-in for Managed DirectX 9: Effect keeps its HLSL text and exposes the parameters (with semantics, annotations
' and initial values), techniques, passes and functions that the text declares, and keeps the values set on them.
' It compiles no shaders and draws nothing: Begin returns the current technique's number of passes and BeginPass
' checks that the pass exists.
Imports System.Linq

Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Effect
        Implements IDisposable

        Friend Declared As EffectText
        Friend Parameters As List(Of EffectNode)
        Friend Techniques As List(Of EffectNode)
        Friend Functions As List(Of EffectNode)
        Private current As EffectNode
        Private begun As Boolean
        Private disposedValue As Boolean

        Friend Sub New(ByVal text As EffectText)
            Declared = text
            Parameters = text.Parameters
            Techniques = text.Techniques
            Functions = text.Functions
            If Techniques.Count > 0 Then current = Techniques(0)
        End Sub

        ''' <summary>The exception of a call Direct3DX refuses (the message says why, for debugging).</summary>
        Friend Shared Function Fail(ByVal message As String) As Exception
            Debug.WriteLine("Effect: " & message)
            Return New InvalidCallException()
        End Function

#Region "Handles"
        ''' <summary>The node a handle names: the node it was made for, or the parameter/technique/function of that name.</summary>
        Friend Function Resolve(ByVal handle As EffectHandle) As EffectNode
            If handle Is Nothing Then Throw Fail("The handle is Nothing.")
            If handle.Node IsNot Nothing Then Return handle.Node
            Dim found As EffectNode = FindByName(handle.Name)
            If found Is Nothing Then Throw Fail("The effect has no parameter, technique or function named '" & handle.Name & "'.")
            Return found
        End Function

        Private Function FindByName(ByVal name As String) As EffectNode
            Dim parts As String() = name.Split("."c)
            Dim node As EffectNode = Parameters.Find(Function(p) p.Name = parts(0))
            For i As Integer = 1 To parts.Length - 1
                If node Is Nothing Then Exit For
                Dim part As String = parts(i)
                node = node.Members.Find(Function(p) p.Name = part)
            Next
            If node Is Nothing Then node = Techniques.Find(Function(p) p.Name = name)
            If node Is Nothing Then node = Functions.Find(Function(p) p.Name = name)
            Return node
        End Function

        Private Function ParameterNode(ByVal handle As EffectHandle) As EffectNode
            Dim n As EffectNode = Resolve(handle)
            If n.Kind <> EffectNodeKind.Parameter AndAlso n.Kind <> EffectNodeKind.Annotation Then Throw Fail("'" & n.Name & "' is not a parameter.")
            Return n
        End Function

        Private Function TechniqueNode(ByVal handle As EffectHandle, ByVal allowNothing As Boolean) As EffectNode
            If handle Is Nothing AndAlso allowNothing Then Return Nothing
            Dim n As EffectNode = Resolve(handle)
            If n.Kind <> EffectNodeKind.Technique Then Throw Fail("'" & n.Name & "' is not a technique.")
            Return n
        End Function

        Private Shared Function Item(ByVal list As List(Of EffectNode), ByVal index As Integer) As EffectHandle
            If index < 0 OrElse index >= list.Count Then Return Nothing
            Return list(index).Handle
        End Function

        ''' <summary>A top-level parameter (parent Nothing) or a struct member, by index.</summary>
        Public Function GetParameter(ByVal parameter As EffectHandle, ByVal index As Integer) As EffectHandle
            Return Item(If(parameter Is Nothing, Parameters, ParameterNode(parameter).Members), index)
        End Function

        Public Function GetParameter(ByVal parameter As EffectHandle, ByVal name As String) As EffectHandle
            Dim list As List(Of EffectNode) = If(parameter Is Nothing, Parameters, ParameterNode(parameter).Members)
            Dim n As EffectNode = list.Find(Function(p) p.Name = name)
            Return If(n Is Nothing, Nothing, n.Handle)
        End Function

        Public Function GetAnnotation(ByVal parameter As EffectHandle, ByVal index As Integer) As EffectHandle
            Return Item(Resolve(parameter).Annotations, index)
        End Function

        Public Function GetTechnique(ByVal index As Integer) As EffectHandle
            Return Item(Techniques, index)
        End Function

        Public Function GetTechnique(ByVal name As String) As EffectHandle
            Dim n As EffectNode = Techniques.Find(Function(p) p.Name = name)
            Return If(n Is Nothing, Nothing, n.Handle)
        End Function

        Public Function GetPass(ByVal technique As EffectHandle, ByVal index As Integer) As EffectHandle
            Return Item(TechniqueNode(technique, False).Members, index)
        End Function
#End Region

#Region "Descriptions"
        Public ReadOnly Property Description As EffectDescription
            Get
                Dim d As New EffectDescription
                ' This stub gives a fixed text; in Direct3DX the creator string comes from the
                ' compiled effect.
                d.Creator = "Nimbus stand-in effect reader"
                d.Parameters = Parameters.Count
                d.Techniques = Techniques.Count
                d.Functions = Functions.Count
                Return d
            End Get
        End Property

        Public Function GetParameterDescription(ByVal parameter As EffectHandle) As ParameterDescription
            Return ParameterNode(parameter).Description()
        End Function

        Public Function GetTechniqueDescription(ByVal technique As EffectHandle) As TechniqueDescription
            Dim n As EffectNode = TechniqueNode(technique, False)
            Dim d As New TechniqueDescription
            d.Name = n.Name
            d.Passes = n.Members.Count
            d.Annotations = n.Annotations.Count
            Return d
        End Function

        Public Function GetPassDescription(ByVal pass As EffectHandle) As PassDescription
            Dim n As EffectNode = Resolve(pass)
            If n.Kind <> EffectNodeKind.Pass Then Throw Fail("'" & n.Name & "' is not a pass.")
            Dim d As New PassDescription
            d.Name = n.Name
            d.Annotations = n.Annotations.Count
            Return d
        End Function

        ''' <summary>The effect text after preprocessing (the stand-in holds no shader assembly).</summary>
        Public Function Disassemble(ByVal enableColorCode As Boolean) As String
            Return Declared.Source
        End Function
#End Region

#Region "Techniques"
        Public Property Technique As EffectHandle
            Get
                Return If(current Is Nothing, Nothing, current.Handle)
            End Get
            Set(ByVal value As EffectHandle)
                current = TechniqueNode(value, False)
            End Set
        End Property

        ''' <summary>Raises an exception for a handle that names no technique of this effect; every declared technique is valid.</summary>
        Public Sub ValidateTechnique(ByVal technique As EffectHandle)
            TechniqueNode(technique, False)
        End Sub

        ''' <summary>
        ''' Any technique the text declares counts as valid here, whereas Direct3DX validation also
        ''' asks whether the device can run the technique's passes.
        ''' </summary>
        Public Function IsTechniqueValid(ByVal technique As EffectHandle, ByRef result As Integer) As Boolean
            Try
                TechniqueNode(technique, False)
                result = 0
                Return True
            Catch ex As InvalidCallException
                result = -2005530516
                Return False
            End Try
        End Function

        ''' <summary>True when the technique's passes, the functions they compile (and those functions call) or the
        ''' sampler states they name mention the parameter.</summary>
        Public Function IsParameterUsed(ByVal parameter As EffectHandle, ByVal technique As EffectHandle) As Boolean
            Dim p As EffectNode = ParameterNode(parameter)
            Dim t As EffectNode = TechniqueNode(technique, False)
            Dim seen As New HashSet(Of String)
            Dim pending As New Stack(Of String)
            For Each pass As EffectNode In t.Members
                For Each s As String In pass.Shaders
                    pending.Push(s)
                Next
                For Each s As String In pass.Uses
                    pending.Push(s)
                Next
            Next
            While pending.Count > 0
                Dim name As String = pending.Pop()
                If Not seen.Add(name) Then Continue While
                For Each f As EffectNode In Functions
                    If f.Name = name Then
                        For Each s As String In f.Uses
                            pending.Push(s)
                        Next
                    End If
                Next
                For Each v As EffectNode In Parameters
                    If v.Name = name Then
                        For Each s As String In v.Uses.Concat(v.Shaders)
                            pending.Push(s)
                        Next
                    End If
                Next
            End While
            Return seen.Contains(p.Name)
        End Function
#End Region

#Region "Passes"
        ''' <summary>Starts the current technique; returns its number of passes.</summary>
        Public Function Begin(ByVal flags As FX) As Integer
            ' flags is ignored and no device state is saved; Direct3DX's Begin saves device state
            ' for End to restore unless the flags say not to.
            If disposedValue Then Throw New ObjectDisposedException("Effect")
            If current Is Nothing Then Throw Fail("The effect has no technique.")
            begun = True
            Return current.Members.Count
        End Function

        Public Sub BeginPass(ByVal pass As Integer)
            If Not begun Then Throw Fail("BeginPass without Begin.")
            ' Only the index is checked; Direct3DX's BeginPass also sets the pass's shaders and
            ' render states on the device.
            If pass < 0 OrElse pass >= current.Members.Count Then Throw Fail("The technique has no pass " & pass.ToString() & ".")
        End Sub

        ''' <summary>Values set are kept at once, so there is nothing left to commit.</summary>
        Public Sub CommitChanges()
        End Sub

        ''' <summary>
        ''' The body is empty, with no check that a pass was begun; Direct3DX's EndPass ends the
        ''' pass begun with BeginPass.
        ''' </summary>
        Public Sub EndPass()
        End Sub

        Public Sub [End]()
            ' Only the flag is cleared; Direct3DX's End also restores the device state that Begin
            ' saved.
            begun = False
        End Sub
#End Region

        ''' <summary>A copy of the effect with the values currently set on it.</summary>
        Friend Function CopyEffect() As Effect
            Return New Effect(Declared.Copy())
        End Function

        Public ReadOnly Property Disposed As Boolean
            Get
                Return disposedValue
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Only marks the effect disposed, and of these methods only Begin refuses a disposed
            ' effect; Managed DirectX releases the native effect here.
            disposedValue = True
        End Sub
    End Class

End Namespace
