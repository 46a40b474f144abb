' Menu handlers of the effect editor that splice ready-made HLSL effect text into the EditEffect
' rich text box at the caret. Each snippet handler follows the same sequence: DeleteSelection runs
' first, the snippet is inserted at SelectionStart by rebuilding the whole Text string, and the
' caret is then set to sel, a value held by the class. The texture snippets declare an annotated
' virtualTexture plus a matching sampler whose Function annotation names a generator, in a 2D
' family and a 3D family. Other handlers insert standard script headers or a chosen file path. One
' handler builds a small modal search dialog and runs the find after the dialog closes.
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class EffectEditor
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handler shape carrying effect source text together with the Direct3D ShaderFlags it is
    ''' paired with; none of the handlers here raises an event of this type.
    ''' </summary>
    Public Delegate Sub EffectCompiledEventHandler(ByVal Effect As String, ByVal Flags As ShaderFlags)

    ''' <summary>
    ''' Inserts a 2D A8R8G8B8 texture of 256 by 256 whose Function annotation is TilableNoise,
    ''' together with a sampler2D that clamps U and V and filters linearly for magnification,
    ''' minification and mips.
    ''' </summary>
    Private Sub TilableNoiseToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TilableNoiseToolStripMenuItem1.Click
        ' DeleteSelection runs before SelectionStart is read, so any change it makes to the text
        ' or selection decides where the snippet lands.
        DeleteSelection()
        ' The insertion point is read from SelectionStart before Text is reassigned, and replacing
        ' Text as a whole moves the caret, which is why it is set again afterwards. Each line ends
        ' with Chr(13)+Chr(10), a CRLF pair, so the snippet carries Windows line breaks.
        EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, "texture virtualTexture <" + Chr(13) + Chr(10) + _
           "        string UIName = ""Virtual Generated Texture"";" + Chr(13) + Chr(10) + _
           "        string ResourceType = ""2D"";" + Chr(13) + Chr(10) + _
           "        string Format = ""A8R8G8B8""; //Modify this line if needed" + Chr(13) + Chr(10) + _
           "        string Function = ""NimbusFunction : TilableNoise"";" + Chr(13) + Chr(10) + _
           "        float2 Dimensions = { 256, 256 }; //Insert Your Dimension here" + Chr(13) + Chr(10) + _
           ">;" + Chr(13) + Chr(10) + Chr(13) + Chr(10) + _
           "sampler2D virtualTextureSampler = sampler_state" + Chr(13) + Chr(10) + _
           "{" + Chr(13) + Chr(10) + _
           "     Texture = <virtualTexture>;" + Chr(13) + Chr(10) + _
           "        AddressU = Clamp;" + Chr(13) + Chr(10) + _
           "     AddressV = Clamp;" + Chr(13) + Chr(10) + _
           "        MagFilter = Linear;" + Chr(13) + Chr(10) + _
           "       MipFilter = Linear;" + Chr(13) + Chr(10) + _
           "        MinFilter = Linear;" + Chr(13) + Chr(10) + _
           "};")

        ' Sets the caret to sel instead of leaving it where the Text assignment put it; the
        ' snippet length is not added here, so this line does not move the caret past the new
        ' text.
        EditEffect.SelectionStart = sel
    End Sub

    ''' <summary>
    ''' Same 2D TilableNoise texture with Colored set to 1 and two float4 colors: color1 is
    ''' transparent black (0,0,0,0) and color2 is opaque white (1,1,1,1).
    ''' </summary>
    Private Sub ColoredNoiseToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColoredNoiseToolStripMenuItem1.Click
        DeleteSelection()
        EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, "texture virtualTexture <" + Chr(13) + Chr(10) + _
           "        string UIName = ""Virtual Generated Texture"";" + Chr(13) + Chr(10) + _
           "        string ResourceType = ""2D"";" + Chr(13) + Chr(10) + _
           "        string Format = ""A8R8G8B8""; //Modify this line if needed" + Chr(13) + Chr(10) + _
           "        string Function = ""NimbusFunction : TilableNoise"";" + Chr(13) + Chr(10) + _
           "        bool Colored = 1;" + Chr(13) + Chr(10) + _
           "        float4 color1 = float4(0,0,0,0);" + Chr(13) + Chr(10) + _
           "        float4 color2 = float4(1,1,1,1);" + Chr(13) + Chr(10) + _
           "        float2 Dimensions = { 256, 256 }; //Insert Your Dimension here" + Chr(13) + Chr(10) + _
           ">;" + Chr(13) + Chr(10) + Chr(13) + Chr(10) + _
           "sampler2D virtualTextureSampler = sampler_state" + Chr(13) + Chr(10) + _
           "{" + Chr(13) + Chr(10) + _
           "     Texture = <virtualTexture>;" + Chr(13) + Chr(10) + _
           "        AddressU = Clamp;" + Chr(13) + Chr(10) + _
           "     AddressV = Clamp;" + Chr(13) + Chr(10) + _
           "        MagFilter = Linear;" + Chr(13) + Chr(10) + _
           "       MipFilter = Linear;" + Chr(13) + Chr(10) + _
           "        MinFilter = Linear;" + Chr(13) + Chr(10) + _
           "};")

        EditEffect.SelectionStart = sel
    End Sub

    ''' <summary>
    ''' Plain 2D variant identical to the TilableNoise snippet except that the Function annotation
    ''' names Turbulence.
    ''' </summary>
    Private Sub TurbulenceToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TurbulenceToolStripMenuItem1.Click
        DeleteSelection()
        EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, "texture virtualTexture <" + Chr(13) + Chr(10) + _
           "        string UIName = ""Virtual Generated Texture"";" + Chr(13) + Chr(10) + _
           "        string ResourceType = ""2D"";" + Chr(13) + Chr(10) + _
           "        string Format = ""A8R8G8B8""; //Modify this line if needed" + Chr(13) + Chr(10) + _
           "        string Function = ""NimbusFunction : Turbulence"";" + Chr(13) + Chr(10) + _
           "        float2 Dimensions = { 256, 256 }; //Insert Your Dimension here" + Chr(13) + Chr(10) + _
           ">;" + Chr(13) + Chr(10) + Chr(13) + Chr(10) + _
           "sampler2D virtualTextureSampler = sampler_state" + Chr(13) + Chr(10) + _
           "{" + Chr(13) + Chr(10) + _
           "     Texture = <virtualTexture>;" + Chr(13) + Chr(10) + _
           "        AddressU = Clamp;" + Chr(13) + Chr(10) + _
           "     AddressV = Clamp;" + Chr(13) + Chr(10) + _
           "        MagFilter = Linear;" + Chr(13) + Chr(10) + _
           "       MipFilter = Linear;" + Chr(13) + Chr(10) + _
           "        MinFilter = Linear;" + Chr(13) + Chr(10) + _
           "};")

        EditEffect.SelectionStart = sel
    End Sub

    ''' <summary>
    ''' 2D Turbulence with Colored = 1 and the same black and white color pair as the colored noise
    ''' snippet.
    ''' </summary>
    Private Sub ColoredTurbulenceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColoredTurbulenceToolStripMenuItem.Click
        DeleteSelection()
        EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, "texture virtualTexture <" + Chr(13) + Chr(10) + _
           "        string UIName = ""Virtual Generated Texture"";" + Chr(13) + Chr(10) + _
           "        string ResourceType = ""2D"";" + Chr(13) + Chr(10) + _
           "        string Format = ""A8R8G8B8""; //Modify this line if needed" + Chr(13) + Chr(10) + _
           "        string Function = ""NimbusFunction : Turbulence"";" + Chr(13) + Chr(10) + _
           "        bool Colored = 1;" + Chr(13) + Chr(10) + _
           "        float4 color1 = float4(0,0,0,0);" + Chr(13) + Chr(10) + _
           "        float4 color2 = float4(1,1,1,1);" + Chr(13) + Chr(10) + _
           "        float2 Dimensions = { 256, 256 }; //Insert Your Dimension here" + Chr(13) + Chr(10) + _
           ">;" + Chr(13) + Chr(10) + Chr(13) + Chr(10) + _
           "sampler2D virtualTextureSampler = sampler_state" + Chr(13) + Chr(10) + _
           "{" + Chr(13) + Chr(10) + _
           "     Texture = <virtualTexture>;" + Chr(13) + Chr(10) + _
           "        AddressU = Clamp;" + Chr(13) + Chr(10) + _
           "     AddressV = Clamp;" + Chr(13) + Chr(10) + _
           "        MagFilter = Linear;" + Chr(13) + Chr(10) + _
           "       MipFilter = Linear;" + Chr(13) + Chr(10) + _
           "        MinFilter = Linear;" + Chr(13) + Chr(10) + _
           "};")

        EditEffect.SelectionStart = sel
    End Sub

    ''' <summary>
    ''' Despite the menu item's name, this handler inserts the TilableTurbulence function; the rest
    ''' of the 2D block matches the other 2D snippets.
    ''' </summary>
    Private Sub TurbulenceToolStripMenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TurbulenceToolStripMenuItem2.Click
        DeleteSelection()
        EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, "texture virtualTexture <" + Chr(13) + Chr(10) + _
           "        string UIName = ""Virtual Generated Texture"";" + Chr(13) + Chr(10) + _
           "        string ResourceType = ""2D"";" + Chr(13) + Chr(10) + _
           "        string Format = ""A8R8G8B8""; //Modify this line if needed" + Chr(13) + Chr(10) + _
           "        string Function = ""NimbusFunction : TilableTurbulence"";" + Chr(13) + Chr(10) + _
           "        float2 Dimensions = { 256, 256 }; //Insert Your Dimension here" + Chr(13) + Chr(10) + _
           ">;" + Chr(13) + Chr(10) + Chr(13) + Chr(10) + _
           "sampler2D virtualTextureSampler = sampler_state" + Chr(13) + Chr(10) + _
           "{" + Chr(13) + Chr(10) + _
           "     Texture = <virtualTexture>;" + Chr(13) + Chr(10) + _
           "        AddressU = Clamp;" + Chr(13) + Chr(10) + _
           "     AddressV = Clamp;" + Chr(13) + Chr(10) + _
           "        MagFilter = Linear;" + Chr(13) + Chr(10) + _
           "       MipFilter = Linear;" + Chr(13) + Chr(10) + _
           "        MinFilter = Linear;" + Chr(13) + Chr(10) + _
           "};")

        EditEffect.SelectionStart = sel
    End Sub

    ''' <summary>
    ''' Colored 2D TilableTurbulence, with the same two color values as the other colored snippets.
    ''' </summary>
    Private Sub ColoredTurbulenceToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColoredTurbulenceToolStripMenuItem1.Click
        DeleteSelection()
        EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, "texture virtualTexture <" + Chr(13) + Chr(10) + _
           "        string UIName = ""Virtual Generated Texture"";" + Chr(13) + Chr(10) + _
           "        string ResourceType = ""2D"";" + Chr(13) + Chr(10) + _
           "        string Format = ""A8R8G8B8""; //Modify this line if needed" + Chr(13) + Chr(10) + _
           "        string Function = ""NimbusFunction : TilableTurbulence"";" + Chr(13) + Chr(10) + _
           "        bool Colored = 1;" + Chr(13) + Chr(10) + _
           "        float4 color1 = float4(0,0,0,0);" + Chr(13) + Chr(10) + _
           "        float4 color2 = float4(1,1,1,1);" + Chr(13) + Chr(10) + _
           "        float2 Dimensions = { 256, 256 }; //Insert Your Dimension here" + Chr(13) + Chr(10) + _
           ">;" + Chr(13) + Chr(10) + Chr(13) + Chr(10) + _
           "sampler2D virtualTextureSampler = sampler_state" + Chr(13) + Chr(10) + _
           "{" + Chr(13) + Chr(10) + _
           "     Texture = <virtualTexture>;" + Chr(13) + Chr(10) + _
           "        AddressU = Clamp;" + Chr(13) + Chr(10) + _
           "     AddressV = Clamp;" + Chr(13) + Chr(10) + _
           "        MagFilter = Linear;" + Chr(13) + Chr(10) + _
           "       MipFilter = Linear;" + Chr(13) + Chr(10) + _
           "        MinFilter = Linear;" + Chr(13) + Chr(10) + _
           "};")

        EditEffect.SelectionStart = sel
    End Sub

    ''' <summary>
    ''' 2D SolidColor snippet: Colored = 1 and only color1, set to opaque white (1,1,1,1); no color2
    ''' line is written.
    ''' </summary>
    Private Sub SolidColorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SolidColorToolStripMenuItem.Click
        DeleteSelection()
        EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, "texture virtualTexture <" + Chr(13) + Chr(10) + _
           "        string UIName = ""Virtual Generated Texture"";" + Chr(13) + Chr(10) + _
           "        string ResourceType = ""2D"";" + Chr(13) + Chr(10) + _
           "        string Format = ""A8R8G8B8""; //Modify this line if needed" + Chr(13) + Chr(10) + _
           "        string Function = ""NimbusFunction : SolidColor"";" + Chr(13) + Chr(10) + _
           "        bool Colored = 1;" + Chr(13) + Chr(10) + _
           "        float4 color1 = float4(1,1,1,1);" + Chr(13) + Chr(10) + _
           "        float2 Dimensions = { 256, 256 }; //Insert Your Dimension here" + Chr(13) + Chr(10) + _
           ">;" + Chr(13) + Chr(10) + Chr(13) + Chr(10) + _
           "sampler2D virtualTextureSampler = sampler_state" + Chr(13) + Chr(10) + _
           "{" + Chr(13) + Chr(10) + _
           "     Texture = <virtualTexture>;" + Chr(13) + Chr(10) + _
           "        AddressU = Clamp;" + Chr(13) + Chr(10) + _
           "     AddressV = Clamp;" + Chr(13) + Chr(10) + _
           "        MagFilter = Linear;" + Chr(13) + Chr(10) + _
           "       MipFilter = Linear;" + Chr(13) + Chr(10) + _
           "        MinFilter = Linear;" + Chr(13) + Chr(10) + _
           "};")

        EditEffect.SelectionStart = sel
    End Sub

    ''' <summary>
    ''' First of the 3D snippets: ResourceType is 3D, format L8, Dimensions a float3 of 64 per side,
    ''' so 64 × 64 × 64 = 262144 texels, and Noise as the function. The sampler is declared as plain
    ''' sampler rather than sampler2D and also clamps the W coordinate.
    ''' </summary>
    Private Sub ToolStripMenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem3.Click
        DeleteSelection()
        EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, "texture virtualTexture <" + Chr(13) + Chr(10) + _
           "        string UIName = ""Virtual Generated Texture"";" + Chr(13) + Chr(10) + _
           "        string ResourceType = ""3D"";" + Chr(13) + Chr(10) + _
           "        string Format = ""L8""; //Modify this line if needed" + Chr(13) + Chr(10) + _
           "        string Function = ""NimbusFunction : Noise"";" + Chr(13) + Chr(10) + _
           "        float3 Dimensions = { 64, 64, 64}; //Insert Your Dimension here" + Chr(13) + Chr(10) + _
           ">;" + Chr(13) + Chr(10) + Chr(13) + Chr(10) + _
           "sampler virtualTextureSampler = sampler_state" + Chr(13) + Chr(10) + _
           "{" + Chr(13) + Chr(10) + _
           "     Texture = <virtualTexture>;" + Chr(13) + Chr(10) + _
           "        AddressU = Clamp;" + Chr(13) + Chr(10) + _
           "     AddressV = Clamp;" + Chr(13) + Chr(10) + _
           "        AddressW = Clamp;" + Chr(13) + Chr(10) + _
           "        MagFilter = Linear;" + Chr(13) + Chr(10) + _
           "       MipFilter = Linear;" + Chr(13) + Chr(10) + _
           "        MinFilter = Linear;" + Chr(13) + Chr(10) + _
           "};")

        EditEffect.SelectionStart = sel
    End Sub

    ''' <summary>
    ''' 3D L8 block naming TilableNoise, otherwise identical to the 3D Noise block.
    ''' </summary>
    Private Sub ToolStripMenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem4.Click
        DeleteSelection()
        EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, "texture virtualTexture <" + Chr(13) + Chr(10) + _
           "        string UIName = ""Virtual Generated Texture"";" + Chr(13) + Chr(10) + _
           "        string ResourceType = ""3D"";" + Chr(13) + Chr(10) + _
           "        string Format = ""L8""; //Modify this line if needed" + Chr(13) + Chr(10) + _
           "        string Function = ""NimbusFunction : TilableNoise"";" + Chr(13) + Chr(10) + _
           "        float3 Dimensions = { 64, 64, 64}; //Insert Your Dimension here" + Chr(13) + Chr(10) + _
           ">;" + Chr(13) + Chr(10) + Chr(13) + Chr(10) + _
           "sampler virtualTextureSampler = sampler_state" + Chr(13) + Chr(10) + _
           "{" + Chr(13) + Chr(10) + _
           "     Texture = <virtualTexture>;" + Chr(13) + Chr(10) + _
           "        AddressU = Clamp;" + Chr(13) + Chr(10) + _
           "     AddressV = Clamp;" + Chr(13) + Chr(10) + _
           "        AddressW = Clamp;" + Chr(13) + Chr(10) + _
           "        MagFilter = Linear;" + Chr(13) + Chr(10) + _
           "       MipFilter = Linear;" + Chr(13) + Chr(10) + _
           "        MinFilter = Linear;" + Chr(13) + Chr(10) + _
           "};")

        EditEffect.SelectionStart = sel
    End Sub

    ''' <summary>
    ''' 3D L8 block naming Turbulence, otherwise identical to the 3D Noise block.
    ''' </summary>
    Private Sub ToolStripMenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem5.Click
        DeleteSelection()
        EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, "texture virtualTexture <" + Chr(13) + Chr(10) + _
           "        string UIName = ""Virtual Generated Texture"";" + Chr(13) + Chr(10) + _
           "        string ResourceType = ""3D"";" + Chr(13) + Chr(10) + _
           "        string Format = ""L8""; //Modify this line if needed" + Chr(13) + Chr(10) + _
           "        string Function = ""NimbusFunction : Turbulence"";" + Chr(13) + Chr(10) + _
           "        float3 Dimensions = { 64, 64, 64}; //Insert Your Dimension here" + Chr(13) + Chr(10) + _
           ">;" + Chr(13) + Chr(10) + Chr(13) + Chr(10) + _
           "sampler virtualTextureSampler = sampler_state" + Chr(13) + Chr(10) + _
           "{" + Chr(13) + Chr(10) + _
           "     Texture = <virtualTexture>;" + Chr(13) + Chr(10) + _
           "        AddressU = Clamp;" + Chr(13) + Chr(10) + _
           "     AddressV = Clamp;" + Chr(13) + Chr(10) + _
           "        AddressW = Clamp;" + Chr(13) + Chr(10) + _
           "        MagFilter = Linear;" + Chr(13) + Chr(10) + _
           "       MipFilter = Linear;" + Chr(13) + Chr(10) + _
           "        MinFilter = Linear;" + Chr(13) + Chr(10) + _
           "};")

        EditEffect.SelectionStart = sel
    End Sub

    ''' <summary>
    ''' 3D L8 block naming TilableTurbulence, otherwise identical to the 3D Noise block.
    ''' </summary>
    Private Sub ToolStripMenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem6.Click
        DeleteSelection()
        EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, "texture virtualTexture <" + Chr(13) + Chr(10) + _
           "        string UIName = ""Virtual Generated Texture"";" + Chr(13) + Chr(10) + _
           "        string ResourceType = ""3D"";" + Chr(13) + Chr(10) + _
           "        string Format = ""L8""; //Modify this line if needed" + Chr(13) + Chr(10) + _
           "        string Function = ""NimbusFunction : TilableTurbulence"";" + Chr(13) + Chr(10) + _
           "        float3 Dimensions = { 64, 64, 64}; //Insert Your Dimension here" + Chr(13) + Chr(10) + _
           ">;" + Chr(13) + Chr(10) + Chr(13) + Chr(10) + _
           "sampler virtualTextureSampler = sampler_state" + Chr(13) + Chr(10) + _
           "{" + Chr(13) + Chr(10) + _
           "     Texture = <virtualTexture>;" + Chr(13) + Chr(10) + _
           "        AddressU = Clamp;" + Chr(13) + Chr(10) + _
           "     AddressV = Clamp;" + Chr(13) + Chr(10) + _
           "        AddressW = Clamp;" + Chr(13) + Chr(10) + _
           "        MagFilter = Linear;" + Chr(13) + Chr(10) + _
           "       MipFilter = Linear;" + Chr(13) + Chr(10) + _
           "        MinFilter = Linear;" + Chr(13) + Chr(10) + _
           "};")

        EditEffect.SelectionStart = sel
    End Sub

    ''' <summary>
    ''' 3D SolidColor block; unlike the 2D SolidColor snippet it writes neither Colored nor color1.
    ''' </summary>
    Private Sub ToolStripMenuItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItem7.Click
        DeleteSelection()
        EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, "texture virtualTexture <" + Chr(13) + Chr(10) + _
           "        string UIName = ""Virtual Generated Texture"";" + Chr(13) + Chr(10) + _
           "        string ResourceType = ""3D"";" + Chr(13) + Chr(10) + _
           "        string Format = ""L8""; //Modify this line if needed" + Chr(13) + Chr(10) + _
           "        string Function = ""NimbusFunction : SolidColor"";" + Chr(13) + Chr(10) + _
           "        float3 Dimensions = { 64, 64, 64}; //Insert Your Dimension here" + Chr(13) + Chr(10) + _
           ">;" + Chr(13) + Chr(10) + Chr(13) + Chr(10) + _
           "sampler virtualTextureSampler = sampler_state" + Chr(13) + Chr(10) + _
           "{" + Chr(13) + Chr(10) + _
           "     Texture = <virtualTexture>;" + Chr(13) + Chr(10) + _
           "        AddressU = Clamp;" + Chr(13) + Chr(10) + _
           "     AddressV = Clamp;" + Chr(13) + Chr(10) + _
           "        AddressW = Clamp;" + Chr(13) + Chr(10) + _
           "        MagFilter = Linear;" + Chr(13) + Chr(10) + _
           "       MipFilter = Linear;" + Chr(13) + Chr(10) + _
           "        MinFilter = Linear;" + Chr(13) + Chr(10) + _
           "};")

        EditEffect.SelectionStart = sel
    End Sub

    ''' <summary>
    ''' Asks up front whether the path should be relative, then lets the user pick a single file and
    ''' inserts its path at the caret.
    ''' </summary>
    Private Sub InsertFilePathToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InsertFilePathToolStripMenuItem.Click
        ' The answer is taken before the file dialog opens, so it stands even if the user then
        ' cancels; only an OK result selects the short form below.
        Dim res As DialogResult = UIMessageBox.MessageBox("Effect Editor...", "Would you like this to be a relative file path?", MessageType.Exclamation, "Yes", "NO")
        Dim ofd As New OpenFileDialog
        ' Browsing starts from the LastEffectFilePath setting; this handler reads the setting but
        ' does not write it back.
        ofd.InitialDirectory = My.MySettings.Default.LastEffectFilePath
        ofd.Multiselect = False
        ' Cancelling the file dialog leaves the text untouched, and DeleteSelection is not called
        ' on that path.
        If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
            DeleteSelection()
            ' With an OK answer only the file name is inserted, so C:\fx\maps\rock.dds becomes
            ' rock.dds; any other answer inserts the full path.
            If res = Windows.Forms.DialogResult.OK Then
                EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, IO.Path.GetFileName(ofd.FileName))
            Else
                EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, ofd.FileName)
            End If
            EditEffect.SelectionStart = sel
        End If
    End Sub

    ''' <summary>
    ''' Builds a throwaway modal Find dialog in code, then, after it closes, searches EditEffect
    ''' forward from the current selection and wraps to the start once.
    ''' </summary>
    Private Sub FindText_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FindText.Click
        Dim f As New Form
        Dim data As New TextBox
        Dim lbl As New Label
        Dim btn As New Button
        lbl.Text = "Find what:"
        lbl.AutoSize = True
        f.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
        ' Size is a fraction of the screen working area using integer division: a 1920 by 1040
        ' working area gives a form 1920 \ 6 = 320 wide and 1040 \ 8 = 130 high.
        f.Height = My.Computer.Screen.WorkingArea.Height \ 8
        f.Width = My.Computer.Screen.WorkingArea.Width \ 6
        f.StartPosition = FormStartPosition.CenterParent
        data.Left = 4
        ' Centres the text box vertically in the client area with 4 pixels of margin on each side;
        ' the label sits 2 pixels above it and the button 2 pixels below, right-aligned with an 8
        ' pixel gap.
        data.Top = (f.ClientRectangle.Height \ 2) - (data.Height \ 2)
        data.Width = f.ClientRectangle.Width - 8
        lbl.Top = data.Top - lbl.Height - 2
        ' A non-empty selection pre-fills the search text, so selecting a word before opening the
        ' dialog searches for that word.
        If EditEffect.SelectionLength > 0 Then
            data.Text = EditEffect.SelectedText
        End If
        btn.Height = 20
        btn.Width = 40
        btn.Top = data.Top + data.Height + 2
        ' The Find button only closes the form; the search itself runs after ShowDialog returns,
        ' so closing the window any other way also searches with whatever text is in the box.
        AddHandler btn.Click, AddressOf SearshButtonClicked
        btn.Left = f.ClientRectangle.Width - btn.Width - 8
        f.Controls.Add(data)
        f.Controls.Add(btn)
        f.Controls.Add(lbl)
        btn.Text = "Find"
        f.Text = "Search"
        ' ShowDialog with Me as owner blocks here until the dialog closes, and data is still
        ' readable afterwards because the form is not yet disposed.
        f.ShowDialog(Me)
        Dim i, l As Integer
        ' Empty search text skips the search entirely.
        If data.Text <> "" Then
            ' Searching starts just past the current selection, so repeating Find on a selected
            ' match moves on to the next occurrence instead of finding the same one again.
            l = EditEffect.SelectionStart + EditEffect.SelectionLength
            i = EditEffect.Find(data.Text, l, RichTextBoxFinds.None)
            If i < 0 Then
                ' RichTextBox.Find returns -1 when nothing matches from l onward, and the search
                ' then restarts from index 0, wrapping around once; a hit selects the matched text
                ' in the box.
                i = EditEffect.Find(data.Text, 0, RichTextBoxFinds.None)
            End If
        End If
        ' Disposing the form also disposes the text box, label and button it contains, so data
        ' must be read before this line.
        f.Dispose()
    End Sub

    ''' <summary>
    ''' Closes whichever form directly hosts the clicked button; the casts assume the button's
    ''' Parent is a Form, which holds for the dialog built in FindText_Click.
    ''' </summary>
    Private Sub SearshButtonClicked(ByVal sender As Object, ByVal e As EventArgs)
        CType(CType(sender, Button).Parent, Form).Close()
    End Sub

    ''' <summary>
    ''' Inserts a STANDARDSGLOBAL Script parameter declaring an object-class effect in standard
    ''' order with color output, valued 0.8 after the closing annotation bracket; the trailing CRLF
    ''' puts any following text on a new line.
    ''' </summary>
    Private Sub StandardMaterialGlobalToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StandardMaterialGlobalToolStripMenuItem.Click
        DeleteSelection()
        EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, "float Script : STANDARDSGLOBAL <" + Chr(13) + Chr(10) + _
           "        string UIWidget = ""none"";" + Chr(13) + Chr(10) + _
           "        string ScriptClass = ""object"";" + Chr(13) + Chr(10) + _
           "        string ScriptOrder = ""standard"";" + Chr(13) + Chr(10) + _
           "        string ScriptOutput = ""color"";" + Chr(13) + Chr(10) + _
           "> = 0.8;" + Chr(13) + Chr(10))

        EditEffect.SelectionStart = sel
    End Sub

    ''' <summary>
    ''' Same header with ScriptClass set to Scene and ScriptOrder set to PreProcess.
    ''' </summary>
    Private Sub StandardPreProcessEffectToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StandardPreProcessEffectToolStripMenuItem.Click
        DeleteSelection()
        EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, "float Script : STANDARDSGLOBAL <" + Chr(13) + Chr(10) + _
           "        string UIWidget = ""none"";" + Chr(13) + Chr(10) + _
           "        string ScriptClass = ""Scene"";" + Chr(13) + Chr(10) + _
           "        string ScriptOrder = ""PreProcess"";" + Chr(13) + Chr(10) + _
           "        string ScriptOutput = ""color"";" + Chr(13) + Chr(10) + _
           "> = 0.8;" + Chr(13) + Chr(10))

        EditEffect.SelectionStart = sel
    End Sub

    ''' <summary>
    ''' Same header with ScriptClass set to Scene and ScriptOrder set to PostProcess.
    ''' </summary>
    Private Sub StandardPostProcessEffectToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StandardPostProcessEffectToolStripMenuItem.Click
        DeleteSelection()
        EditEffect.Text = EditEffect.Text.Insert(EditEffect.SelectionStart, "float Script : STANDARDSGLOBAL <" + Chr(13) + Chr(10) + _
           "        string UIWidget = ""none"";" + Chr(13) + Chr(10) + _
           "        string ScriptClass = ""Scene"";" + Chr(13) + Chr(10) + _
           "        string ScriptOrder = ""PostProcess"";" + Chr(13) + Chr(10) + _
           "        string ScriptOutput = ""color"";" + Chr(13) + Chr(10) + _
           "> = 0.8;" + Chr(13) + Chr(10))

        EditEffect.SelectionStart = sel
    End Sub

End Class
