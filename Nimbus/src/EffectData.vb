#Region "Enumerations"
''' <summary>
''' Describes the order in which the effect render.
''' </summary>
''' <remarks>
''' This enumeration helps to apply the correct effect to
''' the correct and appropriate structured mesh.
''' </remarks>
Public Enum EffectOrder
    none = 0
    PreScene = 1
    Normal = 2
    PostScene = 3
End Enum

''' <summary>
''' The codes are not contiguous: 3 has no member, and only the two end markers are negative.
''' </summary>
Public Enum CommandType
    Pass = 1
    SetRenderTarget = 2
    Clear = 4
    [Loop] = 5
    CopyScene = 6
    DrawBuffer = 7
    RenderPort = 8
    ResetRenderPort = 9

    LoopEnd = -1
    ScriptEnd = -101
End Enum

''' <summary>
''' Texture, Texture1D and Texture2D all share 5, so they compare equal and ToString may return
''' any of the three. The values 4, 6 and 7 have no member.
''' </summary>
Public Enum EffectParameterType
    [Boolean] = 1
    [Single] = 3
    [Integer] = 2
    Texture = 5
    Texture1D = 5
    Texture2D = 5
    Texture3D = 8
    TextureCube = 9
    Matrix4x4 = 10
    ArrayBoolean = 11
    ArraySingle = 12
    Vector2 = 13
    Vector3 = 14
    Vector4 = 15
    ArrayInt = 16
    [String] = 17

    D3DVECTOR3 = 18
    D3DVECTOR4 = 19
    D3DVECTOR2 = 20
    D3DTEXTURE = 21
    D3DVOLUMENTEXTURE = 22
    D3DCUBETEXTURE = 23

    Vector2Array = 24
    Vector3Array = 25
    Vector4Array = 26
    MatrixArray = 27


    Surface = 28
    D3DMatrix = 29
    D3DMatrixArray = 30
    ' The modeler's names, after the HLSL types. Bool is the modeler's integer kind: an Integer
    ' slider or a packed ARGB colour.
    Bool = [Integer]
    Float1 = [Single]
    Float3 = Vector3
    Float1x3 = D3DVECTOR3
    Float4 = Vector4
    Float3x3 = Matrix4x4
    DirectXVector3 = D3DVECTOR3
    DirectXVector4 = D3DVECTOR4
    RenderTarget = D3DTEXTURE
    TextureLoader = D3DVOLUMENTEXTURE
    ''' <summary>
    ''' Void is 0, the value of an unassigned field.
    ''' </summary>
    Void = 0
End Enum

Public Enum EffectUsage
    [Object] = 0
    Scene = 1
    SceneOrObject = 2
End Enum

#End Region
