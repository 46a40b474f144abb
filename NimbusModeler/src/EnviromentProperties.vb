''' <summary>
''' What the scene tree's Enviroment node shows in MainForm's property grid: the viewport's
''' background colour. Changing it raises EnviromentChanged, on which MainForm paints the viewer
''' in the new colour.
''' </summary>
Public Class EnviromentProperties

    Public Event EnviromentChanged()

    ''' <summary>
    ''' The scene the properties belong to; MainForm sets it when the scene is made.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public nimbusscene As MyScene

    ' The viewer starts in its container's colour (MainForm.Initialize).
    Private BackColor1 As Color = SystemColors.ControlDark

    <System.ComponentModel.Category("Enviroment"), System.ComponentModel.Description("The viewport's background colour.")> _
    Public Property BackColor() As Color
        Get
            Return BackColor1
        End Get
        Set(ByVal value As Color)
            BackColor1 = value
            RaiseEvent EnviromentChanged()
        End Set
    End Property

End Class
