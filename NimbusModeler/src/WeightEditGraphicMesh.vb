' Computes the centroid of each triangle in the editable mesh by reading indices and vertex
' positions directly from its locked Direct3D buffers.
Imports System.Collections.Generic

Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

Public Structure WeightEditGraphicMesh

Public MeshRep As Mesh
Public MeshPointRep As Mesh
Public Original As Mesh
Public Matrices() As Matrix
Public SkinInfo As SkinInformation
Public SkinInfoBackUp As List(Of SkinInformation)
Public IsSkinned As Boolean
Public VertexStart As Integer
Public VertexEnd As Integer
Public Enabled As Boolean
Public CurrentUndo As Integer
Public Shared UndoCount As Integer = 10
Public Vertices() As ModifyAnimationVertexWeight
Public Selected As Boolean

''' <summary>
''' Returns one point per face, in face order, or Nothing when no mesh is set.
''' </summary>
Public Function GetCenterOfFaces() As Nimbus.Vector3()

If MeshRep Is Nothing Then Return Nothing

Dim V(MeshRep.NumberFaces - 1) As Nimbus.Vector3
Dim VS As GraphicsStream = MeshRep.LockVertexBuffer(LockFlags.ReadOnly)
Dim VI As GraphicsStream = MeshRep.LockIndexBuffer(LockFlags.ReadOnly)
VS.Position = 0
VI.Position = 0

Dim T_SINGLE As Type = GetType(Single)
Dim T_INT As Type = GetType(Integer)
Dim Stride As Integer = MeshRep.NumberBytesPerVertex
Dim I1, I2, I3 As Integer
Dim V1, V2, V3 As Nimbus.Vector3

For X As Integer = 0 To V.Length - 1

    ' Each face takes three consecutive 32-bit indices, so the index stream advances in order
    ' while the vertex stream jumps.
    I1 = VI.Read(T_INT)
    I2 = VI.Read(T_INT)
    I3 = VI.Read(T_INT)

    ' The position is read as the vertex's first three floats; with a 32-byte stride, index 5
    ' starts at byte 160.
    VS.Position = CLng(I1) * Stride
    V1 = New Nimbus.Vector3(VS.Read(T_SINGLE), VS.Read(T_SINGLE), VS.Read(T_SINGLE))
    VS.Position = CLng(I2) * Stride
    V2 = New Nimbus.Vector3(VS.Read(T_SINGLE), VS.Read(T_SINGLE), VS.Read(T_SINGLE))
    VS.Position = CLng(I3) * Stride
    V3 = New Nimbus.Vector3(VS.Read(T_SINGLE), VS.Read(T_SINGLE), VS.Read(T_SINGLE))

    V(X) = (V1 + V2 + V3) / 3.0!

Next

' Both buffers are unlocked before their streams are closed.
MeshRep.UnlockVertexBuffer()
MeshRep.UnlockIndexBuffer()
VS.Close() : VS.Dispose() : VS = Nothing
VI.Close() : VI.Dispose() : VI = Nothing

T_SINGLE = Nothing : T_INT = Nothing
Return V

End Function

End Structure
