' Grows the bottom panel whenever the animation controller raises its Expanded event.
Imports Nimbus
Imports Microsoft.DirectX.Direct3D
Imports Microsoft.DirectX

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    Private Sub AnimationController_Expanded(ByVal ExpandedSize As System.Drawing.Size) Handles AnimationController.Expanded
        ' Width and height are added separately, so both dimensions can change.
        BottomPanel.Size += ExpandedSize
    End Sub

#Region " Generated "


#End Region

End Class
