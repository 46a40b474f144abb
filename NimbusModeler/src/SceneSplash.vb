''' <summary>
''' Borderless splash. BackColor equals TransparencyKey, so any uncovered form area and any image
''' pixels of that colour show through.
''' </summary>
Public NotInheritable Class SceneSplash


    Private tst As String

    Private cop As String

    Private BackGround As System.Drawing.Image


    Private Sub SceneSplash_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        tst = String.Format("Version {0}.{1:00}.{2}.{3}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Build, My.Application.Info.Version.Revision)
        cop = My.Application.Info.Copyright
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
        e.Graphics.DrawImageUnscaled(BackGround, 0, 0)
        e.Graphics.DrawString("Standard Edition", Me.Font, System.Drawing.SystemBrushes.ControlText, 316.0F, 275.0F)
        e.Graphics.DrawString(tst, Me.Font, System.Drawing.SystemBrushes.ControlText, 316.0F, 301.0F)
        e.Graphics.DrawString(cop, Me.Font, System.Drawing.SystemBrushes.ControlText, 316.0F, 327.0F)
    End Sub

    ''' <summary>
    ''' Draws the same image and text as OnPaint, so a position changed in one must also be changed
    ''' in the other.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(e)
        e.Graphics.DrawImageUnscaled(BackGround, 0, 0)
        e.Graphics.DrawString("Standard Edition", Me.Font, System.Drawing.SystemBrushes.ControlText, 316.0F, 275.0F)
        e.Graphics.DrawString(tst, Me.Font, System.Drawing.SystemBrushes.ControlText, 316.0F, 301.0F)
        e.Graphics.DrawString(cop, Me.Font, System.Drawing.SystemBrushes.ControlText, 316.0F, 327.0F)
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Sizing must come after InitializeComponent, which sets a 507 x 362 client size. The form
        ' then matches the image drawn unscaled at 0,0.
        BackGround = My.Resources.NimbusSplash21
        Me.Height = BackGround.Height
        Me.Width = BackGround.Width
    End Sub

    Private Sub SceneSplash_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
    End Sub
End Class
