' Wraps a Direct3D volume texture as a Nimbus texture resource. The constructors store the load
' settings in the *Copy fields, and Create, also reached through Reload and the FromFile helpers,
' uses them: NewHelper checks the core and format, the texture is registered with the core's
' ResourceManager, any earlier texture is freed, and the file is loaded with
' TextureLoader.FromVolumeFile, with Direct3D errors rethrown as TextureException. Other
' constructors make an empty texture on the device at once, optionally filled by a texture shader.
' FromFileEx returns bare Direct3D textures with no wrapping or registration. GetSurface copies
' one depth slice into a new 2D Texture, and Save writes DDS.
Option Explicit On
Option Strict On
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
#Region "Super Surfaces"
#Region "Volume Texture"
Partial Public Class VolumeTexture
    Implements ITextureResource


    ''' <summary>
    ''' The live Direct3D texture; Nothing before loading and after Free.
    ''' </summary>
    Friend Texture1 As Direct3D.VolumeTexture
    ''' <summary>
    ''' These *Copy fields are passed to FromVolumeFile on every Create, so Reload loads again with
    ''' the same settings.
    ''' </summary>
    Friend FilePathCopy As String
    Friend WidthCopy As Integer
    Friend HeightCopy As Integer
    Friend DepthCopy As Integer
    Friend MipLevelsCopy As Integer
    Friend UsageCopy As Usage
    Friend FormatCopy As Format
    Friend PoolCopy As Pool
    Friend FilterCopy As Filter
    Friend TransparentColorCopy As Integer
    Friend FileFormatCopy As ImageFileFormat
    Friend LoadFromBmp As Boolean
    ''' <summary>
    ''' Backs Created; Create sets it from whether Texture1 exists after loading, and the D3DTexture
    ''' setter can only clear it.
    ''' </summary>
    Friend Created1 As Boolean
    Friend Requirements As VolumeTextureRequirements
    ''' <summary>
    ''' Passed to FromVolumeFile in each Create.
    ''' </summary>
    Friend Info As ImageInformation

    Friend name1 As String
    Friend TextureStage1 As TextureStage
    Friend hndl As TextureHandle
    ''' <summary>
    ''' Level 0 description taken when a texture is made; Free does not reset it, so Description can
    ''' still describe a freed texture.
    ''' </summary>
    Private desc As VolumeDescription
    Public ReadOnly Property Description() As VolumeDescription
        Get
            Return desc
        End Get
    End Property
    Public Property TextureHandle() As TextureHandle Implements ITextureResource.TextureHandle
        Get
            Return hndl
        End Get
        Friend Set(ByVal value As TextureHandle)
            hndl = value
        End Set
    End Property
    ''' <summary>
    ''' The setter casts to a Direct3D volume texture, so assigning another BaseTexture type throws
    ''' InvalidCastException. It only ever clears Created, never sets it.
    ''' </summary>
    Public Property D3DTexture() As BaseTexture Implements ITextureResource.D3DTexture
        Get
            Return Texture1
        End Get
        Set(ByVal value As BaseTexture)
            Texture1 = CType(value, Direct3D.VolumeTexture)
            If Texture1 Is Nothing Then
                Created1 = False
            ElseIf Texture1.Disposed = True Then
                Created1 = False
            End If
        End Set
    End Property
    ''' <summary>
    ''' Resolves the stored path against the current directory before taking its folder; for example
    ''' "tex\vol.dds" with current directory C:\app gives "C:\app\tex". A Nothing or empty path, or
    ''' an ArgumentException from bad characters, gives "".
    ''' </summary>
    Public ReadOnly Property FileDirectory() As String Implements ITextureResource.FileDirectory
        Get
            If FilePathCopy <> "" Then
                Try
                    FileDirectory = System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(FilePathCopy))
                Catch pArgumentException As System.ArgumentException
                    FileDirectory = ""
                End Try
            Else
                Return ""
            End If
            Return FileDirectory
        End Get
    End Property
    ''' <summary>
    ''' Takes the name part without resolving the path, so "tex\vol.dds" gives "vol.dds"; a Nothing
    ''' path compares equal to "" in VB and returns "".
    ''' </summary>
    Public ReadOnly Property FileName() As String Implements ITextureResource.FileName
        Get
            If FilePathCopy <> "" Then
                Try
                    FileName = System.IO.Path.GetFileName(FilePathCopy)
                Catch pArgumentException As System.ArgumentException
                    FileName = ""
                End Try
            Else
                Return ""
            End If
            Return FileName
        End Get
    End Property
    Public Property FilePath() As String Implements ITextureResource.FilePath
        Get
            Return FilePathCopy
        End Get
        Set(ByVal value As String)
            FilePathCopy = value
        End Set
    End Property
    Property Stage() As Integer Implements ITextureResource.Stage
        Get
            Return TextureStage1.Stage
        End Get
        Set(ByVal value As Integer)
            TextureStage1.Stage = value
        End Set
    End Property
    Property TextureStage() As TextureStage Implements ITextureResource.TextureStage
        Get
            Return TextureStage1
        End Get
        Set(ByVal value As TextureStage)
            TextureStage1 = value
        End Set
    End Property
    Public ReadOnly Property Created() As Boolean Implements IResource.Created
        Get
            Return Created1
        End Get
    End Property
    ''' <summary>
    ''' Order matters here. NewHelper throws if the core is not ready, then the texture is
    ''' registered under name1 once, and the old texture is freed only after the file is found, so a
    ''' missing file leaves the earlier texture in place.
    ''' </summary>
    Public Sub Create() Implements IResource.Create
        If NewHelper() Then
            Try
                If FilePathCopy Is Nothing Then
                    Throw (New Nimbus.TextureException("File path is not a valid path."))
                End If
                ' IsRegistered guards against registering the same object twice when Create is
                ' called again through Reload.
                If ResourceManager.IsRegistered(Me) = False Then StrongInternals.CoreReference.ResourceManager1.RegisterTexture(Me, name1)
                If System.IO.File.Exists(FilePathCopy) Then
                    Free()
                    ' FilterCopy is passed as both the image filter and the mip filter.
                    Texture1 = Direct3D.TextureLoader.FromVolumeFile(StrongInternals.CoreReference.Direct3DDevice, FilePathCopy, WidthCopy, HeightCopy, DepthCopy, MipLevelsCopy, UsageCopy, FormatCopy, PoolCopy, FilterCopy, FilterCopy, TransparentColorCopy, Info)
                    desc = Texture1.GetLevelDescription(0)
                Else
                    Throw (New Nimbus.TextureException("Texture Create Exception: File ''" & FilePathCopy & "''  was not found."))
                End If
            Catch pNotFoundException As Microsoft.DirectX.Direct3D.NotFoundException
                Throw (New Nimbus.TextureException("Texture Create Exception: File " & FilePathCopy & "  was not found."))
            Catch pConflictingTexturePaletteException As Microsoft.DirectX.Direct3D.ConflictingTexturePaletteException
                Throw (New Nimbus.TextureException("Texture Create Exception: Conflicting Texture Palette"))
            Catch pConflictingTextureFilterException As Microsoft.DirectX.Direct3D.ConflictingTextureFilterException
                Throw (New Nimbus.TextureException("Texture Create Exception: Conflicting Texture Filter"))
            Catch pOutOfVideoMemoryException As Microsoft.DirectX.Direct3D.OutOfVideoMemoryException
                Throw (New Nimbus.TextureException("Texture Create Exception: This Computer is Out of Video Memory"))
            Catch pWrongTextureFormatException As Microsoft.DirectX.Direct3D.WrongTextureFormatException
                Throw (New Nimbus.TextureException("Texture Create Exception: File Format not Supported"))
            Catch pUnsupportedTextureFilterException As Microsoft.DirectX.Direct3D.UnsupportedTextureFilterException
                Throw (New Nimbus.TextureException("Texture Create Exception: Texture Filter not Supported"))
            Catch pGraphicsException As Microsoft.DirectX.Direct3D.GraphicsException
                Throw (New Nimbus.TextureException("Texture Create Exception: Unknown Exception"))
            Catch pDirect3DXException As Microsoft.DirectX.Direct3D.Direct3DXException
                ' The error string is compared to tell an out-of-video-memory failure apart; any
                ' other D3DX failure gets the Usage and Pool conflict hint.
                If pDirect3DXException.ErrorString = "D3DERR_OUTOFVIDEOMEMORY" Then
                    Throw (New Nimbus.TextureException("Texture Create Exception: This Computer is Out of Video Memory"))
                Else
                    Throw (New Nimbus.TextureException("Texture Create Exception: Unknown Exception." & vbCrLf _
                    & "Check Usage and Pool Conflict. This are some provable couse:" & vbCrLf _
                    & "Usage.AutoGenerateMipMap is invalid with Pool.SystemMemory " & vbCrLf _
                    & "Usage.Dynamic is invalid with Pool.Managed" & vbCrLf _
                    & "No usage other then ""None"" is allowed with Pool.Scratch"))
                End If
            Catch pArgumentException As System.ArgumentException
                Throw (New Nimbus.TextureException("Texture Create Exception: Unknown Exception"))
            End Try
            ' Any exception leaves through the Throw statements above before reaching this update,
            ' so Created1 changes only after a completed load.
            If Texture1 Is Nothing Then
                Created1 = False
            Else
                Created1 = True
            End If
        Else
            Created1 = False
        End If
    End Sub
    ''' <summary>
    ''' Throws NimbusNotInitialized when the core is missing or not Created. Format.Unknown skips
    ''' the capability check and lets the loader take the file's format, while any other format must
    ''' appear in the card's VolumeTextureFormatCaps or a TextureException is thrown.
    ''' </summary>
    Private Function NewHelper() As Boolean
        If StrongInternals.CoreReference Is Nothing Then
            Throw (New NimbusNotInitialized("Texture Resources need the Nimbus Core to be initialized before they can be created."))
        Else
            If StrongInternals.CoreReference.Created Then
                If FormatCopy = Direct3D.Format.Unknown Then Return True
                If StrongInternals.CoreReference.CoreCapabilities.GeneralTextureCapabilities.VolumeTextureFormatCaps.Contains(FormatCopy) = False Then _
                  Throw (New TextureException("Texture Format: " & FormatCopy.ToString & " Not supported for this resource type by the Graphic card."))
                Return True
            Else
                Throw (New NimbusNotInitialized("Texture Resources need the Nimbus Core to be initialized before they can be created."))
            End If
        End If
        Return False
    End Function

#Region "Constructor"
    Public Sub New()
    End Sub
    ''' <summary>
    ''' A volume texture that Create loads from FilePath whole, registered under Name.
    ''' </summary>
    Public Sub New(ByVal FilePath As String, ByVal Name As String)
        ' Zero sizes and mip count, with Format.Unknown, let the D3DX loader take dimensions and
        ' format from the file and build a full mip chain.
        Me.New(FilePath, 0, 0, 0, 0, Direct3D.Usage.None, Direct3D.Format.Unknown, Direct3D.Pool.Managed, Direct3D.Filter.Linear, Name)
    End Sub
    ''' <summary>
    ''' A volume texture that Create loads from FilePath with these settings, TransparentColor as
    ''' its colour key.
    ''' </summary>
    Public Sub New(ByVal FilePath As String, ByVal Width As Integer, ByVal Height As Integer, ByVal Depth As Integer, ByVal TransparentColor As Drawing.Color, ByVal Usage As Usage, ByVal Pool As Pool, ByVal Format As Format, ByVal Filter As Filter, ByVal Name As String)
        ' This overload takes Pool before Format but forwards them in Format, Pool order, and
        ' fixes MipLevels at 0.
        Me.New(FilePath, Width, Height, Depth, 0, Usage, Format, Pool, Filter, Name)
        ' ToArgb gives the 32-bit colour that the loader compares texels against when applying the
        ' colour key.
        TransparentColorCopy = TransparentColor.ToArgb
    End Sub
    ''' <summary>
    ''' A volume texture that Create loads from FilePath with these settings and no colour key.
    ''' </summary>
    Public Sub New(ByVal FilePath As String, ByVal Width As Integer, ByVal Height As Integer, ByVal Depth As Integer, ByVal MipLevels As Integer, ByVal Usage As Usage, ByVal Format As Format, ByVal Pool As Pool, ByVal Filter As Filter, ByVal Name As String)
        FilePathCopy = FilePath
        WidthCopy = Width
        HeightCopy = Height
        DepthCopy = Depth
        MipLevelsCopy = MipLevels
        UsageCopy = Usage
        FormatCopy = Format
        PoolCopy = Pool
        FilterCopy = Filter
        name1 = Name
    End Sub
    ''' <summary>
    ''' An empty volume texture made on the core's device at once and registered under Name; the
    ''' caller fills it and sets it created.
    ''' </summary>
    Public Sub New(ByVal Width As Integer, ByVal Height As Integer, ByVal Depth As Integer, ByVal MipLevels As Integer, ByVal Usage As Usage, ByVal Format As Format, ByVal Pool As Pool, ByVal Name As String)
        ' Filter.None is stored because this texture is never loaded from a file; creating the
        ' texture here needs the core's device to exist already.
        Me.New(Nothing, Width, Height, Depth, MipLevels, Usage, Format, Pool, Direct3D.Filter.None, Name)
        Texture1 = New Direct3D.VolumeTexture(StrongInternals.CoreReference.Direct3DDevice, Width, Height, Depth, MipLevels, Usage, Format, Pool)
        desc = Texture1.GetLevelDescription(0)
        If ResourceManager.IsRegistered(Me) = False Then StrongInternals.CoreReference.ResourceManager1.RegisterTexture(Me, name1)
    End Sub
    ''' <summary>
    ''' A volume texture made as the empty one above and filled by the texture shader.
    ''' </summary>
    Public Sub New(ByVal Shader As Direct3D.TextureShader, ByVal Width As Integer, ByVal Height As Integer, ByVal Depth As Integer, ByVal MipLevels As Integer, ByVal Usage As Usage, ByVal Format As Format, ByVal Pool As Pool, ByVal Name As String)
        Me.New(Width, Height, Depth, MipLevels, Usage, Format, Pool, Name)
        ' FillTexture runs the shader for every texel; this is the one constructor that marks the
        ' texture created itself.
        Direct3D.TextureLoader.FillTexture(Texture1, Shader)
        Created1 = True
    End Sub
    ''' <summary>
    ''' Registers under an empty name and loads at once, so a failed load reaches the caller as an
    ''' exception rather than as an unloaded object.
    ''' </summary>
    Public Shared Function FromFile(ByVal FilePath As String) As VolumeTexture
        FromFile = New Nimbus.VolumeTexture(FilePath, "")
        FromFile.Create()
    End Function
