' Declares the value types shared across the modeler: a version record with numeric parts and two
' flags, and enumerations for editing modes, message severity, weight operations, special actions,
' selectable objects, mouse operations, tree node kinds, creation shapes and core kinds. Several
' enumerations set explicit values, so members are not always consecutive.
Imports Nimbus
Public Structure VerInfo
    Public N As String
    Public Major As Integer
    Public Minor As Integer
    Public Build As Integer
    Public NeedsUpdate As Boolean
    Public filled As Boolean
End Structure

Public Enum EditingMode
    None
    AddObject
    SelectObject
    ''' <summary>
    ''' Setting 4 here leaves 3 unused, and the members after it count on from 4, so
    ''' EditGeometryVertices is 5 and EditSpecialAction is 11.
    ''' </summary>
    EditGeometryFaces = 4
    EditGeometryVertices
    EditSprites
    EditMaterial
    EditAnimation_AddGeometry
    EditAnimationWeights
    EditSculptGeometry
    EditSpecialAction
End Enum
Public Enum MessageType
    Exclamation
    Information
    Critical
    ''' <summary>
    ''' UIMessageBox.MessageBox sends OverCritical to MsgBox instead of its own form, and every
    ''' other value goes to the form.
    ''' </summary>
    OverCritical = 655
End Enum

Public Enum WeightOperation
    add
    substract
    smooth
    [set]
    Reassign
End Enum

Public Enum SpecialAction
    None
    HeartShape
    FlattNuts
    Fold
    Spriral
End Enum


Public Enum SelectedObjectType
    None
    Mesh
    Subset
    ''' <summary>
    ''' The explicit values start numbered blocks: Vertex to Bone are 100 to 104, Light0 to Camera2
    ''' are 200 to 205, Material and BaseMaterial are 300 and 301, and Texture and TextureStage are
    ''' 400 and 401.
    ''' </summary>
    [Vertex] = 100
    [Face]
    Normal
    UV
    Bone
    Light0 = 200
    Light1
    Light2
    Camera0
    Camera1
    Camera2
    Material = 300
    BaseMaterial
    Texture = 400
    TextureStage
    Effect = 500
    RendersTAGE = 1000
End Enum
'Are THE ORDER and NUMBERING OF THE ENUMERATIONS important ????
Public Enum MouseOperation
    None
    Translate
    Rotate
    Scale
    RotateAround
End Enum
Public Enum ObjectTreeNodeType
    ''' <summary>
    ''' Undefined is 0, the value that ObjectNodeType sets in its constructor.
    ''' </summary>
    Undefined
    StaticGeometry
    StaticGeometryMaterial
    StaticGeometryEffect
    StaticGeometryEffectParameter
    Light
    Camera
    Sprite
    AnimatedSprite
    ParticleSystem
    Effects
    effectParameter
    Sky
    Terrain
    Bone
    BoneGeometry
    BoneGeometryMaterial
    BoneGeometryMaterialEffect
    BoneGeometryMaterialEffectParameter
    Billboard
    Fog
    Animation
End Enum
Public Enum CreationType
    None
    Triangle
    Plane
    Polygon
    Circle
    Box
    Cone
    Cylinder1
    Cylinder2
    Torus
    Sphere
    Text
    Sprite
    AnimatedSprite
    ParticleEffect
    Sky
    Bone
    Billboard
    Terrain
End Enum
''' <summary>
''' The kind of core that My.Settings.CoreType names. Its values 0 to 6 are the engine's
''' CoreCreationType, which MainForm hands to the viewer; RenderToSurface, the one kind MainForm
''' tells apart, follows them.
''' </summary>
Public Enum SupportedCores
    RenderToSurface = 7
End Enum
