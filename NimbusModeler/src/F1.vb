''' <summary>
''' Shows help pages in WebBrowser1, choosing between an online help site and a local Help folder
''' next to the executable. When the form is shown, the code first demands network-connect
''' permission for the application directory, its Help subfolder and the online help address, then
''' navigates according to the OnlineHelp setting. The toolbar button later switches source by its
''' Checked state. A print button opens the browser's print dialog for the current page.
''' </summary>
Public Class F1

    Private Sub F1_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim perm As New Net.WebPermission(Net.NetworkAccess.Connect, My.Application.Info.DirectoryPath)
        perm.AddPermission(Net.NetworkAccess.Connect, My.Application.Info.DirectoryPath & "\Help\")
        perm.AddPermission(Net.NetworkAccess.Connect, "http://www.nimbus-help.example/nimbus/Help/")
        ' Demand throws a security exception when the permission is not granted; it sits outside
        ' the Try, so that exception leaves the handler.
        perm.Demand()
        Try
            If My.Settings.OnlineHelp Then
                ' Both branches navigate to the same address; the offline branch only adds a
                ' message box if Navigate throws.
                If My.Computer.Network.IsAvailable Then
                    WebBrowser1.Navigate("http://www.nimbus-help.example/nimbus/Help/index.htm")
                Else
                    Try
                        WebBrowser1.Navigate("http://www.nimbus-help.example/nimbus/Help/index.htm")
                    Catch ex As Exception
                        MsgBox("Unable to Navegate..." + Chr(13) + Chr(10) + "This computer is not connected to the internet or, the application does not have the necesary permissions. Please contact the computer administrator for support.", MsgBoxStyle.OkOnly, "Help")
                    End Try
                End If
            Else
                Dim path As String = My.Application.Info.DirectoryPath
                If IO.File.Exists(path + "\Help\index.htm") Then
                    WebBrowser1.Navigate(path + "\Help\index.htm")
                ElseIf IO.File.Exists(path + "\..\Help\index.htm") Then
                    WebBrowser1.Navigate(path + "\..\Help\index.htm")
                End If
            End If
        Catch ex As Exception
            Return
        End Try
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        If ToolStripButton1.Checked Then
            If My.Computer.Network.IsAvailable Then
                WebBrowser1.Navigate("http://www.nimbus-help.example/nimbus/Help/index.htm")
            Else
                Try
                    WebBrowser1.Navigate("http://www.nimbus-help.example/nimbus/Help/index.htm")
                Catch ex As Exception
                    MsgBox("Unable to Navegate..." + Chr(13) + Chr(10) + "This computer is not connected to the internet or, the application does not have the necesary permissions. Please contact the computer administrator for support.", MsgBoxStyle.OkOnly, "Help")
                End Try
            End If
        Else
            ' Unlike the Shown handler, this local branch has no parent-folder fallback and
            ' reports a missing index page with a message box.
            Dim path As String = My.Application.Info.DirectoryPath
            If IO.File.Exists(path + "\Help\index.htm") Then
                WebBrowser1.Navigate(path + "\Help\index.htm")
            Else
                MsgBox("Unable to Navegate..." + Chr(13) + Chr(10) + "The application could not locate help resources.", MsgBoxStyle.OkOnly, "Help")
            End If
        End If
    End Sub

    Private Sub PrintToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintToolStripButton.Click
        WebBrowser1.ShowPrintDialog()
    End Sub
End Class
