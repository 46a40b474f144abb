''' <summary>
''' MainForm's internal clipboard: what Copy took last, a geometry, a geometry subset, a material or
''' a texture, each kept as its own copy until the next copy of its kind or CleanClipboard. A
''' structure, so MainForm's field holds it without being created.
''' </summary>
Friend Structure NimbusClipBoard
    Public GeometryCopy As Nimbus.Geometry
    Public GeometrySubsetCopy As Nimbus.Geometry
    Public MaterialCopy As Nimbus.BaseMaterial
    Public TextureCopy As Nimbus.Texture

    ''' <summary>
    ''' Disposes the copies the clipboard holds and empties it.
    ''' </summary>
    Public Sub CleanClipboard()
        If GeometryCopy IsNot Nothing AndAlso Not GeometryCopy.Disposed Then GeometryCopy.Dispose()
        If GeometrySubsetCopy IsNot Nothing AndAlso Not GeometrySubsetCopy.Disposed Then GeometrySubsetCopy.Dispose()
        If TextureCopy IsNot Nothing AndAlso Not TextureCopy.Disposed Then TextureCopy.Dispose()
        GeometryCopy = Nothing
        GeometrySubsetCopy = Nothing
        TextureCopy = Nothing
        MaterialCopy = Nothing
    End Sub
End Structure
