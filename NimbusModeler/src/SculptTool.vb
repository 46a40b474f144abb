' Keeps the sculpt form's parameter controls in step with the chosen operation. On load, change
' handlers are attached to four option controls. Checking smooth disables all seven parameter
' controls, pull and push enable them all, and set-value enables all but Normal and CameraForward.
' Only the smooth handler has an Else branch.
Imports System.Windows.Forms
Public Class SculptTool

  ''' <summary>
  ''' Each call adds another subscription, so calling this twice would run every handler twice per
  ''' change.
  ''' </summary>
  Private Sub AddAppropiateHandlersFix()

    AddHandler SmoothOption.CheckedChanged, AddressOf Me.SmoothOption_CheckedChanged

    AddHandler PullOption.CheckedChanged, AddressOf Me.PullOption_CheckedChanged

    AddHandler PushOption.CheckedChanged, AddressOf Me.PushOption_CheckedChanged

    AddHandler SetValue.CheckedChanged, AddressOf Me.RadioButton1_CheckedChanged

  End Sub

  Private Sub SmoothOption_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    ' The Else branch re-enables all seven controls whenever smooth is unchecked, whatever option
    ' is chosen next.
    If SmoothOption.Checked Then
      Displacement.Enabled = False
      Tolerance.Enabled = False
      Normal.Enabled = False
      CameraForward.Enabled = False
      x.Enabled = False
      y.Enabled = False
      z.Enabled = False
    Else
      Displacement.Enabled = True
      Tolerance.Enabled = True
      Normal.Enabled = True
      CameraForward.Enabled = True
      x.Enabled = True
      y.Enabled = True
      z.Enabled = True
    End If
  End Sub

  Private Sub PullOption_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    ' Acts only when this option becomes checked; unchecking it changes nothing.
    If PullOption.Checked Then
      Displacement.Enabled = True
      Tolerance.Enabled = True
      Normal.Enabled = True
      CameraForward.Enabled = True
      x.Enabled = True
      y.Enabled = True
      z.Enabled = True
    End If
  End Sub

  Private Sub PushOption_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    If PushOption.Checked Then
      Displacement.Enabled = True
      Tolerance.Enabled = True
      Normal.Enabled = True
      CameraForward.Enabled = True
      x.Enabled = True
      y.Enabled = True
      z.Enabled = True
    End If
  End Sub

  Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
    ' Set-value keeps displacement, tolerance and the x, y, z fields but disables the Normal and
    ' CameraForward choices.
    If SetValue.Checked Then
      Displacement.Enabled = True
      Tolerance.Enabled = True
      Normal.Enabled = False
      CameraForward.Enabled = False
      x.Enabled = True
      y.Enabled = True
      z.Enabled = True
    End If
  End Sub

  Private Sub SculptTool_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Checked-state changes made before Load do not update the controls, since the handlers are
    ' attached only here.
    AddAppropiateHandlersFix()
  End Sub

  Private Sub Operation_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Operation.Paint

  End Sub

  Private Sub Direction_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Direction.Paint

  End Sub
End Class
