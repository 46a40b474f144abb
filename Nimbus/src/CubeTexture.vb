' Wraps a Direct3D cube texture as an engine texture resource, keeping the load options until
' Create builds the device object from a cube-map file through D3DX. Create checks that the core
' is initialized, registers the instance with the core's resource manager, checks the requested
' format against the card's cube-texture formats, loads the file and then replaces the stored
' description with that of the created level 0. Free disposes the device texture and unloads the
' resource from the manager by its handle, and Dispose and Reload go through Free and Create. A
' separate constructor makes an empty cube texture at once, whose faces are then copied in with
' SetSurface and read back as surfaces or as flat textures.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D
Imports System.Drawing
Imports System.IO

Partial Public Class CubeTexture
    Implements ITextureResource


#Region "ITextureResource Interface Implementation"
    '#############################################################################################################
    '############################### ITextureResource Interface Implementation ###################################
    '#############################################################################################################

#Region "D3D Objects"
    '==============================================================================
    '--------------------------------D3D Objects-----------------------------------
    '==============================================================================

    'The Base texture for D3D
    Friend Texture1 As Microsoft.DirectX.Direct3D.CubeTexture

    'All of the options specified when the texture was loaded
    'from a file, commonly calld the Create Option block
    Friend FilePathCopy As String
    ''' <summary>
    ''' Edge length of each face passed to D3DX; 0 lets the size come from the file.
    ''' </summary>
    Friend SizeCopy As Integer
    ''' <summary>
    ''' Mip levels to create; 0 asks D3DX for the whole chain down to 1x1, so a 256-pixel face gets
    ''' 9 levels (256, 128, 64, 32, 16, 8, 4, 2, 1).
    ''' </summary>
    Friend MipLevelsCopy As Integer
    ''' <summary>
    ''' Used as both the image filter and the mip filter when loading, but not by SetSurface, which
    ''' takes its own filter.
    ''' </summary>
    Friend FilterCopy As Filter
    ''' <summary>
    ''' Colour key as an ARGB integer; 0 turns colour keying off in the D3DX load, and the
    ''' constructors that take no colour leave it at 0.
    ''' </summary>
    Friend TransparentColorCopy As Integer
    ''' <summary>
    ''' Set at the end of Create from whether a texture exists, and set to True at once by the
    ''' empty-texture constructor and by the conversion from a D3D cube texture.
    ''' </summary>
    Friend Created1 As Boolean
    Friend Requirements As CubeTextureRequirements
    ''' <summary>
    ''' Filled by the D3DX load with the source file's image information.
    ''' </summary>
    Friend Info As ImageInformation

    'The Object that represents the stage of the texture
    Friend Sampler As TextureStage

    '==============================================================================
    '------------------------------General Properites------------------------------
    '==============================================================================

    Private name1 As String
    ''' <summary>
    ''' Handle that Free uses to unload this resource from the resource manager.
    ''' </summary>
    Friend hndl As TextureHandle
    ''' <summary>
    ''' Before Create this carries only the requested Usage, Format and Pool; after a load it is
    ''' replaced by the created level-0 description, so width, height and the real format become
    ''' available.
    ''' </summary>
    Friend DESC As SurfaceDescription

    Public ReadOnly Property Description() As SurfaceDescription
        Get
            Return DESC
        End Get
    End Property

    Public Property TextureHandle() As TextureHandle Implements ITextureResource.TextureHandle
        Get
            Return hndl
        End Get
        Friend Set(ByVal Value As TextureHandle)
            hndl = Value
        End Set
    End Property

#End Region

#Region "File and handling info"
    '==============================================================================
    '---------------------------File and handling info-----------------------------
    '==============================================================================

    Public ReadOnly Property FileDirectory() As String Implements ITextureResource.FileDirectory
        Get
            ' Nothing and "" both compare equal to "" here, so either gives "". A relative
            ' path is resolved against the current directory, and the folder that holds the
            ' file is returned.
            If FilePathCopy <> "" Then
                ' Only ArgumentException, raised for illegal path characters, is turned into an
                ' empty string; other exceptions from these calls reach the caller.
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
    Public ReadOnly Property FileName() As String Implements ITextureResource.FileName
        Get
            If FilePathCopy <> "" Then
                Try
                    ' Only the last path segment is returned, so "maps\sky.dds" gives "sky.dds";
                    ' the file does not have to exist.
                    Return Path.GetFileName(FilePathCopy)
                Catch ex As ArgumentException
                    Return ""
                End Try
            Else
                Return ""
            End If
        End Get
    End Property

    Public Property FilePath() As String Implements ITextureResource.FilePath
        Get
            Return Me.FilePathCopy
        End Get
        Set(ByVal value As String)
            ' Setting the path does not reload anything; the new file is read on the next Create
            ' or Reload.
            Me.FilePathCopy = value
        End Set
    End Property

