' Declares, as fields of the main editor window, the menu items, tool buttons, panels, dialogs,
' grid columns and custom controls the window shows, along with the state its editing code shares:
' selected vertices and faces, keyboard and mouse flags, render helpers and twelve transform
' handle meshes. The class is Partial, so these fields join the window's other declarations in one
' type, and even the Private ones are visible there. Every control field from the menu items to
' the grid columns is declared WithEvents, so Handles clauses on the form bind to whatever object
' each field holds. Fields without an initializer start as Nothing, False, zero or a zero vector,
' so code that reads them must run after they have been assigned.
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Because these are WithEvents fields, assigning a new object to one moves handlers declared
    ''' with Handles from the old object to the new one. Setting a field to Nothing leaves its
    ''' events unhandled. Friend access lets any code in the assembly reach these controls.
    ''' </summary>
    Friend WithEvents IsInUseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UVAttlasToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' MapBonesToSkin1, Camera_Assistant1, DeformGeometry1 and EffectParameterEditor1 are typed as
    ''' the project's own NimbusModeler classes rather than as Windows Forms controls.
    ''' </summary>
    Friend WithEvents MapBonesToSkin1 As NimbusModeler.MapBonesToSkin
    Friend WithEvents CreateSkinnedMeshToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditAnimationVerticesMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ApplyTransformationsToAnimationMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnimationNormalsOptionMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ComputeAnimationNormalsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnimationSkinWeightsOptionsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditAnimationWeightsMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnimationSculpToolMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GeometryMenuToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DetachToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveToolStripMenuItem4 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ImportBVHFileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AnimationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KeyAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PositionToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RotationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScaleToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents KeySelectedBoneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AllToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PositionToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RotationToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ScaleToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Despite its MenuItem name, this field holds a ToolStripButton. It sits on a tool strip and
    ''' has button members, with no DropDownItems.
    ''' </summary>
    Friend WithEvents RotateAroundToolStripMenuItem As System.Windows.Forms.ToolStripButton
    Friend WithEvents EditToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddNewEffectToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButton2 As System.Windows.Forms.ToolStripButton
    Friend WithEvents AllowKeys As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LoadTexturesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TopPanel As System.Windows.Forms.Panel
    Friend WithEvents LeftPanel As System.Windows.Forms.Panel
    Friend WithEvents ViewerContainer As System.Windows.Forms.Panel
    Friend WithEvents MainFormMenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents MatColor As System.Windows.Forms.ColorDialog
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents UndoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RedoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CopyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PasteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CloneToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OptionsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PlugingsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' EdditingMenuStrip is also a ToolStripButton, not a MenuStrip. MainFormMenuStrip is the only
    ''' MenuStrip field in the class.
    ''' </summary>
    Friend WithEvents EdditingMenuStrip As System.Windows.Forms.ToolStripButton
    Friend WithEvents ClearHistoryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TransformationsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ObjectCopiesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents InternalClippboardToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents MousePos As System.Windows.Forms.Label
    Friend WithEvents EnableToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditEnviromentMapToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditSkyTextureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Camera_Assistant1 As NimbusModeler.Camera_Assistant
    Friend WithEvents ToGeoemtryToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CheckForUpdatesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeformToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeformGeometry1 As NimbusModeler.DeformGeometry
    Friend WithEvents SetBindingPoseToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XFileTextFormatToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XFileCompressedToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents BaseTextureToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DetailedTexture1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem12 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DetailedTexture6ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents XFileTextToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OnlyPositionNormalTexturedInformationToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportWithHeightInformationTexturesAndShaddersToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents XFileCompressedToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OnlyPositionNormalTexturedInformationToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExportWithHeightInformationTexturesAndShaddersToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TextFileFormatToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BinaryXFileFormatToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EffectParameterEditor1 As NimbusModeler.EffectParameterEditor
    Friend WithEvents AnimationToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddKeyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' DataGridView1 is declared next to six text-box columns named ID, VertexX, VertexY, VertexZ,
    ''' VertexTU and VERTEXTV. Visual Basic is case-insensitive, so adding a field called VertexTV
    ''' would clash with VERTEXTV.
    ''' </summary>
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents SphereMapping2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VertexX As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VertexY As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VertexZ As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VertexTU As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents VERTEXTV As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AnimationToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AddKeyToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RemoveKeyToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SubdivideX4ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' TextureToLoad holds one texture name and TexturesToLoad holds several. The array is Nothing
    ''' until assigned, so check it before reading its Length.
    ''' </summary>
    Public TextureToLoad As String
    Public TexturesToLoad() As String
    Public MainFormLoaded_ As Boolean
    Public MouseOperation As MouseOperation
    Public RectangleAssistant As RectangleContainer
    Friend SelectedObjectNameString As SelectedObjectInfo
    Friend RenderEditModeAssistant As EditModeAssistant
    ''' <summary>
    ''' VertexWeightModifyMeches has no initializer and is Nothing until assigned, as are
    ''' EditNormals and selectedVert further down.
    ''' </summary>
    Friend VertexWeightModifyMeches() As WeightEditGraphicMesh
    Friend selectedparameter As Integer
    ''' <summary>
    ''' PointF is a structure, so this offset starts at 0,0 and assigning it copies both
    ''' single-precision values.
    ''' </summary>
    Friend MouseMovementDifference As System.Drawing.PointF
    ''' <summary>
    ''' SpaceBarDown, ShiftDown and RCtrlDown start False and keep the last value written to them.
    ''' They are plain fields with no link to the live keyboard state.
    ''' </summary>
    Friend SpaceBarDown As Boolean
    Friend ShiftDown As Boolean
    Friend RCtrlDown As Boolean
    Friend Viewer As Nimbus.UIRender
    Friend CreationType As CreationType
    Friend EditNormals() As Nimbus.FVFPositionColored
    Friend SelectedMaterialIndex As Integer
    Friend IsGeometryEffectSelected As Boolean
    Friend Created1 As Boolean
    Friend Modified As Boolean
    ''' <summary>
    ''' Like the designer controls, AnimationController is WithEvents, so Handles clauses on the
    ''' form follow whichever CustumTrackBar instance is assigned to it.
    ''' </summary>
    Friend WithEvents AnimationController As CustumTrackBar
    Friend MenuShown As Boolean
    Friend SelectedSubsetColor As Nimbus.BaseMaterial
    Friend DrawWeightToolRect As Boolean
    Friend DELETINGOBJECT As Boolean
    ''' <summary>
    ''' Only code in MainForm, including its other partial declarations, can read or write the
    ''' private fields in this block.
    ''' </summary>
    Private ChangesList As Changes
    Private degreetoradtool As DegreeTool
    Private RightPANELDRAGING As Boolean
    Private LogForm As LogForm
    Private Dragging As Boolean
    Private MyClipBoard As NimbusClipBoard
    ''' <summary>
    ''' Each element is a Managed DirectX PositionNormalTextured structure. Reading an element from
    ''' the array returns a copy, and changes to that copy do not reach the array.
    ''' </summary>
    Private selectedVert() As Microsoft.DirectX.Direct3D.CustomVertex.PositionNormalTextured
    Private lastrootboneID As Integer
    Private basey As Single
    Private basex As Single
    Private LineRec As Nimbus.ScreenSpaceLine
    Private SelectedObjectTreeTemporarySelected As Boolean
    ''' <summary>
    ''' These are twelve handle meshes, four each for rotation, scale and translation: one per X, Y
    ''' and Z axis plus one marked XYZ. All of them start as Nothing.
    ''' </summary>
    Private RotationXMesh As Nimbus.Geometry
    Private RotationYMesh As Nimbus.Geometry
    Private RotationZMesh As Nimbus.Geometry
    Private RotationXYZMesh As Nimbus.Geometry
    Private ScaleXMesh As Nimbus.Geometry
    Private ScaleYMesh As Nimbus.Geometry
    Private ScaleZMesh As Nimbus.Geometry
    Private ScaleXYZMesh As Nimbus.Geometry
    Private TranslateXMesh As Nimbus.Geometry
    Private TranslateYMesh As Nimbus.Geometry
    Private TranslateZMesh As Nimbus.Geometry
    Private TranslateXYZMesh As Nimbus.Geometry
    ''' <summary>
    ''' The lists from here through OriginalAttributes are created by their declaration, as Open
    ''' Scene, Split Subsets and the edit modes clear them; the arrays are Nothing until assigned.
    ''' </summary>
    Friend EditFaces As New List(Of Integer)
    Friend SelectedFacesIndex As New List(Of Integer)
    Friend SelectedFaces() As Nimbus.FVFPositionColored
    Public ShowFaceNormals As Boolean
    ''' <summary>
    ''' Unlike the Nimbus.FVFPositionColored array above it, this Public array uses the Managed
    ''' DirectX PositionColored vertex type.
    ''' </summary>
    Public SelectedFacesRenderer() As Microsoft.DirectX.Direct3D.CustomVertex.PositionColored
    ''' <summary>
    ''' SelectedFacesCenter and AnimSelectedFacesCenterHelper are Vector3 structures, so both start
    ''' at (0, 0, 0) until assigned.
    ''' </summary>
    Public SelectedFacesCenter As Microsoft.DirectX.Vector3
    Public AnimSelectedFacesCenterHelper As Microsoft.DirectX.Vector3
    Public EditVertices As New List(Of Nimbus.FVFPositionColored)
    Friend SelectedVertices As New List(Of Integer)
    Friend NewVertices As New List(Of Nimbus.FVFPositionColored)
    ''' <summary>
    ''' indices stores Integer entries, while indices16 stores Short entries, whose range is -32768
    ''' to 32767. For example, an index of 40000 fits in indices but raises an overflow when
    ''' converted with CShort for indices16.
    ''' </summary>
    Friend indices As New List(Of Integer)
    Friend indices16 As New List(Of Short)
    Friend OriginalAttributes As New List(Of Integer)
    ''' <summary>
    ''' OrientationLine is an array of colored vertices and OrientationGeometry is a separate mesh.
    ''' Both are Nothing until assigned.
    ''' </summary>
    Public OrientationLine() As Nimbus.FVFPositionColored
    Public OrientationGeometry As Nimbus.Geometry
    ''' <summary>
    ''' ViewerHadFocus and LEFTPANELDRAGING are private Boolean flags that start False, like
    ''' RightPANELDRAGING and Dragging above.
    ''' </summary>
    Private ViewerHadFocus As Boolean
    Private LEFTPANELDRAGING As Boolean
    ''' <summary>
    ''' Because indextoFind is Shared, every MainForm instance and every Shared member uses the same
    ''' value, rather than each window keeping its own.
    ''' </summary>
    Private Shared indextoFind As Integer
End Class
