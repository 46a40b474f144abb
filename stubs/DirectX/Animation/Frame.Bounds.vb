' Stand-in for Managed DirectX 9: the bounding sphere of the meshes of a frame hierarchy, each placed by the
' frames' combined transformations (root and its siblings included).
Namespace Microsoft.DirectX.Direct3D

    Partial Public Class Frame

        Public Shared Function CalculateBoundingSphere(ByVal root As Frame, ByRef objectCenter As Vector3) As Single
            Dim points As New List(Of Vector3)
            CollectPoints(root, Matrix.Identity, points)
            If points.Count = 0 Then
                objectCenter = New Vector3(0, 0, 0)
                Return 0
            End If
            Return Geometry.ComputeBoundingSphere(points.ToArray(), VertexFormats.Position, objectCenter)
        End Function

        Private Shared Sub CollectPoints(ByVal frame As Frame, ByVal parent As Matrix, ByVal points As List(Of Vector3))
            While frame IsNot Nothing
                Dim world As Matrix = frame.TransformationMatrix * parent
                Dim container As MeshContainer = frame.MeshContainer
                While container IsNot Nothing
                    Dim data As MeshData = container.MeshData
                    Dim mesh As BaseMesh = If(data.Mesh, If(CType(data.ProgressiveMesh, BaseMesh), data.PatchMesh))
                    If mesh IsNot Nothing Then
                        For Each p As Vector3 In mesh.ReadPositions()
                            points.Add(Vector3.TransformCoordinate(p, world))
                        Next
                    End If
                    container = container.NextContainer
                End While
                CollectPoints(frame.FrameFirstChild, world, points)
                frame = frame.FrameSibling
            End While
        End Sub
    End Class

End Namespace
