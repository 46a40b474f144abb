' Hosts Direct3D rendering in a Windows Forms control through one core held in RendererService.
' Initialize and ReInitialize create the core, subscribe to its ScreenSelected, OnCreate,
' InitializeDevice and OnLost events, and only then call InitializeCore, so each core event is
' raised again as this control's own event. In OnWMPaint mode a frame is drawn by PaintAll on
' Invalidated and on WM_PAINT. In the real-time modes nothing renders until StartRealTime passes
' the control to Core.Run. Until a core exists and reports Initialized, or while in the designer,
' the control shows a logo instead.
Imports System.Threading
Imports Microsoft.DirectX.Direct3D
#Region "UI Render"
Public Class UIRender

#Region "Events"
    Public Event OnScreenSelected(ByRef Screens As SupportedScreens, ByRef MultisampleInfo As MultiSampleInfo)
    Public Event OnCreate()
    Public Event CoreLost()
    Public Event OnCoreInitializeDevice(ByRef Device As Device, ByRef DriverID As Integer, ByRef DevType As Microsoft.DirectX.Direct3D.DeviceType, ByRef HNDL As Control, ByRef CreationFlags As CreateFlags, ByRef PresentParams As PresentParameters)
#End Region


#Region "Shared Members And Properties"
    ''' <summary>
    ''' Falls through to RendererService.Core1, which is shared, so every UIRender sees the same
    ''' core, and this returns Nothing until Initialize has run.
    ''' </summary>
    Public Shared ReadOnly Property Core() As Core
        Get
            If RendererService.Core1 IsNot Nothing Then Return RendererService.Core1
            Return Nothing
        End Get
    End Property
#End Region

