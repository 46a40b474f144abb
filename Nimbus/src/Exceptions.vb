''' <summary>
''' Describes an exception thrown in Nimbus, and the method if aplicable
''' </summary>
<System.Serializable()> Public Class NimbusException
  Inherits ApplicationException
  Private Const ErrNumber As Integer = 5

  ' CA1032: Multiple constructors are required to support variations of this exception.
  Public Sub New(ByVal message As String)
    ' All engine exceptions derive from this type, so a single catch of NimbusException handles
    ' any of them.
    MyBase.New(message)
  End Sub

  ' CA1032: Multiple constructors are required to support variations of this exception.
  Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
    ' Keeps the original error as InnerException, so wrapping a library failure loses no stack
    ' or detail.
    MyBase.New(message, innerException)
  End Sub
End Class
''' <summary>
''' Shared base for core setup errors, so one catch handles both NimbusNotInitialized and
''' CoreInitializationException.
''' </summary>
Public Class CoreException
  Inherits NimbusException
  Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub
  Sub New(ByVal message As String, ByVal InnerException As System.Exception)
    MyBase.New(message, InnerException)
  End Sub
End Class
''' <summary>
''' Describes an exception throwned when not calling Nimbus.Initialize before its use
''' </summary>
<System.Serializable()> Public Class NimbusNotInitialized
  Inherits CoreException
  Public Sub New()
    ' The default message tells the caller that initialization must come before any create call.
    MyBase.New("Nimbus.Core needs to be Initialized before calling any create method.")
  End Sub
  Public Sub New(ByVal Message As String)
    MyBase.New(Message)
  End Sub
  Public Sub New(ByVal Message As String, ByVal innerException As System.Exception)
    MyBase.New(Message, innerException)

  End Sub
End Class
''' <summary>
''' Describes the exception thrown when no acceptable device is found during InitializeNimbus
''' </summary>
<System.Serializable()> Public Class CoreInitializationException
  Inherits CoreException
  Public Sub New()
    ' Used when no reason is given, and reports an unsupported creation type.
    MyBase.New("Nimbus could not be Created due to : Core Creation Type not supported by the Hardware")
  End Sub
  Public Sub New(ByVal message As String)
    ' The fixed prefix is always added, so pass only the reason. For example, "no device"
    ' becomes "Nimbus could not be Created due to : no device".
    MyBase.New("Nimbus could not be Created due to : " + message)
  End Sub
  Public Sub New(ByVal message As String, ByVal InnerException As System.Exception)
    MyBase.New("Nimbus could not be Created due to : " + message, InnerException)
  End Sub
End Class
<System.Serializable()> Public Class GeometryException
  Inherits NimbusException
  Public Sub New()
    MyBase.New("Unknown Geometry Exception")
  End Sub
  Public Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub
  Public Sub New(ByVal message As String, ByVal InnerException As System.Exception)
    MyBase.New(message, InnerException)
  End Sub
End Class
''' <summary>
''' Thrown when problems happen in the Animation classes.
''' </summary>
<System.Serializable()> Public Class AnimationException
  Inherits NimbusException
  ''' <summary>
  ''' AnimationException, SpriteException and TextureException have no inner exception
  ''' constructor, so a wrapped cause must be described in the message.
  ''' </summary>
  Public Sub New()
    MyBase.New("Unknown Animation Exception")
  End Sub
  Public Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub
End Class
<System.Serializable()> Public Class SpriteException
  Inherits NimbusException
  Public Sub New()
    MyBase.New("Unknown Sprite Exception")
  End Sub
  Public Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub
End Class
''' <summary>
''' Thrown when an error occurs in the Texture Classes
''' </summary>
<System.Serializable()> Public Class TextureException
  Inherits NimbusException
  Public Sub New()
    MyBase.New("Unknown Texture Exception")
  End Sub
  Public Sub New(ByVal message As String)
    MyBase.New(message)
  End Sub
End Class
Public Class ProgressiveMeshException
  Inherits NimbusException
  ' CA1032: Multiple constructors are required to support variations of this exception.
  Public Sub New()
    MyBase.New("Unknown Progressive Mesh Exception")
  End Sub

  ' CA1032: Multiple constructors are required to support variations of this exception.
  Public Sub New(ByVal Message As String)
    MyBase.New(Message)
  End Sub

  ' CA1032: Multiple constructors are required to support variations of this exception
  Public Sub New(ByVal Message As String, ByVal innerException As System.Exception)
    MyBase.New(Message, innerException)
  End Sub
End Class
''' <summary>
''' Friend, so only engine code can throw or catch this type by name. Outside callers see it as
''' NimbusException.
''' </summary>
Friend Class TerrainException
  Inherits NimbusException
  ' CA1032: Multiple constructors are required to support variations of this exception.
  Public Sub New()
    MyBase.New("Unknown Terrain Mesh Exception")
  End Sub

  ' CA1032: Multiple constructors are required to support variations of this exception.
  Public Sub New(ByVal Message As String)
    MyBase.New(Message)
  End Sub

  ' CA1032: Multiple constructors are required to support variations of this exception
  Public Sub New(ByVal Message As String, ByVal innerException As System.Exception)
    MyBase.New(Message, innerException)
  End Sub
End Class
''' <summary>
''' NimbusEffectException
''' Represents the errors in the effect system
''' </summary>
Public Class NimbusEffectException
  Inherits NimbusException


  ''' <summary>
  ''' There is no parameterless constructor, so a message is always required.
  ''' </summary>
  Sub New(ByVal Message As String)
    MyBase.New(Message)
  End Sub
  Sub New(ByVal Message As String, ByVal innerException As System.Exception)
    MyBase.New(Message, innerException)
  End Sub
End Class

''' <summary>
''' NimbusEffectFileNotFoundException
''' Represents the errors in the effect system
''' </summary>
Public Class NimbusEffectFileNotFoundException
  Inherits NimbusException


  ''' <summary>
  ''' Derives from NimbusException and not from NimbusEffectException or
  ''' System.IO.FileNotFoundException, so a catch for either of those misses it.
  ''' </summary>
  Sub New(ByVal Message As String)
    MyBase.New(Message)
  End Sub
  Sub New(ByVal Message As String, ByVal innerException As System.Exception)
    MyBase.New(Message, innerException)
  End Sub
End Class
''' <summary>
''' NimbusEffectWarningException
''' Represents the errors in the effect system
''' </summary>
Public Class NimbusEffectWarningException
  Inherits NimbusException


  ''' <summary>
  ''' A sibling of NimbusEffectException and not a subtype, so catch it separately to handle
  ''' warnings.
  ''' </summary>
  Sub New(ByVal Message As String)
    MyBase.New(Message)
  End Sub
  Sub New(ByVal Message As String, ByVal innerException As System.Exception)
    MyBase.New(Message, innerException)
  End Sub
End Class
