' Stand-in for Managed DirectX 9: GraphicsPermissionAttribute, the code-access demand for graphics. There is no
' graphics permission to check here, so it creates no permission and every demand passes.
Imports System.Security
Imports System.Security.Permissions

Namespace Microsoft.DirectX.Security.Permissions

    <AttributeUsage(AttributeTargets.Assembly Or AttributeTargets.Class Or AttributeTargets.Struct Or AttributeTargets.Constructor Or AttributeTargets.Method, AllowMultiple:=True, Inherited:=False)>
    <Serializable()> Partial Public NotInheritable Class GraphicsPermissionAttribute
        Inherits CodeAccessSecurityAttribute

        Public Sub New(ByVal action As SecurityAction)
            MyBase.New(action)
        End Sub

        Public Overrides Function CreatePermission() As IPermission
            Return Nothing
        End Function

    End Class

End Namespace
