' Rebuilds the display meshes of the selected animated object after its bone weights or vertices
' are edited, and zooms or moves the selected camera on mouse-wheel input. Both rebuild methods
' walk the shared VertexWeightModifyMeches array, whose entry i is paired with Container(i) of the
' selected object's animation layer. Each entry keeps three meshes in step: Original (the unposed
' source), MeshRep (the posed mesh) and MeshPointRep (a position-plus-diffuse copy). A weight
' rebuild replaces the container's SkinInformation and keeps up to ten earlier skin copies for
' undo. A vertex rebuild first pushes Original into the container and then regenerates MeshRep and
' MeshPointRep from it.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports Nimbus
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Private Variables"
#End Region

#Region "Built-In Functions"
   ''' <summary>
   ''' 完成或者更新骨骼动画蒙皮的信息
   ''' </summary>
   Private Sub RebuildAnimationRepresentation(Optional ByVal Selectedonly As Boolean = False)
       ' The two dictionaries are parallel per-bone lists: for bone key b, entry n of the weight
       ' list and entry n of the index list describe the same vertex, which is the pairing
       ' SetBoneInfluence expects. They are reused across meshes and cleared before each one.
       Dim FirstVertexWeight As Dictionary(Of Integer, List(Of Single)) = New Dictionary(Of Integer, List(Of Single))
       Dim FirstVertexTable As Dictionary(Of Integer, List(Of Integer)) = New Dictionary(Of Integer, List(Of Integer))

       ' Both branches do the same rebuild; this branch only handles skinned meshes that are also
       ' selected, while the other handles every skinned mesh.
       If Selectedonly Then
           For i As Integer = 0 To VertexWeightModifyMeches.Length - 1
               If VertexWeightModifyMeches(i).IsSkinned And VertexWeightModifyMeches(i).Selected Then
                   FirstVertexWeight.Clear()
                   FirstVertexTable.Clear()
                   ' Keys run from 0 to the current SkinInfo bone count minus one. Any bone index
                   ' stored on a vertex must fall in that range, and Matrices.Length must not
                   ' exceed it, or a later dictionary lookup throws KeyNotFoundException.
                   For j As Integer = 0 To VertexWeightModifyMeches(i).SkinInfo.NumberBones - 1
                       FirstVertexWeight.Add(j, New List(Of Single))
                       FirstVertexTable.Add(j, New List(Of Integer))
                   Next
                   ' The loop bound comes from MeshRep's vertex count but indexes the Vertices
                   ' array, so Vertices must hold at least that many entries.
                   For k As Integer = 0 To VertexWeightModifyMeches(i).MeshRep.NumberVertices - 1
                       ' Exit For leaves the whole vertex loop, so the first vertex with no bone
                       ' list ends collection and no later vertex adds any influence.
                       If VertexWeightModifyMeches(i).Vertices(k).VertexBonesIndex Is Nothing Then
                           Exit For
                       End If
                       ' Example: a vertex with VertexIndex 7, bones {0, 2} and weights {0.6, 0.4}
                       ' appends 0.6 and 7 to bone 0's lists, and 0.4 and 7 to bone 2's lists.
                       For v As Integer = 0 To VertexWeightModifyMeches(i).Vertices(k).VertexBonesIndex.Length - 1
                           FirstVertexWeight(VertexWeightModifyMeches(i).Vertices(k).VertexBonesIndex(v)).Add(VertexWeightModifyMeches(i).Vertices(k).VertexWeights(v))
                           FirstVertexTable(VertexWeightModifyMeches(i).Vertices(k).VertexBonesIndex(v)).Add(VertexWeightModifyMeches(i).Vertices(k).VertexIndex)
                       Next
                   Next
                   ' Undo ring of ten skin copies, taken before the skin is replaced so each copy
                   ' holds the pre-edit weights. Until ten exist, copies are appended. After that
                   ' CurrentUndo advances and wraps: from 9 it becomes 10, is reset to 0, and slot
                   ' 0 is disposed and overwritten with the new copy.
                   If VertexWeightModifyMeches(i).SkinInfoBackUp.Count < 10 Then
                       VertexWeightModifyMeches(i).SkinInfoBackUp.Add(VertexWeightModifyMeches(i).SkinInfo.Clone)
                   Else
                       VertexWeightModifyMeches(i).CurrentUndo += 1
                       If VertexWeightModifyMeches(i).CurrentUndo = 10 Then
                           VertexWeightModifyMeches(i).CurrentUndo = 0
                       End If
                       VertexWeightModifyMeches(i).SkinInfoBackUp(VertexWeightModifyMeches(i).CurrentUndo).Dispose()
                       VertexWeightModifyMeches(i).SkinInfoBackUp(VertexWeightModifyMeches(i).CurrentUndo) = Nothing
                       VertexWeightModifyMeches(i).SkinInfoBackUp(VertexWeightModifyMeches(i).CurrentUndo) = VertexWeightModifyMeches(i).SkinInfo.Clone
                   End If
                   ' The container's skin is disposed and rebuilt from scratch rather than edited.
                   ' The undo copy was already cloned above, so it does not depend on the disposed
                   ' object.
                   NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).SkinInformation.Dispose()
                   NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).SkinInformation = Nothing
                   ' Vertex count comes from Original and bone count from Matrices.Length. The FVF
                   ' passed here is replaced on the next line by Original's declaration, so the
                   ' skin layout matches the stream UpdateSkinnedMesh reads below.
                   NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).SkinInformation = New SkinInformation(VertexWeightModifyMeches(i).Original.NumberVertices, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, VertexWeightModifyMeches(i).Matrices.Length)
                   NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).SkinInformation.Declaration = VertexWeightModifyMeches(i).Original.Declaration
                   ' SkinInfo and the container now point at the same SkinInformation object, so
                   ' later undo copies and skinning calls use the rebuilt weights.
                   VertexWeightModifyMeches(i).SkinInfo = NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).SkinInformation
                   ' Each bone j takes its name from frame j, its offset matrix from the
                   ' container, and its influences from the lists built above. A bone with no
                   ' weighted vertices gets a count of zero and empty arrays.
                   For j As Integer = 0 To VertexWeightModifyMeches(i).Matrices.Length - 1
                       VertexWeightModifyMeches(i).SkinInfo.SetBoneName(j, NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).GetFrames(j).Name)
                       VertexWeightModifyMeches(i).SkinInfo.SetBoneOffsetMatrix(j, NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).GetOffsetMatrices(j))
                       VertexWeightModifyMeches(i).SkinInfo.SetBoneInfluence(j, FirstVertexWeight(j).Count, FirstVertexTable(j).ToArray, FirstVertexWeight(j).ToArray)
                   Next
                   ' ObjectFlags starts at zero. Managed is always added and Use32Bit only when
                   ' Original has 32-bit indices, so the clone keeps Original's index size.
                   Dim ObjectFlags As MeshFlags
                   If VertexWeightModifyMeches(i).Original.Options.Use32Bit Then
                       ObjectFlags = MeshFlags.Use32Bit
                   End If
                   ObjectFlags = MeshFlags.Managed Or ObjectFlags
                   VertexWeightModifyMeches(i).MeshRep.Dispose()
                   VertexWeightModifyMeches(i).MeshRep = Nothing
                   ' MeshRep is recreated from Original so it has the same declaration and vertex
                   ' count. Its vertex data is then overwritten by the skinning step.
                   VertexWeightModifyMeches(i).MeshRep = VertexWeightModifyMeches(i).Original.Clone(ObjectFlags, VertexWeightModifyMeches(i).Original.Declaration, UIRender.Core.Direct3DDevice)
                   Dim OriginalVertexStream As GraphicsStream = VertexWeightModifyMeches(i).Original.LockVertexBuffer(LockFlags.ReadOnly)
                   Dim ObjectVertexStream As GraphicsStream = VertexWeightModifyMeches(i).MeshRep.LockVertexBuffer(LockFlags.None)
                   OriginalVertexStream.Position = 0
                   ObjectVertexStream.Position = 0
                   ' Original's unposed vertices are read and written posed into MeshRep, using
                   ' Matrices as the bone transforms. Nothing is passed for the separate normal
                   ' matrices. Both stream positions were reset to 0 so reading and writing start
                   ' at the first vertex.
                   VertexWeightModifyMeches(i).SkinInfo.UpdateSkinnedMesh(VertexWeightModifyMeches(i).Matrices, Nothing, OriginalVertexStream, ObjectVertexStream)
                   VertexWeightModifyMeches(i).Original.UnlockVertexBuffer()
                   OriginalVertexStream.Dispose()
                   OriginalVertexStream = Nothing
                   ' The same variable is reused for MeshPointRep's buffer. MeshRep stays locked
                   ' because its posed vertices are read in the copy loop below.
                   OriginalVertexStream = VertexWeightModifyMeches(i).MeshPointRep.LockVertexBuffer(LockFlags.None)
                   OriginalVertexStream.Position = 0
                   ' UpdateSkinnedMesh may have moved ObjectVertexStream, so it is rewound before
                   ' vertex-by-vertex reading.
                   ObjectVertexStream.Position = 0
                   'Default Bytes Per Vertex -DI_VERTEX
                   For j As Integer = 0 To VertexWeightModifyMeches(i).MeshPointRep.NumberVertices - 1
                       ' Reads the first three singles of the posed vertex, which assumes position
                       ' sits at byte 0 in both layouts.
                       Dim CurrentVertex As New Nimbus.Vector3(CSng(ObjectVertexStream.Read(GetType(Single))), CSng(ObjectVertexStream.Read(GetType(Single))), CSng(ObjectVertexStream.Read(GetType(Single))))
                       OriginalVertexStream.Write(CurrentVertex.X)
                       OriginalVertexStream.Write(CurrentVertex.Y)
                       OriginalVertexStream.Write(CurrentVertex.Z)
                       ' Each stream skips the rest of its own stride after the 12 position bytes.
                       ' For a 16-byte position-plus-diffuse point vertex it skips 4, so the
                       ' diffuse value stays as it was. For a 32-byte position, normal and texture
                       ' vertex it skips 20.
                       OriginalVertexStream.Position += VertexWeightModifyMeches(i).MeshPointRep.NumberBytesPerVertex - 12
                       ObjectVertexStream.Position += VertexWeightModifyMeches(i).MeshRep.NumberBytesPerVertex - 12
                   Next
                   ' Both buffers are unlocked before their streams are disposed. MeshRep is
                   ' unlocked only now because it was the read source for the copy.
                   VertexWeightModifyMeches(i).MeshPointRep.UnlockVertexBuffer()
                   VertexWeightModifyMeches(i).MeshRep.UnlockVertexBuffer()
                   ObjectVertexStream.Dispose()
                   ObjectVertexStream = Nothing
                   OriginalVertexStream.Dispose()
                   OriginalVertexStream = Nothing
               End If
           Next
       Else
           ' Same rebuild as the selected-only branch, applied to every skinned mesh whatever its
           ' selection state.
           For i As Integer = 0 To VertexWeightModifyMeches.Length - 1
               If VertexWeightModifyMeches(i).IsSkinned Then
                   FirstVertexWeight.Clear()
                   FirstVertexTable.Clear()
                   For j As Integer = 0 To VertexWeightModifyMeches(i).SkinInfo.NumberBones - 1
                       FirstVertexWeight.Add(j, New List(Of Single))
                       FirstVertexTable.Add(j, New List(Of Integer))
                   Next
                   For k As Integer = 0 To VertexWeightModifyMeches(i).MeshRep.NumberVertices - 1
                       If VertexWeightModifyMeches(i).Vertices(k).VertexBonesIndex Is Nothing Then
                           Exit For
                       End If
                       For v As Integer = 0 To VertexWeightModifyMeches(i).Vertices(k).VertexBonesIndex.Length - 1
                           FirstVertexWeight(VertexWeightModifyMeches(i).Vertices(k).VertexBonesIndex(v)).Add(VertexWeightModifyMeches(i).Vertices(k).VertexWeights(v))
                           FirstVertexTable(VertexWeightModifyMeches(i).Vertices(k).VertexBonesIndex(v)).Add(VertexWeightModifyMeches(i).Vertices(k).VertexIndex)
                       Next
                   Next
                   ' Same ten-slot undo ring as in the selected-only branch, advancing this mesh's
                   ' own CurrentUndo.
                   If VertexWeightModifyMeches(i).SkinInfoBackUp.Count < 10 Then
                       VertexWeightModifyMeches(i).SkinInfoBackUp.Add(VertexWeightModifyMeches(i).SkinInfo.Clone)
                   Else
                       VertexWeightModifyMeches(i).CurrentUndo += 1
                       If VertexWeightModifyMeches(i).CurrentUndo = 10 Then
                           VertexWeightModifyMeches(i).CurrentUndo = 0
                       End If
                       VertexWeightModifyMeches(i).SkinInfoBackUp(VertexWeightModifyMeches(i).CurrentUndo).Dispose()
                       VertexWeightModifyMeches(i).SkinInfoBackUp(VertexWeightModifyMeches(i).CurrentUndo) = Nothing
                       VertexWeightModifyMeches(i).SkinInfoBackUp(VertexWeightModifyMeches(i).CurrentUndo) = VertexWeightModifyMeches(i).SkinInfo.Clone
                   End If
                   NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).SkinInformation.Dispose()
                   NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).SkinInformation = Nothing
                   ' Unlike the selected-only branch, the declaration is passed straight to the
                   ' constructor, giving the same final layout in one step.
                   NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).SkinInformation = New SkinInformation(VertexWeightModifyMeches(i).Original.NumberVertices, VertexWeightModifyMeches(i).Original.Declaration, VertexWeightModifyMeches(i).Matrices.Length)
                   VertexWeightModifyMeches(i).SkinInfo = NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).SkinInformation
                   For j As Integer = 0 To VertexWeightModifyMeches(i).Matrices.Length - 1
                       VertexWeightModifyMeches(i).SkinInfo.SetBoneName(j, NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).GetFrames(j).Name)
                       VertexWeightModifyMeches(i).SkinInfo.SetBoneOffsetMatrix(j, NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).GetOffsetMatrices(j))
                       ' Bone count, names, offsets and influences are filled as in the
                       ' selected-only branch, with the same key-range requirement on the
                       ' dictionaries.
                       VertexWeightModifyMeches(i).SkinInfo.SetBoneInfluence(j, FirstVertexWeight(j).Count, FirstVertexTable(j).ToArray, FirstVertexWeight(j).ToArray)
                   Next
                   Dim ObjectFlags As MeshFlags
                   If VertexWeightModifyMeches(i).Original.Options.Use32Bit Then
                       ObjectFlags = MeshFlags.Use32Bit
                   End If
                   ObjectFlags = MeshFlags.Managed Or ObjectFlags
                   VertexWeightModifyMeches(i).MeshRep.Dispose()
                   VertexWeightModifyMeches(i).MeshRep = Nothing
                   VertexWeightModifyMeches(i).MeshRep = VertexWeightModifyMeches(i).Original.Clone(ObjectFlags, VertexWeightModifyMeches(i).Original.Declaration, UIRender.Core.Direct3DDevice)
                   Dim OriginalVertexStream As GraphicsStream = VertexWeightModifyMeches(i).Original.LockVertexBuffer(LockFlags.ReadOnly)
                   Dim ObjectVertexStream As GraphicsStream = VertexWeightModifyMeches(i).MeshRep.LockVertexBuffer(LockFlags.None)
                   OriginalVertexStream.Position = 0
                   ObjectVertexStream.Position = 0
                   ' Poses MeshRep from Original with the new skin, then the loop below copies the
                   ' posed positions into MeshPointRep.
                   VertexWeightModifyMeches(i).SkinInfo.UpdateSkinnedMesh(VertexWeightModifyMeches(i).Matrices, Nothing, OriginalVertexStream, ObjectVertexStream)
                   VertexWeightModifyMeches(i).Original.UnlockVertexBuffer()
                   OriginalVertexStream.Dispose()
                   OriginalVertexStream = Nothing
                   OriginalVertexStream = VertexWeightModifyMeches(i).MeshPointRep.LockVertexBuffer(LockFlags.None)
                   OriginalVertexStream.Position = 0
                   ObjectVertexStream.Position = 0
                   'Default Bytes Per Vertex -DI_VERTEX
                   For j As Integer = 0 To VertexWeightModifyMeches(i).MeshPointRep.NumberVertices - 1
                       Dim CurrentVertex As New Nimbus.Vector3(CSng(ObjectVertexStream.Read(GetType(Single))), CSng(ObjectVertexStream.Read(GetType(Single))), CSng(ObjectVertexStream.Read(GetType(Single))))
                       OriginalVertexStream.Write(CurrentVertex.X)
                       OriginalVertexStream.Write(CurrentVertex.Y)
                       OriginalVertexStream.Write(CurrentVertex.Z)
                       ' Same per-stride skip as above, keeping the point mesh's non-position
                       ' bytes intact.
                       OriginalVertexStream.Position += VertexWeightModifyMeches(i).MeshPointRep.NumberBytesPerVertex - 12
                       ObjectVertexStream.Position += VertexWeightModifyMeches(i).MeshRep.NumberBytesPerVertex - 12
                   Next
                   VertexWeightModifyMeches(i).MeshPointRep.UnlockVertexBuffer()
                   VertexWeightModifyMeches(i).MeshRep.UnlockVertexBuffer()
                   ObjectVertexStream.Dispose()
                   ObjectVertexStream = Nothing
                   OriginalVertexStream.Dispose()
                   OriginalVertexStream = Nothing
               End If
           Next
       End If
   End Sub

   ''' <summary>
   ''' Pushes each edited Original into its container and rebuilds every entry, skinned or not.
   ''' Skinned meshes are posed with their current Matrices; unskinned ones are moved by their
   ''' parent frame's combined transform. MeshPointRep is then rebuilt while keeping its per-vertex
   ''' 4-byte values.
   ''' </summary>
   Private Sub RebuildAnimationRepresentationModifyVertices()
       For i As Integer = 0 To VertexWeightModifyMeches.Length - 1
           Dim CurrentMeshOp As MeshOptions
           ' CurrentMeshOp first supplies Original's index size for MeshRep's flags, and is reused
           ' further down for MeshPointRep's clone options.
           CurrentMeshOp = VertexWeightModifyMeches(i).Original.Options
           Dim ObjectFlags As MeshFlags
           If CurrentMeshOp.Use32Bit Then
               ObjectFlags = MeshFlags.Use32Bit
           End If
           ObjectFlags = MeshFlags.Managed Or ObjectFlags
           ' The container receives the edited mesh, and Original is reassigned from
           ' GetOriginalMesh so later reads use the mesh the container now reports.
           NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).SetMesh(VertexWeightModifyMeches(i).Original)
           VertexWeightModifyMeches(i).Original = NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).GetOriginalMesh
           ' The container's regeneration runs before MeshRep is cloned below, so the clone
           ' reflects it.
           If VertexWeightModifyMeches(i).IsSkinned Then
               NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).GenerateSkinnedMesh()
           Else
               NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).RebuildMeshData()
           End If
           VertexWeightModifyMeches(i).MeshRep.Dispose()
           VertexWeightModifyMeches(i).MeshRep = Nothing
           ' The flags were computed from Original's options before SetMesh, so MeshRep keeps the
           ' index size the edited mesh had.
           VertexWeightModifyMeches(i).MeshRep = NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).GetOriginalMesh().Clone(ObjectFlags, NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).GetOriginalMesh().Declaration, UIRender.Core.Direct3DDevice)
           If VertexWeightModifyMeches(i).IsSkinned Then
               ' Skinned meshes are posed with the existing SkinInfo and Matrices, the same step
               ' the weight rebuild uses.
               Dim OriginalVertexStream As GraphicsStream = VertexWeightModifyMeches(i).Original.LockVertexBuffer(LockFlags.ReadOnly)
               Dim ObjectVertexStream As GraphicsStream = VertexWeightModifyMeches(i).MeshRep.LockVertexBuffer(LockFlags.None)
               OriginalVertexStream.Position = 0
               ObjectVertexStream.Position = 0
               VertexWeightModifyMeches(i).SkinInfo.UpdateSkinnedMesh(VertexWeightModifyMeches(i).Matrices, Nothing, OriginalVertexStream, ObjectVertexStream)
               VertexWeightModifyMeches(i).MeshRep.UnlockVertexBuffer()
               VertexWeightModifyMeches(i).Original.UnlockVertexBuffer()
               ObjectVertexStream.Dispose()
               ObjectVertexStream = Nothing
               OriginalVertexStream.Dispose()
               OriginalVertexStream = Nothing
           Else
               ' For an unskinned mesh, the parent frame is looked up by name. When it is not
               ' found, MeshRep keeps unposed positions and Matrices is left unchanged.
               Dim CurrentLayer As AnimationFrameLayer = NimbusScene.AnimationLayer(NimbusScene.SelectedObject).ChildBone.Find(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).ParentFrameName)
               If Not CurrentLayer Is Nothing Then
                   Dim MeshOriginalPosition As GraphicsStream = VertexWeightModifyMeches(i).MeshRep.LockVertexBuffer(LockFlags.None)
                   ' Matrices becomes a one-element array holding the frame's combined transform,
                   ' which the loop applies to every vertex.
                   VertexWeightModifyMeches(i).Matrices = New Microsoft.DirectX.Matrix() {CType(CurrentLayer.CombinedTransformationMatrix, Microsoft.DirectX.Matrix)}
                   MeshOriginalPosition.Position = 0
                   For j As Integer = 0 To VertexWeightModifyMeches(i).MeshRep.NumberVertices - 1
                       Dim CurrentVector As New Nimbus.Vector3(CSng(MeshOriginalPosition.Read(GetType(Single))), CSng(MeshOriginalPosition.Read(GetType(Single))), CSng(MeshOriginalPosition.Read(GetType(Single))))
                       ' TransformCoordinate applies the full matrix, translation included, to the
                       ' position just read.
                       CurrentVector = Nimbus.Vector3.TransformCoordinate(CurrentVector, CType(VertexWeightModifyMeches(i).Matrices(0), Nimbus.Matrix))
                       ' Reading advanced the stream by 12 bytes, so it steps back to overwrite
                       ' that same position in place, then skips the rest of the stride to reach
                       ' the next vertex.
                       MeshOriginalPosition.Position -= 12
                       MeshOriginalPosition.Write(CurrentVector.X)
                       MeshOriginalPosition.Write(CurrentVector.Y)
                       MeshOriginalPosition.Write(CurrentVector.Z)
                       MeshOriginalPosition.Position += VertexWeightModifyMeches(i).MeshRep.NumberBytesPerVertex - 12
                   Next
                   VertexWeightModifyMeches(i).MeshRep.UnlockVertexBuffer()
                   MeshOriginalPosition.Dispose()
                   MeshOriginalPosition = Nothing
               End If
           End If
           ' A copy of the old point mesh is kept because the new one is cloned from MeshRep. The
           ' clone would not carry the 4-byte value each old point vertex stores after its
           ' position.
           Dim Keepunskinned As Mesh = VertexWeightModifyMeches(i).MeshPointRep.Clone(VertexWeightModifyMeches(i).MeshPointRep.Options.Value, VertexWeightModifyMeches(i).MeshPointRep.Declaration, UIRender.Core.Direct3DDevice)
           VertexWeightModifyMeches(i).MeshPointRep.Dispose()
           VertexWeightModifyMeches(i).MeshPointRep = Nothing
           CurrentMeshOp = VertexWeightModifyMeches(i).MeshRep.Options
           ' The new point mesh has the Position|Diffuse layout, 16 bytes per vertex, with
           ' positions taken from the posed MeshRep.
           VertexWeightModifyMeches(i).MeshPointRep = VertexWeightModifyMeches(i).MeshRep.Clone(CurrentMeshOp.Value, VertexFormats.Position Or VertexFormats.Diffuse, UIRender.Core.Direct3DDevice)
           Dim KeepVertexStream As GraphicsStream = Keepunskinned.LockVertexBuffer(LockFlags.None)
           Dim PointVertexStream As GraphicsStream = VertexWeightModifyMeches(i).MeshPointRep.LockVertexBuffer(LockFlags.None)
           PointVertexStream.Position = 0
           KeepVertexStream.Position = 0
           ' Each pass skips the 12-byte position in both streams, then reads 4 bytes and writes 4
           ' bytes. That leaves both streams at the next 16-byte vertex, so both layouts must be
           ' 16 bytes wide. The new mesh must also have at least as many vertices as the kept
           ' copy.
           For j As Integer = 0 To Keepunskinned.NumberVertices - 1
               KeepVertexStream.Position += 12
               PointVertexStream.Position += 12
               Dim CurrentVertexIndex As Integer = CType(KeepVertexStream.Read(GetType(Integer)), Integer)
               PointVertexStream.Write(CurrentVertexIndex)
           Next
           ' The temporary copy is unlocked and disposed once its values are moved. The new point
           ' mesh is unlocked afterwards.
           Keepunskinned.UnlockVertexBuffer()
           KeepVertexStream.Dispose()
           KeepVertexStream = Nothing
           Keepunskinned.Dispose()
           Keepunskinned = Nothing
           VertexWeightModifyMeches(i).MeshPointRep.UnlockVertexBuffer()
           PointVertexStream.Dispose()
           PointVertexStream = Nothing
       Next
   End Sub
#End Region

   ''' <summary>
   ''' Mouse-wheel handler: changes the selected camera according to its type, marks the document
   ''' modified, then repaints.
   ''' </summary>
   Private Sub Viewer_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
       ' Without a scene or with a zero delta nothing happens, not even a repaint.
       If NimbusScene Is Nothing OrElse e.Delta = 0 Then Exit Sub
       ' The raw wheel delta is passed through DegreeToRadian, and every camera step below scales
       ' with that value.
       Dim Delta As Single = MathAide.DegreeToRadian(e.Delta)
       Select Case NimbusScene.Camera(NimbusScene.SelectedCamera).CameraType
           ' Static and run-time cameras ignore the wheel, but the view is still repainted at the
           ' end.
           Case CameraType.StaticCamera
           Case CameraType.RunTimeCamera
           Case CameraType.FirstPersonCamera
               ' Holding right Ctrl gives a fine step of one tenth. With converted delta d, the
               ' camera moves by -0.1·d on the second axis instead of -d.
               If RCtrlDown = True Then
                   CType(NimbusScene.Camera(NimbusScene.SelectedCamera), FirstPersonCamera).Move(0, -Delta * 0.1F, 0)
                   Modified = True
               Else
                   CType(NimbusScene.Camera(NimbusScene.SelectedCamera), FirstPersonCamera).Move(0, -Delta, 0)
                   Modified = True
               End If
           Case CameraType.TrackBallCamera
               Dim CurrentCamera As TrackBallCamera
               If RCtrlDown = True Then
                   CurrentCamera = CType(NimbusScene.Camera(NimbusScene.SelectedCamera), TrackBallCamera)
                   ' The zoom step is proportional to the current radius, so it shrinks as the
                   ' camera closes in. With radius 50 and converted delta d, the step is 0.05·d
                   ' here and 0.5·d in the unmodified branch.
                   Dim Presentradius As Single = CurrentCamera.TrackBallRadius
                   CurrentCamera.Zoom(Delta * Presentradius * 0.001F)
                   Modified = True
                   ' Once the radius falls to 0.01 or below, the proportional step would all but
                   ' vanish, so the radius is reset to 50.
                   If CurrentCamera.TrackBallRadius <= 0.01F Then
                       CurrentCamera.TrackBallRadius = 50.0F
                   End If
                   CurrentCamera = Nothing
               Else
                   CurrentCamera = CType(NimbusScene.Camera(NimbusScene.SelectedCamera), TrackBallCamera)
                   Dim Presentradius As Single = CurrentCamera.TrackBallRadius
                   CurrentCamera.Zoom(Delta * Presentradius * 0.01F)
                   Modified = True
                   ' Same reset as the fine-zoom branch, for the coarse step.
                   If CurrentCamera.TrackBallRadius <= 0.01F Then
                       CurrentCamera.TrackBallRadius = 50.0F
                   End If
                   CurrentCamera = Nothing
               End If
           ' The constrained camera zooms by the converted delta with no scaling and no Ctrl
           ' variant.
           Case CameraType.ConstrainedCamera
               CType(NimbusScene.Camera(NimbusScene.SelectedCamera), ConstrainedCamera).Zoom(Delta)
               Modified = True
       End Select
       ' Repaints for every camera type once the early exit has been passed.
       CorePaint()
   End Sub

End Class
