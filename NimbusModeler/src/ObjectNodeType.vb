''' <summary>
''' Pairs a tree node kind with an index; a new instance starts as Undefined with index -1.
''' </summary>
Friend Class ObjectNodeType
    Friend NodeType As ObjectTreeNodeType
    Friend NodeIndex As Integer
    Public Sub New()
        NodeType = ObjectTreeNodeType.Undefined
        NodeIndex = -1
    End Sub
End Class