#End Region

#Region "Create and Free texture resource"
    '==============================================================================
    '------------------------------Create and Free texture resource----------------
    '==============================================================================

    Public Property D3DTexture() As Microsoft.DirectX.Direct3D.BaseTexture Implements ITextureResource.D3DTexture
        Get
            Return Texture1
        End Get
        Set(ByVal value As Microsoft.DirectX.Direct3D.BaseTexture)
            ' Any BaseTexture can be assigned, but Texture1 is typed as a cube texture, so a value
            ' that is not one fails the conversion at run time.
            Me.Texture1 = value
        End Set
    End Property

    Public Property Stage() As Integer Implements ITextureResource.Stage
        Get
            ' Reads through Sampler, so it throws a NullReferenceException until a TextureStage
            ' has been assigned.
            Return Sampler.Stage
        End Get
        Set(ByVal value As Integer)
            Sampler.Stage = value
        End Set
    End Property

    Public Property TextureStage() As TextureStage Implements ITextureResource.TextureStage
        Get
            Return Sampler
        End Get
        Set(ByVal value As TextureStage)
            Sampler = value
        End Set
    End Property

    Public ReadOnly Property Created() As Boolean Implements IResource.Created
        Get
            Return Created1
        End Get
    End Property

    Private Function NewHelper() As Boolean
        ' An Unknown format lets D3DX take the format from the file, so there is nothing to check
        ' against the card yet.
        If Me.DESC.Format = Microsoft.DirectX.Direct3D.Format.Unknown Then
            Return True
        End If

        ' Every path here either returns True or throws: a missing core, an uninitialized core and
        ' a format absent from the card's cube-texture format list each end in an exception.
        If IsNothing(StrongInternals.CoreReference) = False Then
            If StrongInternals.CoreReference.Created = True Then
                If (StrongInternals.CoreReference.CoreCapabilities.GeneralTextureCapabilities.CubeTextureFormatCaps.Contains(Me.DESC.Format)) = False Then
                    Throw New TextureException("Texture Format: " & Me.DESC.Format.ToString & " Not supported for this resource type by the Graphic card.")
                Else
                    Return True
                End If
            Else
                Throw New NimbusNotInitialized("Texture Resources need the Nimbus Core to be initialized before they can be created.")
            End If
        Else
            Throw New NimbusNotInitialized("Texture Resources need the Nimbus Core to be initialized before they can be created.")
        End If

    End Function

    ''' <summary>
    ''' Rebuilds the texture from the stored options, in this order: any existing texture is freed,
    ''' the core must be created, the instance is registered under name1 if the manager does not
    ''' know it yet, and NewHelper must pass before the file is read.
    ''' </summary>
    Public Sub Create() Implements IResource.Create

        'Check if the resource was created previusly and freed before.
        If Me.Created = True Then
            ' Frees the old device texture before loading, so the previous one is disposed and
            ' unloaded before it is replaced.
            Free()
        End If

        'Create the resource
        If IsNothing(StrongInternals.CoreReference) = True OrElse StrongInternals.CoreReference.Created = False Then
            Throw New NimbusNotInitialized("Texture Resources need the Nimbus Core to be initialized before they can be created.")
        End If
        If ResourceManager.IsRegistered(Me) = False Then
            ' Registration uses the current Name, so Name has to be set before the first Create if
            ' the resource is to be registered under it.
            StrongInternals.CoreReference.ResourceManager1.RegisterTexture(Me, name1)
        End If

        If NewHelper() = True Then
            Try
                ' This TextureException is not among the types caught below, so it reaches the
                ' caller unchanged; a texture made by the empty-texture constructor hits it on
                ' Create or Reload.
                If FilePathCopy Is Nothing Then Throw New TextureException("File path is not a valid path.")
                If File.Exists(FilePathCopy) Then
                    ' A size, mip count or format left at 0 or Unknown is taken from the file by
                    ' D3DX; FilterCopy serves as both image and mip filter, and Info receives the
                    ' file's details.
                    Texture1 = TextureLoader.FromCubeFile(StrongInternals.CoreReference.Direct3DDevice, FilePathCopy, SizeCopy, MipLevelsCopy, DESC.Usage, DESC.Format, DESC.Pool, FilterCopy, FilterCopy, TransparentColorCopy, Info)
                    ' From here on, the stored Format, Usage, Pool and size are those the device
                    ' actually made, so an Unknown request becomes the file's format, which the
                    ' next Create then checks against the caps.
                    DESC = Texture1.GetLevelDescription(0)
                Else
                    Throw New TextureException("Texture Create Exception: File ''" & FilePathCopy & "''  was not found.")
                End If
            Catch ex As NotFoundException
                ' Each D3D failure becomes a TextureException with a fixed message, without the
                ' original exception attached; the clauses are tried in order, so the first
                ' matching type wins.
                Throw New TextureException("Texture Create Exception: File " & FilePathCopy & "  was not found.")
            Catch ex As ConflictingTexturePaletteException
                Throw New TextureException("Texture Create Exception: Conflicting Texture Palette")
            Catch ex As ConflictingTextureFilterException
                Throw New TextureException("Texture Create Exception: Conflicting Texture Filter")
            Catch ex As OutOfVideoMemoryException
                Throw New TextureException("Texture Create Exception: This Computer is Out of Video Memory")
            Catch ex As WrongTextureFormatException
                Throw New TextureException("Texture Create Exception: File Format not Supported")
            Catch ex As UnsupportedTextureFilterException
                Throw New TextureException("Texture Create Exception: Texture Filter not Supported")
            Catch ex As GraphicsException
                Throw New TextureException("Texture Create Exception: Unknown Exception")
            Catch ex As Direct3DXException
                ' Only this error string gets the video-memory message; any other D3DX error gets
                ' the hint about Usage and Pool combinations.
                If ex.ErrorString = "D3DERR_OUTOFVIDEOMEMORY" Then
                    Throw New TextureException("Texture Create Exception: This Computer is Out of Video Memory")
                End If
                Throw New TextureException("Texture Create Exception: Unknown Exception." & vbCrLf & "Check Usage and Pool Conflict. This are some provable couse:" & vbCrLf & "Usage.AutoGenerateMipMap is invalid with Pool.SystemMemory " & vbCrLf & "Usage.Dynamic is invalid with Pool.Managed" & vbCrLf & "No usage other then ""None"" is allowed with Pool.Scratch")
            Catch ex As ArgumentException
                Throw New TextureException("Texture Create Exception: Unknown Exception")
            End Try
            ' Reached only when the load did not throw.
            If Texture1 Is Nothing Then
                Created1 = False
            Else
                Created1 = True
            End If
        Else
            Created1 = False
        End If
    End Sub


    Public Sub Reload()
        ' Create already frees an existing texture, so a reload picks up any changed path or
        ' options.
        Create()
    End Sub

    ''' <summary>
    ''' Leaves every option at its default, including an Unknown format; the conversion from a D3D
    ''' cube texture uses this constructor.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' A cube texture that Create loads from FilePath with these settings and no colour key.
    ''' </summary>
    Public Sub New(ByVal FilePath As String, Optional ByVal Size As Integer = 0, Optional ByVal MipLevels As Integer = 0, Optional ByVal Usage As Usage = Microsoft.DirectX.Direct3D.Usage.None, Optional ByVal Format As Format = Microsoft.DirectX.Direct3D.Format.Unknown, Optional ByVal Pool As Pool = Microsoft.DirectX.Direct3D.Pool.Managed, Optional ByVal Filter As Filter = Microsoft.DirectX.Direct3D.Filter.Linear)
        ' Only stores the options; nothing touches the device until Create.
        FilePathCopy = FilePath
        SizeCopy = Size
        MipLevelsCopy = MipLevels
        FilterCopy = Filter
        DESC.Usage = Usage
        DESC.Format = Format
        DESC.Pool = Pool
    End Sub
    ''' <summary>
    ''' As above, with TransparentColor as the colour key and every level of mipmaps.
    ''' </summary>
    Public Sub New(ByVal FilePath As String, ByVal Size As Integer, ByVal TransparentColor As Color, ByVal Usage As Usage, ByVal Pool As Pool, ByVal Format As Format, ByVal Filter As Filter)
        Me.New(FilePath, Size, 0, Usage, Format, Pool, Filter)
        ' ToArgb packs alpha, red, green and blue into the single integer used as the D3DX colour
        ' key.
        TransparentColorCopy = TransparentColor.ToArgb
    End Sub
    ''' <summary>
    ''' An empty cube texture of Size pixels a face, made on the core's device at once and registered
    ''' as InitializeEmptyTexture registers a flat one; its faces are filled with SetSurface.
    ''' </summary>
    Public Sub New(ByVal Format As Format, ByVal Size As Integer, ByVal Usage As Usage, ByVal Pool As Pool)
        ' The path is Nothing, with one mip level and no filter, since nothing is loaded from a
        ' file.
        Me.New(Nothing, Size, 1, Usage, Format, Pool, Microsoft.DirectX.Direct3D.Filter.None)
        ' Uses the core's device directly, with no check, so the core must already be created;
        ' Size is the edge length of every face.
        Texture1 = New Microsoft.DirectX.Direct3D.CubeTexture(StrongInternals.CoreReference.Direct3DDevice, Size, 1, Usage, Format, Pool)
        DESC = Texture1.GetLevelDescription(0)
        Created1 = True
        ' Registered with name1, which is still Nothing here because nothing in construction sets
        ' it.
        StrongInternals.CoreReference.ResourceManager1.RegisterTexture(Me, name1)
    End Sub

    Public Shared Function FromFile(ByVal FilePath As String) As CubeTexture
        ' Any exception from Create propagates, so no half-made texture is returned.
        Dim RTexture As New CubeTexture(FilePath)
        RTexture.Create()
        Return RTexture
    End Function

    Public Shared Narrowing Operator CType(ByVal Source As CubeTexture) As Microsoft.DirectX.Direct3D.CubeTexture
        ' Gives Nothing for a texture that has not been created.
        Return Source.Texture1
    End Operator

    Public Shared Narrowing Operator CType(ByVal Source As Microsoft.DirectX.Direct3D.CubeTexture) As CubeTexture
        ' The wrapper takes over the given texture, so Free or Dispose on it disposes Source; it
        ' is not registered with the resource manager, and its DESC and options stay at their
        ' defaults.
        Dim TTexture As New CubeTexture
        TTexture.Texture1 = Source
        TTexture.Created1 = True
        Return TTexture
    End Operator

    Public Shared Function FromFile(ByVal FilePath As String, ByVal Size As Integer, ByVal TransparentColor As Color, Optional ByVal Usage As Usage = Microsoft.DirectX.Direct3D.Usage.None, Optional ByVal Format As Format = Microsoft.DirectX.Direct3D.Format.Unknown, Optional ByVal Pool As Pool = Microsoft.DirectX.Direct3D.Pool.Managed, Optional ByVal Filter As Filter = Microsoft.DirectX.Direct3D.Filter.Linear) As CubeTexture
        Dim RTexture As New CubeTexture(FilePath, Size, TransparentColor, Usage, Pool, Format, Filter)
        RTexture.Create()
        Return RTexture
    End Function

    Public Shared Function FromFile(ByVal FilePath As String, ByVal Size As Integer, Optional ByVal MipLevels As Integer = 0, Optional ByVal Usage As Usage = Microsoft.DirectX.Direct3D.Usage.None, Optional ByVal Format As Format = Microsoft.DirectX.Direct3D.Format.Unknown, Optional ByVal Pool As Pool = Microsoft.DirectX.Direct3D.Pool.Managed, Optional ByVal Filter As Filter = Microsoft.DirectX.Direct3D.Filter.Linear) As CubeTexture
        Dim RTexture As New CubeTexture(FilePath, Size, MipLevels, Usage, Format, Pool, Filter)
        RTexture.Create()
        Return RTexture
    End Function

