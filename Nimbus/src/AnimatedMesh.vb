' Wraps a DirectX .x frame hierarchy, with its mesh containers, bones and animation controller, as
' a world object that can be loaded, posed, animated, picked and drawn. Each load path (Create
' from FileName1, Create(Stream), Create2) sets rootframe and controller, measures the bounding
' sphere, then rebuilds ContainerList and bone links through SetupBoneMatrices before computing
' the world matrix. During loading the nested AnimationAllocation is called back by DirectX to
' build every frame and container, adding normals, tangents, materials, textures and skinning.
' Transform setters only raise MeshGotTransform; Render folds them into rootframe.World, advances
' controller time, pushes combined matrices down the tree and draws each container. Free and
' Dispose unregister the frames from the controller and release it.
Imports System.ComponentModel
Imports Microsoft.DirectX, Microsoft.DirectX.Direct3D
Public Class AnimatedMesh
    Implements IWorldObject
    Public Event Loading As IResource.LoadingEventHandler Implements IResource.Loading
    ''' <summary>
    ''' Suffix for names given to unnamed frames by SetupBoneMatrices ("UnNamed0", "UnNamed1", ...);
    ''' it only ever increases, so a second setup pass continues the sequence.
    ''' </summary>
    Private frameunnamedcounter As Integer
    ''' <summary>
    ''' Allocator of the current load; Create from file loads only while this is Nothing and Free
    ''' clears it, so it also marks whether a hierarchy is loaded.
    ''' </summary>
    Friend alloc As AnimationAllocation
    ''' <summary>
    ''' The load methods clear Lineal when any container carries skin information, which makes this
    ''' report True.
    ''' </summary>
    <Browsable(False)> Public ReadOnly Property IsSupported() As Boolean
        Get
            Return Not Lineal
        End Get
    End Property
    ''' <summary>
    ''' The setter only swaps the field; frames built by an earlier load are not registered with the
    ''' new controller here.
    ''' </summary>
    <Browsable(False)> Public Property AnimationController() As AnimationController
        'Een controller beheerd en update de inkomende tijd
        Get
            AnimationController = controller
        End Get
        Set(ByVal Value As AnimationController)
            controller = Value
        End Set
    End Property
    ''' <summary>
    ''' Every traversal in this class (drawing, matrix updates, container collection, normals,
    ''' unregistering) starts from this frame.
    ''' </summary>
    <Browsable(False)> Public Property AnimationRootFrame() As AnimationFrameLayer
        Get
            AnimationRootFrame = rootframe
        End Get
        Set(ByVal Value As AnimationFrameLayer)
            rootframe = Value
        End Set
    End Property
    Private name1 As String
    Public Property Name() As String Implements IWorldObject.Name
        Get
            Return name1
        End Get
        Set(ByVal value As String)
            name1 = value
        End Set
    End Property
    Friend FileName1, TexturesPath1 As String
    ''' <summary>
    ''' The getter returns identity before anything is loaded. The setter is ignored without a root
    ''' frame; otherwise it also copies the value's position, rotation and scale back into the
    ''' fields without raising MeshGotTransform, so a later CalculateTransformation rebuilds World
    ''' from those components.
    ''' </summary>
    <Browsable(False)> Public Property World() As Matrix Implements IWorldObject.World
        'De gecombineerde matrix van de root frame, bevat alle transformaties, worldtransformaties
        Get
            If rootframe Is Nothing Then Return Matrix.Identity
            Return rootframe.World
        End Get
        Set(ByVal value As Matrix)
            If rootframe Is Nothing Then Exit Property
            rootframe.World = value
            With value
                xyzLoc = .Position
                xyzRot = .RotationVector
                xyzScale1 = .ScaleComponents
            End With
        End Set
    End Property

    Friend rootframe As AnimationFrameLayer
    Friend controller As AnimationController
    ''' <summary>
    ''' Created1 is set only at the end of a successful load, Enabled1 gates drawing in Render, and
    ''' Animate1 decides whether Render moves animation time.
    ''' </summary>
    Friend Created1, Enabled1, Animate1 As Boolean
    ''' <summary>
    ''' Running total of every time passed to AdvanceAnimationTime; ResetAnimationTime uses it to
    ''' find the phase within the first animation set.
    ''' </summary>
    Friend TimeElapsed As Double
    ''' <summary>
    ''' Rotation vectors hold angles with X used as pitch, Y as yaw and Z as roll. OuterRot is
    ''' applied after translation, so it swings the object around the world origin instead of its
    ''' own pivot.
    ''' </summary>
    Friend xyzLoc, xyzRot, OuterRot, xyzScale1 As Microsoft.DirectX.Vector3

    ''' <summary>
    ''' An animated mesh at unit scale, enabled; Create loads it.
    ''' </summary>
    Public Sub New()
        ' Unit scale so an untouched object draws at file size; the zero default would collapse
        ' every vertex to a point.
        xyzScale1 = New Microsoft.DirectX.Vector3(1, 1, 1)
        Enabled = True
    End Sub
    ''' <summary>
    ''' As New(), to be loaded by Create from the .x file FileName, its textures looked up under
    ''' TexturesPath first.
    ''' </summary>
    Public Sub New(ByVal FileName As String, ByVal TexturesPath As String)
        Me.New()
        ' Only the paths are stored here; nothing is read until Create runs.
        FileName1 = FileName
        TexturesPath1 = TexturesPath
    End Sub
    ''' <summary>
    ''' Dirty flag raised by every transform setter and cleared by CalculateTransformation and
    ''' ApplytransformationsEx; Render reads it through Transformed.
    ''' </summary>
    Friend MeshGotTransform As Boolean
    ''' <summary>
    ''' Its radius comes from the hierarchy at load time, while its center is overwritten with
    ''' xyzLoc each time the transform is recomputed.
    ''' </summary>
    Friend BoundingSphere1 As BoundingSphere
    <Browsable(False)> Public Property BoundingSphere() As BoundingSphere Implements IWorldObject.BoundingSphere
        Get
            Return BoundingSphere1
        End Get
        Set(ByVal Value As BoundingSphere)
            BoundingSphere1 = Value
        End Set
    End Property
    Friend BoundingBox1 As BoundingBox

    <Browsable(False)> Public Property BoundingBox() As BoundingBox Implements IWorldObject.BoundingBox
        Get
            Return BoundingBox1
        End Get
        Set(ByVal value As BoundingBox)
            BoundingBox1 = value
        End Set
    End Property
    <Browsable(False)> Public ReadOnly Property Transformed() As Boolean Implements IWorldObject.Transformed
        Get
            Return MeshGotTransform
        End Get
    End Property
    ''' <summary>
    ''' Like the other component setters, this stores one value and raises MeshGotTransform; the
    ''' world matrix is rebuilt only at the next Render or CalculateTransformation.
    ''' </summary>
    <Category("Transformation")> Public Property X() As Single Implements IWorldObject.X
        Get
            Return xyzLoc.X
        End Get
        Set(ByVal Value As Single)
            xyzLoc.X = Value
            MeshGotTransform = True
        End Set
    End Property
    <Category("Transformation")> Public Property Y() As Single Implements IWorldObject.Y
        Get
            Return xyzLoc.Y
        End Get
        Set(ByVal Value As Single)
            xyzLoc.Y = Value
            MeshGotTransform = True
        End Set
    End Property
    <Category("Transformation")> Public Property Z() As Single Implements IWorldObject.Z
        Get
            Return xyzLoc.Z
        End Get
        Set(ByVal Value As Single)
            xyzLoc.Z = Value
            MeshGotTransform = True
        End Set
    End Property
    <Browsable(False)> Public Property Position() As Nimbus.Vector3 Implements IWorldObject.Position
        Get
            Return xyzLoc
        End Get
        Set(ByVal Value As Nimbus.Vector3)
            xyzLoc = Value
            MeshGotTransform = True
        End Set
    End Property
    ''' <summary>
    ''' Angles in radians, passed to RotationYawPitchRoll; RX is the pitch, RY the yaw and RZ the
    ''' roll.
    ''' </summary>
    <Category("Transformation")> Public Property RX() As Single
        Get
            Return xyzRot.X
        End Get
        Set(ByVal Value As Single)
            xyzRot.X = Value
            MeshGotTransform = True
        End Set
    End Property
    <Category("Transformation")> Public Property RY() As Single
        Get
            Return xyzRot.Y
        End Get
        Set(ByVal Value As Single)
            xyzRot.Y = Value
            MeshGotTransform = True
        End Set
    End Property
    <Category("Transformation")> Public Property RZ() As Single
        Get
            Return xyzRot.Z
        End Get
        Set(ByVal Value As Single)
            xyzRot.Z = Value
            MeshGotTransform = True
        End Set
    End Property
    Public Property Rotation() As Nimbus.Vector3 Implements IWorldObject.Rotation
        Get
            Return xyzRot
        End Get
        Set(ByVal Value As Nimbus.Vector3)
            xyzRot = Value
            MeshGotTransform = True
        End Set
    End Property
    ''' <summary>
    ''' Scale factors multiply each axis after the pivoted rotation, so 2 doubles the size and 0
    ''' flattens the object along that axis.
    ''' </summary>
    Property SX() As Single Implements IWorldObject.SX
        Get
            Return xyzScale1.X
        End Get
        Set(ByVal Value As Single)
            xyzScale1.X = Value
            MeshGotTransform = True
        End Set
    End Property
    Property SY() As Single Implements IWorldObject.SY
        Get
            Return xyzScale1.Y
        End Get
        Set(ByVal Value As Single)
            xyzScale1.Y = Value
            MeshGotTransform = True
        End Set
    End Property
    <Category("Transformation")> Public Property SZ() As Single Implements IWorldObject.SZ
        Get
            Return xyzScale1.Z
        End Get
        Set(ByVal Value As Single)
            xyzScale1.Z = Value
            MeshGotTransform = True
        End Set
    End Property
    Public Property Scale() As Nimbus.Vector3 Implements IWorldObject.Scale
        Get
            Return xyzScale1
        End Get
        Set(ByVal Value As Nimbus.Vector3)
            xyzScale1 = Value
            MeshGotTransform = True
        End Set
    End Property

    ''' <summary>
    ''' When False, Render still calls AdvanceAnimationTime with zero but leaves the frames'
    ''' combined matrices as they were.
    ''' </summary>
    <Category("Behavior")> Public Property Animate() As Boolean
        Get
            Return Animate1
        End Get
        Set(ByVal Value As Boolean)
            Animate1 = Value
        End Set
    End Property
    <Browsable(False)> Public ReadOnly Property Created() As Boolean Implements IResource.Created
        Get
            Return Created1
        End Get
    End Property
    <Category("Behavior")> Public Property Enabled() As Boolean Implements IResource.Enabled
        Get
            Return Enabled1
        End Get
        Set(ByVal Value As Boolean)
            Enabled1 = Value
        End Set
    End Property
    ''' <summary>
    ''' Flat list of the first mesh container of each frame that has one, in the order
    ''' SetupBoneMatrices visits frames; Nothing before a load and rebuilt by each load.
    ''' </summary>
    Private ContainerList() As GeometryContainerLayer
    ''' <summary>
    ''' Numbers the materials of all containers as one list. Index 0 goes straight to container 0;
    ''' otherwise running material counts are summed until one exceeds Index. An index past the
    ''' total gives Nothing, and the setter then does nothing.
    ''' </summary>
    <Browsable(False)> _
    Default Public Property Material(ByVal Index As Integer) As Material
        Get
            'Als de containers 1 lang is, dan hebben we slechts een container
            If Index = 0 Then
                Return ContainerList(0).Material(Index)
            End If
            Dim containerid As Integer
            Dim acchelper As Integer
            For containerid = 0 To ContainerList.Length - 1
                acchelper += ContainerList(containerid).NumberOfMaterials
                If Index < acchelper Then
                    ' Index - acchelper + count subtracts the materials of earlier containers:
                    ' with counts 3 and 2, Index 4 reaches total 5 at container 1 and maps to 4 -
                    ' 5 + 2 = 1.
                    Return ContainerList(containerid).Material(Index - acchelper + ContainerList(containerid).NumberOfMaterials)
                End If
            Next
            'Materials bestaan niet.
            Return Nothing
        End Get
        Set(ByVal value As Material)
            Dim containerid, Acchelper As Integer
            If Index = 0 Then
                ContainerList(0).Material(Index) = value
                Exit Property
            End If
            For containerid = 0 To ContainerList.Length - 1
                Acchelper += ContainerList(containerid).NumberOfMaterials
                If Index < Acchelper Then
                    ContainerList(containerid).Material(Index - Acchelper + ContainerList(containerid).NumberOfMaterials) = value
                    Exit Property
                End If
            Next
        End Set
    End Property

    ''' <summary>
    ''' Addresses a material directly by container and local index; the getter returns Nothing for
    ''' negative or out-of-range indices, and the setter ignores a ContainerID past the last
    ''' container.
    ''' </summary>
    <Browsable(False)> _
    Default Public Property Material(ByVal ContainerID As Integer, ByVal MaterialID As Integer) As Material
        Get
            If ContainerID < 0 Or MaterialID < 0 Then Return Nothing
            If ContainerID > ContainerList.Length - 1 Then Return Nothing
            If MaterialID >= ContainerList(ContainerID).NumberOfMaterials Then Return Nothing
            Return ContainerList(ContainerID).Material(MaterialID)
        End Get
        Set(ByVal value As Material)
            If ContainerID > ContainerList.Length - 1 Then Exit Property
            If MaterialID > ContainerList(ContainerID).NumberOfMaterials Then Exit Property
            ContainerList(ContainerID).Material(MaterialID) = value
        End Set
    End Property

    ''' <summary>
    ''' Bounds-checked access to ContainerList: out-of-range reads give Nothing and out-of-range
    ''' writes are ignored.
    ''' </summary>
    Public Property Container(ByVal ContainerID As Integer) As GeometryContainerLayer
        Get
            If ContainerID < 0 Then Return Nothing
            If ContainerID > ContainerList.Length - 1 Then Return Nothing
            Return ContainerList(ContainerID)
        End Get
        Set(ByVal value As GeometryContainerLayer)
            If ContainerID > ContainerList.Length - 1 Or ContainerID < 0 Then Exit Property
            ContainerList(ContainerID) = value
        End Set
    End Property
    ''' <summary>
    ''' Appends each frame's first mesh container to Result, visiting a frame, then its whole
    ''' sibling chain, then its first child. Passing Nothing starts a fresh list; passing an array
    ''' extends it, and Result stays Nothing when no frame has a mesh.
    ''' </summary>
    Public Sub GetContainers(ByVal Frame As AnimationFrameLayer, ByRef Result() As GeometryContainerLayer)
        If Frame.MeshContainer IsNot Nothing Then
            If Result IsNot Nothing Then
                ' ReDim Preserve to Result.Length adds one slot, e.g. a length-2 array grows to 3
                ' and the new container lands at index 2.
                ReDim Preserve Result(0 To Result.Length)
            Else
                ReDim Result(0 To 0)
            End If
            Result(Result.Length - 1) = Frame.MeshContainer
            ' Only a container whose frame name is unset is given this frame's name and a link to
            ' it, so a container already linked keeps its link.
            If Result(Result.Length - 1).AnimFrameName Is Nothing Then
                Result(Result.Length - 1).AnimFrameName = Frame.Name
                Result(Result.Length - 1).AnimFrameLink = Frame
            End If
            If Result(Result.Length - 1).AnimFrameName = "" Then
                Result(Result.Length - 1).AnimFrameName = Frame.Name
                Result(Result.Length - 1).AnimFrameLink = Frame
            End If
        End If
        If Frame.FrameSibling IsNot Nothing Then
            GetContainers(Frame.FrameSibling, Result)
        End If
        If Frame.FrameFirstChild IsNot Nothing Then
            GetContainers(Frame.FrameFirstChild, Result)
        End If

    End Sub
    <Browsable(False)> _
    Public ReadOnly Property NumberOfContainers() As Integer
        Get
            ' Zero before any load, since ContainerList is only built by SetupBoneMatrices.
            If ContainerList Is Nothing Then Return 0

            Return ContainerList.Length
        End Get
    End Property
    <Browsable(False)> _
    Public ReadOnly Property NumberOfMaterials() As Integer
        Get
            ' Walks the hierarchy afresh on every read instead of using ContainerList, then sums
            ' each container's material count; no meshes gives 0.
            Dim List() As GeometryContainerLayer = Nothing
            GetContainers(rootframe, List)
            Dim cid As Integer
            Dim Res As Integer
            If List Is Nothing Then Return 0
            For cid = 0 To List.Length - 1
                Res += List(cid).NumberOfMaterials
            Next

            List = Nothing
            Return Res
        End Get
    End Property

    <Category("Misc")> Public ReadOnly Property FileName() As String
        Get
            Return FileName1
        End Get
    End Property
    ''' <summary>
    ''' Cleared by the load methods when any container has skin information; nothing in this class
    ''' sets it True.
    ''' </summary>
    Friend Lineal As Boolean

    ''' <summary>
    ''' Loads from FileName1 only when no allocator exists; when one does, the current hierarchy is
    ''' kept and only the post-load steps run again. DirectX load failures become
    ''' AnimationExceptions with a message per cause, and any other Direct3DX failure becomes one
    ''' without a message.
    ''' </summary>
    Public Sub Create() Implements IResource.Create
        Dim hassk As Boolean
        If alloc Is Nothing Then
            ' The allocator gets this object so it can read TexturesPath1 and FileName while
            ' DirectX calls CreateFrame and CreateMeshContainer during the load.
            alloc = New AnimationAllocation(Me)
            Try
                Dim RootF As AnimationRootFrame
                ' MeshFlags.Managed puts the loaded meshes in Direct3D's managed pool.
                RootF = Mesh.LoadHierarchyFromFile(FileName1, MeshFlags.Managed, StrongInternals.CoreReference.Direct3DDevice, _
                       alloc, Nothing)

                rootframe = RootF.FrameHierarchy
                controller = RootF.AnimationController
            Catch ex As LoadedMeshHasNoDataException
                Throw New AnimationException("Create. Loaded Mesh has no data or data is corrupt.")
            Catch ex As InvalidDataException
                Throw New AnimationException("Create. Loaded Mesh has no data or data is corrupt.")
            Catch ex As InvalidMeshException
                Throw New AnimationException("Create. Loaded Mesh has no data or data is corrupt.")
            Catch ex As NotFoundException
                Throw New AnimationException("Create. Specified File (" & FileName1 & ") not found.")
            Catch ex As OutOfVideoMemoryException
                Throw New AnimationException("Create. The video card memory is full.")
            Catch ex As Direct3DXException
                Throw New AnimationException()
            End Try
        End If
        ' A file without animation data is rejected: Dispose frees the loaded frames and
        ' controller before the exception is thrown.
        If Me.controller Is Nothing Then
            'No animationcontroller found.
            Dispose()
            Throw New AnimationException("No animation data could be found in this file.")
        End If


        Dim Center As BoundingSphere
        ' CalculateBoundingSphere returns the radius and writes the center through its ByRef
        ' argument.
        Center.RadiusVar = Frame.CalculateBoundingSphere(rootframe, Center.CenterVar)
        Me.BoundingSphere = Center
        ' Bones are found by name from rootframe, so this must run after rootframe is set. Each
        ' call rebuilds ContainerList from the hierarchy's containers.
        ContainerList = Nothing
        SetupBoneMatrices(rootframe)
        'Continu met het transformeren van het object
        Dim Center2 As Microsoft.DirectX.Vector3 = New Microsoft.DirectX.Vector3(0, 0, 0)
        ' Center2 is the zero vector, so positie is (0,0,0) and every load puts Position back at
        ' the origin; the MeshGotTransform this raises is cleared by the following
        ' CalculateTransformation.
        Dim positie As Microsoft.DirectX.Vector3 = Microsoft.DirectX.Vector3.Multiply(Center2, -1)
        Me.Position = positie
        Me.CalculateTransformation()

        Dim i As Integer
        ' Skinning is detected from ContainerList, which SetupBoneMatrices has just rebuilt.
        For i = 0 To NumberOfContainers - 1
            If Me.Container(i).SkinInformation IsNot Nothing Then
                hassk = True
                Exit For
            End If
        Next
        If hassk = True Then
            Lineal = False
        End If
        ' Set last, so an exception anywhere above leaves Created False.
        Me.Created1 = True
    End Sub

    ''' <summary>
    ''' Rebuilds derived state for a rootframe that is already set, without loading: regenerates the
    ''' skinned mesh of every container with skin information, then redoes the bounding sphere,
    ''' container list, transform and skin check as Create does, but keeps the current Position.
    ''' </summary>
    Protected Friend Sub Create2()
        Dim hassk As Boolean
        Dim Containers As GeometryContainerLayer() = Nothing
        GetContainers(rootframe, Containers)
        Dim ccont As Integer
        If Not Containers Is Nothing Then
            For ccont = 0 To Containers.Length - 1
                'Check voor de skin info of geen Nothing is
                If Not Containers(ccont).SkinInformation Is Nothing Then
                    GeometryContainerLayer.GenerateSkinnedMesh(Containers(ccont))
                End If
            Next
        End If
        Dim Center As BoundingSphere
        Center.RadiusVar = Frame.CalculateBoundingSphere(rootframe, Center.CenterVar)
        Me.BoundingSphere = Center
        ContainerList = Nothing
        ' Without a root frame the bone setup is skipped, ContainerList stays Nothing and
        ' NumberOfContainers reports 0.
        If Not rootframe Is Nothing Then
            SetupBoneMatrices(rootframe)
        End If

        'Continu met het transformeren van het object
        Me.CalculateTransformation()

        Dim i As Integer
        For i = 0 To NumberOfContainers - 1
            If Me.Container(i).SkinInformation IsNot Nothing Then
                hassk = True
                Exit For
            End If
        Next
        If hassk = True Then
            Lineal = False
        End If
        Me.Created1 = True
    End Sub
    ''' <summary>
    ''' The frame hierarchy and animation as the text of an .x file, as Create(Stream) reads it.
    ''' </summary>
    Friend Function SaveToBytes() As Byte()
        ' Writes the hierarchy and controller to a temporary file in text .x format and reads the
        ' bytes back; Finally deletes the file even when saving or reading throws.
        Dim file As String = System.IO.Path.GetTempFileName()
        Try
            Mesh.SaveHierarchyToFile(file, XFileFormat.Text, rootframe, controller, Nothing)
            Return System.IO.File.ReadAllBytes(file)
        Finally
            System.IO.File.Delete(file)
        End Try
    End Function
    ''' <summary>
    ''' Always makes a new allocator and loads from the stream, whatever was loaded before. Unlike
    ''' the file overload it has no not-found case and does not reject content without an animation
    ''' controller.
    ''' </summary>
    Public Sub Create(ByVal Stream As System.IO.Stream)
        alloc = New AnimationAllocation(Me)
        Dim hassk As Boolean
        Try
            Dim RootF As AnimationRootFrame
            RootF = Mesh.LoadHierarchy(Stream, MeshFlags.Managed, StrongInternals.CoreReference.Direct3DDevice, _
                   alloc, Nothing)

            rootframe = RootF.FrameHierarchy
            controller = RootF.AnimationController
        Catch ex As LoadedMeshHasNoDataException
            Throw New AnimationException("Create. Loaded Mesh has no data or data is corrupt.")
        Catch ex As InvalidDataException
            Throw New AnimationException("Create. Loaded Mesh has no data or data is corrupt.")
        Catch ex As InvalidMeshException
            Throw New AnimationException("Create. Loaded Mesh has no data or data is corrupt.")
        Catch ex As OutOfVideoMemoryException
            Throw New AnimationException("Create. The video card memory is full.")
        Catch ex As Direct3DXException
            Throw New AnimationException()
        End Try

        Dim Center As BoundingSphere
        Center.RadiusVar = Frame.CalculateBoundingSphere(rootframe, Center.CenterVar)
        Me.BoundingSphere = Center
        ContainerList = Nothing
        SetupBoneMatrices(rootframe)

        'Continu met het transformeren van het object
        Dim Center2 As Microsoft.DirectX.Vector3 = New Microsoft.DirectX.Vector3(0, 0, 0)
        Dim positie As Microsoft.DirectX.Vector3 = Microsoft.DirectX.Vector3.Multiply(Center2, -1)
        Me.Position = positie
        Me.CalculateTransformation()

        Dim i As Integer
        For i = 0 To NumberOfContainers - 1
            If Me.Container(i).SkinInformation IsNot Nothing Then
                hassk = True
                Exit For
            End If
        Next
        If hassk = True Then
            Lineal = False
        End If
        Me.Created1 = True
    End Sub

    Public Sub Reload()
        ' After Free, alloc is Nothing and Create reads FileName1 again; while a hierarchy is
        ' still loaded it only repeats the post-load steps.
        Create()
        'Continu met het transformeren van het object
        Dim Center2 As Microsoft.DirectX.Vector3 = New Microsoft.DirectX.Vector3(0, 0, 0)
        Dim positie As Microsoft.DirectX.Vector3 = Center2 * -1
        Me.Position = positie
        Me.CalculateTransformation()
    End Sub
    Public Function GetAnimationSet(ByVal Index As Integer) As AnimationSet
        ' Nothing when no controller is loaded.
        If controller IsNot Nothing Then
            Return controller.GetAnimationSet(Index)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Only registers the set with the controller; SetAnimation is what puts a set on track 0.
    ''' Ignored when nothing is loaded.
    ''' </summary>
    Public Sub SetAnimationSet(ByVal Animation As AnimationSet)
        If controller IsNot Nothing Then
            controller.RegisterAnimationSet(Animation)
        End If
    End Sub

    ''' <summary>
    ''' Stops the controller writing animated transforms into that frame; a controller must be
    ''' loaded.
    ''' </summary>
    Public Sub UnregisterBone(ByVal Bone As AnimationFrameLayer)
        controller.UnregisterAnimationOutput(Bone)
    End Sub
    ''' <summary>
    ''' Builds a picking ray by unprojecting the mouse point at depth 0 and depth 1 through the
    ''' viewport, the core's projection and view, and this object's World, so origin and direction
    ''' are in the root frame's model space. Only containers of MeshType.Mesh are tested, and the
    ''' first hit returns True.
    ''' </summary>
    Public Function MouseIntersectsGeometry(ByVal MousePos As Nimbus.Vector3, ByVal core As Core) As Boolean
        Dim vp As Viewport = StrongInternals.CoreReference.Direct3DDevice.Viewport
        Dim prMat, ViMat As Microsoft.DirectX.Matrix
        prMat = core.Projection
        ViMat = core.View
        Dim vcOrigin As Microsoft.DirectX.Vector3 = CType(MousePos, Microsoft.DirectX.Vector3)
        vcOrigin.Z = 0
        vcOrigin = Microsoft.DirectX.Vector3.Unproject(vcOrigin, vp, prMat, ViMat, CType(Me.World, Microsoft.DirectX.Matrix))
        Dim vcDirection As Microsoft.DirectX.Vector3 = CType(MousePos, Microsoft.DirectX.Vector3)
        vcDirection.Z = 1
        vcDirection = Microsoft.DirectX.Vector3.Unproject(vcDirection, vp, prMat, ViMat, CType(Me.World, Microsoft.DirectX.Matrix))
        ' Direction is far point minus near point; its length is left as is.
        vcDirection = Microsoft.DirectX.Vector3.Subtract(vcDirection, vcOrigin)
        Dim intersection As IntersectInformation

        Dim Containers() As GeometryContainerLayer
        Containers = Nothing
        GetContainers(rootframe, Containers)
        Dim conteinercount As Integer
        For conteinercount = 0 To Containers.Length - 1
            If Not Containers(conteinercount) Is Nothing Then
                If Containers(conteinercount).MeshType = MeshType.Mesh Then
                    If Containers(conteinercount).MeshData.Mesh.Intersect(vcOrigin, vcDirection, intersection) = True Then
                        Return True
                    End If
                End If
            End If
        Next
        Return False
    End Function
    Private TmpMatrix As Matrix
    ''' <summary>
    ''' Composes rotation, scale, translation and outer rotation in DirectX row-vector order, so
    ''' vertices are rotated first and swung by OuterRot last. Unlike CalculateTransformation it
    ''' does not pivot around BoundingSphere.centerback. The result is written to rootframe.World
    ''' and returned.
    ''' </summary>
    Function ApplytransformationsEx() As Matrix
        'Deze bewerkt de objecten worldtransformatie.
        '- Inverspositie - rot - scale - pos - rot(callback/events)
        TmpMatrix = Matrix.Identity
        TmpMatrix = Matrix.Multiply(TmpMatrix, Matrix.RotationYawPitchRoll(xyzRot.Y, xyzRot.X, xyzRot.Z))
        TmpMatrix = Matrix.Multiply(TmpMatrix, Matrix.Scaling(xyzScale1))
        TmpMatrix = Matrix.Multiply(TmpMatrix, Matrix.Translation(xyzLoc))
        TmpMatrix = Matrix.Multiply(TmpMatrix, Matrix.RotationYawPitchRoll(OuterRot.Y, OuterRot.X, OuterRot.Z))
        BoundingSphere1.CenterVar = xyzLoc
        ' For this product of rotations, scaling and translation the fourth column is already
        ' 0,0,0,1; these assignments hold it there exactly.
        TmpMatrix.M14 = 0
        TmpMatrix.M24 = 0
        TmpMatrix.M34 = 0
        TmpMatrix.M44 = 1
        MeshGotTransform = False
        rootframe.World = TmpMatrix
        Return TmpMatrix
    End Function
    ''' <summary>
    ''' Builds T(-c)·R·T(c)·S·T(loc)·OuterR with c = BoundingSphere.centerback, i.e. rotate about c,
    ''' scale about the origin, translate, then outer-rotate about the world origin. Example:
    ''' c=(0,1,0), yaw 90°, scale 2, loc (5,0,0): point (1,1,0) becomes (1,0,0), (0,0,-1), (0,1,-1),
    ''' (0,2,-2), then (5,2,-2). A root frame must exist.
    ''' </summary>
    Public Sub CalculateTransformation() Implements IWorldObject.CalculateTransformation
        Dim Mat As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.Multiply( _
        Microsoft.DirectX.Matrix.Translation(-BoundingSphere.centerback), _
        Microsoft.DirectX.Matrix.RotationYawPitchRoll(xyzRot.Y, xyzRot.X, xyzRot.Z))
        Dim OuterMatrix As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.RotationYawPitchRoll(OuterRot.Y, OuterRot.X, OuterRot.Z)
        Dim resultMat As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.Multiply(Mat, Microsoft.DirectX.Matrix.Translation(BoundingSphere.centerback))
        resultMat = Microsoft.DirectX.Matrix.Multiply(resultMat, Microsoft.DirectX.Matrix.Scaling(xyzScale1.X, xyzScale1.Y, xyzScale1.Z))
        resultMat = Microsoft.DirectX.Matrix.Multiply(resultMat, Microsoft.DirectX.Matrix.Translation(xyzLoc.X, xyzLoc.Y, xyzLoc.Z))
        resultMat = Microsoft.DirectX.Matrix.Multiply(resultMat, OuterMatrix)
        rootframe.World = resultMat
        BoundingSphere1.CenterVar = xyzLoc
        MeshGotTransform = False
    End Sub
    Public Function GetTotalAnimationTime(ByVal anim As Integer) As Double
        ' Period of the set at that index, in the controller's time units.
        Return controller.GetAnimationSet(anim).Period
    End Function
    Public Function GetTotalAnimationTime() As Double
        ' Longest period over all registered sets, e.g. periods 2.0 and 3.5 give 3.5; no sets
        ' gives 0.
        Dim Results As Double = 0
        Dim i As Integer
        For i = 0 To controller.NumberAnimationSets - 1
            Results = Math.Max(controller.GetAnimationSet(i).Period, Results)
        Next

        Return Results
    End Function

    Public Sub SetAnimation(ByVal anim As Integer)
        ' Replaces whatever plays on track 0 with the set at index anim.
        Me.controller.SetTrackAnimationSet(0, controller.GetAnimationSet(anim))
    End Sub
    ''' <summary>
    ''' Advances to the next whole period of set 0 before resetting: period 4 with TimeElapsed 10
    ''' gives CP 2, so the controller moves 2 more to 12. Then the controller time is reset,
    ''' combined matrices are rebuilt from World and TimeElapsed restarts at 0. Set 0 must be a
    ''' KeyframedAnimationSet or CType throws.
    ''' </summary>
    Public Sub ResetAnimationTime()
        Dim animationSet1 As KeyframedAnimationSet
        animationSet1 = CType(controller.GetAnimationSet(0), KeyframedAnimationSet)
        Dim CP As Double
        CP = TimeElapsed Mod animationSet1.Period
        controller.AdvanceTime(animationSet1.Period - CP)
        controller.ResetTime()
        UpdateFrameMatrices(rootframe, World)
        TimeElapsed = 0
    End Sub
    ''' <summary>
    ''' Moves forward by Period - (Time mod Period), which for a looping set ends at the same phase
    ''' as stepping back Time: period 4 and Time 1 advance the controller 3. TimeElapsed grows by
    ''' Period - Time.
    ''' </summary>
    Public Sub ReverseAnimationTime(ByVal Time As Double)
        Dim animationSet1 As KeyframedAnimationSet
        animationSet1 = CType(controller.GetAnimationSet(0), KeyframedAnimationSet)

        Dim CP As Double
        CP = Time Mod animationSet1.Period
        controller.AdvanceTime(animationSet1.Period - CP)
        TimeElapsed += animationSet1.Period - Time
    End Sub
    Public Sub AdvanceAnimationTime(ByVal time As Double)
        ' TimeElapsed counts the time even when no controller is loaded.
        TimeElapsed += time
        If controller IsNot Nothing Then
            controller.AdvanceTime(time)
        End If
    End Sub
    Public Function GetCurrentAnimationTime() As Double
        Return TimeElapsed
    End Function

    ''' <summary>
    ''' Order matters: pending transform changes go into rootframe.World first, then the controller
    ''' moves and combined matrices are rebuilt from that World, and only then is anything drawn. A
    ''' negative elapsedTime moves no time but still rebuilds the matrices.
    ''' </summary>
    Public Sub Render(ByVal elapsedTime As Double, ByVal Opaque As Boolean, ByVal Transparent As Boolean, Optional ByVal UseMaterials As Boolean = True)

        If Transformed Then
            CalculateTransformation()
        End If

        If Animate1 Then
            If elapsedTime >= 0 Then
                AdvanceAnimationTime(elapsedTime)
            End If
            ' Runs after the controller has written the new local transforms, so the drawing below
            ' uses this frame's pose.
            UpdateFrameMatrices(rootframe, rootframe.World)
        Else
            ' Time is not moved, but the controller is still driven with zero.
            AdvanceAnimationTime(0)
        End If

        ' A disabled object still animates; only drawing is skipped.
        If Enabled1 Then
            DrawFrame(rootframe, Opaque, Transparent, UseMaterials)
        End If
    End Sub
    ''' <summary>
    ''' Propagates combined matrices with the root World as parent, e.g. after frames were posed by
    ''' hand.
    ''' </summary>
    Public Sub UpdateBoneMatrices()
        UpdateFrameMatrices(rootframe, rootframe.World)
    End Sub
    Private Sub UpdateFrameMatrices(ByVal frame As AnimationFrameLayer, ByVal parentMatrix As Matrix)
        ' Combined = local × parent in row-vector order; siblings get the same parent matrix while
        ' the first child gets this frame's combined matrix, so each frame ends with its own local
        ' times all its ancestors' locals times the root World.
        frame.CombinedTransformationMatrix = Matrix.Multiply(frame.TransformationMatrix, parentMatrix)
        If (frame.FrameSibling IsNot Nothing) Then
            UpdateFrameMatrices(frame.FrameSibling, parentMatrix)
        End If
        If (frame.FrameFirstChild IsNot Nothing) Then
            UpdateFrameMatrices(frame.FrameFirstChild, frame.CombinedTransformationMatrix)
        End If
    End Sub
    Private Sub DrawFrame(ByVal frame As AnimationFrameLayer, ByVal Opaque As Boolean, ByVal Transparent As Boolean, Optional ByVal UseMaterials As Boolean = True)
        ' Draws every container in the frame's NextContainer chain, unlike GetContainers, which
        ' takes only the first, then recurses into siblings and the first child.
        If frame.MeshContainer IsNot Nothing Then
            Dim MeshC As GeometryContainerLayer = frame.MeshContainer

            While Not MeshC Is Nothing

                MeshC.Render(Opaque, Transparent, UseMaterials)

                MeshC = CType(MeshC.NextContainer, GeometryContainerLayer)
            End While

        End If

        If frame.FrameSibling IsNot Nothing Then
            DrawFrame(frame.FrameSibling, Opaque, Transparent, UseMaterials)
        End If

        If frame.FrameFirstChild IsNot Nothing Then
            DrawFrame(frame.FrameFirstChild, Opaque, Transparent, UseMaterials)
        End If
    End Sub


    ''' <summary>
    ''' Names unnamed frames and containers, resolves each skinned container's bones, appends each
    ''' frame's container to ContainerList, and sets Parent1 and RootFrame links. Siblings share
    ''' their frame's parent and root; a first child gets this frame as parent and this frame's
    ''' root, or this frame itself when it has none, e.g. top A with child B and grandchild C gives
    ''' both B and C the root A.
    ''' </summary>
    Private Sub SetupBoneMatrices(ByVal frame As AnimationFrameLayer)
        If frame.Name = "" Then
            ' The bone lookup and the container links below both refer to frames by name.
            frame.Name = "UnNamed" + frameunnamedcounter.ToString
            frameunnamedcounter += 1
        End If

        If (frame.MeshContainer IsNot Nothing) Then
            If frame.MeshContainer.Name = "" Then
                frame.MeshContainer.Name = frame.Name
                frame.MeshContainer.AnimFrameName = frame.Name
                frame.MeshContainer.AnimFrameLink = frame
            End If
            ' Bones are resolved before the container is listed, so a missing bone throws before
            ' ContainerList grows.
            If frame.MeshContainer.SkinInformation IsNot Nothing Then
                SetupBoneMatrices(frame.MeshContainer)
            End If
            'Deze code combineerd containers en de bone matrices
            If ContainerList Is Nothing Then
                ReDim ContainerList(0 To 0)
            Else
                ' Grows by one slot at the end, keeping earlier containers in visiting order.
                ReDim Preserve ContainerList(0 To ContainerList.Length)
            End If
            ContainerList(ContainerList.Length - 1) = frame.MeshContainer
        End If

        If (frame.FrameSibling IsNot Nothing) Then
            frame.FrameSibling.RootFrame = frame.RootFrame
            frame.FrameSibling.Parent1 = frame.Parent1
            SetupBoneMatrices(frame.FrameSibling)

        End If
        If (frame.FrameFirstChild IsNot Nothing) Then
            frame.FrameFirstChild.Parent1 = frame

            If frame.RootFrame IsNot Nothing Then
                frame.FrameFirstChild.RootFrame = frame.RootFrame
            Else
                frame.FrameFirstChild.RootFrame = frame
            End If
            SetupBoneMatrices(frame.FrameFirstChild)
        End If
    End Sub

    ''' <summary>
    ''' For each bone index, finds the frame with that bone's name by searching from rootframe and
    ''' stores it at the same index in mesh.Frames, so Frames(i) drives bone i. A name with no frame
    ''' throws InvalidOperationException; a mesh with zero bones gets an empty array.
    ''' </summary>
    Private Sub SetupBoneMatrices(ByVal mesh As GeometryContainerLayer)
        If mesh.SkinInformation Is Nothing Then
            Exit Sub
        End If
        Dim NumberOfBones As Integer
        NumberOfBones = mesh.SkinInformation.NumberBones
        Dim matrices(0 To NumberOfBones - 1) As AnimationFrameLayer
        Dim i As Integer
        For i = 0 To NumberOfBones - 1
            Dim TmpFrame As AnimationFrameLayer
            TmpFrame = CType(Frame.Find(rootframe, mesh.SkinInformation.GetBoneName(i)), AnimationFrameLayer)
            If TmpFrame Is Nothing Then
                Throw New InvalidOperationException("Could not find valid bone.")
            End If
            matrices(i) = TmpFrame
        Next
        mesh.Frames = matrices
    End Sub

    Public Sub ComputeNormals()
        ' Only meshes that fail validation are cleaned and get recomputed normals; valid meshes
        ' are left unchanged.
        RecursiveComputeNormals(Me.AnimationRootFrame)

    End Sub
    Private Sub RecursiveComputeNormals(ByVal frame As AnimationFrameLayer)
        If Not frame.MeshContainer Is Nothing Then
            Dim Adjacency() As Integer
            If Not frame.MeshContainer.MeshData.Mesh Is Nothing Then
                ' Face adjacency is what Validate and Clean work from.
                Adjacency = frame.MeshContainer.MeshData.Mesh.ConvertPointRepsToAdjacency(New Integer() {})
                Try
                    frame.MeshContainer.MeshData.Mesh.Validate(Adjacency)
                Catch ex As InvalidMeshException
                    Try
                        Dim m2 As MeshData = New MeshData()
                        ' Clean reads the adjacency and writes the cleaned adjacency back into the
                        ' same array; the old mesh is disposed only after Clean succeeds, and if
                        ' Clean throws the original mesh stays and still gets its normals
                        ' computed.
                        m2.Mesh = Mesh.Clean(CleanType.BackFacing Or CleanType.Bowties, frame.MeshContainer.MeshData.Mesh, Adjacency, Adjacency)
                        frame.MeshContainer.MeshData.Mesh.Dispose()
                        frame.MeshContainer.MeshData = Nothing
                        frame.MeshContainer.MeshData = m2
                    Catch ex1 As Exception
                    End Try
                    frame.MeshContainer.MeshData.Mesh.ComputeNormals()
                End Try
            End If
        End If

        If Not frame.FrameSibling Is Nothing Then
            RecursiveComputeNormals(frame.FrameSibling)
        End If

        If Not frame.FrameFirstChild Is Nothing Then
            RecursiveComputeNormals(frame.FrameFirstChild)
        End If
    End Sub

    ''' <summary>
    ''' Unregisters every frame reachable by sibling and child links; a failure on one frame is
    ''' swallowed so the walk continues.
    ''' </summary>
    Friend Shared Sub RecursiveUnRegisterFrames(ByRef Frame As AnimationFrameLayer, ByRef Registat As Direct3D.AnimationController)
        Try
            Registat.UnregisterAnimationOutput(Frame)
        Catch ex As Exception
        End Try
        If Not Frame.FrameSibling Is Nothing Then RecursiveUnRegisterFrames(Frame.FrameSibling, Registat)
        If Not Frame.FrameFirstChild Is Nothing Then RecursiveUnRegisterFrames(Frame.FrameFirstChild, Registat)
    End Sub

    ''' <summary>
    ''' With or without an allocator, frames are unregistered, the controller is disposed unless it
    ''' already is and is then cleared. Any exception there is swallowed, so rootframe and alloc are
    ''' always cleared afterwards, and a later Create reads the file again.
    ''' </summary>
    Public Sub Free() Implements IResource.Free
        Try
            If Not alloc Is Nothing Then
                RecursiveUnRegisterFrames(rootframe, controller)
                If Not controller Is Nothing Then
                    If Not controller.Disposed Then
                        controller.Dispose()
                    End If
                    controller = Nothing
                End If
            Else
                RecursiveUnRegisterFrames(rootframe, controller)
                If Not controller Is Nothing Then
                    If Not controller.Disposed Then
                        controller.Dispose()
                    End If
                    controller = Nothing
                End If
            End If
        Catch ex As Exception

        End Try


        rootframe = Nothing

        Me.alloc = Nothing
    End Sub

    Private disposedvalue As Boolean
    Protected Sub Dispose(ByVal disposing As Boolean)
        ' Runs once; disposedvalue is set only on the disposing path, which Dispose() always
        ' takes.
        If Not disposedvalue Then
            If disposing Then
                Free()
                FileName1 = Nothing
                ' Assigning Nothing to Boolean and Double fields stores their defaults, False and
                ' 0.
                Created1 = Nothing
                Enabled1 = Nothing
                Animate1 = Nothing
                TimeElapsed = Nothing
                disposedvalue = True

            End If
        End If
    End Sub
    Public Sub Dispose() Implements IResource.Dispose
        Dispose(True)
    End Sub
    <Browsable(False)> _
      Public ReadOnly Property Disposed() As Boolean Implements IResource.Disposed
        Get
            Return disposedvalue
        End Get
    End Property

#Region "Outer Rotation"
    ''' <summary>
    ''' Outer angles are applied after translation, so the object orbits the world origin: at
    ''' position (5,0,0), ORY = 90° moves it to about (0,0,-5).
    ''' </summary>
    Public Property ORX() As Single Implements IWorldObject.ORX
        Get
            Return OuterRot.X
        End Get
        Set(ByVal Value As Single)
            OuterRot.X = Value
            MeshGotTransform = True
        End Set
    End Property
    Public Property ORY() As Single Implements IWorldObject.ORY
        Get
            Return OuterRot.Y
        End Get
        Set(ByVal Value As Single)
            OuterRot.Y = Value
            MeshGotTransform = True
        End Set
    End Property
    Public Property ORZ() As Single Implements IWorldObject.ORZ
        Get
            Return OuterRot.Z
        End Get
        Set(ByVal Value As Single)
            OuterRot.Z = Value
            MeshGotTransform = True
        End Set
    End Property
    Public Property OuterRotation() As Nimbus.Vector3 Implements IWorldObject.OuterRotation
        Get
            Return OuterRot
        End Get
        Set(ByVal Value As Nimbus.Vector3)
            OuterRot = Value
            MeshGotTransform = True
        End Set
    End Property
#End Region

    Public Sub Update() Implements IWorldObject.Update
        ' Skipped when the core reports zero elapsed time; unlike Render it ignores Animate1 and
        ' neither recomputes the transform nor draws.
        If StrongInternals.CoreReference.ElapsedTime <> 0 Then
            AdvanceAnimationTime(StrongInternals.CoreReference.ElapsedTime)
            UpdateFrameMatrices(rootframe, rootframe.World)
        End If
    End Sub

#Region "Class: Allocation"
    ''' <summary>
    ''' DirectX calls CreateFrame and CreateMeshContainer on this while loading a hierarchy; the
    ''' parent reference supplies TexturesPath1 and FileName for texture lookup.
    ''' </summary>
    Public Class AnimationAllocation
        Inherits AllocateHierarchy

        ''' <summary>
        ''' Counts default frame names: the first unnamed frame gets "FefaultFrameName", the next
        ''' "FefaultFrameName1", then "FefaultFrameName2".
        ''' </summary>
        Private NoNameNamingCounter As Integer
        Private parent As AnimatedMesh = Nothing
        Sub New(ByVal p As AnimatedMesh)
            parent = p
        End Sub
        Public Overrides Function CreateFrame(ByVal name As String) As Frame
            Dim TmpFrame As New AnimationFrameLayer(True)
            If name = "" Then
                If NoNameNamingCounter = 0 Then
                    name = "FefaultFrameName"
                Else
                    name = "FefaultFrameName" & NoNameNamingCounter.ToString
                End If
                NoNameNamingCounter += 1

            End If
            TmpFrame.Name = name
            ' Both matrices start as identity, so a frame whose matrices are never set contributes
            ' no transform.
            TmpFrame.TransformationMatrix = Microsoft.DirectX.Matrix.Identity
            TmpFrame.CombinedTransformationMatrix = Matrix.Identity
            Return TmpFrame
        End Function

        ''' <summary>
        ''' Returns early when the declaration already holds tangents. Otherwise it clones the mesh
        ''' into the tangent layout, replacing the caller's mesh through ByRef and disposing the
        ''' original, treats zero-length normals or tangents as missing, computes whichever is
        ''' missing, and attribute-sorts the mesh after tangents are added.
        ''' </summary>
        Private Shared Sub GenerateTangents(ByRef objmesh As Mesh)
            If objmesh Is Nothing Then
                Throw New ArgumentNullException("Mesh", "Can't generate normals and tangents without valid mesh.")
            End If

            ' Check to see that we have normals and tangents already
            Dim current As VertexElement() = objmesh.Declaration
            If FVFPositionNormalTexturedBinormalTangent.ContainsTangent(current) Then
                ' It is already calculated
                Return
            End If
            Dim containesNormals As Boolean = False
            Dim containesTex As Boolean = False

            ' check if contains tangents
            Dim i As Integer
            For i = 0 To current.Length - 1
                ' containesNormals and containesTex record Normal and Tangent usages in the
                ' declaration; the vertex check below can turn either off.
                If current(i).DeclarationUsage = DeclarationUsage.Normal Then
                    containesNormals = True
                End If
                If current(i).DeclarationUsage = DeclarationUsage.Tangent Then
                    containesTex = True
                End If

                If containesNormals And containesTex Then
                    Exit For
                End If
            Next i

            Dim FVF As VertexElement() = FVFPositionNormalTexturedBinormalTangent.CreateTangentVertexElements()
            Dim newMesh As Mesh = objmesh.Clone(objmesh.Options.Value, FVF, StrongInternals.CoreReference.Direct3DDevice)
            objmesh.Dispose()
            objmesh = Nothing
            objmesh = newMesh.Clone(newMesh.Options.Value, FVF, StrongInternals.CoreReference.Direct3DDevice)
            newMesh.Dispose()
            newMesh = Nothing

            Dim verticescontainortangent As Boolean = False
            Dim containesnormals_uiterlijke As Boolean = True
            Dim containstangent_uiterlijke As Boolean = True

            Dim verticesnt() As FVFPositionNormalTexturedBinormalTangent = _
                CType(objmesh.LockVertexBuffer( _
                        GetType(FVFPositionNormalTexturedBinormalTangent), _
                    0, _
                    New Integer() {objmesh.NumberVertices}), FVFPositionNormalTexturedBinormalTangent())

            For i = 0 To verticesnt.Length - 1
                ' A single vertex with a zero-length normal clears the flag, so normals are
                ' recomputed for the whole mesh.
                If verticesnt(i).Normal.Length() = Vector3.Empty.Length() Then
                    containesnormals_uiterlijke = False
                End If

                If verticesnt(i).Tangent.Length() = Vector3.Empty.Length() Then
                    containstangent_uiterlijke = False
                End If

                If verticescontainortangent And Not containesnormals_uiterlijke And Not containstangent_uiterlijke Then
                    Exit For
                End If
            Next i
            If Not containesnormals_uiterlijke Then
                containesNormals = False
            End If
            If Not containstangent_uiterlijke Then
                containesTex = False
            End If
            objmesh.UnlockVertexBuffer()

            ' Compute normals if they don't exist
            If Not containesNormals Then
                Dim Neighbours() As Integer = objmesh.ConvertPointRepsToAdjacency(New Integer() {})
                Try
                    objmesh.ComputeNormals(Neighbours)
                Catch ex As Direct3DXException
                    MsgBox(ex.ToString())
                End Try
            End If

            ' Copute Tangents and binormals
            If Not containesTex Then
                objmesh.ComputeTangent(0, 0, -1, 0)
                Dim verticesnt1() As FVFPositionNormalTexturedBinormalTangent = _
                    CType(objmesh.LockVertexBuffer( _
                           GetType(FVFPositionNormalTexturedBinormalTangent), _
                            0, _
                            New Integer() {objmesh.NumberVertices}), FVFPositionNormalTexturedBinormalTangent())

                i = 0
                For i = 0 To verticesnt1.Length - 1
                    ' Binormal is tangent × normal, e.g. tangent (1,0,0) and normal (0,1,0) give
                    ' (0,0,1).
                    verticesnt1(i).Binormal = Microsoft.DirectX.Vector3.Cross(verticesnt1(i).Tangent, verticesnt1(i).N)
                Next i
                objmesh.UnlockVertexBuffer()
                Try
                    'Don't validate, causes rendering problem
                    Dim ADjac() As Integer
                    ADjac = objmesh.ConvertPointRepsToAdjacency(New Integer() {})
                    ' Attribute sort groups faces by attribute id so each subset is drawn from one
                    ' contiguous range.
                    objmesh.OptimizeInPlace(MeshFlags.OptimizeAttributeSort, ADjac)
                    Erase ADjac

                Catch e As Exception
                    ' failures can be ignored if the mesh is used without textures applied
                End Try
            End If

        End Sub

        ''' <summary>
        ''' Builds one container: rejects mesh-less data, keeps an untouched clone as BackUpMesh,
        ''' adds normals and tangents, records skin information, copies diffuse into ambient, sets
        ''' adjacency, loads textures, stores a system-memory clone and, for skinned meshes, offset
        ''' matrices and the skinned mesh.
        ''' </summary>
        Public Overrides Function CreateMeshContainer(ByVal name As String, ByVal meshData As MeshData, ByVal materials() As ExtendedMaterial, ByVal effectInstances() As EffectInstance, ByVal adjacency As GraphicsStream, ByVal skinInfo As SkinInformation) As MeshContainer

            If meshData.Mesh Is Nothing Then
                MsgBox("Create: 1045. Mesh has no data.")
                Throw New AnimationException("Create. Loaded Mesh has no data or data is corrupt.")
            End If
            Dim NewMesh As New GeometryContainerLayer
            NewMesh.Name = name

            NewMesh.BackUpMesh = meshData.Mesh.Clone(meshData.Mesh.Options.Value, meshData.Mesh.Declaration, meshData.Mesh.Device)
            Dim Adjacent() As Integer
            If CBool(meshData.Mesh.VertexFormat And VertexFormats.Normal) = False Then
                Dim ComputeMesh As Mesh = Nothing

                ' A source outside the managed pool is cloned into it; a managed source keeps its
                ' own options. Either way the clone uses position, normal and one texture
                ' coordinate.
                If meshData.Mesh.Options.Managed = False Then
                    Dim DXF As MeshFlags

                    DXF = MeshFlags.Managed

                    If meshData.Mesh.Options.Use32Bit = False Then
                        DXF = DXF Or MeshFlags.Use32Bit
                    End If
                    ComputeMesh = meshData.Mesh.Clone(DXF, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, StrongInternals.CoreReference.Direct3DDevice)
                Else
                    ComputeMesh = meshData.Mesh.Clone(meshData.Mesh.Options.Value, VertexFormats.Position Or VertexFormats.Normal Or VertexFormats.Texture1, StrongInternals.CoreReference.Direct3DDevice)
                End If

                Adjacent = ComputeMesh.ConvertPointRepsToAdjacency(New Integer() {})

                ComputeMesh.ComputeNormals(Adjacent)

                meshData.Mesh.Dispose()
                ' The computed mesh is copied back into meshData.Mesh so the rest of the method
                ' works on a mesh with normals; the intermediate clone is disposed.
                meshData.Mesh = ComputeMesh.Clone(ComputeMesh.Options.Value, ComputeMesh.Declaration, StrongInternals.CoreReference.Direct3DDevice)
                ComputeMesh.Dispose()
                ComputeMesh = Nothing
                Adjacent = Nothing
            End If

            ' meshData.Mesh is passed ByRef, so it ends up pointing at the tangent-bearing clone.
            GenerateTangents(meshData.Mesh)

            If Not skinInfo Is Nothing Then
                ' OriginalSkin keeps the loader's object, while the clone is retargeted to the
                ' current mesh's declaration, with VertexFormat set to 0.
                NewMesh.OriginalSkin = skinInfo
                NewMesh.SkinInformation = skinInfo.Clone()

                NewMesh.SkinInformation.VertexFormat = 0
                NewMesh.SkinInformation.Declaration = meshData.Mesh.Declaration
            End If
            'materials is het aantal faces, oftewel textures
            Dim matList(0 To materials.Length - 1) As Direct3D.Material
            Dim matcount As Integer
            For matcount = 0 To materials.Length - 1
                'Hier zal onze materiaal stijl moeten bereken worden
                matList(matcount) = materials(matcount).Material3D
                ' Ambient takes the diffuse color, and the changed material is written back so
                ' SetMaterials receives it.
                matList(matcount).Ambient = materials(matcount).Material3D.Diffuse
                materials(matcount).Material3D = matList(matcount)
            Next matcount
            NewMesh.SetMaterials(materials)

            Adjacent = meshData.Mesh.ConvertPointRepsToAdjacency(New Integer() {})
            NewMesh.SetAdjacency(Adjacent)

            ' One slot per material; a slot stays Nothing when the material has no texture name or
            ' no candidate file exists. With TexturesPath1 "tex\" and name "skin.bmp", the lookup
            ' tries "tex\skin.bmp", then "skin.bmp", then the model file's folder plus
            ' "\skin.bmp". The first two use point filtering, the third linear.
            Dim textures(0 To materials.Length - 1) As Direct3D.Texture
            Dim text2 As Integer
            For text2 = 0 To materials.Length - 1
                If materials(text2).TextureFilename <> "" Then
                    ' The path is plain string concatenation, so TexturesPath1 must end with a
                    ' separator to name a folder.
                    If IO.File.Exists(parent.TexturesPath1 + materials(text2).TextureFilename) Then
                        textures(text2) = TextureLoader.FromFile(StrongInternals.CoreReference.Direct3DDevice, parent.TexturesPath1 + materials(text2).TextureFilename, 0, 0, 0, 0, 0, Pool.Managed, Filter.Point, Filter.Point, 0)
                    Else
                        If IO.File.Exists(materials(text2).TextureFilename) Then
                            textures(text2) = TextureLoader.FromFile(StrongInternals.CoreReference.Direct3DDevice, materials(text2).TextureFilename, 0, 0, 0, 0, 0, Pool.Managed, Filter.Point, Filter.Point, 0)
                        Else
                            Dim FP As String
                            FP = IO.Path.GetDirectoryName(parent.FileName) & "\" + materials(text2).TextureFilename
                            Try
                                If IO.File.Exists(FP) = True Then
                                    Try


                                        textures(text2) = TextureLoader.FromFile(StrongInternals.CoreReference.Direct3DDevice, FP, 0, 0, 0, 0, 0, Pool.Managed, Filter.Linear, Filter.Linear, 0)

                                    Catch ex As Direct3DXException
                                        ' Texture load failures are shown in a message box and the
                                        ' slot stays empty; loading continues.
                                        MsgBox(ex.ToString)
                                    Catch ex As UnsupportedTextureFilterException
                                        MsgBox(ex.ToString)
                                    End Try
                                End If
                            Catch ex As NotSupportedException

                            End Try
                        End If
                    End If
                End If
            Next text2
            If Not textures Is Nothing Then
                NewMesh.SetTextures(textures)

            End If

            ' The container's mesh is a system-memory clone that keeps 32-bit indices when the
            ' source has them; meshData itself is stored as well.
            If meshData.Mesh.Options.Use32Bit Then
                NewMesh.SetMesh(meshData.Mesh.Clone((MeshFlags.Use32Bit Or MeshFlags.SystemMemory), meshData.Mesh.Declaration, StrongInternals.CoreReference.Direct3DDevice))
            Else
                NewMesh.SetMesh(meshData.Mesh.Clone((MeshFlags.SystemMemory), meshData.Mesh.Declaration, StrongInternals.CoreReference.Direct3DDevice))
            End If

            NewMesh.MeshData = meshData

            If Not skinInfo Is Nothing Then
                NewMesh.SkinInformation = skinInfo
                Dim bones As Integer = skinInfo.NumberBones
                Dim oMatrices(0 To bones) As Microsoft.DirectX.Matrix
                Dim i1 As Integer
                ' Offset matrix i belongs to bone i, matching the index of mesh.Frames filled by
                ' SetupBoneMatrices.
                For i1 = 0 To bones - 1
                    oMatrices(i1) = skinInfo.GetBoneOffsetMatrix(i1)
                Next i1
                NewMesh.SetOffsetMatrices(oMatrices)

                ' Skinning failures are shown in a message box and swallowed, so the container is
                ' still returned.
                Try
                    GeometryContainerLayer.GenerateSkinnedMesh(NewMesh)
                Catch ex As SkinningNotSupportedException
                    MsgBox("Create: 1045. Skinning is not supported by the current system video driver.")
                Catch ex As TooManyInfluencesException
                    MsgBox("Create: 1045. To many influences. DirectX only supports a maximum of 4 influences")
                Catch ex As TooManyOperationsException
                    MsgBox("Create: 1045. To many Operations.")
                Catch ex As Direct3DXException
                    MsgBox("Create: 1045. Unknown Exception. Internal: " & ex.ToString)
                End Try

            Else
                ' Without skin information the attribute count comes from the original mesh.
                NewMesh.NumberAttributes = NewMesh.GetOriginalMesh().NumberAttributes
            End If

            ' The loader's adjacency stream is disposed here; the container keeps the adjacency
            ' computed above.
            If Not adjacency Is Nothing Then
                adjacency.Dispose()
            End If
            Return NewMesh
        End Function

    End Class
#End Region

End Class
