' A drop-down editor for the vertex structures FVFPositionNormalTextured, FVFPositionNormalColored
' and FVFPositionNormal. EditValue shows a nested PropertyGrid on the value and returns the grid's
' object after the drop-down closes; values of other types come back unchanged.
Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

Public Class VertexEditor
    Inherits UITypeEditor

#Region "Methods"
    <Security.Permissions.PermissionSet(Security.Permissions.SecurityAction.LinkDemand, Name:="FullTrust")> _
     Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function

    ''' <summary>
    ''' Permite Seleccionar o editar el valor del atributo FVF
    ''' </summary>
    ''' <param name="context">Context</param>
    ''' <param name="provider">The provider</param>
    ''' <param name="value">Valor del vértice</param>
    ''' <returns>Valor editado</returns>
    ''' <remarks></remarks>
    <Security.Permissions.PermissionSet(Security.Permissions.SecurityAction.LinkDemand, Name:="FullTrust")> _
    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        Dim service As IWindowsFormsEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
        If Not service Is Nothing Then

            ' The checks run in this order and stop at the first match. Each branch builds its own
            ' grid with the help pane and toolbar hidden, which keeps the drop-down to the field
            ' list.
            If TypeOf value Is FVFPositionNormalTextured Then
                Dim pg As New PropertyGrid()
                pg.SelectedObject = value
                pg.HelpVisible = False
                pg.ToolbarVisible = False
                ' DropDownControl returns only once the drop-down closes, so SelectedObject is
                ' read after the user's edits.
                service.DropDownControl(pg)
                value = pg.SelectedObject
            ElseIf TypeOf value Is FVFPositionNormalColored Then
                Dim pg As New PropertyGrid()
                pg.SelectedObject = value
                pg.HelpVisible = False
                pg.ToolbarVisible = False
                service.DropDownControl(pg)
                value = pg.SelectedObject
            ElseIf TypeOf value Is FVFPositionNormal Then
                Dim pg As New PropertyGrid()
                pg.SelectedObject = value
                pg.HelpVisible = False
                pg.ToolbarVisible = False
                service.DropDownControl(pg)
                value = pg.SelectedObject
            End If
        End If
        ' When no branch matched, or there was no editor service, the incoming object is returned
        ' as it came, so the property keeps its value.
        Return value
    End Function
#End Region
End Class
