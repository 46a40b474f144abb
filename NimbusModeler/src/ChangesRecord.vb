Imports Nimbus
Imports NB = Nimbus.NimbusScene.ObjectType

Partial Public Class Changes

    ''' <summary>
    ''' Records, before MainForm changes an object, the state that undoing the change needs, and
    ''' pushes it onto the undo stack (the redo stack is left as it is, as the class says). The record holds what
    ''' the Do* handlers read back for its object and change type: the mesh data, a clone of an
    ''' object about to be removed (Complete with Restore), a material, effect text, texture copy or
    ''' transform vector. A Delete record needs only the index of the object that was added.
    ''' </summary>
    Public Sub RecordChange(ByVal Core As Core, ByVal ChangeType As ChangeType, ByVal Action As ChangeAction, ByVal ObjectIndex As Integer, ByVal ObjectType As NB, Optional ByVal MaterialIndex As Integer = -1, Optional ByVal BoneName As String = "", Optional ByVal ContainerIndex As Integer = -1, Optional ByVal ChangeName As String = "")
        ' The optional arguments fall back to -1 for the material and container indices and to
        ' empty text for the bone and change names. Those values are stored as given, so a record
        ' for an object with no material or container carries -1 in those fields.
        Dim Record As New ChangedObject(Core)
        Record.ChangeToolTipText = ChangeName
        Record.ChangeType = ChangeType
        Record.Action = Action
        Record.ObjectIndex = ObjectIndex
        Record.ObjectType = ObjectType
        Record.MaterialIndex = MaterialIndex
        Record.ParentBoneName = BoneName
        Record.MeshContainerIndex = ContainerIndex
        ' Only a Restore record reads the scene here. It must therefore be made before MainForm
        ' applies its change. A record with any other action holds just the indices and names set
        ' above.
        If Action = ChangeAction.Restore Then CaptureState(Record)
        ' The record is pushed whether or not CaptureState stored anything. An object type or
        ' change type with no case below leaves the state fields as the constructor left them.
        PushUndo(Record)
    End Sub

    Private Sub CaptureState(ByVal Record As ChangedObject)
        ' State is read from the global scene, not from the Core passed to RecordChange.
        ' ObjectIndex must index the list that ObjectType names.
        Dim Scene As MyScene = Globals.NimbusScene
        With Record
            Select Case .ObjectType
                Case NB.Geometry
                    Dim G As Nimbus.Geometry = Scene.Geometry(.ObjectIndex)
                    Select Case .ChangeType
                        Case ChangeType.Mesh : CaptureMesh(Record, G.D3DMesh)
                        Case ChangeType.Complete : .Geometry = G.Clone
                        ' MaterialIndex must be a valid slot in the geometry's material list. For
                        ' material changes the default of -1 would not index it.
                        Case ChangeType.MaterialColor : .Material = G.Material(.MaterialIndex).BaseMaterial
                        Case ChangeType.MaterialEffect
                            ' A material with no effect leaves .Effect unset, so the record
                            ' carries no effect text for it.
                            If G.Material(.MaterialIndex).Effect IsNot Nothing Then .Effect = G.Material(.MaterialIndex).Effect.EffectString
                        Case ChangeType.Position : .Vector = G.Position
                        Case ChangeType.Rotation : .Vector = G.Rotation
                        Case ChangeType.OutterRotation : .Vector = G.OuterRotation
                        Case ChangeType.Scaling : .Vector = G.Scale
                    End Select
                Case NB.Animation
                    Dim A = Scene.AnimationLayer(.ObjectIndex)
                    Select Case .ChangeType
                        ' Animation changes go through MeshContainerIndex as well as ObjectIndex.
                        ' The container is cloned whole, while the material cases reach into it by
                        ' MaterialIndex.
                        Case ChangeType.MeshContainer : .Container = A.Container(.MeshContainerIndex).Clone
                        Case ChangeType.MaterialColor : .Material = A.Container(.MeshContainerIndex).Material(.MaterialIndex).BaseMaterial
                        Case ChangeType.MaterialEffect
                            If A.Container(.MeshContainerIndex).Material(.MaterialIndex).Effect IsNot Nothing Then .Effect = A.Container(.MeshContainerIndex).Material(.MaterialIndex).Effect.EffectString
                        Case ChangeType.MaterialTexture
                            ' The texture is copied into the record's own Texture only when the
                            ' material has one. Otherwise nothing is copied.
                            If A.Container(.MeshContainerIndex).Material(.MaterialIndex).Texture IsNot Nothing Then A.Container(.MeshContainerIndex).Material(.MaterialIndex).Texture.CopyTo(.Texture)
                        Case ChangeType.Position : .Vector = A.Position
                        Case ChangeType.Rotation : .Vector = A.Rotation
                        Case ChangeType.Scaling : .Vector = A.Scale
                    End Select
                Case NB.AnimatedSprite
                    Select Case .ChangeType
                        ' A Complete change stores a clone of the sprite, not the live object.
                        ' Later edits to the scene's sprite therefore do not alter the captured
                        ' state.
                        Case ChangeType.Complete : .AnimatedSprite = Scene.AnimatedSprite(.ObjectIndex).Clone
                        Case ChangeType.Position : .Vector = Scene.AnimatedSprite(.ObjectIndex).Position
                        Case ChangeType.Rotation : .Vector = Scene.AnimatedSprite(.ObjectIndex).Rotation
                        Case ChangeType.Scaling : .Vector = Scene.AnimatedSprite(.ObjectIndex).Scaling
                    End Select
                Case NB.Sprite
                    Select Case .ChangeType
                        Case ChangeType.Complete : .Sprite = Scene.Sprite(.ObjectIndex).Clone
                        Case ChangeType.Position : .Vector = Scene.Sprite(.ObjectIndex).Position
                        Case ChangeType.Rotation : .Vector = Scene.Sprite(.ObjectIndex).Rotation
                        Case ChangeType.Scaling : .Vector = Scene.Sprite(.ObjectIndex).Scale
                        Case ChangeType.Texture
                            If Scene.Sprite(.ObjectIndex).Texture IsNot Nothing Then Scene.Sprite(.ObjectIndex).Texture.CopyTo(.Texture)
                    End Select
                Case NB.Camera
                    Select Case .ChangeType
                        Case ChangeType.Complete : .Cam = Scene.Camera(.ObjectIndex).Clone
                        Case ChangeType.CameraViewPosition : .Vector = Scene.Camera(.ObjectIndex).Position
                        Case ChangeType.CameraViewTarget : .Vector = Scene.Camera(.ObjectIndex).Target
                    End Select
                Case NB.Terrain
                    Select Case .ChangeType
                        Case ChangeType.Mesh : CaptureMesh(Record, Scene.Terrain(.ObjectIndex).D3DMesh)
                        Case ChangeType.Position : .Vector = Scene.Terrain(.ObjectIndex).Position
                        Case ChangeType.Rotation : .Vector = Scene.Terrain(.ObjectIndex).Rotation
                        Case ChangeType.Scaling : .Vector = Scene.Terrain(.ObjectIndex).Scale
                        Case ChangeType.Texture
                            ' Material index 0 names the base texture, 1 to 6 the detail textures.
                            If .MaterialIndex <= 0 Then
                                If Scene.Terrain(.ObjectIndex).Texture IsNot Nothing Then Scene.Terrain(.ObjectIndex).Texture.CopyTo(.Texture)
                            ElseIf Scene.Terrain(.ObjectIndex).DetailTexture(.MaterialIndex - 1) IsNot Nothing Then
                                ' A MaterialIndex of 3, for example, reads DetailTexture(2). A
                                ' negative index takes the base-texture branch through the <= 0
                                ' test.
                                Scene.Terrain(.ObjectIndex).DetailTexture(.MaterialIndex - 1).CopyTo(.Texture)
                            End If
                    End Select
                Case NB.Billboard
                    ' Billboards capture state only for a Complete change. Any other change type
                    ' records no state.
                    If .ChangeType = ChangeType.Complete Then .Billboard = Scene.Billboard(.ObjectIndex).Clone
                Case NB.Effect
                    ' An effect object's text goes into the same Effect field that material effect
                    ' changes use.
                    If .ChangeType = ChangeType.Complete Then .Effect = Scene.Effect(.ObjectIndex).EffectString
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Copies a mesh's vertex bytes, indices (three a face), attributes (one a face), declaration,
    ''' options and stride into the record, as the Mesh handlers read them back.
    ''' </summary>
    Private Shared Sub CaptureMesh(ByVal Record As ChangedObject, ByVal Mesh As Microsoft.DirectX.Direct3D.Mesh)
        ' Resets the record's mesh data before each part is filled in below.
        Record.Mesh = Nothing
        Record.Mesh.Options = Mesh.Options.Value
        Record.Mesh.Declaration = Mesh.Declaration
        Record.Mesh.NumVertices = Mesh.NumberVertices
        Record.Mesh.NumberOfBytesPerVertex = Mesh.NumberBytesPerVertex
        Dim Vertices As Microsoft.DirectX.GraphicsStream = Mesh.LockVertexBuffer(Microsoft.DirectX.Direct3D.LockFlags.ReadOnly)
        ' The read starts at the first vertex byte.
        Vertices.Position = 0
        ' The byte count is vertices times stride. For example, 100 vertices of 32 bytes read 3200
        ' bytes, the whole buffer as one flat array.
        Record.Mesh.Vertices = CType(Vertices.Read(GetType(Byte), New Integer() {Mesh.NumberVertices * Mesh.NumberBytesPerVertex}), Byte())
        Mesh.UnlockVertexBuffer()
        ' The buffer is unlocked first and the stream disposed after, so the lock is released
        ' before the stream object goes.
        Vertices.Dispose()
        Dim Indices As Microsoft.DirectX.GraphicsStream = Mesh.LockIndexBuffer(Microsoft.DirectX.Direct3D.LockFlags.ReadOnly)
        ' Indices are read as 32-bit integers, three per face. For example, 10 faces read 30
        ' integers.
        Record.Mesh.Indices = CType(Indices.Read(GetType(Integer), New Integer() {Mesh.NumberFaces * 3}), Integer())
        Mesh.UnlockIndexBuffer()
        Indices.Dispose()
        ' The attribute array holds one entry per face and is taken read-only. The unlock that
        ' follows releases the lock so later drawing can use the buffer.
        Record.Mesh.Attributes = Mesh.LockAttributeBufferArray(Microsoft.DirectX.Direct3D.LockFlags.ReadOnly)
        Mesh.UnlockAttributeBuffer()
    End Sub

End Class
