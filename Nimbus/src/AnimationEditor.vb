' Extends the animated bone-hierarchy root with editing: it tracks geometry containers attached to
' frames, lets callers read and replace materials and containers by flat index, pair of indices or
' name, attaches new geometry to frames, derives skin weights that turn a rigid mesh into a
' skinned one, recomputes bounds, transforms vertices, picks with the mouse, removes bones and
' writes the hierarchy to an X file. FromAnimatedMesh fills ContainerList from a loaded
' AnimatedMesh and then computes the box and sphere that CalculateTransformation later reads
' through their back-up copies. Saving is a three-step sequence: SetupForSave rewrites names,
' texture paths, skins and meshes across the hierarchy, the file is written, and RestoreFromSave
' walks the same frames in the same order to undo the changes. The two walks share the
' dictionaries declared just before SaveToFile.
Imports System.IO
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

''' <summary>
''' ContainerList order is the index space used by Container(ID) and every Material overload;
''' FromAnimatedMesh and AddGeometry append to it, and RemoveMeshContainer shifts later entries down
''' by one.
''' </summary>
Public Class AnimationEditor
    Inherits AnimationLayerRoot
    'This class is based on the AnimationLayerRoot, so it stores a  bone hierarchy and supports animations, but instead of 
    'only being able to read files, it lets you build a hierarchy and manipulate it. This class is mostly used in the mesh buider.

    Private ContainerList As New List(Of GeometryContainerLayer)
    ''' <summary>
    ''' Containers whose AnimFrameName has no matching frame in Root end up here instead of
    ''' ContainerList. Render, ComputeBoundingBox and the indexers read only ContainerList, so these
    ''' are kept but not drawn, measured or indexed by this class.
    ''' </summary>
    Private StaticMeshes As New List(Of GeometryContainerLayer)

    ''' <summary>
    ''' ComputeBoundingBox fills Min and Max and copies them into _MinBack and _MaxBack;
    ''' CalculateTransformation then rebuilds _Min and _Max from those back-up values on each call,
    ''' so repeated calls start from the same untransformed box.
    ''' </summary>
    Friend BoundingBox1 As BoundingBox
    ''' <summary>
    ''' Its centerback is the pivot CalculateTransformation rotates about, and its CenterVar is
    ''' recomputed there from Root's world matrix.
    ''' </summary>
    Friend boundingsphere1 As BoundingSphere
    ''' <summary>
    ''' Left empty, the Name property falls back to the base class name; FromAnimatedMesh and the
    ''' constructor fill it from the source mesh.
    ''' </summary>
    Friend _name As String = ""

    Public Property BoundingSphere() As BoundingSphere
        Get
            Return boundingsphere1
        End Get
        Set(ByVal Value As BoundingSphere)
            boundingsphere1 = Value
        End Set
    End Property

    Public Overloads Property Name() As String
        Get
            ' Or does not short-circuit, so both tests run; VB compares a Nothing string as equal
            ' to an empty one, so the second test does not throw on Nothing.
            If _name Is Nothing Or _name = "" Then Return MyBase.Name
            Return _name
        End Get
        Set(ByVal Value As String)
            _name = Value
        End Set
    End Property
    Public Property BoundingBox() As BoundingBox
        Get
            Return BoundingBox1
        End Get
        Set(ByVal Value As BoundingBox)
            BoundingBox1 = Value
        End Set
    End Property
    ''' <summary>
    ''' Browsable(False) hides this member from a PropertyGrid bound to the editor; the other
    ''' computed and indexed members below carry the same attribute.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property NumberOfMaterials() As Integer
        Get
            ' Counts by walking the frame hierarchy from Root with GetContainers rather than
            ' summing ContainerList, so it sees each frame's MeshContainer and not containers
            ' chained behind it through NextContainer. For example, two frames holding containers
            ' of 2 and 3 materials give 5; with no containers at all the result stays 0.
            Dim result As Integer = 0
            Dim containers() As GeometryContainerLayer = Nothing
            GetContainers(Root, containers)
            If containers Is Nothing Then Return result
            For i As Integer = 0 To containers.Length - 1
                result += containers(i).NumberOfMaterials
            Next
            Return result
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property NumberOfContainers() As Integer
        Get
            ' Counts only ContainerList; static meshes and containers reachable only through the
            ' hierarchy are not included.
            If Not ContainerList Is Nothing Then Return ContainerList.Count
            Return 0
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> _
    Default Public Property Material(ByVal ContainerID As Integer, ByVal MaterialID As Integer) As Material
        Get
            ' Negative ids and a container id past the end of ContainerList yield Nothing; the
            ' check against NumberOfMaterials then guards the material index before the
            ' container's own Material property is read.
            If ContainerID < 0 Or MaterialID < 0 Then Return Nothing
            If ContainerID > ContainerList.Count - 1 Then Return Nothing
            If MaterialID > ContainerList(ContainerID).NumberOfMaterials Then Return Nothing
            Return ContainerList(ContainerID).Material(MaterialID)
        End Get
        Set(ByVal Value As Material)
            ' Ids past the end are ignored: the setter returns without storing the value or
            ' raising an error.
            If ContainerID > ContainerList.Count - 1 Then Return
            If MaterialID > ContainerList(ContainerID).NumberOfMaterials Then Return
            ContainerList(ContainerID).Material(MaterialID) = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Default Public Property Material(ByVal Index As Integer) As Material
        Get
            ' Index 0 reads the first material of the first container directly, so an empty
            ' ContainerList makes the List indexer throw here instead of returning Nothing.
            If Index = 0 Then Return ContainerList(0).Material(0)
            ' lastbound is the running total of materials through container i; once Index falls
            ' below it, Index - lastbound + that container's count removes the materials of all
            ' earlier containers and leaves the local position.
            Dim lastbound As Integer = 0
            For i As Integer = 0 To ContainerList.Count - 1
                lastbound += ContainerList(i).NumberOfMaterials
                ' Example: with containers of 3 and 2 materials, index 1 gives container 0 material
                ' 1, index 3 gives container 1 material 0, and index 4 gives container 1 material
                ' 1. An index past the total returns Nothing.
                If Index < lastbound Then Return ContainerList(i).Material(Index - lastbound + ContainerList(i).NumberOfMaterials)
            Next
            Return Nothing
        End Get
        Set(ByVal Value As Material)
            ' The setter uses the same mapping as the getter; an Index at or beyond the total
            ' material count matches no container and the value is dropped without an error.
            If Index = 0 Then
                ContainerList(0).Material(Index) = Value
            Else
                Dim lastbound As Integer
                For i As Integer = 0 To ContainerList.Count - 1
                    lastbound += ContainerList(i).NumberOfMaterials
                    If Index < lastbound Then
                        ContainerList(i).Material(Index - lastbound + ContainerList(i).NumberOfMaterials) = Value
                        Exit For
                    End If
                Next
            End If
        End Set
    End Property
    ''' <summary>
    ''' The base call runs first, then World is replaced with the matrix built below and the
    ''' bounding volumes are moved to match.
    ''' </summary>
    Public Overrides Sub CalculateTransformation()
        MyBase.CalculateTransformation()

        'Build a different world matrix ( It's the same than CalculateTransformation, but it applies the boundingsphere translation
        'This lets mesh builder place objects in a more natural way.
        Dim transmatrix As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.Multiply(Microsoft.DirectX.Matrix.Translation(-BoundingSphere.centerback), Microsoft.DirectX.Matrix.RotationYawPitchRoll(xyzRot.Y1, xyzRot.X1, xyzRot.Z1))
        ' Matrix.Multiply(A, B) applies A first to DirectX row vectors, so the order is: move the
        ' sphere centre to the origin, apply the inner rotation, move it back, scale, translate to
        ' xyzLoc, and finally apply the outer rotation about the world origin. With no rotation, a
        ' scale of 2 and xyzLoc (5,0,0), a point p lands at 2p + (5,0,0).
        Dim worldmatrix As Microsoft.DirectX.Matrix
        Dim rotateyaw As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.RotationYawPitchRoll(outerrot.Y1, outerrot.X1, outerrot.Z1)
        worldmatrix = Microsoft.DirectX.Matrix.Multiply(transmatrix, Microsoft.DirectX.Matrix.Translation(BoundingSphere.centerback))
        worldmatrix = Microsoft.DirectX.Matrix.Multiply(worldmatrix, Microsoft.DirectX.Matrix.Scaling(xyzScale1.X1, xyzScale1.Y1, xyzScale1.Z1))
        worldmatrix = Microsoft.DirectX.Matrix.Multiply(worldmatrix, Microsoft.DirectX.Matrix.Translation(xyzLoc.X1, xyzLoc.Y1, xyzLoc.Z1))
        worldmatrix = Microsoft.DirectX.Matrix.Multiply(worldmatrix, rotateyaw)
        ' World is assigned here, after the base call, so this pivoted matrix is the one the
        ' object holds until the next call.
        World = worldmatrix
        'build a new boundingbox with the new transformation (this doesn't seems to work good)
        BoundingBox1._Max = Vector3.TransformCoordinate(BoundingBox1._MaxBack * xyzScale1, Matrix.Translation(Root.World.Position))
        ' The box is not rotated: both corners are the back-up corners scaled by xyzScale1 and
        ' then shifted by the translation part of Root's world matrix only.
        BoundingBox1._Min = Vector3.TransformCoordinate(BoundingBox1._MinBack * xyzScale1, Matrix.Translation(Root.World.Position))
        'build a new boundingsphere with the new trasnformation
        boundingsphere1.CenterVar = Vector3.TransformCoordinate(boundingsphere1.centerback, Root.World)
        Transformed1 = False
    End Sub
    'Set a material (by the first material with the name specified)
    <System.ComponentModel.Browsable(False)> _
    Default Public Property Material(ByVal MaterialName As String) As Material
        Get
            ' Materials are searched container by container in list order and by index within each
            ' container, so the first match in that order is returned; no match gives Nothing.
            For i As Integer = 0 To ContainerList.Count - 1
                For j As Integer = 0 To ContainerList(i).Materials.Length - 1
                    If ContainerList(i).Material(j).MaterialName = MaterialName Then Return ContainerList(i).Material(j)
                Next
            Next
            Return Nothing
        End Get
        Set(ByVal Value As Material)
            ' Unlike the getter, the setter does not stop at the first match: every material with
            ' this name in every container is replaced by Value.
            For i As Integer = 0 To ContainerList.Count - 1
                For j As Integer = 0 To ContainerList(i).Materials.Length - 1
                    If ContainerList(i).Material(j).MaterialName = MaterialName Then ContainerList(i).Material(j) = Value
                Next
            Next
        End Set
    End Property
    'Set a container
    Public Property Container(ByVal ContainerID As Integer) As GeometryContainerLayer
        Get
            ' Negative ids and ids past the end return Nothing instead of throwing.
            If ContainerID < 0 Then Return Nothing
            If ContainerID > ContainerList.Count - 1 Then Return Nothing
            Return ContainerList(ContainerID)
        End Get
        Set(ByVal Value As GeometryContainerLayer)
            ' Out-of-range ids are ignored; the setter changes only the list entry and does not
            ' touch the frame hierarchy.
            If ContainerID > ContainerList.Count - 1 Or ContainerID < 0 Then Return
            ContainerList(ContainerID) = Value
        End Set
    End Property
    'Set a container (by the first container found with the specified name)
    Public Property Container(ByVal Name As String) As GeometryContainerLayer
        Get
            ' Returns the first container in list order whose Name matches, or Nothing.
            For i As Integer = 0 To ContainerList.Count - 1
                If ContainerList(i).Name = Name Then Return ContainerList(i)
            Next
            Return Nothing
        End Get
        Set(ByVal Value As GeometryContainerLayer)
            ' The setter replaces every container with a matching name, not just the first, and
            ' leaves the frame hierarchy as it is.
            For i As Integer = 0 To ContainerList.Count - 1
                If ContainerList(i).Name = Name Then ContainerList(i) = Value
            Next
        End Set
    End Property
    'Recursively retrieve the containers form a frame hierachy
    Public Overloads Sub GetContainers(ByVal Frame As AnimationFrameLayer, ByRef Result() As GeometryContainerLayer)
        ' Result is grown one slot at a time, so a caller passes Nothing to start a fresh array or
        ' an existing array to append to. Only each frame's MeshContainer is taken, not containers
        ' chained behind it through NextContainer.
        If Not Frame.MeshContainer Is Nothing Then
            If Not Result Is Nothing Then
                ' ReDim Preserve with the old Length as the new upper bound adds exactly one slot:
                ' an array of 2 becomes 3, and the container is written to index 2 below.
                ReDim Preserve Result(Result.Length)
            Else
                ReDim Result(0)
            End If
            Dim geo As GeometryContainerLayer = Frame.MeshContainer
            ' A container that names no parent frame is bound here to the frame it hangs under, by
            ' name and by reference; one that names a parent keeps whatever AnimFrameName and
            ' AnimFrameLink it already has.
            If geo.ParentFrameName = "" Then
                geo.AnimFrameName = Frame.Name
                geo.AnimFrameLink = Frame
            ElseIf geo.ParentFrameName Is Nothing Then
                geo.AnimFrameName = Frame.Name
                geo.AnimFrameLink = Frame
            End If
            Result(Result.Length - 1) = geo
        End If
        ' Siblings are visited before children, so starting at F with child A, A's sibling B and
        ' grandchild A1 under A, the order is F, A, B, A1. Recursion depth grows with both
        ' sibling-chain length and tree depth.
        If Not Frame.FrameSibling Is Nothing Then GetContainers(Frame.FrameSibling, Result)
        If Not Frame.FrameFirstChild Is Nothing Then GetContainers(Frame.FrameFirstChild, Result)
    End Sub
    'Initialize the animationeditor
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByVal Animation As AnimatedMesh)
        ' The box and sphere copied here are replaced when FromAnimatedMesh ends with
        ' ComputeBoundingBox and ComputeBoundingSphere, so the stored values come from this
        ' editor's own geometry.
        Me.BoundingBox = Animation.BoundingBox
        Me.BoundingSphere = Animation.BoundingSphere
        FromAnimatedMesh(Animation)
        Name = Animation.Name
    End Sub
    Public Overloads Sub FromAnimatedMesh(ByVal Animation As AnimatedMesh)
        ' The base conversion runs before any frame lookups below, which search this editor's Root
        ' for the source containers' frame names.
        MyBase.FromAnimatedMesh(Animation)
        Dim containers() As GeometryContainerLayer = Nothing
        ' Containers are gathered from the source mesh's own hierarchy; each is then matched to a
        ' frame in this editor's Root by its AnimFrameName.
        Animation.GetContainers(Animation.rootframe, containers)
        Name = Animation.Name
        If Not containers Is Nothing Then
            For i As Integer = 0 To containers.Length - 1
                'Seperate animationlayer containers from static containers
                Dim animframe As AnimationFrameLayer = Root.Find(containers(i).AnimFrameName)
                ' A container whose frame is found joins ContainerList; an unnamed one takes that
                ' frame's name, so later lookups by name have something to match.
                If Not animframe Is Nothing Then
                    ContainerList.Add(containers(i))
                    If ContainerList(ContainerList.Count - 1).Name = "" Then ContainerList(ContainerList.Count - 1).Name = animframe.Name
                    ' When the frame already holds a different container, the new one is appended
                    ' at the end of that container's NextContainer chain, so one frame can carry
                    ' several containers, all of which RecursiveTransformVertices, SetupForSave
                    ' and RestoreFromSave walk.
                    If Not animframe.MeshContainer Is Nothing AndAlso Not animframe.MeshContainer Is ContainerList(ContainerList.Count - 1) Then
                        Dim linkedgeo As GeometryContainerLayer = animframe.MeshContainer
                        While Not linkedgeo.NextContainer Is Nothing
                            linkedgeo = linkedgeo.NextContainer
                        End While
                        linkedgeo.NextContainer = ContainerList(ContainerList.Count - 1)
                    Else
                        ' A frame without a container takes this one directly; the frame that already
                        ' holds it keeps it as it is.
                        animframe.MeshContainer = ContainerList(ContainerList.Count - 1)
                    End If
                Else
                    ' Unnamed static containers are named from their position in the gathered
                    ' array, so the third one gathered becomes "Static 2".
                    If containers(i).Name = "" Then containers(i).Name = "Static " & i.ToString
                    StaticMeshes.Add(containers(i))
                End If
            Next
        End If
        ' World is taken from the source before the bounds are computed; ComputeBoundingSphere
        ' recomputes the box itself, so the box is measured twice here.
        World = Animation.World
        ComputeBoundingBox()
        ComputeBoundingSphere()
    End Sub
    'Adds a geometry.
    Public Function AddGeometry(ByVal Geometry As GeometryContainerLayer, ByVal FrameName As String) As Boolean
        ' An empty FrameName attaches to Root; a name Root.Find cannot resolve returns False with
        ' nothing added. On success the container goes to the end of ContainerList, so its index
        ' there is the old count, and the same object is handed to the frame's
        ' AddGeometryContainer.
        Dim targetframe As AnimationFrameLayer
        If FrameName = "" Then
            targetframe = Root
        Else
            targetframe = Root.Find(FrameName)
        End If
        If targetframe Is Nothing Then Return False
        ' ContainerList is Nothing after Dispose; recreating it here lets geometry be added again
        ' afterwards.
        If Me.ContainerList Is Nothing Then Me.ContainerList = New List(Of GeometryContainerLayer)
        Me.ContainerList.Add(Geometry)
        targetframe.AddGeometryContainer(Me.ContainerList(Me.ContainerList.Count - 1))
        Return True
    End Function
    ''' <summary>
    ''' One record per bone: ID is the bone index in the SkinInformation, and Vertices and Weights
    ''' are parallel lists where position k of each describes one vertex. Because the lists are
    ''' reference types, a copy of the structure taken from MeshModifications still adds to the same
    ''' lists.
    ''' </summary>
    Private Structure BoneInfluences
        Dim ID As Integer
        Dim BoneName As String
        Dim Vertices As List(Of Integer)
        Dim Weights As List(Of Single)
    End Structure
    ''' <summary>
    ''' Names bones in visiting order through the ByRef BoneID counter: the start frame gets the
    ''' current id, then its subtree is walked siblings-before-children, while IsFirst keeps the
    ''' start frame's own siblings out. For a start frame F with children A and B and grandchild A1
    ''' under A, the ids are F 0, A 1, B 2, A1 3.
    ''' </summary>
    Private Shared Sub RecursiveSetSkinFrameNamesFromLayer(ByVal Frame As Microsoft.DirectX.Direct3D.Frame, ByRef SkinInfo As SkinInformation, ByRef BoneID As Integer, Optional ByVal IsFirst As Boolean = True)
        Try
            ' If SetBoneName throws, a message box appears, BoneID is not advanced and the walk
            ' goes on with the remaining frames.
            SkinInfo.SetBoneName(BoneID, Frame.Name)
            BoneID += 1
        Catch ex As Exception
            MsgBox("Incorrect number of bones when setting frame.name into skinInfo.boneName.")
        End Try
        If IsFirst = False Then
            If Not Frame.FrameSibling Is Nothing Then
                RecursiveSetSkinFrameNamesFromLayer(Frame.FrameSibling, SkinInfo, BoneID, False)
            End If
        End If
        If Not Frame.FrameFirstChild Is Nothing Then
            RecursiveSetSkinFrameNamesFromLayer(Frame.FrameFirstChild, SkinInfo, BoneID, False)
        End If
    End Sub
    'This is a funcitonal but dumb way to map bones when converting from rigid to character animatio
    Public Sub MapBonesCloserInHierarchy(ByVal Frame As AnimationFrameLayer, Optional ByVal MaxInfluence As Integer = 4)
        ' Frame must hold a MeshContainer with an original mesh. The skin is sized for
        ' NumberOfChilds + 1 bones, the extra one being Frame itself, which takes id 0 in the
        ' naming walk below.
        Dim NumberOfBones As Integer = Frame.NumberOfChilds + 1
        Dim geocontainer As GeometryContainerLayer = Frame.MeshContainer
        ' PositionNormal appears twice in the format, which ORs to PositionNormal with Texture1;
        ' the Declaration set next is taken from the original mesh so the skin describes its
        ' actual vertex layout.
        geocontainer.SkinInformation = New SkinInformation(geocontainer.GetOriginalMesh.NumberVertices, VertexFormats.PositionNormal _
                                                        Or VertexFormats.Texture1 Or VertexFormats.PositionNormal, _
                                                        NumberOfBones)
        geocontainer.SkinInformation.Declaration = geocontainer.GetOriginalMesh.Declaration
        ' NumberOfBones is reused as the ByRef counter for the naming walk and starts again at 0;
        ' after the walk it holds how many names were set.
        NumberOfBones = 0
        RecursiveSetSkinFrameNamesFromLayer(Frame, geocontainer.SkinInformation, NumberOfBones, True)

        'build a pose array ( Arrays match, if "Dim poses(1) As PoseMatrixRef" poses(0) = Root, poses(1) = frame 1
        Dim ChildBones As New List(Of AnimationFrameLayer)
        ' poses and OffsetMatrices are indexed by bone id. ChildBones gets an entry only when
        ' Root.Find resolves the name, so it lines up with bone ids only while every name
        ' resolves; an unresolved id leaves its pose and offset at their default, all-zero values.
        Dim poses() As PoseMatrixRef
        ReDim poses(geocontainer.SkinInformation.NumberBones - 1)
        Dim OffsetMatrices() As Microsoft.DirectX.Matrix
        ReDim OffsetMatrices(geocontainer.SkinInformation.NumberBones - 1)
        For i As Integer = 0 To geocontainer.SkinInformation.NumberBones - 1
            Dim BoneName As String = geocontainer.SkinInformation.GetBoneName(i)
            ChildBones.Add(Root.Find(BoneName))
            If ChildBones(ChildBones.Count - 1) Is Nothing Then
                ChildBones.RemoveAt(ChildBones.Count - 1)
            Else
                poses(i).Matrix = ChildBones(ChildBones.Count - 1).combined
                poses(i).Name = ChildBones(ChildBones.Count - 1).Name
                poses(i).Parent = ChildBones(ChildBones.Count - 1).ParentName
                ' The offset takes the mesh's own vertices (in the space of Frame, the bone that
                ' holds it) into the bone's space: Frame's combined matrix times the inverse of the
                ' bone's bind-pose combined matrix. Offset times Combined is then Frame's combined
                ' matrix in the bind pose, so the skin stays where the mesh was until a bone moves.
                OffsetMatrices(i) = Matrix.Multiply(Frame.combined, Matrix.Invert(poses(i).Matrix))
                geocontainer.SkinInformation.SetBoneOffsetMatrix(i, OffsetMatrices(i))
            End If
        Next
        ' The container receives the offsets and the bone frames it combines when skinning; both
        ' arrays follow the bone order set above.
        geocontainer.SetOffsetMatrices(OffsetMatrices)
        geocontainer.Frames = ChildBones.ToArray
        'Lock values
        Dim newmesh As Microsoft.DirectX.Direct3D.Mesh = geocontainer.GetOriginalMesh.Clone(MeshFlags.IbSystemMem Or MeshFlags.VbManaged Or MeshFlags.Use32Bit, VertexFormats.Position Or VertexFormats.Diffuse, StrongInternals.CoreReference.DeviceVar)
        Dim lockedptr As CustomVertex.PositionColored() = newmesh.LockVertexBuffer(GetType(CustomVertex.PositionColored), LockFlags.None, newmesh.NumberVertices)
        'Initially set the mesh location values to the location of the first bone.
        For vertexc As Integer = 0 To lockedptr.Length - 1
            ' Moving every vertex by Frame's combined matrix puts the vertices in the same space
            ' as the bone positions taken from combined matrices, so the distances and rays below
            ' compare like with like.
            lockedptr(vertexc).Position = Microsoft.DirectX.Vector3.TransformCoordinate(lockedptr(vertexc).Position, Frame.combined)
        Next
        ' One empty record per bone, in bone-id order, so a record's ID matches both its position
        ' here and its bone index in the skin.
        Dim MeshModifications As New List(Of BoneInfluences)
        For i As Integer = 0 To geocontainer.SkinInformation.NumberBones - 1
            Dim BoneInfluence As New BoneInfluences
            BoneInfluence.BoneName = geocontainer.SkinInformation.GetBoneName(i)
            BoneInfluence.ID = i
            BoneInfluence.Vertices = New List(Of Integer)
            BoneInfluence.Weights = New List(Of Single)
            MeshModifications.Add(BoneInfluence)
        Next
        ' Three indices per face: face k uses faceptr(3k) to faceptr(3k+2). Both buffers are
        ' unlocked straight away; the loop below reads only lockedptr and faceptr.
        Dim faceptr() As Integer = newmesh.LockIndexBuffer(GetType(Integer), LockFlags.ReadOnly, newmesh.NumberFaces * 3)
        newmesh.UnlockVertexBuffer()
        newmesh.UnlockIndexBuffer()

        'Find the closest bone (to the center of the face)
        For bone As Integer = 0 To newmesh.NumberFaces - 1
            Dim face() As Integer = {faceptr(bone * 3), faceptr(bone * 3 + 1), faceptr(bone * 3 + 2)}
            Dim center As Vector3 = (CType(lockedptr(face(0)).Position, Vector3) + CType(lockedptr(face(1)).Position, Vector3) + _
                                     CType(lockedptr(face(2)).Position, Vector3)) / 3.0F
            'Calculate closest positions
            Dim ClosestBone As Integer = -1
            ' -1 marks a slot as unfilled; BoneClosestDist is only meaningful once ClosestBone has
            ' been set, and each later slot can be filled only after the one before it.
            Dim ClosestBoneFirstChild As Integer = -1
            Dim ClosestBoneSecondChild As Integer = -1
            Dim ClosestBoneForthChild As Integer = -1
            Dim infos() As IntersectInformation = Nothing
            Dim BoneClosestDist As Single
            For i As Integer = 0 To poses.Length - 1
                Dim poseposition As New Vector3(0, 0, 0)
                ' Transforming the origin by a bone's combined matrix gives that bone's position
                ' in the space the vertices were moved to above.
                poseposition.TransformCoordinate(poses(i).Matrix)
                infos = Nothing
                ' Frame's own bone is a candidate by distance alone. Any other bone counts only
                ' when Intersect, cast from its pose position toward center, reports this face as
                ' its first hit.
                If poses(i).Name <> Frame.Name Then
                    ' A bone whose ray misses the mesh, returns no hits, or first hits another
                    ' face is passed over for this face.
                    If newmesh.Intersect(CType(poseposition, Microsoft.DirectX.Vector3), CType(center - poseposition, Microsoft.DirectX.Vector3), infos) Then
                        If infos Is Nothing Then Continue For
                        If infos.Length <> 0 Then
                            If infos(0).FaceIndex = bone Then
                                Dim distance As Single = MathAide.Distance(poses(i).Matrix.Position, center)
                                If ClosestBone = -1 Then
                                    ClosestBone = i
                                    BoneClosestDist = distance
                                ElseIf distance < BoneClosestDist Then
                                    ClosestBone = i
                                    BoneClosestDist = distance
                                End If
                            End If
                        End If
                    End If
                Else
                    Dim distance As Single = MathAide.Distance(poses(i).Matrix.Position, center)
                    If ClosestBone = -1 Then
                        ClosestBone = i
                        BoneClosestDist = distance
                    ElseIf distance < BoneClosestDist Then
                        ClosestBone = i
                        BoneClosestDist = distance
                    End If
                End If
            Next
            'Calculate the second and third closes bones
            If ClosestBone <> -1 Then
                ' With MaxInfluence 1 only the closest bone is used and every vertex gets weight
                ' 1. Otherwise each extra influence is the first bone, in bone-id order, that is a
                ' child of the previous one, so the influences run down a single branch from the
                ' closest bone.
                If MaxInfluence > 1 Then
                    Dim parent As AnimationFrameLayer = Root.Find(poses(ClosestBone).Name)
                    ' A closest bone with no children ends the chain here, and its vertices keep
                    ' weight 1.
                    If Not parent.FrameFirstChild Is Nothing Then
                        For i As Integer = 0 To poses.Length - 1
                            If parent.IsChild(poses(i).Name) Then
                                ClosestBoneFirstChild = i
                                Exit For
                            End If
                        Next
                    End If
                    If MaxInfluence > 2 Then
                        If ClosestBoneFirstChild > -1 Then
                            parent = Root.Find(poses(ClosestBoneFirstChild).Name)
                            If Not parent.FrameFirstChild Is Nothing Then
                                For i As Integer = 0 To poses.Length - 1
                                    If parent.IsChild(poses(i).Name) Then
                                        ClosestBoneSecondChild = i
                                        Exit For
                                    End If
                                Next
                            End If
                        End If
                        If MaxInfluence > 3 Then
                            If ClosestBoneSecondChild > -1 Then
                                parent = Root.Find(poses(ClosestBoneSecondChild).Name)
                                If Not parent.FrameFirstChild Is Nothing Then
                                    For i As Integer = 0 To poses.Length - 1
                                        If parent.IsChild(poses(i).Name) Then
                                            ClosestBoneForthChild = i
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
                For j As Integer = 0 To 2
                    'Check if the vertex already has a bone influence
                    Dim AlreadyInfluenced As Boolean = False ' If he/she/it already has influences, don't alter
                    ' A vertex shared by several faces is weighted only by the first face, in face
                    ' order, that reaches it; later faces skip it, even if a different bone is
                    ' closest to them.
                    For i As Integer = 0 To MeshModifications.Count - 1
                        Dim influence As BoneInfluences = MeshModifications(i)
                        If influence.Vertices.Contains(face(j)) Then
                            AlreadyInfluenced = True
                            Exit For
                        End If
                    Next
                    If AlreadyInfluenced Then Continue For
                    'Calculate weights 
                    Dim Weight1 As Single = 1
                    Dim Weight2 As Single = 0
                    Dim Weight3 As Single = 0
                    Dim Weight4 As Single = 0
                    ' Squared distances from each bone position to this vertex drive the weights,
                    ' so a bone twice as far ends up with a quarter of the weight in the two-bone
                    ' case.
                    Dim distance1 As Single = (MathAide.Distance(poses(ClosestBone).Matrix.Position, lockedptr(face(j)).Position) ^ 2)
                    Dim distance2 As Single = 0
                    Dim distance3 As Single = 0
                    Dim distance4 As Single = 0
                    If MaxInfluence > 1 Then
                        If ClosestBoneFirstChild > -1 Then
                            distance2 = (MathAide.Distance(poses(ClosestBoneFirstChild).Matrix.Position, lockedptr(face(j)).Position) ^ 2)
                            ' Each bone takes the other's squared distance over the sum, so the
                            ' nearer one weighs more and the two add to 1. With squared distances
                            ' 1 and 4, Weight1 = 4/5 = 0.8 and Weight2 = 1/5 = 0.2.
                            Weight1 = distance2 / (distance1 + distance2)
                            Weight2 = distance1 / (distance1 + distance2)
                        End If
                        If MaxInfluence > 2 Then
                            If ClosestBoneSecondChild > -1 Then
                                distance3 = (MathAide.Distance(poses(ClosestBoneSecondChild).Matrix.Position, lockedptr(face(j)).Position) ^ 2)
                                ' With a third bone, Weight1 keeps its two-bone value while
                                ' Weight2 and Weight3 are recomputed over the three-way sum, then
                                ' all three are scaled to add to 1. Continuing with a third
                                ' squared distance of 9: Weight3 = 4/14, Weight2 = 9/14, the sum
                                ' is about 1.729, and the normalised weights are about 0.463,
                                ' 0.372 and 0.165.
                                Weight3 = distance2 / (distance1 + distance2 + distance3)
                                Weight2 = distance3 / (distance1 + distance2 + distance3)
                                'translate weights (at least one bone should be acting on it)
                                Dim weightsum As Single = Weight1 + Weight2 + Weight3
                                Weight1 = Weight1 / weightsum
                                Weight2 = Weight2 / weightsum
                                Weight3 = Weight3 / weightsum
                            End If
                            If MaxInfluence > 3 Then
                                If ClosestBoneForthChild > -1 Then
                                    distance4 = (MathAide.Distance(poses(ClosestBoneForthChild).Matrix.Position, lockedptr(face(j)).Position) ^ 2)
                                    ' The fourth step reassigns Weight3 and Weight4 over the
                                    ' four-way sum, scales the first three by the total of all
                                    ' four and gives Weight4 the remainder, so the four add to 1
                                    ' by construction. With a fourth squared distance of 16, the
                                    ' results are about 0.277, 0.223, 0.320 and 0.180.
                                    Weight3 = distance4 / (distance1 + distance2 + distance3 + distance4)
                                    Weight4 = distance3 / (distance1 + distance2 + distance3 + distance4)
                                    'translate weights (at least one bone should be acting on it)
                                    Dim weightsum As Single = Weight1 + Weight2 + Weight3 + Weight4
                                    Weight1 = Weight1 / weightsum
                                    Weight2 = Weight2 / weightsum
                                    Weight3 = Weight3 / weightsum
                                    Weight4 = 1.0F - Weight1 - Weight2 - Weight3
                                End If
                            End If
                        End If
                    End If
                    'Set to mesh modifications
                    For i As Integer = 0 To MeshModifications.Count - 1
                        ' Each bone record gets this vertex with the weight of the slot it fills;
                        ' Vertices and Weights are appended together so they stay parallel, and
                        ' the Contains test keeps one entry per vertex per bone.
                        Dim BoneInfluence As BoneInfluences = MeshModifications(i)
                        If BoneInfluence.BoneName = poses(ClosestBone).Name Then
                            If Not MeshModifications(i).Vertices.Contains(face(j)) Then
                                MeshModifications(i).Vertices.Add(face(j))
                                MeshModifications(i).Weights.Add(Weight1)
                            End If
                        End If
                        If ClosestBoneFirstChild > -1 Then
                            If BoneInfluence.BoneName = poses(ClosestBoneFirstChild).Name Then
                                If Not MeshModifications(i).Vertices.Contains(face(j)) Then
                                    MeshModifications(i).Vertices.Add(face(j))
                                    MeshModifications(i).Weights.Add(Weight2)
                                End If
                            End If
                        End If
                        If ClosestBoneSecondChild > -1 Then
                            If BoneInfluence.BoneName = poses(ClosestBoneSecondChild).Name Then
                                If Not MeshModifications(i).Vertices.Contains(face(j)) Then
                                    MeshModifications(i).Vertices.Add(face(j))
                                    MeshModifications(i).Weights.Add(Weight3)
                                End If
                            End If
                        End If
                        If ClosestBoneForthChild > -1 Then
                            If BoneInfluence.BoneName = poses(ClosestBoneForthChild).Name Then
                                If Not MeshModifications(i).Vertices.Contains(face(j)) Then
                                    MeshModifications(i).Vertices.Add(face(j))
                                    MeshModifications(i).Weights.Add(Weight4)
                                End If
                            End If
                        End If

                    Next
                Next
            End If
        Next
        ' The throwaway copy is released once every face has been visited; only the collected
        ' influences are needed from here on.
        newmesh.Dispose()
        'set weights to mesh
        For i As Integer = 0 To MeshModifications.Count - 1
            ' Every bone is written, including ones that received no vertices, which pass a count
            ' of 0 with empty arrays.
            geocontainer.SkinInformation.SetBoneInfluence(MeshModifications(i).ID, _
                                                       MeshModifications(i).Vertices.Count, _
                                                       MeshModifications(i).Vertices.ToArray, _
                                                       MeshModifications(i).Weights.ToArray)
        Next
        ' The container's skinned mesh is built only after all influences are set, so it reflects
        ' the complete weighting.
        GeometryContainerLayer.GenerateSkinnedMesh(geocontainer)
    End Sub
    ''' <summary>
    ''' Same setup as MapBonesCloserInHierarchy, but after the closest bone is picked the other
    ''' influences are simply the next nearest bones to the face centre, whatever their place in the
    ''' hierarchy.
    ''' </summary>
    Public Sub MapBoneCloserInDistance(ByVal Frame As AnimationFrameLayer, Optional ByVal MaxInfluence As Integer = 4)
        Dim NumberOfBones As Integer = Frame.NumberOfChilds + 1
        Dim geocontainer As GeometryContainerLayer = Frame.MeshContainer
        geocontainer.SkinInformation = New SkinInformation(geocontainer.GetOriginalMesh.NumberVertices, VertexFormats.PositionNormal _
                                                        Or VertexFormats.Texture1 Or VertexFormats.PositionNormal, _
                                                        NumberOfBones)
        geocontainer.SkinInformation.Declaration = geocontainer.GetOriginalMesh.Declaration
        NumberOfBones = 0
        RecursiveSetSkinFrameNamesFromLayer(Frame, geocontainer.SkinInformation, NumberOfBones, True)

        'build a pose array ( Arrays match, if "Dim poses(1) As PoseMatrixRef" poses(0) = Root, poses(1) = frame 1
        Dim ChildBones As New List(Of AnimationFrameLayer)
        Dim poses() As PoseMatrixRef
        ' i is shared by several loops below and reset to 0 before each; inside the face loop it
        ' is the face index compared with the FaceIndex that Intersect reports.
        Dim i As Integer = 0
        ReDim poses(geocontainer.SkinInformation.NumberBones - 1)
        Dim OffsetMatrices() As Microsoft.DirectX.Matrix
        ReDim OffsetMatrices(geocontainer.SkinInformation.NumberBones - 1)
        For i = 0 To geocontainer.SkinInformation.NumberBones - 1
            ChildBones.Add(Root.Find(geocontainer.SkinInformation.GetBoneName(i)))
            If ChildBones(ChildBones.Count - 1) Is Nothing Then
                ChildBones.RemoveAt(ChildBones.Count - 1)
            Else
                poses(i).Matrix = ChildBones(ChildBones.Count - 1).combined
                poses(i).Name = ChildBones(ChildBones.Count - 1).Name
                poses(i).Parent = ChildBones(ChildBones.Count - 1).ParentName
                OffsetMatrices(i) = Microsoft.DirectX.Matrix.Multiply(Frame.combined, Microsoft.DirectX.Matrix.Invert(poses(i).Matrix))
                geocontainer.SkinInformation.SetBoneOffsetMatrix(i, OffsetMatrices(i))
            End If
        Next
        geocontainer.SetOffsetMatrices(OffsetMatrices)
        geocontainer.Frames = ChildBones.ToArray
        'Lock values
        Dim newmesh As Microsoft.DirectX.Direct3D.Mesh = geocontainer.GetOriginalMesh.Clone(MeshFlags.IbSystemMem Or MeshFlags.VbManaged Or MeshFlags.Use32Bit, VertexFormats.Position Or VertexFormats.Diffuse, StrongInternals.CoreReference.DeviceVar)
        Dim lockedptr As CustomVertex.PositionColored() = newmesh.LockVertexBuffer(GetType(CustomVertex.PositionColored), LockFlags.None, newmesh.NumberVertices)
        'Initially set the mesh location values to the location of the first bone.
        i = 0
        While (i < lockedptr.Length)
            lockedptr(i).Position = Microsoft.DirectX.Vector3.TransformCoordinate(lockedptr(i).Position, Frame.combined)
            i += 1
        End While
        Dim MeshModifications As New List(Of BoneInfluences)
        i = 0
        While (i < geocontainer.SkinInformation.NumberBones)
            Dim BoneInfluence As New BoneInfluences
            BoneInfluence.BoneName = geocontainer.SkinInformation.GetBoneName(i)
            BoneInfluence.ID = i
            BoneInfluence.Vertices = New List(Of Integer)
            BoneInfluence.Weights = New List(Of Single)

            MeshModifications.Add(BoneInfluence)
            i += 1
        End While


        Dim faceptr() As Integer = newmesh.LockIndexBuffer(GetType(Integer), LockFlags.ReadOnly, newmesh.NumberFaces * 3)
        newmesh.UnlockVertexBuffer()
        newmesh.UnlockIndexBuffer()

        i = 0
        'Find the closest bone (to the center of the face)
        While (i < newmesh.NumberFaces)
            Dim face() As Integer = {faceptr(i * 3), faceptr(i * 3 + 1), faceptr(i * 3 + 2)}
            Dim center As Vector3 = (CType(lockedptr(face(0)).Position, Vector3) + CType(lockedptr(face(1)).Position, Vector3) + _
            CType(lockedptr(face(2)).Position, Vector3)) / 3.0F
            'Calculate closest positions
            Dim ClosestBone As Integer = -1
            Dim ClosestBoneFirstChild As Integer = -1
            Dim ClosestBoneSecondChild As Integer = -1
            Dim ClosestBoneForthChild As Integer = -1
            Dim infos() As IntersectInformation = Nothing
            Dim BoneClosestDist As Single = 0
            Dim ClosestBoneFirstChildDist As Single = 0
            Dim ClosestBoneSecondChildDist As Single = 0
            Dim ClosestBoneForthChildDist As Single = 0
            Dim BIndex As Integer = 0
            While (BIndex < poses.Length)
                Dim poseposition As New Vector3(0, 0, 0)
                poseposition.TransformCoordinate(poses(BIndex).Matrix)
                infos = Nothing
                If poses(BIndex).Name <> Frame.Name Then
                    If newmesh.Intersect(CType(poseposition, Microsoft.DirectX.Vector3), CType(center, Microsoft.DirectX.Vector3), infos) Then
                        If infos Is Nothing Then
                            ' BIndex must be advanced before Continue While, because the increment
                            ' at the end of the loop body is skipped and the same bone would
                            ' otherwise be tested again forever.
                            BIndex += 1
                            Continue While
                        End If
                        If infos.Length <> 0 Then
                            If infos(0).FaceIndex = i Then
                                Dim distance As Single = MathAide.Distance(poses(BIndex).Matrix.Position, center)
                                If ClosestBone = -1 Then
                                    ClosestBone = BIndex
                                    BoneClosestDist = distance
                                ElseIf distance < BoneClosestDist Then
                                    ClosestBone = BIndex
                                    BoneClosestDist = distance
                                End If
                            End If
                        End If
                    End If
                Else
                    Dim distance As Single = MathAide.Distance(poses(BIndex).Matrix.Position, center)
                    If ClosestBone = -1 Then
                        ClosestBone = BIndex
                        BoneClosestDist = distance
                    ElseIf distance < BoneClosestDist Then
                        ClosestBone = BIndex
                        BoneClosestDist = distance
                    End If
                End If
                BIndex += 1
            End While
            'Calculate the second and third closest bones
            If ClosestBone <> -1 Then
                If MaxInfluence > 1 Then
                    Dim firstchildindex As Integer = 0
                    While (firstchildindex < poses.Length)
                        ' Scans every bone except ClosestBone for the smallest distance from the
                        ' face centre; the strict less-than keeps the lower index on ties.
                        Dim firstchilddistance As Single = MathAide.Distance(poses(firstchildindex).Matrix.Position, center)
                        If ClosestBoneFirstChild = -1 And firstchildindex <> ClosestBone Then
                            ClosestBoneFirstChild = firstchildindex
                            ClosestBoneFirstChildDist = firstchilddistance
                        ElseIf firstchilddistance < ClosestBoneFirstChildDist And firstchildindex <> ClosestBone Then
                            ClosestBoneFirstChild = firstchildindex
                            ClosestBoneFirstChildDist = firstchilddistance
                        End If
                        firstchildindex += 1
                    End While
                    If ClosestBoneFirstChild = -1 Then
                        ' Reached only when no other bone exists to pick, for example a skin with
                        ' a single bone and MaxInfluence of 2 or more; Stop then halts as a
                        ' breakpoint would.
                        Stop
                    End If
                End If
                If MaxInfluence > 2 Then
                    Dim secondChildIndex As Integer = 0
                    While (secondChildIndex < poses.Length)
                        Dim secondchilddistance As Single = MathAide.Distance(poses(secondChildIndex).Matrix.Position, center)
                        ' The third influence is the nearest bone other than ClosestBone and
                        ' ClosestBoneFirstChild; the fourth, below, also excludes the third.
                        If ClosestBoneSecondChild = -1 And secondChildIndex <> ClosestBone And secondChildIndex <> ClosestBoneFirstChild Then
                            ClosestBoneSecondChild = secondChildIndex
                            ClosestBoneSecondChildDist = secondchilddistance
                        ElseIf secondchilddistance < ClosestBoneSecondChildDist And secondChildIndex <> ClosestBone And secondChildIndex <> ClosestBoneFirstChild Then
                            ClosestBoneSecondChild = secondChildIndex
                            ClosestBoneSecondChildDist = secondchilddistance
                        End If
                        secondChildIndex += 1
                    End While
                    If ClosestBoneSecondChild = -1 Then
                        Stop
                    End If
                End If
                If MaxInfluence > 3 Then
                    Dim ThirdChildIndex As Integer = 0
                    While (ThirdChildIndex < poses.Length)
                        Dim thirdchilddistance As Single = MathAide.Distance(poses(ThirdChildIndex).Matrix.Position, center)
                        If ClosestBoneForthChild = -1 And ThirdChildIndex <> ClosestBone And ThirdChildIndex <> ClosestBoneFirstChild And ThirdChildIndex <> ClosestBoneSecondChild Then
                            ClosestBoneForthChild = ThirdChildIndex
                            ClosestBoneForthChildDist = thirdchilddistance
                        ElseIf thirdchilddistance < ClosestBoneForthChildDist And ThirdChildIndex <> ClosestBone And ThirdChildIndex <> ClosestBoneFirstChild And ThirdChildIndex <> ClosestBoneSecondChild Then
                            ClosestBoneForthChild = ThirdChildIndex
                            ClosestBoneForthChildDist = thirdchilddistance
                        End If
                        ThirdChildIndex += 1
                    End While
                    If ClosestBoneForthChild = -1 Then
                        Stop
                    End If
                End If

                For j As Integer = 0 To 2
                    'Check if the vertex already has a bone influence
                    Dim AlreadyInfluenced As Boolean = False ' If he/she/it already has influences, don't alter
                    Dim secondi As Integer = 0
                    While (secondi < MeshModifications.Count)
                        Dim influence As BoneInfluences = MeshModifications(secondi)
                        If influence.Vertices.Contains(face(j)) Then
                            AlreadyInfluenced = True
                            Exit While
                        End If
                        secondi += 1
                    End While
                    If AlreadyInfluenced Then Continue For
                    'Calculate weights 
                    Dim Weight1 As Single = 1
                    Dim Weight2 As Single = 0
                    Dim Weight3 As Single = 0
                    Dim Weight4 As Single = 0
                    Dim distance1 As Single = (MathAide.Distance(poses(ClosestBone).Matrix.Position, lockedptr(face(j)).Position) ^ 2)
                    Dim distance2 As Single = 0
                    Dim distance3 As Single = 0
                    Dim distance4 As Single = 0
                    ' The weighting matches MapBonesCloserInHierarchy step for step, so squared
                    ' distances 1 and 4 again give 0.8 and 0.2; only the choice of bones differs.
                    If MaxInfluence > 1 And ClosestBoneFirstChild > -1 Then
                        distance2 = (MathAide.Distance(poses(ClosestBoneFirstChild).Matrix.Position, lockedptr(face(j)).Position) ^ 2)
                        Weight1 = distance2 / (distance1 + distance2)
                        Weight2 = distance1 / (distance1 + distance2)
                    End If
                    If MaxInfluence > 2 And ClosestBoneSecondChild > -1 Then
                        distance3 = (MathAide.Distance(poses(ClosestBoneSecondChild).Matrix.Position, lockedptr(face(j)).Position) ^ 2)
                        Weight3 = distance2 / (distance1 + distance2 + distance3)
                        Weight2 = distance3 / (distance1 + distance2 + distance3)
                        'translate weights (at least one bone should be acting on it)
                        Dim weightsum As Single = Weight1 + Weight2 + Weight3
                        Weight1 = Weight1 / weightsum
                        Weight2 = Weight2 / weightsum
                        Weight3 = Weight3 / weightsum
                    End If
                    If MaxInfluence > 3 And ClosestBoneForthChild > -1 Then
                        distance4 = (MathAide.Distance(poses(ClosestBoneForthChild).Matrix.Position, lockedptr(face(j)).Position) ^ 2)
                        Weight3 = distance4 / (distance1 + distance2 + distance3 + distance4)
                        Weight4 = distance3 / (distance1 + distance2 + distance3 + distance4)
                        'translate weights (at least one bone should be acting on it)
                        Dim weightsum As Single = Weight1 + Weight2 + Weight3 + Weight4
                        Weight1 = Weight1 / weightsum
                        Weight2 = Weight2 / weightsum
                        Weight3 = Weight3 / weightsum
                        Weight4 = 1.0F - Weight1 - Weight2 - Weight3
                    End If
                    'Set to mesh modifications
                    Dim thirdi As Integer = 0
                    While (thirdi < MeshModifications.Count)
                        Dim BoneInfluence As BoneInfluences = MeshModifications(thirdi)
                        If BoneInfluence.BoneName = poses(ClosestBone).Name Then
                            If Not MeshModifications(thirdi).Vertices.Contains(face(j)) Then
                                MeshModifications(thirdi).Vertices.Add(face(j))
                                MeshModifications(thirdi).Weights.Add(Weight1)
                            End If
                        End If
                        If ClosestBoneFirstChild > -1 Then
                            If BoneInfluence.BoneName = poses(ClosestBoneFirstChild).Name Then
                                If Not MeshModifications(thirdi).Vertices.Contains(face(j)) Then
                                    MeshModifications(thirdi).Vertices.Add(face(j))
                                    MeshModifications(thirdi).Weights.Add(Weight2)
                                End If
                            End If
                        End If
                        If ClosestBoneSecondChild > -1 Then
                            If BoneInfluence.BoneName = poses(ClosestBoneSecondChild).Name Then
                                If Not MeshModifications(thirdi).Vertices.Contains(face(j)) Then
                                    MeshModifications(thirdi).Vertices.Add(face(j))
                                    MeshModifications(thirdi).Weights.Add(Weight3)
                                End If
                            End If
                        End If
                        If ClosestBoneForthChild > -1 Then
                            If BoneInfluence.BoneName = poses(ClosestBoneForthChild).Name Then
                                If Not MeshModifications(thirdi).Vertices.Contains(face(j)) Then
                                    MeshModifications(thirdi).Vertices.Add(face(j))
                                    MeshModifications(thirdi).Weights.Add(Weight4)
                                End If
                            End If
                        End If
                        thirdi += 1
                    End While
                Next
            End If
            i += 1
        End While

        newmesh.Dispose()
        'set weights to mesh
        i = 0
        While (i < MeshModifications.Count)
            geocontainer.SkinInformation.SetBoneInfluence( _
                                   MeshModifications(i).ID, _
                                   MeshModifications(i).Vertices.Count, _
                                   MeshModifications(i).Vertices.ToArray, _
                                   MeshModifications(i).Weights.ToArray)
            i += 1
        End While

        GeometryContainerLayer.GenerateSkinnedMesh(geocontainer)

    End Sub
    'Render the animationlayer
    Public Overloads Sub Render(ByVal Opaque As Boolean, ByVal Transparent As Boolean, Optional ByVal UseMaterials As Boolean = True)
        ' Only ContainerList is drawn, and nothing at all unless enabled1 is set. Skinned
        ' containers with a blend other than Alpha256 use the overload that takes Opaque and
        ' Transparent; every other container is drawn with its frame's combined matrix and only
        ' UseMaterials, so those two flags do not filter it, and it needs AnimFrameLink to be set.
        If enabled1 Then
            For Each meshlayer As GeometryContainerLayer In ContainerList
                ' And evaluates both sides, so Blend is read even for containers without a skin.
                If Not meshlayer.SkinInformation Is Nothing And Not meshlayer.Blend = GeometryContainerLayer.GeometryBlendModes.Alpha256 Then
                    meshlayer.Render(Opaque, Transparent, UseMaterials)
                Else
                    meshlayer.Render(meshlayer.AnimFrameLink.CombinedTransformationMatrix, UseMaterials)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Applies Transformation to every container from ChildBone down, as
    ''' RecursiveTransformVertices does.
    ''' </summary>
    Public Sub TransformVertices(ByVal Transformation As Matrix)
        RecursiveTransformVertices(ChildBone, Transformation)
    End Sub
    'Compute Normals
    Public Sub ComputeNormals()
        RecursiveComputeNormals(ChildBone)
    End Sub
    'Compute BoundingBox
    Public Sub ComputeBoundingBox()
        ' The start values let the first measured container set the extremes. If there are no
        ' containers, or every one throws, the box keeps Min at Single.MaxValue and Max at
        ' Single.MinValue.
        Dim obminx As Single = Single.MaxValue
        Dim obminy As Single = Single.MaxValue
        Dim obminZ As Single = Single.MaxValue
        Dim obmaxX As Single = Single.MinValue
        Dim obmaxY As Single = Single.MinValue
        Dim obmaxZ As Single = Single.MinValue
        ' Advancing and reversing by the same 0.01 leaves a net time change of zero; the
        ' transformation and frame matrices are then rebuilt so the combined matrices read below
        ' are current.
        AdvanceAnimationTime(0.01)
        ReverseAnimationTime(0.01)
        CalculateTransformation()
        Nimbus.AnimationLayerRoot.UpdateFrameMatrices(Me.Root, Me.Root.World)
        For j As Integer = 0 To ContainerList.Count - 1
            ' Any exception from one container is swallowed and that container is simply left out
            ' of the box.
            Try
                If Not ContainerList(j).SkinInformation Is Nothing Then
                    ' Each bone matrix is the offset times the frame's current combined matrix, so
                    ' the box follows the pose the animation is in, not the bind pose.
                    Dim bonematrices(ContainerList(j).SkinInformation.NumberBones - 1) As Microsoft.DirectX.Matrix
                    For i As Integer = 0 To ContainerList(j).SkinInformation.NumberBones - 1
                        bonematrices(i) = Microsoft.DirectX.Matrix.Multiply(ContainerList(j).GetOffsetMatrices(i), ContainerList(j).GetFrames(i).CombinedTransformationMatrix)
                    Next
                    ' Skinning is written into a clone's vertex buffer, used as both source and
                    ' destination, so the original mesh keeps its vertices.
                    Dim clonedmesh As Microsoft.DirectX.Direct3D.Mesh = ContainerList(j).GetOriginalMesh.Clone(ContainerList(j).GetOriginalMesh.Options.Value, ContainerList(j).GetOriginalMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
                    Dim vb As GraphicsStream = clonedmesh.LockVertexBuffer(LockFlags.None)
                    ' The stream is rewound before skinning and again before measuring, since each
                    ' pass moves its position.
                    vb.Position = 0
                    ContainerList(j).SkinInformation.UpdateSkinnedMesh(bonematrices, Nothing, vb, vb)
                    vb.Position = 0
                    Dim min As Microsoft.DirectX.Vector3
                    Dim max As Microsoft.DirectX.Vector3
                    Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingBox(vb, clonedmesh.NumberVertices, clonedmesh.NumberBytesPerVertex, min, max)
                    clonedmesh.UnlockVertexBuffer()
                    vb.Close()
                    vb.Dispose()
                    vb = Nothing
                    clonedmesh.Dispose()
                    clonedmesh = Nothing
                    obminx = Math.Min(obminx, min.X)
                    obminy = Math.Min(obminy, min.Y)
                    obminZ = Math.Min(obminZ, min.Z)
                    obmaxX = Math.Max(obmaxX, max.X)
                    obmaxY = Math.Max(obmaxY, max.Y)
                    obmaxZ = Math.Max(obmaxZ, max.Z)
                Else
                    ' Unskinned meshes are measured from their current vertices as stored, with no
                    ' frame transform applied.
                    Dim vb As GraphicsStream = ContainerList(j).MeshData.Mesh.LockVertexBuffer(LockFlags.None)
                    Dim min As Microsoft.DirectX.Vector3
                    Dim max As Microsoft.DirectX.Vector3
                    Microsoft.DirectX.Direct3D.Geometry.ComputeBoundingBox(vb, ContainerList(j).MeshData.Mesh.NumberVertices, ContainerList(j).MeshData.Mesh.NumberBytesPerVertex, min, max)
                    ContainerList(j).MeshData.Mesh.UnlockVertexBuffer()
                    vb.Dispose()
                    vb = Nothing
                    obminx = Math.Min(obminx, min.X)
                    obminy = Math.Min(obminy, min.Y)
                    obminZ = Math.Min(obminZ, min.Z)
                    obmaxX = Math.Max(obmaxX, max.X)
                    obmaxY = Math.Max(obmaxY, max.Y)
                    obmaxZ = Math.Max(obmaxZ, max.Z)
                End If
            Catch ex As Exception
            End Try
        Next
        ' The box is replaced, not updated, and its corners are copied into the back-up fields
        ' that CalculateTransformation scales and moves.
        BoundingBox1 = New BoundingBox
        BoundingBox1.Min = New Vector3(obminx, obminy, obminZ)
        BoundingBox1.Max = New Vector3(obmaxX, obmaxY, obmaxZ)
        BoundingBox1._MaxBack = BoundingBox1.Max
        BoundingBox1._MinBack = BoundingBox1.Min
    End Sub
    Public Sub ComputeBoundingSphere()
        ' The box is always recomputed first; the sphere is centred at its midpoint with a radius
        ' of half its diagonal, so it passes through the box corners. A box from (-1,-2,-2) to
        ' (1,2,2) gives centre (0,0,0) and radius 3.
        ComputeBoundingBox()
        boundingsphere1 = New BoundingSphere
        boundingsphere1.Center = (BoundingBox1.Max + BoundingBox1.Min) / 2.0F
        boundingsphere1.Radius = MathAide.Distance(BoundingBox1.Max, BoundingBox1.Min) / 2
    End Sub
    ''' <summary>
    ''' Only each frame's MeshContainer is handled, not containers chained behind it through
    ''' NextContainer. Validate failing with InvalidMeshException is absorbed; any other exception
    ''' leaves the walk.
    ''' </summary>
    Private Sub RecursiveComputeNormals(ByVal animframe As AnimationFrameLayer)
        Dim adjacency() As Integer
        If Not animframe.MeshContainer Is Nothing Then
            If Not animframe.MeshContainer.MeshData.Mesh Is Nothing Then
                ' Adjacency is derived from point representatives so Validate has face
                ' connectivity to check the mesh against.
                adjacency = animframe.MeshContainer.MeshData.Mesh.ConvertPointRepsToAdjacency(New Integer() {})
                Try
                    animframe.MeshContainer.MeshData.Mesh.Validate(adjacency)
                Catch ex As InvalidMeshException
                    animframe.MeshContainer.MeshData.Mesh.ComputeNormals()
                End Try
                animframe.MeshContainer.MeshData.Mesh.ComputeNormals()
            End If
        End If
        If Not animframe.FrameSibling Is Nothing Then RecursiveComputeNormals(animframe.FrameSibling)
        If Not animframe.FrameFirstChild Is Nothing Then RecursiveComputeNormals(animframe.FrameFirstChild)
    End Sub
    ''' <summary>
    ''' Unlike the normals walk, every container chained through NextContainer on a frame is
    ''' handled. Offsets are post-multiplied by the transformation, the original mesh's positions
    ''' are rewritten in place, and skinned containers have their skinned mesh rebuilt from the
    ''' changed data.
    ''' </summary>
    Private Sub RecursiveTransformVertices(ByVal animframe As AnimationFrameLayer, ByVal TransformationMatrix As Matrix)
        Dim geocontainer As GeometryContainerLayer = animframe.MeshContainer
        'If the frame has a mesh
        While Not geocontainer Is Nothing
            'Scale the offset matrices
            Dim offsetmatrices() As Microsoft.DirectX.Matrix = geocontainer.GetOffsetMatrices
            If Not offsetmatrices Is Nothing Then
                For NTransform As Integer = 0 To offsetmatrices.Length - 1
                    offsetmatrices(NTransform) = Microsoft.DirectX.Matrix.Multiply(offsetmatrices(NTransform), TransformationMatrix)
                Next
                geocontainer.SetOffsetMatrices(offsetmatrices)
            End If
            'Scale the vertices
            Dim floattype As Type = GetType(Single)
            If Not geocontainer.GetOriginalMesh Is Nothing Then
                Try
                    ' Each vertex's first 12 bytes are taken as three Single position values;
                    ' normals and other fields are left as they are.
                    Dim ptr As GraphicsStream = geocontainer.GetOriginalMesh.LockVertexBuffer(LockFlags.None)
                    For i As Integer = 0 To geocontainer.GetOriginalMesh.NumberVertices - 1
                        Dim vec3 As New Vector3(ptr.Read(floattype), ptr.Read(floattype), ptr.Read(floattype))
                        ' Stepping back 12 bytes makes the writes below overwrite the position
                        ' just read.
                        ptr.Position -= 12
                        vec3 = Vector3.TransformCoordinate(vec3, TransformationMatrix)
                        ptr.Write(vec3.X)
                        ptr.Write(vec3.Y)
                        ptr.Write(vec3.Z)
                        ' Skips the rest of the vertex to reach the next one: with a 32-byte
                        ' vertex holding position, normal and one texture coordinate, that is 20
                        ' bytes.
                        ptr.Position += geocontainer.GetOriginalMesh.NumberBytesPerVertex - 12
                    Next
                    geocontainer.GetOriginalMesh.UnlockVertexBuffer()
                Catch ex As Exception
                    ' On failure the buffer is still unlocked; vertices written before the failure
                    ' keep their new positions.
                    geocontainer.GetOriginalMesh.UnlockVertexBuffer()
                End Try

            End If

            ' Skinned containers are regenerated after their original mesh and offsets have
            ' changed.
            If Not geocontainer.SkinInformation Is Nothing Then GeometryContainerLayer.GenerateSkinnedMesh(geocontainer)
            geocontainer = geocontainer.NextContainer
        End While
        If Not animframe.FrameSibling Is Nothing Then RecursiveTransformVertices(animframe.FrameSibling, TransformationMatrix)
        If Not animframe.FrameFirstChild Is Nothing Then RecursiveTransformVertices(animframe.FrameFirstChild, TransformationMatrix)
    End Sub

    ''' <summary>
    ''' Builds a pick ray for each container by unprojecting the mouse point at depth 0 and depth 1
    ''' with the viewport, projection and view, using the parent frame's combined matrix as world,
    ''' so the ray lands in the mesh's own space and needs no further transform. The result is True
    ''' at the first mesh hit.
    ''' </summary>
    Public Function MouseIntersectsGeometry(ByVal MousePos As Vector3, ByVal core As Core) As Boolean
        Dim iview As Viewport = StrongInternals.CoreReference.Direct3DDevice.Viewport
        Dim iprojection As Microsoft.DirectX.Matrix = core.Projection
        Dim iview2 As Microsoft.DirectX.Matrix = core.View
        Dim Containers() As GeometryContainerLayer = Nothing
        Me.GetContainers(ChildBone, Containers)
        If Not Containers Is Nothing Then
            For i As Integer = 0 To Containers.Length - 1
                If Not Containers(i) Is Nothing Then
                    ' Only containers of MeshType.Mesh are tested; their ParentFrameName must
                    ' resolve under ChildBone for the combined-matrix lookup.
                    If Containers(i).MeshType = MeshType.Mesh Then
                        Dim v1 As Microsoft.DirectX.Vector3 = MousePos
                        v1.Z = 0
                        Dim ov As Microsoft.DirectX.Matrix = ChildBone.Find(Containers(i).ParentFrameName).CombinedTransformationMatrix
                        v1 = Microsoft.DirectX.Vector3.Unproject(v1, iview, iprojection, iview2, ov)
                        Dim v2 As Microsoft.DirectX.Vector3 = MousePos
                        v2.Z = 1.0F
                        v2 = Microsoft.DirectX.Vector3.Unproject(v2, iview, iprojection, iview2, ov)
                        ' Subtracting the near point from the far one turns the second point into
                        ' the ray direction Intersect expects.
                        v2 = Microsoft.DirectX.Vector3.Subtract(v2, v1)
                        Dim IsIntersecting As Boolean
                        Dim info As IntersectInformation
                        IsIntersecting = Containers(i).MeshData.Mesh.Intersect(v1, v2, info)
                        If IsIntersecting Then Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
    Public Function MouseIntersectBoundingBox(ByVal MousePos As Vector3, ByVal core As Core) As Boolean
        ' The box is recomputed first, so the test uses the current pose; the temporary geometry
        ' is disposed on both outcomes, and a Nothing ContainerList gives False.
        ComputeBoundingBox()
        If Not ContainerList Is Nothing Then
            Dim boxgeometry As Geometry = BoundingBox1.GenerateGeometryRepresentation(Color.White)
            If boxgeometry.MouseIntersectsGeometry(MousePos, core) Then
                boxgeometry.Dispose()
                boxgeometry = Nothing
                Return True
            Else
                boxgeometry.Dispose()
                boxgeometry = Nothing
            End If
        End If
        Return False
    End Function
    Public Overrides Function RemoveBone(ByVal Bone As String) As Boolean
        ' Nothing, empty and unknown names return False before anything changes.
        If Bone Is Nothing Then Return False
        If Bone = "" Then Return False
        If Root.Find(Bone) Is Nothing Then Return False
        'Check that no container are using bones or frames
        'that we're going to delete, if so. return false
        Dim Deleted As Boolean = False
        ' A bone named by any container's skin cannot be removed; the test compares names exactly.
        For i As Integer = 0 To ContainerList.Count - 1
            If ContainerList(i) Is Nothing Then Continue For
            Dim Current As GeometryContainerLayer = Container(i)
            If Not Current.SkinInformation Is Nothing Then
                For BN As Integer = 0 To Current.SkinInformation.NumberBones - 1
                    If Current.SkinInformation.GetBoneName(BN) = Bone Then Return False
                Next
            End If
            Current = Nothing
        Next
        'Get the frame that we're removing from the deleted hierarchy
        Dim DeletedFrame As AnimationFrameLayer = Root.Find(Bone)
        ' When CanDelete leaves Deleted True, False is returned before the hierarchy is changed.
        CanDelete(DeletedFrame, Deleted, True)
        If Deleted = True Then Return False
        'Delete the bone and end references to it from the animation mixers
        RecursiveUnRegisterFrames(Root, AnimationMixer)
        ' The tree is rebuilt by deep-copying Root into a fresh frame, with the bone name passed
        ' to DeepCopyBones; only then is the old Root disposed and replaced, and Refresh runs
        ' against the new one.
        Dim New1 As New AnimationFrameLayer(False)
        DeepCopyBones(New1, Nothing, Root, Bone)
        AnimationFrameLayer.Dispose(Root, True)
        Root = Nothing
        Root = New1
        Refresh()
        Return True
    End Function
    Public Sub RemoveMeshContainer(ByVal index As Integer)
        ' An index at or past the end is ignored. Removal shifts every later container down one,
        ' so indices held by callers change, and the container stays attached to its frame in the
        ' hierarchy.
        If index < ContainerList.Count Then
            ContainerList(index) = Nothing
            ContainerList.RemoveAt(index)
        End If
    End Sub
    Public Overloads Sub ToAnimatedMesh(ByRef Animation As AnimatedMesh)
        ' The base conversion runs first; name, bounds and World are then copied over, and
        ' ApplytransformationsEx runs last so it sees them.
        MyBase.ToAnimatedMesh(Animation)
        Animation.Name = Name
        Animation.BoundingBox1 = BoundingBox1
        Animation.BoundingSphere1 = BoundingSphere
        Animation.World = World
        Animation.ApplytransformationsEx()
    End Sub
    ''' <summary>
    ''' State shared by one save: RenamedSavedContainerList maps a name written with underscores
    ''' back to its original; OriginalFilePath keeps each container's materials before their texture
    ''' paths are rewritten, keyed by the name used in the file; TextureSaveError holds the first
    ''' texture write failure.
    ''' </summary>
    Dim RenamedSavedContainerList As Dictionary(Of String, String)
    Dim TextureSaveError As Exception
    Dim OriginalFilePath As Dictionary(Of String, ExtendedMaterial())
    ''' <summary>
    ''' SetupForSave changes the names, materials, skins and meshes of the live containers, and
    ''' RestoreFromSave undoes them after writing. If SaveHierarchyToFile throws, the restore still
    ''' runs before the exception passes on.
    ''' </summary>
    Public Overloads Sub SaveToFile(ByVal FilePath As String, ByVal Format As XFileFormat, Optional ByVal RelativePath As Boolean = False, Optional ByVal TexturePath As String = "", Optional ByVal CompressedTextures As Boolean = False)
        ' Fresh dictionaries per save, so names recorded by an earlier save cannot collide with
        ' this one.
        RenamedSavedContainerList = New Dictionary(Of String, String)
        OriginalFilePath = New Dictionary(Of String, ExtendedMaterial())
        TextureSaveError = Nothing
        SetupForSave(Root, TexturePath, RelativePath, CompressedTextures)
        Try
            ' Throwing inside the Try means no file is written when a texture failed, while the
            ' restore in Finally still runs.
            If Not TextureSaveError Is Nothing Then Throw TextureSaveError
            Microsoft.DirectX.Direct3D.Mesh.SaveHierarchyToFile(FilePath, Format, Root, AnimationMixer, Nothing)
        Finally
            RestoreFromSave(Root, RelativePath, TexturePath, CompressedTextures)
        End Try
        RenamedSavedContainerList.Clear()
        RenamedSavedContainerList = Nothing
    End Sub
    Private Sub SetupForSave(ByVal CurrentFrame As AnimationFrameLayer, Optional ByVal TexturePath As String = "", Optional ByVal RelativePath As Boolean = False, Optional ByVal CompressedTextures As Boolean = False)
        If Not CurrentFrame.MeshContainer Is Nothing Then
            Dim geo As GeometryContainerLayer = CurrentFrame.MeshContainer
            While Not geo Is Nothing
                ' Unnamed containers get a generated name, for example GeoemtryContainerOf_Arm for
                ' a frame named Arm. It has no spaces, so it is not recorded for renaming back and
                ' stays after the save.
                If geo.Name Is Nothing Then geo.Name = "GeoemtryContainer" & IIf(CurrentFrame.Name Is Nothing, "Unknamed", "Of_" & CurrentFrame.Name)
                If geo.Name = "" Then geo.Name = "GeoemtryContainer" & IIf(CurrentFrame.Name Is Nothing, "Unknamed", "Of_" & CurrentFrame.Name)
                ' Spaces become underscores, so "Left Hand" is written as "Left_Hand" and recorded
                ' for RestoreFromSave. Two containers that map to the same name make
                ' Dictionary.Add throw ArgumentException.
                If geo.Name.Contains(" ") Then
                    Dim newname As String = geo.Name.Replace(" ", "_")
                    RenamedSavedContainerList.Add(newname, geo.Name)
                    geo.Name = newname
                    ' With RelativePath each texture keeps only its file name; without it, a
                    ' non-empty TexturePath is prefixed to the file name, so it needs its own
                    ' trailing separator (tex\ and art\wood.png give tex\wood.png). With neither,
                    ' materials are left as they are and nothing is recorded for them.
                    If RelativePath = False Then
                        If TexturePath <> "" Then
                            OriginalFilePath.Add(newname, geo.GetMaterials)
                            Dim mats() As ExtendedMaterial = geo.GetMaterials
                            For TextureCount As Integer = 0 To geo.GetMaterials.Length - 1
                                If mats(TextureCount).TextureFilename <> "" Then mats(TextureCount).TextureFilename = TexturePath & System.IO.Path.GetFileName(mats(TextureCount).TextureFilename)
                            Next
                            geo.SetMaterialsEX(mats)
                        End If
                    Else
                        OriginalFilePath.Add(newname, geo.GetMaterials)
                        Dim mats() As ExtendedMaterial = geo.GetMaterials
                        For TextureCount As Integer = 0 To geo.GetMaterials.Length - 1
                            If mats(TextureCount).TextureFilename <> "" Then mats(TextureCount).TextureFilename = System.IO.Path.GetFileName(mats(TextureCount).TextureFilename)
                        Next
                        geo.SetMaterialsEX(mats)
                    End If
                Else
                    ' Same texture rewrite for a name that needed no change; the materials are
                    ' recorded under the unchanged name.
                    If RelativePath = False Then
                        If TexturePath <> "" Then
                            OriginalFilePath.Add(geo.Name, geo.GetMaterials)
                            Dim mats() As ExtendedMaterial = geo.GetMaterials
                            For TextureCount As Integer = 0 To geo.GetMaterials.Length - 1
                                If mats(TextureCount).TextureFilename <> "" Then mats(TextureCount).TextureFilename = TexturePath & System.IO.Path.GetFileName(mats(TextureCount).TextureFilename)
                            Next
                            geo.SetMaterialsEX(mats)
                        End If
                    Else
                        OriginalFilePath.Add(geo.Name, geo.GetMaterials)
                        Dim mats() As ExtendedMaterial = geo.GetMaterials
                        For TextureCount As Integer = 0 To geo.GetMaterials.Length - 1
                            If mats(TextureCount).TextureFilename <> "" Then mats(TextureCount).TextureFilename = System.IO.Path.GetFileName(mats(TextureCount).TextureFilename)
                        Next
                        geo.SetMaterialsEX(mats)
                    End If
                End If

                'Save all textures
                Dim mat() As ExtendedMaterial = geo.GetMaterials
                ' Every live, undisposed texture is written in TGA format to the material's
                ' possibly rewritten filename, whatever extension that name has. A failure is kept
                ' only if it is the first and its filename is not empty; failures for empty names
                ' are ignored.
                For TextureCount As Integer = 0 To mat.Length - 1
                    If Not geo.Material(TextureCount).Texture Is Nothing Then
                        If geo.Material(TextureCount).Texture.Disposed = False Then
                            Try
                                geo.Material(TextureCount).Texture.Save(mat(TextureCount).TextureFilename, ImageFileFormat.Tga, CompressedTextures, -1)
                            Catch ex As Exception
                                If TextureSaveError Is Nothing AndAlso mat(TextureCount).TextureFilename <> "" Then TextureSaveError = ex
                            End Try
                        End If
                    End If
                Next

                geo.BackUpMesh = geo.MeshData.Mesh

                ' The skin is cloned for RestoreFromSave and switched to the PositionNormal with
                ' Texture1 layout of the mesh copy made below.
                If Not geo.SkinInformation Is Nothing Then
                    geo.OriginalSkin = geo.SkinInformation.Clone()
                    geo.SkinInformation.VertexFormat = VertexFormats.PositionNormal Or VertexFormats.Texture1 Or VertexFormats.PositionNormal
                    geo.SkinInformation.Declaration = Microsoft.DirectX.Direct3D.VertexInformation.DeclaratorFromFormat(VertexFormats.PositionNormal Or VertexFormats.Texture1 Or VertexFormats.PositionNormal)
                End If
                Dim newmeshdata As New MeshData
                ' The file gets a copy of the original mesh in position, normal and one texture
                ' coordinate with 32-bit indices, sorted by attribute. If the in-place optimise
                ' throws, bow ties are cleaned with fresh adjacency and the optimise runs again; a
                ' second failure propagates.
                newmeshdata.Mesh = geo.GetOriginalMesh.Clone(MeshFlags.IbSystemMem Or MeshFlags.VbManaged Or MeshFlags.Use32Bit, VertexFormats.PositionNormal Or VertexFormats.Texture1 Or VertexFormats.PositionNormal, geo.GetOriginalMesh.Device)
                geo.SetAdjacency(newmeshdata.Mesh.ConvertPointRepsToAdjacency(New Integer() {}))
                Try
                    newmeshdata.Mesh.OptimizeInPlace(MeshFlags.OptimizeAttributeSort, geo.GetAdjacency)
                Catch ex As Exception
                    Dim newadjacency() As Integer = geo.GetAdjacency
                    newmeshdata.Mesh = Microsoft.DirectX.Direct3D.Mesh.Clean(CleanType.BowTies, newmeshdata.Mesh, geo.GetAdjacency, newadjacency)
                    geo.SetAdjacency(newadjacency)
                    newmeshdata.Mesh.OptimizeInPlace(MeshFlags.OptimizeAttributeSort, geo.GetAdjacency)
                End Try
                ' The mesh in use before the save is kept in BackUpMesh, and the optimised copy
                ' takes its place until RestoreFromSave swaps them back.
                geo.BackUpMesh = geo.MeshData.Mesh
                geo.MeshData = newmeshdata

                geo = geo.NextContainer
            End While
        End If
        ' Siblings are visited before children, the same order RestoreFromSave uses.
        If Not CurrentFrame.FrameSibling Is Nothing Then SetupForSave(CurrentFrame.FrameSibling, TexturePath, RelativePath, CompressedTextures)
        If Not CurrentFrame.FrameFirstChild Is Nothing Then SetupForSave(CurrentFrame.FrameFirstChild, TexturePath, RelativePath, CompressedTextures)

    End Sub
    Private Sub RestoreFromSave(ByVal CurrentFrame As AnimationFrameLayer, Optional ByVal RelativePath As Boolean = False, Optional ByVal TexturePath As String = "", Optional ByVal CompressedTextures As Boolean = False)
        If Not CurrentFrame.MeshContainer Is Nothing Then
            Dim geo As GeometryContainerLayer = CurrentFrame.MeshContainer
            While Not geo Is Nothing
                'Texture path/textures/ renamed containers
                If Not RenamedSavedContainerList Is Nothing Then
                    If Not RenamedSavedContainerList.Keys Is Nothing Then
                        If RenamedSavedContainerList.Keys.Count > 0 Then
                            If RenamedSavedContainerList.ContainsKey(geo.Name) Then
                                If RelativePath Or TexturePath <> "" Then geo.SetMaterialsEX(OriginalFilePath.Item(geo.Name))
                                geo.Name = RenamedSavedContainerList.Item(geo.Name)
                            Else
                                If RelativePath Or TexturePath <> "" Then geo.SetMaterialsEX(OriginalFilePath.Item(geo.Name))
                            End If
                        Else
                            If RelativePath Or TexturePath <> "" Then geo.SetMaterialsEX(OriginalFilePath.Item(geo.Name))
                        End If
                    Else
                        If RelativePath Or TexturePath <> "" Then geo.SetMaterialsEX(OriginalFilePath.Item(geo.Name))
                    End If
                Else
                    If RelativePath Or TexturePath <> "" Then geo.SetMaterialsEX(OriginalFilePath.Item(geo.Name))
                End If
                ' The write-time skin is disposed and the clone kept by SetupForSave takes its
                ' place.
                If Not geo.SkinInformation Is Nothing Then
                    geo.SkinInformation.Dispose()
                    geo.SkinInformation = geo.OriginalSkin
                End If
                Dim originalmeshdata As New MeshData
                ' The optimised copy used for writing is disposed and the mesh kept in BackUpMesh
                ' becomes current again.
                geo.MeshData.Mesh.Dispose()
                originalmeshdata.Mesh = geo.BackUpMesh
                geo.MeshData = originalmeshdata
                geo = geo.NextContainer
            End While
        End If
        If Not CurrentFrame.FrameSibling Is Nothing Then RestoreFromSave(CurrentFrame.FrameSibling, RelativePath, TexturePath, CompressedTextures)
        If Not CurrentFrame.FrameFirstChild Is Nothing Then RestoreFromSave(CurrentFrame.FrameFirstChild, RelativePath, TexturePath, CompressedTextures)

    End Sub
    Public Overloads Sub Dispose()
        ' After this, AddGeometry is the only member here that recreates ContainerList.
        ContainerList.Clear()
        ContainerList = Nothing
        MyBase.Dispose()
    End Sub
End Class
