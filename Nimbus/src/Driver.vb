' Wraps one adapter with its ordinal, its description used as a name, and the device categories
' built for it. The constructor builds only the Hardware category into the first of two slots, so
' the indexer returns Nothing for any other category, and SelectedDevice stays Nothing until
' assigned outside this class.
Imports Microsoft.DirectX

Friend Class Driver
    Private DriverID0 As Integer
    ''' <summary>
    ''' Two slots, indexes 0 and 1; the constructor fills only index 0.
    ''' </summary>
    Private DeviceTypeVar(1) As DeviceType
    Friend SelectedDevice As DeviceType
    Friend DriverName As String
    Sub New(ByVal ID As Integer, ByVal CreateStencill As Boolean)
        DriverID0 = ID
        DriverName = Direct3D.Manager.Adapters(DriverID0).Information.Description
        DeviceTypeVar(0) = New Nimbus.DeviceType(DriverID0, DeviceCategory.Hardware, CreateStencill)
    End Sub
    ''' <summary>
    ''' Returns SelectedDevice, which is Nothing until assigned.
    ''' </summary>
    Public ReadOnly Property SelectedDeviceType() As DeviceType
        Get
            If Not SelectedDevice Is Nothing Then
                Return SelectedDevice
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Returns the first filled slot whose category matches; empty slots are skipped.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Type As DeviceCategory) As DeviceType
        Get
            If DeviceTypeVar Is Nothing Then Return Nothing
            Dim i As Integer
            For i = 0 To DeviceTypeVar.Length - 1
                If Not DeviceTypeVar(i) Is Nothing AndAlso DeviceTypeVar(i).Type = Type Then Return DeviceTypeVar(i)
            Next
            Return Nothing
        End Get
    End Property
    Public ReadOnly Property DriverID() As Integer
        Get
            Return DriverID0
        End Get
    End Property
End Class
