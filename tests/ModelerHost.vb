Imports Nimbus
Imports NimbusModeler

''' <summary>
''' The modeler started the way My.Application starts it: MainForm made and shown, so that its Shown
''' handler creates the engine's Core on the stand-in device, the first scene and the creation panel.
''' One MainForm serves the whole test run, as the engine keeps one Core for the process.
''' </summary>
Friend Module ModelerHost
    Private Main As MainForm

    Public Function StartModeler() As MainForm
        If Main Is Nothing Then
            ' The default instance (My.Forms.MainForm), which the modeler's panels address as MainForm.
            Main = NimbusModeler.My.MyProject.Forms.MainForm
            Main.Show()
            Application.DoEvents()
        End If
        Return Main
    End Function
End Module
