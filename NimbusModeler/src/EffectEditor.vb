' Declares part of a Windows Forms editor form. It holds menu items, a toolbar button and a
' drop-down button as WithEvents fields, the last selection index and an unsaved-changes flag, a
' public EffectCompiled event and a public string field. The constructor runs InitializeComponent,
' and Dispose releases the component container before the base form.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class EffectEditor
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are WithEvents, any method with a Handles clause naming one of them is
    ''' attached when the field is assigned and detached when it is replaced.
    ''' </summary>
    Friend WithEvents TurbulenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TilableTurbulenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SolidColorToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem6 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NoiseToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColoredNoiseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TilableNoiseToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColoredNoiseToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TurbulenceToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColoredTurbulenceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TurbulenceToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ColoredTurbulenceToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InsertFilePathToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FindText As System.Windows.Forms.ToolStripButton
    Friend WithEvents StandardMaterialGlobalToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StandardPreProcessEffectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StandardPostProcessEffectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripDropDownButton1 As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents DebugginEnabledToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ForceSoftwareShadersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NoPreShadersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NoOptimizationsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    'Last Charector we selected
    Dim sel As Integer = 0

    'Is the Document potentially unsaved at the moment
    Dim CHANGED As Boolean

    'The effect has been compiled.
    Public Event EffectCompiled As EffectEditor.EffectCompiledEventHandler

    ''' <summary>
    ''' No initializer, so it stays Nothing until a caller sets it.
    ''' </summary>
    Public EffectFileLoad As String

    ''' <summary>
    ''' InitializeComponent must run first, since the control fields are Nothing before it is
    ''' called.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base form's Dispose run even if disposing the container throws.
        Try
            ' When disposing is False, the call comes from finalization and the container is left
            ' alone. The Nothing check covers a form whose container was never created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
