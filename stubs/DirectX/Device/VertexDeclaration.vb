' Stand-in for Managed DirectX 9: VertexElement and VertexDeclaration, which keep the elements they are given.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Structure VertexElement
        Public Stream As Short
        Public Offset As Short
        Public DeclarationType As DeclarationType
        Public DeclarationMethod As DeclarationMethod
        Public DeclarationUsage As DeclarationUsage
        Public UsageIndex As Byte

        Public Sub New(ByVal stream As Short, ByVal offset As Short, ByVal declType As DeclarationType, ByVal declMethod As DeclarationMethod, ByVal declUsage As DeclarationUsage, ByVal usageIndex As Byte)
            Me.Stream = stream
            Me.Offset = offset
            DeclarationType = declType
            DeclarationMethod = declMethod
            DeclarationUsage = declUsage
            Me.UsageIndex = usageIndex
        End Sub

        ''' <summary>The element that ends a declaration (D3DDECL_END: stream 255, type Unused).</summary>
        Public Shared ReadOnly Property VertexDeclarationEnd As VertexElement
            Get
                Return New VertexElement(255, 0, DeclarationType.Unused, DeclarationMethod.Default, DeclarationUsage.Position, 0)
            End Get
        End Property
    End Structure

    Partial Public Class VertexDeclaration
        Inherits Resource

        Private ReadOnly elements As VertexElement()

        Public Sub New(ByVal device As Device, ByVal elements As VertexElement())
            MyBase.New(device)
            ' The elements are only copied, never checked; Managed DirectX has Direct3D create the
            ' declaration, which fails on an invalid element list.
            Me.elements = DirectCast(elements.Clone(), VertexElement())
        End Sub

        Public ReadOnly Property Declaration As VertexElement()
            Get
                Return DirectCast(elements.Clone(), VertexElement())
            End Get
        End Property
    End Class

End Namespace
