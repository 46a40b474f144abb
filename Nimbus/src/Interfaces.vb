Imports Microsoft.DirectX

''' <summary>
''' An object with a name.
''' </summary>
Public Interface IDXObject
    Property Name() As String
End Interface

''' <summary>
''' An object with an axis-aligned bounding box.
''' </summary>
Public Interface ICollidable
    Property BoundingBox() As BoundingBox
End Interface

''' <summary>
''' An object placed in the world by position, rotation and scale. ChaseCamera follows one.
''' </summary>
Public Interface ITransformable
    Property Position() As Vector3
    Property Rotation() As Vector3
    Property Scale() As Vector3
    Property SZ() As Single
    Property ORX() As Single
    Property ORY() As Single
    Property ORZ() As Single
    Property OuterRotation() As Vector3
    ''' <summary>
    ''' True while a transform change has not yet been folded into the world matrix.
    ''' </summary>
    ReadOnly Property Transformed() As Boolean
End Interface

''' <summary>
''' An object with a position and bounding volumes that collision tests read.
''' </summary>
Public Interface IPhysics
    Inherits ICollidable, ITransformable
    Property BoundingSphere() As BoundingSphere
End Interface

''' <summary>
''' A resource the scene draws.
''' </summary>
Public Interface IRenderable
    Inherits IResource
End Interface

''' <summary>
''' A geometry's vertex and face counts.
''' </summary>
Public Interface IGeometry
    ReadOnly Property NumberOfVertices() As Integer
    ReadOnly Property NumberOfFaces() As Integer
End Interface

''' <summary>
''' A named, drawable, transformable object of the scene. Effects read its world matrix after
''' CalculateTransformation has folded in a pending change.
''' </summary>
Public Interface IWorldObject
    Inherits IDXObject, IRenderable, IPhysics
    Property World() As Matrix
    Sub CalculateTransformation()
    Sub Update()
    Property X() As Single
    Property Y() As Single
    Property Z() As Single
    Property SX() As Single
    Property SY() As Single
End Interface
