''' <summary>
''' Engine-wide state shared by every class: the core that was created last, the sprite used for
''' batched 2D drawing, and the fog switch that objects restore after drawing without fog.
''' </summary>
Friend Module StrongInternals
    ''' <summary>
    ''' Set by the Core constructor; the engine's objects reach the device through it.
    ''' </summary>
    Friend CoreReference As Core
    Friend BatchSprite As Microsoft.DirectX.Direct3D.Sprite
    Friend BatchStarted As Boolean
    ''' <summary>
    ''' The fog state that Fog.Enabled last set.
    ''' </summary>
    Friend FogEnabled As Boolean
End Module
