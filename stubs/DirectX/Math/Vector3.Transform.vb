' Stand-in for Managed DirectX 9: the transforms of Microsoft.DirectX.Vector3 (row vector times matrix, as D3DX).
Namespace Microsoft.DirectX

    Partial Public Structure Vector3

        ' D3DXVec3Transform: (x, y, z, 1) * M.
        Public Shared Function Transform(ByVal source As Vector3, ByVal sourceMatrix As Matrix) As Vector4
            Dim m As Matrix = sourceMatrix
            Return New Vector4(source.X * m.M11 + source.Y * m.M21 + source.Z * m.M31 + m.M41,
                               source.X * m.M12 + source.Y * m.M22 + source.Z * m.M32 + m.M42,
                               source.X * m.M13 + source.Y * m.M23 + source.Z * m.M33 + m.M43,
                               source.X * m.M14 + source.Y * m.M24 + source.Z * m.M34 + m.M44)
        End Function

        ' D3DXVec3TransformCoord: (x, y, z, 1) * M, divided by w.
        Public Shared Function TransformCoordinate(ByVal source As Vector3, ByVal sourceMatrix As Matrix) As Vector3
            Dim v As Vector4 = Transform(source, sourceMatrix)
            Return New Vector3(v.X / v.W, v.Y / v.W, v.Z / v.W)
        End Function

        ' D3DXVec3TransformNormal: (x, y, z, 0) * M.
        Public Shared Function TransformNormal(ByVal source As Vector3, ByVal sourceMatrix As Matrix) As Vector3
            Dim m As Matrix = sourceMatrix
            Return New Vector3(source.X * m.M11 + source.Y * m.M21 + source.Z * m.M31,
                               source.X * m.M12 + source.Y * m.M22 + source.Z * m.M32,
                               source.X * m.M13 + source.Y * m.M23 + source.Z * m.M33)
        End Function

        Public Sub TransformNormal(ByVal sourceMatrix As Matrix)
            Assign(TransformNormal(Me, sourceMatrix))
        End Sub
    End Structure

End Namespace
