' Declares two contracts for engine resources. The base contract adds an explicit create/free
' lifecycle, status flags and a progress event on top of IDisposable. The texture contract
' inherits it and adds the Direct3D texture, its file location, stage, creation settings, handle
' and a Save method.
Imports Microsoft.DirectX
Imports Microsoft.DirectX.Direct3D

#Region "Interfaces"
Public Interface IResource
    Inherits IDisposable

#Region "Properties"
    ReadOnly Property Created() As Boolean
    Property Enabled() As Boolean
    ReadOnly Property Disposed() As Boolean
#End Region

#Region "Events"
    Event Loading(ByVal Progress As Integer)
#End Region


#Region "Methods"
    Sub Create()
    Sub Free()
#End Region
End Interface

Public Interface ITextureResource
    Inherits IResource

#Region "Properties"
    Property D3DTexture() As Microsoft.DirectX.Direct3D.BaseTexture
    Property Stage() As Integer
    Property TextureStage() As TextureStage
    ReadOnly Property FileName() As String
    Property FilePath() As String
    ReadOnly Property FileDirectory() As String
    Property Format() As Format
    Property Usage() As Usage
    Property Pool() As Pool
    Property Filter() As Filter
    Property TextureHandle() As TextureHandle
    Property Name() As String
#End Region

#Region "Methods"
    Sub Save(ByVal File As String)
#End Region
End Interface
#End Region
