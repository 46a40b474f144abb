Imports Xunit
Imports Nimbus

''' <summary>
''' The effect editor's Insert menus: each item puts its declaration at the caret, and the compiled text
''' gives the engine's effect the parameters and bindings the snippets declare.
''' </summary>
Public Class EffectEditorSnippetTests
    <Fact>
    Public Sub InsertedSnippetsCompileIntoParametersTheEngineBinds()
        StartModeler()
        Dim Editor As New NimbusModeler.EffectEditor()
        Editor.Show()
        Editor.EditEffect.Text = ""
        Editor.FloatSliderWidgetToolStripMenuItem.PerformClick()
        Editor.WorldViewProjectionMatrixToolStripMenuItem.PerformClick()
        Editor.LightPositionToolStripMenuItem1.PerformClick()
        Editor.EditEffect.SelectionStart = Editor.EditEffect.TextLength
        Editor.TechniqueToolStripMenuItem1.PerformClick()
        Dim Compiled As String = Nothing
        AddHandler Editor.EffectCompiled, Sub(Text As String, Flags As Microsoft.DirectX.Direct3D.ShaderFlags) Compiled = Text
        CloseMessageBoxes(Sub() Editor.CompileToolStripButton.PerformClick())
        Editor.Close()
        Assert.NotNull(Compiled)

        Dim Made As New Effect
        Made.Create(Compiled)
        Assert.Equal("Float Slider", Made.Parameter("FloatSlider").UIName)
        Assert.Equal(ParameterSemanticType.Transformation, Made.Parameter("WorldViewProjection").SemanticType)
        Assert.NotEqual(ParameterObjectType.None, Made.Parameters.Find(Function(P) P.Name.EndsWith("Position")).BoundObject)
    End Sub
End Class
