Imports Direct3d = Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX
Imports System.Drawing
Imports System.ComponentModel

'Generates random colors.
Public Class RandomColor
    'Used for random color generation.
    Friend Shared rnd As New Random

    'Generates a random color.
    Public Shared Function Generate() As System.Drawing.Color

        ' Black and White as ARGB integers are -16777216 and -1, and Next excludes its upper
        ' bound, so alpha is always 255 and any RGB except pure white can come out.
        Dim c1 As Integer = Color.Black.ToArgb(), c2 As Integer = Color.White.ToArgb()

        Return Color.FromArgb(rnd.Next(c1, c2))
    End Function
End Class
'STORES A LAYER FOR AN ANIMATION SEQUENCES
Public Class AnimationFrameLayer
    Inherits Direct3d.Frame
    'STORES THE NUMBER OF CHILDS OF THIS FRAME

    Friend NumberOfChilds1 As Integer
    'return frame's parent
    Friend Parent1 As AnimationFrameLayer = Nothing 'Frame that preceded this frame. points to the parent frame.
    Friend RootFrame As AnimationFrameLayer = Nothing 'Points to the top frame of the hierachy. the 2nd top if the toplevel frame is a dummy that stores the animation channels and the default pose
    'stores the reference circles for the bone
    Private JointCircles1(20) As FVFPositionColored, JointCircles2(20) As FVFPositionColored
    'stores the color of the bones
    Friend BoneCol As Color = RandomColor.Generate
    Public Property JointColor() As Color
        Get
            Return BoneCol
        End Get
        Set(ByVal value As System.Drawing.Color)
            Dim Index As Integer
            BoneCol = value
            For Index = 0 To Me.JointCircles1.Length - 1
                Me.JointCircles1(Index).Color = BoneCol
                Me.JointCircles2(Index).Color = BoneCol
            Next
        End Set
    End Property
    'stores the bone joint size
    Friend JointSize1 As Single = 1
    'when you set this, it will update the joint circles.
    Public Property JointSize() As Single
        Get
            Return JointSize1
        End Get
        Set(ByVal value As Single)

            Dim Mtx As Matrix, Angle As Single, X As Single, Z As Single, Index As Integer

            ' The circles are rebuilt only when the size changes, so setting the current size
            ' again leaves the points as they are.
            If value <> Me.JointSize1 Then

                Me.JointSize1 = value

                ' 21 points share 20 steps of 2*pi/20 (18 degrees), so the last point lands back
                ' on the first and the LineStrip closes the circle.
                Angle = (2 * Math.PI / (JointCircles1.Length - 1))
                Mtx = Matrix.Scaling(JointSize1)

                For Index = 0 To (JointCircles1.Length - 1)
                    X = (Math.Sin((Index * Angle)))
                    Z = (Math.Cos((Index * Angle)))
                    '(Y is always zero) and X and Z are calculated from the angle around the circle.
                    JointCircles1(Index).Position = Vector3.TransformCoordinate(New Vector3(X, 0, Z), Mtx)
                    ' The second circle uses (X, Z, 0), which puts it in the XY plane, at right
                    ' angles to the XZ circle above.
                    JointCircles2(Index).Position = Vector3.TransformCoordinate(New Vector3(X, Z, 0), Mtx)
                Next
            End If
        End Set
    End Property
    'Get and set the animation parent!
    <Browsable(False)> _
    Public Property Parent() As AnimationFrameLayer
        Get
            Return Me.Parent1
        End Get
        Set(ByVal value As AnimationFrameLayer)

            Parent1 = value

        End Set
    End Property
    <Browsable(False)> _
    Public ReadOnly Property ParentName() As String
        Get
            If Me.Parent1 IsNot Nothing Then
                Return Parent1.Name
            Else
                ' A frame without a parent reports the fixed text "No Parent".
                Return "No Parent"
            End If
        End Get
    End Property
    ' return whether this frame is the top
    <Browsable(False)> _
    Public ReadOnly Property IsRoot() As Boolean
        Get
            Return RootFrame Is Nothing
        End Get
    End Property


    Public Function GetChannelName(ByVal channelIndex As Integer) As String
        If channelIndex > Me.Channels1.Count - 1 Then
            Return ""
        Else
            Return Me.ChannelNames(channelIndex)
        End If
    End Function
    Public Function GetChannelIndex(ByVal ChannelName As String) As Integer
        Return Me.ChannelNames.IndexOf(ChannelName)
    End Function
    Public Sub RenameChannel(ByVal OldName As String, ByVal NewName As String)
        Dim indexOfOld As Integer
        indexOfOld = Me.ChannelNames.IndexOf(OldName)
        ' An unknown old name leaves all channel names unchanged.
        If indexOfOld >= 0 Then
            Me.ChannelNames(indexOfOld) = NewName
        End If

    End Sub
    ''' <summary>
    ''' The key lists of all channels, by channel index.
    ''' </summary>
    Friend ReadOnly Property Channels() As List(Of List(Of ScaleRotatePosition))
        Get
            Return Channels1
        End Get
    End Property
    'Get a channel.
    Default Public ReadOnly Property Channel(ByVal Index As Integer) As List(Of ScaleRotatePosition)
        Get

            If Channels1 Is Nothing Then Return Nothing

            ' An out-of-range index gives a new list that belongs to no channel, so keys added to
            ' it never reach the bone.
            If Index < 0 Or Index >= Channels1.Count Then
                Return New List(Of ScaleRotatePosition)
            End If
            Return Channels1(Index)
        End Get
    End Property
    'get channel from a name!
    Default Public ReadOnly Property Channel(ByVal ChannelName As String) As List(Of ScaleRotatePosition)
        Get
            ' Lookup by name returns the first channel with that name, or Nothing when none
            ' matches.
            Dim Index As Integer = Me.ChannelNames.IndexOf(ChannelName)
            If Index >= 0 Then
                Return Me.Channels1(Index)
            Else
                Return Nothing
            End If
        End Get
    End Property
    'If Insert index is greater than -1, then the animation key is inserted at that index.

    'Otherwise, is added at the end.
    Public Sub AddKey(ByVal ChannelIndex As Integer, ByVal Key As ScaleRotatePosition, Optional ByVal InsertIndex As Integer = -1)

        Dim I As ScaleRotatePosition, KeyPos As Integer

        Key.BoneName = Me.Name

        If InsertIndex > -1 Then
            ' An inserted key is not checked for an equal time and the list is not reordered, so
            ' the caller chooses where it sits.
            Channels1(ChannelIndex).Insert(InsertIndex, Key)
        Else

            KeyPos = 0
            For Each I In Me.Channels1(ChannelIndex)

                ' Times are matched exactly; a key at an existing time overwrites that key's
                ' values in place, but the stored key keeps its own BoneName and KeyIndex1.
                If I.Time = Key.Time Then

                    'Updating key at the same time
                    I.Position = Key.Position
                    I.Rotation = Key.Rotation
                    I.Scale = Key.Scale
                    I.ContainsPosition = Key.ContainsPosition
                    I.ContainsRotation = Key.ContainsRotation
                    I.ContainsScale = Key.ContainsScale
                    ' The keys are structures, so the edited copy has to be written back into the
                    ' list or the change is lost.
                    Me.Channels1(ChannelIndex)(KeyPos) = I

                    Exit Sub
                End If
                KeyPos += 1
            Next
            ' Appended keys are not sorted by time; OrganizeKeys puts them in order.
            Me.Channels1(ChannelIndex).Add(Key)
        End If

    End Sub
    Public Sub AddKey(ByVal ChannelName As String, ByVal Key As ScaleRotatePosition, Optional ByVal InsertIndex As Integer = -1)

        Dim I As ScaleRotatePosition, ChannelIndex As Integer, KeyPos As Integer

        Key.BoneName = Me.Name

        If ChannelName Is Nothing Then

            ' A missing or empty name always makes a new channel, numbered by the count before
            ' adding; with one channel present it becomes "Default1" at index 1.
            Me.ChannelNames.Add("Default" & Me.Channels1.Count.ToString)
            ChannelIndex = Me.Channels1.Count
            Me.Channels1.Add(New List(Of ScaleRotatePosition))

        ElseIf ChannelName = "" Then

            Me.ChannelNames.Add("Default" & Me.Channels1.Count.ToString)
            ChannelIndex = Me.Channels1.Count
            Me.Channels1.Add(New List(Of ScaleRotatePosition))

        ElseIf Not Me.ChannelNames.Contains(ChannelName) Then

            Me.ChannelNames.Add(ChannelName)
            Me.Channels1.Add(New List(Of ScaleRotatePosition))
            ChannelIndex = Me.Channels1.Count - 1

        Else

            ChannelIndex = Me.ChannelNames.IndexOf(ChannelName)

        End If

        If InsertIndex > -1 Then
            Channels1(ChannelIndex).Insert(InsertIndex, Key)
        Else

            KeyPos = 0
            For Each I In Me.Channels1(ChannelIndex)

                If I.Time = Key.Time Then

                    'Updating key at the same time
                    I.Position = Key.Position
                    I.Rotation = Key.Rotation
                    I.Scale = Key.Scale
                    I.ContainsPosition = Key.ContainsPosition
                    I.ContainsRotation = Key.ContainsRotation
                    I.ContainsScale = Key.ContainsScale
                    Me.Channels1(ChannelIndex)(KeyPos) = I

                    Exit Sub
                End If
                KeyPos += 1
            Next
            Me.Channels1(ChannelIndex).Add(Key)
        End If

    End Sub

    'returns the number of animation channels
    Public ReadOnly Property NumberOfChannels() As Integer
        Get
            If Channels1 Is Nothing Then Return 0
            Return Channels1.Count
        End Get
    End Property

    'returns the number of keys in the given channel
    Public ReadOnly Property NumberOfKeys(ByVal Channel As Integer) As Integer
        Get
            If Channels1 Is Nothing Then Return 0
            ' Channels past the end count as having no keys.
            If Channels1.Count <= Channel Then Return 0
            If Channels1(Channel) Is Nothing Then Return 0
            Return Channels1(Channel).Count
        End Get
    End Property

    'Get or set a key of a channel.
    Public Property Key(ByVal Channel As Integer, ByVal Index As Integer) As ScaleRotatePosition
        Get
            Return Channels1(Channel)(Index)
        End Get
        Set(ByVal value As ScaleRotatePosition)
            ' Keys written through this property are always stamped with this bone's name.
            value.BoneName = Me.Name
            Channels1(Channel)(Index) = value
        End Set
    End Property

    'Renames the channel at the given index.
    Public Sub RenameChannel(ByVal Name As String, ByVal ChannelIndex As Integer)
        Try
            ' An index outside the list leaves the names unchanged and raises nothing.
            Me.ChannelNames(ChannelIndex) = Name
        Catch ex As Exception
        End Try
    End Sub

    'stores the animation channels (as a list of lists of ScaleRotatePosition structs)
    Private Channels1 As New List(Of List(Of ScaleRotatePosition))
    'Stores the name of the channels
    Private ChannelNames As New List(Of String)

    'Add a channel, can contains empty set of values. Default channel name is "Default"..
    Public Sub AddChannel(ByVal Value() As ScaleRotatePosition, Optional ByVal ChannelName As String = "")

        Dim Index As Integer, ChannelIndex As Integer, A As ScaleRotatePosition
        'Adds a default channel

        If Value Is Nothing AndAlso Not Me.ChannelNames.Contains(ChannelName) Then

            If ChannelName = "" Then
                ' An unnumbered "Default" is added here even when the constructor's "Default"
                ' already exists; name lookups then return the first match.
                Me.ChannelNames.Add("Default")
            Else
                Me.ChannelNames.Add(ChannelName)
            End If
            Me.Channels1.Add(New List(Of ScaleRotatePosition))

            Return
        End If
        'Getting the channel

        If ChannelName Is Nothing Then
            Me.ChannelNames.Add("Default" & Me.Channels1.Count.ToString)
            ChannelIndex = Me.Channels1.Count
            Me.Channels1.Add(New List(Of ScaleRotatePosition))

        ElseIf ChannelName = "" Then

            Me.ChannelNames.Add("Default" & Me.Channels1.Count.ToString)
            ChannelIndex = Me.Channels1.Count
            Me.Channels1.Add(New List(Of ScaleRotatePosition))

        ElseIf Me.ChannelNames.Contains(ChannelName) Then

            ChannelIndex = Me.ChannelNames.IndexOf(ChannelName)

        Else

            Me.ChannelNames.Add(ChannelName)

            ChannelIndex = Me.Channels1.Count
            Me.Channels1.Add(New List(Of ScaleRotatePosition))

        End If

        'ADDING KEYS 

        If Value Is Nothing Then Return
        For Index = 0 To (Value.Length - 1)
            A = Value(Index)
            A.BoneName = Me.Name
            Me.Channels1(ChannelIndex).Add(A)
        Next

    End Sub

    Public Sub RemoveChannel(ByVal Channel As Integer)
        Try
            ' Each removal is tried on its own, so a failure in one list does not stop the other.
            Me.Channels1.RemoveAt(Channel)
        Catch ex As Exception
        End Try

        Try
            Me.ChannelNames.RemoveAt(Channel)
        Catch ex As Exception
        End Try
    End Sub
    'returns the first child of this frame
    <Browsable(False)> _
    Public Overloads ReadOnly Property FrameFirstChild() As AnimationFrameLayer
        Get
            Try
                ' A child or sibling that is not an AnimationFrameLayer reads as Nothing, so
                ' traversals stop at plain Direct3D frames.
                Return CType(MyBase.FrameFirstChild, AnimationFrameLayer)
            Catch ex As NullReferenceException
                Return Nothing
            Catch ex As InvalidCastException
                Return Nothing
            End Try
        End Get
    End Property
    <Browsable(False)> _
    Public Overloads ReadOnly Property FrameSibling() As AnimationFrameLayer
        Get
            'returns the next sibling frame 
            Try
                Return CType(MyBase.FrameSibling, AnimationFrameLayer)
            Catch ex As NullReferenceException
                Return Nothing
            Catch ex As InvalidCastException
                Return Nothing
            End Try
        End Get
    End Property

    'returns the number of child frames
    ReadOnly Property NumberOfChilds() As Integer
        Get
            Dim Sib As AnimationFrameLayer, Childs As Integer
            'returns the number of total childs of all the siblings.
            If Me.FrameFirstChild Is Nothing Then
                Return 0
            Else
                'Cycling into the siblings to get the total child number
                Sib = Me.FrameFirstChild.FrameSibling 'the first child should have only children
                While Sib IsNot Nothing
                    'Adding
                    Childs += Sib.NumberOfChilds
                    Sib = Sib.FrameSibling 'next child
                End While
                ' This adds this frame's own AppendChild count to the counts from every child, so
                ' it totals descendants added through AppendChild; a root with two children, one
                ' of which has a child, gives 3.
                Return Me.NumberOfChilds1 + Childs + Me.FrameFirstChild.NumberOfChilds
            End If
        End Get
    End Property

    'return frame's name
    Overloads Property Name() As String
        Get
            If MyBase.Name IsNot Nothing Then
                Return MyBase.Name
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)

            'REMOVING WITESPACES  
            Dim A As String = "", Index, Index2, Index3 As Integer, Key As ScaleRotatePosition

            If Value IsNot Nothing Then
                For Index = 0 To Value.Length - 1
                    If Char.IsWhiteSpace(Value.Chars(Index)) Then
                        Continue For
                    End If

                    ' Punctuation other than the underscore is dropped and whitespace is skipped,
                    ' so "Left Arm.01" becomes "LeftArm01" and Nothing becomes "".
                    If Char.IsPunctuation(Value.Chars(Index)) Then

                        If Value.Chars(Index) <> "_" Then
                            Continue For
                        Else
                            If Char.IsSymbol(Value.Chars(Index)) Then
                                If Value.Chars(Index) <> "_" Then
                                    Continue For
                                End If
                            End If
                        End If
                    End If
                    A += Value.Chars(Index)

                Next
            End If
            'IT WILL STRIP OUT ALL WHITESPACES
            MyBase.Name = A

            'UPDATING THE PARENT OF ALL CHILD SIBLINGS.
            If Me.FrameFirstChild IsNot Nothing Then

                Dim Sib As AnimationFrameLayer

                ' Renaming also points every direct child's Parent back at this frame.
                Sib = Me.FrameFirstChild

                While Sib IsNot Nothing
                    Sib.Parent = Me
                    Sib = Sib.FrameSibling
                End While

            End If

            'SETTING THE BONE NAME OF THE CHANNEL'S KEYS THAT HAVE NONE TO
            'EQUAL THE BONE'S NAME
            If Me.Channels1 IsNot Nothing Then

                For Index2 = 0 To Channels1.Count - 1

                    For Index3 = 0 To Channels1(Index2).Count - 1

                        ' Only keys with no bone name take the new name; keys already stamped with
                        ' the old name keep it.
                        If Channels1(Index2)(Index3).BoneName Is Nothing Or Channels1(Index2)(Index3).BoneName = "" Then
                            'We can not change the BoneName value directly inside a list.
                            Key = Channels1(Index2)(Index3)
                            Key.BoneName = MyBase.Name
                            Channels1(Index2)(Index3) = Key
                        End If

                    Next Index3
                Next Index2
            End If


        End Set
    End Property

#Region "Postion/Rotation/Scale/Matrix Modifiers/Accessors"
    'STORES THE NEXT COMBINED TRANSFORMATION MATRIX!
    Friend combined As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.Identity


    'to set the combined transformation matrix's position,

    'you simply extract the matrix's scaling, translation, and rotationfrom it.
    'then you set the position in the extracted matrix.
    'then reinsert it into the combined transformationmatrix.
    'when setting the combined position, it's tying the scale and rotationfrom the composite matrix.
    Public Property CombinedPosition() As Vector3
        Get
            Return CType(combined, Matrix).Position
        End Get
        Set(ByVal value As Vector3)
            ' The matrix is rebuilt from rotation, scale and the new translation, so only those
            ' three parts of the old combined matrix survive.
            Dim combinedMatrix As Matrix = Matrix.Identity, oldmatrix As Matrix
            oldmatrix = Me.CombinedTransformationMatrix

            combinedMatrix = Matrix.RotationQuaternion(oldmatrix.QuaternionRotation)
            combinedMatrix.Scale(Me.CombinedTransformationMatrix.ScaleComponents)
            combinedMatrix.Translate(value)

            Me.CombinedTransformationMatrix = combinedMatrix

        End Set

    End Property
    'to set this property, simply extract the scaling andtranslation from the combined transformation matrix.

    'then, define a new rotationmatrix using the newest rotationvector given.
    'then scale the resulting matrix using the old scaling element
    'then translate the resulting matrix using the old translation element
    'this preserves the scaling and translation components of the combined matrix.
    Public Property CombinedRotation() As Vector3

        Get
            Return CType(combined, Matrix).RotationVector
        End Get
        Set(ByVal value As Vector3)
            Dim combinedMatrix As Matrix = Matrix.Identity

            ' The old rotation is replaced while the current scale and position are read back from
            ' the combined matrix and kept.
            combinedMatrix.RotateYawPitchRoll(value.Y1, value.X1, value.Z1)
            combinedMatrix.Scale(Me.CombinedTransformationMatrix.ScaleComponents)
            combinedMatrix.Translate(Me.CombinedTransformationMatrix.Position)

            Me.CombinedTransformationMatrix = combinedMatrix
        End Set

    End Property


    Public Property CombinedScale() As Vector3
        Get
            Return CType(combined, Matrix).ScaleComponents
        End Get
        Set(ByVal value As Vector3)
            Dim combinedMatrix As Matrix = Matrix.Identity
            ' The new scale replaces the old one while rotation and position are taken from the
            ' current combined matrix.
            combinedMatrix = Matrix.RotationQuaternion(Me.CombinedTransformationMatrix.QuaternionRotation)
            combinedMatrix.Scale(value)
            combinedMatrix.Translate(Me.CombinedTransformationMatrix.Position)
            Me.CombinedTransformationMatrix = combinedMatrix

        End Set
    End Property

    <Browsable(False)> _
    Public Property CombinedTransformationMatrix() As Matrix
        Get
            Return combined
        End Get
        Set(ByVal value As Matrix)
            combined = value
        End Set
    End Property

    'stores the current BoneMatrix for children not the parent, for the parent is the World Matrix
    Friend p_World As Microsoft.DirectX.Matrix = Microsoft.DirectX.Matrix.Identity

    <Browsable(False)> _
    Overloads Property TransformationMatrix() As Microsoft.DirectX.Matrix
        Get
            If IsRoot Then
                Return MyBase.TransformationMatrix
            Else
                ' Non-root frames return their local matrix multiplied by their stored world
                ' matrix; the root returns its local matrix alone.
                Return MyBase.TransformationMatrix * p_World
            End If
        End Get
        Set(ByVal value As Microsoft.DirectX.Matrix)

            MyBase.TransformationMatrix = value

        End Set
    End Property

    'gets or sets the world matrix of this frame
    Public Property World() As Matrix
        Get
            Return p_World
        End Get
        Set(ByVal value As Matrix)
            p_World = value
        End Set
    End Property
    'REFERENCE TO THE GEOMETRY CONTAINER OF THIS FRAME..
    <Browsable(False)> _
    Overloads Property MeshContainer() As GeometryContainerLayer
        'if you plan to do animations with this frame, then set this property to the geometry
        Get
            Return CType(MyBase.MeshContainer, GeometryContainerLayer)
        End Get
        Set(ByVal value As GeometryContainerLayer)

            ' The container is linked back to this frame by name and reference before it is
            ' attached.
            If value IsNot Nothing Then
                value.AnimFrameName = Me.Name
                value.AnimFrameLink = Me
            End If
            MyBase.MeshContainer = value

        End Set
    End Property

    'WorldPose Matrix
    'this is time independant.
    'note that changing animation weights gives unexpected results when using the inverse of the combined transformation matrices.
    'so the skinning equations have to change.
    Friend Pose As Matrix = Matrix.Identity
    <Browsable(False)> _
    Public Property PoseMatrix() As Matrix
        Get
            'returns the binding pose matrix
            Return Me.Pose
        End Get
        Set(ByVal value As Matrix)
            Me.Pose = value
        End Set
    End Property
#End Region

#Region "Animation Properties and Methods"
    Public Sub New(Optional ByVal CreateEmptyChannel As Boolean = True)

        MyBase.TransformationMatrix = Microsoft.DirectX.Matrix.Identity

        ' The circles are filled only when the core exists and has been created; otherwise their
        ' positions stay zero until JointSize is set to something other than 1.
        If Not StrongInternals.CoreReference Is Nothing Then
            If StrongInternals.CoreReference.Created Then
                'Creating the bone's joint circles..
                Dim Index As Integer

                Dim RotationAngle As Single = ((2 * Math.PI / (JointCircles1.Length - 1)) * JointSize1)
                Dim BoneData As Matrix = Matrix.Scaling(JointSize1)
                Dim X As Single, Z As Single

                For Index = 0 To (JointCircles1.Length - 1)
                    X = (Math.Sin((Index * RotationAngle)))
                    Z = (Math.Cos((Index * RotationAngle)))


                    JointCircles1(Index).Position = Vector3.TransformCoordinate(New Vector3(X, 0, Z), BoneData)
                    JointCircles1(Index).Color = BoneCol
                    JointCircles2(Index).Position = Vector3.TransformCoordinate(New Vector3(X, Z, 0), BoneData)
                    JointCircles2(Index).Color = BoneCol

                Next
            End If
        End If
        'adding default channel
        Me.Channels1.Add(New List(Of ScaleRotatePosition))
        'adding default channel name

        Me.ChannelNames.Add("Default")

    End Sub
    'return the index of a key that resides on the given channel at the given time
    Public Function GetKeyIndex(ByVal Channel As Integer, ByVal time As Double) As Integer
        Dim Index As Integer

        ' With times 0, 10, 20 this returns 1 for time 5, 2 for time 10 and 2 for time 25: the
        ' first key later than the time, or else the last key. An empty channel gives -1.
        If Channel > Me.Channels1.Count - 1 Then Return -1

        'searching from the start
        While (Index < Me.Channels1(Channel).Count)
            'we are going through the list until we get an animation that exists before the given time
            Do While (Index < (Me.Channels1(Channel).Count - 1) And (Me.Channels1(Channel).Item(Index).Time <= time))
                Index += 1
            Loop

            'return the index of that animation
            Return Index
        End While
        Return Me.Channels1(Channel).Count - 1
    End Function
    'Remove a key!
    Public Function RemoveKey(ByVal Channel As Integer, ByVal KeyIndex As Integer) As Boolean
        Try
            ' A bad channel or key index returns False instead of raising.
            Me.Channels1(Channel).RemoveAt(KeyIndex)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
#End Region


#Region "Relationship Insertions!"

    'Searches the whole frame array provided for the frame given that you pass fro BoneName.
    Public Function Find(ByVal BoneName As String) As AnimationFrameLayer
        If BoneName = "" Then Return Nothing

        Try
            ' A match that is not an AnimationFrameLayer fails the cast and gives Nothing, as does
            ' an empty name.
            Dim A As Direct3d.Frame = Direct3d.Frame.Find(Me, BoneName)
            If A IsNot Nothing Then
                Return CType(A, AnimationFrameLayer)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Sub AddGeometryContainer(ByVal G As GeometryContainerLayer)
        'Searches in the frame's geometry container and add the one given as input to the chain.
        If Me.MeshContainer Is Nothing Then
            Me.MeshContainer = G
            Exit Sub
        ElseIf Me.MeshContainer.NextContainer Is Nothing Then
            ' Only the first container goes through the MeshContainer setter; containers further
            ' down the chain do not get the back-link to this frame.
            Me.MeshContainer.NextContainer = G
        Else
            Dim CurContainer As GeometryContainerLayer
            CurContainer = CType(Me.MeshContainer.NextContainer, GeometryContainerLayer)
            'searching the chain
            While (CurContainer.NextContainer IsNot Nothing)
                CurContainer = CType(CurContainer.NextContainer, GeometryContainerLayer)
            End While
            'adding container
            CurContainer.NextContainer = G
        End If

    End Sub

    'set a binding pose matrix.
    Public Sub SetBindingPose(ByVal Matrix As Matrix)
        'here, we will see:  Is the bone World Coordinates dependant
        'or is this another general saved matrix that is always the same. Actually, you want the binding
        'pose to remain dependant on the built in transformation matrix of the frame.  dependant on the
        'rotation at the bone's point of articulation.
        Me.Pose = Matrix
    End Sub




    'Appending the frame to a parent frame.
    Public Sub AppendChild(ByRef Bone As AnimationFrameLayer)
        'Will define the root frame as the Frame itself if it is the RootFram of that hierarchy.
        If RootFrame Is Nothing Then
            ' The top frame of a hierarchy has no RootFrame, and its children point at it, so
            ' RootFrame is always the topmost appended frame and IsRoot stays true only there.
            Bone.RootFrame = Me
        Else
            Bone.RootFrame = Me.RootFrame
        End If

        'Setting the parent's reference
        Bone.Parent1 = Me
        ' The counter is raised before the default name is built, so the first child gets number
        ' 1.
        Me.NumberOfChilds1 += 1 'increasing the childs number

        If Bone.Name Is Nothing Then
            ' The name setter strips spaces, so a child added third under "Hip" is named
            ' "HipChild3".
            Bone.Name = Me.Name & " Child " & Me.NumberOfChilds.ToString
        End If
        If Bone.Name = "" Then
            Bone.Name = Me.Name & " Child " & Me.NumberOfChilds.ToString
        End If
        'Inserting the frame in child.
        Direct3d.Frame.AppendChild(Me, Bone)
    End Sub

    'checking whether the given frame is a child of this frame.
    Public Function IsChild(ByVal Frame As AnimationFrameLayer) As Boolean
        If Me.FrameFirstChild Is Nothing Then Return False
        Dim TargetFrame As AnimationFrameLayer = Me.FrameFirstChild
        Do While TargetFrame IsNot Nothing
            ' Only direct children are checked, and the match is by name, not by reference.
            If TargetFrame.Name = Frame.Name Then Return True
            If TargetFrame.FrameSibling Is Nothing Then
                TargetFrame = Nothing
            Else
                TargetFrame = TargetFrame.FrameSibling
            End If
        Loop
        Return False
    End Function
    'checking whether the given frame is a child of this frame.
    Public Function IsChild(ByVal Frame As String) As Boolean
        Dim TargetFrame As AnimationFrameLayer

        If Me.FrameFirstChild Is Nothing Then Return False

        TargetFrame = Me.FrameFirstChild
        Do While TargetFrame IsNot Nothing
            If TargetFrame.Name = Frame Then Return True
            If TargetFrame.FrameSibling Is Nothing Then
                TargetFrame = Nothing
            Else
                TargetFrame = TargetFrame.FrameSibling
            End If
        Loop
        Return False
    End Function
    'check if the given frame is the parent.
    Public Function IsParent(ByVal Frame As AnimationFrameLayer) As Boolean
        If Me.Parent1 Is Nothing Then Return False
        ' The match is by name, so a different frame with the parent's name also counts.
        If Frame.Name = Me.Parent1.Name Then Return True
        Return False
    End Function
#End Region

#Region "keyframes information updates!"
    'Transforms the frame's animations from that channel using a transformation.  
    Public Sub TransformKeys(ByVal AnimationChannel As Integer, ByVal Transformation As Matrix)

        'Decompose the given matrix
        If AnimationChannel > Me.Channels1.Count Then Exit Sub

        Dim Pos As Vector3, Q As Quaternion, S As Vector3

        Matrix.MatrixDecompose(Transformation, Pos, Q, S)
        Dim L As List(Of ScaleRotatePosition) = Me.Channels1(AnimationChannel), Index As Integer, Key As ScaleRotatePosition
        For Index = 0 To L.Count - 1
            Key = L(Index)
            'Scaling Given Animation
            Key.Scale = Key.Scale * S
            L(Index) = Key
            'Rotation Given Animation
            Key = L(Index)
            Key.Rotation = Key.Rotation * Q
            L(Index) = Key
            'Given Position
            Key = L(Index)
            Key.Position = Key.Position * Pos
            L(Index) = Key
        Next
        L = Nothing
    End Sub
#End Region

#Region "Frame Information manipulation Subs"

    'Used to change the order in which the channel animations are accessed internally by the Timer Control
    Public Shared Sub OrganizeKeys(ByRef Bone As AnimationFrameLayer)
        Dim Iterator, SIndex, DIndex As Integer

        Dim Source, Destination As ScaleRotatePosition

        'Iterating the selected bone's channels
        For Iterator = 0 To Bone.NumberOfChannels - 1
            ' Every pair is compared, so this costs the square of the key count for each channel.
            For SIndex = 0 To Bone(Iterator).Count - 1
                For DIndex = 0 To Bone(Iterator).Count - 1
                    Source = Bone(Iterator)(SIndex)
                    Destination = Bone(Iterator)(DIndex)
                    'if the source time is less than the destination time and the source comes after the destination,
                    'move destination to the index of source, and source to the index of destination
                    If Source.Time < Destination.Time Then
                        If SIndex > DIndex Then
                            'we are re organizing
                            Destination.KeyIndex1 = SIndex
                            Bone.Channels1(Iterator)(SIndex) = Destination
                            'now set the source animation to have a keyindex of the dest index
                            Source.KeyIndex1 = DIndex
                            Bone.Channels1(Iterator)(DIndex) = Source
                        End If

                        'if source time is greater than destination time and the source comes first, swap them
                    ElseIf Source.Time > Destination.Time Then
                        If SIndex < DIndex Then
                            Source.KeyIndex1 = DIndex
                            Destination.KeyIndex1 = SIndex

                            Bone.Channels1(Iterator)(SIndex) = Destination
                            Bone.Channels1(Iterator)(DIndex) = Source
                        End If
                    End If


                Next
            Next
        Next

    End Sub


    Public Overrides Function ToString() As String
        Return Me.Name
    End Function

    'Will draw the bones with the first coordinates centered on the shape of the bones!
    Public Sub DrawBones()
        'kill the lights and color.

        Dim lighting As Boolean = StrongInternals.CoreReference.RenderManager.Lighting, ColorVertex As Boolean = StrongInternals.CoreReference.RenderManager.ColorVertex

        ' Lighting and vertex colouring are saved above and restored before the recursion, so each
        ' bone draws with lighting off and the caller's state returns afterwards.
        StrongInternals.CoreReference.RenderManager.Lighting = False
        StrongInternals.CoreReference.RenderManager.ColorVertex = True

        If Me.Parent1 IsNot Nothing Then
            ' Only rotation and translation go into BoneMtx, so the joint circles keep the size
            ' set by JointSize whatever scale the combined matrix holds.
            Dim Bones() As FVFPositionColored, BoneMtx As Matrix = Matrix.Identity, R As Vector3 = Me.CombinedTransformationMatrix.RotationVector
            'Creating the bones rotation.
            BoneMtx = Matrix.Multiply(BoneMtx, Matrix.RotationYawPitchRoll(R.Y, R.X, R.Z))
            'Translating the bones
            BoneMtx = Matrix.Multiply(BoneMtx, Matrix.Translation(Me.CombinedTransformationMatrix.Position))

            'Setting World Matrix.
            StrongInternals.CoreReference.World = BoneMtx
            'draw lines from the array of teh vertex positions , if you try to draw the same linesets you get funny results.
            StrongInternals.CoreReference.DrawLinesFromArray(Me.JointCircles1, Direct3d.PrimitiveType.LineStrip)

            '1-Drawing the 2 bone joint edges...
            StrongInternals.CoreReference.DrawLinesFromArray(Me.JointCircles2, Direct3d.PrimitiveType.LineStrip)


            ' The line vertices are already transformed into world space by BoneMtx, so the world
            ' matrix must be back to identity before they are drawn.
            StrongInternals.CoreReference.World = Matrix.Identity

            'Setting the extrusion lines, in essence maping out the bone to it's connections on either side.
            ReDim Bones(7)

            'Position of the bone is mapped out in the form of a series of lines linking points of the bone's joint circles to the parent's position.

            'the current updated pos
            Bones(0).Position = Vector3.TransformCoordinate(Me.JointCircles1(10).Position, BoneMtx)
            Bones(0).Color = Me.BoneCol

            'the parent's center
            Bones(1).Position = Vector3.TransformCoordinate(New Vector3(), CType(Me.Parent1.combined, Matrix))
            Bones(1).Color = Me.Parent1.BoneCol

            ' Circle points 10 and 20 sit at angles pi and 2*pi, so before transforming they are
            ' (0, 0, -size) and (0, 0, size).
            Bones(2).Position = Vector3.TransformCoordinate(Me.JointCircles1(20).Position, BoneMtx)
            Bones(2).Color = Me.BoneCol

            Bones(3).Position = Bones(1).Position
            Bones(3).Color = Bones(1).Color
            ' In the second circle point 5 gives (size, 0, 0) and point 15 gives (-size, 0, 0), so
            ' the four lines leave from four sides of the joint.
            Bones(4).Position = Vector3.TransformCoordinate(Me.JointCircles2(5).Position, BoneMtx)
            Bones(4).Color = Me.BoneCol

            Bones(5).Position = Bones(1).Position
            Bones(5).Color = Bones(1).Color
            Bones(6).Position = Vector3.TransformCoordinate(Me.JointCircles2(15).Position, BoneMtx)
            Bones(6).Color = Me.BoneCol

            Bones(7).Position = Bones(1).Position
            Bones(7).Color = Bones(1).Color

            'Bones
            StrongInternals.CoreReference.DrawLinesFromArray(Bones, Direct3d.PrimitiveType.LineList)
        Else
            ' A bone with no parent draws only its circles at its own combined position, with no
            ' lines.
            Dim BoneMtx As Matrix = Matrix.Identity
            'World Root Bone should be drawn at the world position.
            BoneMtx = Matrix.RotationQuaternion(Me.CombinedTransformationMatrix.QuaternionRotation)

            BoneMtx = Matrix.Multiply(BoneMtx, Matrix.Translation(Me.CombinedTransformationMatrix.Position))

            'Setting World Matrix.
            StrongInternals.CoreReference.World = BoneMtx
            'draw lines from the array of teh vertex positions , if you try to draw the same linesets you get funny results.
            StrongInternals.CoreReference.DrawLinesFromArray(Me.JointCircles1, Direct3d.PrimitiveType.LineStrip)

            StrongInternals.CoreReference.DrawLinesFromArray(Me.JointCircles2, Direct3d.PrimitiveType.LineStrip)
        End If

        StrongInternals.CoreReference.RenderManager.Lighting = lighting
        StrongInternals.CoreReference.RenderManager.ColorVertex = ColorVertex

        ' Siblings and then first children are drawn recursively, so one call on the top frame
        ' draws the whole hierarchy.
        Try
            If Me.FrameSibling IsNot Nothing Then
                Me.FrameSibling.DrawBones()
            End If

            If Me.FrameFirstChild IsNot Nothing Then
                Me.FrameFirstChild.DrawBones()
            End If
        Catch ex As InvalidOperationException
            MsgBox(Me.Name)
        End Try
    End Sub
#End Region

#Region "Scene Manager works"
#Region "Disposing Methods"
    ' Return whether this has been disposed
    Friend disposedvalue As Boolean

    ReadOnly Property Disposed() As Boolean
        Get
            Return disposedvalue
        End Get

    End Property


    Public Shared Sub Dispose(ByRef RootFrame As AnimationFrameLayer, Optional ByVal DisposeSiblings As Boolean = True)

        Dim TempFrame As AnimationFrameLayer
        'we setup all the frames to have a null parent.

        If RootFrame Is Nothing Then
            Exit Sub
        End If

        ' Only the first call can skip siblings; the recursive calls always pass True, so every
        ' lower level is disposed with its siblings.
        If DisposeSiblings Then
            Try
                If RootFrame.FrameSibling IsNot Nothing Then

                    TempFrame = RootFrame.FrameSibling
                    'disposing the frame Sibling's hierachy
                    Dispose(TempFrame, True)

                End If
            Catch ex As NullReferenceException
            End Try
        End If
        'we need a safe reach of the statement below

        If RootFrame Is Nothing Then Exit Sub
        Try
            If RootFrame.FrameFirstChild IsNot Nothing Then
                'disposing the frame First Chilld hierachy
                TempFrame = RootFrame.FrameFirstChild
                Dispose(TempFrame, True)
            End If

        Catch ex As NullReferenceException
        End Try

        If RootFrame Is Nothing Then Exit Sub
        ' The mesh container is detached before the frame is marked disposed and its parent link
        ' cleared.
        If RootFrame.MeshContainer IsNot Nothing AndAlso TypeOf RootFrame.MeshContainer Is GeometryContainerLayer Then
            'dereferencing the mehscontainer layer
            RootFrame.MeshContainer = Nothing
        End If


        If RootFrame IsNot Nothing Then
            RootFrame.disposedvalue = True
            RootFrame.Parent1 = Nothing
            ' RootFrame is passed ByRef, so the caller's variable is set to Nothing here.
            RootFrame = Nothing
        End If


    End Sub


#End Region

#End Region

End Class
