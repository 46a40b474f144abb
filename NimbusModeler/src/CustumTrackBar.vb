' Presents an animation timeline: a track bar whose positions are frames, next to a tree of the
' current animation's bones, channels and keys, with context-menu commands that edit them.
' SetScene derives the frame rate and frame count from scene time and ticks, and each user scroll
' raises AdvanceAnimation with the matching time in seconds. SetAnimation builds the tree, and
' AfterSelect records the selected node's indices and bone name in fields. The menu handlers read
' those fields to find bones by node name, change channels or keys, call anim.Refresh and rebuild
' the tree. Copy commands fill ChannelCopy or EntireChannelCopy, which the paste commands read
' later, so a copy must come before its paste. The scroll, validation, selection and property-grid
' handlers only take effect once Load has attached them.
Imports Nimbus

Public Class CustumTrackBar
    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' Holds the track value from the latest user scroll, written in Track_Scroll.
    ''' </summary>
    Private lastvalue As Integer = 0

    ''' <summary>
    ''' Private, so only code inside this class can handle it. MaxTrackValue raises it with a
    ''' CancelEventArgs that starts as False, and a handler that sets Cancel stops the new maximum
    ''' from being applied.
    ''' </summary>
    Private Event MaxFramesChanged(ByVal MaxValue As Integer, ByVal Cancel As System.ComponentModel.CancelEventArgs)
    ''' <summary>
    ''' Raised with the total time in seconds, which is frames divided by the frame rate, after
    ''' either input box passes validation. For example, 90 frames at 30 per second sends 3.0.
    ''' </summary>
    Public Event MaxTimeChanged(ByVal MaxValue As Double)

    ''' <summary>
    ''' Only the height change is sent: Width is 0 and Height is the new height minus the old one,
    ''' so collapsing gives a negative value.
    ''' </summary>
    Public Event Expanded(ByVal ExpandedSize As System.Drawing.Size)
    ''' <summary>
    ''' Raised on each user scroll with the time in seconds of the slider position, taken from
    ''' CurrentTimePosition.
    ''' </summary>
    Public Event AdvanceAnimation(ByVal Time As Double)

    Public Event ReverseAnimation(ByVal Time As Double)

    ''' <summary>
    ''' Frames per second, used as the divisor in every frame-to-time conversion in this class.
    ''' Together with the default NumberOfFrames it gives a two-second timeline until SetScene runs.
    ''' </summary>
    Private FramsXSecondvar As Integer = 30
    ''' <summary>
    ''' Frame count used as the track maximum. It is recomputed by SetScene and by MaxFrameInput
    ''' validation, and is combined with the frame rate to derive TimeAnim.
    ''' </summary>
    Private NumberOfFrames As Integer = 60

    ''' <summary>
    ''' Clipboard for one channel's keys. The copy command fills it with the source key objects
    ''' themselves, so the paste commands pass it through CopyOfKeys before inserting.
    ''' </summary>
    Private ChannelCopy As New List(Of ScaleRotatePosition)
    ''' <summary>
    ''' Clipboard for several channels, keyed first by bone name and then by channel name. Paste
    ''' matches target bones by name, so a bone renamed between copy and paste receives nothing.
    ''' </summary>
    Private EntireChannelCopy As New Dictionary(Of String, Dictionary(Of String, List(Of ScaleRotatePosition)))

    Private Sub CustumTrackBar_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' Centers the frame label. A 400-pixel client width and a 60-pixel label give Left = 200 -
        ' 30 = 170. The division yields a Double, which is rounded when stored in the Integer
        ' Left.
        CurrentFrame.Left = (Me.ClientRectangle.Width / 2) - (CurrentFrame.Width / 2)
    End Sub

    Private Sub CustumTrackBar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Repeats the centering on Resize, so the label stays centered whenever the width changes.
        CurrentFrame.Left = (Me.ClientRectangle.Width / 2) - (CurrentFrame.Width / 2)
    End Sub
    ''' <summary>
    ''' True while the tree is hidden. Button1_Click flips it before acting, so the first click
    ''' shows the tree.
    ''' </summary>
    Private buttonState As Boolean = True
    ''' <summary>
    ''' Every handler that uses this first checks for Nothing and Disposed. If either holds, it
    ''' empties the tree and grid instead of acting.
    ''' </summary>
    Friend anim As Nimbus.AnimationLayerRoot
    ''' <summary>
    ''' Kind of the node last selected. AfterSelect sets it, and PropertyValueChanged reads it to
    ''' decide whether a grid edit needs anim.Refresh. Its default of 0 matches no enum member.
    ''' </summary>
    Private selectedobjecttype2 As SelectedObjectType1


    ''' <summary>
    ''' Sets the timeline from scene values. The frame rate is one hundredth of the tick rate,
    ''' rounded by CInt: 4800 ticks gives 48 frames per second, and 2.5 seconds at 48 gives 120
    ''' frames. Tick rates of 50 or less give a rate of 0, since CInt rounds 0.5 to even.
    ''' </summary>
    Public Sub SetScene(ByVal AnimationTime As Double, ByVal TicksPerSecond As Integer)
        TimeAnim = AnimationTime

        ' Raised while the boxes and the track are set from code. The validators and Track_Scroll
        ' check it and do nothing until it is lowered at the end.
        ISInternal = True

        FramsXSecondvar = CInt(0.01 * TicksPerSecond)

        ' CInt rounds to the nearest whole frame: 1.01 seconds at 30 per second gives 30.3, stored
        ' as 30.
        NumberOfFrames = CInt(AnimationTime * FramsXSecondvar)

        FramesPerSecondInput.Text = FramsXSecondvar.ToString
        MaxFrameInput.Text = NumberOfFrames.ToString

        ' Maximum is set before Value is reset, so 0 is within range when it is assigned below.
        Track.Maximum = NumberOfFrames

        MaxFramesLebel.Text = NumberOfFrames.ToString
        ' Decimal.Round uses banker's rounding by default, so 2.12345 shows as 2.1234 and 2.12355
        ' as 2.1236.
        LabelAnimationTime.Text = "Animation Time: " & Decimal.Round(CDec(AnimationTime), 4).ToString
        ' Setting Value from code does not raise the track's Scroll event, so this reset sends no
        ' AdvanceAnimation.
        Track.Value = 0

        ISInternal = False
    End Sub

    ''' <summary>
    ''' Loads an animation into the tree. Passing Nothing clears the tree, the grid and anim.
    ''' Otherwise the menu items are shown or hidden by the animation's capabilities, and the tree
    ''' is rebuilt with one root node and every bone beneath it.
    ''' </summary>
    Public Sub SetAnimation(ByVal animation As Nimbus.AnimationLayerRoot)
        If animation Is Nothing Then
            AnimationSetView.Nodes.Clear()
            SelectedObjectProperties.SelectedObject = Nothing
            anim = Nothing
            Exit Sub
        End If

        ' The channel-editing items follow CanAddChannel as a group. An animation that refuses new
        ' channels therefore also hides delete, rename, unmix and whole-animation paste.
        If Not animation.CanAddChannel Then
            AddNewChannelToolStripMenuItem.Visible = False
            AddChannelsFromBVHFileToolStripMenuItem.Visible = False
            EntireAnimationToolStripMenuItem.Visible = False
            DeleteChannelToolStripMenuItem.Visible = False
            DeleteChannelToolStripMenuItem.Visible = False
            DisableChannelMixtToolStripMenuItem.Visible = False
            RenameAnimationChannelToolStripMenuItem.Visible = False
        Else
            RenameAnimationChannelToolStripMenuItem.Visible = True
            DisableChannelMixtToolStripMenuItem.Visible = True
            DeleteChannelToolStripMenuItem.Visible = True
            DeleteChannelToolStripMenuItem.Visible = True
            EntireAnimationToolStripMenuItem.Visible = True
            AddNewChannelToolStripMenuItem.Visible = True
            AddChannelsFromBVHFileToolStripMenuItem.Visible = True
        End If

        If Not animation.CanDeleteBone Then
            BonesToolStripMenuItem.Visible = False
        Else
            BonesToolStripMenuItem.Visible = True
        End If

        anim = animation
        ' The tree is cleared first, so the root added next is always at index 0.
        AnimationSetView.Nodes.Clear()

        Dim NewNode0 As TreeNode = New TreeNode(anim.Name, 2, 2)
        NewNode0.Name = anim.Name

        Dim newRootNode As Integer = AnimationSetView.Nodes.Add(NewNode0)
        ' The Tag strings Root, Bone, Channel and Key are what AfterSelect switches on. Root
        ' matches no Case there, so selecting the root clears the bone, channel and key selection.
        AnimationSetView.Nodes(newRootNode).Tag = "Root"


        RecursiveSetNodes(newRootNode, anim.ChildBone)
    End Sub

    ''' <summary>
    ''' Adds every bone reachable from Bone as a direct child of the root node. The tree is
    ''' therefore flat: a bone node's Index is its position in this walk, not its depth. Each bone
    ''' gets one node per channel, and each channel one node per key, so node indices match channel
    ''' and key indices in the model. Siblings are visited before the first child: a bone A with
    ''' child B and sibling C gives A, C, B.
    ''' </summary>
    Private Sub RecursiveSetNodes(ByVal AnimIndex As Integer, ByVal Bone As Nimbus.AnimationFrameLayer)
        ' Node Name is the bone name. The menu handlers later pass it to ChildBone.Find, so it
        ' must match the model name exactly.
        Dim NewNode As TreeNode = New TreeNode(Bone.Name, 4, 4)
        NewNode.Tag = "Bone"
        NewNode.Name = Bone.Name
        Dim BoneNodeIndex As Integer = AnimationSetView.Nodes(AnimIndex).Nodes.Add(NewNode)
        For I As Integer = 0 To Bone.NumberOfChannels - 1
            Dim NewChannelNode As New TreeNode(Bone.GetChannelName(I), 1, 1)
            NewChannelNode.Tag = "Channel"
            NewChannelNode.Name = Bone.GetChannelName(I)
            Dim ChannelIndex As Integer = AnimationSetView.Nodes(AnimIndex).Nodes(BoneNodeIndex).Nodes.Add(NewChannelNode)
            For K As Integer = 0 To Bone.Channel(I).Count - 1
                ' Key labels are numbered from 0 in list order, and key node K corresponds to item
                ' K of the channel list. DeleteKey relies on this to remove both at one index.
                Dim NewKeyNode As New TreeNode("Key " & K.ToString, 1, 1)
                NewKeyNode.Tag = "Key"
                NewKeyNode.Name = "Key " & K.ToString
                AnimationSetView.Nodes(AnimIndex).Nodes(BoneNodeIndex).Nodes(ChannelIndex).Nodes.Add(NewKeyNode)
            Next
        Next
        ' Sibling recursion comes before child recursion, the same order
        ' RecursivePerformActionOnBone uses.
        If Bone.FrameSibling IsNot Nothing Then
            RecursiveSetNodes(AnimIndex, Bone.FrameSibling)
        End If
        If Bone.FrameFirstChild IsNot Nothing Then
            RecursiveSetNodes(AnimIndex, Bone.FrameFirstChild)
        End If
    End Sub

    ''' <summary>
    ''' Drops the tree, the grid selection and the animation reference. The selection index fields
    ''' keep their values.
    ''' </summary>
    Public Sub ClearNodes()
        AnimationSetView.Nodes.Clear()
        SelectedObjectProperties.SelectedObject = Nothing
        anim = Nothing
    End Sub

    Private Sub AnimationSetView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles AnimationSetView.AfterLabelEdit
        ' Cancelling every label edit keeps node text equal to the model names. Bone renames go
        ' through RenameToolStripMenuItem_Click, which changes both.
        e.CancelEdit = True
    End Sub


    ''' <summary>
    ''' Selection state written by AfterSelect: the bone node's position under the root, the key's
    ''' position in its channel, the channel index and the root node index, with -1 for a level not
    ''' selected. Before the first selection they are all 0, so handlers that test for 0 or more act
    ''' on the first bone and channel.
    ''' </summary>
    Dim SelectedBoneIndex As Integer
    Dim SelectedKeyIndex As Integer
    Dim SelectedAnimationIndex As Integer
    Dim SelectedRootIndex As Integer
    ''' <summary>
    ''' Turns the selected node into selection fields by its Tag, walking up Parent links: a key's
    ''' parent is its channel, its grandparent its bone and its great-grandparent the root. The
    ''' property grid then shows the key object, the whole animation or the bone, and
    ''' selectedobjecttype2 records which.
    ''' </summary>
    Private Sub AnimationSetView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs)
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        Dim Bone As Nimbus.AnimationFrameLayer
        Select Case e.Node.Tag
            Case "Key"
                ' The bone is looked up by the grandparent node's Name, which is the bone name set
                ' by RecursiveSetNodes.
                Bone = anim.ChildBone.Find(e.Node.Parent.Parent.Name)


                SelectedKeyIndex = e.Node.Index
                SelectedAnimationIndex = e.Node.Parent.Index
                SelectedBoneIndex = e.Node.Parent.Parent.Index
                selectedBoneName = e.Node.Parent.Parent.Name
                SelectedRootIndex = e.Node.Parent.Parent.Parent.Index
                Me.selectedobjecttype2 = SelectedObjectType1.srt
                ' The grid gets the key object held in the channel list, so grid edits change the
                ' key in the model directly. PropertyValueChanged then refreshes the animation.
                SelectedObjectProperties.SelectedObject = Bone.Channel(SelectedAnimationIndex).Item(e.Node.Index)

            Case "Channel"
                SelectedObjectProperties.SelectedObject = anim
                ' Selecting a channel sets SelectedKeyIndex to -1, which disables DeleteKey until
                ' a key is chosen again.
                SelectedKeyIndex = -1
                SelectedAnimationIndex = e.Node.Index
                SelectedBoneIndex = e.Node.Parent.Index
                selectedBoneName = e.Node.Parent.Name
                SelectedRootIndex = e.Node.Parent.Parent.Index
                Me.selectedobjecttype2 = SelectedObjectType1.animationset


            Case "Bone"
                SelectedObjectProperties.SelectedObject = anim.ChildBone.Find(e.Node.Name)
                SelectedBoneIndex = e.Node.Index
                SelectedRootIndex = e.Node.Parent.Index
                SelectedAnimationIndex = -1
                SelectedKeyIndex = -1
                Me.selectedobjecttype2 = SelectedObjectType1.Bone


                selectedBoneName = e.Node.Name
            ' Reached for the root node. SelectedRootIndex keeps its previous value here, and the
            ' grid keeps whatever it last showed.
            Case Else
                selectedBoneName = ""
                SelectedBoneIndex = -1
                SelectedAnimationIndex = -1
                SelectedKeyIndex = -1
        End Select
    End Sub

    ''' <summary>
    ''' Starts at 1, so the field's default of 0 matches no member and grid edits made before any
    ''' key or channel selection trigger no refresh.
    ''' </summary>
    Private Enum SelectedObjectType1
        animationset = 1
        Bone = 2
        srt = 3
    End Enum

    ''' <summary>
    ''' Grid edits made while a key or channel is selected call anim.Refresh, so the animation
    ''' recomputes from the changed data. Edits on a bone selection, or with no selection yet, pass
    ''' through the Select Case without a refresh.
    ''' </summary>
    Private Sub SelectedObjectProperties_PropertyValueChanged(ByVal s As Object, ByVal e As System.Windows.Forms.PropertyValueChangedEventArgs)
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        Select Case Me.selectedobjecttype2
            Case SelectedObjectType1.srt
                anim.Refresh()
            Case SelectedObjectType1.animationset
                anim.Refresh()
        End Select
    End Sub

    Private ISInternal As Boolean
    ''' <summary>
    ''' Attached to Track.Scroll on Load, not by Handles. At frame 45 with 30 frames per second it
    ''' sends 1.5 seconds in AdvanceAnimation and shows that in the label next to the total time.
    ''' </summary>
    Private Sub Track_Scroll(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not ISInternal Then
            CurrentFrame.Text = Track.Value.ToString
            lastvalue = Track.Value

            RaiseEvent AdvanceAnimation(Me.CurrentTimePosition)

            LabelAnimationTime.Text = "Total Animation Time: " & Decimal.Round(CDec(TimeAnim), 4).ToString & "  Current Time Position: " & Decimal.Round(CDec(Me.CurrentTimePosition), 4).ToString

            ' Refresh repaints both labels at once, so they keep up while the slider is dragged.
            LabelAnimationTime.Refresh()
            CurrentFrame.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Total animation time in seconds. SetScene sets it, and both validators recompute it as
    ''' frames divided by rate; it is used for the label and for MaxTimeChanged.
    ''' </summary>
    Private TimeAnim As Double

    ''' <summary>
    ''' Reads or sets the track maximum in frames. A new value must be above Track.Minimum, and
    ''' anything else is ignored without notice. The setter leaves NumberOfFrames and TimeAnim
    ''' unchanged.
    ''' </summary>
    Public Property MaxTrackValue() As Integer
        Get
            Return Track.Maximum
        End Get
        Set(ByVal value As Integer)
            If value > Track.Minimum Then
                ' Cancel starts as False, so with no handler attached the new maximum is always
                ' applied.
                Dim e As New System.ComponentModel.CancelEventArgs(False)
                RaiseEvent MaxFramesChanged(value, e)
                If Not e.Cancel Then
                    Track.Maximum = value
                    MaxFrameInput.Text = Track.Maximum.ToString
                    MaxFramesLebel.Text = MaxFrameInput.Text
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Passes straight to the track. TrackBar throws ArgumentOutOfRangeException for a value
    ''' outside Minimum to Maximum. Setting it from code raises no Scroll, so no AdvanceAnimation is
    ''' sent.
    ''' </summary>
    Public Property Value() As Integer
        Get
            Return Track.Value
        End Get
        Set(ByVal value As Integer)
            Track.Value = value
        End Set
    End Property

    ''' <summary>
    ''' Frame rate in frames per second. The setter updates the field and the box text but does not
    ''' recompute TimeAnim or the track maximum.
    ''' </summary>
    Public Property FramsXSecond() As Integer
        Get
            Return FramsXSecondvar
        End Get
        Set(ByVal value As Integer)
            FramsXSecondvar = value
            ' The Integer is converted to String for Text by implicit conversion.
            FramesPerSecondInput.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Seconds at the slider position. "/" on two Integers gives a Double, so frame 45 at 30 per
    ''' second is 1.5, not 1. A rate of 0 gives an infinite or NaN result.
    ''' </summary>
    Public ReadOnly Property CurrentTimePosition() As Double
        Get
            Return Track.Value / FramsXSecondvar
        End Get
    End Property

    Public ReadOnly Property CurrentAnimationPeriod() As Double
        Get
            ' Length of the timeline in seconds: a maximum of 60 frames at 30 per second gives
            ' 2.0.
            Return Track.Maximum / FramsXSecondvar
        End Get
    End Property

    ''' <summary>
    ''' Replaces any character that Char.IsNumber rejects, including Backspace and the minus sign,
    ''' with Nothing. Pasted text skips this filter, so the Validating handler still parses the box.
    ''' </summary>
    Private Sub MaxFrameInput_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not Char.IsNumber(e.KeyChar) Then
            e.KeyChar = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Applies a typed frame count when focus leaves the box: the track maximum, NumberOfFrames and
    ''' TimeAnim follow it, and MaxTimeChanged is raised. Text that fails to parse cancels
    ''' validation, which keeps focus in the box.
    ''' </summary>
    Private Sub MaxFrameInput_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        If Not ISInternal Then
            Dim NumberOfFramesvalid As Integer
            If Integer.TryParse(MaxFrameInput.Text, NumberOfFramesvalid) Then
                ' A negative number can still arrive by pasting. It is made positive, so -90
                ' becomes 90 in both the box and the label.
                If NumberOfFramesvalid < 0 Then
                    NumberOfFramesvalid = 0 - NumberOfFramesvalid
                    MaxFrameInput.Text = NumberOfFramesvalid.ToString
                    MaxFramesLebel.Text = NumberOfFramesvalid.ToString
                End If

                NumberOfFrames = NumberOfFramesvalid
                Track.Maximum = NumberOfFrames
                ' 1/30 times 90 frames gives 3.0 seconds, up to floating rounding. The rate is
                ' read through the FramsXSecond property.
                TimeAnim = 1 / FramsXSecond * NumberOfFrames

                LabelAnimationTime.Text = "Total Animation Time: " & Decimal.Round(CDec(TimeAnim), 4).ToString & "Current Time: 0"

                RaiseEvent MaxTimeChanged(TimeAnim)
            Else
                e.Cancel = True
            End If

            ' Only a failed parse sets Cancel, so the label follows the box on every accepted
            ' value.
            If Not e.Cancel Then
                MaxFramesLebel.Text = MaxFrameInput.Text
            End If
        End If
    End Sub

    Private Sub FramesPerSecondInput_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not Char.IsNumber(e.KeyChar) Then
            e.KeyChar = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Applies a typed frame rate and recomputes the total time with the frame count unchanged: 60
    ''' frames at a new rate of 24 gives 2.5 seconds. The track maximum stays at 60, so changing the
    ''' rate changes the timeline's length in seconds, not in frames.
    ''' </summary>
    Private Sub FramesPerSecondInput_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' An empty box is refilled with the current rate before the parse, even while ISInternal
        ' is set, so the parse never sees empty text.
        If FramesPerSecondInput.Text = "" Then
            FramesPerSecondInput.Text = FramsXSecond.ToString
        End If
        If Not ISInternal Then
            Dim framesPerSec As Integer
            ' Text that fails to parse stays in the box without a Cancel, and the rate stays as it
            ' was.
            If Integer.TryParse(FramesPerSecondInput.Text, framesPerSec) AndAlso framesPerSec <> 0 Then
                If framesPerSec < 0 Then
                    framesPerSec = 0 - framesPerSec
                End If

                FramsXSecond = framesPerSec
                ' A rate of 0 is not accepted here, and the rate keeps its old value.
                TimeAnim = 1 / FramsXSecond * NumberOfFrames

                RaiseEvent MaxTimeChanged(TimeAnim)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raised with the name of a bone that RemoveBone removed.
    ''' </summary>
    Public Event BoneDeleted(ByVal BoneName As String)
    ''' <summary>
    ''' Raised after a bone rename, with the names before and after.
    ''' </summary>
    Public Event BoneRenamed(ByVal oldBoneName As String, ByVal newBoneName As String)

#Region "Context Menu Actions"


    ''' <summary>
    ''' Toggles the tree. Collapsing hides it and shrinks the control to just above
    ''' TableLayoutPanel1; expanding shows it and grows the control to just below the panel.
    ''' Expanded reports the height change: if the panel's top is 40, collapsing from 300 to 38
    ''' sends -262.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        buttonState = Not (buttonState)
        If buttonState Then
            Button1.BackgroundImage = My.Resources.edit_add
            Dim oldheight As Integer
            oldheight = Me.Height
            AnimationSetView.Visible = False
            Me.Height = TableLayoutPanel1.Top - 2
            RaiseEvent Expanded(New Size(0, Me.Height - oldheight))
        Else
            ' Layout is suspended while the tree becomes visible and then resumed with a forced
            ' layout pass, so the tree is laid out once before the height changes.
            AnimationSetView.SuspendLayout()
            AnimationSetView.Visible = True
            AnimationSetView.ResumeLayout(True)
            Button1.BackgroundImage = My.Resources.edit_remove
            Dim oldheight As Integer
            oldheight = Me.Height
            Me.Height = TableLayoutPanel1.Bottom + 2
            RaiseEvent Expanded(New Size(0, Me.Height - oldheight))
        End If
    End Sub

    Private Sub CustumTrackBar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The scroll, validation, selection and grid handlers are attached here rather than by
        ' Handles clauses, so none of them run before Load.
        AddAppropiateHandlersFix()
    End Sub

    ''' <summary>
    ''' Each AddHandler adds one more subscription, so calling this a second time would run every
    ''' handler twice per event.
    ''' </summary>
    Private Sub AddAppropiateHandlersFix()
        AddHandler SelectedObjectProperties.PropertyValueChanged, New PropertyValueChangedEventHandler(AddressOf SelectedObjectProperties_PropertyValueChanged)
        AddHandler Track.Scroll, New EventHandler(AddressOf Track_Scroll)
        AddHandler MaxFrameInput.KeyPress, New KeyPressEventHandler(AddressOf MaxFrameInput_KeyPress)
        AddHandler MaxFrameInput.Validating, New System.ComponentModel.CancelEventHandler(AddressOf MaxFrameInput_Validating)
        AddHandler FramesPerSecondInput.KeyPress, New KeyPressEventHandler(AddressOf FramesPerSecondInput_KeyPress)
        AddHandler FramesPerSecondInput.Validating, New System.ComponentModel.CancelEventHandler(AddressOf FramesPerSecondInput_Validating)
        AddHandler AnimationSetView.AfterSelect, New TreeViewEventHandler(AddressOf AnimationSetView_AfterSelect)
    End Sub

    ''' <summary>
    ''' Deletes the bone named by the last selection. When RemoveBone refuses, the user is told to
    ''' remove linked skin first. Either way, the tree is rebuilt through SetAnimation.
    ''' </summary>
    Private Sub DeleteBoneToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteBoneToolStripMenuItem1.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        If selectedBoneName <> "" Then
            If Not anim.RemoveBone(selectedBoneName) Then
                UIMessageBox.MessageBox("Can Not Delete", "The selected bone can not be removed until it's input connections are deleted. Please delete any skin linked to this bone or any of its child bones from the object before removing this bone.", MessageType.Information, "", "")
            Else
                ' BoneDeleted is raised only when RemoveBone succeeded.
                RaiseEvent BoneDeleted(selectedBoneName)
            End If

            ' SetAnimation clears the tree and rebuilds it from the model. The selection fields,
            ' including selectedBoneName, keep their old values.
            SetAnimation(anim)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the root's children from the model, so key and channel counts changed elsewhere
    ''' show up.
    ''' </summary>
    Private Sub RefreshKeysToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshKeysToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        AnimationSetView.Nodes(SelectedRootIndex).Nodes.Clear()
        RecursiveSetNodes(SelectedRootIndex, anim.ChildBone)
    End Sub

    ''' <summary>
    ''' Removes the selected key from both the model channel and the tree. Both removals use the
    ''' same indices, which holds because RecursiveSetNodes builds key nodes in list order.
    ''' </summary>
    Private Sub DeleteKeyToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DeleteKeyToolStripMenuItem1.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If

        ' After a channel, bone or root selection SelectedKeyIndex is -1, so the command acts only
        ' while a key is the last selection.
        If Not selectedBoneName = "" And SelectedKeyIndex >= 0 And SelectedAnimationIndex >= 0 Then
            anim.ChildBone.Find(selectedBoneName).Channel(SelectedAnimationIndex).RemoveAt(SelectedKeyIndex)
            ' The remaining key nodes keep their labels. Deleting Key 1 of three leaves Key 0 and
            ' Key 2 until the tree is rebuilt, while their list positions are now 0 and 1.
            AnimationSetView.Nodes(SelectedRootIndex).Nodes(SelectedBoneIndex).Nodes(SelectedAnimationIndex).Nodes.RemoveAt(SelectedKeyIndex)

            selectedobjecttype2 = SelectedObjectType1.animationset
            ' With SelectedKeyIndex at -1, a second click does nothing until another key is
            ' selected.
            SelectedKeyIndex = -1
            anim.Refresh()
        End If
    End Sub
    ''' <summary>
    ''' Asks for a channel name, adds an empty channel of that name to every bone under the selected
    ''' root, then rebuilds the tree. The prompt repeats while the name is empty or matches a
    ''' top-level node name, which is only the root's animation name. Cancel on a repeated prompt
    ''' ends the command.
    ''' </summary>
    Private Sub AddNewChannelToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AddNewChannelToolStripMenuItem.Click
        Dim IsValid As Boolean
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        Dim AnimName As String = ""
        Dim Result As DialogResult = TextInputBox.ShowInputBoxModal(Me.ParentForm, "Animation Channel Name:", AnimName, "Ok", "Cancel", True, False)

        If Result = DialogResult.OK Then
            If AnimName Is Nothing Or AnimName = "" Then IsValid = False

            ' The first entry is also tested here. An empty first entry keeps the loop running,
            ' while a nonempty first entry that is not a top-level node name skips it. Each pass
            ' asks again and sets IsValid, so an empty entry followed by Walk leaves the loop with
            ' Walk.
            While (AnimName Is Nothing OrElse AnimName = "" OrElse AnimationSetView.Nodes.ContainsKey(AnimName)) And Result <> DialogResult.Cancel And Not IsValid
                Result = TextInputBox.ShowInputBoxModal(Me.ParentForm, "Animation Channel Name:", AnimName, "Ok", "Cancel", True, False)

                If Result = DialogResult.Cancel Then Exit Sub

                If AnimName Is Nothing Or AnimName = "" Then
                    IsValid = False
                Else
                    If AnimationSetView.Nodes.ContainsKey(AnimName) Then
                        IsValid = False
                    Else
                        IsValid = True
                    End If
                End If

            End While
            ' Each bone node's Name is looked up in the model. AddChannel gets Nothing for the
            ' keys, so the new channel starts empty.
            If SelectedRootIndex >= 0 Then
                'add a channel to child node
                For I As Integer = 0 To AnimationSetView.Nodes(SelectedRootIndex).Nodes.Count - 1
                    anim.ChildBone.Find(AnimationSetView.Nodes(SelectedRootIndex).Nodes(I).Name).AddChannel(Nothing, AnimName)
                Next
                anim.Refresh()
                AnimationSetView.Nodes(SelectedRootIndex).Nodes.Clear()
                RecursiveSetNodes(SelectedRootIndex, anim.ChildBone)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected channel index from the selected bone only; other bones keep their
    ''' channel at that index.
    ''' </summary>
    Private Sub FromSelectedBoneToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FromSelectedBoneToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        If SelectedRootIndex >= 0 And SelectedAnimationIndex >= 0 Then
            anim.ChildBone.Find(AnimationSetView.Nodes(SelectedRootIndex).Nodes(SelectedBoneIndex).Name).RemoveChannel(SelectedAnimationIndex)
            anim.Refresh()
            AnimationSetView.Nodes(SelectedRootIndex).Nodes.Clear()
            RecursiveSetNodes(SelectedRootIndex, anim.ChildBone)
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected channel index from every bone under the root, so a channel that
    ''' AddNewChannel gave to all bones leaves all of them.
    ''' </summary>
    Private Sub EntireChanelToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EntireChanelToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        If SelectedRootIndex >= 0 And SelectedAnimationIndex >= 0 Then
            For I As Integer = 0 To AnimationSetView.Nodes(SelectedRootIndex).Nodes.Count - 1
                anim.ChildBone.Find(AnimationSetView.Nodes(SelectedRootIndex).Nodes(I).Name).RemoveChannel(SelectedAnimationIndex)
            Next
            anim.Refresh()
            AnimationSetView.Nodes(SelectedRootIndex).Nodes.Clear()
            RecursiveSetNodes(SelectedRootIndex, anim.ChildBone)
        End If
    End Sub

    Private Sub SetActiveToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SetActiveToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        If SelectedRootIndex >= 0 And SelectedAnimationIndex >= 0 Then
            ' Makes the selected channel's index the animation's current index.
            anim.CurrentAnimationIndex = SelectedAnimationIndex
        End If
    End Sub

    Private Sub MixChannelToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MixChannelToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        ' The mixer is shown modally over the parent form and is disposed by Using when it closes.
        Using NewTrackMixer As New TrackMixer
            NewTrackMixer.SetAnim(anim)
            NewTrackMixer.ShowDialog(Me.ParentForm)
        End Using
    End Sub

    Private Sub DisableChannelMixtToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DisableChannelMixtToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        anim.UnMixAnimation(0)
    End Sub

    ''' <summary>
    ''' Shifts every key of the selected channel in the selected bone by an entered number of
    ''' seconds. Text that fails to parse leaves Val at 0, which shifts nothing, and a negative
    ''' entry ends the command.
    ''' </summary>
    Private Sub CurrentBoneChannelToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrentBoneChannelToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        If SelectedRootIndex >= 0 And SelectedAnimationIndex >= 0 And SelectedBoneIndex >= 0 Then
            Dim BoneVal As Nimbus.AnimationFrameLayer = anim.ChildBone.Find(AnimationSetView.Nodes(SelectedRootIndex).Nodes(SelectedBoneIndex).Name)
            If BoneVal IsNot Nothing Then
                Dim AnimName As String = ""
                Dim Result As DialogResult = TextInputBox.ShowInputBoxModal(Me.ParentForm, "Animation Offset Start Time:", AnimName, "Ok", "Cancel", False, True)
                If Result = DialogResult.OK Then
                    Dim Val As Double
                    Double.TryParse(AnimName, Val)

                    If Val < 0 Then
                        Exit Sub
                    End If
                    ' Val is boxed into the delegate's Object parameter and converted back to
                    ' Double for AddTimeOffsetAction. That method reads the channel index from
                    ' SelectedAnimationIndex.
                    Dim Action As New PerformActionOnBone(AddressOf AddTimeOffsetAction)
                    Action.Invoke(BoneVal, Val)
                    anim.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same prompt and checks as the bone-only version, but the shift runs on every bone from
    ''' anim.ChildBone down, each at the same channel index. The selected bone only has to exist.
    ''' </summary>
    Private Sub EntireAnimationChannelToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EntireAnimationChannelToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        If SelectedRootIndex >= 0 And SelectedAnimationIndex >= 0 And SelectedBoneIndex >= 0 Then
            Dim BoneVal As Nimbus.AnimationFrameLayer = anim.ChildBone.Find(AnimationSetView.Nodes(SelectedRootIndex).Nodes(SelectedBoneIndex).Name)
            If BoneVal IsNot Nothing Then
                Dim AnimName As String = ""
                Dim Result As DialogResult = TextInputBox.ShowInputBoxModal(Me.ParentForm, "Animation Offset Start Time:", AnimName, "Ok", "Cancel", False, True)
                If Result = DialogResult.OK Then
                    Dim Val As Double
                    Double.TryParse(AnimName, Val)

                    If Val < 0 Then
                        Exit Sub
                    End If
                    Dim Action As New PerformActionOnBone(AddressOf AddTimeOffsetAction)
                    RecursivePerformActionOnBone(anim.ChildBone, Action, Val)
                    anim.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds the offset to each key's Time in place: keys at 0 and 1 with an offset of 0.5 become
    ''' 0.5 and 1.5. The channel index comes from the SelectedAnimationIndex field and is the same
    ''' for every bone.
    ''' </summary>
    Private Sub AddTimeOffsetAction(ByVal Bone As Nimbus.AnimationFrameLayer, ByVal OtherInfo As Double)
        For I As Integer = 0 To Bone.Channel(SelectedAnimationIndex).Count - 1
            Bone.Channel(SelectedAnimationIndex).Item(I).Time += OtherInfo
        Next
    End Sub

#Region "AnimationActions"


    ''' <summary>
    ''' Multiplies each key's Time by the factor: keys at 0.5 and 1 with factor 2 become 1 and 2. A
    ''' factor of 0, which unparsable text also produces, passes the caller's negative check and
    ''' sets every Time to 0.
    ''' </summary>
    Private Sub ScaleTimeAction(ByVal Bone As Nimbus.AnimationFrameLayer, ByVal OtherInfo As Double)
        For I As Integer = 0 To Bone.Channel(SelectedAnimationIndex).Count - 1
            Bone.Channel(SelectedAnimationIndex).Item(I).Time *= OtherInfo
        Next
    End Sub

    ''' <summary>
    ''' Callback that RecursivePerformActionOnBone runs on each bone. OtherInfo carries the action's
    ''' argument as Object and is converted to the handler's own parameter type when it runs.
    ''' </summary>
    Private Delegate Sub PerformActionOnBone(ByVal Bone As Nimbus.AnimationFrameLayer, ByVal OtherInfo As Object)

    ''' <summary>
    ''' Runs Action on Bone, then on its sibling chain, then on its first child, covering every bone
    ''' reachable from the start in the same order as RecursiveSetNodes. Recursion depth grows with
    ''' the length of sibling chains as well as with tree depth.
    ''' </summary>
    Private Sub RecursivePerformActionOnBone(ByVal Bone As Nimbus.AnimationFrameLayer, ByVal Action As PerformActionOnBone, ByVal OtherInfo As Object)
        Action.Invoke(Bone, OtherInfo)
        If Bone.FrameSibling IsNot Nothing Then
            RecursivePerformActionOnBone(Bone.FrameSibling, Action, OtherInfo)
        End If
        If Bone.FrameFirstChild IsNot Nothing Then
            RecursivePerformActionOnBone(Bone.FrameFirstChild, Action, OtherInfo)
        End If
    End Sub

    ''' <summary>
    ''' Scales the key times of the selected channel index across all bones by an entered factor.
    ''' The selected bone only has to be found for the command to go ahead.
    ''' </summary>
    Private Sub ScaleAnimationTimeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ScaleAnimationTimeToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        If SelectedRootIndex >= 0 And SelectedAnimationIndex >= 0 And SelectedBoneIndex >= 0 Then
            Dim BoneVal As Nimbus.AnimationFrameLayer = anim.ChildBone.Find(AnimationSetView.Nodes(SelectedRootIndex).Nodes(SelectedBoneIndex).Name)
            If BoneVal IsNot Nothing Then
                Dim AnimName As String = ""
                Dim Result As DialogResult = TextInputBox.ShowInputBoxModal(Me.ParentForm, "Scale Animation by:", AnimName, "Ok", "Cancel", False, True)
                If Result = DialogResult.OK Then
                    Dim Val As Double
                    Double.TryParse(AnimName, Val)

                    If Val < 0 Then
                        Exit Sub
                    End If
                    Dim Action As New PerformActionOnBone(AddressOf ScaleTimeAction)
                    RecursivePerformActionOnBone(anim.ChildBone, Action, Val)
                    anim.Refresh()
                End If
            End If
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Merges BVH channels by walking both hierarchies in step. Each file has its own Try, so a
    ''' file that fails is skipped and the rest still load. The outer Try reports dialog and
    ''' settings errors.
    ''' </summary>
    Private Sub FollowBoneHierarchyToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FollowBoneHierarchyToolStripMenuItem1.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        ' A channel or key must be selected first. Without one, the command shows a message and
        ' stops.
        If SelectedAnimationIndex < 0 Then
            UIMessageBox.MessageBox("Animation", "Please, select any Animation Set from any Bone to import keys from this bvh file to all bones using the animation set index selected.", MessageType.Information, "ok", "")
            Exit Sub
        End If
        Try
            Dim dresult As DialogResult
            Dim ofd As New OpenFileDialog
            ofd.AddExtension = True
            ofd.CheckFileExists = True
            ofd.CheckPathExists = True
            ofd.Filter = "Biovision File Format (*.bvh)|*.bvh"
            ofd.FilterIndex = 0
            ofd.Multiselect = True
            ' The dialog opens in the folder remembered from the last import. After a choice, the
            ' first file's folder is saved there with a trailing backslash.
            ofd.InitialDirectory = My.MySettings.Default.LastImportFilePath
            ofd.RestoreDirectory = True
            dresult = ofd.ShowDialog
            If dresult = Windows.Forms.DialogResult.OK Then
                If ofd.FileNames.Length > 0 Then
                    My.MySettings.Default.LastImportFilePath = IO.Path.GetDirectoryName(ofd.FileNames(0)) & "\"
                    My.MySettings.Default.Save()
                    For I As Integer = 0 To ofd.FileNames.Length - 1
                        ' newAnim is declared inside the loop with an explicit Nothing, so each
                        ' file starts with no editor and the Finally can tell whether one was
                        ' created.
                        Dim newAnim As AnimationEditor = Nothing
                        Try
                            'Load a bvh file (Optimized Animation Set, always uses one Animation Set index)
                            newAnim = New AnimationEditor
                            newAnim.FromBVHFile(ofd.FileNames(I))
                            newAnim.JointSize = CSng(My.Settings.JointSize)

                            ' The imported animation is set to the scene's tick rate before
                            ' merging, and the scene's maximum time grows to cover the longest
                            ' imported animation.
                            If newAnim.TicksPerSecond <> Globals.NimbusScene.TicksPerSecond Then
                                newAnim.TicksPerSecond = Globals.NimbusScene.TicksPerSecond
                            End If
                            If newAnim.GetTotalAnimationTime > Globals.NimbusScene.MaxAnimationTime Then
                                Globals.NimbusScene.MaxAnimationTime = newAnim.GetTotalAnimationTime
                            End If
                            ' Channels are paired by walking both bone trees side by side, not by
                            ' bone name.
                            RecursiveMergeAnimationsToEndHierarchy(newAnim.ChildBone, anim.ChildBone)
                            anim.Refresh()
                            ' The tree is rebuilt after each file, so a later failure still leaves
                            ' earlier imports shown.
                            AnimationSetView.Nodes(SelectedRootIndex).Nodes.Clear()
                            RecursiveSetNodes(SelectedRootIndex, anim.ChildBone)
                            newAnim.Dispose()
                            ' Setting newAnim to Nothing after Dispose keeps the Finally from
                            ' disposing it a second time. When an exception skips these lines, the
                            ' Finally disposes it instead.
                            newAnim = Nothing
                        Catch ex As Exception
                            UIMessageBox.MessageBox("Animation", "Could not import " & ofd.FileNames(I) & ": " & ex.Message, MessageType.Information, "ok", "")
                        Finally
                            If newAnim IsNot Nothing Then newAnim.Dispose()
                        End Try

                    Next
                    ' Runs once after all files. It resets the timeline from the possibly longer
                    ' scene time and moves the slider back to frame 0.
                    SetScene(Globals.NimbusScene.MaxAnimationTime, Globals.NimbusScene.TicksPerSecond)
                End If
            End If
        Catch ex As Exception
            UIMessageBox.MessageBox("Animation", ex.Message, MessageType.Information, "ok", "")
        End Try
    End Sub

    ''' <summary>
    ''' Imports BVH files with the same guard, dialog and per-file error handling as the hierarchy
    ''' command. It merges by bone name through RecursiveMergeAnimationsToEnd, which appends keys to
    ''' existing channels.
    ''' </summary>
    Private Sub ExactBoneNamesToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExactBoneNamesToolStripMenuItem1.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        If SelectedAnimationIndex < 0 Then
            UIMessageBox.MessageBox("Animation", "Please, select any Animation Set from any Bone to import keys from this bvh file to all bones using the animation set index selected.", MessageType.Information, "ok", "")
            Exit Sub
        End If
        Try
            Dim dresult As DialogResult
            Dim ofd As New OpenFileDialog
            ofd.AddExtension = True
            ofd.CheckFileExists = True
            ofd.CheckPathExists = True
            ofd.Filter = "Biovision File Format (*.bvh)|*.bvh"
            ofd.FilterIndex = 0
            ofd.Multiselect = True
            ofd.InitialDirectory = My.MySettings.Default.LastImportFilePath
            ofd.RestoreDirectory = True
            dresult = ofd.ShowDialog
            If dresult = Windows.Forms.DialogResult.OK Then
                If ofd.FileNames.Length > 0 Then
                    My.MySettings.Default.LastImportFilePath = IO.Path.GetDirectoryName(ofd.FileNames(0)) & "\"
                    My.MySettings.Default.Save()
                    For I As Integer = 0 To ofd.FileNames.Length - 1
                        Dim newAnim As AnimationEditor = Nothing
                        Try
                            'Load a bvh file (Optimized Animation Set, always uses one Animation Set index)
                            newAnim = New AnimationEditor
                            newAnim.FromBVHFile(ofd.FileNames(I))
                            newAnim.JointSize = CSng(My.Settings.JointSize)

                            If newAnim.TicksPerSecond <> Globals.NimbusScene.TicksPerSecond Then
                                newAnim.TicksPerSecond = Globals.NimbusScene.TicksPerSecond
                            End If
                            If newAnim.GetTotalAnimationTime > Globals.NimbusScene.MaxAnimationTime Then
                                Globals.NimbusScene.MaxAnimationTime = newAnim.GetTotalAnimationTime
                            End If
                            ' RecursiveMergeAnimationsToEnd appends into the channel at
                            ' SelectedAnimationIndex, which the check above guarantees is 0 or
                            ' more.
                            RecursiveMergeAnimationsToEnd(newAnim.ChildBone)
                            anim.Refresh()
                            AnimationSetView.Nodes(SelectedRootIndex).Nodes.Clear()
                            RecursiveSetNodes(SelectedRootIndex, anim.ChildBone)
                            newAnim.Dispose()
                            newAnim = Nothing
                        Catch ex As Exception
                            UIMessageBox.MessageBox("Animation", "Could not import " & ofd.FileNames(I) & ": " & ex.Message, MessageType.Information, "ok", "")
                        Finally
                            If newAnim IsNot Nothing Then newAnim.Dispose()
                        End Try

                    Next
                    SetScene(Globals.NimbusScene.MaxAnimationTime, Globals.NimbusScene.TicksPerSecond)
                End If
            End If
        Catch ex As Exception
            UIMessageBox.MessageBox("Animation", ex.Message, MessageType.Information, "ok", "")
        End Try

    End Sub

    ''' <summary>
    ''' Walks FirstBone and SecondBone in step and adds each nonempty channel of FirstBone to
    ''' SecondBone under the same name; empty channels are skipped. Recursion follows a sibling or
    ''' child only when both trees have one, so extra bones on either side are ignored.
    ''' </summary>
    Private Sub RecursiveMergeAnimationsToEndHierarchy(ByVal FirstBone As AnimationFrameLayer, ByVal SecondBone As AnimationFrameLayer)
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        If FirstBone IsNot Nothing Then
            For I As Integer = 0 To FirstBone.NumberOfChannels - 1
                If FirstBone.Channel(I).Count > 0 Then
                    ' ToArray copies the list, not the key objects, so the added channel holds the
                    ' same keys as the imported animation.
                    SecondBone.AddChannel(FirstBone.Channel(I).ToArray, FirstBone.GetChannelName(I))
                End If
            Next
        End If
        If SecondBone.FrameSibling IsNot Nothing And FirstBone.FrameSibling IsNot Nothing Then
            RecursiveMergeAnimationsToEndHierarchy(FirstBone.FrameSibling, SecondBone.FrameSibling)
        End If
        If SecondBone.FrameFirstChild IsNot Nothing And FirstBone.FrameFirstChild IsNot Nothing Then
            RecursiveMergeAnimationsToEndHierarchy(FirstBone.FrameFirstChild, SecondBone.FrameFirstChild)
        End If
    End Sub

    ''' <summary>
    ''' Imports BVH files and merges by bone name through RecursiveMergeAnimations, which adds each
    ''' imported channel under a new name when its name is taken. No channel selection is needed.
    ''' </summary>
    Private Sub ExactBoneNamesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExactBoneNamesToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        Try
            Dim dresult As DialogResult
            Dim ofd As New OpenFileDialog
            ofd.AddExtension = True
            ofd.CheckFileExists = True
            ofd.CheckPathExists = True
            ofd.Filter = "Biovision File Format (*.bvh)|*.bvh"
            ofd.FilterIndex = 0
            ofd.Multiselect = True
            ofd.InitialDirectory = My.MySettings.Default.LastImportFilePath
            ofd.RestoreDirectory = True
            dresult = ofd.ShowDialog
            If dresult = Windows.Forms.DialogResult.OK Then
                If ofd.FileNames.Length > 0 Then
                    My.MySettings.Default.LastImportFilePath = IO.Path.GetDirectoryName(ofd.FileNames(0)) & "\"
                    My.MySettings.Default.Save()
                    For I As Integer = 0 To ofd.FileNames.Length - 1
                        Dim newAnim As AnimationEditor = Nothing
                        Try
                            'Load a bvh file (Optimized Animation Set, always uses one Animation Set index)
                            newAnim = New AnimationEditor
                            newAnim.FromBVHFile(ofd.FileNames(I))
                            newAnim.JointSize = CSng(My.Settings.JointSize)

                            If newAnim.TicksPerSecond <> Globals.NimbusScene.TicksPerSecond Then
                                newAnim.TicksPerSecond = Globals.NimbusScene.TicksPerSecond
                            End If
                            If newAnim.GetTotalAnimationTime > Globals.NimbusScene.MaxAnimationTime Then
                                Globals.NimbusScene.MaxAnimationTime = newAnim.GetTotalAnimationTime
                            End If
                            RecursiveMergeAnimations(newAnim.ChildBone)
                            anim.Refresh()
                            AnimationSetView.Nodes(SelectedRootIndex).Nodes.Clear()
                            RecursiveSetNodes(SelectedRootIndex, anim.ChildBone)
                            newAnim.Dispose()
                            newAnim = Nothing
                        Catch ex As Exception
                            UIMessageBox.MessageBox("Animation", "Could not import " & ofd.FileNames(I) & ": " & ex.Message, MessageType.Information, "ok", "")
                        Finally
                            If newAnim IsNot Nothing Then newAnim.Dispose()
                        End Try

                    Next
                    SetScene(Globals.NimbusScene.MaxAnimationTime, Globals.NimbusScene.TicksPerSecond)
                End If
            End If
        Catch ex As Exception
            UIMessageBox.MessageBox("Animation", ex.Message, MessageType.Information, "ok", "")
        End Try
    End Sub

    ''' <summary>
    ''' Imports BVH files and merges by walking both hierarchies in step through
    ''' RecursiveMergeAnimationsHierarchy, renaming channels that collide. No channel selection is
    ''' needed.
    ''' </summary>
    Private Sub FollowBoneHierarchyToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FollowBoneHierarchyToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        Try
            Dim dresult As DialogResult
            Dim ofd As New OpenFileDialog
            ofd.AddExtension = True
            ofd.CheckFileExists = True
            ofd.CheckPathExists = True
            ofd.Filter = "Biovision File Format (*.bvh)|*.bvh"
            ofd.FilterIndex = 0
            ofd.Multiselect = True
            ofd.InitialDirectory = My.MySettings.Default.LastImportFilePath
            ofd.RestoreDirectory = True
            dresult = ofd.ShowDialog
            If dresult = Windows.Forms.DialogResult.OK Then
                If ofd.FileNames.Length > 0 Then
                    My.MySettings.Default.LastImportFilePath = IO.Path.GetDirectoryName(ofd.FileNames(0)) & "\"
                    My.MySettings.Default.Save()
                    For I As Integer = 0 To ofd.FileNames.Length - 1
                        Dim newAnim As AnimationEditor = Nothing
                        Try
                            'Load a bvh file (Optimized Animation Set, always uses one Animation Set index)
                            newAnim = New AnimationEditor
                            newAnim.FromBVHFile(ofd.FileNames(I))
                            newAnim.JointSize = CSng(My.Settings.JointSize)

                            If newAnim.TicksPerSecond <> Globals.NimbusScene.TicksPerSecond Then
                                newAnim.TicksPerSecond = Globals.NimbusScene.TicksPerSecond
                            End If
                            If newAnim.GetTotalAnimationTime > Globals.NimbusScene.MaxAnimationTime Then
                                Globals.NimbusScene.MaxAnimationTime = newAnim.GetTotalAnimationTime
                            End If
                            RecursiveMergeAnimationsHierarchy(newAnim.ChildBone, anim.ChildBone)
                            anim.Refresh()
                            AnimationSetView.Nodes(SelectedRootIndex).Nodes.Clear()
                            RecursiveSetNodes(SelectedRootIndex, anim.ChildBone)
                            newAnim.Dispose()
                            newAnim = Nothing
                        Catch ex As Exception
                            UIMessageBox.MessageBox("Animation", "Could not import " & ofd.FileNames(I) & ": " & ex.Message, MessageType.Information, "ok", "")
                        Finally
                            If newAnim IsNot Nothing Then newAnim.Dispose()
                        End Try

                    Next
                    SetScene(Globals.NimbusScene.MaxAnimationTime, Globals.NimbusScene.TicksPerSecond)
                End If
            End If
        Catch ex As Exception
            UIMessageBox.MessageBox("Animation", ex.Message, MessageType.Information, "ok", "")
        End Try
    End Sub

    ''' <summary>
    ''' Renames one channel name on every bone that has it. The name to replace comes from the
    ''' mixer's animation set at the selected channel index, and the new name comes from the dialog.
    ''' </summary>
    Private Sub RenameAnimationChannelToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RenameAnimationChannelToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        If SelectedRootIndex >= 0 And SelectedAnimationIndex >= 0 Then
            Dim BoneVal As Nimbus.AnimationFrameLayer = anim.ChildBone.Find(AnimationSetView.Nodes(SelectedRootIndex).Nodes(SelectedBoneIndex).Name)
            If BoneVal IsNot Nothing Then
                Dim RenameInfo As New newName
                ' The dialog writes the entered text back into RenameInfo.NewName, the same way
                ' AnimName is filled in the other prompts.
                Dim Result As DialogResult = TextInputBox.ShowInputBoxModal(Me.ParentForm, "Animation Offset Start Time:", RenameInfo.NewName, "Ok", "Cancel", True, False)
                If Result = DialogResult.OK Then
                    Dim Action As New PerformActionOnBone(AddressOf RenameAnimationChannelAction)
                    RenameInfo.CurrentName = anim.Mixer.GetAnimationSet(SelectedAnimationIndex).Name
                    ' RenameInfo is boxed into the Object parameter and unboxed into a new newName
                    ' for each bone. The action only reads it.
                    RecursivePerformActionOnBone(anim.ChildBone, Action, RenameInfo)
                    anim.Refresh()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Bones that lack the current name are skipped, so only bones with that channel change.
    ''' </summary>
    Private Shared Sub RenameAnimationChannelAction(ByVal Bone As Nimbus.AnimationFrameLayer, ByVal newName As newName)
        If Bone.GetChannelIndex(newName.CurrentName) >= 0 Then
            Bone.RenameChannel(newName.CurrentName, newName.NewName)
        End If
    End Sub

    ''' <summary>
    ''' Carries both names through the single Object parameter of PerformActionOnBone.
    ''' </summary>
    Private Structure newName
        Public CurrentName As String
        Public NewName As String
    End Structure

    ''' <summary>
    ''' Copies the selected channel of the selected bone into ChannelCopy. The clipboard is cleared
    ''' first in every case, so a failed selection leaves it empty rather than holding older keys.
    ''' </summary>
    Private Sub CurrentBoneChannelToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrentBoneChannelToolStripMenuItem1.Click
        If anim Is Nothing Then
            ClearNodes()
            ChannelCopy.Clear()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            ChannelCopy.Clear()
            Exit Sub
        End If
        ChannelCopy.Clear()
        If SelectedRootIndex >= 0 And SelectedAnimationIndex >= 0 And SelectedBoneIndex >= 0 Then
            Dim BoneVal As Nimbus.AnimationFrameLayer = anim.ChildBone.Find(AnimationSetView.Nodes(SelectedRootIndex).Nodes(SelectedBoneIndex).Name)
            If BoneVal IsNot Nothing Then

                ' AddRange stores references to the channel's key objects. Later edits to those
                ' keys show in the clipboard, and the paste builds new keys from them.
                Me.ChannelCopy.AddRange(BoneVal.Channel(SelectedAnimationIndex))

            End If
        End If
    End Sub

    ''' <summary>
    ''' Clears EntireChannelCopy and fills it from every named bone that has the channel whose name
    ''' matches the mixer's animation set at the selected index.
    ''' </summary>
    Private Sub EntireChannelToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EntireChannelToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        If SelectedRootIndex >= 0 And SelectedAnimationIndex >= 0 Then
            EntireChannelCopy.Clear()
            Dim Action As New PerformActionOnBone(AddressOf PerformSingleChannelCopyAction)
            RecursivePerformActionOnBone(anim.ChildBone, Action, anim.Mixer.GetAnimationSet(SelectedAnimationIndex).Name)
            anim.Refresh()
        End If
    End Sub

    Private Sub PerformSingleChannelCopyAction(ByVal Bone As Nimbus.AnimationFrameLayer, ByVal ChannelName As String)
        If Bone.Name = "" Then
            Exit Sub
        End If
        If Bone.GetChannelIndex(ChannelName) >= 0 Then
            ' Dictionary.Add throws ArgumentException when two bones share a name, which stops the
            ' walk partway.
            EntireChannelCopy.Add(Bone.Name, New Dictionary(Of String, List(Of Nimbus.ScaleRotatePosition)))
            EntireChannelCopy.Item(Bone.Name).Add(ChannelName, Bone.Channel(ChannelName))
        End If
    End Sub
    ''' <summary>
    ''' Copies every channel of every named bone into EntireChannelCopy. Nameless bones are skipped
    ''' because the name is the dictionary key.
    ''' </summary>
    Private Sub PerformAllChannelCopyAction(ByVal Bone As Nimbus.AnimationFrameLayer, ByVal NoInfo As Object)
        If Bone.Name = "" Then
            Exit Sub
        End If
        EntireChannelCopy.Add(Bone.Name, New Dictionary(Of String, List(Of Nimbus.ScaleRotatePosition)))
        For I As Integer = 0 To Bone.NumberOfChannels - 1
            EntireChannelCopy.Item(Bone.Name).Add(Bone.GetChannelName(I), Bone.Channel(I))
        Next
    End Sub
    ''' <summary>
    ''' Clears the clipboard and copies all channels of all bones. Only a root index of 0 or more is
    ''' needed, which holds from the start.
    ''' </summary>
    Private Sub AllChannelsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AllChannelsToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        If SelectedRootIndex >= 0 Then
            EntireChannelCopy.Clear()
            Dim Action As New PerformActionOnBone(AddressOf PerformAllChannelCopyAction)
            RecursivePerformActionOnBone(anim.ChildBone, Action, Nothing)
            anim.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Pastes new copies of ChannelCopy into the selected channel at their original times, then
    ''' passes the bone to OrganizeKeys. Copied keys at 0 and 0.5 pasted into a channel with keys at
    ''' 0, 1 and 2 give five keys. The clipboard keeps its keys for further pastes.
    ''' </summary>
    Private Sub CurrentChannelToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CurrentChannelToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            ChannelCopy.Clear()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            ChannelCopy.Clear()
            Exit Sub
        End If
        If SelectedRootIndex >= 0 And SelectedAnimationIndex >= 0 And SelectedBoneIndex >= 0 Then
            Dim BoneVal As Nimbus.AnimationFrameLayer = anim.ChildBone.Find(AnimationSetView.Nodes(SelectedRootIndex).Nodes(SelectedBoneIndex).Name)
            If BoneVal IsNot Nothing Then
                BoneVal.Channel(SelectedAnimationIndex).AddRange(CopyOfKeys(ChannelCopy))
                AnimationFrameLayer.OrganizeKeys(BoneVal)
                anim.Refresh()
            End If
        End If
    End Sub

    Private Sub ToCurrentChannelEndToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ToCurrentChannelEndToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            ChannelCopy.Clear()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            ChannelCopy.Clear()
            Exit Sub
        End If
        If SelectedRootIndex >= 0 And SelectedAnimationIndex >= 0 And SelectedBoneIndex >= 0 Then
            Dim BoneVal As Nimbus.AnimationFrameLayer = anim.ChildBone.Find(AnimationSetView.Nodes(SelectedRootIndex).Nodes(SelectedBoneIndex).Name)
            If BoneVal IsNot Nothing Then
                Dim ChannelCopyWithOffset As New List(Of ScaleRotatePosition)
                ChannelCopyWithOffset.AddRange(CopyOfKeys(ChannelCopy))
                ' The offset is the Time of the target channel's last key. With a last key at 2.0,
                ' copied keys at 0 and 0.5 land at 2.0 and 2.5. An empty target channel gives
                ' an offset of 0.
                Dim OffsetTime As Double = If(BoneVal.Channel(SelectedAnimationIndex).Count > 0, BoneVal.Channel(SelectedAnimationIndex)(BoneVal.Channel(SelectedAnimationIndex).Count - 1).Time, 0.0)
                ' The offset goes onto the fresh copies, so the clipboard keys keep their original
                ' times for the next paste.
                For I As Integer = 0 To ChannelCopyWithOffset.Count - 1
                    ChannelCopyWithOffset(I).Time += OffsetTime
                Next
                BoneVal.Channel(SelectedAnimationIndex).AddRange(ChannelCopyWithOffset)
                AnimationFrameLayer.OrganizeKeys(BoneVal)
                anim.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Pastes EntireChannelCopy into bones with the same name, adding each copied channel as a new
    ''' channel under its copied name.
    ''' </summary>
    Private Sub EntireAnimationToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles EntireAnimationToolStripMenuItem.Click
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        If SelectedRootIndex >= 0 Then
            Dim Action As New PerformActionOnBone(AddressOf PerformChannelPasteExactNameAction)
            RecursivePerformActionOnBone(anim.ChildBone, Action, Nothing)
            anim.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' New keys with the values of the copied ones, so a pasted channel shares no key with its source.
    ''' </summary>
    Private Shared Function CopyOfKeys(ByVal Keys As List(Of ScaleRotatePosition)) As List(Of ScaleRotatePosition)
        Return Keys.ConvertAll(Function(K) New ScaleRotatePosition With {.Time = K.Time, .Position = K.Position, .Rotation = K.Rotation, .Scale = K.Scale,
            .ContainsPosition = K.ContainsPosition, .ContainsRotation = K.ContainsRotation, .ContainsScale = K.ContainsScale, .BoneName = K.BoneName, .BoneIndex = K.BoneIndex, .KeyIndex = K.KeyIndex})
    End Function

    Private Sub PerformChannelPasteExactNameAction(ByVal Bone As Nimbus.AnimationFrameLayer, ByVal NoInfo As Object)
        If Bone.Name = "" Then
            Exit Sub
        End If
        If EntireChannelCopy.ContainsKey(Bone.Name) Then
            ' KeyCollection has no indexer, so the channel names are copied into an array to be
            ' read by position. A bone with no copied channels gives an array of 0 To -1, and the
            ' loop does not run.
            Dim Keystrings(0 To EntireChannelCopy(Bone.Name).Keys.Count - 1) As String
            EntireChannelCopy.Item(Bone.Name).Keys.CopyTo(Keystrings, 0)
            For i As Integer = 0 To EntireChannelCopy.Item(Bone.Name).Keys.Count - 1
                Bone.AddChannel(CopyOfKeys(EntireChannelCopy.Item(Bone.Name).Item(Keystrings(i))).ToArray, Keystrings(i))
            Next
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Renames the selected bone in the model and then in the tree node's Name and Text, so later
    ''' Find calls by node name still resolve. The name check works as in AddNewChannel and compares
    ''' against top-level nodes only. Exceptions are shown in a message box.
    ''' </summary>
    Private Sub RenameToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RenameToolStripMenuItem.Click
        Dim IsValid As Boolean
        Try
            If SelectedRootIndex >= 0 And SelectedBoneIndex >= 0 Then
                Dim AnimName As String = ""
                Dim Result As DialogResult = TextInputBox.ShowInputBoxModal(Me.ParentForm, "Animation Channel Name:", AnimName, "Ok", "Cancel", True, False)
                If Result = DialogResult.OK Then
                    If AnimName Is Nothing Or AnimName = "" Then IsValid = False

                    While (AnimName Is Nothing OrElse AnimName = "" OrElse AnimationSetView.Nodes.ContainsKey(AnimName)) And Result <> DialogResult.Cancel And Not IsValid
                        Result = TextInputBox.ShowInputBoxModal(Me.ParentForm, "Animation Channel Name:", AnimName, "Ok", "Cancel", True, False)

                        If Result = DialogResult.Cancel Then Exit Sub

                        If AnimName Is Nothing Or AnimName = "" Then
                            IsValid = False
                        Else
                            If AnimationSetView.Nodes.ContainsKey(AnimName) Then
                                IsValid = False
                            Else
                                IsValid = True
                            End If
                        End If

                    End While
                    ' The old name is read before the rename so BoneRenamed can report it.
                    Dim oldBoneName As String = AnimationSetView.Nodes(SelectedRootIndex).Nodes(SelectedBoneIndex).Name
                    ' The model is renamed before the node. If RenameBone throws, the Catch shows
                    ' the message and the node keeps its old name.
                    anim.RenameBone(AnimationSetView.Nodes(SelectedRootIndex).Nodes(SelectedBoneIndex).Name, AnimName)
                    AnimationSetView.Nodes(SelectedRootIndex).Nodes(SelectedBoneIndex).Name = AnimName
                    AnimationSetView.Nodes(SelectedRootIndex).Nodes(SelectedBoneIndex).Text = AnimName
                    RaiseEvent BoneRenamed(oldBoneName, AnimName)
                End If
            End If
        Catch ex As Exception
            UIMessageBox.MessageBox("Can Not Rename", ex.Message, MessageType.Information, "ok", "")
        End Try
    End Sub

    ''' <summary>
    ''' For each named frame of the imported tree, finds the bone of the same name in anim and adds
    ''' every nonempty channel, picking a free name by appending a number. Frames with no name or no
    ''' matching bone add nothing, but their siblings and children are still visited.
    ''' </summary>
    Private Sub RecursiveMergeAnimations(ByVal AnimationFrame As Nimbus.AnimationFrameLayer)
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        ' Declared once per call and not reset per channel, so numbering continues across one
        ' bone's channels. If Walk and Run both exist, Walk is added as Walk1 and Run as Run2.
        Dim AdditionalNumber As Integer
        If AnimationFrame.Name <> "" Then
            Dim Bone As Nimbus.AnimationFrameLayer = anim.ChildBone.Find(AnimationFrame.Name)

            If Bone IsNot Nothing Then
                For I As Integer = 0 To AnimationFrame.NumberOfChannels - 1
                    Dim ActualChannelName As String = AnimationFrame.GetChannelName(I)
                    Dim TempName As String = ActualChannelName

                    ' The free name is picked before the empty check, so an empty channel that
                    ' collides still uses up a number.
                    While Bone.GetChannelIndex(TempName) >= 0
                        AdditionalNumber += 1
                        TempName = ActualChannelName & AdditionalNumber.ToString
                    End While
                    'Adds an allready created channel if this Bone does not contain it
                    If AnimationFrame.Channel(I).Count > 0 Then
                        Bone.AddChannel(AnimationFrame.Channel(I).ToArray, TempName)
                    End If
                Next
            End If
        End If

        If AnimationFrame.FrameSibling IsNot Nothing Then
            RecursiveMergeAnimations(AnimationFrame.FrameSibling)
        End If

        If AnimationFrame.FrameFirstChild IsNot Nothing Then
            RecursiveMergeAnimations(AnimationFrame.FrameFirstChild)
        End If
    End Sub


    ''' <summary>
    ''' Same collision renaming as RecursiveMergeAnimations, but bones are paired by position in two
    ''' hierarchies walked in step rather than by name.
    ''' </summary>
    Private Sub RecursiveMergeAnimationsHierarchy(ByVal FirstBone As AnimationFrameLayer, ByVal SecondBone As AnimationFrameLayer)
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        ' Set once per call, as in RecursiveMergeAnimations, so colliding channels on one bone
        ' take increasing suffixes.
        Dim AdditionalNumber As Integer
        For I As Integer = 0 To FirstBone.NumberOfChannels - 1
            Dim ActualChannelName As String = FirstBone.GetChannelName(I)
            Dim TempName As String = ActualChannelName

            While SecondBone.GetChannelIndex(TempName) >= 0
                AdditionalNumber += 1
                TempName = ActualChannelName & AdditionalNumber.ToString
            End While
            'Adds an allready created channel if this Bone does not contain it
            If FirstBone.Channel(I).Count > 0 Then
                SecondBone.AddChannel(FirstBone.Channel(I).ToArray, TempName)
            End If
        Next

        If SecondBone.FrameSibling IsNot Nothing And FirstBone.FrameSibling IsNot Nothing Then
            RecursiveMergeAnimationsHierarchy(FirstBone.FrameSibling, SecondBone.FrameSibling)
        End If

        If SecondBone.FrameFirstChild IsNot Nothing And FirstBone.FrameFirstChild IsNot Nothing Then
            RecursiveMergeAnimationsHierarchy(FirstBone.FrameFirstChild, SecondBone.FrameFirstChild)
        End If
    End Sub

    ''' <summary>
    ''' Merges the imported tree by bone name. When the bone already has a channel of that name, the
    ''' imported keys are shifted by the mixer's period for that name and added to the channel at
    ''' SelectedAnimationIndex. A new name becomes a new channel.
    ''' </summary>
    Private Sub RecursiveMergeAnimationsToEnd(ByVal AnimationFrame As Nimbus.AnimationFrameLayer)
        If anim Is Nothing Then
            ClearNodes()
            Exit Sub
        End If
        If anim.Disposed Then
            ClearNodes()
            Exit Sub
        End If
        If AnimationFrame.Name <> "" Then
            Dim Bone As Nimbus.AnimationFrameLayer = anim.ChildBone.Find(AnimationFrame.Name)

            If Bone IsNot Nothing Then
                For I As Integer = 0 To AnimationFrame.NumberOfChannels - 1
                    'Appends an allready created channel if this Bone does contain it
                    If AnimationFrame.Channel(I).Count > 0 Then
                        If Bone.GetChannelIndex(AnimationFrame.GetChannelName(I)) >= 0 Then
                            Dim Channeltemp As New List(Of ScaleRotatePosition)
                            ' Channeltemp holds the imported key objects themselves, so the shift
                            ' below also changes their Time in the imported animation.
                            Channeltemp.AddRange(AnimationFrame.Channel(I))
                            ' With a period of 2.0, imported keys at 0 and 0.5 move to 2.0 and
                            ' 2.5.
                            Dim OffsetTime As Double = anim.Mixer.GetAnimationSet(AnimationFrame.GetChannelName(I)).Period
                            For C As Integer = 0 To Channeltemp.Count - 1
                                Channeltemp.Item(C).Time += OffsetTime
                            Next
                            Bone.Channel(SelectedAnimationIndex).AddRange(Channeltemp)
                            Channeltemp = Nothing
                        Else
                            Bone.AddChannel(AnimationFrame.Channel(I).ToArray, AnimationFrame.GetChannelName(I))
                        End If
                    End If
                Next
            End If
        End If

        If AnimationFrame.FrameSibling IsNot Nothing Then
            RecursiveMergeAnimationsToEnd(AnimationFrame.FrameSibling)
        End If

        If AnimationFrame.FrameFirstChild IsNot Nothing Then
            RecursiveMergeAnimationsToEnd(AnimationFrame.FrameFirstChild)
        End If
    End Sub

End Class
