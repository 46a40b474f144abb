' Keeps undo and redo history for edits to the Nimbus scene as two stacks of ChangedObject
' records. Each record holds the state an object had before an edit. Undo and Redo pop a record
' and route it by ObjectType to a Do* handler. The handler first copies the object's present state
' into a new record, then applies the stored state to Globals.NimbusScene and, in some cases, the
' main form's object tree, and pushes the new record onto the opposite stack so the step can be
' reversed. Records find their target only by ObjectIndex, so the Clear overloads drop or renumber
' records when scene objects go away. ChangedObject.Dispose releases the copies a record owns.
Imports Nimbus
Imports NB = Nimbus.NimbusScene.ObjectType

''' <summary>
''' Each handler below gets a popped record and a direction flag: Undo = True sends the inverse
''' record to RedoList, and False sends it to UndoList. This lets one handler serve both Undo and
''' Redo. Handlers read the record's fields through With, so a leading dot refers to the popped
''' record and Current is the inverse being built.
''' </summary>
Public Class Changes
#Region "Change Operations"
    ''' <summary>
    ''' Restore asks a handler to put the record's stored state back into the scene. Delete asks it
    ''' to remove the object or resource the record points at. Handlers read this together with
    ''' ChangedObject.Deleted, which marks a record whose object is absent from the scene.
    ''' </summary>
    Public Enum ChangeAction
        Restore = 0
        Delete = 1 ' Mark something as deleted
    End Enum

    ''' <summary>
    ''' One history entry. Only the fields that fit its ChangeType and ObjectType are filled; the
    ''' rest keep their defaults. A handler that uses a stored copy usually sets that field to
    ''' Nothing or disposes it afterwards. Records removed by the Clear overloads are released
    ''' through Dispose.
    ''' </summary>
    Private Class ChangedObject
        ''' <summary>
        ''' Returned by GetUndoToolTipText or GetRedoToolTipText while this record is on top of its
        ''' stack. Most handlers copy it into the inverse record so the label follows the edit back
        ''' and forth.
        ''' </summary>
        Friend ChangeToolTipText As String = ""
        ''' <summary>
        ''' Supplies Direct3DDevice when a mesh is rebuilt from a snapshot. Every inverse record is
        ''' created with the same core as the record it answers.
        ''' </summary>
        Friend CoreCopy As Core
        ''' <summary>
        ''' Selects the Case inside the handler. Clear(Type) filters the stacks by this value.
        ''' </summary>
        Friend ChangeType As ChangeType
        ''' <summary>
        ''' Position of the target in the scene collection for ObjectType, such as Geometry,
        ''' AnimationLayer or Sprite. Because this is an index and not a reference,
        ''' Clear(ObjectIndex, ObjectType) must renumber records when an earlier object is removed.
        ''' </summary>
        Friend ObjectIndex As Integer
        ''' <summary>
        ''' Material slot within a geometry or mesh container. For terrain Texture records it
        ''' selects the texture slot instead: 0 is the main texture and n is DetailTexture(n - 1).
        ''' </summary>
        Friend MaterialIndex As Integer
        ''' <summary>
        ''' Which container of an animation layer the record targets. It is used together with
        ''' MaterialIndex for container materials.
        ''' </summary>
        Friend MeshContainerIndex As Integer
        Friend ParentBoneName As String
        ''' <summary>
        ''' Chooses the handler in Undo and Redo. Complete records set it explicitly, because their
        ''' inverse may target a new index.
        ''' </summary>
        Friend ObjectType As Nimbus.NimbusScene.ObjectType
        ''' <summary>
        ''' True when the record holds a copy of an object that has been removed from the scene. A
        ''' Restore of such a record adds the object back instead of replacing an existing one.
        ''' </summary>
        Friend Deleted As Boolean
        ''' <summary>
        ''' Raw buffer snapshot used by the Mesh change type, for geometry and terrain alike.
        ''' </summary>
        Friend Mesh As InternalMesh
        ''' <summary>
        ''' Copied texture for sprite, terrain and container material texture records. It is
        ''' disposed once it has been copied back into the scene.
        ''' </summary>
        Friend Texture As Nimbus.Texture
        Friend Sprite As Nimbus.Nimbus2D.Sprite
        Friend AnimatedSprite As Nimbus.Nimbus2D.AnimatedSprite
        Friend fire As ParticleSystem
        ''' <summary>
        ''' BaseMaterial value for MaterialColor records. For a Deleted MaterialEffect record on
        ''' geometry, it is the base of the material to reinsert.
        ''' </summary>
        Friend Material As Nimbus.BaseMaterial
        ''' <summary>
        ''' Effect source text as read from EffectString. It is rebuilt with Effect.Create when
        ''' applied, so a record never holds a live effect object.
        ''' </summary>
        Friend Effect As String
        Friend Billboard As Nimbus.Billboard
        ''' <summary>
        ''' Previous position, rotation, scale or camera view vector for the transform change types.
        ''' </summary>
        Friend Vector As Nimbus.Vector3
        Friend SingleValue As Single
        Friend IntegerValue As Integer
        Friend Action As ChangeAction
        Friend Ranges() As Microsoft.DirectX.Direct3D.AttributeRange
        ''' <summary>
        ''' Cloned geometry kept by Complete records so a removed or replaced geometry can be added
        ''' back.
        ''' </summary>
        Friend Geometry As Nimbus.Geometry
        ''' <summary>
        ''' Cloned mesh container for MeshContainer records of animation layers.
        ''' </summary>
        Friend Container As GeometryContainerLayer
        ''' <summary>
        ''' Animation layer instance held by Complete records; it is kept as is and not cloned.
        ''' </summary>
        Friend Animation As AnimationEditor
        ''' <summary>
        ''' Cloned camera for Complete camera records.
        ''' </summary>
        Friend Cam As Nimbus.Camera

        ''' <summary>
        ''' Handlers build inverse records with the core of the record they answer, so every record
        ''' in both stacks reaches the same device through CoreCopy.
        ''' </summary>
        Friend Sub New(ByVal Core As Core)
            CoreCopy = Core
        End Sub

        ''' <summary>
        ''' Releases what the record owns before the record is dropped. Each Nimbus object is
        ''' disposed only when present and not already disposed, so a record whose fields a handler
        ''' already consumed and set to Nothing is released without error. Material and Container
        ''' are only set to Nothing, not disposed. Indices become -1.
        ''' </summary>
        Friend Sub Dispose()
            ObjectIndex = -1
            MaterialIndex = -1
            MeshContainerIndex = -1
            ParentBoneName = ""

            ' Mesh is a structure, so clearing its arrays needs no null check, even for records
            ' that never stored a mesh.
            Mesh.Attributes = Nothing
            Mesh.Indices = Nothing
            Mesh.Vertices = Nothing
            Mesh = Nothing

            If Not (Texture Is Nothing) Then
                ' The Disposed check lets Dispose run on a record whose texture a handler already
                ' disposed after copying it into the scene.
                If Not Texture.Disposed Then Texture.Dispose()
                Texture = Nothing
            End If

            If Not (Sprite Is Nothing) Then
                If Not Sprite.Disposed Then Sprite.Dispose()
                Sprite = Nothing
            End If

            If Not (AnimatedSprite Is Nothing) Then
                If Not AnimatedSprite.Disposed Then AnimatedSprite.Dispose()
                AnimatedSprite = Nothing
            End If

            If Not (fire Is Nothing) Then
                If Not fire.Disposed Then fire.Dispose()
                fire = Nothing
            End If

            Material = Nothing

            If Not (Billboard Is Nothing) Then
                If Not Billboard.Disposed Then Billboard.Dispose()
                Billboard = Nothing
            End If

            Vector = Nothing
            SingleValue = Nothing
            IntegerValue = Nothing

            If Not (Geometry Is Nothing) Then
                If Not Geometry.Disposed Then Geometry.Dispose()
                Geometry = Nothing
            End If

            ' Ranges is referenced nowhere else in this class; it is only cleared here.
            Ranges = Nothing

            If Not (Container Is Nothing) Then
                Container = Nothing
            End If

            If Not (Animation Is Nothing) Then
                If Not Animation.Disposed Then Animation.Dispose()
                Animation = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Raw snapshot of a Direct3D mesh, enough to rebuild it with New Mesh(faces, vertices,
        ''' options, declaration, device). Vertices holds NumVertices * NumberOfBytesPerVertex
        ''' bytes, so 100 vertices of 32 bytes give 3200 bytes. Indices holds three 32-bit entries
        ''' per face, so 50 faces give 150 entries, and the rebuilt face count is 150 / 3 = 50.
        ''' Attributes holds one attribute id per face.
        ''' </summary>
        Friend Structure InternalMesh
            Friend Vertices As Byte()
            Friend Indices As Integer()
            Friend Attributes As Integer()
            Friend Declaration As Microsoft.DirectX.Direct3D.VertexElement()
            Friend Options As Microsoft.DirectX.Direct3D.MeshFlags
            Friend NumberOfBytesPerVertex As Integer
            Friend NumVertices As Integer
        End Structure
    End Class

    ''' <summary>
    ''' Says which property a record covers, and so which Case a handler takes. Complete means a
    ''' whole object is added, removed or replaced. Not every handler handles every value: a record
    ''' whose value matches no Case is popped and dropped without an inverse.
    ''' </summary>
    Public Enum ChangeType
        Complete = 0

        ' Geometry
        Mesh = 1
        Position = 2
        Rotation = 3
        OutterRotation = 4
        Scaling = 5
        MeshContainer = 6
        Texture = 7

        ' Material
        MaterialTexture = 8
        MaterialColor = 9
        MaterialEffect = 10

        ' Camera
        CameraFar = 11
        CameraNear = 12
        CameraAspectRatio = 13
        CameraViewPosition = 14
        CameraViewTarget = 15
    End Enum

    ''' <summary>
    ''' The top of UndoList is the most recent edit, and the top of RedoList is the most recently
    ''' undone one. Nothing here limits their size; the Clear overloads empty or filter them.
    ''' </summary>
    Private UndoList As New Stack(Of ChangedObject)
    Private RedoList As New Stack(Of ChangedObject)

    ''' <summary>
    ''' Pops the newest record and hands it to the handler for its ObjectType with Undo = True, so
    ''' the inverse goes to RedoList. A record whose ObjectType has no Case here is popped and
    ''' dropped. Any exception is swallowed, including Pop on an empty stack and failures inside a
    ''' handler, and the popped record is lost either way.
    ''' </summary>
    Public Sub Undo()
        Try
            Dim [Object] As ChangedObject = UndoList.Pop

            Select Case [Object].ObjectType
                Case NB.Geometry : DoGeometry([Object], True)
                Case NB.Animation : DoAnimationEditor([Object], True)
                Case NB.AnimatedSprite : DoAnimatedSprite([Object], True)
                Case NB.Sprite : DoSprite([Object], True)
                Case NB.Billboard : DoBillboard([Object], True)
                Case NB.Effect : DoEffect([Object], True)
                Case NB.Terrain : DoTerrain([Object], True)
                Case NB.Camera : DoCamera([Object], True)
            End Select

            ' Clearing the local does not dispose the record. Whatever the handler did not consume
            ' stays with the dropped object.
            [Object] = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Mirror of Undo with Undo = False, so the inverse goes back to UndoList. There is no Try
    ''' here: Pop on an empty RedoList throws InvalidOperationException, and handler failures
    ''' propagate. Check CanRedo before calling.
    ''' </summary>
    Public Sub Redo()
        Dim [Object] As ChangedObject = RedoList.Pop

        Select Case [Object].ObjectType
            Case NB.Geometry : DoGeometry([Object], False)
            Case NB.Animation : DoAnimationEditor([Object], False)
            Case NB.AnimatedSprite : DoAnimatedSprite([Object], False)
            Case NB.Sprite : DoSprite([Object], False)
            Case NB.Billboard : DoBillboard([Object], False)
            Case NB.Effect : DoEffect([Object], False)
            Case NB.Terrain : DoTerrain([Object], False)
            Case NB.Camera : DoCamera([Object], False)
        End Select

        [Object] = Nothing
    End Sub

    ''' <summary>
    ''' Adds a record to UndoList without touching RedoList.
    ''' </summary>
    Private Sub PushUndo(ByVal [Object] As ChangedObject)
        UndoList.Push([Object])
    End Sub

    ''' <summary>
    ''' Tells whether Undo would find a record to pop.
    ''' </summary>
    Public Function CanUndo() As Boolean
        Return (UndoList.Count > 0)
    End Function

    Public Function CanRedo() As Boolean
        Return (RedoList.Count > 0)
    End Function

    ''' <summary>
    ''' Peek leaves the stack unchanged, and an empty stack returns an empty string instead of
    ''' throwing.
    ''' </summary>
    Public Function GetUndoToolTipText() As String
        If UndoList.Count > 0 Then
            Return UndoList.Peek.ChangeToolTipText
        Else
            Return ""
        End If
    End Function

    Public Function GetRedoToolTipText() As String
        If RedoList.Count > 0 Then
            Return RedoList.Peek.ChangeToolTipText
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Empties both stacks and disposes each record, so copied meshes, textures and clones are
    ''' released. The final Clear calls run on stacks that are already empty.
    ''' </summary>
    Public Sub Clear()
        While UndoList.Count > 0
            UndoList.Pop.Dispose()
        End While
        While RedoList.Count > 0
            RedoList.Pop.Dispose()
        End While

        UndoList.Clear()
        RedoList.Clear()
    End Sub

    ''' <summary>
    ''' Removes and disposes every record of one ChangeType from both stacks and keeps the rest in
    ''' order. Each stack is copied to a list, matches are removed, and the list is pushed back in
    ''' reverse. Stack.ToArray lists the top first, so for A (top), B, C with B matching, the list
    ''' becomes A, C, and pushing C then A leaves A on top again.
    ''' </summary>
    Public Sub Clear(ByVal Type As ChangeType)
        Dim Cancel As Boolean
        Dim Index As Integer
        Dim List As New List(Of ChangedObject)

        List.AddRange(UndoList.ToArray)

        Cancel = True
        ' Each pass of the While finds the next match from Index onward. Index is not reset
        ' between passes, and RemoveAt shifts the following record into the freed slot, so the
        ' scan resumes where it stopped. A pass that reaches the end without a match leaves Cancel
        ' False and ends the loop. An empty list ends it at once.
        While Cancel
            Cancel = False

            For Index = Index To List.Count - 1
                If List(Index).ChangeType = Type Then
                    Cancel = True
                    Index = Index
                    Exit For
                Else
                    Cancel = False
                End If
            Next

            ' Dispose runs before RemoveAt, while Index still points at the matched record.
            If Cancel Then
                List(Index).Dispose()
                List.RemoveAt(Index)
            End If
        End While

        UndoList.Clear()

        ' Walking backwards pushes the old top, list entry 0, last, so it ends on top again.
        For Index = List.Count - 1 To 0 Step -1
            UndoList.Push(List(Index))
        Next

        List.Clear()
        List.AddRange(RedoList.ToArray)

        Cancel = True
        ' Index still holds the end position from the undo pass, so it is set back to 0 before the
        ' redo list is scanned.
        Index = 0
        While Cancel
            Cancel = False

            For Index = Index To List.Count - 1
                If List(Index).ChangeType = Type Then
                    Cancel = True
                    Index = Index
                    Exit For
                Else
                    Cancel = False
                End If
            Next

            If Cancel Then
                List(Index).Dispose()
                List.RemoveAt(Index)
            End If
        End While

        RedoList.Clear()

        For Index = List.Count - 1 To 0 Step -1
            RedoList.Push(List(Index))
        Next
    End Sub

    ''' <summary>
    ''' Drops and disposes every record that targets one object, then lowers the index of records
    ''' for later objects of the same type, to match a scene collection that closes the gap. For
    ''' example, removing sprite 2 deletes the records for sprite 2, turns records for sprite 3 into
    ''' sprite 2 and sprite 4 into sprite 3, and leaves sprites 0 and 1 and other types untouched.
    ''' </summary>
    Public Sub Clear(ByVal ObjectIndex As Integer, ByVal ObjectType As NB)
        Dim Cancel As Boolean
        Dim Current As Integer
        Dim List As New List(Of ChangedObject)

        List.AddRange(UndoList.ToArray)

        Cancel = True
        ' Uses the same resumable scan as Clear(Type), but a record matches only when both
        ' ObjectType and ObjectIndex agree.
        While Cancel
            Cancel = False

            For Current = Current To List.Count - 1
                If List(Current).ObjectType = ObjectType Then
                    If List(Current).ObjectIndex = ObjectIndex Then
                        Cancel = True
                        Current = Current
                        Exit For
                    Else
                        Cancel = False
                    End If
                Else
                    Cancel = False
                End If
            Next

            If Cancel Then
                List(Current).Dispose()
                List.RemoveAt(Current)
            End If
        End While

        UndoList.Clear()
        ' The stack is rebuilt in its original order, and records of the same type with a higher
        ' index are decremented on the way. ChangedObject is a class, so Update is the same
        ' record, and writing it back into the list does not change the list.
        For Current = List.Count - 1 To 0 Step -1
            If (List(Current).ObjectType = ObjectType) AndAlso (List(Current).ObjectIndex > ObjectIndex) Then
                Dim Update As ChangedObject = List(Current)
                Update.ObjectIndex -= 1
                List(Current) = Update
            End If

            UndoList.Push(List(Current))
        Next

        List.Clear()
        List.AddRange(RedoList.ToArray)

        Cancel = True
        ' Reset before scanning the redo list, as in Clear(Type).
        Current = 0
        While Cancel
            Cancel = False

            For Current = Current To List.Count - 1
                If List(Current).ObjectType = ObjectType Then
                    If List(Current).ObjectIndex = ObjectIndex Then
                        Cancel = True
                        Current = Current
                        Exit For
                    Else
                        Cancel = False
                    End If
                Else
                    Cancel = False
                End If
            Next

            If Cancel Then
                List(Current).Dispose()
                List.RemoveAt(Current)
            End If
        End While

        RedoList.Clear()
        ' Same renumbering for redo records, so a later Redo also targets the shifted object.
        For Current = List.Count - 1 To 0 Step -1
            If (List(Current).ObjectType = ObjectType) AndAlso (List(Current).ObjectIndex > ObjectIndex) Then
                Dim Update As ChangedObject = List(Current)
                Update.ObjectIndex -= 1
                List(Current) = Update
            End If

            RedoList.Push(List(Current))
        Next
    End Sub

    ''' <summary>
    ''' Applies a geometry record. Mesh swaps the vertex, index and attribute buffers. Complete
    ''' removes, re-adds or replaces the geometry. MaterialColor and MaterialEffect change one
    ''' material slot, and the transform types set one vector. Each case copies the present state
    ''' into Current before changing the scene.
    ''' </summary>
    Private Sub DoGeometry(ByVal DoObject As ChangedObject, ByVal Undo As Boolean)
        Dim Current As New ChangedObject(DoObject.CoreCopy)
        ' The tooltip travels with the inverse, so the redo entry shows the same text as the
        ' undone entry.
        Current.ChangeToolTipText = DoObject.ChangeToolTipText

        Dim NewMesh As Microsoft.DirectX.Direct3D.Mesh
        Dim NewVertexStream As Microsoft.DirectX.GraphicsStream
        Dim NewIndexStream As Microsoft.DirectX.GraphicsStream
        Dim NewAttributeStream As Integer()
        Dim NewFaceStream As Integer()

        With DoObject
            Select Case .ChangeType
                Case ChangeType.Mesh
                    ' Save current information.
                    If .Action = ChangeAction.Restore Then
                        Current.Action = ChangeAction.Restore
                        Current.Deleted = False
                        Current.ChangeType = ChangeType.Mesh
                        ' InternalMesh is a structure, so assigning Nothing resets every field to
                        ' its default; the following lines fill it from the live mesh.
                        Current.Mesh = Nothing
                        Current.Mesh.Options = Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.Options.Value
                        Current.Mesh.Declaration = Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.Declaration
                        Current.Mesh.NumVertices = Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.NumberVertices

                        ' Get the vertices.
                        NewVertexStream = Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.LockVertexBuffer(Microsoft.DirectX.Direct3D.LockFlags.ReadOnly)
                        ' Reads from the start of the locked buffer. The byte count is vertices
                        ' times stride, so 24 vertices of 32 bytes read 768 bytes.
                        NewVertexStream.Position = 0
                        Current.Mesh.Vertices = NewVertexStream.Read(GetType(Byte), New Integer() {Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.NumberVertices * Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.NumberBytesPerVertex})
                        ' The buffer is unlocked before the stream is disposed, and the copied
                        ' bytes stay in Current.Mesh.Vertices.
                        Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.UnlockVertexBuffer()
                        NewVertexStream.Dispose()
                        NewVertexStream = Nothing

                        ' Get the indices.
                        NewIndexStream = Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.LockIndexBuffer(Microsoft.DirectX.Direct3D.LockFlags.ReadOnly)
                        ' Three indices per face, each read as a 32-bit Integer, so 12 faces read
                        ' 36 entries.
                        Current.Mesh.Indices = NewIndexStream.Read(GetType(Integer), New Integer() {Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.NumberFaces * 3})
                        Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.UnlockIndexBuffer()
                        NewIndexStream.Dispose()
                        NewIndexStream = Nothing

                        ' Get the attributes.
                        ReDim NewAttributeStream(Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.NumberFaces)
                        ' The array returned by the read-only lock replaces the one ReDim
                        ' allocated. It holds one attribute id per face and is stored in
                        ' Current.Mesh below.
                        NewAttributeStream = Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.LockAttributeBufferArray(Microsoft.DirectX.Direct3D.LockFlags.ReadOnly)

                        ' Get the faces.
                        ReDim NewFaceStream(Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.NumberFaces)

                        Current.Mesh.Attributes = NewAttributeStream
                        Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.UnlockAttributeBuffer()
                        ' The stride is stored so the snapshot records how its vertex bytes are
                        ' laid out.
                        Current.Mesh.NumberOfBytesPerVertex = Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.NumberBytesPerVertex

                        ' -- Restore change.
                        NewMesh = New Microsoft.DirectX.Direct3D.Mesh(.Mesh.Indices.Length / 3, .Mesh.NumVertices, .Mesh.Options, .Mesh.Declaration, .CoreCopy.Direct3DDevice)

                        ' The new mesh is built from the record, not from Current. Its face count
                        ' is Indices.Length / 3, so 150 indices make 50 faces, and it uses the
                        ' record's vertex count, options and declaration on the core's Direct3D
                        ' device. Vertex and index data are then written in full.
                        NewMesh.SetVertexBufferData(.Mesh.Vertices, Microsoft.DirectX.Direct3D.LockFlags.None)
                        NewMesh.SetIndexBufferData(.Mesh.Indices, Microsoft.DirectX.Direct3D.LockFlags.None)
                        ' The attribute buffer is locked, and then unlocked with the record's
                        ' array, which writes the stored per-face attribute ids into the new mesh.
                        NewFaceStream = NewMesh.LockAttributeBufferArray(Microsoft.DirectX.Direct3D.LockFlags.None)
                        NewFaceStream = .Mesh.Attributes
                        NewMesh.UnlockAttributeBuffer(NewFaceStream)

                        ' The live mesh is disposed and replaced only while it is not already
                        ' disposed. Any exception is swallowed, so the inverse record below is
                        ' still built and pushed.
                        Try
                            If Not Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.Disposed Then
                                Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh.Dispose()
                                Globals.NimbusScene.Geometry(.ObjectIndex).D3DMesh = NewMesh
                            End If
                        Catch ex As Exception

                        End Try

                        ' Set the mesh object values.
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.ObjectType = .ObjectType

                        ' The record's buffers now live in NewMesh, so the popped record drops its
                        ' copy.
                        .Mesh = Nothing

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    End If
                Case ChangeType.Complete
                    ' Delete clones the geometry into Current before RemoveObject so the inverse
                    ' can add it back. Current is marked Deleted with action Restore, so applying
                    ' it takes the ElseIf branch below.
                    If .Action = ChangeAction.Delete Then
                        ' Save current information.
                        Current.ObjectType = NB.Geometry
                        Current.Action = ChangeAction.Restore
                        Current.Deleted = True
                        Current.ChangeType = ChangeType.Complete
                        ' The clone must be taken before RemoveObject, while ObjectIndex still
                        ' names this geometry.
                        Current.Geometry = Globals.NimbusScene.Geometry(.ObjectIndex).Clone

                        ' -- Restore change.
                        Globals.NimbusScene.RemoveObject(.ObjectIndex, .ObjectType, Globals.MainForm.SelectedObjectTree)

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    ' Restore applies only when the record still holds a live geometry clone.
                    ' Otherwise nothing changes and no inverse is pushed, so the entry is
                    ' consumed.
                    ElseIf .Action = ChangeAction.Restore Then
                        ' Save current information.
                        If Not (.Geometry Is Nothing) Then
                            If Not .Geometry.Disposed Then
                                ' A record not marked Deleted holds an earlier state of a geometry
                                ' still in the scene (Paste joined into it): that geometry is
                                ' replaced, as DoAnimatedSprite does, and the inverse restores it.
                                If Not .Deleted Then
                                    ' The geometry being replaced is cloned first, so the inverse
                                    ' can restore it.
                                    Current.Geometry = Globals.NimbusScene.Geometry(.ObjectIndex).Clone
                                    Globals.NimbusScene.RemoveObject(.ObjectIndex, NB.Geometry, Globals.MainForm.SelectedObjectTree)
                                End If
                                ' -- Restore change.
                                Globals.NimbusScene.AddGeometry(.Geometry.Clone, Globals.MainForm.SelectedObjectTree)
                                Current.ChangeType = ChangeType.Complete
                                Current.ObjectType = NB.Geometry
                                ' AddGeometry appends, so the restored object gets the last index,
                                ' GeometryCount - 1, not the index it had before. The inverse
                                ' record uses this new index.
                                Current.ObjectIndex = Globals.NimbusScene.GeometryCount - 1
                                ' A record for a deleted geometry becomes a Delete inverse, so
                                ' reversing it removes the re-added object again. A replacement
                                ' record becomes a Restore inverse that holds the replaced state.
                                Current.Action = If(.Deleted, ChangeAction.Delete, ChangeAction.Restore)
                                Current.Deleted = False

                                ' Add it to the undo/redo stack.
                                If Undo Then
                                    RedoList.Push(Current)
                                Else
                                    UndoList.Push(Current)
                                End If
                            End If
                        End If
                    End If

                ' Swaps one material slot's BaseMaterial: the present value goes into Current and
                ' the record's value into the scene. Deleted records and Delete actions change
                ' nothing here and push no inverse.
                Case ChangeType.MaterialColor
                    If Not .Deleted Then
                        If .Action = ChangeAction.Restore Then

                            Current.Action = ChangeAction.Restore
                            Current.MaterialIndex = .MaterialIndex
                            Current.ObjectType = .ObjectType
                            Current.ObjectIndex = .ObjectIndex
                            Current.ChangeType = ChangeType.MaterialColor
                            ' The present value is read before the assignment below overwrites it.
                            Current.Material = Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).BaseMaterial
                            Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).BaseMaterial = .Material
                            ' The popped record no longer refers to the material it just placed in
                            ' the scene.
                            .Material = Nothing

                            ' Add it to the undo/redo stack.
                            If Undo Then
                                RedoList.Push(Current)
                            Else
                                UndoList.Push(Current)
                            End If
                        End If
                    End If
                ' Non-deleted records replace or clear a material slot's effect. Deleted records
                ' rebuild and reinsert a whole material.
                Case ChangeType.MaterialEffect
                    If Not .Deleted Then
                        If .Action = ChangeAction.Restore Then
                            ' Save current information.
                            Current.Action = ChangeAction.Restore
                            Current.MaterialIndex = .MaterialIndex
                            Current.ObjectType = .ObjectType
                            Current.ObjectIndex = .ObjectIndex
                            Current.ChangeType = ChangeType.MaterialEffect
                            ' The present effect is saved as source text only if one exists and is
                            ' not disposed; otherwise Current.Effect stays Nothing.
                            If Not (Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect Is Nothing) Then
                                If Not Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect.Disposed Then
                                    Current.Effect = Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect.EffectString
                                End If
                            End If

                            ' An inverse is pushed only when effect text was captured. The change
                            ' below still happens when none was captured.
                            If Current.Effect <> "" Then
                                ' Add it to the undo/redo stack.
                                If Undo Then
                                    RedoList.Push(Current)
                                Else
                                    UndoList.Push(Current)
                                End If
                            End If

                            ' Set the effect.
                            Dim NewEffect As New Effect
                            ' The new effect is compiled from the record's text before the old one
                            ' is disposed, so if Create throws, the slot keeps the old effect.
                            NewEffect.Create(.Effect)
                            If Not (Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect Is Nothing) Then
                                ' The old effect is disposed only if it is still live, then
                                ' replaced in the slot.
                                If Not Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect.Disposed Then Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect.Dispose()
                            End If
                            Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect = NewEffect

                            Dim Index As Integer
                            Dim Value As String

                            ' Update node information from the object tree.
                            My.Forms.MainForm.SelectedObjectTree.Nodes("Geometries").Nodes(.ObjectIndex).Nodes(.MaterialIndex).Nodes.Clear()
                            ' The tree follows the scene by position: Geometries node, then child
                            ' ObjectIndex, then child MaterialIndex. The material node's children
                            ' were just cleared. One effect node is added, and one child per
                            ' effect parameter is added under it through Nodes(0).
                            MyScene.AddToObjectTree(My.Forms.MainForm.SelectedObjectTree.Nodes("Geometries").Nodes(.ObjectIndex).Nodes(.MaterialIndex), Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect.Name, ObjectTreeNodeType.StaticGeometryEffect)
                            ' Each parameter is labelled with its UIName when that is set and not
                            ' empty, and with its Name otherwise.
                            For Index = 0 To Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect.Parameters.Count - 1
                                If Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect.Parameter(Index).UIName Is Nothing Then
                                    Value = Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect.Parameter(Index).Name
                                Else
                                    If Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect.Parameter(Index).UIName <> "" Then
                                        Value = Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect.Parameter(Index).UIName
                                    Else
                                        Value = Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect.Parameter(Index).Name
                                    End If
                                End If

                                MyScene.AddToObjectTree(My.Forms.MainForm.SelectedObjectTree.Nodes("Geometries").Nodes(.ObjectIndex).Nodes(.MaterialIndex).Nodes(0), Value, ObjectTreeNodeType.StaticGeometryEffectParameter)
                            Next
                        ' Delete saves the present effect text, when there is any, in a Restore
                        ' inverse. It then removes the material's tree children, disposes the
                        ' effect and installs a new Nimbus.Effect on which Create is never called,
                        ' so the slot is not left as Nothing.
                        ElseIf .Action = ChangeAction.Delete Then
                            ' Save current information.
                            Current.Action = ChangeAction.Restore
                            Current.MaterialIndex = .MaterialIndex
                            Current.ObjectType = .ObjectType
                            Current.ObjectIndex = .ObjectIndex
                            Current.ChangeType = ChangeType.MaterialEffect
                            If Not (Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect Is Nothing) Then
                                ' Unlike the Restore branch, the text is read without checking
                                ' Disposed.
                                Current.Effect = Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect.EffectString
                            End If

                            If Current.Effect <> "" Then
                                ' Add it to the undo/redo stack.
                                If Undo Then
                                    RedoList.Push(Current)
                                Else
                                    UndoList.Push(Current)
                                End If
                            End If

                            ' The tree is cleared before the effect is replaced, so the single
                            ' node added below is the slot's only child.
                            My.Forms.MainForm.SelectedObjectTree.Nodes("Geometries").Nodes(.ObjectIndex).Nodes(.MaterialIndex).Nodes.Clear()

                            ' Set the effect.
                            If Not (Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect Is Nothing) Then
                                Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect.Dispose()
                            End If
                            Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect = Nothing
                            Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect = New Nimbus.Effect

                            ' Update node information from the object tree.
                            MyScene.AddToObjectTree(My.Forms.MainForm.SelectedObjectTree.Nodes("Geometries").Nodes(.ObjectIndex).Nodes(.MaterialIndex), Globals.NimbusScene.Geometry(.ObjectIndex).Material(.MaterialIndex).Effect.Name, ObjectTreeNodeType.StaticGeometryEffect)
                        End If
                    Else
                        ' A deleted material is rebuilt and reinserted at MaterialIndex. The
                        ' geometry's materials are copied to a list, a new Material is assembled
                        ' from the record's BaseMaterial, effect text and texture, and the whole
                        ' array is set back.
                        Dim Materials As New List(Of Nimbus.Material)
                        Materials.AddRange(Globals.NimbusScene.Geometry(.ObjectIndex).GetMaterials)

                        Dim Temp As New Nimbus.Material
                        Temp.BaseMaterial = .Material
                        ' An effect is compiled only when the record carries non-empty text.
                        ' Otherwise Temp.Effect stays as the new Material left it.
                        If Not (.Effect Is Nothing) AndAlso (.Effect <> "") Then
                            Temp.Effect = New Effect
                            Temp.Effect.Create(.Effect)
                        End If

                        ' A live, created record texture is copied into the new material and then
                        ' disposed, so only the copy in the scene remains.
                        If Not .Texture Is Nothing Then
                            If Not .Texture.Disposed AndAlso .Texture.Created Then
                                .Texture.CopyTo(Temp.Texture)
                                .Texture.Dispose()
                            End If
                        End If

                        ' Insert shifts later slots up by one: inserting at 1 into slots A, B
                        ' gives A, new, B.
                        Materials.Insert(.MaterialIndex, Temp)
                        Globals.NimbusScene.Geometry(.ObjectIndex).SetMaterials(Materials.ToArray)

                        ' Add it to the undo/redo stack.
                        Current.Action = ChangeAction.Delete
                        ' The inverse is a Delete for the reinserted slot, labelled with
                        ' ChangeType MaterialColor.
                        Current.MaterialIndex = .MaterialIndex
                        Current.ObjectType = .ObjectType
                        Current.ObjectIndex = .ObjectIndex
                        Current.ChangeType = ChangeType.MaterialColor
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    End If
                ' The transform cases share one pattern: capture the present vector, push the
                ' inverse, then assign the record's vector. For example, a geometry moved from
                ' (0,0,0) to (5,0,0) leaves an undo record holding (0,0,0). Undo stores (5,0,0) in
                ' a redo record and sets (0,0,0), and Redo swaps them back.
                Case ChangeType.Position
                    ' Save current information.
                    Current.ObjectIndex = .ObjectIndex
                    Current.ObjectType = .ObjectType
                    Current.Action = ChangeAction.Restore
                    Current.Deleted = False
                    ' The present value is read before the assignment at the end of this case
                    ' overwrites it.
                    Current.Vector = Globals.NimbusScene.Geometry(.ObjectIndex).Position
                    Current.ChangeType = ChangeType.Position

                    ' Add it to the undo/redo stack.
                    If Undo Then
                        RedoList.Push(Current)
                    Else
                        UndoList.Push(Current)
                    End If

                    ' -- Restore change.
                    Globals.NimbusScene.Geometry(.ObjectIndex).Position = .Vector
                ' Same pattern as Position, applied to Rotation.
                Case ChangeType.Rotation
                    ' Save current information.
                    Current.ObjectIndex = .ObjectIndex
                    Current.ObjectType = .ObjectType
                    Current.Action = ChangeAction.Restore
                    Current.Deleted = False
                    Current.Vector = Globals.NimbusScene.Geometry(.ObjectIndex).Rotation
                    Current.ChangeType = ChangeType.Rotation

                    ' Add it to the undo/redo stack.
                    If Undo Then
                        RedoList.Push(Current)
                    Else
                        UndoList.Push(Current)
                    End If

                    ' -- Restore change.
                    Globals.NimbusScene.Geometry(.ObjectIndex).Rotation = .Vector
                ' Same pattern applied to OuterRotation; the enum value is spelled OutterRotation.
                Case ChangeType.OutterRotation
                    ' Save current information.
                    Current.ObjectIndex = .ObjectIndex
                    Current.ObjectType = .ObjectType
                    Current.Action = ChangeAction.Restore
                    Current.Deleted = False
                    Current.Vector = Globals.NimbusScene.Geometry(.ObjectIndex).OuterRotation
                    Current.ChangeType = ChangeType.OutterRotation

                    ' Add it to the undo/redo stack.
                    If Undo Then
                        RedoList.Push(Current)
                    Else
                        UndoList.Push(Current)
                    End If

                    ' -- Restore change.
                    Globals.NimbusScene.Geometry(.ObjectIndex).OuterRotation = .Vector
                ' Same pattern applied to Scale.
                Case ChangeType.Scaling
                    ' Save current information.
                    Current.ObjectIndex = .ObjectIndex
                    Current.ObjectType = .ObjectType
                    Current.Action = ChangeAction.Restore
                    Current.Deleted = False
                    Current.Vector = Globals.NimbusScene.Geometry(.ObjectIndex).Scale
                    Current.ChangeType = ChangeType.Scaling

                    ' Add it to the undo/redo stack.
                    If Undo Then
                        RedoList.Push(Current)
                    Else
                        UndoList.Push(Current)
                    End If

                    ' -- Restore change.
                    Globals.NimbusScene.Geometry(.ObjectIndex).Scale = .Vector
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Applies records for animation layers: whole layers (Complete), one mesh container, a
    ''' container material's effect, color or texture, and the layer transform. The parameter is the
    ''' popped record in both directions, and Undo still chooses which stack receives the inverse.
    ''' </summary>
    Private Sub DoAnimationEditor(ByVal UndoAction As ChangedObject, ByVal Undo As Boolean)
        Dim Current As New ChangedObject(UndoAction.CoreCopy)
        Current.ChangeToolTipText = UndoAction.ChangeToolTipText

        With UndoAction
            Select Case .ChangeType
                Case ChangeType.Complete
                    ' A layer has no clone, so the record keeps the layer itself and takes it out of
                    ' the scene undisposed (a cloned layer is the same instance as its source).
                    Current.ChangeType = ChangeType.Complete
                    Current.ObjectType = NB.Animation
                    ' Delete keeps the layer instance in Current.Animation and removes its node
                    ' under Bones at the same index. It then removes the layer from the scene with
                    ' False for the tree argument, because the node is already gone.
                    If .Action = ChangeAction.Delete Then
                        Current.Action = ChangeAction.Restore
                        Current.Deleted = True
                        ' The layer is kept by reference, so the scene no longer holds it after
                        ' the removal below.
                        Current.Animation = Globals.NimbusScene.AnimationLayer(.ObjectIndex)
                        Globals.MainForm.SelectedObjectTree.Nodes("Bones").Nodes.RemoveAt(.ObjectIndex)
                        Globals.NimbusScene.RemoveObject(.ObjectIndex, NB.AnimationEditor, False)
                    ' Restore re-adds the stored layer instance itself. AddAnimation appends, so
                    ' the Delete inverse targets AnimationLayerCount - 1.
                    ElseIf .Animation IsNot Nothing Then
                        Globals.NimbusScene.AddAnimation(.Animation, Globals.MainForm.SelectedObjectTree)
                        Current.Action = ChangeAction.Delete
                        Current.ObjectIndex = Globals.NimbusScene.AnimationLayerCount - 1
                    Else
                        Exit Select
                    End If

                    ' Add it to the undo/redo stack.
                    If Undo Then
                        RedoList.Push(Current)
                    Else
                        UndoList.Push(Current)
                    End If

                ' Applies only to non-deleted Restore records. The present container is cloned
                ' into Current, and then a clone of the record's container is placed in the scene.
                Case ChangeType.MeshContainer
                    If Not .Deleted Then
                        If .Action = ChangeAction.Restore Then
                            ' Save current information.
                            Current.Action = ChangeAction.Restore
                            Current.MeshContainerIndex = .MeshContainerIndex
                            Current.ObjectType = .ObjectType
                            Current.ObjectIndex = .ObjectIndex
                            Current.ChangeType = ChangeType.MeshContainer

                            ' Save the container data.
                            Current.Container = Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Clone

                            ' Add it to the undo/redo stack.
                            If Undo Then
                                ' The inverse is pushed before the scene's container is replaced.
                                RedoList.Push(Current)
                            Else
                                UndoList.Push(Current)
                            End If

                            ' -- Restore container.
                            Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex) = .Container.Clone
                            ' The record's container is dropped once its clone is installed.
                            .Container = Nothing
                        End If

                    End If

                ' Works like the geometry effect case, but does not update the object tree. The
                ' old effect is disposed only when it is live and created; otherwise it is simply
                ' replaced by the assignment below.
                Case ChangeType.MaterialEffect
                    If Not .Deleted Then
                        If .Action = ChangeAction.Restore Then
                            ' Save current information.
                            Current.Action = ChangeAction.Restore
                            Current.MeshContainerIndex = .MeshContainerIndex
                            Current.ObjectType = .ObjectType
                            Current.ObjectIndex = .ObjectIndex
                            Current.MaterialIndex = .MaterialIndex
                            Current.ChangeType = ChangeType.MaterialEffect

                            ' Save the effect.
                            If Not (Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Effect Is Nothing) Then
                                ' Text is captured only from a live effect; a disposed one leaves
                                ' Current.Effect as Nothing.
                                If Not Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Effect.Disposed Then
                                    Current.Effect = Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Effect.EffectString
                                End If
                            End If
                            ' As for geometry, an inverse is pushed only when effect text was
                            ' captured.
                            If Current.Effect <> "" Then
                                ' Add it to the undo/redo stack.
                                If Undo Then
                                    RedoList.Push(Current)
                                Else
                                    UndoList.Push(Current)
                                End If
                            End If

                            ' Dispose of effect.
                            If Not (Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Effect Is Nothing) Then
                                ' The old effect is cleared to Nothing only when it was live and
                                ' created; otherwise it stays until the new effect is assigned.
                                If Not Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Effect.Disposed Then
                                    If Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Effect.Created Then
                                        Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Effect.Dispose()
                                        Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Effect = Nothing
                                    End If
                                End If
                            End If

                            ' -- Restore effect.
                            Dim NewEffect As New Effect
                            ' Compiling happens after the old effect may already be disposed, so
                            ' if Create throws, the slot can be left as Nothing.
                            NewEffect.Create(.Effect)
                            Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Effect = NewEffect
                            .Effect = Nothing
                        End If
                    End If

                ' Swaps the container material's BaseMaterial with the record's and pushes the old
                ' one as a Restore inverse. Deleted records and Delete actions do nothing.
                Case ChangeType.MaterialColor
                    If Not .Deleted Then
                        If .Action = ChangeAction.Restore Then
                            ' Save current information.
                            Current.Action = ChangeAction.Restore
                            Current.MeshContainerIndex = .MeshContainerIndex
                            Current.ObjectType = .ObjectType
                            Current.ObjectIndex = .ObjectIndex
                            Current.MaterialIndex = .MaterialIndex
                            Current.ChangeType = ChangeType.MaterialColor
                            ' The present value is read before the assignment below.
                            Current.Material = Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).BaseMaterial

                            ' -- Restore color.
                            Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).BaseMaterial = .Material

                            ' Add it to the undo/redo stack.
                            If Undo Then
                                RedoList.Push(Current)
                            Else
                                UndoList.Push(Current)
                            End If
                        End If
                    End If

                ' Runs whatever the record's Action and Deleted values are. The present texture is
                ' copied into Current and then disposed when it is live and created. A disposed or
                ' missing texture gives Current a texture from Texture.CreateNewTexture instead. A
                ' live texture that is not created leaves Current.Texture as Nothing.
                Case ChangeType.MaterialTexture
                    ' Save current information.
                    Current.Action = ChangeAction.Restore
                    Current.MeshContainerIndex = .MeshContainerIndex
                    Current.ObjectType = .ObjectType
                    Current.ObjectIndex = .ObjectIndex
                    Current.MaterialIndex = .MaterialIndex
                    Current.ChangeType = ChangeType.MaterialTexture

                    If Not (Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Texture Is Nothing) Then
                        If Not Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Texture.Disposed Then
                            If Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Texture.Created Then
                                ' CopyTo runs before Dispose, so Current gets the data while the
                                ' source still exists.
                                Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Texture.CopyTo(Current.Texture)
                                Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Texture.Dispose()
                            End If
                        Else
                            Current.Texture = Texture.CreateNewTexture
                        End If
                    Else
                        Current.Texture = Texture.CreateNewTexture
                    End If

                    ' -- Restore texture.
                    If Not .Texture Is Nothing Then
                        If Not .Texture.Disposed Then
                            If .Texture.Created Then
                                .Texture.CopyTo(Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Texture)
                                .Texture.Dispose()
                            End If
                        Else
                            Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Texture = Texture.CreateNewTexture
                        End If
                    Else
                        Globals.NimbusScene.AnimationLayer(.ObjectIndex).Container(.MeshContainerIndex).Material(.MaterialIndex).Texture = Texture.CreateNewTexture
                    End If
                    ' The record's reference is cleared in every branch, so the popped record
                    ' keeps no texture.
                    .Texture = Nothing


                    ' Add it to the undo/redo stack.
                    If Undo Then
                        RedoList.Push(Current)
                    Else
                        UndoList.Push(Current)
                    End If

                ' Same vector swap as for geometry, applied to the layer's Position, with the
                ' inverse pushed before the assignment.
                Case ChangeType.Position
                    ' Save current information.
                    Current.ObjectIndex = .ObjectIndex
                    Current.ObjectType = .ObjectType
                    Current.Action = ChangeAction.Restore
                    Current.Deleted = False
                    Current.Vector = Globals.NimbusScene.AnimationLayer(.ObjectIndex).Position
                    Current.ChangeType = ChangeType.Position

                    ' Add it to the undo/redo stack.
                    If Undo Then
                        RedoList.Push(Current)
                    Else
                        UndoList.Push(Current)
                    End If

                    ' -- Restore change.
                    Globals.NimbusScene.AnimationLayer(.ObjectIndex).Position = .Vector
                ' Same pattern applied to the layer's Rotation.
                Case ChangeType.Rotation
                    ' Save current information.
                    Current.ObjectIndex = .ObjectIndex
                    Current.ObjectType = .ObjectType
                    Current.Action = ChangeAction.Restore
                    Current.Deleted = False
                    Current.Vector = Globals.NimbusScene.AnimationLayer(.ObjectIndex).Rotation
                    Current.ChangeType = ChangeType.Rotation

                    ' Add it to the undo/redo stack.
                    If Undo Then
                        RedoList.Push(Current)
                    Else
                        UndoList.Push(Current)
                    End If

                    ' -- Restore change.
                    Globals.NimbusScene.AnimationLayer(.ObjectIndex).Rotation = .Vector
                ' Same pattern applied to the layer's Scale.
                Case ChangeType.Scaling
                    ' Save current information.
                    Current.ObjectIndex = .ObjectIndex
                    Current.ObjectType = .ObjectType
                    Current.Action = ChangeAction.Restore
                    Current.Deleted = False
                    Current.Vector = Globals.NimbusScene.AnimationLayer(.ObjectIndex).Scale
                    Current.ChangeType = ChangeType.Scaling

                    ' Add it to the undo/redo stack.
                    If Undo Then
                        RedoList.Push(Current)
                    Else
                        UndoList.Push(Current)
                    End If

                    ' -- Restore change.
                    Globals.NimbusScene.AnimationLayer(.ObjectIndex).Scale = .Vector
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Handles whole animated sprites and their transforms. Complete records take three forms: a
    ''' non-deleted Restore replaces the sprite at ObjectIndex with the record's copy, a non-deleted
    ''' Delete removes it, and a Deleted Restore adds the stored sprite back. Added sprites are
    ''' appended, so each inverse for them uses AnimatedSpriteCount - 1.
    ''' </summary>
    Private Sub DoAnimatedSprite(ByVal DoObject As ChangedObject, ByVal Undo As Boolean)
        Dim Current As New ChangedObject(DoObject.CoreCopy)
        Current.ChangeToolTipText = DoObject.ChangeToolTipText

        With DoObject
            Select Case .ChangeType
                Case ChangeType.Complete
                    If Not DoObject.Deleted Then
                        If .Action = ChangeAction.Restore Then
                            ' Save current information.
                            Current.Action = ChangeAction.Restore
                            Current.ChangeType = ChangeType.Complete
                            Current.ObjectType = NB.AnimatedSprite
                            ' The sprite being replaced is cloned before removal so the inverse
                            ' can put it back.
                            Current.AnimatedSprite = Globals.NimbusScene.AnimatedSprite(.ObjectIndex).Clone

                            ' -- Restore change.
                            Globals.NimbusScene.RemoveObject(.ObjectIndex, NB.AnimatedSprite, Globals.MainForm.SelectedObjectTree)
                            ' A clone of the record's copy is appended, then the record's copy is
                            ' disposed.
                            Globals.NimbusScene.AddAnimatedSprite(.AnimatedSprite.Clone, Globals.MainForm.SelectedObjectTree)

                            .AnimatedSprite.Dispose()
                            .AnimatedSprite = Nothing

                            ' Set more current information.
                            Current.ObjectIndex = Globals.NimbusScene.AnimatedSpriteCount - 1

                            ' Add it to the undo/redo stack.
                            If Undo Then
                                RedoList.Push(Current)
                            Else
                                UndoList.Push(Current)
                            End If
                        ' Delete saves a clone as a Deleted Restore record, which the Else branch
                        ' below later uses to add the sprite back.
                        ElseIf .Action = ChangeAction.Delete Then
                            ' Save current information.
                            Current.Action = ChangeAction.Restore
                            Current.Deleted = True
                            Current.ChangeType = ChangeType.Complete
                            Current.ObjectType = NB.AnimatedSprite
                            ' The clone is taken while ObjectIndex still names the sprite about to
                            ' be removed.
                            Current.AnimatedSprite = Globals.NimbusScene.AnimatedSprite(.ObjectIndex).Clone

                            ' -- Restore change.
                            Globals.NimbusScene.RemoveObject(.ObjectIndex, .ObjectType, Globals.MainForm.SelectedObjectTree)

                            ' Add it to the undo/redo stack.
                            If Undo Then
                                RedoList.Push(Current)
                            Else
                                UndoList.Push(Current)
                            End If
                        End If
                    Else
                        ' Adds the stored instance itself, not a clone. The inverse is a Delete of
                        ' the new last index.
                        If .Action = ChangeAction.Restore Then
                            Current.Action = ChangeAction.Delete
                            Current.ObjectType = NB.AnimatedSprite
                            Current.Deleted = False
                            Current.ChangeType = ChangeType.Complete
                            Globals.NimbusScene.AddAnimatedSprite(.AnimatedSprite, Globals.MainForm.SelectedObjectTree)
                            Current.ObjectIndex = Globals.NimbusScene.AnimatedSpriteCount - 1

                            ' Add it to the undo/redo stack.
                            If Undo Then
                                RedoList.Push(Current)
                            Else
                                UndoList.Push(Current)
                            End If
                        End If
                    End If

                ' Transform records apply only with action Restore. The present vector is saved,
                ' the record's vector is assigned, and then the inverse is pushed.
                Case ChangeType.Position
                    If .Action = ChangeAction.Restore Then
                        ' Save current information.
                        Current.Action = ChangeAction.Restore
                        Current.ObjectType = NB.AnimatedSprite
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.ChangeType = ChangeType.Position
                        Current.Vector = Globals.NimbusScene.AnimatedSprite(.ObjectIndex).Position

                        ' -- Restore change.
                        Globals.NimbusScene.AnimatedSprite(.ObjectIndex).Position = .Vector

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    End If
                ' Same pattern applied to Rotation.
                Case ChangeType.Rotation
                    If .Action = ChangeAction.Restore Then
                        ' Save current information.
                        Current.Action = ChangeAction.Restore
                        Current.ObjectType = NB.AnimatedSprite
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.ChangeType = ChangeType.Rotation
                        Current.Vector = Globals.NimbusScene.AnimatedSprite(.ObjectIndex).Rotation

                        ' -- Restore change.
                        Globals.NimbusScene.AnimatedSprite(.ObjectIndex).Rotation = .Vector

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    End If
                ' Same pattern; animated sprites name their scale property Scaling.
                Case ChangeType.Scaling
                    If .Action = ChangeAction.Restore Then
                        ' Save current information.
                        Current.Action = ChangeAction.Restore
                        Current.ObjectType = NB.AnimatedSprite
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.ChangeType = ChangeType.Scaling
                        Current.Vector = Globals.NimbusScene.AnimatedSprite(.ObjectIndex).Scaling

                        ' -- Restore change.
                        Globals.NimbusScene.AnimatedSprite(.ObjectIndex).Scaling = .Vector

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Uses the same Complete scheme as DoAnimatedSprite for cameras, through Clone, RemoveObject
    ''' and AddCamera. Besides Complete, only CameraViewPosition and CameraViewTarget are handled;
    ''' CameraFar, CameraNear and CameraAspectRatio records match no Case and push no inverse.
    ''' </summary>
    Private Sub DoCamera(ByVal DoObject As ChangedObject, ByVal Undo As Boolean)
        Dim Current As New ChangedObject(DoObject.CoreCopy)
        Current.ChangeToolTipText = DoObject.ChangeToolTipText

        With DoObject
            Select Case .ChangeType
                Case ChangeType.Complete
                    If Not DoObject.Deleted Then
                        If .Action = ChangeAction.Restore Then
                            ' Save current information.
                            Current.Action = ChangeAction.Restore
                            Current.ChangeType = ChangeType.Complete
                            Current.ObjectType = NB.Camera
                            ' The camera being replaced is cloned before removal so the inverse
                            ' can restore it.
                            Current.Cam = Globals.NimbusScene.Camera(.ObjectIndex).Clone

                            ' -- Restore change.
                            Globals.NimbusScene.RemoveObject(.ObjectIndex, NB.Camera, Globals.MainForm.SelectedObjectTree)
                            Globals.NimbusScene.AddCamera(.Cam.Clone, Globals.MainForm.SelectedObjectTree)

                            ' The record's camera is only dereferenced after its clone is added,
                            ' not disposed.
                            .Cam = Nothing

                            ' Set more current information.
                            Current.ObjectIndex = Globals.NimbusScene.CameraCount - 1

                            ' Add it to the undo/redo stack.
                            If Undo Then
                                RedoList.Push(Current)
                            Else
                                UndoList.Push(Current)
                            End If
                        ElseIf .Action = ChangeAction.Delete Then
                            ' Save current information.
                            Current.Action = ChangeAction.Restore
                            Current.Deleted = True
                            Current.ChangeType = ChangeType.Complete
                            Current.ObjectType = NB.Camera
                            ' The clone is taken before RemoveObject, while ObjectIndex still
                            ' names this camera.
                            Current.Cam = Globals.NimbusScene.Camera(.ObjectIndex).Clone

                            ' -- Restore change.
                            Globals.NimbusScene.RemoveObject(.ObjectIndex, .ObjectType, Globals.MainForm.SelectedObjectTree)

                            ' Add it to the undo/redo stack.
                            If Undo Then
                                RedoList.Push(Current)
                            Else
                                UndoList.Push(Current)
                            End If
                        End If
                    Else
                        If .Action = ChangeAction.Restore Then
                            Current.Action = ChangeAction.Delete
                            Current.ObjectType = NB.Camera
                            Current.Deleted = False
                            Current.ChangeType = ChangeType.Complete
                            ' The stored camera instance itself is re-added, and the Delete
                            ' inverse targets CameraCount - 1.
                            Globals.NimbusScene.AddCamera(.Cam, Globals.MainForm.SelectedObjectTree)
                            Current.ObjectIndex = Globals.NimbusScene.CameraCount - 1

                            ' Add it to the undo/redo stack.
                            If Undo Then
                                RedoList.Push(Current)
                            Else
                                UndoList.Push(Current)
                            End If
                        End If
                    End If

                ' The view position maps to the camera's Position property.
                Case ChangeType.CameraViewPosition
                    If .Action = ChangeAction.Restore Then
                        ' Save current information.
                        Current.Action = ChangeAction.Restore
                        Current.ObjectType = NB.Camera
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.ChangeType = ChangeType.CameraViewPosition
                        Current.Vector = Globals.NimbusScene.Camera(.ObjectIndex).Position

                        Globals.NimbusScene.Camera(.ObjectIndex).Position = .Vector

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    End If
                ' The view target maps to the camera's Target property.
                Case ChangeType.CameraViewTarget
                    If .Action = ChangeAction.Restore Then
                        ' Save current information.
                        Current.Action = ChangeAction.Restore
                        Current.ObjectType = NB.Camera
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.ChangeType = ChangeType.CameraViewTarget
                        Current.Vector = Globals.NimbusScene.Camera(.ObjectIndex).Target

                        ' -- Restore change.
                        Globals.NimbusScene.Camera(.ObjectIndex).Target = .Vector

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Handles terrain removal, transforms, main and detail textures, and whole-mesh snapshots.
    ''' ChangeToolTipText is not copied from DoObject, so inverse records built here keep its
    ''' initial value.
    ''' </summary>
    Private Sub DoTerrain(ByVal DoObject As ChangedObject, ByVal Undo As Boolean)
        Dim Current As New ChangedObject(DoObject.CoreCopy)

        With DoObject
            Select Case .ChangeType
                Case ChangeType.Complete
                    ' For Complete records, only a non-deleted Delete changes anything: it removes
                    ' the terrain. Neither action builds or pushes an inverse.
                    If Not DoObject.Deleted Then
                        If .Action = ChangeAction.Restore Then
                        ElseIf .Action = ChangeAction.Delete Then
                            Globals.NimbusScene.RemoveObject(.ObjectIndex, .ObjectType, Globals.MainForm.SelectedObjectTree)
                        End If
                    End If

                Case ChangeType.Position
                    If .Action = ChangeAction.Restore Then
                        ' Save current information.
                        Current.Action = ChangeAction.Restore
                        Current.ObjectType = NB.Terrain
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.ChangeType = ChangeType.Position
                        ' The present position is saved before the assignment below, as in the
                        ' other transform cases.
                        Current.Vector = Globals.NimbusScene.Terrain(.ObjectIndex).Position

                        Globals.NimbusScene.Terrain(.ObjectIndex).Position = .Vector

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    End If
                Case ChangeType.Rotation
                    If .Action = ChangeAction.Restore Then
                        ' Save current information.
                        Current.Action = ChangeAction.Restore
                        Current.ObjectType = NB.Terrain
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.ChangeType = ChangeType.Rotation
                        Current.Vector = Globals.NimbusScene.Terrain(.ObjectIndex).Rotation

                        ' -- Restore change.
                        Globals.NimbusScene.Terrain(.ObjectIndex).Rotation = .Vector

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    End If
                Case ChangeType.Scaling
                    If .Action = ChangeAction.Restore Then
                        ' Save current information.
                        Current.Action = ChangeAction.Restore
                        Current.ObjectType = NB.Terrain
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.ChangeType = ChangeType.Scaling
                        Current.Vector = Globals.NimbusScene.Terrain(.ObjectIndex).Scale

                        ' -- Restore change.
                        Globals.NimbusScene.Terrain(.ObjectIndex).Scale = .Vector

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    End If
                Case ChangeType.Texture
                    If .Action = ChangeAction.Restore Then
                        ' Save current information.
                        Current.Action = ChangeAction.Restore
                        Current.ObjectType = NB.Terrain
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.ChangeType = ChangeType.Texture
                        Current.MaterialIndex = .MaterialIndex

                        ' MaterialIndex picks the texture slot: 0 is Texture and n is
                        ' DetailTexture(n - 1), so MaterialIndex 2 copies to and from
                        ' DetailTexture(1). The present texture is copied into Current first, then
                        ' the record's texture is copied over the slot.
                        If .MaterialIndex = 0 Then
                            Globals.NimbusScene.Terrain(.ObjectIndex).Texture.CopyTo(Current.Texture)

                            ' -- Restore change.
                            .Texture.CopyTo(Globals.NimbusScene.Terrain(.ObjectIndex).Texture)
                        Else
                            Globals.NimbusScene.Terrain(.ObjectIndex).DetailTexture(.MaterialIndex - 1).CopyTo(Current.Texture)

                            ' -- Restore change.
                            .Texture.CopyTo(Globals.NimbusScene.Terrain(.ObjectIndex).DetailTexture(.MaterialIndex - 1))
                        End If
                        ' The record's texture is disposed once its data is in the scene.
                        .Texture.Dispose()

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    ' Delete saves the slot into a Restore inverse, disposes it, and installs a
                    ' CreateNewTexture result, so the slot is not left as Nothing.
                    ElseIf .Action = ChangeAction.Delete Then
                        ' Save current information.
                        Current.Action = ChangeAction.Restore
                        Current.ObjectType = NB.Terrain
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.MaterialIndex = .MaterialIndex
                        Current.ChangeType = ChangeType.Texture

                        If .MaterialIndex = 0 Then
                            ' Copy before Dispose, so the inverse keeps the data.
                            Globals.NimbusScene.Terrain(.ObjectIndex).Texture.CopyTo(Current.Texture)
                            Globals.NimbusScene.Terrain(.ObjectIndex).Texture.Dispose()
                            Globals.NimbusScene.Terrain(.ObjectIndex).Texture = Texture.CreateNewTexture
                        Else
                            Globals.NimbusScene.Terrain(.ObjectIndex).DetailTexture(.MaterialIndex - 1).CopyTo(Current.Texture)
                            Globals.NimbusScene.Terrain(.ObjectIndex).DetailTexture(.MaterialIndex - 1).Dispose()
                            ' The detail slot is replaced at the same position, so later detail
                            ' indices keep their meaning.
                            Globals.NimbusScene.Terrain(.ObjectIndex).DetailTexture(.MaterialIndex - 1) = Texture.CreateNewTexture
                        End If

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    End If

                ' Same buffer snapshot and rebuild as the geometry Mesh case, applied to the
                ' terrain's D3DMesh.
                Case ChangeType.Mesh
                    ' Save current information.
                    If .Action = ChangeAction.Restore Then
                        Current.Action = ChangeAction.Restore
                        Current.Deleted = False
                        Current.ChangeType = ChangeType.Mesh
                        ' Resets the structure before it is filled from the live terrain mesh.
                        Current.Mesh = Nothing
                        Current.Mesh.Options = Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.Options.Value
                        Current.Mesh.Declaration = Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.Declaration
                        Current.Mesh.NumVertices = Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.NumberVertices

                        ' Get the vertices.
                        Dim NewVertexStream As Microsoft.DirectX.GraphicsStream = Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.LockVertexBuffer(Microsoft.DirectX.Direct3D.LockFlags.ReadOnly)
                        NewVertexStream.Position = 0
                        ' The byte count is NumberVertices * NumberBytesPerVertex. The index read
                        ' below takes NumberFaces * 3 entries.
                        Current.Mesh.Vertices = NewVertexStream.Read(GetType(Byte), New Integer() {Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.NumberVertices * Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.NumberBytesPerVertex})
                        Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.UnlockVertexBuffer()
                        NewVertexStream.Dispose()
                        NewVertexStream = Nothing

                        ' Get the indices.
                        Dim NewIndexStream As Microsoft.DirectX.GraphicsStream = Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.LockIndexBuffer(Microsoft.DirectX.Direct3D.LockFlags.ReadOnly)
                        Current.Mesh.Indices = NewIndexStream.Read(GetType(Integer), New Integer() {Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.NumberFaces * 3})
                        Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.UnlockIndexBuffer()
                        NewIndexStream.Dispose()
                        NewIndexStream = Nothing

                        ' Get the attributes.
                        Dim NewAttributeStream(Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.NumberFaces) As Integer
                        ' The array returned by the read-only lock replaces the declared one and
                        ' holds one attribute id per face.
                        NewAttributeStream = Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.LockAttributeBufferArray(Microsoft.DirectX.Direct3D.LockFlags.ReadOnly)

                        ' Get the faces.
                        Dim NewFaceStream(Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.NumberFaces) As Integer

                        Current.Mesh.Attributes = NewAttributeStream
                        Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.UnlockAttributeBuffer()
                        Current.Mesh.NumberOfBytesPerVertex = Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.NumberBytesPerVertex

                        ' -- Restore change.
                        Dim NewMesh As New Microsoft.DirectX.Direct3D.Mesh(.Mesh.Indices.Length / 3, .Mesh.NumVertices, .Mesh.Options, .Mesh.Declaration, .CoreCopy.Direct3DDevice)

                        ' The replacement is built from the record's snapshot, with a face count
                        ' of Indices.Length / 3.
                        NewMesh.SetVertexBufferData(.Mesh.Vertices, Microsoft.DirectX.Direct3D.LockFlags.None)
                        NewMesh.SetIndexBufferData(.Mesh.Indices, Microsoft.DirectX.Direct3D.LockFlags.None)
                        NewFaceStream = NewMesh.LockAttributeBufferArray(Microsoft.DirectX.Direct3D.LockFlags.None)
                        NewFaceStream = .Mesh.Attributes
                        NewMesh.UnlockAttributeBuffer(NewFaceStream)
                        ' Here the new mesh is installed whether or not the old one was already
                        ' disposed. Exceptions are swallowed, so the inverse is still pushed.
                        Try
                            If Not Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.Disposed Then
                                Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh.Dispose()
                                Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh = NewMesh
                            Else
                                Globals.NimbusScene.Terrain(.ObjectIndex).D3DMesh = NewMesh
                            End If
                        Catch ex As Exception

                        End Try

                        ' Set the mesh object values.
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.ObjectType = .ObjectType

                        ' The snapshot now lives in the new mesh, so the record drops it.
                        .Mesh = Nothing

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    End If
            End Select

        End With
    End Sub

    ''' <summary>
    ''' Uses the same Complete and transform scheme as DoAnimatedSprite for 2D sprites, and adds a
    ''' Texture case. ChangeToolTipText is not carried into the inverse records.
    ''' </summary>
    Private Sub DoSprite(ByVal DoObject As ChangedObject, ByVal Undo As Boolean)
        Dim Current As New ChangedObject(DoObject.CoreCopy)

        With DoObject
            Select Case .ChangeType
                Case ChangeType.Complete
                    If Not DoObject.Deleted Then
                        If .Action = ChangeAction.Restore Then
                            ' Save current information.
                            Current.Action = ChangeAction.Restore
                            Current.ChangeType = ChangeType.Complete
                            Current.ObjectType = NB.Sprite
                            Current.Sprite = Globals.NimbusScene.Sprite(.ObjectIndex).Clone

                            ' -- Restore change.
                            Globals.NimbusScene.RemoveObject(.ObjectIndex, NB.Sprite, Globals.MainForm.SelectedObjectTree)
                            ' A clone of the record's sprite is appended and the record's copy
                            ' disposed; the inverse targets SpriteCount - 1.
                            Globals.NimbusScene.AddSprite(.Sprite.Clone, Globals.MainForm.SelectedObjectTree)

                            .Sprite.Dispose()
                            .Sprite = Nothing

                            ' Set more current information.
                            Current.ObjectIndex = Globals.NimbusScene.SpriteCount - 1

                            ' Add it to the undo/redo stack.
                            If Undo Then
                                RedoList.Push(Current)
                            Else
                                UndoList.Push(Current)
                            End If
                        ElseIf .Action = ChangeAction.Delete Then
                            ' Save current information.
                            Current.Action = ChangeAction.Restore
                            Current.Deleted = True
                            Current.ChangeType = ChangeType.Complete
                            Current.ObjectType = NB.Sprite
                            ' The clone is taken before RemoveObject, while ObjectIndex still
                            ' names this sprite.
                            Current.Sprite = Globals.NimbusScene.Sprite(.ObjectIndex).Clone

                            ' -- Restore change.
                            Globals.NimbusScene.RemoveObject(.ObjectIndex, .ObjectType, Globals.MainForm.SelectedObjectTree)

                            ' Add it to the undo/redo stack.
                            If Undo Then
                                RedoList.Push(Current)
                            Else
                                UndoList.Push(Current)
                            End If
                        End If
                    Else
                        If .Action = ChangeAction.Restore Then
                            Current.Action = ChangeAction.Delete
                            Current.ObjectType = NB.Sprite
                            Current.Deleted = False
                            Current.ChangeType = ChangeType.Complete
                            ' The stored sprite instance itself is re-added, and the Delete
                            ' inverse targets the last index.
                            Globals.NimbusScene.AddSprite(.Sprite, Globals.MainForm.SelectedObjectTree)
                            Current.ObjectIndex = Globals.NimbusScene.SpriteCount - 1

                            ' Add it to the undo/redo stack.
                            If Undo Then
                                RedoList.Push(Current)
                            Else
                                UndoList.Push(Current)
                            End If
                        End If
                    End If

                ' Position, Rotation and Scaling apply only to Restore records and swap the vector
                ' with the sprite's.
                Case ChangeType.Position
                    If .Action = ChangeAction.Restore Then
                        ' Save current information.
                        Current.Action = ChangeAction.Restore
                        Current.ObjectType = NB.Sprite
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.ChangeType = ChangeType.Position
                        Current.Vector = Globals.NimbusScene.Sprite(.ObjectIndex).Position

                        Globals.NimbusScene.Sprite(.ObjectIndex).Position = .Vector

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    End If
                Case ChangeType.Rotation
                    If .Action = ChangeAction.Restore Then
                        ' Save current information.
                        Current.Action = ChangeAction.Restore
                        Current.ObjectType = NB.Sprite
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.ChangeType = ChangeType.Rotation
                        Current.Vector = Globals.NimbusScene.Sprite(.ObjectIndex).Rotation

                        ' -- Restore change.
                        Globals.NimbusScene.Sprite(.ObjectIndex).Rotation = .Vector

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    End If
                Case ChangeType.Scaling
                    If .Action = ChangeAction.Restore Then
                        ' Save current information.
                        Current.Action = ChangeAction.Restore
                        Current.ObjectType = NB.Sprite
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.ChangeType = ChangeType.Scaling
                        Current.Vector = Globals.NimbusScene.Sprite(.ObjectIndex).Scale

                        ' -- Restore change.
                        Globals.NimbusScene.Sprite(.ObjectIndex).Scale = .Vector

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    End If
                Case ChangeType.Texture
                    If .Action = ChangeAction.Restore Then
                        ' Save current information.
                        Current.Action = ChangeAction.Restore
                        Current.ObjectType = NB.Sprite
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.ChangeType = ChangeType.Texture

                        ' The current texture is saved only when one exists. The record's texture
                        ' is copied into the sprite's and then disposed.
                        If Not (Globals.NimbusScene.Sprite(.ObjectIndex).Texture Is Nothing) Then
                            Globals.NimbusScene.Sprite(.ObjectIndex).Texture.CopyTo(Current.Texture)
                        End If
                        ' -- Restore change.
                        .Texture.CopyTo(Globals.NimbusScene.Sprite(.ObjectIndex).Texture)
                        ' The record's texture is released once its data is in the sprite's
                        ' texture.
                        .Texture.Dispose()

                        ' Add it to the undo/redo stack.
                        If Undo Then
                            RedoList.Push(Current)
                        Else
                            UndoList.Push(Current)
                        End If
                    Else
                        ' Save current information.
                        Current.Action = ChangeAction.Restore
                        ' Any action other than Restore clears the sprite's texture. A created
                        ' texture is saved into a Restore inverse, which is pushed only in that
                        ' case. The texture is then disposed and replaced with CreateNewTexture.
                        Current.ObjectType = NB.Sprite
                        Current.Deleted = False
                        Current.ObjectIndex = .ObjectIndex
                        Current.ChangeType = ChangeType.Texture

                        If Not (Globals.NimbusScene.Sprite(.ObjectIndex).Texture Is Nothing) Then
                            If Globals.NimbusScene.Sprite(.ObjectIndex).Texture.Created Then
                                Globals.NimbusScene.Sprite(.ObjectIndex).Texture.CopyTo(Current.Texture)
                                ' Add it to the undo/redo stack.
                                If Undo Then
                                    RedoList.Push(Current)
                                Else
                                    UndoList.Push(Current)
                                End If
                            End If
                        End If

                        If Not (Globals.NimbusScene.Sprite(.ObjectIndex).Texture Is Nothing) Then
                            Globals.NimbusScene.Sprite(.ObjectIndex).Texture.Dispose()
                        End If
                        ' The sprite always ends with a texture object, even when it had none
                        ' before.
                        Globals.NimbusScene.Sprite(.ObjectIndex).Texture = Texture.CreateNewTexture

                    End If
            End Select

        End With
    End Sub

    ''' <summary>
    ''' Handles one form only: a non-deleted Restore Complete record replaces the billboard at
    ''' ObjectIndex with a clone of the stored one, and pushes the replaced billboard as a Restore
    ''' inverse at BillboardCount - 1. Delete actions and Deleted records change nothing and push
    ''' nothing.
    ''' </summary>
    Private Sub DoBillboard(ByVal DoObject As ChangedObject, ByVal Undo As Boolean)
        Dim Current As New ChangedObject(DoObject.CoreCopy)
        Current.ChangeToolTipText = DoObject.ChangeToolTipText

        With DoObject
            Select Case .ChangeType
                Case ChangeType.Complete
                    If Not DoObject.Deleted Then
                        If .Action = ChangeAction.Restore Then
                            ' Save current information.
                            Current.Action = ChangeAction.Restore
                            Current.ChangeType = ChangeType.Complete
                            Current.ObjectType = NB.Billboard
                            ' The billboard being replaced is cloned before removal.
                            Current.Billboard = Globals.NimbusScene.Billboard(.ObjectIndex).Clone

                            ' -- Restore change.
                            Globals.NimbusScene.RemoveObject(.ObjectIndex, NB.Billboard, Globals.MainForm.SelectedObjectTree)
                            Globals.NimbusScene.AddBillboard(.Billboard.Clone, Globals.MainForm.SelectedObjectTree)

                            ' The record's copy is disposed after its clone is in the scene.
                            .Billboard.Dispose()
                            .Billboard = Nothing

                            ' Set more current information.
                            Current.ObjectIndex = Globals.NimbusScene.BillboardCount - 1

                            ' Add it to the undo/redo stack.
                            If Undo Then
                                RedoList.Push(Current)
                            Else
                                UndoList.Push(Current)
                            End If
                        End If
                    End If

            End Select
        End With
    End Sub

    ''' <summary>
    ''' Handles standalone scene effects, which records hold only as source text. A non-deleted
    ''' Restore replaces the effect at ObjectIndex with one compiled from the record's text. A
    ''' non-deleted record with any other action, and a Deleted Restore, both compile the text and
    ''' append the result, with a Delete inverse at EffectCount - 1.
    ''' </summary>
    Private Sub DoEffect(ByVal DoObject As ChangedObject, ByVal Undo As Boolean)
        Dim Current As New ChangedObject(DoObject.CoreCopy)
        Current.ChangeToolTipText = DoObject.ChangeToolTipText
        With DoObject
            Select Case .ChangeType
                Case ChangeType.Complete
                    If Not DoObject.Deleted Then
                        If .Action = ChangeAction.Restore Then
                            ' Save current information.
                            Current.Action = ChangeAction.Restore
                            Current.ChangeType = ChangeType.Complete
                            Current.ObjectType = NB.Effect
                            ' The present effect is kept only as its EffectString; applying the
                            ' inverse compiles it again.
                            Current.Effect = Globals.NimbusScene.Effect(.ObjectIndex).EffectString

                            ' -- Restore change.
                            Globals.NimbusScene.RemoveObject(.ObjectIndex, NB.Effect, Globals.MainForm.SelectedObjectTree)
                            Dim NewEffect As New Effect
                            ' Create is not guarded here. If it throws, the old effect has already
                            ' been removed and nothing has been added.
                            NewEffect.Create(.Effect)
                            Globals.NimbusScene.AddEffect(NewEffect, Globals.MainForm.SelectedObjectTree)

                            ' The record's text is cleared once the new effect is in the scene.
                            .Effect = Nothing

                            ' Set more current information.
                            Current.ObjectIndex = Globals.NimbusScene.EffectCount - 1

                            ' Add it to the undo/redo stack.
                            If Undo Then
                                RedoList.Push(Current)
                            Else
                                UndoList.Push(Current)
                            End If
                        Else
                            ' Create failures are swallowed, so an effect is added even when its
                            ' text does not compile.
                            Dim Temp As New Effect()
                            Try
                                Temp.Create(.Effect)
                            Catch ex As Exception

                            End Try

                            Globals.NimbusScene.AddEffect(Temp, Globals.MainForm.SelectedObjectTree)

                            ' The inverse removes the effect just appended at the end of the
                            ' collection.
                            Current.Action = ChangeAction.Delete
                            Current.ObjectIndex = Globals.NimbusScene.EffectCount - 1
                            Current.ObjectType = NB.Effect
                            Current.ChangeType = ChangeType.Complete

                            ' Add it to the undo/redo stack.
                            If Undo Then
                                RedoList.Push(Current)
                            Else
                                UndoList.Push(Current)
                            End If
                        End If
                    Else
                        ' Save current information.
                        If .Action = ChangeAction.Restore Then
                            Current.Action = ChangeAction.Delete
                            Current.ObjectIndex = Globals.NimbusScene.EffectCount - 1
                            Current.ObjectType = NB.Effect
                            Current.ChangeType = ChangeType.Complete

                            ' As above, a failed Create still adds the effect.
                            Dim Temp As New Effect
                            Try
                                Temp.Create(.Effect)
                            Catch ex As Exception

                            End Try
                            Globals.NimbusScene.AddEffect(Temp, Globals.MainForm.SelectedObjectTree)

                            ' The record's text is cleared after the effect is added; the
                            ' inverse's index is taken after the append.
                            .Effect = Nothing
                            Current.ObjectIndex = Globals.NimbusScene.EffectCount - 1

                            ' Add it to the undo/redo stack.
                            If Undo Then
                                RedoList.Push(Current)
                            Else
                                UndoList.Push(Current)
                            End If
                        End If
                    End If

            End Select
        End With
    End Sub

#End Region
End Class
