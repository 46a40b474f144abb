''' <summary>
''' Shares one Core among any number of UIRender instances, reference-count style. The first
''' Initialize call creates a hidden 500x500 Control and a Core drawn on it. Later calls only add
''' the UI to the list, and a UI already listed is ignored. InitializeCore refuses when no Core
''' exists, or when it is already initialized and not disposed, and shows a message box if
''' initialization fails. FinalizeCore removes the UI, and once the list is empty it disposes the
''' Core and the Control and clears both fields, so a later Initialize starts fresh.
''' </summary>
Public Class RendererService
    Friend Shared Core1 As Core
    Friend Shared InternalHud As Control
    Private Shared ControlList As New System.Collections.Generic.List(Of UIRender)

    Friend Shared Sub Initialize(ByRef UI As UIRender, ByVal CoreType As CoreCreationType)
        If ControlList.Contains(UI) Then Return
        If ControlList.Count = 0 Then
            InternalHud = New Control
            InternalHud.Height = 500
            InternalHud.Width = 500
            Core1 = New Core(InternalHud, CoreType)

        End If
        ControlList.Add(UI)
    End Sub

    Public Shared Function InitializeCore(ByVal UseStencilBuffer As Boolean, ByVal FloatingPoint As Boolean) As Boolean

        If Core1 Is Nothing OrElse (Not Core1.Disposed And Core1.Initialized) Then Return False
        If Not Core1.Initialize(False, UseStencilBuffer, FloatingPoint) Then
            MsgBox("Component Could Not Initialize")
            Return False
        End If
        Return True
    End Function

    Public Shared Sub FinalizeCore(ByRef UI As UIRender)

        If Not ControlList.Contains(UI) Then
            If ControlList.Count = 0 Then
                If Core1 Is Nothing Then
                    Return
                ElseIf Core1.Disposed Then
                    Core1 = Nothing
                    Return
                End If
            End If
        Else
            ControlList.Remove(UI)
        End If

        If ControlList.Count = 0 Then
            If Not Core1 Is Nothing Then
                If Not Core1.Disposed Then
                    Core1.Dispose()
                End If
                Core1 = Nothing
            End If

            If Not InternalHud Is Nothing AndAlso Not InternalHud.Disposing Then
                Try
                    InternalHud.Dispose()
                Catch ex As Exception

                Finally
                    InternalHud = Nothing
                End Try
            End If
        End If

    End Sub
End Class
