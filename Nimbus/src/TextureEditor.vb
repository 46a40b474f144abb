Imports System.ComponentModel
Imports System.Drawing.Design
Imports System.Windows.Forms.Design

''' <summary>
''' Drop-down editor that hosts a TextureBroser preview for Texture values.
''' </summary>
Public Class TextureEditor
    Inherits UITypeEditor

#Region "Methods"
    ''' <summary>
    ''' Define el tipo de edicion
    ''' en este caso edicion desplegable
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Security.Permissions.PermissionSet(Security.Permissions.SecurityAction.LinkDemand, Name:="FullTrust")> _
       Public Overrides Function GetEditStyle(ByVal context As ITypeDescriptorContext) As UITypeEditorEditStyle
        Return UITypeEditorEditStyle.DropDown
    End Function

    ''' <summary>
    ''' Edita el valor de este objeto 
    ''' de tipo Texture
    ''' </summary>
    ''' <param name="context"></param>
    ''' <param name="provider"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Security.Permissions.PermissionSet(Security.Permissions.SecurityAction.LinkDemand, Name:="FullTrust")> _
    Public Overrides Function EditValue(ByVal context As ITypeDescriptorContext, ByVal provider As IServiceProvider, ByVal value As Object) As Object
        Dim service As IWindowsFormsEditorService = CType(provider.GetService(GetType(IWindowsFormsEditorService)), IWindowsFormsEditorService)
        ' Only a Texture opens the browser. Nothing or any other type is returned as passed,
        ' and so is any value when no editor service exists.
        If (Not service Is Nothing) AndAlso TypeOf value Is Texture Then
            Dim te As TextureBroser = New TextureBroser
            te.Texture = CType(value, Texture)
            service.DropDownControl(te)
            ' Takes whatever texture the browser holds on close, which may be a newly loaded
            ' one.
            value = te.Texture
        End If
        Return value
    End Function
#End Region

End Class
