' Edits one texture at a time, which may be a plain 2D texture, a cube texture or a volume
' texture. The Texture property sets TexType to pick which of tex, cub and vol is live, and shows
' the tool buttons that fit that kind. SetBitmapToUI draws the live texture, the selected cube
' face or the selected volume slice into the TextureBitmap picture. Each tool builds a throwaway
' modal dialog in code, reads its values after ShowDialog, then replaces or edits the live
' texture, redraws and raises TextureUpdated. Color prompts reuse one modal form holding a
' ColorControl. The pixel tools arm Edit on a toolbar MouseUp and act on the next click on the
' picture.
Imports Microsoft.DirectX.Direct3D
Imports Nimbus
Public Class TextureTool
   ''' <summary>
   ''' Raised after an operation may have changed or replaced the live texture, so a host can fetch
   ''' the new object through Texture. The load, generator, resize, bump and normal-map paths raise
   ''' it. The cube branch of the click handler raises it on every click on a cube texture.
   ''' </summary>
   Public Event TextureUpdated(ByVal Sender As Object, ByVal e As System.EventArgs)
   ''' <summary>
   ''' Picks which of tex, cub and vol is the live texture; SetBitmapToUI and the tool handlers
   ''' branch on it. It stays NotATexture until Texture is set to a value, and while it does those
   ''' handlers do nothing.
   ''' </summary>
   Private TexType As TextureType = Nimbus.TextureType.NotATexture
   ''' <summary>
   ''' Pending pixel operation for the next click on the picture. The Make Transparent and Replace
   ''' Color buttons set it on MouseUp, and the click handler sets it back to none once it has
   ''' handled the click.
   ''' </summary>
   Private Edit As editmode = editmode.none
   Public ReadOnly Property Modified() As Boolean
      Get
         Return TextureModified
      End Get
   End Property
   ''' <summary>
   ''' Reports the kind found when Texture was last set, and NotATexture after Texture was set to
   ''' Nothing.
   ''' </summary>
   Public ReadOnly Property TextureType() As TextureType
      Get
         Return TexType
      End Get
   End Property
   ''' <summary>
   ''' Returns the field that matches TexType. For NotATexture it falls back to tex, which the
   ''' setter has cleared to Nothing, so a cleared tool hands back Nothing.
   ''' </summary>
   Public Property Texture() As ITextureResource
      Get
         If TexType = Nimbus.TextureType.CubeTexture Then
            Return cub
         ElseIf TexType = Nimbus.TextureType.Texture Then
            Return tex
         ElseIf TexType = Nimbus.TextureType.VolumeTexture Then
            Return vol
         Else
            Return tex
         End If
      End Get
      Set(ByVal value As ITextureResource)
         ' The cube face selector, the volume slice combo and the second load button are hidden
         ' first, so each branch below turns on only the ones it needs. A Nothing value leaves all
         ' three hidden.
         ToolStripSplitButton1.Visible = False
         ToolStripComboBox1.Visible = False
         Load2.Visible = False
         If value Is Nothing Then
            TexType = Nimbus.TextureType.NotATexture
            ' The three fields are only cleared here, not disposed.
            tex = Nothing
            cub = Nothing
            vol = Nothing
            Return
         Else
            ' The kind comes from the resource's handle, not from the .NET type of value. The
            ' DirectCast in each branch must agree with it, or it throws InvalidCastException.
            TexType = value.TextureHandle.GetResourceType
            If TexType = Nimbus.TextureType.Texture Then
               tex = DirectCast(value, Nimbus.Texture)
               If Not tex Is Nothing Then SetBitmapToUI()
               ' 2D textures get every generator and edit tool. These Visible settings apply even
               ' when the cast above gave Nothing.
               Noise.Visible = True
               Turbulence.Visible = True
               ColoredNoise.Visible = True
               ColoredTurbulence.Visible = True
               FillSolid.Visible = True
               Bump.Visible = True
               MakeNormal.Visible = True
               ResizeTextureToolStripButton.Visible = True
               MakeTransparentToolStrip.Visible = True
            ElseIf TexType = Nimbus.TextureType.CubeTexture Then
               cub = DirectCast(value, Nimbus.CubeTexture)
               If Not cub Is Nothing Then
                  ToolStripSplitButton1.Visible = True
                  Load2.Visible = True
                  SetBitmapToUI()
               End If
               ' Cube textures lose the generators and the bump and normal-map tools. Only resize
               ' and make-transparent stay, the two tools with a cube branch.
               Noise.Visible = False
               Turbulence.Visible = False
               ColoredNoise.Visible = False
               ColoredTurbulence.Visible = False
               FillSolid.Visible = False
               Bump.Visible = False
               MakeNormal.Visible = False
               ResizeTextureToolStripButton.Visible = True
               MakeTransparentToolStrip.Visible = True
            ElseIf TexType = Nimbus.TextureType.VolumeTexture Then
               vol = DirectCast(value, Nimbus.VolumeTexture)
               If Not vol Is Nothing Then
                  ToolStripComboBox1.Visible = True
                  ToolStripComboBox1.Items.Clear()
                  ' One combo entry per depth slice, so a depth of 4 gives "Level: 0" to "Level:
                  ' 3". The combo index doubles as the slice number passed to GetSurface.
                  For i As Integer = 0 To vol.Description.Depth - 1
                     ToolStripComboBox1.Items.Add("Level: " & i.ToString)
                  Next
                  ' Choosing slice 0 before drawing keeps SetBitmapToUI off its index-below-zero
                  ' path. Once Load has attached the SelectedIndexChanged handler, this assignment
                  ' also redraws through it.
                  ToolStripComboBox1.SelectedIndex = 0
                  SetBitmapToUI()
                  ' Volume textures keep noise, turbulence and solid fill, which have volume
                  ' branches, and hide the tools that handle only 2D data.
                  Noise.Visible = True
                  Turbulence.Visible = True
                  FillSolid.Visible = True
                  Bump.Visible = False
                  MakeNormal.Visible = False
                  ResizeTextureToolStripButton.Visible = False
                  MakeTransparentToolStrip.Visible = False
                  ColoredNoise.Visible = False
                  ColoredTurbulence.Visible = False
               End If
            End If
         End If
      End Set
   End Property
   ''' <summary>
   ''' Draws the live texture into TextureBitmap at the texture's own pixel size, so mouse
   ''' coordinates on the picture map one to one onto texels. The click and mouse-move handlers rely
   ''' on that when they pass e.X and e.Y to GetPixel.
   ''' </summary>
   Private Sub SetBitmapToUI()
      If TexType = Nimbus.TextureType.Texture Then
         TextureBitmap.Height = tex.Height
         TextureBitmap.Width = tex.Width
         TextureBitmap.BackgroundImage = tex.ToBitmap
      ElseIf TexType = Nimbus.TextureType.CubeTexture Then
         TextureBitmap.Height = cub.Description.Height
         TextureBitmap.Width = cub.Description.Width
         ' A cube has no single image, so only the face in selectedFace is copied out as a
         ' temporary 2D texture. That texture is turned into a bitmap and disposed straight away,
         ' and the picture keeps only the bitmap.
         Dim t As Nimbus.Texture = cub.GetCubeTextureFace(selectedFace)
         TextureBitmap.BackgroundImage = t.ToBitmap
         t.Dispose()
         t = Nothing
      ElseIf TexType = Nimbus.TextureType.VolumeTexture Then
         TextureBitmap.Height = vol.Description.Height
         TextureBitmap.Width = vol.Description.Width
         ' With no slice selected, setting index 0 draws nothing here. The picture is redrawn only
         ' when SelectedIndexChanged calls SetBitmapToUI again, and that call comes back in with
         ' index 0 and takes the Else branch.
         If ToolStripComboBox1.SelectedIndex < 0 Then
            ToolStripComboBox1.SelectedIndex = 0
         Else
            ' The slice number is the combo index, so the item "Level: 2" draws depth slice 2 as a
            ' 2D texture.
            Dim t2 As Nimbus.Texture = vol.GetSurface(ToolStripComboBox1.SelectedIndex)
            TextureBitmap.BackgroundImage = t2.ToBitmap
            t2.Dispose()
            t2 = Nothing
         End If
      End If
   End Sub
   ''' <summary>
   ''' Holds the 2D texture while TexType is Texture. The cube branch of the click handler also uses
   ''' it briefly as scratch space for the edited face, then sets it back to Nothing.
   ''' </summary>
   Private tex As Nimbus.Texture
   ''' <summary>
   ''' Holds the volume while TexType is VolumeTexture; its depth decides how many entries the slice
   ''' combo gets.
   ''' </summary>
   Private vol As Nimbus.VolumeTexture
   ''' <summary>
   ''' Holds the cube while TexType is CubeTexture; resize replaces it with a new cube, and the face
   ''' tools write into its faces.
   ''' </summary>
   Private cub As Nimbus.CubeTexture
   ''' <summary>
   ''' With none, clicks on the picture do nothing. maketransparent and replacecolor are armed by
   ''' their toolbar buttons and used up by the next click.
   ''' </summary>
   Private Enum editmode As Integer
      none = 0
      maketransparent = 1
      replacecolor = 2
   End Enum
   Private TextureModified As Boolean
   ''' <summary>
   ''' For a 2D texture with a mode armed, asks for a color similarity from 0 to 100 and takes the
   ''' color under the cursor as the key. Each pixel within the resulting distance of the key then
   ''' gets a lower alpha in transparency mode, or MaterialColor in replace mode, and the edited
   ''' bitmap becomes a new tex. For a cube texture only transparency mode works, using an exact
   ''' per-channel offset match on the selected face.
   ''' </summary>
   Private Sub TextureBitmap_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextureBitmap.MouseClick
      If TexType = Nimbus.TextureType.Texture Then
         If Not Edit = editmode.none Then
            Me.Cursor = Cursors.Default
            ' TopMost is cleared on this window and set on the dialog, so the dialog stays above
            ' it while it is open.
            MyBase.TopMost = False
            ' The click point is in picture coordinates, which equal texel coordinates because
            ' SetBitmapToUI sizes the picture to the texture.
            Dim p As Point = e.Location
            Dim tempform As New Form
            Dim tempnumbercontrol As New NumericUpDown
            Dim templabel As New Label
            Dim button1 As New Button
            Dim button2 As New Button
            tempform.TopMost = True
            If Edit = editmode.maketransparent Then
               tempform.Text = "Texture Tool: Make Color Transparent."
            Else
               tempform.Text = "Texture Tool: Replace Color ."
            End If
            tempform.Height = 200
            tempform.Width = 200
            tempform.StartPosition = FormStartPosition.CenterScreen
            tempform.FormBorderStyle = FormBorderStyle.FixedDialog
            ' Centres the similarity box in the client area. Its Left is set again to 10 further
            ' down, so only the vertical centring holds, and the label sits 2 pixels above the
            ' box.
            tempnumbercontrol.Top = CInt((tempform.ClientRectangle.Height / 2) - (tempnumbercontrol.Height / 2))
            tempnumbercontrol.Left = CInt((tempform.ClientRectangle.Width / 2) - (tempnumbercontrol.Width / 2))
            templabel.Top = tempnumbercontrol.Top - templabel.Height - 2
            templabel.Left = tempnumbercontrol.Left
            templabel.Text = "Color Similarity:"
            tempnumbercontrol.Minimum = 0
            ' Whole numbers from 0 to 100; further down the value becomes the fraction c1, so 25
            ' means 0.25.
            tempnumbercontrol.Maximum = 100
            tempnumbercontrol.DecimalPlaces = 0
            tempnumbercontrol.Increment = 1
            tempnumbercontrol.Left = 10
            tempform.Controls.Add(templabel)
            tempform.Controls.Add(tempnumbercontrol)
            button1.Text = "Ok"
            button1.Width = 60
            button2.Text = "Cancel"
            button2.Width = 60
            button1.Top = tempform.ClientRectangle.Height - button1.Height - 10
            button2.Top = tempform.ClientRectangle.Height - button1.Height - 10
            button1.Left = tempform.ClientRectangle.Width - button2.Width - button1.Width - 20
            button2.Left = tempform.ClientRectangle.Width - button2.Width - 10
            ' Both buttons share tempmanager, which tells them apart by their Text. Renaming "Ok"
            ' here would make the OK button act as Cancel.
            AddHandler button1.Click, AddressOf tempmanager
            AddHandler button2.Click, AddressOf tempmanager
            tempform.Controls.Add(button1)
            tempform.Controls.Add(button2)
            ' Enter clicks the Ok button and Escape closes the dialog with Cancel.
            tempform.AcceptButton = button1
            tempform.CancelButton = button2
            Dim result As DialogResult = tempform.ShowDialog()
            If result = Windows.Forms.DialogResult.OK Then
               Dim tempbitmap As Bitmap = TextureBitmap.BackgroundImage
               If Not tempbitmap.PixelFormat = Imaging.PixelFormat.Format32bppArgb Or _
                  Not tempbitmap.PixelFormat = Imaging.PixelFormat.Format32bppPArgb Then
                  tex.ReFormat(Format.A8R8G8B8)
                  tempbitmap.Dispose()
                  tempbitmap = Nothing
                  tempbitmap = tex.ToBitmap
               End If
               If tempbitmap.PixelFormat = Imaging.PixelFormat.Format32bppArgb Or _
                 tempbitmap.PixelFormat = Imaging.PixelFormat.Format32bppPArgb Then
                  'Do it: This part was harder than it should because unmanaged code:
                  Dim c As Color = tempbitmap.GetPixel(p.X, p.Y)
                  ' Locks the whole image for read and write in its own format and copies Stride *
                  ' Height bytes out. At 32 bits per pixel each pixel is four bytes in B, G, R, A
                  ' order, which is why the loops step by 4 and read byte i + 2 as red. A 100x50
                  ' image has a stride of 400 and gives 20000 bytes.
                  Dim bitmapdata As Imaging.BitmapData = tempbitmap.LockBits(New Rectangle(0, 0, tempbitmap.Width, tempbitmap.Height), Imaging.ImageLockMode.ReadWrite, tempbitmap.PixelFormat)
                  Dim zeroptr As IntPtr = bitmapdata.Scan0
                  Dim numberofbytes As Integer = bitmapdata.Stride * bitmapdata.Height
                  Dim PixelArray(numberofbytes - 1) As Byte
                  Runtime.InteropServices.Marshal.Copy(zeroptr, PixelArray, 0, numberofbytes)
                  ' CurrColor is ordered R, G, B to line up with WorkingColor, which is built from
                  ' bytes i + 2, i + 1 and i.
                  Dim CurrColor As New Vector3(c.R, c.G, c.B)
                  Dim WorkingColor As New Vector3
                  'If we have an Image with 32 Bits per pixel
                  'then we may be able to make it transparent
                  Dim DistanceBetweenColors, MaxDistanceBetweenColors As Single
                  Dim FinalDistance, c1 As Single
                  'The Max distance between two colors is the radius of the RGB color cube
                  MaxDistanceBetweenColors = MathAide.Distance(CurrColor, New Vector3(255, 255, 255))
                  MaxDistanceBetweenColors = Math.Max(MaxDistanceBetweenColors, MathAide.Distance(CurrColor, New Vector3(0, 0, 0)))
                  FinalDistance = 0
                  c1 = 0
                  ' With similarity 0, c1 and FinalDistance both stay 0. Only pixels at distance 0
                  ' or less qualify, and in transparency mode they get alpha 0. Similarity 100 takes
                  ' the whole distance below.
                  If tempnumbercontrol.Value > 0 AndAlso tempnumbercontrol.Value < 100 Then
                     ' c1 is built as text and parsed with the invariant culture, which gives
                     ' value / 100. For 7 the text is "0.07", giving 0.07, and for 45 it is
                     ' "0.45", giving 0.45. The extra 0 below 10 keeps 7 from reading as 0.7.
                     If tempnumbercontrol.Value < 10 Then
                        c1 = Single.Parse("0.0" & Convert.ToSingle(tempnumbercontrol.Value).ToString, System.Globalization.CultureInfo.InvariantCulture)
                     Else
                        c1 = Single.Parse("0." & Convert.ToSingle(tempnumbercontrol.Value).ToString, System.Globalization.CultureInfo.InvariantCulture)
                     End If
                     ' FinalDistance first holds a fraction of the key's range, for example 0.45
                     ' of it. Each channel of the key is then raised by that amount, and the
                     ' distance from the key to that raised color becomes the threshold.
                     FinalDistance = c1 * MaxDistanceBetweenColors
                     FinalDistance = MathAide.Distance(CurrColor, New Vector3(c.R + FinalDistance, c.G + FinalDistance, c.B + FinalDistance))
                  ElseIf tempnumbercontrol.Value = 100 Then
                     ' c1 stays 0 on this path, so in transparency mode each pixel within the full
                     ' range gets alpha 0.
                     FinalDistance = MaxDistanceBetweenColors
                  End If
                  If Edit = editmode.maketransparent Then
                     ' Transparency mode writes only the alpha byte and leaves the colors as they
                     ' were. A matching pixel gets c1 times its distance, capped at 255. With
                     ' similarity 45, a pixel 20 away gets alpha 9, and the key color itself gets
                     ' 0.
                     For i As Integer = 0 To PixelArray.Length - 1 Step 4
                        WorkingColor = New Vector3(PixelArray(i + 2), PixelArray(i + 1), PixelArray(i))
                        DistanceBetweenColors = MathAide.Distance(CurrColor, WorkingColor)
                        If DistanceBetweenColors <= FinalDistance Then
                           PixelArray(i + 3) = CByte(Math.Min(c1 * DistanceBetweenColors, 255))
                        End If
                     Next
                  ElseIf Edit = editmode.replacecolor Then
                     ' Replace mode overwrites all four bytes of each matching pixel with
                     ' MaterialColor, written as B, G, R, A to match the locked layout.
                     ' MaterialColor.Color is read now, at click time.
                     For i As Integer = 0 To PixelArray.Length - 1 Step 4
                        WorkingColor = New Vector3(PixelArray(i + 2), PixelArray(i + 1), PixelArray(i))
                        DistanceBetweenColors = MathAide.Distance(CurrColor, WorkingColor)
                        If DistanceBetweenColors <= FinalDistance Then
                           PixelArray(i) = MaterialColor.Color.B
                           PixelArray(i + 1) = MaterialColor.Color.G
                           PixelArray(i + 2) = MaterialColor.Color.R
                           PixelArray(i + 3) = MaterialColor.Color.A
                        End If
                     Next
                  End If
                  ' The edited array has to be copied back before UnlockBits; changes made only to
                  ' PixelArray never reach the bitmap.
                  Runtime.InteropServices.Marshal.Copy(PixelArray, 0, zeroptr, numberofbytes)
                  tempbitmap.UnlockBits(bitmapdata)
                  bitmapdata = Nothing
               End If
               tex.Dispose()
               tex = Nothing
               ' The edited bitmap becomes a fresh A8R8G8B8 texture with generated mipmaps and
               ' replaces tex, so the picture and the host both see the new object.
               tex = Nimbus.Texture.FromBitmap(tempbitmap, 0, 0, Color.Transparent, ImageFileFormat.Png, 0, Usage.AutoGenerateMipMap, Format.A8R8G8B8, Pool.Managed, Filter.Linear)
            End If
            ' This redraw, the mode reset and the event run after OK and after Cancel alike, so an
            ' armed mode lasts for one click only.
            SetBitmapToUI()
            Edit = editmode.none
            RaiseEvent TextureUpdated(Me, New System.EventArgs)
         End If
      ElseIf TexType = Nimbus.TextureType.CubeTexture Then
         ' Cube faces only support transparency. The dialog asks for the alpha to write (0 to 255)
         ' and for a similarity of 0 to 15, which widens an exact color match instead of setting a
         ' distance.
         If Edit = editmode.maketransparent Then
            MyBase.TopMost = False
            Dim p As Point = e.Location
            Dim tempform As New Form
            Dim TransparentnumberControl As New NumericUpDown
            Dim TransparentLabel As New Label
            Dim ColorSimilarityControl As New NumericUpDown
            Dim ColorSimilarityLabel As New Label
            Dim button1 As New Button
            Dim button2 As New Button
            tempform.TopMost = True
            tempform.Text = "Texture Tool: Make Color Transparent."
            tempform.Height = 200
            tempform.Width = 200
            tempform.StartPosition = FormStartPosition.CenterScreen
            tempform.FormBorderStyle = FormBorderStyle.FixedDialog
            TransparentLabel.Text = "Transparency: Transparent = 0, Opaque = 255 ."
            TransparentLabel.Top = 10
            TransparentLabel.Left = 10
            TransparentnumberControl.Top = 15 + TransparentLabel.Height
            TransparentnumberControl.Left = 10
            TransparentnumberControl.Minimum = 0
            TransparentnumberControl.Maximum = 255
            TransparentnumberControl.Increment = 1
            TransparentnumberControl.DecimalPlaces = 0
            ColorSimilarityLabel.Top = TransparentnumberControl.Top + TransparentnumberControl.Height + 10
            ColorSimilarityLabel.Left = 10
            ColorSimilarityControl.Top = ColorSimilarityLabel.Top + ColorSimilarityLabel.Height + 10
            ColorSimilarityLabel.Text = "Color Similarity:"
            ColorSimilarityControl.Minimum = 0
            ColorSimilarityControl.Maximum = 15
            ColorSimilarityControl.DecimalPlaces = 0
            ColorSimilarityControl.Increment = 1
            ColorSimilarityControl.Left = 10
            tempform.Controls.Add(TransparentLabel)
            tempform.Controls.Add(TransparentnumberControl)
            tempform.Controls.Add(ColorSimilarityLabel)
            tempform.Controls.Add(ColorSimilarityControl)
            button1.Text = "Ok"
            button1.Width = 60
            button2.Text = "Cancel"
            button2.Width = 60
            button1.Top = tempform.ClientRectangle.Height - button1.Height - 10
            button2.Top = tempform.ClientRectangle.Height - button1.Height - 10
            button1.Left = tempform.ClientRectangle.Width - button2.Width - button1.Width - 20
            button2.Left = tempform.ClientRectangle.Width - button2.Width - 10
            AddHandler button1.Click, AddressOf tempmanager
            AddHandler button2.Click, AddressOf tempmanager
            tempform.Controls.Add(button1)
            tempform.Controls.Add(button2)
            ' Controls(4) and Controls(5) are button1 and button2, going by the order of the Add
            ' calls above (two labels and two number boxes first). Adding a control earlier would
            ' shift these indices.
            tempform.AcceptButton = tempform.Controls(4)
            tempform.CancelButton = tempform.Controls(5)
            Dim result As DialogResult = tempform.ShowDialog()
            If result = Windows.Forms.DialogResult.OK Then
               Dim tempbitmap As Bitmap = TextureBitmap.BackgroundImage
               If Not tempbitmap.PixelFormat = Imaging.PixelFormat.Format32bppArgb Or _
                  Not tempbitmap.PixelFormat = Imaging.PixelFormat.Format32bppPArgb Then
                  ' Clone gives a separate 32-bit ARGB copy of the displayed face, so the edit
                  ' works on four-byte pixels whatever format the face bitmap had.
                  tempbitmap = tempbitmap.Clone(New Rectangle(0, 0, tempbitmap.Width, tempbitmap.Height), Imaging.PixelFormat.Format32bppArgb)
               End If
               If tempbitmap.PixelFormat = Imaging.PixelFormat.Format32bppArgb Or _
                 tempbitmap.PixelFormat = Imaging.PixelFormat.Format32bppPArgb Then
                  'Do it: This part was harder than it should because unmanaged code:
                  Dim c As Color = tempbitmap.GetPixel(p.X, p.Y)
                  Dim bitmapdata As Imaging.BitmapData = tempbitmap.LockBits(New Rectangle(0, 0, tempbitmap.Width, tempbitmap.Height), Imaging.ImageLockMode.ReadWrite, tempbitmap.PixelFormat)
                  Dim zeroptr As IntPtr = bitmapdata.Scan0
                  Dim numberofbytes As Integer = bitmapdata.Stride * bitmapdata.Height
                  Dim PixelArray(numberofbytes - 1) As Byte
                  ' The chosen alpha is written unchanged into each match; the dialog range of 0
                  ' to 255 fits a byte exactly.
                  Dim TransparentFactor As Byte = Convert.ToByte(TransparentnumberControl.Value)
                  Runtime.InteropServices.Marshal.Copy(zeroptr, PixelArray, 0, numberofbytes)
                  Dim AcceptableColor As Color
                  ' Each pass matches one exact color: the key raised by Similarity on all three
                  ' channels and capped at 255. With key (10, 20, 254) and similarity 2, the
                  ' passes match (10, 20, 254), (11, 21, 255) and (12, 22, 255). A pixel that
                  ' differs from the key by different amounts per channel never matches, and the
                  ' alpha of AcceptableColor is not compared.
                  For Similarity As Integer = 0 To Convert.ToInt32(ColorSimilarityControl.Value)
                     AcceptableColor = Color.FromArgb(0, Math.Min(c.R + Similarity, 255), Math.Min(c.G + Similarity, 255), Math.Min(c.B + Similarity, 255))
                     For i As Integer = 0 To PixelArray.Length - 1 Step 4
                        If PixelArray(i + 2) = AcceptableColor.R And PixelArray(i + 1) = AcceptableColor.G And PixelArray(i) = AcceptableColor.B Then
                           PixelArray(i + 3) = TransparentFactor
                        End If
                     Next
                  Next
                  Runtime.InteropServices.Marshal.Copy(PixelArray, 0, zeroptr, numberofbytes)
                  tempbitmap.UnlockBits(bitmapdata)
                  bitmapdata = Nothing
               End If
               ' tex is scratch space for the edited face here. It is built in the cube's own
               ' format with one level, copied into the selected face through its level 0 surface,
               ' then disposed and set back to Nothing.
               tex = Nimbus.Texture.FromBitmap(tempbitmap, _
                                        0, 0, Color.Transparent, ImageFileFormat.Png, 1, Usage.None, _
                                        cub.Description.Format, Pool.Managed, Filter.Linear)
               cub.SetSurface(tex.GetSurfaceLavel(0), _
                              selectedFace, _
                              Filter.Linear)
               tex.Dispose()
               tex = Nothing
               SetBitmapToUI()
            End If
         End If
         ' In the cube branch the mode reset and TextureUpdated happen on every click, whether or
         ' not a mode was armed and whether or not the dialog was cancelled.
         Edit = editmode.none
         RaiseEvent TextureUpdated(Me, New System.EventArgs)
      End If
      ' The cursor goes back to the default after each click on the picture, armed or not.
      Me.Cursor = Cursors.Default
   End Sub
   ''' <summary>
   ''' Closes the form that holds the clicked button: OK for the button whose Text is "Ok", Cancel
   ''' for any other. A sender that is not a Button, or a parent that is not a Form, makes
   ''' DirectCast throw InvalidCastException, which is caught so that nothing happens.
   ''' </summary>
   Private Sub tempmanager(ByVal sender As Object, ByVal e As System.EventArgs)
      If sender Is Nothing Then Return
      Try
         Dim b As Button = DirectCast(sender, Button)
         ' A button that is not on a form has no Parent, so its click is ignored.
         If Not b.Parent Is Nothing Then
            Dim f As Form = DirectCast(b.Parent, Form)
            If b.Text = "Ok" Then
               f.DialogResult = System.Windows.Forms.DialogResult.OK
               f.Close()
            Else
               f.DialogResult = System.Windows.Forms.DialogResult.Cancel
               f.Close()
            End If
         End If
      Catch ex As System.InvalidCastException

      End Try
   End Sub
