' Stand-in for Managed DirectX 9: TransformType and the device's Transforms; every matrix is kept as set.
Namespace Microsoft.DirectX.Direct3D

    Public Enum TransformType
        View = 2
        Projection = 3
        Texture0 = 16
        Texture1 = 17
        Texture2 = 18
        Texture3 = 19
        Texture4 = 20
        Texture5 = 21
        Texture6 = 22
        Texture7 = 23
        World = 256
        World1 = 257
        World2 = 258
        World3 = 259
    End Enum

    Partial Public Class Transforms
        Private ReadOnly matrices As New Dictionary(Of Integer, Matrix)

        Friend Function GetMatrix(ByVal state As Integer) As Matrix
            Dim m As Matrix
            If matrices.TryGetValue(state, m) Then Return m
            Return Matrix.Identity
        End Function

        Friend Sub SetMatrix(ByVal state As Integer, ByVal value As Matrix)
            matrices(state) = value
        End Sub

        Public Property World As Matrix
            Get
                Return GetMatrix(TransformType.World)
            End Get
            Set(ByVal value As Matrix)
                SetMatrix(TransformType.World, value)
            End Set
        End Property

        Public Property View As Matrix
            Get
                Return GetMatrix(TransformType.View)
            End Get
            Set(ByVal value As Matrix)
                SetMatrix(TransformType.View, value)
            End Set
        End Property

        Public Property Projection As Matrix
            Get
                Return GetMatrix(TransformType.Projection)
            End Get
            Set(ByVal value As Matrix)
                SetMatrix(TransformType.Projection, value)
            End Set
        End Property

        ''' <summary>World matrix number index of the vertex-blend palette (index 0 is World).</summary>
        Public Sub SetWorldMatrixByIndex(ByVal index As Integer, ByVal matrix As Matrix)
            SetMatrix(TransformType.World + index, matrix)
        End Sub

    End Class

End Namespace