#End Region

    ''' <summary>
    ''' Hands back the inner texture, which is Nothing after Free; a Nothing Source throws
    ''' NullReferenceException.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal Source As VolumeTexture) As Direct3D.VolumeTexture
        Return Source.Texture1
    End Operator
    ''' <summary>
    ''' Wraps the given texture as it is, with no file path, no ResourceManager registration and an
    ''' empty Description, and marks it Created.
    ''' </summary>
    Public Shared Narrowing Operator CType(ByVal Source As Direct3D.VolumeTexture) As VolumeTexture
        Dim Result As New VolumeTexture()

        Result.Texture1 = Source
        Result.Created1 = True

        Return Result
    End Operator

#Region "Constructor"

    ''' <summary>
    ''' The defaults pair Usage.Dynamic with Pool.Default and Format.Unknown, so the format comes
    ''' from the file and still passes NewHelper.
    ''' </summary>
    Public Shared Function FromFile(ByVal FilePath As String, ByVal Width As Integer, ByVal Height As Integer, ByVal Depth As Integer, _
                                    ByVal TransparentColor As Drawing.Color, Optional ByVal Usage As Usage = Direct3D.Usage.Dynamic, _
                                    Optional ByVal Format As Format = Direct3D.Format.Unknown, Optional ByVal Pool As Pool = Direct3D.Pool.Default, Optional ByVal Filter As Filter = Direct3D.Filter.Linear) _
                                    As VolumeTexture
        FromFile = New Nimbus.VolumeTexture(FilePath, Width, Height, Depth, TransparentColor, Usage, Pool, Format, Filter, "")
        FromFile.Create()
    End Function
    Public Shared Function FromFile(ByVal FilePath As String, ByVal Width As Integer, ByVal Height As Integer, ByVal Depth As Integer, _
                                    Optional ByVal MipLevels As Integer = 0, Optional ByVal Usage As Usage = Direct3D.Usage.Dynamic, _
                                    Optional ByVal Format As Format = Direct3D.Format.Unknown, Optional ByVal Pool As Pool = Direct3D.Pool.Default, Optional ByVal Filter As Filter = Direct3D.Filter.Linear) _
                                    As VolumeTexture
        FromFile = New Nimbus.VolumeTexture(FilePath, Width, Height, Depth, MipLevels, Usage, Format, Pool, Filter, "")
        FromFile.Create()
    End Function

    ''' <summary>
    ''' Returns Nothing when the device is Nothing; the overloads below do not check the device.
    ''' </summary>
    Public Shared Function FromFileEx(ByVal FilePath As String) As Direct3D.VolumeTexture
        If Not StrongInternals.CoreReference.Direct3DDevice Is Nothing Then
            FromFileEx = Direct3D.TextureLoader.FromVolumeFile(StrongInternals.CoreReference.Direct3DDevice, FilePath)
        End If
    End Function
    Public Shared Function FromFileEx(ByVal FilePath As String, ByVal Width As Integer, ByVal Height As Integer, ByVal Depth As Integer, _
                                      ByVal TransparentColor As Drawing.Color, Optional ByVal MipLevels As Integer = 0, _
                                      Optional ByVal Usage As Usage = Direct3D.Usage.Dynamic, Optional ByVal Format As Format = Direct3D.Format.Unknown, _
                        Optional ByVal Pool As Pool = Direct3D.Pool.Default, Optional ByVal Filter As Filter = Direct3D.Filter.Linear) As Direct3D.VolumeTexture
        ' Filter is used for both image and mip filtering, as in Create.
        FromFileEx = Direct3D.TextureLoader.FromVolumeFile(StrongInternals.CoreReference.Direct3DDevice, FilePath, Width, Height, Depth, MipLevels, _
                                                     Usage, Format, Pool, Filter, Filter, TransparentColor.ToArgb)
    End Function
    Public Shared Function FromFileEx(ByVal FilePath As String, ByVal Width As Integer, ByVal Height As Integer, ByVal Depth As Integer, _
                                      Optional ByVal MipLevels As Integer = 0, _
                                      Optional ByVal Usage As Usage = Direct3D.Usage.Dynamic, Optional ByVal Format As Format = Direct3D.Format.Unknown, _
                        Optional ByVal Pool As Pool = Direct3D.Pool.Default, Optional ByVal Filter As Filter = Direct3D.Filter.Linear) As Direct3D.VolumeTexture
        ' Passes 0 as the colour key, as the constructor without a colour key does.
        FromFileEx = Direct3D.TextureLoader.FromVolumeFile(StrongInternals.CoreReference.Direct3DDevice, FilePath, Width, Height, Depth, MipLevels, _
                                                     Usage, Format, Pool, Filter, Filter, &H0)
    End Function
    ''' <summary>
    ''' Passes this texture to the ResourceManager's UseTexture without checking Created.
    ''' </summary>
    Public Sub Render()
        StrongInternals.CoreReference.ResourceManager1.UseTexture(Me)
    End Sub
    ''' <summary>
    ''' Create frees the old texture and reads the file again with the stored settings.
    ''' </summary>
    Public Sub Reload()
        Create()
    End Sub
    ''' <summary>
    ''' Disposes only a texture not yet disposed and drops the reference; Created1 is left as it
    ''' was.
    ''' </summary>
    Public Sub Free() Implements IResource.Free
        If Not Texture1 Is Nothing Then
            If Texture1.Disposed = False Then Texture1.Dispose()
            Texture1 = Nothing
        End If
    End Sub