#Region "OldUndo"
   Private Undo1 As New List(Of Nimbus.Texture)
   ''' <summary>
   ''' When this tool is disposed, disposes each texture held in Undo1 and then drops the list. The
   ''' field is Nothing afterwards.
   ''' </summary>
   Private Sub TextureTool_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
      For i As Integer = 0 To Undo1.Count - 1
         Undo1(i).Dispose()
         Undo1(i) = Nothing
      Next
      Undo1.Clear()
      Undo1 = Nothing
   End Sub
#End Region
   Private Generator As TextureGenerator
   ''' <summary>
   ''' One ColorControl, shown inside MaterialColorContainer, serves every color prompt. Callers
   ''' show the container modally and read MaterialColor.Color when ShowDialog returns, so the last
   ''' color picked carries over from one prompt to the next.
   ''' </summary>
   Private MaterialColor As New ColorControl
   ''' <summary>
   ''' A form shown with ShowDialog is hidden, not disposed, when it closes, which lets this
   ''' container be shown again for each prompt.
   ''' </summary>
   Private MaterialColorContainer As New Form
   ''' <summary>
   ''' Builds the shared color container, sized from the ColorControl: its expanded height plus 100
   ''' and its width plus 10. Also attaches the volume combo handler and loads the two cursors, so
   ''' color prompts and armed tools work only once Load has run.
   ''' </summary>
   Private Sub TextureTool_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      MaterialColorContainer.TopMost = True
      MaterialColorContainer.Height = MaterialColor.ExpandedSize.Height + 100
      MaterialColorContainer.Width = MaterialColor.Width + 10
      MaterialColor.Left = 0
      MaterialColor.Top = 0
      MaterialColor.Visible = True
      MaterialColorContainer.Text = "Color Selector"
      MaterialColorContainer.Controls.Add(MaterialColor)
      MaterialColorContainer.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedToolWindow
      Label1.Text = "X: 0, Y: 0"
      ' From here on, changing the volume slice combo redraws through SetBitmapToUI. Index changes
      ' the Texture setter makes before Load do not.
      AddAppropiateHandlersFix()
      ' Both cursor files are loaded from the application directory when the form loads, through
      ' .NET (user32's LoadCursorFromFile is not on every machine); the default cursor stands in
      ' for a file that can't be had.
      pickCursor = If(IO.File.Exists(My.Application.Info.DirectoryPath & "\PicCur.cur"), New Cursor(My.Application.Info.DirectoryPath & "\PicCur.cur"), Cursors.Default)
      replaceCursor = If(IO.File.Exists(My.Application.Info.DirectoryPath & "\ReplaceCur.cur"), New Cursor(My.Application.Info.DirectoryPath & "\ReplaceCur.cur"), Cursors.Default)
   End Sub
   Private Sub UndoToolStrip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoToolStrip.Click
   End Sub
   ''' <summary>
   ''' For a 2D texture, asks for a new width, height and filter and rebuilds tex at that size with
   ''' FromTexture. For a cube, asks for one edge length and copies all six faces into a new cube of
   ''' that size. There is no volume branch, and the button is hidden for volumes.
   ''' </summary>
   Private Sub ResizeTextureToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResizeTextureToolStripButton.Click
      If TexType = Nimbus.TextureType.Texture Then
         Dim filterselector As Filter = Filter.Linear
         Dim t As Point
         Dim label2 As New Label
         Dim label3 As New Label
         Dim numbercontrol2 As New NumericUpDown
         Dim numbercontrol3 As New NumericUpDown
         Dim tempform As New Form
         Dim resizeok As New Button
         Dim resizecancel As New Button
         tempform.TopMost = True
         label2.Top = 10
         label2.Left = 5
         label2.Text = "Width"
         numbercontrol2.Top = label2.Top + label2.Height
         numbercontrol2.Left = 5
         numbercontrol2.Width = 70
         label3.Top = numbercontrol2.Top + numbercontrol2.Height + 2
         label3.Left = 5
         label3.Text = "Height"
         numbercontrol3.Top = label3.Top + label3.Height
         numbercontrol3.Left = 5
         numbercontrol3.Width = 70
         numbercontrol2.Minimum = 1
         ' The box maximum is 5000, or the current size if that is larger, so the current width
         ' assigned as Value stays inside the range. NumericUpDown throws
         ' ArgumentOutOfRangeException for a value outside Minimum to Maximum.
         If tex.Width > 5000 Then
            numbercontrol2.Maximum = tex.Width
         Else
            numbercontrol2.Maximum = 5000
         End If
         numbercontrol2.DecimalPlaces = 0
         numbercontrol2.Value = tex.Width
         numbercontrol3.Minimum = 1
         numbercontrol3.DecimalPlaces = 0
         If tex.Height > 5000 Then
            numbercontrol3.Maximum = tex.Height
         Else
            numbercontrol3.Maximum = 5000
         End If
         numbercontrol3.Value = tex.Height
         tempform.Height = 300
         tempform.Width = 250
         tempform.FormBorderStyle = FormBorderStyle.FixedDialog
         resizeok.Top = tempform.ClientRectangle.Height - resizeok.Height - 2
         resizecancel.Top = tempform.ClientRectangle.Height - resizecancel.Height - 2
         resizecancel.Left = tempform.ClientRectangle.Width - resizecancel.Width - 5
         resizeok.Left = resizecancel.Left - resizecancel.Width - 5
         resizeok.Text = "Ok"
         resizecancel.Text = "Cancel"
         tempform.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
         AddHandler resizeok.Click, AddressOf HandleResizebut
         AddHandler resizecancel.Click, AddressOf HandleResizebut
         Dim Filtertab As New ComboBox
         Dim label1 As New Label
         label1.Text = "Filter"
         label1.Top = numbercontrol3.Top + numbercontrol3.Height + 2
         label1.Left = 5
         Filtertab.Top = label1.Top + label1.Height
         Filtertab.Left = 5
         Filtertab.Items.Add(Filter.Box.ToString)
         Filtertab.Items.Add(Filter.Linear.ToString)
         Filtertab.Items.Add(Filter.None.ToString)
         Filtertab.Items.Add(Filter.Point.ToString)
         Filtertab.Items.Add(Filter.Triangle.ToString)
         ' Index 3 is Point, the preselected filter. The Select Case below maps indices back in
         ' the same order the names were added, so the list and the cases must change together.
         Filtertab.SelectedIndex = 3
         tempform.Controls.Add(label2)
         tempform.Controls.Add(numbercontrol2)
         tempform.Controls.Add(label3)
         tempform.Controls.Add(numbercontrol3)
         tempform.Controls.Add(Filtertab)
         tempform.Controls.Add(label1)
         tempform.Controls.Add(resizeok)
         tempform.Controls.Add(resizecancel)
         ' Controls(6) and Controls(7) are resizeok and resizecancel, the seventh and eighth
         ' controls added. Both use HandleResizebut, which tells them apart by their Text.
         tempform.AcceptButton = tempform.Controls(6)
         tempform.CancelButton = tempform.Controls(7)
         Dim result As DialogResult = tempform.ShowDialog()
         If result = Windows.Forms.DialogResult.OK Then
            Select Case Filtertab.SelectedIndex
               Case 0
                  filterselector = Filter.Box
               Case 1
                  filterselector = Filter.Linear
               Case 2
                  filterselector = Filter.None
               Case 3
                  filterselector = Filter.Point
               Case 4
                  filterselector = Filter.Triangle
            End Select
            ' FromTexture resamples tex to the chosen width and height with the chosen filter,
            ' keeping its format and using the managed pool.
            Dim dest As Nimbus.Texture = Nimbus.Texture.FromTexture(tex, Convert.ToInt32(numbercontrol2.Value), Convert.ToInt32(numbercontrol3.Value), 0, tex.Format, Pool.Managed, filterselector)
            tex.Dispose()
            dest.CopyTo(tex)
            dest.Dispose()
            SetBitmapToUI()
         End If
         tempform.Dispose()
         RaiseEvent TextureUpdated(Me, New System.EventArgs)
      ElseIf TexType = Nimbus.TextureType.CubeTexture Then
         Dim filterselector As Filter = Filter.Linear
         Dim t As Point
         Dim label2 As New Label
         Dim numbercontrol2 As New NumericUpDown
         Dim tempform As New Form
         Dim resizeok As New Button
         Dim resizecancel As New Button
         tempform.TopMost = True
         label2.Top = 10
         label2.Left = 5
         label2.Text = "Width"
         numbercontrol2.Top = label2.Top + label2.Height
         numbercontrol2.Left = 5
         numbercontrol2.Width = 70
         numbercontrol2.Minimum = 1
         ' Same range rule as the 2D branch: the maximum grows to the cube's width when that is
         ' above 5000.
         If cub.Description.Width > 5000 Then
            numbercontrol2.Maximum = cub.Description.Width
         Else
            numbercontrol2.Maximum = 5000
         End If
         numbercontrol2.DecimalPlaces = 0
         numbercontrol2.Value = cub.Description.Height
         tempform.Height = 300
         tempform.Width = 250
         tempform.FormBorderStyle = FormBorderStyle.FixedDialog
         resizeok.Top = tempform.ClientRectangle.Height - resizeok.Height - 2
         resizecancel.Top = tempform.ClientRectangle.Height - resizecancel.Height - 2
         resizecancel.Left = tempform.ClientRectangle.Width - resizecancel.Width - 5
         resizeok.Left = resizecancel.Left - resizecancel.Width - 5
         resizeok.Text = "Ok"
         resizecancel.Text = "Cancel"
         tempform.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
         AddHandler resizeok.Click, AddressOf HandleResizebut
         AddHandler resizecancel.Click, AddressOf HandleResizebut
         Dim Filtertab As New ComboBox
         Dim label1 As New Label
         label1.Text = "Filter"
         label1.Top = numbercontrol2.Top + numbercontrol2.Height + 2
         label1.Left = 5
         Filtertab.Top = label1.Top + label1.Height
         Filtertab.Left = 5
         Filtertab.Items.Add(Filter.Box.ToString)
         Filtertab.Items.Add(Filter.Linear.ToString)
         Filtertab.Items.Add(Filter.None.ToString)
         Filtertab.Items.Add(Filter.Point.ToString)
         Filtertab.Items.Add(Filter.Triangle.ToString)
         Filtertab.SelectedIndex = 3
         tempform.Controls.Add(label2)
         tempform.Controls.Add(numbercontrol2)
         tempform.Controls.Add(Filtertab)
         tempform.Controls.Add(label1)
         tempform.Controls.Add(resizeok)
         tempform.Controls.Add(resizecancel)
         ' Here the buttons are Controls(4) and Controls(5), because only four controls come
         ' before them in this dialog.
         tempform.AcceptButton = tempform.Controls(4)
         tempform.CancelButton = tempform.Controls(5)
         Dim result As DialogResult = tempform.ShowDialog()
         If result = Windows.Forms.DialogResult.OK Then
            Select Case Filtertab.SelectedIndex
               Case 0
                  filterselector = Filter.Box
               Case 1
                  filterselector = Filter.Linear
               Case 2
                  filterselector = Filter.None
               Case 3
                  filterselector = Filter.Point
               Case 4
                  filterselector = Filter.Triangle
            End Select
            ' The new cube takes the old format, usage and pool, with the chosen edge length. Each
            ' of the six faces is read from the old cube and written into the new one with the
            ' chosen filter; only then is the old cube disposed and replaced.
            Dim dest As New Nimbus.CubeTexture(cub.Format, Convert.ToInt32(numbercontrol2.Value), cub.Usage, cub.Pool)
            dest.SetSurface(cub.GetCubeFace(CubeMapFace.NegativeX), CubeMapFace.NegativeX, filterselector)
            dest.SetSurface(cub.GetCubeFace(CubeMapFace.NegativeY), CubeMapFace.NegativeY, filterselector)
            dest.SetSurface(cub.GetCubeFace(CubeMapFace.NegativeZ), CubeMapFace.NegativeZ, filterselector)
            dest.SetSurface(cub.GetCubeFace(CubeMapFace.PositiveX), CubeMapFace.PositiveX, filterselector)
            dest.SetSurface(cub.GetCubeFace(CubeMapFace.PositiveY), CubeMapFace.PositiveY, filterselector)
            dest.SetSurface(cub.GetCubeFace(CubeMapFace.PositiveZ), CubeMapFace.PositiveZ, filterselector)
            cub.Dispose()
            cub = Nothing
            cub = dest
            SetBitmapToUI()
         End If
         tempform.Dispose()
         RaiseEvent TextureUpdated(Me, New System.EventArgs)
      End If
   End Sub
   ''' <summary>
   ''' Same closing rule as tempmanager, used by the resize dialogs.
   ''' </summary>
   Private Sub HandleResizebut(ByVal sender As Object, ByVal e As System.EventArgs)
      If sender Is Nothing Then Return
      Try
         Dim b As Button = DirectCast(sender, Button)
         If Not b.Parent Is Nothing Then
            Dim f As Form = DirectCast(b.Parent, Form)
            If b.Text = "Ok" Then
               f.DialogResult = System.Windows.Forms.DialogResult.OK
               f.Close()
            Else
               f.DialogResult = System.Windows.Forms.DialogResult.Cancel
               f.Close()
            End If
         End If
      Catch ex As System.InvalidCastException

      End Try
   End Sub
   ''' <summary>
   ''' Closing rule for the generator dialogs: a button whose Text is "Generate" gives OK, and any
   ''' other gives Cancel, so each Generate button must keep that exact text.
   ''' </summary>
   Private Sub HandelGenerator(ByVal sender As Object, ByVal e As System.EventArgs)
      If sender Is Nothing Then Return
      Try
         Dim b As Button = DirectCast(sender, Button)
         If Not b.Parent Is Nothing Then
            Dim f As Form = DirectCast(b.Parent, Form)
            If b.Text = "Generate" Then
               f.DialogResult = System.Windows.Forms.DialogResult.OK
               f.Close()
            Else
               f.DialogResult = System.Windows.Forms.DialogResult.Cancel
               f.Close()
            End If
         End If
      Catch ex As System.InvalidCastException

      End Try
   End Sub
   ''' <summary>
   ''' Asks for size and tiling, then has the shared TextureGenerator make plain noise. The 2D
   ''' branch defaults to 256 by 256 and the volume branch to 64 on each side; each size box runs
   ''' from 2 to 1024 with arrow steps of 32.
   ''' </summary>
   Private Sub Noise_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Noise.Click
      If TexType = Nimbus.TextureType.Texture Then
         Dim tempform As New Form
         Dim TileLabel As New Label
         Dim SelfTileCheck As New CheckBox
         Dim generatebutton As New Button
         Dim cancelbutton As New Button
         Dim heightlabel As New Label
         Dim heightcontrol As New NumericUpDown
         Dim widthlabel As New Label
         Dim widthcontrol As New NumericUpDown
         Dim result As DialogResult
         tempform.TopMost = True
         TileLabel.Left = 2
         TileLabel.Top = 2
         TileLabel.Text = "Tileable Turbulence?"
         SelfTileCheck.Top = TileLabel.Top
         SelfTileCheck.Left = TileLabel.Left + TileLabel.Width + 1
         widthlabel.Left = 2
         widthlabel.Top = TileLabel.Top + TileLabel.Height + 1
         widthlabel.Text = "Texture Width:"
         widthcontrol.Left = widthlabel.Left + widthlabel.Width + 1
         widthcontrol.Top = widthlabel.Top
         widthcontrol.Minimum = 2
         widthcontrol.DecimalPlaces = 0
         widthcontrol.Maximum = 1024
         widthcontrol.Increment = 32
         widthcontrol.Value = 256
         heightlabel.Left = 2
         heightlabel.Top = widthlabel.Top + widthlabel.Height + 1
         heightlabel.Text = "Texture Height:"
         heightcontrol.Left = heightlabel.Left + heightlabel.Width + 1
         heightcontrol.Top = heightlabel.Top
         heightcontrol.Minimum = 2
         heightcontrol.DecimalPlaces = 0
         heightcontrol.Maximum = 1024
         heightcontrol.Increment = 32
         heightcontrol.Value = 256
         AddHandler generatebutton.Click, AddressOf HandelGenerator
         AddHandler cancelbutton.Click, AddressOf HandelGenerator
         tempform.Text = "Perlin Noise: Turbulence Generator"
         tempform.Height = heightcontrol.Top + heightcontrol.Height + 100
         tempform.Width = TileLabel.Left + TileLabel.Width + 200
         ' Auto scaling is off, so the pixel positions set by hand stay as written.
         tempform.AutoScaleMode = Windows.Forms.AutoScaleMode.None
         tempform.AutoSize = False
         cancelbutton.Width = 70
         generatebutton.Text = "Generate"
         generatebutton.Top = tempform.ClientRectangle.Height - generatebutton.Height - 2
         generatebutton.Width = 70
         ' The Generate button starts 70 pixels left of centre (the Cancel width), and Cancel sits
         ' 2 pixels to its right, so the pair is roughly centred.
         generatebutton.Left = CInt((tempform.ClientRectangle.Width / 2) - (cancelbutton.Width))
         cancelbutton.Top = tempform.ClientRectangle.Height - cancelbutton.Height - 2
         cancelbutton.Left = generatebutton.Left + generatebutton.Width + 2
         cancelbutton.Text = "Cancel"
         tempform.Controls.Add(TileLabel)
         tempform.Controls.Add(SelfTileCheck)
         tempform.Controls.Add(widthlabel)
         tempform.Controls.Add(widthcontrol)
         tempform.Controls.Add(heightlabel)
         tempform.Controls.Add(heightcontrol)
         tempform.Controls.Add(generatebutton)
         tempform.Controls.Add(cancelbutton)
         result = tempform.ShowDialog
         If result = Windows.Forms.DialogResult.OK Then
            Try
               ' The worker indicator starts before generation, and Finally stops it and
               ' reactivates this window either way. Any exception from generation is swallowed,
               ' and TextureUpdated is still raised after the Try.
               Assistant.StartWorker("Generating Noise Texture", Threading.ThreadPriority.Lowest)
               Generator.Height = heightcontrol.Value
               Generator.Width = widthcontrol.Value
               ' The old texture is disposed only when it was created; tex is then replaced by
               ' whatever GenerateTexture returns.
               If Not tex Is Nothing Then
                  If tex.Created Then
                     tex.Dispose()
                     tex = Nothing
                  End If
               End If
               ' The checkbox chooses between the Tileable and None attributes. IIf returns
               ' Object, so CType turns the result back into TextureGeneratorAttributes.
               tex = Generator.GenerateTexture(CType(IIf(SelfTileCheck.Checked, TextureGeneratorAttributes.Tileable, TextureGeneratorAttributes.None), TextureGeneratorAttributes), GradientDirection.Horizontal)
               SetBitmapToUI()
            Catch ex As Exception
            Finally
               Assistant.StopWorker()
               Me.Activate()
            End Try
            RaiseEvent TextureUpdated(Me, New System.EventArgs)
         End If
      ElseIf TexType = Nimbus.TextureType.VolumeTexture Then
         Dim tempform As New Form
         Dim TileLabel As New Label
         Dim SelfTileCheck As New CheckBox
         Dim generatebutton As New Button
         Dim cancelbutton As New Button
         Dim heightlabel As New Label
         Dim heightcontrol As New NumericUpDown
         Dim widthlabel As New Label
         Dim widthcontrol As New NumericUpDown
         Dim depthLabel As New Label
         Dim depthControl As New NumericUpDown
         Dim result As DialogResult
         tempform.TopMost = True
         TileLabel.Left = 2
         TileLabel.Top = 2
         TileLabel.Text = "Tileable Turbulence?"
         SelfTileCheck.Top = TileLabel.Top
         SelfTileCheck.Left = TileLabel.Left + TileLabel.Width + 1
         widthlabel.Left = 2
         widthlabel.Top = TileLabel.Top + TileLabel.Height + 1
         widthlabel.Text = "Texture Width:"
         widthcontrol.Left = widthlabel.Left + widthlabel.Width + 1
         widthcontrol.Top = widthlabel.Top
         widthcontrol.Minimum = 2
         widthcontrol.DecimalPlaces = 0
         widthcontrol.Maximum = 1024
         widthcontrol.Increment = 32
         widthcontrol.Value = 64
         heightlabel.Left = 2
         heightlabel.Top = widthlabel.Top + widthlabel.Height + 1
         heightlabel.Text = "Texture Height:"
         heightcontrol.Left = heightlabel.Left + heightlabel.Width + 1
         heightcontrol.Top = heightlabel.Top
         heightcontrol.Minimum = 2
         heightcontrol.DecimalPlaces = 0
         heightcontrol.Maximum = 1024
         heightcontrol.Increment = 32
         heightcontrol.Value = 64
         depthLabel.Left = 2
         depthLabel.Top = heightlabel.Top + heightlabel.Height + 1
         depthLabel.Text = "Texture Depth:"
         depthControl.Left = depthLabel.Left + depthLabel.Width + 1
         depthControl.Top = depthLabel.Top
         depthControl.Minimum = 2
         depthControl.DecimalPlaces = 0
         depthControl.Maximum = 1024
         depthControl.Increment = 32
         depthControl.Value = 64
         AddHandler generatebutton.Click, AddressOf HandelGenerator
         AddHandler cancelbutton.Click, AddressOf HandelGenerator
         tempform.Text = "Perlin Noise: Turbulence Generator"
         tempform.Height = depthControl.Top + depthControl.Height + 100
         tempform.Width = TileLabel.Left + TileLabel.Width + 200
         tempform.AutoScaleMode = Windows.Forms.AutoScaleMode.None
         tempform.AutoSize = False
         cancelbutton.Width = 70
         generatebutton.Text = "Generate"
         generatebutton.Top = tempform.ClientRectangle.Height - generatebutton.Height - 2
         generatebutton.Width = 70
         generatebutton.Left = CInt((tempform.ClientRectangle.Width / 2) - (cancelbutton.Width))
         cancelbutton.Top = tempform.ClientRectangle.Height - cancelbutton.Height - 2
         cancelbutton.Left = generatebutton.Left + generatebutton.Width + 2
         cancelbutton.Text = "Cancel"
         tempform.Controls.Add(TileLabel)
         tempform.Controls.Add(SelfTileCheck)
         tempform.Controls.Add(widthlabel)
         tempform.Controls.Add(widthcontrol)
         tempform.Controls.Add(heightlabel)
         tempform.Controls.Add(heightcontrol)
         tempform.Controls.Add(depthLabel)
         tempform.Controls.Add(depthControl)
         tempform.Controls.Add(generatebutton)
         tempform.Controls.Add(cancelbutton)
         result = tempform.ShowDialog
         If result = Windows.Forms.DialogResult.OK Then
            Try
               Assistant.StartWorker("Generating Noise Volume Texture", Threading.ThreadPriority.Lowest)
               ' Height, width, depth and the current volume's format are given to the generator
               ' before the old volume is released.
               Generator.Height = heightcontrol.Value
               Generator.Width = widthcontrol.Value
               Generator.Depth = depthControl.Value
               Generator.TextureFormat = vol.Format
               If Not vol Is Nothing Then
                  If vol.Created Then
                     vol.Dispose()
                     vol = Nothing
                  End If
               End If
               vol = Generator.GenerateVolume(CType(IIf(SelfTileCheck.Checked, TextureGeneratorAttributes.Tileable, TextureGeneratorAttributes.None), TextureGeneratorAttributes))
               If Not vol Is Nothing Then SetBitmapToUI()
            Catch ex As Exception
            Finally
               Assistant.StopWorker()
               Me.Activate()
            End Try
            RaiseEvent TextureUpdated(Me, New System.EventArgs)
         End If
      End If
   End Sub
   ''' <summary>
   ''' Works like Noise, with persistence and frequency boxes filled from the generator's current
   ''' values and written back before generating, so the next dialog offers the values last used. In
   ''' this tool the checkbox chooses HighResturbulence over Turbulence.
   ''' </summary>
   Private Sub Turbulence_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Turbulence.Click
      If TexType = Nimbus.TextureType.Texture Then
         Dim tempform As New Form
         Dim persistanceLabel As New Label
         Dim persistanceControl As New NumericUpDown
         Dim FrequencyLabel As New Label
         Dim FrequencyControl As New NumericUpDown
         Dim TileLabel As New Label
         Dim SelfTileCheck As New CheckBox
         Dim generatebutton As New Button
         Dim cancelbutton As New Button
         Dim heightlabel As New Label
         Dim heightcontrol As New NumericUpDown
         Dim widthlabel As New Label
         Dim widthcontrol As New NumericUpDown
         Dim result As DialogResult
         tempform.TopMost = True
         persistanceLabel.Top = 2
         persistanceLabel.Left = 2
         persistanceLabel.Text = "Persistance:"
         persistanceControl.Top = persistanceLabel.Top
         persistanceControl.Left = persistanceLabel.Left + persistanceLabel.Width + 1
         persistanceControl.Minimum = 0
         persistanceControl.DecimalPlaces = 4
         ' Persistence and frequency show four decimals and step by 0.1.
         persistanceControl.Value = Generator.Persistence
         persistanceControl.Increment = 0.1F
         FrequencyLabel.Left = 2
         FrequencyLabel.Top = persistanceLabel.Top + persistanceLabel.Height + 1
         FrequencyLabel.Text = "Frequency:"
         FrequencyControl.Top = FrequencyLabel.Top
         FrequencyControl.Left = FrequencyLabel.Left + FrequencyLabel.Width + 1
         FrequencyControl.Minimum = 0
         FrequencyControl.Value = Generator.Frequency
         FrequencyControl.DecimalPlaces = 4
         FrequencyControl.Increment = 0.1F
         TileLabel.Left = 2
         TileLabel.Top = FrequencyLabel.Top + FrequencyLabel.Height + 1
         TileLabel.Text = "Tileable Turbulence?"
         SelfTileCheck.Top = TileLabel.Top
         SelfTileCheck.Left = TileLabel.Left + TileLabel.Width + 1
         widthlabel.Left = 2
         widthlabel.Top = TileLabel.Top + TileLabel.Height + 1
         widthlabel.Text = "Texture Width:"
         widthcontrol.Left = widthlabel.Left + widthlabel.Width + 1
         widthcontrol.Top = widthlabel.Top
         widthcontrol.Minimum = 2
         widthcontrol.DecimalPlaces = 0
         widthcontrol.Maximum = 1024
         widthcontrol.Increment = 32
         widthcontrol.Value = 256
         heightlabel.Left = 2
         heightlabel.Top = widthlabel.Top + widthlabel.Height + 1
         heightlabel.Text = "Texture Height:"
         heightcontrol.Left = heightlabel.Left + heightlabel.Width + 1
         heightcontrol.Top = heightlabel.Top
         heightcontrol.Minimum = 2
         heightcontrol.DecimalPlaces = 0
         heightcontrol.Maximum = 1024
         heightcontrol.Increment = 32
         heightcontrol.Value = 256
         AddHandler generatebutton.Click, AddressOf HandelGenerator
         AddHandler cancelbutton.Click, AddressOf HandelGenerator
         tempform.Text = "Perlin Noise: Turbulence Generator"
         tempform.Height = heightcontrol.Top + heightcontrol.Height + 100
         tempform.Width = TileLabel.Left + TileLabel.Width + 200
         tempform.AutoScaleMode = Windows.Forms.AutoScaleMode.None
         tempform.AutoSize = False
         cancelbutton.Width = 70
         generatebutton.Text = "Generate"
         generatebutton.Top = tempform.ClientRectangle.Height - generatebutton.Height - 2
         generatebutton.Width = 70
         generatebutton.Left = CInt((tempform.ClientRectangle.Width / 2) - (cancelbutton.Width))
         cancelbutton.Top = tempform.ClientRectangle.Height - cancelbutton.Height - 2
         cancelbutton.Left = generatebutton.Left + generatebutton.Width + 2
         cancelbutton.Text = "Cancel"
         tempform.Controls.Add(persistanceLabel)
         tempform.Controls.Add(persistanceControl)
         tempform.Controls.Add(FrequencyLabel)
         tempform.Controls.Add(FrequencyControl)
         tempform.Controls.Add(TileLabel)
         tempform.Controls.Add(SelfTileCheck)
         tempform.Controls.Add(widthlabel)
         tempform.Controls.Add(widthcontrol)
         tempform.Controls.Add(heightlabel)
         tempform.Controls.Add(heightcontrol)
         tempform.Controls.Add(generatebutton)
         tempform.Controls.Add(cancelbutton)
         result = tempform.ShowDialog
         If result = Windows.Forms.DialogResult.OK Then
            Try
               Assistant.StartWorker("Generating Turbulence Texture", Threading.ThreadPriority.Lowest)
               Generator.Height = heightcontrol.Value
               Generator.Width = widthcontrol.Value
               Generator.Frequency = FrequencyControl.Value
               Generator.Persistence = persistanceControl.Value
               If Not tex Is Nothing Then
                  If tex.Created Then
                     tex.Dispose()
                  End If
               End If
               tex = Generator.GenerateTexture(CType(IIf(SelfTileCheck.Checked, TextureGeneratorAttributes.HighResturbulence, TextureGeneratorAttributes.Turbulence), TextureGeneratorAttributes), GradientDirection.Horizontal)
               SetBitmapToUI()
            Catch ex As Exception
            Finally
               Assistant.StopWorker()
               Me.Activate()
            End Try
            RaiseEvent TextureUpdated(Me, New System.EventArgs)
         End If
      ElseIf TexType = Nimbus.TextureType.VolumeTexture Then
         Dim tempform As New Form
         Dim persistanceLabel As New Label
         Dim persistanceControl As New NumericUpDown
         Dim FrequencyLabel As New Label
         Dim FrequencyControl As New NumericUpDown
         Dim TileLabel As New Label
         Dim SelfTileCheck As New CheckBox
         Dim generatebutton As New Button
         Dim cancelbutton As New Button
         Dim heightlabel As New Label
         Dim heightcontrol As New NumericUpDown
         Dim widthlabel As New Label
         Dim widthcontrol As New NumericUpDown
         Dim depthLabel As New Label
         Dim depthControl As New NumericUpDown
         Dim result As DialogResult
         tempform.TopMost = True
         persistanceLabel.Top = 2
         persistanceLabel.Left = 2
         persistanceLabel.Text = "Persistance:"
         persistanceControl.Top = persistanceLabel.Top
         persistanceControl.Left = persistanceLabel.Left + persistanceLabel.Width + 1
         persistanceControl.Minimum = 0
         persistanceControl.DecimalPlaces = 4
         persistanceControl.Value = Generator.Persistence
         persistanceControl.Increment = 0.1F
         FrequencyLabel.Left = 2
         FrequencyLabel.Top = persistanceLabel.Top + persistanceLabel.Height + 1
         FrequencyLabel.Text = "Frequency:"
         FrequencyControl.Top = FrequencyLabel.Top
         FrequencyControl.Left = FrequencyLabel.Left + FrequencyLabel.Width + 1
         FrequencyControl.Minimum = 0
         FrequencyControl.Value = Generator.Frequency
         FrequencyControl.DecimalPlaces = 4
         FrequencyControl.Increment = 0.1F
         TileLabel.Left = 2
         TileLabel.Top = FrequencyLabel.Top + FrequencyLabel.Height + 1
         TileLabel.Text = "Tileable Turbulence?"
         SelfTileCheck.Top = TileLabel.Top
         SelfTileCheck.Left = TileLabel.Left + TileLabel.Width + 1
         widthlabel.Left = 2
         widthlabel.Top = TileLabel.Top + TileLabel.Height + 1
         widthlabel.Text = "Texture Width:"
         widthcontrol.Left = widthlabel.Left + widthlabel.Width + 1
         widthcontrol.Top = widthlabel.Top
         widthcontrol.Minimum = 2
         widthcontrol.DecimalPlaces = 0
         widthcontrol.Maximum = 1024
         widthcontrol.Increment = 32
         widthcontrol.Value = 256
         heightlabel.Left = 2
         heightlabel.Top = widthlabel.Top + widthlabel.Height + 1
         heightlabel.Text = "Texture Height:"
         heightcontrol.Left = heightlabel.Left + heightlabel.Width + 1
         heightcontrol.Top = heightlabel.Top
         heightcontrol.Minimum = 2
         heightcontrol.DecimalPlaces = 0
         heightcontrol.Maximum = 1024
         heightcontrol.Increment = 32
         heightcontrol.Value = 256
         depthLabel.Left = 2
         depthLabel.Top = heightlabel.Top + heightlabel.Height + 1
         depthLabel.Text = "Texture Depth:"
         depthControl.Left = depthLabel.Left + depthLabel.Width + 1
         depthControl.Top = depthLabel.Top
         depthControl.Minimum = 2
         depthControl.DecimalPlaces = 0
         depthControl.Maximum = 1024
         depthControl.Increment = 32
         depthControl.Value = 64
         AddHandler generatebutton.Click, AddressOf HandelGenerator
         AddHandler cancelbutton.Click, AddressOf HandelGenerator
         tempform.Text = "Perlin Noise: Turbulence Generator"
         tempform.Height = depthControl.Top + depthControl.Height + 100
         tempform.Width = TileLabel.Left + TileLabel.Width + 200
         tempform.AutoScaleMode = Windows.Forms.AutoScaleMode.None
         tempform.AutoSize = False
         cancelbutton.Width = 70
         generatebutton.Text = "Generate"
         generatebutton.Top = tempform.ClientRectangle.Height - generatebutton.Height - 2
         generatebutton.Width = 70
         generatebutton.Left = CInt((tempform.ClientRectangle.Width / 2) - (cancelbutton.Width))
         cancelbutton.Top = tempform.ClientRectangle.Height - cancelbutton.Height - 2
         cancelbutton.Left = generatebutton.Left + generatebutton.Width + 2
         cancelbutton.Text = "Cancel"
         tempform.Controls.Add(persistanceLabel)
         tempform.Controls.Add(persistanceControl)
         tempform.Controls.Add(FrequencyLabel)
         tempform.Controls.Add(FrequencyControl)
         tempform.Controls.Add(TileLabel)
         tempform.Controls.Add(SelfTileCheck)
         tempform.Controls.Add(widthlabel)
         tempform.Controls.Add(widthcontrol)
         tempform.Controls.Add(heightlabel)
         tempform.Controls.Add(heightcontrol)
         tempform.Controls.Add(depthLabel)
         tempform.Controls.Add(depthControl)
         tempform.Controls.Add(generatebutton)
         tempform.Controls.Add(cancelbutton)
         result = tempform.ShowDialog
         If result = Windows.Forms.DialogResult.OK Then
            ' StartWorker and the generator settings run before the Try in this branch; Finally
            ' stops the worker once the volume has been generated or has failed.
            Assistant.StartWorker("Generating Turbulence Volume Texture", Threading.ThreadPriority.Lowest)
            Generator.Height = heightcontrol.Value
            Generator.Width = widthcontrol.Value
            Generator.Depth = depthControl.Value
            Generator.Frequency = FrequencyControl.Value
            Generator.Persistence = persistanceControl.Value
            If Not vol Is Nothing Then
               If vol.Created Then
                  vol.Dispose()
               End If
            End If
            Try
               vol = Generator.GenerateVolume(CType(IIf(SelfTileCheck.Checked, TextureGeneratorAttributes.HighResturbulence, TextureGeneratorAttributes.Turbulence), TextureGeneratorAttributes))
               SetBitmapToUI()
            Catch ex As Exception
            Finally
               Assistant.StopWorker()
               Me.Activate()
            End Try
            RaiseEvent TextureUpdated(Me, New System.EventArgs)
         End If
      End If
   End Sub
   ''' <summary>
   ''' Hands the live texture to Assistant.SaveTexture; cube and volume textures are offered only
   ''' the DDS file filter.
   ''' </summary>
   Private Sub Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Save.Click
      If TexType = Nimbus.TextureType.Texture Then
         Assistant.SaveTexture(tex, "Save Texture", "")
      ElseIf TexType = Nimbus.TextureType.VolumeTexture Then
         Assistant.SaveTexture(Me.vol, "Save Texture", "Direct3D Texture (*.dds)|*.dds")
      ElseIf TexType = Nimbus.TextureType.CubeTexture Then
         Assistant.SaveTexture(Me.cub, "Save Texture", "Direct3D Texture (*.dds)|*.dds")
      End If
   End Sub
   ''' <summary>
   ''' Uses the same size and tiling dialog as Noise, followed by two prompts in the shared color
   ''' picker for the colors the generator blends between. GenerateColoredNoise is on only for this
   ''' call.
   ''' </summary>
   Private Sub ColoredNoise_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColoredNoise.Click
      If TexType = Nimbus.TextureType.Texture Then
         Try
            Dim tempform As New Form
            Dim TileLabel As New Label
            Dim SelfTileCheck As New CheckBox
            Dim generatebutton As New Button
            Dim cancelbutton As New Button
            Dim heightlabel As New Label
            Dim heightcontrol As New NumericUpDown
            Dim widthlabel As New Label
            Dim widthcontrol As New NumericUpDown
            Dim result As DialogResult
            tempform.TopMost = True
            TileLabel.Left = 2
            TileLabel.Top = 2
            TileLabel.Text = "Tileable Turbulence?"
            SelfTileCheck.Top = TileLabel.Top
            SelfTileCheck.Left = TileLabel.Left + TileLabel.Width + 1
            widthlabel.Left = 2
            widthlabel.Top = TileLabel.Top + TileLabel.Height + 1
            widthlabel.Text = "Texture Width:"
            widthcontrol.Left = widthlabel.Left + widthlabel.Width + 1
            widthcontrol.Top = widthlabel.Top
            widthcontrol.Minimum = 2
            widthcontrol.DecimalPlaces = 0
            widthcontrol.Maximum = 1024
            widthcontrol.Increment = 32
            widthcontrol.Value = 256
            heightlabel.Left = 2
            heightlabel.Top = widthlabel.Top + widthlabel.Height + 1
            heightlabel.Text = "Texture Height:"
            heightcontrol.Left = heightlabel.Left + heightlabel.Width + 1
            heightcontrol.Top = heightlabel.Top
            heightcontrol.Minimum = 2
            heightcontrol.DecimalPlaces = 0
            heightcontrol.Maximum = 1024
            heightcontrol.Increment = 32
            heightcontrol.Value = 256
            AddHandler generatebutton.Click, AddressOf HandelGenerator
            AddHandler cancelbutton.Click, AddressOf HandelGenerator
            tempform.Text = "Perlin Noise: Turbulence Generator"
            tempform.Height = heightcontrol.Top + heightcontrol.Height + 100
            tempform.Width = TileLabel.Left + TileLabel.Width + 200
            tempform.AutoScaleMode = Windows.Forms.AutoScaleMode.None
            tempform.AutoSize = False
            cancelbutton.Width = 70
            generatebutton.Text = "Generate"
            generatebutton.Top = tempform.ClientRectangle.Height - generatebutton.Height - 2
            generatebutton.Width = 70
            generatebutton.Left = CInt((tempform.ClientRectangle.Width / 2) - (cancelbutton.Width))
            cancelbutton.Top = tempform.ClientRectangle.Height - cancelbutton.Height - 2
            cancelbutton.Left = generatebutton.Left + generatebutton.Width + 2
            cancelbutton.Text = "Cancel"
            tempform.Controls.Add(TileLabel)
            tempform.Controls.Add(SelfTileCheck)
            tempform.Controls.Add(widthlabel)
            tempform.Controls.Add(widthcontrol)
            tempform.Controls.Add(heightlabel)
            tempform.Controls.Add(heightcontrol)
            tempform.Controls.Add(generatebutton)
            tempform.Controls.Add(cancelbutton)
            result = tempform.ShowDialog
            If result = Windows.Forms.DialogResult.OK Then
               ' The two prompts run in order, and each reads MaterialColor.Color after its dialog
               ' closes, so closing a prompt without picking keeps the color that was showing.
               MaterialColorContainer.Text = "First Lerp Color Operand."
               MaterialColorContainer.ShowDialog()
               Generator.Color1 = MaterialColor.Color
               MaterialColorContainer.Text = "Second Lerp Color Operand."
               MaterialColorContainer.ShowDialog()
               Generator.Color2 = MaterialColor.Color
               Generator.GenerateColoredNoise = True
               Assistant.StartWorker("Generating Noise Texture", Threading.ThreadPriority.Lowest)
               Generator.Height = heightcontrol.Value
               Generator.Width = widthcontrol.Value
               If Not tex Is Nothing Then
                  If tex.Created Then tex.Dispose()
               End If
               tex = Generator.GenerateTexture(CType(IIf(SelfTileCheck.Checked, TextureGeneratorAttributes.Tileable, TextureGeneratorAttributes.None), TextureGeneratorAttributes), GradientDirection.Horizontal)
               SetBitmapToUI()
               RaiseEvent TextureUpdated(Me, New System.EventArgs)
            End If
            ' The colors and the colored flag are reset after OK and after Cancel, so later Noise
            ' or Turbulence calls do not use them.
            Generator.Color1 = Nothing
            Generator.Color2 = Nothing
            Generator.GenerateColoredNoise = False
         Catch ex As Exception
         Finally
            Assistant.StopWorker()
            Me.Activate()
         End Try
      End If
   End Sub
   ''' <summary>
   ''' Combines the Turbulence dialog with the two color prompts of ColoredNoise, and resets the
   ''' generator's color settings afterwards in the same way.
   ''' </summary>
   Private Sub ColoredTurbulence_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColoredTurbulence.Click
      If TexType = Nimbus.TextureType.Texture Then
         Try
            Dim tempform As New Form
            Dim persistanceLabel As New Label
            Dim persistanceControl As New NumericUpDown
            Dim FrequencyLabel As New Label
            Dim FrequencyControl As New NumericUpDown
            Dim TileLabel As New Label
            Dim SelfTileCheck As New CheckBox
            Dim generatebutton As New Button
            Dim cancelbutton As New Button
            Dim heightlabel As New Label
            Dim heightcontrol As New NumericUpDown
            Dim widthlabel As New Label
            Dim widthcontrol As New NumericUpDown
            Dim result As DialogResult
            tempform.TopMost = True
            persistanceLabel.Top = 2
            persistanceLabel.Left = 2
            persistanceLabel.Text = "Persistance:"
            persistanceControl.Top = persistanceLabel.Top
            persistanceControl.Left = persistanceLabel.Left + persistanceLabel.Width + 1
            persistanceControl.Minimum = 0
            persistanceControl.DecimalPlaces = 4
            persistanceControl.Value = Generator.Persistence
            persistanceControl.Increment = 0.1F
            FrequencyLabel.Left = 2
            FrequencyLabel.Top = persistanceLabel.Top + persistanceLabel.Height + 1
            FrequencyLabel.Text = "Frequency:"
            FrequencyControl.Top = FrequencyLabel.Top
            FrequencyControl.Left = FrequencyLabel.Left + FrequencyLabel.Width + 1
            FrequencyControl.Minimum = 0
            FrequencyControl.Value = Generator.Frequency
            FrequencyControl.DecimalPlaces = 4
            FrequencyControl.Increment = 0.1F
            TileLabel.Left = 2
            TileLabel.Top = FrequencyLabel.Top + FrequencyLabel.Height + 1
            TileLabel.Text = "Tileable Turbulence?"
            SelfTileCheck.Top = TileLabel.Top
            SelfTileCheck.Left = TileLabel.Left + TileLabel.Width + 1
            widthlabel.Left = 2
            widthlabel.Top = TileLabel.Top + TileLabel.Height + 1
            widthlabel.Text = "Texture Width:"
            widthcontrol.Left = widthlabel.Left + widthlabel.Width + 1
            widthcontrol.Top = widthlabel.Top
            widthcontrol.Minimum = 2
            widthcontrol.DecimalPlaces = 0
            widthcontrol.Maximum = 1024
            widthcontrol.Increment = 32
            widthcontrol.Value = 256
            heightlabel.Left = 2
            heightlabel.Top = widthlabel.Top + widthlabel.Height + 1
            heightlabel.Text = "Texture Height:"
            heightcontrol.Left = heightlabel.Left + heightlabel.Width + 1
            heightcontrol.Top = heightlabel.Top
            heightcontrol.Minimum = 2
            heightcontrol.DecimalPlaces = 0
            heightcontrol.Maximum = 1024
            heightcontrol.Increment = 32
            heightcontrol.Value = 256
            AddHandler generatebutton.Click, AddressOf HandelGenerator
            AddHandler cancelbutton.Click, AddressOf HandelGenerator
            tempform.Text = "Perlin Noise: Turbulence Generator"
            tempform.Height = heightcontrol.Top + heightcontrol.Height + 100
            tempform.Width = TileLabel.Left + TileLabel.Width + 200
            tempform.AutoScaleMode = Windows.Forms.AutoScaleMode.None
            tempform.AutoSize = False
            cancelbutton.Width = 70
            generatebutton.Text = "Generate"
            generatebutton.Top = tempform.ClientRectangle.Height - generatebutton.Height - 2
            generatebutton.Width = 70
            generatebutton.Left = CInt((tempform.ClientRectangle.Width / 2) - (cancelbutton.Width))
            cancelbutton.Top = tempform.ClientRectangle.Height - cancelbutton.Height - 2
            cancelbutton.Left = generatebutton.Left + generatebutton.Width + 2
            cancelbutton.Text = "Cancel"
            tempform.Controls.Add(persistanceLabel)
            tempform.Controls.Add(persistanceControl)
            tempform.Controls.Add(FrequencyLabel)
            tempform.Controls.Add(FrequencyControl)
            tempform.Controls.Add(TileLabel)
            tempform.Controls.Add(SelfTileCheck)
            tempform.Controls.Add(widthlabel)
            tempform.Controls.Add(widthcontrol)
            tempform.Controls.Add(heightlabel)
            tempform.Controls.Add(heightcontrol)
            tempform.Controls.Add(generatebutton)
            tempform.Controls.Add(cancelbutton)
            result = tempform.ShowDialog
            If result = Windows.Forms.DialogResult.OK Then
               MaterialColorContainer.Text = "First Lerp Color Operand."
               MaterialColorContainer.ShowDialog()
               Generator.Color1 = MaterialColor.Color
               MaterialColorContainer.Text = "Second Lerp Color Operand."
               MaterialColorContainer.ShowDialog()
               Generator.Color2 = MaterialColor.Color
               Generator.GenerateColoredNoise = True
               Assistant.StartWorker("Generating Turbulence Texture", Threading.ThreadPriority.Lowest)
               Generator.Height = heightcontrol.Value
               Generator.Width = widthcontrol.Value
               Generator.Frequency = FrequencyControl.Value
               Generator.Persistence = persistanceControl.Value
               If Not tex Is Nothing Then
                  If tex.Created Then
                     tex.Dispose()
                  End If
               End If
               tex = Generator.GenerateTexture(CType(IIf(SelfTileCheck.Checked, TextureGeneratorAttributes.HighResturbulence, TextureGeneratorAttributes.Turbulence), TextureGeneratorAttributes), GradientDirection.Horizontal)
               SetBitmapToUI()
               RaiseEvent TextureUpdated(Me, New System.EventArgs)
            End If
            Generator.Color1 = Nothing
            Generator.Color2 = Nothing
            Generator.GenerateColoredNoise = False
         Catch ex As Exception
         Finally
            Assistant.StopWorker()
            Me.Activate()
         End Try
      End If
   End Sub
   ''' <summary>
   ''' Asks for one color and regenerates the live texture as a solid fill with the Solid attribute.
   ''' The fill keeps the current width and height, and the depth too for volumes.
   ''' </summary>
   Private Sub FillSolid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FillSolid.Click
      If TexType = Nimbus.TextureType.Texture Then
         Try
            MaterialColorContainer.Text = "Please Select a Color"
            MaterialColorContainer.ShowDialog()
            Assistant.StartWorker("Generating Volume Texture", Threading.ThreadPriority.Lowest)
            Generator.Color1 = MaterialColor.Color
            ' The size is read from tex before tex is disposed below.
            Generator.Height = tex.Height
            Generator.Width = tex.Width
            If Not tex Is Nothing Then
               If tex.Created Then
                  tex.Dispose()
               End If
            End If
            tex = Generator.GenerateTexture(TextureGeneratorAttributes.Solid, GradientDirection.Horizontal)
            SetBitmapToUI()
            RaiseEvent TextureUpdated(Me, New System.EventArgs)
         Catch ex As Exception
         Finally
            Assistant.StopWorker()
            Me.Activate()
         End Try
      ElseIf TexType = Nimbus.TextureType.VolumeTexture Then
         MaterialColorContainer.Text = "Please Select a Color"
         MaterialColorContainer.ShowDialog()
         Try
            Assistant.StartWorker("Generating Volume Texture", Threading.ThreadPriority.Lowest)
            Generator.Color1 = MaterialColor.Color
            Generator.Height = vol.Description.Height
            Generator.Width = vol.Description.Width
            Generator.Depth = vol.Description.Depth
            If Not vol Is Nothing Then
               If vol.Created Then
                  vol.Dispose()
               End If
            End If
            vol = Generator.GenerateVolume(TextureGeneratorAttributes.Solid)
            SetBitmapToUI()
         Catch ex As Exception
         Finally
            Assistant.StopWorker()
            Me.Activate()
         End Try
         RaiseEvent TextureUpdated(Me, New System.EventArgs)
      End If
   End Sub
   ''' <summary>
   ''' Turns tex into a normal map in place, reading its red channel as a height field. Each pixel
   ''' gets a Sobel-style 3x3 gradient, and the edges wrap around.
   ''' </summary>
   Private Sub Bump_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Bump.Click
      If TexType = Nimbus.TextureType.Texture Then
         Try
            Assistant.StartWorker("Generating Bump Map", Threading.ThreadPriority.Lowest)
            Dim TextureIntData(,) As Integer
            Dim DepthF As Single
            Dim dX, dY, dZ As Single
            Dim mag As Single
            TextureIntData = tex.GetData
            ' The normals go into a copy, so every pixel reads the heights of the image.
            Dim BumpData(,) As Integer = CType(TextureIntData.Clone, Integer(,))
            ' Neighbours wrap: adding the width before Mod turns J - 1 at column 0 into the last
            ' column. A 256-wide texture reads column 255 as the left neighbour of column 0, so
            ' the bump map tiles.
            For I As Integer = 0 To tex.Height - 1
               For J As Integer = 0 To tex.Width - 1
                  ' dY weighs the row below (I + 1) by -1, -2, -1 and the row above by +1, +2, +1.
                  ' Only the red channel counts, scaled to 0..1.
                  Dim c As Color = Color.FromArgb(TextureIntData((J - 1 + tex.Width) Mod tex.Width, (I + 1) Mod tex.Height))
                  dY = (c.R / 255.0F) * (-1)
                  c = Color.FromArgb(TextureIntData((J) Mod tex.Width, (I + 1) Mod tex.Height))
                  dY += (c.R / 255.0F) * (-2)
                  c = Color.FromArgb(TextureIntData((J + 1) Mod tex.Width, (I + 1) Mod tex.Height))
                  dY += (c.R / 255.0F) * (-1)
                  c = Color.FromArgb(TextureIntData((J - 1 + tex.Width) Mod tex.Width, (I - 1 + tex.Height) Mod tex.Height))
                  dY += (c.R / 255.0F) * (1)
                  c = Color.FromArgb(TextureIntData((J) Mod tex.Width, (I - 1 + tex.Height) Mod tex.Height))
                  dY += (c.R / 255.0F) * (2)
                  c = Color.FromArgb(TextureIntData((J + 1) Mod tex.Width, (I - 1 + tex.Height) Mod tex.Height))
                  dY += (c.R / 255.0F) * (1)
                  ' dX weighs the column to the left by -1, -2, -1 and the column to the right by
                  ' +1, +2, +1, top to bottom. For a pixel with black to its left and full red to
                  ' its right, dX is 4 and dY is 0.
                  c = Color.FromArgb(TextureIntData((J - 1 + tex.Width) Mod tex.Width, (I - 1 + tex.Height) Mod tex.Height))
                  dX = (c.R / 255.0F) * (-1)
                  c = Color.FromArgb(TextureIntData((J - 1 + tex.Width) Mod tex.Width, (I) Mod tex.Height))
                  dX += (c.R / 255.0F) * (-2)
                  c = Color.FromArgb(TextureIntData((J - 1 + tex.Width) Mod tex.Width, (I + 1) Mod tex.Height))
                  dX += (c.R / 255.0F) * (-1)
                  c = Color.FromArgb(TextureIntData((J + 1) Mod tex.Width, (I - 1 + tex.Height) Mod tex.Height))
                  dX += (c.R / 255.0F) * (1)
                  c = Color.FromArgb(TextureIntData((J + 1 + tex.Width) Mod tex.Width, (I) Mod tex.Height))
                  dX += (c.R / 255.0F) * (2)
                  c = Color.FromArgb(TextureIntData((J + 1) Mod tex.Width, (I + 1) Mod tex.Height))
                  dX += (c.R / 255.0F) * (1)
                  ' The normal is (-dX, -dY, 1) scaled to unit length. For dX = 4 and dY = 0 that
                  ' is about (-0.970, 0, 0.243); a flat area gives (0, 0, 1).
                  dZ = -dX
                  DepthF = -dY
                  Dim d As Single = 1
                  mag = 1.0F / CSng(Math.Sqrt(dZ * dZ + DepthF * DepthF + d * d))
                  dZ = dZ * mag
                  DepthF = DepthF * mag
                  d = d * mag
                  ' The three components go into red, green and blue through
                  ' MathAide.PackFloatInByte, with alpha 255.
                  c = Color.FromArgb(255, _
                                       CInt(MathAide.PackFloatInByte(dZ)), _
                                       CInt(MathAide.PackFloatInByte(DepthF)), _
                                       CInt(MathAide.PackFloatInByte(d)))
                  BumpData(J, I) = c.ToArgb
               Next
            Next
            ' BumpData replaces the pixel data of the same tex object; no new texture is made
            ' here.
            tex.SetData(BumpData)
            SetBitmapToUI()
         Catch ex As Exception
         Finally
            Assistant.StopWorker()
            Me.Activate()
         End Try
         RaiseEvent TextureUpdated(Me, New System.EventArgs)
      End If
   End Sub
   ''' <summary>
   ''' Shows the cursor position and paints Label2 with the color under the cursor. GetPixel is
   ''' called only inside the image, because it throws for coordinates outside the bitmap.
   ''' </summary>
   Private Sub TextureBitmap_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextureBitmap.MouseMove
      Label1.Text = "X: " & e.X.ToString & ", Y: " & e.Y.ToString & " Pixel Color: "
      If Not e.X < 0 Then
         If Not e.Y < 0 Then
            If Not TextureBitmap.BackgroundImage Is Nothing Then
               If e.X < TextureBitmap.BackgroundImage.Width Then
                  If e.Y < TextureBitmap.BackgroundImage.Height Then
                     Label2.BackColor = DirectCast(TextureBitmap.BackgroundImage, Bitmap).GetPixel(e.X, e.Y)
                  End If
               End If
            Else
               If e.X < TextureBitmap.ClientRectangle.Width Then
                  If e.Y < TextureBitmap.ClientRectangle.Height Then
                  End If
               End If
            End If
         End If
      End If
   End Sub
   ''' <summary>
   ''' Replaces tex with the result of NormalMapFromTexture only when one comes back. On Nothing or
   ''' an exception the current texture stays and no event is raised.
   ''' </summary>
   Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MakeNormal.Click
      If TexType = Nimbus.TextureType.Texture Then
         Try
            Dim dest As Nimbus.Texture = tex.NormalMapFromTexture
            If Not dest Is Nothing Then
               tex.Dispose()
               tex = dest
               SetBitmapToUI()
               RaiseEvent TextureUpdated(Me, New System.EventArgs)
            End If
         Catch ex As Exception
         End Try
      End If
   End Sub
   ''' <summary>
   ''' Loads a file picked through Assistant into the live kind of texture, with MultipleTextures
   ''' set to False. Plain textures get no file filter, while cube and volume textures are offered
   ''' only DDS. Only the first path returned is used.
   ''' </summary>
   Private Sub ToolStripButton1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
      If TexType = Nimbus.TextureType.Texture Then
         Assistant.MultipleTextures = False
         Dim s() As String = Assistant.LoadTexture("Load Texture", "")
         If Not s Is Nothing AndAlso s.Length > 0 Then
            Try
               ' The old texture is released only once the new one has loaded. If the load fails,
               ' tex keeps the old texture and no TextureUpdated event is raised.
               Dim loaded As Nimbus.Texture = Nimbus.Texture.CreateNewTexture(s(0), 0, 0, 0, Usage.None, Pool.Managed, Format.Unknown, Filter.Linear, "Unknamed")
               loaded.Create()
               If Not tex Is Nothing Then
                  If Not tex.Disposed Then tex.Dispose()
               End If
               tex = loaded
               SetBitmapToUI()
               RaiseEvent TextureUpdated(Me, New System.EventArgs)
            Catch ex As Exception

            End Try
         End If
      ElseIf TexType = Nimbus.TextureType.CubeTexture Then
         Assistant.MultipleTextures = False
         Dim s() As String = Assistant.LoadTexture("Load Texture", "Direct3D Texture (*.dds)|*.dds")
         If Not s Is Nothing AndAlso s.Length > 0 Then
            Try
               ' If the new cube fails to load, cub keeps the old one and no event is raised.
               Dim loaded As New Nimbus.CubeTexture(s(0))
               loaded.Create()
               If Not cub Is Nothing Then
                  If Not cub.Disposed Then cub.Dispose()
               End If
               cub = loaded
               SetBitmapToUI()
               RaiseEvent TextureUpdated(Me, New System.EventArgs)
            Catch ex As Exception

            End Try
         End If
      ElseIf TexType = Nimbus.TextureType.VolumeTexture Then
         Assistant.MultipleTextures = False
         Dim s() As String = Assistant.LoadTexture("Load Texture", "Direct3D Texture (*.dds)|*.dds")
         If Not s Is Nothing AndAlso s.Length > 0 Then
            Try
               ' If the new volume fails to load, vol keeps the old one and no event is raised.
               Dim loaded As New Nimbus.VolumeTexture(s(0), "")
               loaded.Create()
               If Not vol Is Nothing Then
                  If Not vol.Disposed Then vol.Dispose()
               End If
               vol = loaded
               SetBitmapToUI()
               RaiseEvent TextureUpdated(Me, New System.EventArgs)
            Catch ex As Exception

            End Try
         End If
      End If
   End Sub
   ''' <summary>
   ''' The cube face that is shown and edited. It starts at PositiveZ, the face the "Front" item
   ''' maps to.
   ''' </summary>
   Private selectedFace As CubeMapFace = CubeMapFace.PositiveZ
   ''' <summary>
   ''' Runs on Click of the six face items, so setting Checked on the other items here does not call
   ''' it again. The item text picks the face: Top PositiveY, Bottom NegativeY, Front PositiveZ,
   ''' Back NegativeZ, Left NegativeX, Right PositiveX. The other five items are unchecked so that
   ''' only one stays checked.
   ''' </summary>
   Private Sub ToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TopToolStripMenuItem.Click, BottomToolStripMenuItem.Click, FrontToolStripMenuItem.Click, BackToolStripMenuItem.Click, LeftToolStripMenuItem.Click, RightToolStripMenuItem.Click
      Dim me2 As System.Windows.Forms.ToolStripMenuItem
      Try
         me2 = CType(sender, System.Windows.Forms.ToolStripMenuItem)
      Catch ex As System.InvalidCastException
         Return
      End Try
      If me2.Checked Then
         ToolStripSplitButton1.Text = me2.Text
         ' The cases match the item Text exactly. An item whose text matches no case leaves
         ' selectedFace unchanged.
         Select Case me2.Text
            Case "Top"
               selectedFace = CubeMapFace.PositiveY
               BottomToolStripMenuItem.Checked = False
               LeftToolStripMenuItem.Checked = False
               RightToolStripMenuItem.Checked = False
               FrontToolStripMenuItem.Checked = False
               BackToolStripMenuItem.Checked = False
            Case "Front"
               selectedFace = CubeMapFace.PositiveZ
               BottomToolStripMenuItem.Checked = False
               LeftToolStripMenuItem.Checked = False
               RightToolStripMenuItem.Checked = False
               TopToolStripMenuItem.Checked = False
               BackToolStripMenuItem.Checked = False
            Case "Back"
               selectedFace = CubeMapFace.NegativeZ
               BottomToolStripMenuItem.Checked = False
               LeftToolStripMenuItem.Checked = False
               RightToolStripMenuItem.Checked = False
               FrontToolStripMenuItem.Checked = False
               TopToolStripMenuItem.Checked = False
            Case "Bottom"
               selectedFace = CubeMapFace.NegativeY
               TopToolStripMenuItem.Checked = False
               LeftToolStripMenuItem.Checked = False
               RightToolStripMenuItem.Checked = False
               FrontToolStripMenuItem.Checked = False
               BackToolStripMenuItem.Checked = False
            Case "Left"
               selectedFace = CubeMapFace.NegativeX
               BottomToolStripMenuItem.Checked = False
               TopToolStripMenuItem.Checked = False
               RightToolStripMenuItem.Checked = False
               FrontToolStripMenuItem.Checked = False
               BackToolStripMenuItem.Checked = False
            Case "Right"
               selectedFace = CubeMapFace.PositiveX
               BottomToolStripMenuItem.Checked = False
               LeftToolStripMenuItem.Checked = False
               TopToolStripMenuItem.Checked = False
               FrontToolStripMenuItem.Checked = False
               BackToolStripMenuItem.Checked = False
         End Select
      Else
         ' Unchecking the current face falls back to Front, so the handler always leaves one face
         ' selected.
         ToolStripSplitButton1.Text = Me.FrontToolStripMenuItem.Text
         FrontToolStripMenuItem.Checked = True
         selectedFace = CubeMapFace.PositiveZ
         BottomToolStripMenuItem.Checked = False
         LeftToolStripMenuItem.Checked = False
         RightToolStripMenuItem.Checked = False
         TopToolStripMenuItem.Checked = False
         BackToolStripMenuItem.Checked = False
      End If
      ' Redraws whatever is live: for a plain texture this redraws tex, and for NotATexture
      ' SetBitmapToUI does nothing.
      SetBitmapToUI()
   End Sub
   ''' <summary>
   ''' Attached by AddAppropiateHandlersFix instead of through Handles; it redraws only while a
   ''' volume is live.
   ''' </summary>
   Private Sub ToolStripComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
      If TexType = Nimbus.TextureType.VolumeTexture Then
         SetBitmapToUI()
      End If
   End Sub
   Private Sub AddAppropiateHandlersFix()
      AddHandler Me.ToolStripComboBox1.SelectedIndexChanged, AddressOf Me.ToolStripComboBox1_SelectedIndexChanged
   End Sub
   ''' <summary>
   ''' Loads one image file into the selected face of the cube through its level 0 surface. When
   ''' there is no cube yet, a blank 512 X8R8G8B8 cube is created instead, and the loaded image is
   ''' not written into it.
   ''' </summary>
   Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Load2.Click
      If TexType = Nimbus.TextureType.CubeTexture Then
         Assistant.MultipleTextures = False
         Dim Faces() As String = Assistant.LoadTexture("Load Texture", "")
         If Not Faces Is Nothing AndAlso Faces.Length > 0 Then
            Try
               Dim t2 As Nimbus.Texture = Nimbus.Texture.CreateNewTexture
               t2 = Nimbus.Texture.CreateNewTexture(Faces(0), 0, 0, 0, Usage.None, Pool.Managed, Format.Unknown, Filter.Linear, "Unknamed")
               ' A TextureException from creating or copying is swallowed, and t2 is disposed in
               ' Finally either way. The picture is then redrawn and TextureUpdated raised, even
               ' when the face did not change.
               Try
                  t2.Create()
                  If Not cub Is Nothing Then
                     cub.SetSurface(t2.GetSurfaceLavel(0), selectedFace, Filter.Linear)
                  Else
                     cub = New Nimbus.CubeTexture(Format.X8R8G8B8, 512, Usage.None, Pool.Managed)
                  End If
               Catch texerr As Nimbus.TextureException
               Finally
                  Try
                     t2.Dispose()
                  Catch ex As Exception

                  End Try

               End Try
               SetBitmapToUI()
               RaiseEvent TextureUpdated(Me, New System.EventArgs)
            Catch ex As Exception
            End Try
         End If
      End If
   End Sub
   Private Sub TextureBitmap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextureBitmap.Click
   End Sub
   ''' <summary>
   ''' Generator is created after InitializeComponent and is shared by all generator tools, so
   ''' settings such as Persistence and Frequency carry over between dialogs.
   ''' </summary>
   Public Sub New()
      ' This call is required by the Windows Form Designer.
      InitializeComponent()
      ' Add any initialization after the InitializeComponent() call.
      Generator = New TextureGenerator
   End Sub
   Private Sub ReplaceColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReplaceColor.Click
   End Sub
   ''' <summary>
   ''' Arms transparency mode when the button ends up checked and disarms it when it is unchecked;
   ''' the work happens on the next click on the picture.
   ''' </summary>
   Private Sub MakeTransparentToolStrip_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MakeTransparentToolStrip.MouseUp
      If MakeTransparentToolStrip.Checked Then
         Edit = editmode.maketransparent
         Me.Cursor = pickCursor
      Else
         Edit = editmode.none
         Me.Cursor = Cursors.Default
      End If
   End Sub
   ''' <summary>
   ''' The replacement color is picked here, before the mode is armed; the click handler reads
   ''' MaterialColor.Color again when the click comes.
   ''' </summary>
   Private Sub ReplaceColor_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ReplaceColor.MouseUp
      If ReplaceColor.Checked Then
         MaterialColorContainer.Text = "Select a Color to replace Original."
         MaterialColorContainer.ShowDialog()
         Edit = editmode.replacecolor
         Me.Cursor = replaceCursor
      Else
         Edit = editmode.none
         Me.Cursor = Cursors.Default
      End If
   End Sub
   ''' <summary>
   ''' Both cursors come from files in the application directory at Load, or are Cursors.Default
   ''' when a file is missing.
   ''' </summary>
   Private replaceCursor As Cursor
   Private pickCursor As Cursor
End Class
