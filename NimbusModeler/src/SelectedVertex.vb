' Wraps a texture coordinate with an integer index. The index is exposed read-only, and Tu and Tv
' are read-write properties that get and set the wrapped Vector2's components.
Imports Nimbus
Public Class SelectedVertex
    Friend t As Nimbus.Vector2
    Friend ID As Integer
    Public ReadOnly Property Index() As Integer
        Get
            Return ID
        End Get
    End Property

    Public Property Tu() As Single
        Get
            Return t.Tu
        End Get
        Set(ByVal value As Single)
            t.Tu = value
        End Set
    End Property

    Public Property Tv() As Single
        Get
            Return t.Tv
        End Get
        Set(ByVal value As Single)
            t.Tv = value
        End Set
    End Property
End Class