#End Region

    Public Sub Render()
        ' Hands this texture to the core's resource manager, so the core reference must be set.
        StrongInternals.CoreReference.ResourceManager1.UseTexture(Me)
    End Sub

#End Region

#Region "IResource Interface Implementation"
    '#############################################################################################################
    '################################ IResource Interface Implementation #########################################
    '#############################################################################################################


    Public Sub Free() Implements IResource.Free
        ' Skips disposing a texture that was already disposed elsewhere, such as a wrapped Source.
        If Not IsNothing(Me.Texture1) Then
            If Me.Texture1.Disposed = False Then
                Me.Texture1.Dispose()
            End If
            Me.Texture1 = Nothing
        End If
        ' Unloading goes by TextureHandle, so the handle must still identify this resource at this
        ' point.
        If ResourceManager.IsRegistered(Me) = True Then StrongInternals.CoreReference.ResourceManager1.UnloadResource(Me.TextureHandle)

    End Sub

    ''' <summary>Whether or not this resource has been disposed.</summary>
    Private disposedValue As Boolean
    Public ReadOnly Property Disposed() As Boolean Implements IResource.Disposed
        Get
            Return disposedValue
        End Get
    End Property

    ''' <summary>Disposes of this resource and suppresses finalization.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>Frees the resource once.</summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' Free runs at most once through this path; a call with disposing False only marks the
        ' resource as disposed.
        If Not disposedValue AndAlso disposing Then Free()
        disposedValue = True
    End Sub

    Private Property IResource_Enabled() As Boolean Implements IResource.Enabled
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Public Event Loading As IResource.LoadingEventHandler Implements IResource.Loading

    Public Property Name() As String Implements ITextureResource.Name
        Get
            Return Me.name1
        End Get
        Friend Set(ByVal value As String)
            Me.name1 = value
        End Set
    End Property

