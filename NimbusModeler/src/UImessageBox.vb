' Shows modal message dialogs and keeps three shared 3D text meshes, for "?", "!" and "X", each
' built once with its own colour. MessageBox builds the meshes on first use, fills and shows the
' MessageBoxForm, and returns its result; OverCritical messages go to a plain MsgBox instead.
' Dispose frees the meshes and clears the Initialized flag, so the next call rebuilds them.
Imports Nimbus

Public Class UIMessageBox

#Region " Shared Private Variables "

    ''' <summary>
    ''' These shared meshes live until Dispose, and the form set up in MessageBox is the only
    ''' consumer shown.
    ''' </summary>
    Friend Shared Interrogation As Nimbus.Geometry
    Friend Shared Information As Nimbus.Geometry
    Friend Shared Critical As Nimbus.Geometry
    Public Shared Initialized As Boolean
#End Region
#Region " Shared Methods "
    Public Shared Sub InitializeMessageBoxMesh()
        ' One TextMesh is reused for all three meshes. Each Create must run before Text and Color
        ' change for the next glyph, or two meshes would share the same glyph.
        If Initialized = False Then
            Interrogation = New Nimbus.Geometry
            Information = New Nimbus.Geometry
            Critical = New Nimbus.Geometry

            Dim props As New Nimbus.TextMesh
            props.Color = System.Drawing.Color.Yellow
            props.Depth = 0.1
            props.Deviation = 0.01
            props.Font = New System.Drawing.Font("Arial", 10, System.Drawing.FontStyle.Bold)
            props.Text = "?"

            Interrogation.Create(props)
            Interrogation.Optimize(Microsoft.DirectX.Direct3D.MeshFlags.OptimizeCompact)
            ' Every mesh gets the same material 0 state: lighting on, alpha blending and vertex
            ' colour off, and UseMaterialRenderState set so that this state is the one used.
            Interrogation.Material(0).RenderState.AlphaBlendEnable = False
            Interrogation.Material(0).RenderState.Lighting = True
            Interrogation.Material(0).RenderState.ColorVertex = False
            Interrogation.Material(0).UseMaterialRenderState = True
            ' Only the "?" mesh is moved, by -0.1 on X.
            Interrogation.X = -0.1

            props.Text = "!"
            props.Color = System.Drawing.Color.YellowGreen
            Information.Create(props)

            Information.Optimize(Microsoft.DirectX.Direct3D.MeshFlags.OptimizeCompact)
            Information.Material(0).RenderState.Lighting = True
            Information.Material(0).RenderState.AlphaBlendEnable = False
            Information.Material(0).RenderState.ColorVertex = False
            Information.Material(0).UseMaterialRenderState = True

            props.Text = "X"
            props.Color = System.Drawing.Color.Red

            Critical.Create(props)
            Critical.Optimize(Microsoft.DirectX.Direct3D.MeshFlags.OptimizeCompact)
            Critical.Material(0).RenderState.Lighting = True
            Critical.Material(0).RenderState.AlphaBlendEnable = False
            Critical.Material(0).RenderState.ColorVertex = False
            Critical.Material(0).UseMaterialRenderState = True

            Initialized = True
        End If
    End Sub
    Public Shared Function MessageBox(ByVal Caption As String, ByVal Text As String, ByVal MessageType As MessageType, Optional ByVal OKText As String = "", Optional ByVal CancelText As String = "") As Windows.Forms.DialogResult
        If Initialized = False Then InitializeMessageBoxMesh()
        ' OverCritical skips the custom form and the meshes' use, and returns the result of a
        ' critical-style MsgBox.
        If MessageType <> MessageType.OverCritical Then

            Dim frm As New MessageBoxForm
            frm.Text = Caption
            frm.Label1.Text = Text
            frm.ToolTip1.SetToolTip(frm.Label1, Text)
            frm.MessageType = MessageType
            ' An empty OKText keeps the form's default caption. The Cancel button is shown only
            ' when CancelText is not empty.
            If OKText <> "" Then frm.OK_Button.Text = OKText
            If CancelText <> "" Then
                frm.Cancel_Button.Text = CancelText
                frm.Cancel_Button.Visible = True
            Else
                frm.Cancel_Button.Visible = False
            End If

            Return frm.ShowDialog()
        Else
            Return MsgBox(Text, MsgBoxStyle.Critical, Caption)
        End If
    End Function

    Public Shared Sub Dispose()
        ' Initialized is cleared first, so a later MessageBox call rebuilds all three meshes.
        Initialized = False

        If Interrogation IsNot Nothing Then
            Interrogation.Dispose()
            Interrogation = Nothing
        End If

        If Information IsNot Nothing Then
            Information.Dispose()
            Information = Nothing
        End If

        If Critical IsNot Nothing Then
            Critical.Dispose()
            Critical = Nothing
        End If
    End Sub

#End Region

End Class
