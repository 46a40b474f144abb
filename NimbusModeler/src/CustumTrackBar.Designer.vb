<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class CustumTrackBar
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CustumTrackBar))
        Me.Track = New System.Windows.Forms.TrackBar()
        Me.MinFramesLabel = New System.Windows.Forms.Label()
        Me.CurrentFrame = New System.Windows.Forms.Label()
        Me.MaxFramesLebel = New System.Windows.Forms.Label()
        Me.FramesPerSecondLabel = New System.Windows.Forms.Label()
        Me.FramesPerSecondInput = New System.Windows.Forms.TextBox()
        Me.MaxFramesInputLabel = New System.Windows.Forms.Label()
        Me.MaxFrameInput = New System.Windows.Forms.TextBox()
        Me.SelectedObjectProperties = New System.Windows.Forms.PropertyGrid()
        Me.AnimationSetView = New System.Windows.Forms.TreeView()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.BoneMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.BonesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteBoneToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.AnimationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RefreshKeysToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteKeyToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.SetActiveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddNewChannelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddChannelsFromBVHFileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ImportIntoNewChannelsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExactBoneNamesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FollowBoneHierarchyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AppendToThisAnimationEndToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExactBoneNamesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.FollowBoneHierarchyToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.CopyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CurrentBoneChannelToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.EntireChannelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AllChannelsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PasteChannelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CurrentChannelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EntireAnimationToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToCurrentChannelEndToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteChannelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.FromSelectedBoneToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EntireChanelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.MixChannelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DisableChannelMixtToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.OffsetAnimationTimeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CurrentBoneChannelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EntireAnimationChannelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ScaleAnimationTimeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RenameAnimationChannelToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.LabelAnimationTime = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.RenameToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        CType(Me.Track, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BoneMenuStrip1.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Track
        '
        Me.Track.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Track.AutoSize = False
        Me.Track.Location = New System.Drawing.Point(0, 14)
        Me.Track.Margin = New System.Windows.Forms.Padding(2)
        Me.Track.Maximum = 60
        Me.Track.Name = "Track"
        Me.Track.Size = New System.Drawing.Size(662, 37)
        Me.Track.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.Track, "Animation Position Track Bar")
        '
        'MinFramesLabel
        '
        Me.MinFramesLabel.AutoSize = True
        Me.MinFramesLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MinFramesLabel.Location = New System.Drawing.Point(11, 47)
        Me.MinFramesLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.MinFramesLabel.Name = "MinFramesLabel"
        Me.MinFramesLabel.Size = New System.Drawing.Size(13, 13)
        Me.MinFramesLabel.TabIndex = 8
        Me.MinFramesLabel.Text = "0"
        Me.MinFramesLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.MinFramesLabel, "First Key")
        '
        'CurrentFrame
        '
        Me.CurrentFrame.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CurrentFrame.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CurrentFrame.Location = New System.Drawing.Point(311, 47)
        Me.CurrentFrame.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.CurrentFrame.Name = "CurrentFrame"
        Me.CurrentFrame.Size = New System.Drawing.Size(25, 13)
        Me.CurrentFrame.TabIndex = 10
        Me.CurrentFrame.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.CurrentFrame, "Current Key")
        '
        'MaxFramesLebel
        '
        Me.MaxFramesLebel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MaxFramesLebel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaxFramesLebel.Location = New System.Drawing.Point(622, 47)
        Me.MaxFramesLebel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.MaxFramesLebel.Name = "MaxFramesLebel"
        Me.MaxFramesLebel.Size = New System.Drawing.Size(29, 13)
        Me.MaxFramesLebel.TabIndex = 9
        Me.MaxFramesLebel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ToolTip1.SetToolTip(Me.MaxFramesLebel, "Last Key")
        '
        'FramesPerSecondLabel
        '
        Me.FramesPerSecondLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FramesPerSecondLabel.AutoSize = True
        Me.FramesPerSecondLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FramesPerSecondLabel.Location = New System.Drawing.Point(438, 72)
        Me.FramesPerSecondLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.FramesPerSecondLabel.Name = "FramesPerSecondLabel"
        Me.FramesPerSecondLabel.Size = New System.Drawing.Size(90, 13)
        Me.FramesPerSecondLabel.TabIndex = 14
        Me.FramesPerSecondLabel.Text = "Frames X Second"
        '
        'FramesPerSecondInput
        '
        Me.FramesPerSecondInput.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FramesPerSecondInput.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FramesPerSecondInput.Location = New System.Drawing.Point(563, 66)
        Me.FramesPerSecondInput.Margin = New System.Windows.Forms.Padding(2)
        Me.FramesPerSecondInput.Name = "FramesPerSecondInput"
        Me.FramesPerSecondInput.Size = New System.Drawing.Size(89, 18)
        Me.FramesPerSecondInput.TabIndex = 1
        Me.FramesPerSecondInput.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ToolTip1.SetToolTip(Me.FramesPerSecondInput, "Number of frames per second for this animation")
        '
        'MaxFramesInputLabel
        '
        Me.MaxFramesInputLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MaxFramesInputLabel.AutoSize = True
        Me.MaxFramesInputLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaxFramesInputLabel.Location = New System.Drawing.Point(438, 86)
        Me.MaxFramesInputLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.MaxFramesInputLabel.Name = "MaxFramesInputLabel"
        Me.MaxFramesInputLabel.Size = New System.Drawing.Size(92, 13)
        Me.MaxFramesInputLabel.TabIndex = 13
        Me.MaxFramesInputLabel.Text = "Number of Frames"
        '
        'MaxFrameInput
        '
        Me.MaxFrameInput.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MaxFrameInput.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaxFrameInput.Location = New System.Drawing.Point(563, 86)
        Me.MaxFrameInput.Margin = New System.Windows.Forms.Padding(2)
        Me.MaxFrameInput.Name = "MaxFrameInput"
        Me.MaxFrameInput.Size = New System.Drawing.Size(89, 18)
        Me.MaxFrameInput.TabIndex = 2
        Me.MaxFrameInput.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ToolTip1.SetToolTip(Me.MaxFrameInput, "Maximum number of animation frames")
        '
        'SelectedObjectProperties
        '
        Me.SelectedObjectProperties.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SelectedObjectProperties.HelpVisible = False
        Me.SelectedObjectProperties.Location = New System.Drawing.Point(327, 3)
        Me.SelectedObjectProperties.Name = "SelectedObjectProperties"
        Me.SelectedObjectProperties.Size = New System.Drawing.Size(318, 149)
        Me.SelectedObjectProperties.TabIndex = 16
        Me.SelectedObjectProperties.ToolbarVisible = False
        '
        'AnimationSetView
        '
        Me.AnimationSetView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AnimationSetView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.AnimationSetView.HideSelection = False
        Me.AnimationSetView.Location = New System.Drawing.Point(3, 3)
        Me.AnimationSetView.Name = "AnimationSetView"
        Me.AnimationSetView.Size = New System.Drawing.Size(318, 149)
        Me.AnimationSetView.TabIndex = 15
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.Transparent
        Me.Button1.BackgroundImage = My.Resources.Resources.edit_addSmall
        Me.Button1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.Button1.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(2, 91)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(16, 16)
        Me.Button1.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.Button1, "Expand - Retract animation property viewer")
        Me.Button1.UseVisualStyleBackColor = False
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "All software is current.png")
        Me.ImageList1.Images.SetKeyName(1, "exec.png")
        Me.ImageList1.Images.SetKeyName(2, "aktion.png")
        Me.ImageList1.Images.SetKeyName(3, "Animation.png")
        Me.ImageList1.Images.SetKeyName(4, "Bone.PNG")
        '
        'BoneMenuStrip1
        '
        Me.BoneMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.BonesToolStripMenuItem, Me.AnimationToolStripMenuItem})
        Me.BoneMenuStrip1.Name = "BoneMenuStrip1"
        Me.BoneMenuStrip1.Size = New System.Drawing.Size(153, 70)
        '
        'BonesToolStripMenuItem
        '
        Me.BonesToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DeleteBoneToolStripMenuItem1, Me.RenameToolStripMenuItem})
        Me.BonesToolStripMenuItem.Name = "BonesToolStripMenuItem"
        Me.BonesToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.BonesToolStripMenuItem.Text = "Bones"
        '
        'DeleteBoneToolStripMenuItem1
        '
        Me.DeleteBoneToolStripMenuItem1.Name = "DeleteBoneToolStripMenuItem1"
        Me.DeleteBoneToolStripMenuItem1.Size = New System.Drawing.Size(152, 22)
        Me.DeleteBoneToolStripMenuItem1.Text = "Delete Bone"
        '
        'AnimationToolStripMenuItem
        '
        Me.AnimationToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RefreshKeysToolStripMenuItem, Me.DeleteKeyToolStripMenuItem1, Me.ToolStripSeparator1, Me.SetActiveToolStripMenuItem, Me.AddNewChannelToolStripMenuItem, Me.AddChannelsFromBVHFileToolStripMenuItem, Me.CopyToolStripMenuItem, Me.PasteChannelToolStripMenuItem, Me.DeleteChannelToolStripMenuItem, Me.ToolStripSeparator2, Me.MixChannelToolStripMenuItem, Me.DisableChannelMixtToolStripMenuItem, Me.ToolStripSeparator3, Me.OffsetAnimationTimeToolStripMenuItem, Me.RenameAnimationChannelToolStripMenuItem})
        Me.AnimationToolStripMenuItem.Name = "AnimationToolStripMenuItem"
        Me.AnimationToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.AnimationToolStripMenuItem.Text = "Animation"
        '
        'RefreshKeysToolStripMenuItem
        '
        Me.RefreshKeysToolStripMenuItem.Name = "RefreshKeysToolStripMenuItem"
        Me.RefreshKeysToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.RefreshKeysToolStripMenuItem.Text = "Refresh Keys"
        '
        'DeleteKeyToolStripMenuItem1
        '
        Me.DeleteKeyToolStripMenuItem1.Name = "DeleteKeyToolStripMenuItem1"
        Me.DeleteKeyToolStripMenuItem1.Size = New System.Drawing.Size(216, 22)
        Me.DeleteKeyToolStripMenuItem1.Text = "Delete Key"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(213, 6)
        '
        'SetActiveToolStripMenuItem
        '
        Me.SetActiveToolStripMenuItem.Name = "SetActiveToolStripMenuItem"
        Me.SetActiveToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.SetActiveToolStripMenuItem.Text = "Set Active"
        '
        'AddNewChannelToolStripMenuItem
        '
        Me.AddNewChannelToolStripMenuItem.Name = "AddNewChannelToolStripMenuItem"
        Me.AddNewChannelToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.AddNewChannelToolStripMenuItem.Text = "Add New Channel"
        '
        'AddChannelsFromBVHFileToolStripMenuItem
        '
        Me.AddChannelsFromBVHFileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ImportIntoNewChannelsToolStripMenuItem, Me.AppendToThisAnimationEndToolStripMenuItem})
        Me.AddChannelsFromBVHFileToolStripMenuItem.Name = "AddChannelsFromBVHFileToolStripMenuItem"
        Me.AddChannelsFromBVHFileToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.AddChannelsFromBVHFileToolStripMenuItem.Text = "Add Channel From BVH File"
        '
        'ImportIntoNewChannelsToolStripMenuItem
        '
        Me.ImportIntoNewChannelsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExactBoneNamesToolStripMenuItem, Me.FollowBoneHierarchyToolStripMenuItem})
        Me.ImportIntoNewChannelsToolStripMenuItem.Name = "ImportIntoNewChannelsToolStripMenuItem"
        Me.ImportIntoNewChannelsToolStripMenuItem.Size = New System.Drawing.Size(226, 22)
        Me.ImportIntoNewChannelsToolStripMenuItem.Text = "Import Into New Channels"
        '
        'ExactBoneNamesToolStripMenuItem
        '
        Me.ExactBoneNamesToolStripMenuItem.Name = "ExactBoneNamesToolStripMenuItem"
        Me.ExactBoneNamesToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.ExactBoneNamesToolStripMenuItem.Text = "Exact Bone Names"
        '
        'FollowBoneHierarchyToolStripMenuItem
        '
        Me.FollowBoneHierarchyToolStripMenuItem.Name = "FollowBoneHierarchyToolStripMenuItem"
        Me.FollowBoneHierarchyToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.FollowBoneHierarchyToolStripMenuItem.Text = "Follow Bone Hierarchy"
        '
        'AppendToThisAnimationEndToolStripMenuItem
        '
        Me.AppendToThisAnimationEndToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ExactBoneNamesToolStripMenuItem1, Me.FollowBoneHierarchyToolStripMenuItem1})
        Me.AppendToThisAnimationEndToolStripMenuItem.Name = "AppendToThisAnimationEndToolStripMenuItem"
        Me.AppendToThisAnimationEndToolStripMenuItem.Size = New System.Drawing.Size(226, 22)
        Me.AppendToThisAnimationEndToolStripMenuItem.Text = "Append to this Animation End"
        '
        'ExactBoneNamesToolStripMenuItem1
        '
        Me.ExactBoneNamesToolStripMenuItem1.Name = "ExactBoneNamesToolStripMenuItem1"
        Me.ExactBoneNamesToolStripMenuItem1.Size = New System.Drawing.Size(191, 22)
        Me.ExactBoneNamesToolStripMenuItem1.Text = "Exact Bone Names"
        '
        'FollowBoneHierarchyToolStripMenuItem1
        '
        Me.FollowBoneHierarchyToolStripMenuItem1.Name = "FollowBoneHierarchyToolStripMenuItem1"
        Me.FollowBoneHierarchyToolStripMenuItem1.Size = New System.Drawing.Size(191, 22)
        Me.FollowBoneHierarchyToolStripMenuItem1.Text = "Follow Bone Hierarchy"
        '
        'CopyToolStripMenuItem
        '
        Me.CopyToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CurrentBoneChannelToolStripMenuItem1, Me.EntireChannelToolStripMenuItem, Me.AllChannelsToolStripMenuItem})
        Me.CopyToolStripMenuItem.Name = "CopyToolStripMenuItem"
        Me.CopyToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.CopyToolStripMenuItem.Text = "Copy"
        '
        'CurrentBoneChannelToolStripMenuItem1
        '
        Me.CurrentBoneChannelToolStripMenuItem1.Name = "CurrentBoneChannelToolStripMenuItem1"
        Me.CurrentBoneChannelToolStripMenuItem1.Size = New System.Drawing.Size(191, 22)
        Me.CurrentBoneChannelToolStripMenuItem1.Text = "Current Bone Channel"
        '
        'EntireChannelToolStripMenuItem
        '
        Me.EntireChannelToolStripMenuItem.Name = "EntireChannelToolStripMenuItem"
        Me.EntireChannelToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.EntireChannelToolStripMenuItem.Text = "Entire Channel"
        '
        'AllChannelsToolStripMenuItem
        '
        Me.AllChannelsToolStripMenuItem.Name = "AllChannelsToolStripMenuItem"
        Me.AllChannelsToolStripMenuItem.Size = New System.Drawing.Size(191, 22)
        Me.AllChannelsToolStripMenuItem.Text = "All Channels"
        '
        'PasteChannelToolStripMenuItem
        '
        Me.PasteChannelToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CurrentChannelToolStripMenuItem, Me.ToCurrentChannelEndToolStripMenuItem, Me.EntireAnimationToolStripMenuItem})
        Me.PasteChannelToolStripMenuItem.Name = "PasteChannelToolStripMenuItem"
        Me.PasteChannelToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.PasteChannelToolStripMenuItem.Text = "Paste"
        '
        'CurrentChannelToolStripMenuItem
        '
        Me.CurrentChannelToolStripMenuItem.Name = "CurrentChannelToolStripMenuItem"
        Me.CurrentChannelToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.CurrentChannelToolStripMenuItem.Text = "To Current Channel"
        '
        'EntireAnimationToolStripMenuItem
        '
        Me.EntireAnimationToolStripMenuItem.Name = "EntireAnimationToolStripMenuItem"
        Me.EntireAnimationToolStripMenuItem.Size = New System.Drawing.Size(200, 22)
        Me.EntireAnimationToolStripMenuItem.Text = "Entire Animation"
        '
        'ToCurrentChannelEndToolStripMenuItem
        '
        Me.ToCurrentChannelEndToolStripMenuItem.Name = "ToCurrentChannelEndToolStripMenuItem"
        Me.ToCurrentChannelEndToolStripMenuItem.Size = New System.Drawing.Size(209, 22)
        Me.ToCurrentChannelEndToolStripMenuItem.Text = "To Current Channel End"
        '
        'DeleteChannelToolStripMenuItem
        '
        Me.DeleteChannelToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FromSelectedBoneToolStripMenuItem, Me.EntireChanelToolStripMenuItem})
        Me.DeleteChannelToolStripMenuItem.Name = "DeleteChannelToolStripMenuItem"
        Me.DeleteChannelToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.DeleteChannelToolStripMenuItem.Text = "Delete Channel"
        '
        'FromSelectedBoneToolStripMenuItem
        '
        Me.FromSelectedBoneToolStripMenuItem.Name = "FromSelectedBoneToolStripMenuItem"
        Me.FromSelectedBoneToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.FromSelectedBoneToolStripMenuItem.Text = "From Selected Bone"
        '
        'EntireChanelToolStripMenuItem
        '
        Me.EntireChanelToolStripMenuItem.Name = "EntireChanelToolStripMenuItem"
        Me.EntireChanelToolStripMenuItem.Size = New System.Drawing.Size(205, 22)
        Me.EntireChanelToolStripMenuItem.Text = "Entire Animation Channel"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(213, 6)
        '
        'MixChannelToolStripMenuItem
        '
        Me.MixChannelToolStripMenuItem.Name = "MixChannelToolStripMenuItem"
        Me.MixChannelToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.MixChannelToolStripMenuItem.Text = "Channel Mixer"
        '
        'DisableChannelMixtToolStripMenuItem
        '
        Me.DisableChannelMixtToolStripMenuItem.Name = "DisableChannelMixtToolStripMenuItem"
        Me.DisableChannelMixtToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.DisableChannelMixtToolStripMenuItem.Text = "Disable Channels Mix"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(213, 6)
        '
        'OffsetAnimationTimeToolStripMenuItem
        '
        Me.OffsetAnimationTimeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CurrentBoneChannelToolStripMenuItem, Me.EntireAnimationChannelToolStripMenuItem, Me.ScaleAnimationTimeToolStripMenuItem})
        Me.OffsetAnimationTimeToolStripMenuItem.Name = "OffsetAnimationTimeToolStripMenuItem"
        Me.OffsetAnimationTimeToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.OffsetAnimationTimeToolStripMenuItem.Text = "Animation Time"
        '
        'CurrentBoneChannelToolStripMenuItem
        '
        Me.CurrentBoneChannelToolStripMenuItem.Name = "CurrentBoneChannelToolStripMenuItem"
        Me.CurrentBoneChannelToolStripMenuItem.Size = New System.Drawing.Size(264, 22)
        Me.CurrentBoneChannelToolStripMenuItem.Text = "Offset Current Bone Channel Time"
        '
        'EntireAnimationChannelToolStripMenuItem
        '
        Me.EntireAnimationChannelToolStripMenuItem.Name = "EntireAnimationChannelToolStripMenuItem"
        Me.EntireAnimationChannelToolStripMenuItem.Size = New System.Drawing.Size(264, 22)
        Me.EntireAnimationChannelToolStripMenuItem.Text = "Offset Entire Animation Channel Time"
        '
        'ScaleAnimationTimeToolStripMenuItem
        '
        Me.ScaleAnimationTimeToolStripMenuItem.Name = "ScaleAnimationTimeToolStripMenuItem"
        Me.ScaleAnimationTimeToolStripMenuItem.Size = New System.Drawing.Size(264, 22)
        Me.ScaleAnimationTimeToolStripMenuItem.Text = "Scale Animation Time"
        '
        'RenameAnimationChannelToolStripMenuItem
        '
        Me.RenameAnimationChannelToolStripMenuItem.Name = "RenameAnimationChannelToolStripMenuItem"
        Me.RenameAnimationChannelToolStripMenuItem.Size = New System.Drawing.Size(216, 22)
        Me.RenameAnimationChannelToolStripMenuItem.Text = "Rename Animation Channel"
        '
        'LabelAnimationTime
        '
        Me.LabelAnimationTime.AutoSize = True
        Me.LabelAnimationTime.Font = New System.Drawing.Font("Microsoft Sans Serif", 7.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelAnimationTime.Location = New System.Drawing.Point(53, 47)
        Me.LabelAnimationTime.Name = "LabelAnimationTime"
        Me.LabelAnimationTime.Size = New System.Drawing.Size(39, 13)
        Me.LabelAnimationTime.TabIndex = 18
        Me.LabelAnimationTime.Text = "Label1"
        Me.ToolTip1.SetToolTip(Me.LabelAnimationTime, "Current Animation Time")
        '
        'ToolTip1
        '
        Me.ToolTip1.BackColor = System.Drawing.SystemColors.ActiveCaption
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.AnimationSetView, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.SelectedObjectProperties, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 113)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(648, 155)
        Me.TableLayoutPanel1.TabIndex = 19
        '
        'RenameToolStripMenuItem
        '
        Me.RenameToolStripMenuItem.Name = "RenameToolStripMenuItem"
        Me.RenameToolStripMenuItem.Size = New System.Drawing.Size(152, 22)
        Me.RenameToolStripMenuItem.Text = "Rename"
        '
        'CustumTrackBar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ContextMenuStrip = Me.BoneMenuStrip1
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.MaxFramesLebel)
        Me.Controls.Add(Me.CurrentFrame)
        Me.Controls.Add(Me.LabelAnimationTime)
        Me.Controls.Add(Me.FramesPerSecondLabel)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.FramesPerSecondInput)
        Me.Controls.Add(Me.MaxFramesInputLabel)
        Me.Controls.Add(Me.MaxFrameInput)
        Me.Controls.Add(Me.MinFramesLabel)
        Me.Controls.Add(Me.Track)
        Me.Margin = New System.Windows.Forms.Padding(2)
        Me.Name = "CustumTrackBar"
        Me.Size = New System.Drawing.Size(664, 271)
        CType(Me.Track, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BoneMenuStrip1.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents Track As System.Windows.Forms.TrackBar
    Friend WithEvents MinFramesLabel As System.Windows.Forms.Label
    Friend WithEvents CurrentFrame As System.Windows.Forms.Label
    Friend WithEvents MaxFramesLebel As System.Windows.Forms.Label
    Friend WithEvents FramesPerSecondLabel As System.Windows.Forms.Label
    Friend WithEvents FramesPerSecondInput As System.Windows.Forms.TextBox
    Friend WithEvents MaxFramesInputLabel As System.Windows.Forms.Label
    Friend WithEvents MaxFrameInput As System.Windows.Forms.TextBox
    Friend WithEvents SelectedObjectProperties As System.Windows.Forms.PropertyGrid
    Friend WithEvents AnimationSetView As System.Windows.Forms.TreeView
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents BoneMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents LabelAnimationTime As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents BonesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteBoneToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnimationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RefreshKeysToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddNewChannelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddChannelsFromBVHFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportIntoNewChannelsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AppendToThisAnimationEndToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteChannelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteKeyToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetActiveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MixChannelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FromSelectedBoneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EntireChanelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DisableChannelMixtToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteChannelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OffsetAnimationTimeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CurrentBoneChannelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EntireAnimationChannelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScaleAnimationTimeToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ExactBoneNamesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FollowBoneHierarchyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExactBoneNamesToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FollowBoneHierarchyToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RenameAnimationChannelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CurrentBoneChannelToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EntireChannelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllChannelsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CurrentChannelToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EntireAnimationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToCurrentChannelEndToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RenameToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