#End Region

#Region "CubeTexture Interface implementation"
    '#############################################################################################################
    '################################## CubeTexture Interface implementation #####################################
    '#############################################################################################################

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
            ' Before Create this is the requested format; after a load it is the format of the
            ' created texture.
            Return DESC.Format
        End Get
        Set(ByVal value As Format)
            ' Changing Format, Pool or Usage only affects the next Create; the existing device
            ' texture keeps its settings.
            DESC.Format = value
        End Set
    End Property

    Public Property Pool() As Pool Implements ITextureResource.Pool
        Get
            Return DESC.Pool
        End Get
        Set(ByVal value As Pool)
            DESC.Pool = value
        End Set
    End Property

    Public Property Usage() As Usage Implements ITextureResource.Usage
        Get
            Return DESC.Usage
        End Get
        Set(ByVal value As Usage)
            DESC.Usage = value
        End Set
    End Property

    Public Function GetCubeTextureFace(ByVal FaceType As CubeMapFace) As Texture
        ' Only mip level 0 of the face is copied.
        Dim Surface As Surface = Me.Texture1.GetCubeMapSurface(FaceType, 0)
        Dim T As Texture
        ' A flat one-level texture with the face's size, format, usage and pool, named
        ' TempTexture; the caller owns it.
        T = Texture.InitializeEmptyTexture(Surface.Description.Format, Surface.Description.Width, Surface.Description.Height, 1, Surface.Description.Usage, Surface.Description.Pool, "TempTexture")
        Dim Level As Surface = CType(T.D3DTexture, Microsoft.DirectX.Direct3D.Texture).GetSurfaceLevel(0)
        ' The sizes match, so the Linear filter does no scaling, and the 0 colour key leaves every
        ' pixel as it is.
        SurfaceLoader.FromSurface(Level, Surface, Microsoft.DirectX.Direct3D.Filter.Linear, 0)
        ' Both surfaces are disposed here because they are only working references into the two
        ' textures.
        Level.Dispose()
        Surface.Dispose()
        Return T
    End Function

    Public Function GetCubeFace(ByVal FaceType As CubeMapFace) As Surface
        ' The surface is not disposed here; the caller has to dispose it, as GetCubeTextureFace
        ' and SetSurface do with theirs.
        Return Me.Texture1.GetCubeMapSurface(FaceType, 0)
    End Function

    Public Sub SetSurface(ByVal Surface As Surface, ByVal Face As CubeMapFace, Optional ByVal Filter As Filter = Microsoft.DirectX.Direct3D.Filter.Linear)
        ' A missing or disposed source or target makes the call a silent no-op.
        If IsNothing(Surface) = True Then Exit Sub
        If IsNothing(Texture1) = True Then Exit Sub
        If Surface.Disposed = True Then Exit Sub
        If Texture1.Disposed = True Then Exit Sub
        Dim Face1 As Surface = Me.Texture1.GetCubeMapSurface(Face, 0)

        ' The source is stretched over the whole face by Filter, so a 512-pixel image written to a
        ' 256-pixel face is halved; only level 0 is written.
        SurfaceLoader.FromSurface(Face1, New Rectangle(0, 0, Description.Width, Description.Height), Surface, Filter, 0)
        Face1.Dispose()


    End Sub

    Public Sub Save(ByVal File As String) Implements ITextureResource.Save
        ' Writes the cube texture as a DDS file; inside this method the parameter named File hides
        ' System.IO.File.
        TextureLoader.Save(File, ImageFileFormat.Dds, Texture1)
    End Sub


#End Region


End Class
