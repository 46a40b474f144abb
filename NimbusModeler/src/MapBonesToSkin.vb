''' <summary>
''' The skin mapping panel that MainForm shows for Auto-Bind Skin to Skeleton. The user picks how
''' many bones may weigh on a vertex and whether the bones are chosen by their place in the
''' hierarchy or by their distance; Bind raises Done with PerformSkinning True, Cancel with False.
''' </summary>
Public Class MapBonesToSkin
    Inherits NimbusBaseControl

    Public Event Done(ByVal PerformSkinning As Boolean, ByVal CloserInHierarchy As Boolean, ByVal Vlaue As Integer)

    Private WithEvents BonesCount As New NumericUpDown
    Private WithEvents HierarchyOption As New RadioButton
    Private WithEvents DistanceOption As New RadioButton
    Private WithEvents BindButton As New Button
    Private WithEvents CancelBindButton As New Button

    Public Sub New()
        MyBase.New()
        Dim BonesLabel As New Label
        BonesLabel.Text = "Bones per vertex"
        BonesLabel.AutoSize = True
        BonesLabel.Location = New Point(6, 22)
        BonesCount.Minimum = 1
        BonesCount.Maximum = 4
        BonesCount.Value = 4
        BonesCount.Location = New Point(110, 20)
        BonesCount.Width = 50
        HierarchyOption.Text = "Closer in hierarchy"
        HierarchyOption.Checked = True
        HierarchyOption.AutoSize = True
        HierarchyOption.Location = New Point(6, 46)
        DistanceOption.Text = "Closer in distance"
        DistanceOption.AutoSize = True
        DistanceOption.Location = New Point(6, 68)
        BindButton.Text = "Bind"
        BindButton.Location = New Point(6, 96)
        BindButton.Size = New Size(70, 23)
        CancelBindButton.Text = "Cancel"
        CancelBindButton.Location = New Point(82, 96)
        CancelBindButton.Size = New Size(70, 23)
        Me.Controls.AddRange(New Control() {BonesLabel, BonesCount, HierarchyOption, DistanceOption, BindButton, CancelBindButton})
        Me.Size = New Size(205, 135)
    End Sub

    ''' <summary>
    ''' How many bones may influence one vertex.
    ''' </summary>
    Public Property NumberOfBones() As Integer
        Get
            Return CInt(BonesCount.Value)
        End Get
        Set(ByVal value As Integer)
            BonesCount.Value = Math.Max(BonesCount.Minimum, Math.Min(BonesCount.Maximum, value))
        End Set
    End Property

    Private Sub BindButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BindButton.Click
        RaiseEvent Done(True, HierarchyOption.Checked, NumberOfBones)
    End Sub

    Private Sub CancelBindButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CancelBindButton.Click
        RaiseEvent Done(False, HierarchyOption.Checked, NumberOfBones)
    End Sub

End Class