#Region "Paint"
    ''' <summary>
    ''' Renders right away when invalidated, but only in OnWMPaint mode and only once the core
    ''' exists and reports Initialized.
    ''' </summary>
    Private Sub UIRender_Invalidated(ByVal sender As Object, ByVal e As System.Windows.Forms.InvalidateEventArgs) Handles Me.Invalidated
        If Me.ControlPaintMode = PaintMode.OnWMPaint Then
            If RendererService.Core1 IsNot Nothing Then If RendererService.Core1.Initialized = True Then Me.PaintAll()
        End If
    End Sub
    ''' <summary>
    ''' In either real-time mode both Invalidated and OnPaint skip rendering, so frames appear only
    ''' after StartRealTime.
    ''' </summary>
    Public Property ControlPaintMode() As PaintMode = PaintMode.OnWMPaint

    Private Sub UIRender_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Opaque stops WinForms from erasing the background before the core draws over it, and
        ' ResizeRedraw repaints the whole control after each resize.
        SetStyle(ControlStyles.Opaque, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Private Sub PaintAll()
        ' Marks the render as a critical region that depends on this physical OS thread, so a host
        ' does not move or abort it mid-frame.
        Thread.BeginCriticalRegion()
        Thread.BeginThreadAffinity()
        Try
            Core.BackColor = Me.BackColor
            Core.RenderOnDemand(Me, 0.0)
        Catch ex As Exception


        Finally
            Thread.EndThreadAffinity()
            Thread.EndCriticalRegion()
        End Try
    End Sub
    ''' <summary>
    ''' The designer, a missing core and an uninitialized core all lead to the same fallback, the
    ''' SmallLogo stretched to Width by Height; once the core is initialized MyBase.OnPaint is
    ''' skipped, so Paint event handlers are no longer raised.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        If Me.DesignMode = False Then
            If RendererService.Core1 IsNot Nothing Then
                If RendererService.Core1.Initialized Then
                    If Me.ControlPaintMode = PaintMode.OnWMPaint Then
                        Me.PaintAll()
                    End If
                Else
                    MyBase.OnPaint(e)
                    e.Graphics.DrawImage(My.Resources.SmallLogo, 0, 0, Width, Height)
                End If
            Else
                MyBase.OnPaint(e)
                e.Graphics.DrawImage(My.Resources.SmallLogo, 0, 0, Width, Height)
            End If
        Else
            MyBase.OnPaint(e)
            e.Graphics.DrawImage(My.Resources.SmallLogo, 0, 0, Width, Height)
        End If


    End Sub
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
#End Region

#Region "Core Initialize Methods"
    ''' <summary>
    ''' Returns at once in design mode; because the handlers are attached before InitializeCore, any
    ''' of these events raised during core initialization are already relayed.
    ''' </summary>
    Public Sub Initialize(ByVal CoreType As CoreCreationType, ByVal UseStencilBuffer As Boolean, ByVal PreserveFloatingPoint As Boolean)
        If Me.DesignMode Then Exit Sub
        RendererService.Initialize(Me, CoreType)
        AddHandler RendererService.Core1.ScreenSelected, AddressOf ScreenSelected
        AddHandler RendererService.Core1.OnCreate, AddressOf onCreate1
        AddHandler RendererService.Core1.InitializeDevice, AddressOf Me.InitializeDevice
        AddHandler RendererService.Core1.OnLost, AddressOf Me.OnCoreLost
        RendererService.InitializeCore(UseStencilBuffer, PreserveFloatingPoint)

    End Sub
    ''' <summary>
    ''' All arguments stay ByRef, so values that OnCoreInitializeDevice handlers assign are written
    ''' back to the caller's variables.
    ''' </summary>
    Public Sub InitializeDevice(ByRef Device As Device, ByRef DriverID As Integer, ByRef DevType As Microsoft.DirectX.Direct3D.DeviceType, ByRef HNDL As Control, ByRef CreationFlags As CreateFlags, ByRef PresentParams As PresentParameters)
        RaiseEvent OnCoreInitializeDevice(Device, DriverID, DevType, HNDL, CreationFlags, PresentParams)
    End Sub
    Private Sub OnCoreLost()
        RaiseEvent CoreLost()
    End Sub

    ''' <summary>
    ''' Finalizes the current core and disposes it if it is not yet disposed, then repeats
    ''' Initialize's steps, so the new core gets its own handler subscriptions.
    ''' </summary>
    Public Sub ReInitialize(ByVal CoreType As CoreCreationType, ByVal UseStencilBuffer As Boolean, ByVal PreserveFloatingPoint As Boolean)
        If Me.DesignMode Then Exit Sub
        RendererService.FinalizeCore(Me)
        If RendererService.Core1 IsNot Nothing Then If RendererService.Core1.Disposed = False Then RendererService.Core1.Dispose()
        RendererService.Core1 = Nothing

        RendererService.Initialize(Me, CoreType)
        AddHandler RendererService.Core1.ScreenSelected, AddressOf ScreenSelected
        AddHandler RendererService.Core1.OnCreate, AddressOf onCreate1
        AddHandler RendererService.Core1.InitializeDevice, AddressOf InitializeDevice
        AddHandler RendererService.Core1.OnLost, AddressOf Me.OnCoreLost
        RendererService.InitializeCore(UseStencilBuffer, PreserveFloatingPoint)
    End Sub

    Private Sub onCreate1()
        RaiseEvent OnCreate()
    End Sub
    Private Sub ScreenSelected(ByRef Screens As SupportedScreens, ByRef MultisampleInfo As MultiSampleInfo)
        RaiseEvent OnScreenSelected(Screens, MultisampleInfo)
    End Sub
#End Region

    ''' <summary>
    ''' Does nothing in OnWMPaint mode; the two real-time modes pass their frame rate, 30 or 60, to
    ''' Core.Run.
    ''' </summary>
    Public Sub StartRealTime()
        If ControlPaintMode = PaintMode.RealTime_30_FPS Then
            Core.Run(Me, 30)
        ElseIf ControlPaintMode = PaintMode.RealTime_60_FPS Then
            Core.Run(Me, 60)
        End If
    End Sub

    Protected Overloads Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Arrow keys are treated as input keys so that they reach the control's key events
        If (keyData = Keys.Up) OrElse _
          (keyData = Keys.Down) OrElse _
          (keyData = Keys.Left) OrElse _
          (keyData = Keys.Right) Then
            Return True
        Else
            Return MyBase.IsInputKey(keyData)
        End If
    End Function
End Class

#End Region
