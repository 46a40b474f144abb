Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The modeler's images, read from My/Resources.resx (manifest name NimbusModeler.Resources);
    ''' each is a blank placeholder. PreviewShader is the effect text MyScene draws with when all materials are disabled.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("NimbusModeler.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property AddlightSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AddlightSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Animation() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Animation", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property AutterRotSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("AutterRotSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property background_colorSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("background_colorSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Billboard() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Billboard", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Bone() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Bone", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Box() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Box", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property BUMP() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("BUMP", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Camera1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Camera1", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Clone() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Clone", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Compile() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Compile", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Cone() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Cone", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Config() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Config", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CopySmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CopySmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property CutSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("CutSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Cylinder() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Cylinder", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DisableVull() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DisableVull", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property DocumentSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("DocumentSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property edit() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("edit", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property edit_add() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("edit_add", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property edit_addSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("edit_addSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property edit_remove() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("edit_remove", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property editdelete() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("editdelete", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property _exit() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("exit", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ExportXSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ExportXSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Faces() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Faces", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Film() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Film", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Flags() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Flags", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FlatRendering() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FlatRendering", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property FlattenSide() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("FlattenSide", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Fold1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Fold1", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Geometry() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Geometry", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property GeometryAdd() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("GeometryAdd", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property HeartShape() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("HeartShape", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ICO() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ICO", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ImportSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ImportSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ImportXSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ImportXSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property karm() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("karm", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property karm_2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("karm_2", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property KeysAddAll() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("KeysAddAll", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property KeysSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("KeysSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Material() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Material", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NewFXSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NewFXSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property NimbusSplash21() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NimbusSplash21", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Noise() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Noise", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Normal() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Normal", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property OpenSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("OpenSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PasteSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PasteSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PIC1() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PIC1", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PIC2() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PIC2", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Plane() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Plane", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Plugin() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Plugin", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Point() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Point", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PreviewSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("PreviewSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RedoSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RedoSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ResizeSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ResizeSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property RotationSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("RotationSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SaveAsSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SaveAsSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SaveSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SaveSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Scale() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Scale", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Search() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Search", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Selection() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Selection", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Solid() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Solid", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SolidRendering() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SolidRendering", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Sphere() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Sphere", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property SymbolHelpSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("SymbolHelpSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Text() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Text", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Texture() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Texture", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Torus() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Torus", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Translate() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Translate", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TransparentPicker() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TransparentPicker", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Turbulense() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Turbulense", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Twist() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Twist", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PreviewShader() As String
            Get
                Return ResourceManager.GetString("PreviewShader", resourceCulture)
            End Get
        End Property

        Friend ReadOnly Property Undo() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Undo", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property UndoSmall() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("UndoSmall", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property WireFrameRendering() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("WireFrameRendering", resourceCulture), System.Drawing.Bitmap)
            End Get
        End Property

    End Module
End Namespace
