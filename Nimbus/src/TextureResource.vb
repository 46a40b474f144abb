Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Partial Public Class Texture
    Implements ITextureResource
    ''' <summary>
    ''' DDS snapshot of the current texture, kept in system memory so Reload can rebuild it
    ''' after the device loses its resources. Each method that changes pixels closes the old
    ''' stream before saving a new one. Free leaves it in place, so a freed texture can still be
    ''' reloaded.
    ''' </summary>
    Private backUp As Microsoft.DirectX.GraphicsStream
    Private Texture1 As Direct3D.Texture
    Friend FilePathCopy As String
    Friend WidthCopy As Integer
    Friend HeightCopy As Integer
    Friend MipLevelsCopy As Integer
    Friend UsageCopy As Direct3D.Usage
    Friend FormatCopy As Direct3D.Format
    Friend PoolCopy As Direct3D.Pool
    Friend FilterCopy As Direct3D.Filter
    Friend TransparentColorCopy As Integer
    Friend FileFormatCopy As Direct3D.ImageFileFormat
    Private Created1 As Boolean
    Friend TextureStage1 As TextureStage
    Public Event Loading As IResource.LoadingEventHandler Implements IResource.Loading
    ''' <summary>
    ''' Level 0 description behind Width, Height, Format, Pool and Usage, and the source of
    ''' size, usage, format and pool for Reload. It can change without Texture1 changing.
    ''' </summary>
    Friend Description As Direct3D.SurfaceDescription
    Friend name1 As String
    Friend hndl As TextureHandle
    ''' <summary>
    ''' Set by SetTransparencyProperty and copied by CopyTo; True when some pixel's alpha is
    ''' below 255.
    ''' </summary>
    Private P_IsTransparent As Boolean

    ''' <summary>
    ''' The unique Texture Resource Handle of this Texture. If you wish to 
    ''' set this use the Nimbus Core CreateNewTexture() function.
    ''' </summary>
    Public Property TextureHandle() As TextureHandle Implements ITextureResource.TextureHandle
        Get
            Return hndl
        End Get
        Friend Set(ByVal Value As TextureHandle)
            hndl = Value
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether or not this texture resource has a contains 
    ''' Transparency.
    ''' when this returns true the texture resource has an alpha percent that
    ''' is less than 255 for one or more pixels. False indicitates that the 
    ''' texture resources alpha pixels are all fully visible. Just because 
    ''' ContainsTransparency returns False does not mean the texture is not
    ''' designed for transperency.
    ''' </summary>
    Public ReadOnly Property ContainsTransparency() As Boolean
        Get
            Return P_IsTransparent
        End Get
    End Property

    ''' <summary>
    ''' The Full Directory path to the file this texture resource was loaded
    ''' from if applicable.
    ''' </summary>
    Public ReadOnly Property FileDirectory() As String Implements ITextureResource.FileDirectory
        Get
            ' VB's <> treats Nothing as "", so a null path also returns "". GetFullPath
            ' resolves a relative path against the current directory, and the folder that holds
            ' the file is returned. Invalid characters raise ArgumentException and give "";
            ' other exceptions pass through.
            If FilePathCopy <> "" Then
                Try
                    Return Path.GetDirectoryName(Path.GetFullPath(FilePathCopy))
                Catch ex As ArgumentException
                    Return ""
                End Try
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' The Name of the file this texture was lead from if applicable and 
    ''' includes the files extension.
    ''' </summary>
    Public ReadOnly Property [FileName]() As String Implements ITextureResource.FileName
        Get
            ' Keeps the extension, e.g. "textures\stone.png" gives "stone.png". A null or
            ' empty path gives "".
            If FilePathCopy <> "" Then
                Try
                    Return System.IO.Path.GetFileName(FilePathCopy)
                Catch ex As ArgumentException
                    Return ""
                End Try
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' The Path to where this texture was originally loaded from.
    ''' </summary>
    Public Property FilePath() As String Implements ITextureResource.FilePath
        Get
            Return FilePathCopy
        End Get
        Set(ByVal Value As String)
            FilePathCopy = Value
        End Set
    End Property

    ''' <summary>
    ''' The Direct3D.BaseTexture object that Nimbus uses to render and access
    ''' the textures data internally. This is only include for advanced 
    ''' rendering purposes as Nimbus Texture class replicates or includes all
    ''' of the members of the Direct3D.Texture object natively. 
    ''' </summary>
    Public Property D3DTexture() As Direct3D.BaseTexture Implements ITextureResource.D3DTexture
        Get
            Return Texture1
        End Get
        Set(ByVal Value As Direct3D.BaseTexture)
            Texture1 = Value
            ' Assigning Nothing or a disposed texture stores it but keeps backUp, Description,
            ' the stage and Created1 from the previous texture.
            If Not Texture1 Is Nothing AndAlso Not Texture1.Disposed Then
                If Not backUp Is Nothing Then
                    backUp.Close()
                    backUp.Dispose()
                    backUp = Nothing
                End If
                ' The old snapshot is closed before it is replaced so its memory is released.
                backUp = Direct3D.TextureLoader.SaveToStream(Direct3D.ImageFileFormat.Dds, Texture1)
                Description = Texture1.GetLevelDescription(0)
                ' Any earlier stage settings are replaced by a fresh stage 0.
                TextureStage1 = New TextureStage(0)
                Created1 = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Current Active Texture Stage for this Texture resource. This 
    ''' Property is readonly and can be used as an index to Nimbis Core 
    ''' members.
    ''' </summary>
    Public Property Stage() As Integer Implements ITextureResource.Stage
        Get
            ' The stage object is created on first use at stage 0, so a fresh texture reports
            ' stage 0.
            If Me.TextureStage1 Is Nothing Then
                TextureStage1 = New TextureStage(0)
            End If
            Return TextureStage1.Stage
        End Get
        Set(ByVal value As Integer)
            If TextureStage1 Is Nothing Then
                TextureStage1 = New TextureStage(0)
            End If
            TextureStage1.Stage = value
        End Set
    End Property

    ''' <summary>
    ''' The Entire TextureStage object for this Texture resource. You can 
    ''' also use the RenderWithStage and RenderWithWithOutStage methods to
    ''' randomly access this Textures stage. Or Stage Properties.
    ''' </summary>
    Public Property TextureStage() As TextureStage Implements ITextureResource.TextureStage
        Get
            If TextureStage1 Is Nothing Then
                TextureStage1 = New TextureStage(0)
            End If
            Return TextureStage1
        End Get
        Set(ByVal value As TextureStage)
            TextureStage1 = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates if a texture resource has been created and can be rendered.
    ''' </summary>
    Public ReadOnly Property Created() As Boolean Implements IResource.Created
        Get
            Return Created1
        End Get
    End Property

    ''' <summary>
    ''' The Format of the Texture
    ''' </summary>
    Public Property [Format]() As Direct3D.Format Implements ITextureResource.Format
        Get
            ' Reads the level 0 description recorded at the last create or data write, not the
            ' device texture itself.
            Return Description.Format
        End Get
        Set(ByVal Value As Direct3D.Format)
            ' Setting the format only edits Description. The live Texture1 keeps its format
            ' until Reload recreates it from backUp with this value; ReFormat converts the
            ' surface at once.
            Description.Format = Value
        End Set
    End Property

    ''' <summary>
    ''' The Memory pool the texture is stored in.
    ''' </summary>
    Public Property Pool() As Direct3D.Pool Implements ITextureResource.Pool
        Get
            Return Description.Pool
        End Get
        Set(ByVal Value As Direct3D.Pool)
            ' Like Format, this only edits Description; the texture moves to the new pool when
            ' Reload rebuilds it.
            Description.Pool = Value
        End Set
    End Property

    ''' <summary>
    ''' The full width of this texture as defined by the hardware device.
    ''' </summary>
    Public ReadOnly Property [Width]() As Integer
        Get
            ' Comes from Description, so it reads 0 until a texture has been created or
            ' assigned. It does not follow WidthCopy.
            Return Description.Width
        End Get
    End Property

    ''' <summary>
    ''' The full height of this texture as defined by the hardware device.
    ''' </summary>
    Public ReadOnly Property [Height]() As Integer
        Get
            Return Description.Height
        End Get
    End Property

    ''' <summary>
    ''' The Filter type this texture uses or will use upon filtering.
    ''' </summary>
    Public Property Filter() As Microsoft.DirectX.Direct3D.Filter Implements ITextureResource.Filter
        Get
            Return FilterCopy
        End Get
        Set(ByVal Value As Microsoft.DirectX.Direct3D.Filter)
            ' Changing the filter leaves the current pixels alone. The value is used by the
            ' next Create, Reload or format-converting SetData.
            FilterCopy = Value
        End Set
    End Property

    ''' <summary>
    ''' The Usage of this texture.
    ''' </summary>
    Public Property Usage() As Direct3D.Usage Implements ITextureResource.Usage
        Get
            Return Description.Usage
        End Get
        Set(ByVal Value As Direct3D.Usage)
            ' Like Format, this only edits Description; Reload creates the texture with the
            ' new usage flags.
            Description.Usage = Value
        End Set
    End Property

    ''' <summary>
    ''' The Multiampling Type this texture has.
    ''' </summary>
    Public ReadOnly Property MultisampleType() As Direct3D.MultiSampleType
        Get
            Return Description.MultiSampleType
        End Get
    End Property

    ''' <summary>
    ''' The Number of Multisamples this texture has.
    ''' </summary>
    Public ReadOnly Property MultisampleQuality() As Integer
        Get
            Return Description.MultiSampleQuality
        End Get
    End Property

    ''' <summary>
    ''' Creates an Uninitialized Texture Resource. Make sure you set many of
    ''' the properties needed to create and use the texture resource before
    ''' calling the Create() function
    ''' </summary>
    ''' <returns>Returns a new empty Texture Resource.</returns>
    Public Shared Function CreateNewTexture() As Texture
        ' Both factory overloads need a core; creation and registration are done by the
        ' ResourceManager.
        If StrongInternals.CoreReference Is Nothing Then
            Throw New NimbusNotInitialized("Could not create texture, No valid Nimbus Core was found.")
        Else
            Return ResourceManager.CreateTexture()
        End If
    End Function

    ''' <summary>
    ''' Creates a New Texture Resource From the File specified by FilePath
    ''' </summary>
    ''' <param name="FilePath">The Path of the file to load. If the file format is not 
    ''' supported by Nimbus an exception is thrown.</param>
    ''' <param name="Width">The desired width of the texture to be loaded. With the value of 0 kept the textyre retains it's own internal width.</param>
    ''' <param name="Height">The desired Height of the texture to be loaded. With the value of 0 kept the textyre retains it's own internal Height.</param>
    ''' <param name="TransparentColor">The Color used for transparency. setting this to Color.Empty will not carry out any color-key transparency processing.
    ''' Setting this to Color.Transparent carries out default transparency processing. </param>
    ''' <param name="Usage">Sets the Iternal uage of the Texture Resource.</param>
    ''' <param name="Pool">Sets the Iternal memory Pool of the Texture Resource.</param>
    ''' <param name="Format">Sets the Iternal Format of the Texture Resource
    ''' defaults to the textures' original format.</param>
    ''' <param name="Filter">Specifies how on load time color-key transparency
    ''' processing will be done. Make sure this is used when I.E. color.transparent is passed</param>
    ''' <returns>A New texture resource.</returns>
    Public Shared Function CreateNewTexture(ByVal FilePath As String, Optional ByVal Width As Integer = 0, Optional ByVal Height As Integer = 0, Optional ByVal TransparentColor As Integer = 0, Optional ByVal Usage As Direct3D.Usage = 0, Optional ByVal Pool As Direct3D.Pool = Direct3D.Pool.Managed, Optional ByVal Format As Direct3D.Format = Direct3D.Format.Unknown, Optional ByVal Filter As Direct3D.Filter = Direct3D.Filter.Linear, Optional ByVal ResourceName As String = "Unknamed") As Texture
        If StrongInternals.CoreReference Is Nothing Then
            Throw New NimbusNotInitialized("Could not create texture, No valid Nimbus Core was found.")
        Else
            Return ResourceManager.CreateTexture(FilePath, Width, Height, TransparentColor, Usage, Pool, Format, Filter, ResourceName)
        End If
    End Function

    ''' <summary>
    ''' Creates a New Texture Resource From an Existing Direct3D.Texture Object
    ''' </summary>
    ''' <param name="Texture">The Direct3D.Texture Object containing the Side
    ''' Settings and data.</param>
    ''' <returns>A New Texture Object</returns>
    Public Shared Function FromDirect3DTexture(ByVal Texture As Direct3D.Texture, Optional ByVal ResourceName As String = "Unknamed") As Texture
        If StrongInternals.CoreReference Is Nothing Then
            Throw New NimbusNotInitialized("Could not create texture, No valid Nimbus Core was found.")
        End If
        Dim Tex As Texture
        Tex = ResourceManager.CreateTexture()
        ' The D3DTexture setter already saves backUp, reads Description and sets Created1. A
        ' Nothing Texture passes the setter quietly and then fails on GetLevelDescription
        ' below.
        Tex.D3DTexture = Texture
        Dim Desc As Direct3D.SurfaceDescription = Texture.GetLevelDescription(0)
        Tex.Created1 = True
        Tex.FormatCopy = Desc.Format
        Tex.FilePathCopy = ""
        Tex.HeightCopy = Desc.Height
        Tex.WidthCopy = Desc.Width
        Tex.PoolCopy = Desc.Pool
        Tex.UsageCopy = Desc.Usage
        ' MipLevelsCopy takes the real level count so a later create builds a chain of the
        ' same length.
        Tex.MipLevelsCopy = CType(Texture, Direct3D.BaseTexture).LevelCount
        Tex.Description = Desc
        ' Registered with an empty name. The transparency check follows so the flag reflects
        ' the wrapped data.
        StrongInternals.CoreReference.ResourceManager.RegisterTexture(CType(Tex, ITextureResource), "")

        ' peform transparency check
        SetTransparencyProperty(Tex)

        Return Tex

    End Function

    ''' <summary>
    ''' Creates an Initialized, but empty texture resource. This
    ''' function is designed for render to texture I.E. Shadow Mapping, or to
    ''' vary texture objects during runtime.
    ''' </summary>
    ''' <param name="Format">The Format of the texture resource.</param>
    ''' <param name="Width">The Width of the texture resource.</param>
    ''' <param name="Height">The Height of the texture resource.</param>
    ''' <param name="Lod">The MipLevel of the texture.</param>
    ''' <param name="Usage">The Usage of the Texture Resource.</param>
    ''' <param name="pool">The pool the Texture resource will be created in.</param>
    ''' <param name="ResourceName">The name of the texture resource. </param>
    Public Shared Function InitializeEmptyTexture(ByVal Format As Direct3D.Format, ByVal Width As Integer, ByVal Height As Integer, Optional ByVal Lod As Integer = 1, Optional ByVal Usage As Direct3D.Usage = Direct3D.Usage.None, Optional ByVal pool As Direct3D.Pool = Direct3D.Pool.Managed, Optional ByVal ResourceName As String = "Unknamed") As Texture
        If StrongInternals.CoreReference Is Nothing Then
            Throw New NimbusNotInitialized("Could not create texture, No valid Nimbus Core was found.")
        Else
            ' create the texture object
            Dim Texture As Texture
            ' The ResourceManager creates the device texture from the arguments. The copy
            ' fields below are then set to RenderTarget usage and the Default pool whatever
            ' Usage and pool were passed. Reload takes usage and pool from Description, not
            ' from these copies.
            Texture = StrongInternals.CoreReference.ResourceManager.InitializeEmptyTexture(Format, Width, Height, Lod, Usage, pool, ResourceName)
            Texture.Created1 = True
            Texture.FilterCopy = Direct3D.Filter.None
            Texture.TransparentColorCopy = 0
            Texture.UsageCopy = Direct3D.Usage.RenderTarget
            Texture.WidthCopy = Width
            Texture.HeightCopy = Height
            Texture.PoolCopy = Direct3D.Pool.Default
            Texture.FormatCopy = Format

            Return Texture
        End If
    End Function

    ''' <summary>
    ''' Creates a new Texture initializing it with the data in the passed
    ''' array according to its type. In most cases this array should be 
    ''' one or two dimensional.
    ''' </summary>
    ''' <param name="Data">An Array containing the initialized data.</param>
    ''' <param name="Format">A Direct3D.Format indicating what the textures 
    ''' format will represent and be converted to.</param>
    ''' <param name="Width">The width of the texture.</param>
    ''' <param name="Height">The Height of the texture.</param>
    ''' <param name="ResourceName">The name of the resource for tracking
    ''' purposes.</param>
    Public Shared Function InitializeTexture(ByVal Data As Array, ByVal Format As Direct3D.Format, ByVal Width As Integer, ByVal Height As Integer, Optional ByVal ResourceName As String = "Unknown") As Texture
        If StrongInternals.CoreReference Is Nothing Then
            Throw New NimbusNotInitialized("Could not create texture, No valid Nimbus Core was found.")
        End If

        Dim Texture As Texture

        Texture = ResourceManager.InitializeTexture(Data, Format, Width, Height, ResourceName)

        ' The transparency scan needs only Texture1, so it can run before Created1 is set.
        SetTransparencyProperty(Texture)
        Texture.Created1 = True

        Return Texture
    End Function

    ''' <summary>
    ''' Creates this Texture Resource from a Valid File Format 
    ''' (BMP,DDS,JPG,PNG,DIB). If the system is not supported a exception is 
    ''' flagged.
    ''' </summary>
    Public Sub Create() Implements IResource.Create
        If NewHelper() Then
            ' create the texture
            Try
                ' Only Nothing is caught here. An empty path falls through to File.Exists,
                ' which returns False, so it ends in the not-found TextureException.
                If FilePathCopy Is Nothing Then
                    Throw (New TextureException("File path is not a valid path."))
                Else
                    If IO.File.Exists(FilePathCopy) Then
                        ' A WidthCopy or HeightCopy of zero lets D3DX take the size from the
                        ' file, and a MipLevelsCopy of zero builds a full mip chain.
                        ' FilterCopy is both the image and the mip filter, and
                        ' TransparentColorCopy is the colour key, where zero disables keying.
                        Texture1 = TextureLoader.FromFile(StrongInternals.CoreReference.Direct3DDevice, FilePathCopy, WidthCopy, HeightCopy, _
                                                        MipLevelsCopy, UsageCopy, FormatCopy, PoolCopy, FilterCopy, FilterCopy, _
                                                        TransparentColorCopy)
                        ' The copies are read back from level 0 because the device can create
                        ' a size or format other than the one requested. Later creates and the
                        ' properties then match what really exists.
                        Dim Desc As Direct3D.SurfaceDescription = Texture1.GetLevelDescription(0)
                        FormatCopy = Desc.Format
                        HeightCopy = Desc.Height
                        WidthCopy = Desc.Width
                        PoolCopy = Desc.Pool
                    Else
                        Throw (New TextureException("Texture Create Exception: File ''" & FilePathCopy & "''  was not found."))
                    End If
                End If
            Catch ex As NotFoundException
                ' Each Catch maps one D3DX or argument error to a TextureException message and
                ' does not keep the original as InnerException. Exception types not listed
                ' pass through unchanged.
                Throw (New TextureException("Texture Create Exception: File " & FilePathCopy & "  was not found."))
            Catch ex As ConflictingTexturePaletteException
                Throw (New TextureException("Texture Create Exception: Conflicting Texture Palette"))
            Catch ex As ConflictingTextureFilterException
                Throw (New TextureException("Texture Create Exception: Conflicting Texture Filter"))
            Catch ex As OutOfVideoMemoryException
                Throw (New TextureException("Texture Create Exception: This Computer is Out of Video Memory"))
            Catch ex As WrongTextureFormatException
                Throw (New TextureException("Texture Create Exception: File Format not Supported"))
            Catch ex As UnsupportedTextureFilterException
                Throw (New TextureException("Texture Create Exception: Texture Filter not Supported"))
            Catch ex As GraphicsException
                Throw (New TextureException("Texture Create Exception: Unknown Exception"))
            Catch ex As ArgumentException
                Throw (New TextureException("Texture Create Exception: Unknown Exception"))
            End Try
            ' success check
            If Texture1 Is Nothing Then
                Created1 = False
            Else
                Created1 = True
            End If

            ' get the surface description
            Description = Texture1.GetLevelDescription(0)
            ' set the name value if it hasen't already been set
            If Name Is Nothing Then
                ' A name already set is kept. Otherwise the file name without its extension is
                ' used, e.g. "C:\tex\grass.dds" gives "grass".
                If [FileName] Is Nothing Then
                    Name = System.IO.Path.GetFileNameWithoutExtension(FileName)
                ElseIf FileName <> "" Then
                    Name = System.IO.Path.GetFileNameWithoutExtension(FileName)
                End If
            End If
            If Name = "" AndAlso Not FileName = "" Then
                Name = System.IO.Path.GetFileNameWithoutExtension(FileName)
            End If
            ' Registration uses the name worked out above, so it has to come after the naming
            ' steps.
            StrongInternals.CoreReference.ResourceManager1.RegisterTexture(Me, Name)
            If Not backUp Is Nothing Then
                backUp.Close()
                backUp.Dispose()
                backUp = Nothing
            End If
            ' The snapshot is taken after loading so that Reload restores exactly what came
            ' from the file.
            backUp = Direct3D.TextureLoader.SaveToStream(Direct3D.ImageFileFormat.Dds, Texture1)
            ' The transparency scan runs last because it reads level 0 of the texture just
            ' created.
            SetTransparencyProperty(Me)
        Else
            Created1 = False
        End If

    End Sub

    ''' <summary>
    ''' Sets the Data for this texture using an Integer(,) Array.
    ''' </summary>
    ''' <returns>True if the Set Data Operation was Successful False other wise.</returns>
    Public Function SetData(ByVal Data(,) As Integer) As Boolean
        ' Writes through an A8R8G8B8 managed copy, so Data is always read as 32-bit ARGB
        ' pixels whatever the device format. The result is converted back into level 0 with a
        ' linear filter. Returns False only when there is no texture.
        Dim ReturnData(,) As Integer = Nothing
        If Not Texture1 Is Nothing Then
            ' see if the texture can be written directly to or needs some manipulation
            Dim desc As Direct3D.SurfaceDescription = Texture1.GetLevelDescription(0)

            ' create our Temporary texture
            Dim Temptexture As New Direct3D.Texture(StrongInternals.CoreReference.DeviceVar, desc.Width, desc.Height, 1, 0, Direct3D.Format.A8R8G8B8, Direct3D.Pool.Managed)

            ' copy the textures surface data from the device texture to the temp texture
            SurfaceLoader.FromSurface(Temptexture.GetSurfaceLevel(0), Texture1.GetSurfaceLevel(0), Direct3D.Filter.Linear, 0)
            ' The lock gives an array sized Width by Height and filled with the current
            ' pixels, so any pixel Data does not cover keeps its colour.
            ReturnData = Temptexture.LockRectangle(GetType(Integer), 0, Direct3D.LockFlags.None, desc.Width, desc.Height)

            ' set the new data 
            Dim x As Integer
            Dim y As Integer
            ' Data is copied only when its element count is at most Width×Height. A larger
            ' array is ignored, yet the texture is still written back and backUp refreshed.
            ' Each dimension of Data must also fit the locked array. For a 256×256 texture a
            ' 128×128 array fills one corner, while a 512×64 array passes the count test and
            ' throws on the first index past 255.
            If Data.Length = desc.Width * desc.Height Then
                For x = 0 To Data.GetLength(0) - 1
                    For y = 0 To Data.GetLength(1) - 1
                        ReturnData(x, y) = Data(x, y)
                    Next y
                Next x
            ElseIf Data.Length < desc.Width * desc.Height Then
                For x = 0 To Data.GetLength(0) - 1
                    For y = 0 To Data.GetLength(1) - 1
                        ReturnData(x, y) = Data(x, y)
                    Next y
                Next x
            End If
            Temptexture.UnlockRectangle(0)

            ' copy the temp textures surface data back to the device textures surface. 
            SurfaceLoader.FromSurface(Texture1.GetSurfaceLevel(0), _
                                        Temptexture.GetSurfaceLevel(0), Direct3D.Filter.Linear, 0)

            ' dispose of the temp texture no longer needed.
            Temptexture.Dispose()
            Temptexture = Nothing

            ' reload the Backup Stream
            If Not backUp Is Nothing Then
                backUp.Close()
                backUp.Dispose()
                backUp = Nothing
            End If
            ' The snapshot is refreshed so a later Reload restores the new pixels, not the old
            ' ones.
            backUp = Direct3D.TextureLoader.SaveToStream(Direct3D.ImageFileFormat.Dds, Texture1)
            SetTransparencyProperty(Me)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sets the Data for this texture using an Array laid out in the given Format.
    ''' </summary>
    Public Sub SetData(ByVal Data As Array, ByVal Format As Direct3D.Format)
        ' Nothing happens when there is no texture. Data is written as one raw block from the
        ' start of the locked surface, so it must already use Format's byte layout and the
        ' surface's row pitch.
        If Not Texture1 Is Nothing Then
            ' get the textures direct3d surface description
            Dim Desc As Direct3D.SurfaceDescription = Texture1.GetLevelDescription(0)
            ' When Format differs, Data is staged in a system-memory surface of that format
            ' and D3DX converts it into level 0 using FilterCopy. Only level 0 is rewritten;
            ' lower mip levels are not touched here.
            If Not Format = Desc.Format Then
                ' if the source format is different then the host format.
                ' then we need to convert the color data.
                Dim graphStream As Microsoft.DirectX.GraphicsStream

                Dim tempSurface As Direct3D.Surface
                ' The staging surface has the texture's size, so Data must hold Width×Height
                ' pixels of Format; e.g. 64×64 in R5G6B5 is 8192 bytes.
                tempSurface = StrongInternals.CoreReference.Direct3DDevice.CreateOffscreenPlainSurface(Desc.Width, Desc.Height, Format, Direct3D.Pool.SystemMemory)

                graphStream = tempSurface.LockRectangle(Direct3D.LockFlags.None)
                graphStream.Write(Data)
                tempSurface.UnlockRectangle()

                SurfaceLoader.FromSurface(Texture1.GetSurfaceLevel(0), _
                                          New System.Drawing.Rectangle(0, 0, Desc.Width, Desc.Height), _
                                          tempSurface, _
                                          New System.Drawing.Rectangle(0, 0, Desc.Width, Desc.Height), _
                                          FilterCopy, 0)
                tempSurface.Dispose()

                If Not backUp Is Nothing Then
                    backUp.Close()
                    backUp.Dispose()
                    backUp = Nothing
                End If
                backUp = Direct3D.TextureLoader.SaveToStream(Direct3D.ImageFileFormat.Dds, Texture1)
                Created1 = True

            Else
                ' this is not what we want to use under production conditions.
                Dim SurfStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.None)
                ' The direct path locks level 0 itself, so Texture1 must be lockable, which a
                ' non-dynamic Default-pool texture is not.
                SurfStream.Write(Data)
                Texture1.UnlockRectangle(0)
                If Not backUp Is Nothing Then
                    backUp.Close()
                    backUp.Dispose()
                    backUp = Nothing
                End If
                backUp = Direct3D.TextureLoader.SaveToStream(Direct3D.ImageFileFormat.Dds, Texture1)
                Created1 = True
            End If
            ' get the new surface desc
            Description = Texture1.GetLevelDescription(0)
            ' The transparency scan comes after Description and backUp are updated, so it sees
            ' the new data.
            SetTransparencyProperty(Me)
        End If
    End Sub

    ''' <summary>
    ''' Gets the Direct3D.Surface (Surface of Direct3D.Texture) at Level
    ''' </summary>
    ''' <param name="Level">The Surface level to return</param>
    ''' <returns>Direct3D.Surface at Level</returns>
    Public Function GetSurfaceLavel(ByVal Level As Integer) As Direct3D.Surface
        If Not Texture1 Is Nothing Then
            Return Texture1.GetSurfaceLevel(Level)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Retrieves this textures data in the form of an Array
    ''' </summary>
    Public Sub GetData(ByRef Data As Array, ByRef ReturnType As TypeCode, ByRef DataFormat As Direct3D.Format)
        ' create and empty description variable 
        ' so we can retrieve our texture properties.
        Dim description As Direct3D.SurfaceDescription = Texture1.GetLevelDescription(0)
        ' Texture1 must not be Nothing, since it is used before the Try. Only an
        ' AccessViolationException is caught and shown in a message box; other errors
        ' propagate. A format not listed leaves Data, ReturnType and DataFormat as they were.
        Try
            Select Case description.Format
                Case Direct3D.Format.R8G8B8
                    ' set the Format to Bytestream based since this is the native way to represent 8bit/3 Channel + Color data
                    DataFormat = Direct3D.Format.R8G8B8
                    ' set the Return Type to Bytestream Based
                    ReturnType = System.TypeCode.Byte
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    ' Three bytes per pixel, read with no row padding: 64×64 gives 12288
                    ' bytes.
                    Dim tempData(description.Height * description.Width * 3 - 1) As Byte
                    ' read the graphStream directly to the byte array
                    textureStream.Read(tempData, 0, description.Height * description.Width * 3)
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.A8R8G8B8
                    ' set the format to Bytestream based since this is the native way to represent 8bit/4 Channel + Color data 
                    DataFormat = description.Format
                    ' set the Return Type to the One Most Fitting to the Format
                    ReturnType = System.TypeCode.Byte
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    ' Four bytes per pixel: 64×64 gives 16384 bytes.
                    Dim tempData(description.Height * description.Width * 4 - 1) As Byte
                    ' read the graphStream directly to the byte array
                    textureStream.Read(tempData, 0, description.Height * description.Width * 4)
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.X8R8G8B8
                    ' set the format to Bytestream based since this is the native way to represent 8bit/4 Channel + Color data 
                    DataFormat = description.Format
                    ' set the Return Type to the One Most Fitting to the Format
                    ReturnType = System.TypeCode.Byte
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    Dim tempData(description.Height * description.Width * 4 - 1) As Byte
                    ' read the graphStream directly to the byte array
                    textureStream.Read(tempData, 0, description.Height * description.Width * 4)
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.X8B8G8R8
                    ' set the format to Bytestream based since this is the native way to represent 8bit/4 Channel + Color data 
                    DataFormat = description.Format
                    ' set the Return Type to the One Most Fitting to the Format
                    ReturnType = System.TypeCode.Byte
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    Dim tempData(description.Height * description.Width * 4 - 1) As Byte
                    ' read the graphStream directly to the byte array
                    textureStream.Read(tempData, 0, description.Height * description.Width * 4)
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.R5G6B5
                    ' set the format to Bytestream based since this is the native way to represent 5/6/5bit Color data
                    DataFormat = description.Format
                    ' set the Return Type to the One Most Fitting to the Format
                    ReturnType = System.TypeCode.Int16
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    ' One Int16 per pixel, Width×Height values: 64×64 gives 4096.
                    Dim tempData(description.Height * description.Width - 1) As Int16
                    ' read the graphStream directly to the byte array
                    tempData = textureStream.Read(GetType(Int16), New Integer() {description.Height * description.Width})
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.X1R5G5B5
                    ' set the format to Bytestream based since this is the native way to represent at least X5/5/5bit Color data
                    DataFormat = description.Format
                    ' set the Return Type to the One Most Fitting to the Format
                    ReturnType = System.TypeCode.Int16
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    Dim tempData(description.Height * description.Width - 1) As Int16
                    ' read the graphStream directly to the byte array
                    tempData = textureStream.Read(GetType(Int16), New Integer() {description.Height * description.Width})
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.A1R5G5B5
                    ' set the format to Bytestream based since this is the native way to represent at least X5/5/5bit Color data
                    DataFormat = description.Format
                    ' set the Return Type to the One Most Fitting to the Format
                    ReturnType = System.TypeCode.Int16
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    Dim tempData(description.Height * description.Width - 1) As Int16
                    ' read the graphStream directly to the byte array
                    tempData = textureStream.Read(GetType(Int16), New Integer() {description.Height * description.Width})
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.A8R3G3B2
                    ' set the format to a 16 bit stream based since this is the native way to represent 16bit Color data
                    DataFormat = description.Format
                    ' set the Return Type to the One Most Fitting to the Format
                    ReturnType = System.TypeCode.Int16
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    Dim tempData(description.Height * description.Width - 1) As Int16
                    ' read the graphStream directly to the byte array
                    tempData = textureStream.Read(GetType(Int16), New Integer() {description.Height * description.Width})
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.X4R4G4B4
                    ' set the format to a 16 bit stream based since this is the native way to represent 16bit Color data
                    DataFormat = description.Format
                    ' set the Return Type to the One Most Fitting to the Format
                    ReturnType = System.TypeCode.Int16
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    Dim tempData(description.Height * description.Width - 1) As Int16
                    ' read the graphStream directly to the byte array
                    tempData = textureStream.Read(GetType(Int16), New Integer() {description.Height * description.Width})
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.A2B10G10R10
                    DataFormat = description.Format
                    ' set the Return Type to the One Most Fitting to the Format
                    ReturnType = System.TypeCode.Byte
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    Dim tempData(description.Height * description.Width * 4 - 1) As Byte
                    ' read the graphStream directly to the byte array
                    tempData = textureStream.Read(GetType(Byte), New Integer() {description.Height * description.Width * 4})
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.V8U8
                    DataFormat = description.Format
                    ' set the Return Type to the One Most Fitting to the Format
                    ReturnType = System.TypeCode.Int16
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    Dim tempData(description.Height * description.Width - 1) As Int16
                    ' read the graphStream directly to the byte array
                    tempData = textureStream.Read(GetType(Int16), New Integer() {description.Height * description.Width})
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.Q8W8V8U8
                    DataFormat = description.Format
                    ' set the Return Type to the One Most Fitting to the Format
                    ReturnType = System.TypeCode.Int32
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    ' One Int32 per pixel: 64×64 gives 4096 values.
                    Dim tempData(description.Height * description.Width - 1) As Int32
                    ' read the graphStream directly to the byte array
                    tempData = textureStream.Read(GetType(Int32), New Integer() {description.Height * description.Width})
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.CxV8U8
                    DataFormat = description.Format
                    ' set the Return Type to the One Most Fitting to the Format
                    ReturnType = System.TypeCode.Int16
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    Dim tempData(description.Height * description.Width - 1) As Int16
                    ' read the graphStream directly to the byte array
                    tempData = textureStream.Read(GetType(Int16), New Integer() {description.Height * description.Width})
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.Dxt1
                    DataFormat = description.Format
                    ' set the Return Type to Bytestream Based
                    ReturnType = System.TypeCode.Byte
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    ' DXT1 stores 8 bytes per 4×4 block, so 256×256 reads 64×64×8 = 32768
                    ' bytes into a buffer of Width×Height×4 bytes. Callers must use the block
                    ' count, not Data.Length, to know how many bytes are valid. Integer
                    ' division drops partial blocks, so a side under 4 reads nothing.
                    Dim tempData(description.Height * description.Width * 4 - 1) As Byte
                    ' read the graphStream directly to the byte array
                    textureStream.Read(tempData, 0, ((description.Height \ 4) * (description.Width \ 4) * 8))
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.Dxt2
                    DataFormat = description.Format
                    ' set the Return Type to Bytestream Based
                    ReturnType = System.TypeCode.Byte
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    ' DXT2 to DXT4 use 16 bytes per 4×4 block: 256×256 reads 65536 bytes into
                    ' a larger buffer.
                    Dim tempData(description.Height * description.Width * 4 - 1) As Byte
                    ' read the graphStream directly to the byte array
                    textureStream.Read(tempData, 0, ((description.Height \ 4) * (description.Width \ 4) * 16))
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.Dxt3
                    DataFormat = description.Format
                    ' set the Return Type to Bytestream Based
                    ReturnType = System.TypeCode.Byte
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    Dim tempData(description.Height * description.Width * 4 - 1) As Byte
                    ' read the graphStream directly to the byte array
                    textureStream.Read(tempData, 0, ((description.Height \ 4) * (description.Width \ 4) * 16))
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.Dxt4
                    DataFormat = description.Format
                    ' set the Return Type to Bytestream Based
                    ReturnType = System.TypeCode.Byte
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    Dim tempData(description.Height * description.Width * 4 - 1) As Byte
                    ' read the graphStream directly to the byte array
                    textureStream.Read(tempData, 0, ((description.Height \ 4) * (description.Width \ 4) * 16))
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
                Case Direct3D.Format.Dxt5
                    DataFormat = description.Format
                    ' set the Return Type to Bytestream Based
                    ReturnType = System.TypeCode.Byte
                    ' get the textures graphstream
                    Dim textureStream As Microsoft.DirectX.GraphicsStream = Texture1.LockRectangle(0, Direct3D.LockFlags.ReadOnly)
                    ' create a byte array
                    Data = Nothing
                    ' Here the buffer is sized to the block data exactly, so Data.Length
                    ' equals the bytes read.
                    Dim tempData((description.Height \ 4) * (description.Width \ 4) * 16 - 1) As Byte
                    ' read the graphStream directly to the byte array
                    textureStream.Read(tempData, 0, ((description.Height \ 4) * (description.Width \ 4) * 16))
                    ' return the data read from the texture
                    Data = tempData
                    Texture1.UnlockRectangle(0)
            End Select
        Catch Err As AccessViolationException
            MsgBox(Err.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Gets the texture resource's color data in the form of an Integer() Array
    ''' </summary>
    ''' <param name="Array">Integer() Array to fill with the texture data.</param>
    Public Sub GetData(ByRef Array() As Integer)
        ' Array is left untouched when there is no texture. Each Integer is one A8R8G8B8
        ' pixel, because the data is read through a 32-bit ARGB copy. The array has
        ' Width×Height elements, e.g. 4096 for 64×64.
        If Not Texture1 Is Nothing Then
            ' if the source and target formats are the same then
            ' we want to simply do a direct read and write to the array

            ' get the textures direct3d surface description
            Dim Desc As Direct3D.SurfaceDescription = Texture1.GetLevelDescription(0)

            ' create a temporary lockable shadow copy of the texture
            Dim TempTexture As New Direct3D.Texture(StrongInternals.CoreReference.DeviceVar, Desc.Width, Desc.Height, 1, 0, Direct3D.Format.A8R8G8B8, Direct3D.Pool.Managed)
            ' Level 0 is copied into a lockable managed copy, converting the device format to
            ' A8R8G8B8 on the way.
            SurfaceLoader.FromSurface(TempTexture.GetSurfaceLevel(0), Texture1.GetSurfaceLevel(0), Direct3D.Filter.Linear, 0)
            Array = TempTexture.LockRectangle(GetType(Integer), 0, Direct3D.LockFlags.ReadOnly, New Integer() {Desc.Width * Desc.Height})
            TempTexture.UnlockRectangle(0)
            TempTexture.Dispose()
            TempTexture = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Gets the texture resource's color data in the form of an Integer(,) Array
    ''' </summary>
    Public Function GetData() As Integer(,)
        ' Returns Nothing when there is no texture. Otherwise it returns A8R8G8B8 pixels in an
        ' array whose first dimension has Width entries and second Height.
        Dim TempArray(,) As Integer = Nothing
        If Not Texture1 Is Nothing Then
            ' if the source and target formats are the same then
            ' we want to simply do a direct read and write to the array

            ' get the textures direct3d surface description
            Dim Desc As Direct3D.SurfaceDescription = Texture1.GetLevelDescription(0)

            ' create a temporary lockable shadow copy of the texture
            Dim TempTexture As New Direct3D.Texture(StrongInternals.CoreReference.DeviceVar, Desc.Width, Desc.Height, 1, 0, Direct3D.Format.A8R8G8B8, Direct3D.Pool.Managed)
            SurfaceLoader.FromSurface(TempTexture.GetSurfaceLevel(0), Texture1.GetSurfaceLevel(0), Direct3D.Filter.Linear, 0)
            TempArray = TempTexture.LockRectangle(GetType(Integer), 0, Direct3D.LockFlags.ReadOnly, New Integer() {Desc.Width, Desc.Height})
            TempTexture.UnlockRectangle(0)
            TempTexture.Dispose()
            TempTexture = Nothing
        End If

        Return TempArray
    End Function


    ''' <summary>
    ''' Re-Formats this texture to a different format and re-creates and writes it's surface data directly to the Video Hardware. Call this only
    ''' when the device is valid to render.
    ''' </summary>
    Public Sub ReFormat(ByVal NewFormat As Direct3D.Format)
        ' reformats this texture with another format


        Dim usage1 As Integer = Description.Usage And Direct3D.Usage.AutoGenerateMipMap
        ' Texture1 must exist, since it is read before any check. ReturnFormat holds the mip
        ' level count for the new texture: 0, a full chain, when the old one had more than one
        ' level, else 1.
        Dim ReturnFormat As Integer = Texture1.LevelCount
        ' Not binds after the comparison, so this reads: flag already set and more than one
        ' level.
        If Not usage1 = 0 And Texture1.LevelCount > 1 Then
            Description.Usage = Description.Usage Or Direct3D.Usage.AutoGenerateMipMap
        ElseIf usage1 = 0 And Texture1.LevelCount > 1 Then
            ' The flag is ORed in, so other usage flags such as Dynamic or
            ' RenderTarget are kept on the new texture.
            Description.Usage = Description.Usage Or Direct3D.Usage.AutoGenerateMipMap
        End If
        If ReturnFormat > 1 Then
            ReturnFormat = 0
        Else
            ReturnFormat = 1
        End If

        ' create the new texture
        Dim NewTexture As New Direct3D.Texture(StrongInternals.CoreReference.DeviceVar, Description.Width, Description.Height, ReturnFormat, Description.Usage, NewFormat, Description.Pool)

        ' copy and translate the surface data
        SurfaceLoader.FromSurface(NewTexture.GetSurfaceLevel(0), Texture1.GetSurfaceLevel(0), _
                                  New System.Drawing.Rectangle(0, 0, Description.Width, Description.Height), Direct3D.Filter.None, 0)

        ' clean up if needed
        usage1 = Description.Usage And Direct3D.Usage.AutoGenerateMipMap
        ' Only level 0 was copied, so the lower levels are regenerated with an anisotropic
        ' filter. A failure is swallowed and leaves those levels as created.
        If usage1 <> 0 Then
            Try
                NewTexture.AutoGenerateFilterType = Direct3D.TextureFilter.Anisotropic
                NewTexture.GenerateMipSubLevels()
            Catch ex As Exception
            End Try
        End If

        ' The old texture is disposed only after its level 0 has been copied out.
        Texture1.Dispose()
        Texture1 = Nothing
        Texture1 = NewTexture

        ' reload the texture description
        Description = Texture1.GetLevelDescription(0)

        If Not backUp Is Nothing Then
            backUp.Close()
            backUp.Dispose()
            backUp = Nothing
        End If
        ' The transparency scan and the snapshot both read the new texture, so they must
        ' follow the swap.
        SetTransparencyProperty(Me)
        backUp = Direct3D.TextureLoader.SaveToStream(Direct3D.ImageFileFormat.Dds, Texture1)
    End Sub

    ''' <summary>
    ''' Re-Filters the texture data. This may not work on all formats in all systems due to hardware bugs.
    ''' </summary>
    Public Sub FilterTexture(ByVal filter As Microsoft.DirectX.Direct3D.Filter)
        ' create a new texture of the same size and format and set it's surface data
        ' get the destination surface from texture 1 and the source surface level from
        ' our new texture surface level then finall copy texture 2's surface contents to texture 1's
        ' surface level

        ' get the textures direct3d surface description
        Dim desc As Direct3D.SurfaceDescription = Texture1.GetLevelDescription(0)

        ' get a reference to the destination surface that will be overwtitten with the filtered surface
        Dim destSurface As Direct3D.Surface = Texture1.GetSurfaceLevel(0)
        ' get a reference to the source surface that is the unfiltered texture
        Dim sourceSurface As Direct3D.Surface = Texture1.GetSurfaceLevel(0)

        ' copy and translate the source surface data
        SurfaceLoader.FromSurface(destSurface, sourceSurface, New System.Drawing.Rectangle(0, 0, desc.Width, desc.Height), filter, 0)
        ' Source and destination are the same level 0 surface, so the filter runs in place at
        ' the same size. FilterCopy is stored for Reload; Description and backUp are left as
        ' they were.
        FilterCopy = filter

        ' update the surface desc
        desc = Texture1.GetLevelDescription(0)

    End Sub

    ''' <summary>
    ''' Saves the texture in a Common Format
    ''' </summary>
    ''' <param name="ImageFileFormat">The format to save the file in.</param>
    ''' <param name="Compressed">Specifies whether this texture should be compressed in with <b>DXT5</b> Encoding.</param>
    ''' <param name="SurfaceLevel">Specifies whether a specific surface level
    ''' should be saved. Defaults to the biggest most detailed surface.</param>
    Public Overloads Sub Save(ByVal FilePath As String, ByVal ImageFileFormat As Direct3D.ImageFileFormat, _
                              Optional ByVal Compressed As Boolean = False, Optional ByVal SurfaceLevel As Integer = -1)

        ' variable declarations
        Dim FileExtension As String
        ' C_Texture takes the Width and Height properties, which is Description's size.
        ' Description must match Texture1 for the per-level copies to fit.
        Dim C_Texture As Direct3D.Texture
        Dim LevelDesc As Direct3D.SurfaceDescription

        ' check to make sure there is actually a texture to save.
        Try


            ' Nothing is written when there is no texture. Every exception in this method is
            ' caught and shown in a message box, so a failed save never reaches the caller as
            ' an exception.
            If Not Texture1 Is Nothing Then

                ' this used only if a specific Surface level is not specified. 
                ' if the surfacelevel is specified only the dependent stuff is 
                ' carried out.

                If SurfaceLevel < 0 Then

                    ' A SurfaceLevel below zero saves the whole mip chain. Compressed output
                    ' always gets a .dds extension, e.g. "out\wall.png" becomes
                    ' "out\wall.dds".
                    If Compressed = True Then
                        ' BEGIN DXT CODE
                        FileExtension = Path.GetExtension(FilePath)
                        ' set the right extension if it's not correct
                        If FileExtension.ToLower <> ".dds" Then FilePath = Path.ChangeExtension(FilePath, ".dds")

                        ' Create the empty Compress destination texture
                        C_Texture = New Direct3D.Texture(StrongInternals.CoreReference.Direct3DDevice, Width, Height, Texture1.LevelCount, _
                                                              Direct3D.Usage.None, Direct3D.Format.Dxt5, Direct3D.Pool.SystemMemory)
                        Dim j As Integer

                        For j = 0 To Texture1.LevelCount - 1
                            LevelDesc = Texture1.GetLevelDescription(j)
                            ' Each level is copied with its own size so every mip level is
                            ' kept in the saved file.
                            SurfaceLoader.FromSurface(C_Texture.GetSurfaceLevel(j), Texture1.GetSurfaceLevel(j), _
                                                      New System.Drawing.Rectangle(0, 0, LevelDesc.Width, LevelDesc.Height), Direct3D.Filter.None, 0)
                        Next
                        ' save the bytestream to the file
                        TextureLoader.Save(FilePath, Direct3D.ImageFileFormat.Dds, C_Texture)
                        C_Texture.Dispose()
                        C_Texture = Nothing
                        ' END DXT CODE

                    Else
                        ' verify the file format extension
                        Try

                            FileExtension = Path.GetExtension(FilePath)
                            ' The extension is compared without regard to case. On a mismatch
                            ' the enum name is added as written, e.g. "shot.jpeg" saved as Jpg
                            ' becomes "shot.Jpg".
                            If FileExtension.ToLower <> "." & ImageFileFormat.ToString.ToLower Then
                                FilePath = Path.GetDirectoryName(FilePath) & "\" & Path.GetFileNameWithoutExtension(FilePath) & "." & ImageFileFormat.ToString()
                            End If
                        Catch ex As IO.IOException
                        End Try
                        ' save as uncompressed texture
                        C_Texture = New Direct3D.Texture(StrongInternals.CoreReference.Direct3DDevice, Width, Height, _
                                                              Texture1.LevelCount, Direct3D.Usage.None, Format, Direct3D.Pool.SystemMemory)

                        Dim x As Integer
                        For x = 0 To Texture1.LevelCount - 1
                            LevelDesc = Texture1.GetLevelDescription(x)
                            SurfaceLoader.FromSurface(C_Texture.GetSurfaceLevel(x), Texture1.GetSurfaceLevel(x), _
                                                      New System.Drawing.Rectangle(0, 0, LevelDesc.Width, LevelDesc.Height), Direct3D.Filter.None, 0)
                        Next
                        ' The uncompressed copy keeps the current Format; D3DX converts to the
                        ' file type only while writing.
                        TextureLoader.Save(FilePath, ImageFileFormat, C_Texture)
                        C_Texture.Dispose()
                        C_Texture = Nothing
                    End If
                Else

                    ' verify the file format extension
                    Try
                        FileExtension = Path.GetExtension(FilePath)
                        If FileExtension.ToLower <> "." & ImageFileFormat.ToString.ToLower Then
                            FilePath = Path.ChangeExtension(FilePath, "." & ImageFileFormat.ToString())
                        End If
                    Catch ex As IO.IOException
                    End Try
                    ' Saves a single surface; SurfaceLevel must be below Texture1.LevelCount.
                    SurfaceLoader.Save(FilePath, ImageFileFormat, Texture1.GetSurfaceLevel(SurfaceLevel))
                End If

            End If

        Catch Err As Exception
            MsgBox(Err.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the Texture in a DDS format.
    ''' </summary>
    Public Overloads Sub Save(ByVal File As String) Implements ITextureResource.Save
        ' save the whole texture as a dds file
        TextureLoader.Save(File, Direct3D.ImageFileFormat.Dds, Texture1)
    End Sub

    ''' <summary>
    ''' A FormatCopy of zero is taken to mean Create has not run yet, and creation goes ahead
    ''' without checking the core. Any other value needs a created core and throws
    ''' NimbusNotInitialized otherwise, so the function never returns False.
    ''' </summary>
    Private Function NewHelper() As Boolean
        ' this function will dtermine if the texture should be created or not.
        ' unlike other resource helper routines this special one hinges on
        ' the fact that the texture has not been created rather then it has
        ' already been created.
        If FormatCopy = 0 Then ' texture Has Not Been created
            Return True
        Else ' texture has been created
            If Not StrongInternals.CoreReference Is Nothing Then ' texture has no surface
                If StrongInternals.CoreReference.Created = True Then
                    ' core is created so this is good 
                    Return True
                Else
                    Throw (New NimbusNotInitialized("Texture Resources need the Nimbus Core to be initialized before they can be created."))
                End If
            Else
                Throw (New NimbusNotInitialized("Texture Resources need the Nimbus Core to be initialized before they can be created."))
            End If
        End If
    End Function

#Region "Advanced Shader Stuff"
    ''' <summary>
    ''' Creates a new Normal Mapped Texture Resource based on this Texture's Color Data. Create Must not be called 
    ''' on this texture for this function to work. This also only Works on color data.
    ''' </summary>
    ''' <remarks>This Functionality is Experimental! NOT To be used under Production Situations</remarks>
    Public Function NormalMapFromTexture() As Texture
        ' create the temp normal map texture 
        Dim C_Texture As Texture = Texture.InitializeEmptyTexture(Format, Me.Width, Me.Height, 0, Direct3D.Usage.AutoGenerateMipMap, Direct3D.Pool.Managed, "Unknamed")

        ' create our temp texture
        Dim Temptexture As New Direct3D.Texture(StrongInternals.CoreReference.Direct3DDevice, Width, Height, _
                                                1, Direct3D.Usage.None, Format, Direct3D.Pool.Managed)
        ' Level 0 is first copied into a single-level managed texture of the same format, and
        ' ComputeNormalMap reads from that copy. Heights come from luminance with amplitude 1,
        ' and the result's mip levels are rebuilt afterwards.
        Try
            ' copy the textures surface data from the device texture to the temp texture
            SurfaceLoader.FromSurface(Temptexture.GetSurfaceLevel(0), Texture1.GetSurfaceLevel(0), Direct3D.Filter.Linear, 0)
            TextureLoader.ComputeNormalMap(C_Texture.Texture1, Temptexture, NormalMap.None, Channel.Luminance, 1)
            C_Texture.GenerateMipMapLevels()
        Catch ex As Exception
            ' On any failure the half-built result is disposed and Nothing is returned. The
            ' temp texture is disposed in either case.
            C_Texture.Dispose()
            C_Texture = Nothing
            Return Nothing
        Finally
            ' dispose of the temp texture no longer needed.
            Temptexture.Dispose()
            Temptexture = Nothing
        End Try

        ' get the Description
        C_Texture.Description = C_Texture.Texture1.GetLevelDescription(0)
        ' Description is read only after the normal map is written, so it describes the
        ' finished result.
        C_Texture.Created1 = True

        Return C_Texture

    End Function
#End Region

#Region "The Cast operators"
    ''' <summary>
    '''  The Cast Texture to Direct3D.Texture operator.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal Source As Texture) As Direct3D.Texture
        ' A Narrowing operator, so it needs an explicit CType under Option Strict. It returns
        ' the wrapped texture itself, and a Nothing Source throws NullReferenceException.
        Return Source.Texture1
    End Operator

    ''' <summary>
    '''  The Cast Direct3D.Texture to Texture(Nimbus.Texture) operator.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal Source As Direct3D.Texture) As Texture

        ' create the new texture
        Dim RetTexture As New Texture
        ' The wrapper shares Source rather than copying its data. It is not registered with
        ' the ResourceManager and gets no backUp snapshot.
        Dim Desc As Direct3D.SurfaceDescription = Source.GetLevelDescription(0)

        ' copy it's properties
        RetTexture.HeightCopy = Desc.Height
        RetTexture.WidthCopy = Desc.Width
        RetTexture.FilterCopy = Direct3D.Filter.None
        RetTexture.FormatCopy = Desc.Format
        ' Zero asks for a full mip chain on any later rebuild, whatever Source's actual level
        ' count.
        RetTexture.MipLevelsCopy = 0
        RetTexture.PoolCopy = Desc.Pool
        RetTexture.UsageCopy = Desc.Usage

        ' set the internal Direct3D.BaseTexture
        RetTexture.Texture1 = Source

        RetTexture.Created1 = True
        RetTexture.Description = Desc
        Return RetTexture
    End Operator
#End Region


    ''' <summary>
    ''' Creates a new texture object from a Bitmap Object
    ''' </summary>
    ''' <param name="Bitmap">The source bitmap object to generate the new texture from</param>
    ''' <returns>A New texure Object</returns>
    Public Shared Function FromBitmap(ByVal Bitmap As Bitmap) As Texture

        ' create the new object
        Dim NewTexture As New Texture

        ' create two new textures both in the managed pool
        Dim Default_Texture As New Direct3D.Texture(StrongInternals.CoreReference.DeviceVar, Bitmap.Width, Bitmap.Height, 0, _
                                                  Direct3D.Usage.AutoGenerateMipMap, Direct3D.Format.A8R8G8B8, _
                                                  Direct3D.Pool.Managed)

        ' The bitmap is loaded in its own format first, then converted into the A8R8G8B8
        ' target, which has the bitmap's size and a full automatically generated mip chain.
        Dim System_Texture As Direct3D.Texture = Direct3D.Texture.FromBitmap(StrongInternals.CoreReference.DeviceVar, Bitmap, Direct3D.Usage.None, _
                                                               Direct3D.Pool.Managed)
        ' Failures in the copy or mip generation are swallowed, and the texture is still
        ' wrapped and registered. The source texture is disposed either way.
        Try


            SurfaceLoader.FromSurface(Default_Texture.GetSurfaceLevel(0), System_Texture.GetSurfaceLevel(0), _
                                      Direct3D.Filter.None, 0)
            Default_Texture.GenerateMipSubLevels()
        Catch ex As Exception
        Finally
            System_Texture.Dispose()
            System_Texture = Nothing
        End Try
        ' set a reference to the texture 
        ' this way i dont have to create a new on and dispose the old one after the transfer
        NewTexture.Texture1 = Default_Texture
        ' set a reference to the surface description (held in a Direct3D.SurfaceDescription object)
        NewTexture.Description = NewTexture.Texture1.GetLevelDescription(0)
        ' set copy of the items seperate so this object can clean itself up.
        NewTexture.FormatCopy = NewTexture.Description.Format
        NewTexture.HeightCopy = NewTexture.Description.Height
        NewTexture.WidthCopy = NewTexture.Description.Width
        NewTexture.PoolCopy = NewTexture.Description.Pool
        ' set the texture so that the core and the object itself know that it has in fact been
        ' initialized and created and is ready to be used at runtime.
        NewTexture.Created1 = True
        ' Registered under the name "FromBitmap". No backUp snapshot is taken here.
        StrongInternals.CoreReference.ResourceManager.RegisterTexture(CType(NewTexture, ITextureResource), "FromBitmap")

        ' peform transparency check
        SetTransparencyProperty(NewTexture)

        Return NewTexture
    End Function

    ''' <summary>
    ''' Clones a New Texture from another texture with new properties.
    ''' </summary>
    ''' <param name="SrcTexture">The Source Texture resource to be cloned.</param>
    ''' <param name="Width">The Desired height of the new texture.</param>
    ''' <param name="Height">the Desired Height of the new texture</param>
    ''' <param name="MipLevels">The Number of Renderable surface levels this 
    ''' resource should Use.</param>
    ''' <param name="Format">The Desired Textures representative Format.</param>
    ''' <param name="Pool">The Desired Textures Memory Pool.</param>
    ''' <param name="Filter">The Filter Used To retain the Texture's relative
    ''' rendering quality.</param>
    ''' <returns>A New Texture Object</returns>
    Public Shared Function FromTexture(ByVal SrcTexture As Texture, ByVal Width As Integer, ByVal Height As Integer, Optional ByVal MipLevels As Integer = 0, Optional ByVal Format As Direct3D.Format = Direct3D.Format.Unknown, Optional ByVal Pool As Direct3D.Pool = Direct3D.Pool.Managed, Optional ByVal Filter As Direct3D.Filter = Direct3D.Filter.Linear) As Texture
        ' Returns Nothing when SrcTexture is Nothing; otherwise SrcTexture.Texture1 must
        ' exist. The new texture is created in Format, or in the source's device format when
        ' Format is Unknown.
        Dim NewTexture As Texture = Nothing
        If Not SrcTexture Is Nothing Then
            NewTexture = New Texture

            Dim desc As Direct3D.SurfaceDescription
            ' Translate the Pool to a Usage and the Usage Parameter

            Dim Usage1 As Direct3D.Usage
            ' Pool picks the usage: Managed gets none, and Default gets Dynamic so it stays
            ' lockable. Any other pool gets no extra flag.
            If Pool = Direct3D.Pool.Managed Then ' default change
                Usage1 = Direct3D.Usage.None
            ElseIf Pool = Direct3D.Pool.Default Then ' dynamic
                Usage1 = Direct3D.Usage.Dynamic
            End If

            ' set the Auto generate mipmap Flag
            If MipLevels = 0 Then
                ' MipLevels of 0 asks for a full chain, which the device fills from level 0.
                Usage1 = Usage1 Or Direct3D.Usage.AutoGenerateMipMap
            End If

            ' get the original textures description
            desc = SrcTexture.Texture1.GetLevelDescription(0)

            ' Create the new texture
            If Format = Direct3D.Format.Unknown Then Format = desc.Format
            NewTexture.Texture1 = New Direct3D.Texture(StrongInternals.CoreReference.Direct3DDevice, Width, Height, MipLevels, Usage1, _
                                                        Format, Pool)

            NewTexture.Created1 = True

            ' store the values of the new texture
            NewTexture.FilterCopy = Filter
            ' FormatCopy comes from the source's Description, which can differ from
            ' desc.Format if Format was set without a Reload.
            NewTexture.FormatCopy = SrcTexture.Format
            NewTexture.FilePathCopy = SrcTexture.FilePathCopy
            NewTexture.HeightCopy = Height
            NewTexture.WidthCopy = Width
            NewTexture.PoolCopy = Pool
            NewTexture.UsageCopy = Usage1
            NewTexture.MipLevelsCopy = MipLevels
            ' copy the surface data
            SurfaceLoader.FromSurface(NewTexture.Texture1.GetSurfaceLevel(0), _
                                      New System.Drawing.Rectangle(0, 0, Width, Height), _
                                      SrcTexture.Texture1.GetSurfaceLevel(0), _
                                      New System.Drawing.Rectangle(0, 0, desc.Width, desc.Height), _
                                      Filter, 0)

            ' Push the description to the nimbus texture object.

            NewTexture.Description = NewTexture.Texture1.GetLevelDescription(0)
            ' Level 0 is stretched from the source size to Width×Height with Filter, e.g.
            ' 512×512 into 128×128. No backUp is saved and nothing is registered here.
            SetTransparencyProperty(NewTexture)
        End If
        Return NewTexture

    End Function

    ''' <summary>
    ''' (Untested) Returns a Bitmap object from this texture if its 
    ''' surfaces are lockable.
    ''' </summary>
    Public Function ToBitmap() As Bitmap
        ' Throws TextureException when there is no texture; otherwise only level 0 is
        ' converted.
        If Not Texture1 Is Nothing Then
            Dim bitmapBuffer As Microsoft.DirectX.GraphicsStream
            Dim bitmap As Bitmap

            Dim desc As Microsoft.DirectX.Direct3D.SurfaceDescription = Texture1.GetLevelDescription(0)
            ' A DepthStencil texture, or a Default-pool texture without Dynamic usage, gives a
            ' blank 32bpp ARGB bitmap of the same size instead of its contents.
            If desc.Usage = Microsoft.DirectX.Direct3D.Usage.DepthStencil Then
                ' depth/stencil buffers have no color data so just make up a new bitmap.
                Return New Bitmap(desc.Width, desc.Height, Imaging.PixelFormat.Format32bppArgb)
            ElseIf desc.Pool = Direct3D.Pool.Default AndAlso (desc.Usage And Direct3D.Usage.Dynamic) = 0 Then
                ' Non-dynamic surfaces in the default pool cannot be locked for reading, therefore we cannot convert them to a stream.
                ' you must be use optimzed dynamic texture and call the FromBitmap function of the texture class(TextureClass.ToBitmap)
                Debugger.Log(10, "Texture to Bitmap", "Textures located in the default pool need their usage flag to specify Dynamic for the system to be able to read them.")
                Return New Bitmap(desc.Width, desc.Height, Imaging.PixelFormat.Format32bppArgb)
            End If

            ' Level 0 goes through an in-memory PNG so GDI+ can decode it into a Bitmap.
            bitmapBuffer = SurfaceLoader.SaveToStream(Direct3D.ImageFileFormat.Png, Texture1.GetSurfaceLevel(0))
            Dim decoded As Image = Image.FromStream(bitmapBuffer)
            bitmap = New Bitmap(decoded)
            decoded.Dispose()
            bitmapBuffer.Close()
            bitmapBuffer.Dispose()
            bitmapBuffer = Nothing
            Return bitmap ' return the new bitmap
        Else
            Throw New TextureException("To Bitmap Operation: No Texture has been loaded")
        End If
    End Function

    ''' <summary>
    ''' Creates a New Texture Object based on the parameters given and using
    ''' the bitmap containing the Texture data 
    ''' </summary>
    ''' <param name="Bitmap">The bitmap containing the texture data</param>
    ''' <param name="Width">The Desired Width for the texture.</param>
    ''' <param name="Height">The Desired Height for the texture.</param>
    ''' <param name="TransparentColor">The Desired Color to use as the textures internal Transparent color.</param>
    ''' <param name="MipLevels">The desired MipLevels.</param>
    ''' <param name="Usage">The Desired Texture resource Usage</param>
    ''' <param name="Format">The Format the textures surfaces should use.</param>
    ''' <param name="Pool">The Memory pool to put the texture in.</param>
    ''' <param name="Filter">The Filter to use when creating and sizing the 
    ''' Texture</param>
    ''' <returns>A New Texture Object from the Bitmap</returns>
    Public Shared Function FromBitmap(ByVal Bitmap As Bitmap, ByVal Width As Integer, ByVal Height As Integer, ByVal TransparentColor As Color, Optional ByVal FileFormat As Microsoft.DirectX.Direct3D.ImageFileFormat = Direct3D.ImageFileFormat.Bmp, Optional ByVal MipLevels As Integer = 0, Optional ByVal Usage As Microsoft.DirectX.Direct3D.Usage = Microsoft.DirectX.Direct3D.Usage.AutoGenerateMipMap, Optional ByVal Format As Microsoft.DirectX.Direct3D.Format = Microsoft.DirectX.Direct3D.Format.Unknown, Optional ByVal Pool As Microsoft.DirectX.Direct3D.Pool = Microsoft.DirectX.Direct3D.Pool.Managed, Optional ByVal Filter As Microsoft.DirectX.Direct3D.Filter = Microsoft.DirectX.Direct3D.Filter.Linear) As Texture


        ' create the new object
        Dim NewTexture As New Texture

        ' decide whether the bitmap needs resizing
        Dim Resize As Boolean
        ' Resizing happens when either requested side differs from the bitmap, except when
        ' both are 0, which keeps the bitmap size. A 256×256 bitmap asked for at 128×128 is
        ' resized; at 0×0 it is not.
        Resize = False
        If Width <> Bitmap.Width Then
            Resize = True
        End If
        If Height <> Bitmap.Height Then
            Resize = True
        End If
        If Width = 0 And Height = 0 Then
            Resize = False
        End If

        If Resize Then
            Dim Default_Texture As New Direct3D.Texture(StrongInternals.CoreReference.DeviceVar, Width, Height, MipLevels, Usage, Format, Pool)

            Dim System_Texture As Direct3D.Texture = Direct3D.Texture.FromBitmap(StrongInternals.CoreReference.DeviceVar, Bitmap, Direct3D.Usage.None, Direct3D.Pool.Managed)
            Try
                ' TransparentColor.ToArgb is the colour key: matching pixels become
                ' transparent black. Color.Empty gives 0, which disables keying. Filter also
                ' does the scaling.
                SurfaceLoader.FromSurface(Default_Texture.GetSurfaceLevel(0), System_Texture.GetSurfaceLevel(0), Filter, TransparentColor.ToArgb)
                System_Texture.Dispose()
                System_Texture = Nothing
                ' Only this branch sets an anisotropic filter for automatic mip generation.
                Default_Texture.AutoGenerateFilterType = Direct3D.TextureFilter.Anisotropic
                Default_Texture.GenerateMipSubLevels()
            Catch ex As Exception


            End Try
            ' set a reference to the texture 
            ' this way i dont have to create a new on and dispose the old one after the transfer
            NewTexture.Texture1 = Default_Texture
            ' set a reference to the surface description (held in a Direct3D.SurfaceDescription object)
            NewTexture.Description = NewTexture.Texture1.GetLevelDescription(0)
            ' set copy of the items seperate so this object can clean itself up.
            NewTexture.FormatCopy = NewTexture.Description.Format
            NewTexture.HeightCopy = NewTexture.Description.Height
            NewTexture.WidthCopy = NewTexture.Description.Width
            NewTexture.PoolCopy = NewTexture.Description.Pool
            ' set the texture so that the core and the object itself know that it has in fact been
            ' initialized and created and is ready to be used at runtime.
            NewTexture.Created1 = True
            StrongInternals.CoreReference.ResourceManager.RegisterTexture(CType(NewTexture, ITextureResource), "FromBitmap")

            ' peform a transparency check
            SetTransparencyProperty(NewTexture)
            Return NewTexture
        Else

            ' create two new textures one in the requested pool and one in the managed pool
            Dim Default_Texture As New Direct3D.Texture(StrongInternals.CoreReference.DeviceVar, Bitmap.Width, Bitmap.Height, MipLevels, Usage, Format, Pool)

            Dim System_Texture As Direct3D.Texture = Direct3D.Texture.FromBitmap(StrongInternals.CoreReference.DeviceVar, Bitmap, Direct3D.Usage.None, Direct3D.Pool.Managed)
            ' Here the copy sits outside the Try, so a failed conversion reaches the caller.
            SurfaceLoader.FromSurface(Default_Texture.GetSurfaceLevel(0), System_Texture.GetSurfaceLevel(0), Filter, TransparentColor.ToArgb)
            Try
                Default_Texture.GenerateMipSubLevels()
            Catch ex As Exception
            Finally
                System_Texture.Dispose()
                System_Texture = Nothing
            End Try
            ' set a reference to the texture 
            ' this way i dont have to create a new on and dispose the old one after the transfer
            NewTexture.Texture1 = Default_Texture
            ' set a reference to the surface description (held in a Direct3D.SurfaceDescription object)
            NewTexture.Description = NewTexture.Texture1.GetLevelDescription(0)
            ' set copy of the items seperate so this object can clean itself up.
            NewTexture.FormatCopy = NewTexture.Description.Format
            NewTexture.HeightCopy = NewTexture.Description.Height
            NewTexture.WidthCopy = NewTexture.Description.Width
            NewTexture.PoolCopy = NewTexture.Description.Pool
            ' set the texture so that the core and the object itself know that it has in fact been
            ' initialized and created and is ready to be used at runtime.
            NewTexture.Created1 = True
            StrongInternals.CoreReference.ResourceManager.RegisterTexture(CType(NewTexture, ITextureResource), "FromBitmap")

            ' peform a transparency check
            SetTransparencyProperty(NewTexture)

            Return NewTexture
        End If
    End Function

    ''' <summary>
    ''' Creates a New Texture Object based on the parameters given and using
    ''' the bitmap containing the Texture data 
    ''' </summary>
    ''' <param name="Bitmap">The bitmap containing the texture data</param>
    ''' <param name="Width">The Desired Width for the texture.</param>
    ''' <param name="Height">The Desired Height for the texture.</param>
    ''' <param name="MipLevels">The desired MipLevels.</param>
    ''' <param name="Usage">The Desired Texture resource Usage</param>
    ''' <param name="Format">The Format the textures surfaces should use.</param>
    ''' <param name="Pool">The Memory pool to put the texture in.</param>
    ''' <param name="Filter">The Filter to use when creating and sizing the 
    ''' Texture</param>
    ''' <returns>A New Texture Object from the Bitmap</returns>
    Public Shared Function FromBitmap(ByVal Bitmap As Bitmap, ByVal Width As Integer, ByVal Height As Integer, Optional ByVal MipLevels As Integer = 0, Optional ByVal Usage As Microsoft.DirectX.Direct3D.Usage = Microsoft.DirectX.Direct3D.Usage.AutoGenerateMipMap, Optional ByVal Format As Microsoft.DirectX.Direct3D.Format = Microsoft.DirectX.Direct3D.Format.Unknown, Optional ByVal Pool As Microsoft.DirectX.Direct3D.Pool = Microsoft.DirectX.Direct3D.Pool.Managed, Optional ByVal Filter As Microsoft.DirectX.Direct3D.Filter = Microsoft.DirectX.Direct3D.Filter.Linear) As Texture


        ' create the new object
        Dim NewTexture As New Texture

        ' decide whether the bitmap needs resizing
        Dim Resize As Boolean
        ' Same resize rule as the overload with TransparentColor: any differing side resizes,
        ' and 0×0 keeps the bitmap size.
        Resize = False
        If Width <> Bitmap.Width Then
            Resize = True
        End If
        If Height <> Bitmap.Height Then
            Resize = True
        End If
        If Height = 0 And Width = 0 Then
            Resize = False
        End If

        If Resize Then
            Dim Default_Texture As New Direct3D.Texture(StrongInternals.CoreReference.DeviceVar, Width, Height, MipLevels, Usage, Format, Pool)
            Dim System_Texture As Direct3D.Texture = Direct3D.Texture.FromBitmap(StrongInternals.CoreReference.DeviceVar, Bitmap, Direct3D.Usage.None, Direct3D.Pool.Managed)
            Try
                ' No colour key in this overload; the destination rectangle covers the whole
                ' new texture.
                SurfaceLoader.FromSurface(Default_Texture.GetSurfaceLevel(0), New System.Drawing.Rectangle(0, 0, Width, Height), System_Texture.GetSurfaceLevel(0), Filter, 0)
                System_Texture.Dispose()
                System_Texture = Nothing
                Default_Texture.GenerateMipSubLevels()
            Catch ex As Exception

            End Try
            ' set a reference to the texture 
            ' this way i dont have to create a new on and dispose the old one after the transfer
            NewTexture.Texture1 = Default_Texture
            ' set a reference to the surface description (held in a Direct3D.SurfaceDescription object)
            NewTexture.Description = NewTexture.Texture1.GetLevelDescription(0)
            ' set copy of the items seperate so this object can clean itself up.
            NewTexture.FormatCopy = NewTexture.Description.Format
            NewTexture.HeightCopy = NewTexture.Description.Height
            NewTexture.WidthCopy = NewTexture.Description.Width
            NewTexture.PoolCopy = NewTexture.Description.Pool
            ' set the texture so that the core and the object itself know that it has in fact been
            ' initialized and created and is ready to be used at runtime.
            NewTexture.Created1 = True
            StrongInternals.CoreReference.ResourceManager.RegisterTexture(CType(NewTexture, ITextureResource), "FromBitmap")
            ' This branch also saves a backUp snapshot, so a texture made here can be rebuilt
            ' by Reload.
            NewTexture.backUp = Direct3D.TextureLoader.SaveToStream(Direct3D.ImageFileFormat.Dds, NewTexture.Texture1)

            ' peform transparency check
            SetTransparencyProperty(NewTexture)
            Return NewTexture
        Else   ' create two new textures one in the requested pool and one in the managed pool
            Dim Default_Texture As New Direct3D.Texture(StrongInternals.CoreReference.DeviceVar, Bitmap.Width, Bitmap.Height, MipLevels, Usage, Format, Pool)

            Dim System_Texture As Direct3D.Texture = Direct3D.Texture.FromBitmap(StrongInternals.CoreReference.DeviceVar, Bitmap, Direct3D.Usage.None, Direct3D.Pool.Managed)
            Try
                SurfaceLoader.FromSurface(Default_Texture.GetSurfaceLevel(0), System_Texture.GetSurfaceLevel(0), Filter, 0)
                System_Texture.Dispose()
                System_Texture = Nothing
                Default_Texture.GenerateMipSubLevels()
            Catch ex As Exception

            End Try
            ' set a reference to the texture 
            ' this way i dont have to create a new on and dispose the old one after the transfer
            NewTexture.Texture1 = Default_Texture
            ' set a reference to the surface description (held in a Direct3D.SurfaceDescription object)
            NewTexture.Description = NewTexture.Texture1.GetLevelDescription(0)
            ' set copy of the items seperate so this object can clean itself up.
            NewTexture.FormatCopy = NewTexture.Description.Format
            NewTexture.HeightCopy = NewTexture.Description.Height
            NewTexture.WidthCopy = NewTexture.Description.Width
            NewTexture.PoolCopy = NewTexture.Description.Pool
            ' set the texture so that the core and the object itself know that it has in fact been
            ' initialized and created and is ready to be used at runtime.
            NewTexture.Created1 = True
            StrongInternals.CoreReference.ResourceManager.RegisterTexture(CType(NewTexture, ITextureResource), "FromBitmap")

            ' peform transparency check
            SetTransparencyProperty(NewTexture)

            Return NewTexture
        End If
    End Function

    ''' <summary>
    ''' Returns a raw Direct3D.Texture in the managed pool at the bitmap's size. It is neither
    ''' wrapped nor registered.
    ''' </summary>
    Public Shared Function FromBitmapEx(ByVal Bitmap As Bitmap) As Direct3D.Texture
        Return New Direct3D.Texture(StrongInternals.CoreReference.Direct3DDevice, Bitmap, Direct3D.Usage.None, Direct3D.Pool.Managed)
    End Function
    Public Shared Function FromBitmapEx(ByVal Bitmap As Bitmap, ByVal Width As Integer, ByVal Height As Integer, Optional ByVal FileFormat As Microsoft.DirectX.Direct3D.ImageFileFormat = Direct3D.ImageFileFormat.Bmp, Optional ByVal MipLevels As Integer = 0, Optional ByVal Usage As Microsoft.DirectX.Direct3D.Usage = Microsoft.DirectX.Direct3D.Usage.None, Optional ByVal Format As Microsoft.DirectX.Direct3D.Format = Microsoft.DirectX.Direct3D.Format.Unknown, Optional ByVal Pool As Microsoft.DirectX.Direct3D.Pool = Microsoft.DirectX.Direct3D.Pool.Managed, Optional ByVal Filter As Microsoft.DirectX.Direct3D.Filter = Microsoft.DirectX.Direct3D.Filter.Linear) As Direct3D.Texture
        Dim C_Texture As Direct3D.Texture = Nothing
        ' create the new object
        C_Texture = New Direct3D.Texture(StrongInternals.CoreReference.Direct3DDevice, Bitmap, Direct3D.Usage.None, Direct3D.Pool.Managed)
        ' Goes through an in-memory image file of FileFormat so TextureLoader.FromStream can
        ' resize, convert and build mips in one call. A Width or Height of 0 takes the image's
        ' size, and MipLevels of 0 builds a full chain.
        Dim DSS As Microsoft.DirectX.GraphicsStream = TextureLoader.SaveToStream(FileFormat, C_Texture)
        C_Texture.Dispose()
        C_Texture = TextureLoader.FromStream(StrongInternals.CoreReference.Direct3DDevice, DSS, Width, Height, MipLevels, Usage, Format, Pool, Filter, Filter, 0)
        DSS.Dispose()
        Return C_Texture
    End Function
    Public Shared Function FromBitmapEx(ByVal Bitmap As Bitmap, ByVal Width As Integer, ByVal Height As Integer, ByVal TransparentColor As Color, Optional ByVal FileFormat As Microsoft.DirectX.Direct3D.ImageFileFormat = Direct3D.ImageFileFormat.Bmp, Optional ByVal MipLevels As Integer = 0, Optional ByVal Usage As Microsoft.DirectX.Direct3D.Usage = Microsoft.DirectX.Direct3D.Usage.None, Optional ByVal Format As Microsoft.DirectX.Direct3D.Format = Microsoft.DirectX.Direct3D.Format.Unknown, Optional ByVal Pool As Microsoft.DirectX.Direct3D.Pool = Microsoft.DirectX.Direct3D.Pool.Managed, Optional ByVal Filter As Microsoft.DirectX.Direct3D.Filter = Microsoft.DirectX.Direct3D.Filter.Linear) As Direct3D.Texture
        ' The intermediate texture is Dynamic in the Default pool, so the device must be valid
        ' when this runs.
        Dim C_Texture As New Direct3D.Texture(StrongInternals.CoreReference.Direct3DDevice, Bitmap, Direct3D.Usage.Dynamic, Direct3D.Pool.Default)
        Dim DSS As Microsoft.DirectX.GraphicsStream = TextureLoader.SaveToStream(FileFormat, C_Texture)
        C_Texture.Dispose()
        ' The colour key is applied during this load: pixels equal to TransparentColor become
        ' transparent black.
        C_Texture = TextureLoader.FromStream(StrongInternals.CoreReference.Direct3DDevice, DSS, Width, Height, MipLevels, Usage, Format, Pool, Filter, Filter, TransparentColor.ToArgb)
        DSS.Dispose()
        Return C_Texture
    End Function

    ''' <summary>
    ''' Tells nimbus that this texture is about to be 
    ''' rendered or used for rendering.
    ''' </summary>
    Public Sub Render()
        ' Tells the ResourceManager this texture is about to be used; call it before drawing
        ' with the texture.
        StrongInternals.CoreReference.ResourceManager1.UseTexture(Me)
    End Sub

    ''' <summary>
    ''' This should only be called whenever DirectX is signaled to reload 
    ''' textures. Reloads Create Texture From the Backup Stream. Warning. If 
    ''' Debug is set to TRUE in the INI then search the <code>prots</code>
    ''' namespace for the MakeItBlack Procedure and remove the line 
    ''' <code>Reload()</code> related to this function from the function
    ''' if it exists.
    ''' </summary>
    Public Sub Reload()
        ' unmanaged texture objects need to be disposed of and reloaded
        ' manged textures still need to be created
        If Not Texture1 Is Nothing Then
            ' The old device texture is disposed first so its memory is released before the
            ' replacement is created. A texture already freed is skipped.
            If Not Texture1.Disposed Then
                Texture1.Dispose()
            End If
        End If
        ' Rebuilds the texture from the DDS snapshot in backUp using Description's size,
        ' usage, format and pool, so the Format, Pool and Usage setters only take effect here.
        ' backUp normally holds a snapshot, refreshed by every method that writes pixels;
        ' without one an empty texture of that description is created. FilterCopy serves as
        ' both the image and the mip filter, and a TransparentColorCopy of zero loads without
        ' a colour key.
        If backUp Is Nothing Then
            Texture1 = New Direct3D.Texture(StrongInternals.CoreReference.Direct3DDevice, Description.Width, Description.Height, MipLevelsCopy, Description.Usage, Description.Format, Description.Pool)
        Else
            Texture1 = TextureLoader.FromStream(StrongInternals.CoreReference.Direct3DDevice, backUp, Description.Width, Description.Height, MipLevelsCopy, Description.Usage, Description.Format, Description.Pool, FilterCopy, FilterCopy, TransparentColorCopy)
        End If
        Created1 = True
    End Sub

    ''' <summary>
    ''' Generates the mip levels for the texture surface level 0.
    ''' </summary>
    Public Sub GenerateMipMapLevels()
        ' creates mip map levels for surface 0 only
        Texture1.GenerateMipSubLevels()
    End Sub

    ''' <summary>
    ''' Prepares the texture color data for Polar Mapped Objects. 
    ''' </summary>
    ''' <remarks>This Function will only work under Top-Left style Bitmaps.</remarks>
    Public Sub PrepareForPolarMapping()
        ' this function does not create persefect 360 views mainly because 
        ' we are lagging the core of the texture. Texture and Bitmaps have 
        ' top-left style corrdinates
        ' kind of like a cartesian system with no negaitve numbers.
        ' this function is for use when assembling cylindrical maps and 
        ' spherical maps for shaders or balls with reflect or reflect-blur 
        ' procedures.
        Dim Data1(,) As Integer = GetData()
        ' NewData is a separate copy of Data1, so reads always see the original pixels.
        Dim NewData(,) As Integer = DirectCast(Data1.Clone(), Integer(,))
        ' TwoPI holds 2π, one full turn across the width.
        Dim TwoPI As Double = (Math.PI * 2)
        ' Height must be greater than 1, because Phiangle divides by Height - 1.
        For y As Integer = 0 To Description.Height - 1
            ' Phiangle runs from -π/2 on the top row to π/2 on the bottom. With Height 257 it
            ' is -π/2 at row 0, 0 at row 128 and π/2 at row 256.
            Dim Phiangle As Double = (Math.PI * ((y) - (((Description.Height - 1) / 2)))) / (Description.Height - 1)
            For x As Integer = 0 To Description.Width - 1
                Dim ThetaAngle As Double = (TwoPI * (x - (Description.Width / 2))) / Description.Width
                Dim dSinAngle As Double = (ThetaAngle * Math.Cos(Phiangle))
                ' This works out to (x - Width/2)·cos(Phiangle) + Width/2, so columns pull
                ' toward the centre as rows near the poles. With Width 256, x = 0 maps to 0 on
                ' the middle row and to about 128 on the top row. CInt rounds halves to even.
                Dim NewX As Integer = CInt((((dSinAngle * Description.Width) / (TwoPI)) + (Description.Width / 2)))

                ' The following makes sure we carry colors from the original source 
                ' without having to throw some type of error.
                If NewX < 0 Or NewX > Description.Width - 1 Then
                    NewData(x, y) = Color.Red.ToArgb
                Else
                    NewData(x, y) = Data1(NewX, y)
                End If
            Next x
        Next y
        ' Writing through SetData also refreshes backUp and the transparency flag.
        SetData(NewData)
    End Sub

    Private disposedValue As Boolean

    ''' <summary>
    ''' Determines whether or not the given texture has been disposed.
    ''' </summary>
    Public ReadOnly Property Disposed() As Boolean Implements IResource.Disposed
        Get
            Return disposedValue
        End Get
    End Property

    ''' <summary>
    ''' Copies this Texture Resource to another texture resource
    ''' </summary>
    ''' <remarks>Not Fully Operational disregard.</remarks>
    Public Sub CopyTo(ByRef Texture As Texture)
        ' Any existing target is unregistered and disposed, then replaced. The caller's
        ' reference always ends up on a new Texture, which stays empty when this texture is
        ' not created or has no live device texture.
        If Not Texture Is Nothing Then
            ' Deallocte the old texture
            If Not StrongInternals.CoreReference Is Nothing Then
                If ResourceManager.IsRegistered(Texture) Then
                    StrongInternals.CoreReference.ResourceManager.UnloadResource(Texture.TextureHandle)
                End If
            End If
            If Texture.Disposed = False Then Texture.Dispose()
            Texture = Nothing

        End If
        Texture = New Texture

        ' if the source texture
        If Not Me.Created Then Exit Sub
        If Texture1 Is Nothing Then Exit Sub
        If Texture1.Disposed Then Exit Sub

        ' dump the source data into the new Texture
        Dim Format1 As Direct3D.Format
        ' A format of Unknown falls back to A8R8G8B8 for the copy.
        If Description.Format = Direct3D.Format.Unknown Then
            Format1 = Direct3D.Format.A8R8G8B8
        Else
            Format1 = Description.Format
        End If


        ' create an empty copy of this texture
        Texture.Texture1 = New Direct3D.Texture(StrongInternals.CoreReference.Direct3DDevice, _
                                                       Description.Width, Description.Height, MipLevelsCopy, _
                                                       Description.Usage, Format1, Description.Pool)

        ' copy the surfacelevel 0 (Most defined bytes) of the surface.
        SurfaceLoader.FromSurface(Texture.Texture1.GetSurfaceLevel(0), Texture1.GetSurfaceLevel(0), _
                                  Direct3D.Filter.Linear, 0)

        ' generate MipLevels if neccessary
        Try
            ' Without AutoGenerateMipMap each lower level is copied from the matching source
            ' level; otherwise GenerateMipSubLevels is called. A failure is logged, not thrown.
            Dim usage1 As Integer = Description.Usage And Direct3D.Usage.AutoGenerateMipMap
            If usage1 = 0 Then
                For lvl As Integer = 1 To Math.Min(Texture.Texture1.LevelCount, Texture1.LevelCount) - 1
                    SurfaceLoader.FromSurface(Texture.Texture1.GetSurfaceLevel(lvl), Texture1.GetSurfaceLevel(lvl), _
                                              Direct3D.Filter.Linear, 0)
                Next
            Else
                Texture.Texture1.GenerateMipSubLevels()
            End If
        Catch ex As Exception
            Debugger.Log(5, "Texture Clone", "Warnings: MipMaps could not be generated.")
        End Try
        ' The copy is named after this texture plus " Copy", e.g. "grass" gives "grass Copy".
        ' A null or empty name gives "AutomaticCopy", since VB compares Nothing as "".
        If Name <> "" Then
            If Not Name Is Nothing Then
                Texture.Name = Name & " Copy"
            Else
                Texture.Name = "AutomaticCopy"
            End If
        Else
            Texture.Name = "AutomaticCopy"
        End If


        ' set the new textures created flag
        Texture.Created1 = True

        ' register the texture after the clean up

        If Not StrongInternals.CoreReference Is Nothing Then
            ' Registration is skipped when the texture is already registered.
            If Not ResourceManager.IsRegistered(Texture) Then
                StrongInternals.CoreReference.ResourceManager.RegisterTexture(CType(Texture, ITextureResource), Texture.Name)
            End If
        End If

        ' set the rest of the propertys and fields.
        Texture.Description = Description
        Texture.MipLevelsCopy = MipLevelsCopy
        Texture.Stage = Stage
        Texture.TextureStage1 = TextureStage1
        Texture.FilterCopy = Filter
        Texture.FormatCopy = Format
        Texture.FilePathCopy = FilePathCopy
        Texture.HeightCopy = Height
        Texture.WidthCopy = Width
        Texture.PoolCopy = Pool
        Texture.UsageCopy = Usage
        ' The transparency flag is copied, not rescanned.
        Texture.P_IsTransparent = P_IsTransparent

    End Sub

    ''' <summary>
    ''' Properly Disposes of this resource's embedded texture resource. 
    ''' Make sure you call Free() to clean up unmanaged resource.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As boolean).
        Dispose(True)
        ' Finalization is suppressed once disposal has run.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Frees the device texture and closes the DDS snapshot, once.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue AndAlso disposing Then
            Free()
            If backUp IsNot Nothing Then
                backUp.Close()
                backUp = Nothing
            End If
        End If
        disposedValue = True
    End Sub

    Private Property Enabled() As Boolean Implements IResource.Enabled
        Get
            Return False
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Can be set only from within the assembly; Create fills it from the file name when it is
    ''' empty.
    ''' </summary>
    Public Property Name() As String Implements ITextureResource.Name
        Get
            Return name1
        End Get
        Friend Set(ByVal value As String)
            name1 = value
        End Set
    End Property

    ''' <summary>
    ''' Deallocates the Resources used by the texture object
    ''' </summary>
    Public Sub Free() Implements IResource.Free
        ' Releases only the device texture. backUp and Description stay, so Reload can rebuild
        ' it. Does nothing once disposed.
        If Not Me.disposedValue Then
            If Not Texture1 Is Nothing Then
                If Texture1.Disposed = False Then Texture1.Dispose()
                Texture1 = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets tex.P_IsTransparent by decoding level 0 through GDI+. Every create and data write
    ''' pays for a full PNG encode and decode. tex must have a device texture.
    ''' </summary>
    Private Shared Sub SetTransparencyProperty(ByRef tex As Texture)

        Dim dss As Microsoft.DirectX.GraphicsStream = Direct3D.SurfaceLoader.SaveToStream( _
                                           Microsoft.DirectX.Direct3D.ImageFileFormat.Png, tex.GetSurfaceLavel(0))
        Dim btm As Bitmap = DirectCast(Bitmap.FromStream(dss), Bitmap)
        Dim data As System.Drawing.Imaging.BitmapData
        ' Only a 32bpp ARGB decode is scanned. Any other decoded pixel format, such as an
        ' image without alpha, counts as opaque.
        If btm.PixelFormat = System.Drawing.Imaging.PixelFormat.Format32bppArgb Or _
            btm.PixelFormat = System.Drawing.Imaging.PixelFormat.Format32bppArgb Then

            ' Lock the Bitmap into System.Memory
            data = btm.LockBits(New Rectangle(0, 0, btm.Width, btm.Height), _
            ImageLockMode.ReadWrite, btm.PixelFormat)
            Dim pBits As IntPtr = data.Scan0
            ' For 32bpp the stride is Width×4, so a 256×256 image gives 262144 bytes.
            Dim numBytes As Integer = data.Stride * data.Height
            Dim Srcbytes(numBytes - 1) As Byte

            System.Runtime.InteropServices.Marshal.Copy(pBits, Srcbytes, 0, numBytes)


            ' look for any pixel whose alpha value is below fully opaque.
            Dim i As Integer
            Dim HasTransparency As Boolean
            ' In memory, 32bpp ARGB pixels are stored as B, G, R, A, so alpha is every fourth
            ' byte from offset 3: bytes 3, 7, 11 and on. The scan stops at the first alpha
            ' below 255.
            For i = 0 To Srcbytes.Length - 1 Step 4
                If Srcbytes(i + 3) < 255 Then
                    HasTransparency = True
                    Exit For
                End If
            Next
            ' The bytes are unchanged; they go back because the bits were locked ReadWrite.
            System.Runtime.InteropServices.Marshal.Copy(Srcbytes, 0, pBits, numBytes)
            btm.UnlockBits(data)
            data = Nothing

            tex.P_IsTransparent = HasTransparency
        Else
            tex.P_IsTransparent = False
        End If


        ' dispose of the temp bitmap
        btm.Dispose()
        btm = Nothing

        ' dispose of the graphics streec
        dss.Dispose()
        dss = Nothing
    End Sub
End Class
