Option Strict On
Option Explicit On

Imports System

Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()>  _
    Friend Module Resources
        
        Private resourceMan As Global.System.Resources.ResourceManager
        
        Private resourceCulture As Global.System.Globalization.CultureInfo
        
        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Nimbus.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property
        
        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set
                resourceCulture = value
            End Set
        End Property
        
        '''<summary>
        '''  Looks up a localized string with the dynamic cloud definitions.
        '''</summary>
        Friend ReadOnly Property DinamicCloud() As String
            Get
                Return ResourceManager.GetString("DinamicCloud", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property Grid() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Grid", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string with the indexed blended mesh shader.
        '''</summary>
        Friend ReadOnly Property IndexedBlendedMesh() As String
            Get
                Return ResourceManager.GetString("IndexedBlendedMesh", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string with the 3D simplex noise shader code.
        '''</summary>
        Friend ReadOnly Property inoise() As String
            Get
                Return ResourceManager.GetString("inoise", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Icon.
        '''</summary>
        Friend ReadOnly Property Nimbus() As System.Drawing.Icon
            Get
                Dim obj As Object = ResourceManager.GetObject("Nimbus", resourceCulture)
                Return CType(obj,System.Drawing.Icon)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string with the 2D noise shader code.
        '''</summary>
        Friend ReadOnly Property noise_2d() As String
            Get
                Return ResourceManager.GetString("noise_2d", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string with the skybox configuration.
        '''</summary>
        Friend ReadOnly Property SkyBox() As String
            Get
                Return ResourceManager.GetString("SkyBox", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized resource of type System.Drawing.Bitmap.
        '''</summary>
        Friend ReadOnly Property SmallLogo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SmallLogo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string with the spot texture shader code.
        '''</summary>
        Friend ReadOnly Property SpotTexture() As String
            Get
                Return ResourceManager.GetString("SpotTexture", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string with the stencil volume shader effect.
        '''</summary>
        Friend ReadOnly Property stencilVolume() As String
            Get
                Return ResourceManager.GetString("stencilVolume", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string with the terrain cloud definitions.
        '''</summary>
        Friend ReadOnly Property Terrain() As String
            Get
                Return ResourceManager.GetString("Terrain", resourceCulture)
            End Get
        End Property
        
        '''<summary>
        '''  Looks up a localized string with the animated volume shader effect.
        '''</summary>
        Friend ReadOnly Property VolumeAnimatedShadder() As String
            Get
                Return ResourceManager.GetString("VolumeAnimatedShadder", resourceCulture)
            End Get
        End Property
    End Module
End Namespace
