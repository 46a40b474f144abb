Imports System.IO
Imports Microsoft.DirectX.Direct3D
Imports Nimbus

' The engine keeps one Core for the whole process, and message boxes are modal: tests run one at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' What the tests share: the engine's Core started the way the modeler starts it, a scratch folder,
''' and a watcher that closes the message boxes the code shows and keeps their text.
''' </summary>
Friend Module TestHost
    ''' <summary>
    ''' The engine's Core, as the modeler starts it (ModelerHost.StartModeler).
    ''' </summary>
    Public Function StartCore() As Core
        StartModeler()
        Return UIRender.Core
    End Function

    Public Function ScratchFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "nimbus-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    ''' <summary>
    ''' Runs Work and closes each message box it opens; returns their texts, in order.
    ''' </summary>
    Public Function CloseMessageBoxes(ByVal Work As Action) As List(Of String)
        Dim Texts As New List(Of String)
        Dim Watch As New Timer With {.Interval = 50}
        AddHandler Watch.Tick, Sub()
                                   For Each Box As Form In Application.OpenForms
                                       If Box.Modal Then
                                           Dim Field = Box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                           Texts.Add(If(Field Is Nothing, Box.Text, CStr(Field.GetValue(Box))))
                                           Box.Close()
                                           Exit For
                                       End If
                                   Next
                               End Sub
        Watch.Start()
        Try
            Work()
        Finally
            Watch.Stop()
            Watch.Dispose()
        End Try
        Return Texts
    End Function
End Module
