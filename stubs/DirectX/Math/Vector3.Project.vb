' Stand-in for Managed DirectX 9: Vector3.Project and Unproject, between object space and a viewport's screen space, as D3DX.
Imports Microsoft.DirectX.Direct3D

Namespace Microsoft.DirectX

    Partial Public Structure Vector3

        ' D3DXVec3Project: through world * view * projection, then onto the viewport (y down, z into MinZ..MaxZ).
        Public Shared Function Project(ByVal v As Vector3, ByVal viewport As Viewport, ByVal projection As Matrix, ByVal view As Matrix, ByVal world As Matrix) As Vector3
            Dim c As Vector3 = TransformCoordinate(v, world * view * projection)
            Return New Vector3(viewport.X + (1 + c.X) * viewport.Width / 2, viewport.Y + (1 - c.Y) * viewport.Height / 2, viewport.MinZ + c.Z * (viewport.MaxZ - viewport.MinZ))
        End Function

        Public Sub Project(ByVal viewport As Viewport, ByVal projection As Matrix, ByVal view As Matrix, ByVal world As Matrix)
            Assign(Project(Me, viewport, projection, view, world))
        End Sub

        ' D3DXVec3Unproject: the inverse of Project.
        Public Shared Function Unproject(ByVal v As Vector3, ByVal viewport As Viewport, ByVal projection As Matrix, ByVal view As Matrix, ByVal world As Matrix) As Vector3
            Dim c As New Vector3(2 * (v.X - viewport.X) / viewport.Width - 1, 1 - 2 * (v.Y - viewport.Y) / viewport.Height, (v.Z - viewport.MinZ) / (viewport.MaxZ - viewport.MinZ))
            Return TransformCoordinate(c, Matrix.Invert(world * view * projection))
        End Function

        Public Sub Unproject(ByVal viewport As Viewport, ByVal projection As Matrix, ByVal view As Matrix, ByVal world As Matrix)
            Assign(Unproject(Me, viewport, projection, view, world))
        End Sub
    End Structure

End Namespace
