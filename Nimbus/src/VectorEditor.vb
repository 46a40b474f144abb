Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports Microsoft.DirectX

Public Class VectorEditor
    Inherits UITypeEditor

#Region "Methods"
    <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.LinkDemand, Name:="FullTrust")> _
    Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        ' DropDown makes the property grid show an arrow button, and pressing it calls EditValue.
        Return UITypeEditorEditStyle.DropDown
    End Function

    <System.Security.Permissions.PermissionSet(System.Security.Permissions.SecurityAction.LinkDemand, Name:="FullTrust")> _
    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        Dim service As IWindowsFormsEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
        ' Without the Windows Forms editor service, no drop-down can be shown, so the value is
        ' returned as it came.
        If Not service Is Nothing Then
            If TypeOf value Is Vector3 Then
                Dim pg As New PropertyGrid()
                pg.SelectedObject = value
                pg.HelpVisible = False
                pg.ToolbarVisible = False
                ' DropDownControl blocks until the drop-down closes, so the next line reads the
                ' grid's object after the user's edits.
                service.DropDownControl(pg)
                value = pg.SelectedObject
            ElseIf TypeOf value Is Quaternion Then
                Dim pg As New PropertyGrid()
                pg.SelectedObject = value
                pg.HelpVisible = False
                pg.ToolbarVisible = False
                service.DropDownControl(pg)
                value = pg.SelectedObject
            ElseIf TypeOf value Is Matrix Then
                Dim pg As New PropertyGrid()
                pg.SelectedObject = CType(value, Matrix)
                pg.HelpVisible = False
                pg.ToolbarVisible = False
                service.DropDownControl(pg)
                value = pg.SelectedObject
            ElseIf TypeOf value Is SkyDome.DynamicCloud Then
                Dim pg As New PropertyGrid()
                pg.SelectedObject = CType(value, SkyDome.DynamicCloud)
                pg.HelpVisible = False
                pg.ToolbarVisible = False
                service.DropDownControl(pg)
                value = pg.SelectedObject
            End If
        End If
        Return value
    End Function
#End Region
End Class
