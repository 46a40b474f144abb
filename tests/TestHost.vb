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
        WhileTicking(Work, 50, Sub()
                                   For Each Box As Form In Application.OpenForms
                                       If Box.Modal Then
                                           Dim Field = Box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                           Texts.Add(If(Field Is Nothing, Box.Text, CStr(Field.GetValue(Box))))
                                           Box.Close()
                                           Exit For
                                       End If
                                   Next
                               End Sub)
        Return Texts
    End Function

    ' Runs Work while the main thread's timer calls Tick every Interval milliseconds.
    Private Sub WhileTicking(ByVal Work As Action, ByVal Interval As Integer, ByVal Tick As Action)
        Dim Watch As New Timer With {.Interval = Interval}
        AddHandler Watch.Tick, Sub() Tick()
        Watch.Start()
        Try
            Work()
        Finally
            Watch.Stop()
            Watch.Dispose()
        End Try
    End Sub

    ' The answers to the modeler's own questions (UIMessageBox): its OK button ("Delete", "Yes") and Cancel.
    Public ReadOnly Yes As Action(Of Form) = Sub(Box) CType(Box, NimbusModeler.MessageBoxForm).OK_Button.PerformClick()
    Public ReadOnly No As Action(Of Form) = Sub(Box) CType(Box, NimbusModeler.MessageBoxForm).Cancel_Button.PerformClick()

    ''' <summary>
    ''' Runs Work and hands each modal window it opens to the next of Answers (closing those left over);
    ''' returns their titles, and the message of an answer that failed.
    ''' </summary>
    Public Function Answering(ByVal Work As Action, ByVal ParamArray Answers() As Action(Of Form)) As List(Of String)
        Dim Seen As New List(Of String), Done As New List(Of Form), Busy As Boolean
        WhileTicking(Work, 100, Sub()
                                   If Busy Then Exit Sub
                                   ' A window shown again (the modeler reuses its message box) is a new question.
                                   Done.RemoveAll(Function(Box) Not Box.Visible)
                                   For Each Box As Form In Application.OpenForms
                                       If Box.Modal AndAlso Box.Visible AndAlso Not Done.Contains(Box) Then
                                           Busy = True
                                           Done.Add(Box)
                                           Seen.Add(Box.Text)
                                           Try
                                               If Seen.Count <= Answers.Length AndAlso Answers(Seen.Count - 1) IsNot Nothing Then Answers(Seen.Count - 1)(Box) Else BetweenThumbnails(Box, AddressOf Box.Close)
                                           Catch ex As Exception
                                               Seen.Add(ex.Message)
                                               BetweenThumbnails(Box, AddressOf Box.Close)
                                           Finally
                                               Busy = False
                                           End Try
                                           Exit For
                                       End If
                                   Next
                               End Sub)
        Return Seen
    End Function

    ''' <summary>
    ''' Answers a file dialog with each of Names in turn (a folder, then the files in it).
    ''' </summary>
    Public Function PickFile(ByVal ParamArray Names() As String) As Action(Of Form)
        Return Sub(Box)
                   For Each Name As String In Names
                       Inside(Box).OfType(Of ComboBox).First(Function(C) C.DropDownStyle = ComboBoxStyle.DropDown).Text = Name
                       BetweenThumbnails(Box, AddressOf CType(Inside(Box).First(Function(C) TypeOf C Is Button AndAlso {"Open", "Save"}.Contains(C.Text.Replace("&", ""))), Button).PerformClick)
                   Next
               End Sub
    End Function

    ''' <summary>
    ''' Runs Work on Box once Mono's file view, if Box shows one, is between two picture thumbnails. Its thumbnail
    ''' thread holds a lock while it waits for this thread, and Open, Save and Close take that lock to stop it:
    ''' coming in between, they hang the dialog. A user's click comes after the thumbnails; the test's can't wait.
    ''' </summary>
    Private Sub BetweenThumbnails(ByVal Box As Form, ByVal Work As Action)
        Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        Dim View As Control = Inside(Box).FirstOrDefault(Function(C) C.GetType().Name = "MWFFileView")
        Dim Creator As Object = If(View Is Nothing, Nothing, View.GetType().GetField("thumbCreator", Flags).GetValue(View))
        If Creator Is Nothing Then
            Work()
            Exit Sub
        End If
        Dim Lock As Object = Creator.GetType().GetField("lockobject", Flags).GetValue(Creator)
        While Not Threading.Monitor.TryEnter(Lock, 10)
            Application.DoEvents()
        End While
        Try
            Work()
        Finally
            Threading.Monitor.Exit(Lock)
        End Try
    End Sub

    ''' <summary>
    ''' Every control within Parent, at any depth.
    ''' </summary>
    Public Iterator Function Inside(ByVal Parent As Control) As IEnumerable(Of Control)
        For Each Child As Control In Parent.Controls
            Yield Child
            For Each Inner As Control In Inside(Child)
                Yield Inner
            Next
        Next
    End Function

    ''' <summary>
    ''' Raises one of Target's protected events (OnMouseDown, OnClick, OnScroll...) as Windows would.
    ''' </summary>
    Public Sub Raise(ByVal Target As Control, ByVal OnEvent As String, ByVal Args As EventArgs)
        Target.GetType().GetMethod(OnEvent, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Target, New Object() {Args})
    End Sub

    ''' <summary>
    ''' Calls one of Form's own event handlers, as its menu item or button does.
    ''' </summary>
    Public Sub Click(ByVal Form As Object, ByVal Handler As String)
        Form.GetType().GetMethod(Handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Form, {Form, EventArgs.Empty})
    End Sub
End Module
