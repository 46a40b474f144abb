' Stand-in for Managed DirectX 9: Frame, one node of a frame hierarchy (name, transformation, mesh container,
' first child and next sibling), with the hierarchy helpers this program calls.
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Frame
        Public Property Name As String
        Public Property TransformationMatrix As Matrix = Matrix.Identity
        Public Property MeshContainer As MeshContainer
        Public Property FrameSibling As Frame
        Public Property FrameFirstChild As Frame

        ''' <summary>The frame of that name in the hierarchy under root (root and its siblings included), or Nothing.</summary>
        Public Shared Function Find(ByVal root As Frame, ByVal name As String) As Frame
            Dim f As Frame = root
            While f IsNot Nothing
                If f.Name = name Then Return f
                Dim found As Frame = Find(f.FrameFirstChild, name)
                If found IsNot Nothing Then Return found
                f = f.FrameSibling
            End While
            Return Nothing
        End Function

        ''' <summary>Adds child as the last child of parent.</summary>
        Public Shared Sub AppendChild(ByVal parent As Frame, ByVal child As Frame)
            If parent.FrameFirstChild Is Nothing Then
                parent.FrameFirstChild = child
                Return
            End If
            Dim last As Frame = parent.FrameFirstChild
            While last.FrameSibling IsNot Nothing
                last = last.FrameSibling
            End While
            last.FrameSibling = child
        End Sub

        ''' <summary>The number of named frames under root (root and its siblings included).</summary>
        Public Shared Function GetNumberNamedMatrices(ByVal root As Frame) As Integer
            Dim count As Integer = 0
            Dim f As Frame = root
            While f IsNot Nothing
                If Not String.IsNullOrEmpty(f.Name) Then count += 1
                count += GetNumberNamedMatrices(f.FrameFirstChild)
                f = f.FrameSibling
            End While
            Return count
        End Function
    End Class

End Namespace
