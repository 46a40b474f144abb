' Handles the editor's effect, history and scene-file commands. Compiling or attaching HLSL
' effects rebuilds the matching branch of SelectedObjectTree: an effect node, then one child per
' effect parameter labelled with its UIName, or its Name when UIName is missing or empty. Changes
' are logged through RecordChange into ChangesList, and every handler that touches the history
' then refreshes the Undo/Redo menu items' enabled state and tooltips from it. Saving either asks
' for a path or reuses NimbusScene.SceneFileName, and startup wiring (camera, effect plugins,
' splash, update check) runs once in the Shown handler.
Imports Nimbus, Nimbus.MathLibrary, System.IO
Imports Microsoft.DirectX
Imports System.Windows.Forms.Design

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    '==========================================
    '             Declarations
    '==========================================
    '===NodesContextMenu=========================
    '==========================================
    '========Clippboard=========================
    '=========================================

    Private Sub EffectCompiled(ByVal Effect As String, ByVal Flags As Direct3D.ShaderFlags)
        ' The selection type picks one of three targets: a scene-level effect, a material effect
        ' on static geometry, or a material effect inside a container of an animation layer.
        If NimbusScene.SelectedObjectType = NimbusScene.ObjectType.Effect Then
            ' A SelectedObject of -1 means nothing is selected, so nothing is compiled.
            If NimbusScene.SelectedObject <> -1 Then
                If NimbusScene.Effect(NimbusScene.SelectedObject) IsNot Nothing Then
                    If (NimbusScene.Effect(NimbusScene.SelectedObject).Disposed = False) Then
                        ' If the effect reports it is running, the method waits here until the
                        ' flag clears before it records or replaces anything.
                        If (NimbusScene.Effect(NimbusScene.SelectedObject).EffectStarted = True) Then
                            Do Until (NimbusScene.Effect(NimbusScene.SelectedObject).EffectStarted = False)
                                ' DoEvents pumps the message queue on each pass so the UI keeps
                                ' processing events while this handler waits.
                                System.Windows.Forms.Application.DoEvents()
                            Loop
                        End If
                    End If
                    '=========Register change before modifying============
                    RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, -1, "", -1, "Compile Effect")
                    '====================================================
                    Try
                        ' A failed compile is swallowed and the code below still rebuilds the
                        ' parameter nodes from whatever parameters the effect now exposes.
                        NimbusScene.Effect(NimbusScene.SelectedObject).Create(Effect, "", Flags)
                    Catch e As Exception
                    End Try

                    ' The effect's tree node is emptied first so recompiling does not leave stale
                    ' parameter entries next to the new ones.
                    SelectedObjectTree.Nodes("Effects").Nodes("HLSL").Nodes(NimbusScene.SelectedObject).Nodes.Clear()
                    ' A parameter count of zero means the loop never runs and the effect node is
                    ' left with no children.
                    For i As Integer = 0 To NimbusScene.Effect(NimbusScene.SelectedObject).Parameters.Count - 1
                        With NimbusScene.Effect(NimbusScene.SelectedObject).Parameters(i)
                            ' The label rule: UIName "Diffuse Color" is shown as is, while a
                            ' Nothing or "" UIName falls back to the HLSL Name, for example
                            ' "g_Diffuse".
                            If .UIName Is Nothing Then
                                MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Effects").Nodes("HLSL").Nodes(NimbusScene.SelectedObject), .Name, ObjectTreeNodeType.effectParameter)
                            ElseIf (.UIName = "") Then
                                MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Effects").Nodes("HLSL").Nodes(NimbusScene.SelectedObject), .Name, ObjectTreeNodeType.effectParameter)
                            Else
                                MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Effects").Nodes("HLSL").Nodes(NimbusScene.SelectedObject), .UIName, ObjectTreeNodeType.effectParameter)
                            End If
                        End With
                    Next
                End If
            End If
        ElseIf NimbusScene.SelectedObjectType = NimbusScene.ObjectType.StaticGeometry Then
            ' A negative SelectedMaterialIndex means no material is selected, and this branch then
            ' does nothing.
            If SelectedMaterialIndex >= 0 Then
                Try
                    ' A material without an effect is given an empty Effect first, so the recorded
                    ' change and the Disposed check below always find an object.
                    If NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect Is Nothing Then
                        NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect = New Effect()
                    End If
                    '=========Register change before modifying============
                    RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.SelectedObjectType, SelectedMaterialIndex, "", -1, "Complile Effect")
                    ' The old effect's resources are released only if it has not already been
                    ' disposed, and then a new Effect takes its place before compiling.
                    If Not (NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Disposed) Then
                        NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Dispose()
                    End If
                    NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect = New Effect()
                    ' Any error from here up to the Catch is ignored, and the tree is still
                    ' rebuilt below from the material's current effect.
                    NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Create(Effect, "", Flags)

                Catch ex As Exception

                End Try
                ' Static geometry nodes nest as Geometries, then geometry index, then material
                ' index, then the effect node, then its parameters.
                SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(SelectedMaterialIndex).Nodes.Clear()
                ' Because the material node was just cleared, the effect node added here is the
                ' one the parameter loop reaches through Nodes(0).
                MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(SelectedMaterialIndex), NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Name, ObjectTreeNodeType.StaticGeometryEffect)
                For i As Integer = 0 To NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Parameters.Count - 1
                    With NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex).Effect.Parameters(i)
                        If .UIName Is Nothing Then
                            MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(SelectedMaterialIndex).Nodes(0), .Name, ObjectTreeNodeType.StaticGeometryEffectParameter)
                        ElseIf (.UIName = "") Then
                            MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(SelectedMaterialIndex).Nodes(0), .Name, ObjectTreeNodeType.StaticGeometryEffectParameter)
                        Else
                            MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(SelectedMaterialIndex).Nodes(0), .UIName, ObjectTreeNodeType.StaticGeometryEffectParameter)
                        End If
                    End With
                Next
            End If
        ElseIf NimbusScene.SelectedObjectType = NimbusScene.ObjectType.DynamicGeometry Then
            ' A dynamic-geometry effect needs both a material and a mesh container to be selected,
            ' since the material is addressed by the pair (container, material).
            If SelectedMaterialIndex >= 0 And SelectedContainer >= 0 Then
                Dim BoneNode As TreeNode()
                ' The bone subtree of the selected layer is searched recursively for nodes named
                ' after the selected mesh container.
                BoneNode = SelectedObjectTree.Nodes("Bones").Nodes(NimbusScene.SelectedObject).Nodes.Find(CType(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(SelectedContainer), Direct3D.MeshContainer).Name, True)
                ' More than one match makes the target node ambiguous, so the method stops without
                ' compiling.
                If BoneNode.Length > 1 Then
                    Exit Sub
                End If

                ' No match means there is no tree node to refresh, so the method stops before
                ' compiling.
                If BoneNode Is Nothing OrElse BoneNode.Length = 0 Then
                    Exit Sub
                End If
                Try
                    ' Compile errors are swallowed, and the change is recorded and the tree
                    ' rebuilt in either case.
                    NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Material(SelectedContainer, SelectedMaterialIndex).Effect.Create(Effect, "", Flags)
                Catch ex As Exception

                End Try

                ' ObjectType is passed as DynamicGeometry and the container index is filled in, so
                ' an undo can find this material again inside the animation layer.
                RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Restore, NimbusScene.SelectedObject, NimbusScene.ObjectType.DynamicGeometry, SelectedMaterialIndex, "", SelectedContainer, "Compile Effect")
                ' Under the matched bone node the path is material index, then the effect node at
                ' child 0, whose parameter children are replaced.
                BoneNode(0).Nodes(SelectedMaterialIndex).Nodes(0).Nodes.Clear()
                For i As Integer = 0 To NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Material(SelectedContainer, SelectedMaterialIndex).Effect.Parameters.Count - 1
                    With NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Material(SelectedContainer, SelectedMaterialIndex).Effect.Parameters(i)
                        If .UIName Is Nothing Then
                            MyScene.AddToObjectTree(BoneNode(0).Nodes(SelectedMaterialIndex).Nodes(0), .Name, ObjectTreeNodeType.BoneGeometryMaterialEffectParameter)
                        ElseIf (.UIName = "") Then
                            MyScene.AddToObjectTree(BoneNode(0).Nodes(SelectedMaterialIndex).Nodes(0), .Name, ObjectTreeNodeType.BoneGeometryMaterialEffectParameter)
                        Else
                            MyScene.AddToObjectTree(BoneNode(0).Nodes(SelectedMaterialIndex).Nodes(0), .UIName, ObjectTreeNodeType.BoneGeometryMaterialEffectParameter)
                        End If
                    End With
                Next

            End If

        End If
    End Sub

    Private Sub AddNewEffectToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddNewEffectToolStripMenuItem.Click
        ' A new, uncompiled Effect is appended to the scene and to the object tree.
        NimbusScene.AddEffect(New Effect(), SelectedObjectTree)
        ' The change uses the Delete action at EffectCount - 1, so undoing it removes the effect
        ' just appended; with three effects after adding, index 2 is recorded.
        RecordChange(Changes.ChangeType.Complete, Changes.ChangeAction.Delete, NimbusScene.EffectCount - 1, NimbusScene.ObjectType.Effect, -1, "", -1, "Add New Effect")
    End Sub
    ''' <summary>
    ''' Save As always asks for a path, even when the scene already has a file name.
    ''' </summary>
    Private Sub SaveAsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveAsToolStripMenuItem.Click
        Dim DialogBox As New SaveFileDialog
        Dim ResultBox As DialogResult

        DialogBox.Filter = "Nimbus Scene (*.ns)|*.ns"
        DialogBox.FilterIndex = 0
        ' The dialog opens in the last folder used for scenes, or in My Documents when no folder
        ' has been stored yet.
        DialogBox.InitialDirectory = CStr(IIf(Not (My.MySettings.Default.LastSceneFilePath = ""), My.MySettings.Default.LastSceneFilePath, My.Computer.FileSystem.SpecialDirectories.MyDocuments))

        DialogBox.RestoreDirectory = True
        ResultBox = DialogBox.ShowDialog()
        If (ResultBox = DialogResult.OK) Then
            Try
                ' The texture compression preference is copied onto the scene before each save, so
                ' the current setting applies.
                NimbusScene.CompressTextures = My.Settings.SaveCompressed
                ' A trailing backslash is appended, so a save to "scenes\level.ns" stores
                ' "scenes\" as the next starting folder.
                My.MySettings.Default.LastSceneFilePath = System.IO.Path.GetDirectoryName(DialogBox.FileName) & "\"
                My.MySettings.Default.Save()
                NimbusScene.SaveScene(DialogBox.FileName)
                ' Clearing Modified happens only if SaveScene returned without throwing.
                Modified = False
            Catch ex As Exception
                ' Any failure during the save is reported to the user in a message box instead of
                ' being rethrown.
                UIMessageBox.MessageBox("Open File Method Exception: ", ex.ToString(), MessageType.OverCritical, "", "")
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Loads a skeleton from a BVH file and adds it to the scene as a new animation layer.
    ''' </summary>
    Private Sub CreationPannel1_AddBones(ByVal BonePath As String) Handles CreationPannel1.AddBones
        Try
            Dim Bones As New AnimationEditor
            Bones.FromBVHFile(BonePath)
            ' The layer is named after the file without its folder or extension, so "walk.bvh"
            ' becomes "walk".
            Bones.Name = Path.GetFileNameWithoutExtension(BonePath)
            Bones.JointSize = My.Settings.JointSize
            ' The imported skeleton is switched to the scene's tick rate so all layers play on one
            ' time base.
            If Bones.TicksPerSecond <> NimbusScene.TicksPerSecond Then
                Bones.TicksPerSecond = NimbusScene.TicksPerSecond
            End If
            ' The scene's maximum animation time only grows: a 5-second clip raises a 3-second
            ' maximum to 5, and a 2-second clip leaves it at 3.
            If Bones.GetTotalAnimationTime > NimbusScene.MaxAnimationTime Then
                NimbusScene.MaxAnimationTime = Bones.GetTotalAnimationTime
            End If
            NimbusScene.AddAnimation(Bones, SelectedObjectTree)
            ' The animation controller is reset to the possibly larger length and the scene's tick
            ' rate.
            AnimationController.SetScene(NimbusScene.MaxAnimationTime, NimbusScene.TicksPerSecond)
        Catch ex As Exception

        End Try

        ' The viewport is repainted whether or not the import succeeded, because errors above are
        ' swallowed.
        CorePaint()
    End Sub
    ''' <summary>
    ''' Applies effect source from the creation panel to static geometry materials; other selection
    ''' types fall through the Select Case untouched.
    ''' </summary>
    Private Sub CreationPannel1_AddEffectMaterial(ByVal EffectName As String, ByVal Effect As String) Handles CreationPannel1.AddEffectMaterial
        If NimbusScene Is Nothing Then Exit Sub
        Dim Index As Integer

        Select Case NimbusScene.SelectedObjectType

            Case NimbusScene.ObjectType.StaticGeometry
                ' With a material selected only that material is changed; otherwise the Else
                ' branch applies the same effect to every material of the geometry.
                If SelectedMaterialIndex >= 0 Then

                    If (NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex) IsNot Nothing) Then
                        With NimbusScene.Geometry(NimbusScene.SelectedObject).Material(SelectedMaterialIndex)
                            If .Effect Is Nothing Then
                                .Effect = New Effect()
                            End If
                            Try
                                .Effect.Create(Effect, "", Direct3D.ShaderFlags.None)
                                ' The name is set only after Create returns, so a failed compile
                                ' leaves both the name and the tree node as they were.
                                .Effect.Name = EffectName
                                SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(SelectedMaterialIndex).Nodes.Clear()
                                ' AddToObjectTree returns the new node's index, which is then used
                                ' to hang the parameter nodes under the effect node.
                                Index = MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(SelectedMaterialIndex), .Effect.Name, ObjectTreeNodeType.StaticGeometryEffect)
                                For EffectIndex As Integer = 0 To .Effect.Parameters.Count - 1
                                    If .Effect.Parameter(EffectIndex).UIName Is Nothing Then
                                        MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(SelectedMaterialIndex).Nodes(Index), .Effect.Parameter(EffectIndex).Name, ObjectTreeNodeType.StaticGeometryEffectParameter)
                                    ElseIf (.Effect.Parameter(EffectIndex).UIName = "") Then
                                        MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(SelectedMaterialIndex).Nodes(Index), .Effect.Parameter(EffectIndex).Name, ObjectTreeNodeType.StaticGeometryEffectParameter)
                                    Else
                                        MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(SelectedMaterialIndex).Nodes(Index), .Effect.Parameter(EffectIndex).UIName, ObjectTreeNodeType.StaticGeometryEffectParameter)
                                    End If
                                Next
                            Catch ex As Exception

                            End Try
                        End With
                    End If
                Else
                    ' Each material has its own Try, so a failed compile on one material does not
                    ' stop the others from being processed.
                    For i As Integer = 0 To NimbusScene.Geometry(NimbusScene.SelectedObject).NumberOfMaterials - 1
                        If NimbusScene.Geometry(NimbusScene.SelectedObject).Material(i) IsNot Nothing Then
                            With NimbusScene.Geometry(NimbusScene.SelectedObject).Material(i)
                                If .Effect Is Nothing Then
                                    .Effect = New Effect()
                                End If
                                Try
                                    .Effect.Create(Effect, "", Direct3D.ShaderFlags.None)
                                    .Effect.Name = EffectName
                                    ' Each material node is cleared and rebuilt with its effect
                                    ' and parameter nodes, in the same way as the single-material
                                    ' path above.
                                    SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(i).Nodes.Clear()
                                    Index = MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(i), .Effect.Name, ObjectTreeNodeType.StaticGeometryEffect)
                                    For p As Integer = 0 To .Effect.Parameters.Count - 1
                                        If .Effect.Parameter(p).UIName Is Nothing Then
                                            MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(i).Nodes(Index), .Effect.Parameter(p).Name, ObjectTreeNodeType.StaticGeometryEffectParameter)
                                        ElseIf (.Effect.Parameter(p).UIName = "") Then
                                            MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(i).Nodes(Index), .Effect.Parameter(p).Name, ObjectTreeNodeType.StaticGeometryEffectParameter)
                                        Else
                                            MyScene.AddToObjectTree(SelectedObjectTree.Nodes("Geometries").Nodes(NimbusScene.SelectedObject).Nodes(i).Nodes(Index), .Effect.Parameter(p).UIName, ObjectTreeNodeType.StaticGeometryEffectParameter)
                                        End If
                                    Next
                                Catch ex As Exception

                                End Try
                            End With
                        End If
                    Next
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Clicking the editing strip hides it and leaves edit mode, going back to plain object
    ''' selection.
    ''' </summary>
    Private Sub EdditingMenuStrip_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EdditingMenuStrip.Click
        EdditingMenuStrip.Visible = False
        ExitEditMode(EditingMode.SelectObject)
    End Sub

    Private Sub RedoToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RedoToolStripMenuItem.Click
        ' After a redo, the Undo and Redo items are re-enabled or disabled and their tooltips
        ' updated to the next step in each direction.
        ChangesList.Redo()
        RedoToolStripMenuItem.Enabled = ChangesList.CanRedo()
        UndoToolStripMenuItem.Enabled = ChangesList.CanUndo()
        UndoToolStripMenuItem.ToolTipText = "Undo: " & ChangesList.GetUndoToolTipText()
        RedoToolStripMenuItem.ToolTipText = "Redo: " & ChangesList.GetRedoToolTipText()
        ' A repaint shows the scene state that the redo restored.
        CorePaint()
    End Sub

    ''' <summary>
    ''' Every history entry made by this form passes through this method, which adds UIRender.Core
    ''' to the call; -1, "" and -1 are the defaults when no material, bone or container applies.
    ''' </summary>
    Private Sub RecordChange(ByVal ChangeType_ As Changes.ChangeType, ByVal ChangeAction_ As Changes.ChangeAction, ByVal ObjectIndex As Integer, ByVal ObjectType As NimbusScene.ObjectType, Optional ByVal MaterialIndex As Integer = -1, Optional ByVal BoneName As String = "", Optional ByVal ContainerIndex As Integer = -1, Optional ByVal ChangeName As String = "")
        ChangesList.RecordChange(UIRender.Core, ChangeType_, ChangeAction_, ObjectIndex, ObjectType, MaterialIndex, BoneName, ContainerIndex, ChangeName)
        ' The menu state is refreshed after each recording, because a new entry can change whether
        ' redo is still available.
        RedoToolStripMenuItem.Enabled = ChangesList.CanRedo()
        UndoToolStripMenuItem.Enabled = ChangesList.CanUndo()
        UndoToolStripMenuItem.ToolTipText = "Undo: " & ChangesList.GetUndoToolTipText()
        RedoToolStripMenuItem.ToolTipText = "Redo: " & ChangesList.GetRedoToolTipText()
    End Sub

    ''' <summary>
    ''' Drops the whole undo/redo history and disables both menu items, since nothing is left to
    ''' step through.
    ''' </summary>
    Private Sub ObjectCopiesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ObjectCopiesToolStripMenuItem.Click
        ChangesList.Clear()
        UndoToolStripMenuItem.Enabled = False
        RedoToolStripMenuItem.Enabled = False
        UndoToolStripMenuItem.ToolTipText = "Undo:"
        RedoToolStripMenuItem.ToolTipText = "Redo:"
        ' A collection is forced and pending finalizers are awaited so the memory held by the
        ' discarded entries is reclaimed right away.
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    Private Sub InternalClippboardToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles InternalClippboardToolStripMenuItem.Click
        ' The internal clipboard is emptied, followed by the same forced collection.
        MyClipBoard.CleanClipboard()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' Bakes every object's world transform into its vertices and drops only the transform-related
    ''' history.
    ''' </summary>
    Private Sub TransformationsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TransformationsToolStripMenuItem.Click
        ' Position, rotation, outer rotation and scaling entries are removed before baking, since
        ' they describe transforms that are about to be folded into vertex data.
        ChangesList.Clear(Changes.ChangeType.Position)
        ChangesList.Clear(Changes.ChangeType.Rotation)
        ChangesList.Clear(Changes.ChangeType.OutterRotation)
        ChangesList.Clear(Changes.ChangeType.Scaling)

        ' Static geometries and animation layers are baked in two separate loops; the static call
        ' passes an extra True flag.
        For i As Integer = 0 To NimbusScene.GeometryCount - 1
            NimbusScene.Geometry(i).TransformVertices(NimbusScene.Geometry(i).World, True)
        Next

        For i As Integer = 0 To NimbusScene.AnimationLayerCount - 1
            NimbusScene.AnimationLayer(i).TransformVertices(NimbusScene.AnimationLayer(i).World)
        Next

        ' Only the tooltips and enabled states are refreshed here, because other kinds of entries
        ' can survive the partial clear.
        UndoToolStripMenuItem.ToolTipText = "Undo: " & ChangesList.GetUndoToolTipText()
        RedoToolStripMenuItem.ToolTipText = "Redo: " & ChangesList.GetRedoToolTipText()
        UndoToolStripMenuItem.Enabled = ChangesList.CanUndo()
        RedoToolStripMenuItem.Enabled = ChangesList.CanRedo()

    End Sub

    ''' <summary>
    ''' Saves to the scene's current file, or asks for a path when the scene has none, and keeps the
    ''' form disabled while the save runs.
    ''' </summary>
    Public Sub SaveScene()
        Dim DialogBox As SaveFileDialog
        Dim ResultBox As DialogResult

        Me.Enabled = False
        ' An empty SceneFileName means the scene has never been saved, so a path must be chosen
        ' first.
        If (NimbusScene.SceneFileName = "") Then
            DialogBox = New SaveFileDialog
            DialogBox.Filter = "Nimbus Scene (*.ns)|*.ns"
            DialogBox.FilterIndex = 0
            DialogBox.InitialDirectory = CStr(IIf(Not (My.MySettings.Default.LastSceneFilePath = ""), My.MySettings.Default.LastSceneFilePath, My.Computer.FileSystem.SpecialDirectories.MyDocuments))

            DialogBox.RestoreDirectory = True
            ResultBox = DialogBox.ShowDialog()
            If (ResultBox = DialogResult.OK) Then
                Try
                    ' A background worker shows the "Saving Scene..." status at the lowest thread
                    ' priority while the save runs on this thread.
                    Assistant.StartWorker("Saving Scene...", System.Threading.ThreadPriority.Lowest)
                    NimbusScene.CompressTextures = My.Settings.SaveCompressed
                    My.MySettings.Default.LastSceneFilePath = System.IO.Path.GetDirectoryName(DialogBox.FileName) & "\"
                    My.MySettings.Default.Save()
                    NimbusScene.SaveScene(DialogBox.FileName)
                    Modified = False
                Catch ex As Exception
                    UIMessageBox.MessageBox("Open File Method Exception: ", ex.ToString(), MessageType.OverCritical, "", "")
                Finally
                    ' The Finally block re-enables the form and stops the worker whether the save
                    ' succeeded or threw.
                    Me.Enabled = True
                    Assistant.StopWorker()
                End Try
            Else
                ' When the dialog is cancelled the form is re-enabled before returning, because it
                ' was disabled at the start of the method.
                Me.Enabled = True
                Return
            End If
        Else
            Try
                Assistant.StartWorker("Saving Scene...", System.Threading.ThreadPriority.Lowest)
                NimbusScene.CompressTextures = My.Settings.SaveCompressed
                ' Saving over the known file also clears the whole undo history and disables both
                ' Undo and Redo; the dialog path above leaves the history as it was.
                NimbusScene.SaveScene(NimbusScene.SceneFileName)
                Modified = False
                ChangesList.Clear()
                UndoToolStripMenuItem.Enabled = False
                RedoToolStripMenuItem.Enabled = False
            Catch ex As Exception
                UIMessageBox.MessageBox("Open File Method Exception: ", ex.ToString(), MessageType.OverCritical, "", "")
            Finally
                Assistant.StopWorker()
                Me.Enabled = True
            End Try
        End If
    End Sub

    Private Sub CreationPannel1_AddEffectScene(ByVal EffectName As String, ByVal Effect As String) Handles CreationPannel1.AddEffectScene
        ' A missing or empty effect source is rejected before any Effect object is created.
        If Effect Is Nothing Then Exit Sub
        If Effect = "" Then Exit Sub
        Dim NewEffect As New Effect
        Dim EffectLog As String
        NewEffect.Name = EffectName
        ' The source is stored on the effect before compiling, so it stays available even if the
        ' compile fails.
        NewEffect.EffectString = Effect
        EffectLog = ""
        Try
            ' The log argument passed to Create is an empty string.
            NewEffect.Create(Effect, EffectLog, Direct3D.ShaderFlags.None)
            NimbusScene.AddEffect(NewEffect, SelectedObjectTree)
            ' On a clean compile the effect is added to the scene and enabled.
            NewEffect.Enabled = True
        Catch ex As NimbusEffectException
            ' A compile error still adds the effect to the scene, but disabled, so it shows in the
            ' tree while not being used; exceptions of other types are not caught here.
            NimbusScene.AddEffect(NewEffect, SelectedObjectTree)
            NewEffect.Enabled = False
        Catch ew As NimbusEffectWarningException
            ' A warning counts as success, and the effect is added and enabled.
            NimbusScene.AddEffect(NewEffect, SelectedObjectTree)
            NewEffect.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Copies meshes out of the selected animation layer into new static geometries.
    ''' </summary>
    Private Sub DetachToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DetachToolStripMenuItem.Click
        Dim Geometry As Nimbus.Geometry
        Try
            If NimbusScene.AnimationLayer(NimbusScene.SelectedObject).NumberOfContainers > 0 Then
                ' A negative SelectedContainer means no single container is chosen, so each
                ' container of the layer is turned into its own geometry.
                If SelectedContainer < 0 Then
                    For i As Integer = 0 To NimbusScene.AnimationLayer(NimbusScene.SelectedObject).NumberOfContainers - 1
                        ' Each geometry is built from the container's original mesh and materials,
                        ' and the layer itself is left unchanged.
                        Geometry = Nimbus.Geometry.FromD3DMesh(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).GetOriginalMesh(), NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(i).Materials)
                        NimbusScene.AddGeometry(Geometry, SelectedObjectTree)
                    Next
                Else
                    Dim DetachedGeometry As Nimbus.Geometry
                    DetachedGeometry = Nimbus.Geometry.FromD3DMesh(NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(SelectedContainer).GetOriginalMesh(), NimbusScene.AnimationLayer(NimbusScene.SelectedObject).Container(SelectedContainer).Materials)
                    NimbusScene.AddGeometry(DetachedGeometry, SelectedObjectTree)
                End If
                ' Once the meshes are detached, edit mode ends and the editor goes back to object
                ' selection.
                ExitEditMode(EditingMode.SelectObject)
            Else
                ' A layer with zero containers has no mesh to copy, and the user is told so
                ' instead.
                UIMessageBox.MessageBox("Can not Detach", "The selected object does not contain any valid geometry.", MessageType.Information, "", "")
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Runs once the form is first shown: it lays out the viewer, starts the rendering core and
    ''' then finishes the remaining startup steps.
    ''' </summary>
    Private Sub MainForm_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Viewer.PerformAutoScale()
        Viewer.PerformLayout()
        ' The core is initialized only after layout, and the camera setup below runs only if the
        ' core exists and reports itself initialized.
        InitializeCore()

        If Not (UIRender.Core Is Nothing) Then
            If UIRender.Core.Initialized Then
                If Not (NimbusScene Is Nothing) Then
                    ' A negative camera index is changed to 0 so the first camera is used.
                    If NimbusScene.SelectedCamera < 0 Then NimbusScene.SelectedCamera = 0
                    ' Only a trackball camera is given the starting radius of 10 and the starting
                    ' rotation; other camera types keep their settings.
                    If NimbusScene.Camera(NimbusScene.SelectedCamera).CameraType = CameraType.TrackBallCamera Then
                        DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), TrackBallCamera).TrackBallRadius = 10
                        DirectCast(NimbusScene.Camera(NimbusScene.SelectedCamera), TrackBallCamera).Rotate(4.70767F, 0.1F)
                    End If
                End If
            End If
        End If

        ' Layout is suspended while the effect plugins fill the creation panel and resumed once
        ' they are done.
        CreationPannel1.SuspendLayout()
        CreationPannel1.PerformEffectPluggins()
        CreationPannel1.ResumeLayout(True)
        ' The splash screen is closed only after the plugins are loaded.
        MainSplash.CloseSplash()

        If My.Settings.CheckForUpdatesAtStartUp Then
            Dim UpdateChecker As New UpdateManager
            ' The handler is attached before the download starts, so UpdateCompleted receives the
            ' outcome of the check.
            AddHandler UpdateChecker.UpdateCompleted, AddressOf Me.UpdateCompleted
            UpdateChecker.StartDownloader("Cheking for Updates", Me)
            ' Setting the local to Nothing only drops this reference; the event handler attached
            ' above stays registered.
            UpdateChecker = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Called when the update check finishes; a True ShutDown closes the main form, and False
    ''' leaves the editor running.
    ''' </summary>
    Public Sub UpdateCompleted(ByVal ShutDown As Boolean)
        If (ShutDown) Then
            Me.Close()
        End If
    End Sub

End Class