#End Region
    Private disposedValue As Boolean
    ''' <summary>
    ''' Only the first call releases anything. Assigning Nothing to the value-type fields resets
    ''' them to 0 or the first enum value, while Name, Stage and the registration are kept.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            Me.Free()
            Me.FilePathCopy = Nothing
            Me.WidthCopy = Nothing
            Me.HeightCopy = Nothing
            Me.MipLevelsCopy = Nothing
            Me.UsageCopy = Nothing
            Me.FormatCopy = Nothing
            Me.PoolCopy = Nothing
            Me.FilterCopy = Nothing
            Me.TransparentColorCopy = Nothing
            Me.FileFormatCopy = Nothing
        End If
        Me.disposedValue = True
    End Sub
    ''' <summary>
    ''' Locks the whole box of the given mip level; each call must be matched by UnlockLockLevel
    ''' with the same Level before the texture is used for drawing.
    ''' </summary>
    Public Function LockLevel(Optional ByVal Level As Integer = 0, Optional ByVal _readonly As Boolean = False) As GraphicsStream
        If _readonly Then
            LockLevel = Texture1.LockBox(Level, LockFlags.ReadOnly)
        Else
            LockLevel = Texture1.LockBox(Level, LockFlags.None)
        End If
    End Function
    Public Sub UnlockLockLevel(Optional ByVal Level As Integer = 0)
        Texture1.UnlockBox(Level)
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public ReadOnly Property Disposed() As Boolean Implements IResource.Disposed
        Get
            Return Me.disposedValue
        End Get
    End Property

    ''' <summary>
    ''' Private implementation of IResource.Enabled, reachable only through the interface; it always
    ''' reads False and ignores writes.
    ''' </summary>
    Private Property Enabled() As Boolean Implements IResource.Enabled
        Get
            Return False
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    Public Event Loading As IResource.LoadingEventHandler Implements IResource.Loading
    Public Property Name() As String Implements ITextureResource.Name
        Get
            Return name1
        End Get
        Friend Set(ByVal value As String)
            name1 = value
        End Set
    End Property

    Public Property Filter() As Filter Implements ITextureResource.Filter
        Get
            Return FilterCopy
        End Get
        Set(ByVal value As Filter)
            FilterCopy = value
        End Set
    End Property
    Public Property Format() As Format Implements ITextureResource.Format
        Get
            Return FormatCopy
        End Get
        Set(ByVal value As Format)
            FormatCopy = value
        End Set
    End Property
    Public Property Pool() As Pool Implements ITextureResource.Pool
        Get
            Return PoolCopy
        End Get
        Set(ByVal value As Pool)
            PoolCopy = value
        End Set
    End Property
    Public Property Usage() As Usage Implements ITextureResource.Usage
        Get
            Return UsageCopy
        End Get
        Set(ByVal value As Usage)
            UsageCopy = value
        End Set
    End Property

    ''' <summary>
    ''' Level selects a depth slice of mip level 0, not a mip level. The slice is copied without
    ''' filtering into a one-slice X8R8G8B8 system-memory volume, read back as Width*Height integers
    ''' and written into a new 2D texture. For a 64x64x16 volume, Level 3 copies the box from depth
    ''' 3 to 4, which is 4096 texels. Any exception is swallowed, so an out-of-range Level fails in
    ''' FromVolume before the 2D texture exists and Nothing is returned.
    ''' </summary>
    Public Function GetSurface(ByVal Level As Integer) As Texture
        Dim VolumeDesc As VolumeDescription = Texture1.GetLevelDescription(0)
        Dim VolumeRect As New Direct3D.Box
        VolumeRect.Left = 0
        VolumeRect.Right = VolumeDesc.Width
        VolumeRect.Bottom = VolumeDesc.Height
        VolumeRect.Front = Level
        VolumeRect.Back = Level + 1
        VolumeRect.Top = 0
        Dim L As New LockedBox
        Dim thistex As Texture = Nothing
        Dim Texels() As Integer = Nothing
        Dim SrcS As GraphicsStream = Nothing
        Dim D3D As Direct3D.VolumeTexture = Nothing
        Try
            Dim SrcV As Direct3D.Box
            SrcV.Back = 0 + 1
            SrcV.Front = 0
            SrcV.Bottom = VolumeDesc.Height
            SrcV.Left = 0
            SrcV.Top = 0
            SrcV.Right = VolumeDesc.Width
            ' A lockable system-memory copy in a fixed 32-bit format allows the texels to be read
            ' as plain integers whatever the source format.
            D3D = New Direct3D.VolumeTexture(StrongInternals.CoreReference.DeviceVar, VolumeDesc.Width, VolumeDesc.Height, 1, 1, Direct3D.Usage.None, Direct3D.Format.X8R8G8B8, Direct3D.Pool.SystemMemory)
            Direct3D.VolumeLoader.FromVolume(D3D.GetVolumeLevel(0), SrcV, Me.Texture1.GetVolumeLevel(0), VolumeRect, Direct3D.Filter.None, 0)
            Texels = CType(D3D.LockBox(GetType(Integer), 0, SrcV, Direct3D.LockFlags.ReadOnly, VolumeDesc.Width * VolumeDesc.Height), Integer())
            ' Same format as the temporary volume, so the integers are copied without conversion;
            ' Usage and Pool come from the source volume's description.
            thistex = Texture.InitializeEmptyTexture(Direct3D.Format.X8R8G8B8, VolumeDesc.Width, VolumeDesc.Height, 1, VolumeDesc.Usage, VolumeDesc.Pool, "Unknamed")
            SrcS = CType(thistex.D3DTexture, Direct3D.Texture).LockRectangle(0, Direct3D.LockFlags.None)
            SrcS.Position = 0
            SrcS.Write(Texels)
            SrcV = New Microsoft.DirectX.Direct3D.Box()
            VolumeDesc = New Microsoft.DirectX.Direct3D.VolumeDescription()
        Catch ex As Exception
        Finally
            ' Each cleanup step has its own Try so that a failed unlock does not stop the
            ' temporary volume from being disposed.
            Try
                If Not thistex Is Nothing Then
                    CType(thistex.D3DTexture, Direct3D.Texture).UnlockRectangle(0)
                End If
            Catch ex As Exception
            End Try
            Try
                If Not D3D Is Nothing Then
                    Try
                        D3D.UnlockBox(0)
                    Catch pUnlockException As Exception
                    End Try
                    Texels = Nothing
                    D3D.Dispose()
                    D3D = Nothing
                End If
                SrcS.Close()
                SrcS.Dispose()
                SrcS = Nothing
                L = New LockedBox
                VolumeRect = New Direct3D.Box
            Catch ex As Exception
            End Try
        End Try
        Return thistex
    End Function
    ''' <summary>
    ''' Always writes DDS, whatever extension the file name has.
    ''' </summary>
    Public Sub Save(ByVal [File] As String) Implements ITextureResource.Save
        Direct3D.TextureLoader.Save([File], Direct3D.ImageFileFormat.Dds, Texture1)
    End Sub

End Class
#End Region
#End Region
