''' <summary>
''' The base of the modeler's tool panels (the Create*Control panels, the material, sculpt, deform,
''' colour and effect parameter panels...). Each panel is docked in MainForm's right panel and
''' shows its Caption in a title bar along its top edge; the panels' designers place their own
''' controls below that bar.
''' </summary>
Public Class NimbusBaseControl
    Inherits System.Windows.Forms.UserControl

    Private Const CaptionHeight As Integer = 16
    Private Caption1 As String = ""

    Public Sub New()
        MyBase.New()
        Me.SetStyle(ControlStyles.ResizeRedraw Or ControlStyles.OptimizedDoubleBuffer, True)
    End Sub

    ''' <summary>
    ''' The title shown in the bar along the top of the panel.
    ''' </summary>
    <System.ComponentModel.Category("Appearance")> _
    Public Property Caption() As String
        Get
            Return Caption1
        End Get
        Set(ByVal value As String)
            Caption1 = value
            Me.Invalidate(New Rectangle(0, 0, Me.Width, CaptionHeight))
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        Dim Bar As New Rectangle(0, 0, Me.Width, CaptionHeight)
        e.Graphics.FillRectangle(SystemBrushes.ActiveCaption, Bar)
        TextRenderer.DrawText(e.Graphics, Caption1, Me.Font, Bar, SystemColors.ActiveCaptionText, _
                              TextFormatFlags.Left Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        ControlPaint.DrawBorder(e.Graphics, Me.ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
    End Sub

End Class
