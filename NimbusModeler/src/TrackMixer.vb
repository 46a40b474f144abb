Imports Microsoft.DirectX

Public Class TrackMixer

    ''' <summary>
    ''' Holds -1 while no track is loaded into the controls, which makes every change handler skip
    ''' its work, and otherwise holds the index into tracks being edited.
    ''' </summary>
    Private currentAnimationSeleted As Integer = -1
    Friend anim As Nimbus.AnimationLayerRoot
    ''' <summary>
    ''' Working copies of the track descriptions that the controls edit; anim only gets them back
    ''' when Button1 is clicked.
    ''' </summary>
    Friend tracks() As Direct3D.TrackDescription
    ''' <summary>
    ''' True only while a track's values are loaded into the controls, so that their change handlers
    ''' do not write those same values back into tracks.
    ''' </summary>
    Private FromListBox As Boolean
    Private Sub TrackMixer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Copies every track description of the animation and fills ListBox1 with the registered
    ''' animation names, then selects the first entry so its values appear in the controls.
    ''' </summary>
    Public Sub SetAnim(ByVal animation As Nimbus.AnimationLayerRoot)
        anim = animation
        ReDim tracks(anim.NumberOfAnimations - 1)
        ' Reset before clearing the list so that any SelectedIndexChanged raised by Clear passes
        ' the -1 guard without reading tracks.
        currentAnimationSeleted = -1
        ListBox1.Items.Clear()
        Dim SourceAnimNames As String() = anim.RegisteredAnimations()
        Dim i As Integer
        For i = 0 To anim.NumberOfAnimations - 1
            tracks(i) = anim.GetTrackDescription(i)
        Next
        Dim j As Integer
        For j = 0 To SourceAnimNames.Length - 1 Step 1
            ListBox1.Items.Add(SourceAnimNames(j))
        Next j
        ' Set before SelectedIndex so that the handler it raises passes its guard and loads track
        ' 0 into the controls.
        currentAnimationSeleted = 0
        ListBox1.SelectedIndex = 0
    End Sub

    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox1.SelectedIndexChanged
        If anim Is Nothing Then Return
        If currentAnimationSeleted <> -1 Then
            FromListBox = True
            currentAnimationSeleted = ListBox1.SelectedIndex
            AnimationTrackEnabled.Checked = tracks(currentAnimationSeleted).Enable
            ' The priority value is used directly as the combo box index, so the box's items must
            ' be in priority-value order.
            AnimationBlendPriority.SelectedIndex = tracks(currentAnimationSeleted).Priority
            AnimationTrackSpeed.Value = tracks(currentAnimationSeleted).Speed
            AnimationTrackWeight.Value = tracks(currentAnimationSeleted).Weight
            FromListBox = False
        End If
    End Sub

    Private Sub AnimationBlendPriority_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnimationBlendPriority.SelectedIndexChanged
        If anim Is Nothing Then Return
        ' Only changes made by the user reach the selected track; loads done by the list handler
        ' are skipped.
        If Not FromListBox AndAlso currentAnimationSeleted <> -1 Then
            tracks(currentAnimationSeleted).Priority = AnimationBlendPriority.SelectedIndex
        End If
    End Sub

    Private Sub AnimationTrackEnabled_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnimationTrackEnabled.CheckedChanged
        If anim Is Nothing Then Return
        If Not FromListBox AndAlso currentAnimationSeleted <> -1 Then
            tracks(currentAnimationSeleted).Enable = AnimationTrackEnabled.Checked
        End If
    End Sub

    Private Sub AnimationTrackSpeed_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnimationTrackSpeed.ValueChanged
        If anim Is Nothing Then Return
        If Not FromListBox AndAlso currentAnimationSeleted <> -1 Then
            tracks(currentAnimationSeleted).Speed = AnimationTrackSpeed.Value
        End If
    End Sub

    Private Sub AnimationTrackWeight_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AnimationTrackWeight.ValueChanged
        If anim Is Nothing Then Return
        If Not FromListBox AndAlso currentAnimationSeleted <> -1 Then
            tracks(currentAnimationSeleted).Weight = AnimationTrackWeight.Value
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If anim Is Nothing Then
            DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
            Return
        End If
        ' Writes each edited description back by the same index it was read from in SetAnim.
        For i As Integer = 0 To tracks.Length - 1 Step 1
            anim.SetTrackDescription(i, tracks(i))
        Next
        ' Drops both references, so SetAnim must be called again before the form is reused.
        anim = Nothing
        tracks = Nothing
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
