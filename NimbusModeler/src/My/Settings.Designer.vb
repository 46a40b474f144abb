Namespace My

    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "9.0.0.0"), _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase

        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings), MySettings)

#Region "My.Settings Auto-Save Functionality"
#If _MyType = "WindowsForms" Then
        Private Shared addedHandler As Boolean

        Private Shared addedHandlerLockObject As New Object

        <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Private Shared Sub AutoSaveSettings(ByVal sender As Global.System.Object, ByVal e As Global.System.EventArgs)
            If My.Application.SaveMySettingsOnExit Then
                My.Settings.Save()
            End If
        End Sub
#End If
#End Region

        Public Shared ReadOnly Property [Default]() As MySettings
            Get

#If _MyType = "WindowsForms" Then
                If Not addedHandler Then
                    SyncLock addedHandlerLockObject
                        If Not addedHandler Then
                            AddHandler My.Application.Shutdown, AddressOf AutoSaveSettings
                            addedHandler = True
                        End If
                    End SyncLock
                End If
#End If
                Return defaultInstance
            End Get
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("20")> _
        Public Property LineSize() As Single
            Get
                Return CType(Me("LineSize"), Single)
            End Get
            Set(ByVal value As Single)
                Me("LineSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("DimGray")> _
        Public Property LineGridColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("LineGridColor"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("LineGridColor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property SaveCompressed() As Boolean
            Get
                Return CType(Me("SaveCompressed"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("SaveCompressed") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property UseWindowVisualStiles() As Boolean
            Get
                Return CType(Me("UseWindowVisualStiles"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("UseWindowVisualStiles") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property Maximized() As Boolean
            Get
                Return CType(Me("Maximized"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("Maximized") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property MultipleWindows() As Boolean
            Get
                Return CType(Me("MultipleWindows"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("MultipleWindows") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property UseStencilBuffer() As Boolean
            Get
                Return CType(Me("UseStencilBuffer"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("UseStencilBuffer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property UseFullSceneAntialiasing() As Boolean
            Get
                Return CType(Me("UseFullSceneAntialiasing"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("UseFullSceneAntialiasing") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("6")> _
        Public Property CoreType() As Integer
            Get
                Return CType(Me("CoreType"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("CoreType") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property FloatingPoint() As Boolean
            Get
                Return CType(Me("FloatingPoint"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("FloatingPoint") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("768")> _
        Public Property BackBufferHeight() As Integer
            Get
                Return CType(Me("BackBufferHeight"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("BackBufferHeight") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1024")> _
        Public Property BackBufferWidth() As Integer
            Get
                Return CType(Me("BackBufferWidth"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("BackBufferWidth") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property ShadingMode() As Integer
            Get
                Return CType(Me("ShadingMode"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("ShadingMode") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("1")> _
        Public Property Cull() As Integer
            Get
                Return CType(Me("Cull"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("Cull") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0.5")> _
        Public Property JointSize() As Decimal
            Get
                Return CType(Me("JointSize"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("JointSize") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("64, 64, 64")> _
        Public Property PreviewBackColor() As Global.System.Drawing.Color
            Get
                Return CType(Me("PreviewBackColor"), Global.System.Drawing.Color)
            End Get
            Set(ByVal value As Global.System.Drawing.Color)
                Me("PreviewBackColor") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property OnlineHelp() As Boolean
            Get
                Return CType(Me("OnlineHelp"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("OnlineHelp") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property GlobalAntialiazedLines() As Boolean
            Get
                Return CType(Me("GlobalAntialiazedLines"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("GlobalAntialiazedLines") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property UseWBuffer() As Boolean
            Get
                Return CType(Me("UseWBuffer"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("UseWBuffer") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property EnablePostProcessing() As Boolean
            Get
                Return CType(Me("EnablePostProcessing"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("EnablePostProcessing") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property LineGridStyle() As Boolean
            Get
                Return CType(Me("LineGridStyle"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("LineGridStyle") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property MultisampleType() As Integer
            Get
                Return CType(Me("MultisampleType"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("MultisampleType") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property MultisampleQuality() As Integer
            Get
                Return CType(Me("MultisampleQuality"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("MultisampleQuality") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property DisableAllMaterials() As Boolean
            Get
                Return CType(Me("DisableAllMaterials"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("DisableAllMaterials") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property EnableBackFacesVerticesSelection() As Boolean
            Get
                Return CType(Me("EnableBackFacesVerticesSelection"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("EnableBackFacesVerticesSelection") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property SemiTransparentMaterials() As Boolean
            Get
                Return CType(Me("SemiTransparentMaterials"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("SemiTransparentMaterials") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property CheckForUpdatesAtStartUp() As Boolean
            Get
                Return CType(Me("CheckForUpdatesAtStartUp"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("CheckForUpdatesAtStartUp") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property LastFileTypeIndex() As Integer
            Get
                Return CType(Me("LastFileTypeIndex"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("LastFileTypeIndex") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property LastEffectFilePath() As String
            Get
                Return CType(Me("LastEffectFilePath"), String)
            End Get
            Set(ByVal value As String)
                Me("LastEffectFilePath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property LastImportFilePath() As String
            Get
                Return CType(Me("LastImportFilePath"), String)
            End Get
            Set(ByVal value As String)
                Me("LastImportFilePath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property LastSceneFilePath() As String
            Get
                Return CType(Me("LastSceneFilePath"), String)
            End Get
            Set(ByVal value As String)
                Me("LastSceneFilePath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property LastTextureFilePath() As String
            Get
                Return CType(Me("LastTextureFilePath"), String)
            End Get
            Set(ByVal value As String)
                Me("LastTextureFilePath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("0")> _
        Public Property LastTextureFileTypeIndex() As Integer
            Get
                Return CType(Me("LastTextureFileTypeIndex"), Integer)
            End Get
            Set(ByVal value As Integer)
                Me("LastTextureFileTypeIndex") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("60")> _
        Public Property VideoFPS() As Decimal
            Get
                Return CType(Me("VideoFPS"), Decimal)
            End Get
            Set(ByVal value As Decimal)
                Me("VideoFPS") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property NormalizeNormals() As Boolean
            Get
                Return CType(Me("NormalizeNormals"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("NormalizeNormals") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property CompressXFileTextures() As Boolean
            Get
                Return CType(Me("CompressXFileTextures"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("CompressXFileTextures") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property MakeTexturePathRelative() As Boolean
            Get
                Return CType(Me("MakeTexturePathRelative"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("MakeTexturePathRelative") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property CompressXFiles() As Boolean
            Get
                Return CType(Me("CompressXFiles"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("CompressXFiles") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("")> _
        Public Property XNAProjectPath() As String
            Get
                Return CType(Me("XNAProjectPath"), String)
            End Get
            Set(ByVal value As String)
                Me("XNAProjectPath") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("False")> _
        Public Property ExportToXNA() As Boolean
            Get
                Return CType(Me("ExportToXNA"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ExportToXNA") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property ObjectToolBoxVisible() As Boolean
            Get
                Return CType(Me("ObjectToolBoxVisible"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ObjectToolBoxVisible") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property SceneHierarchyToolBox() As Boolean
            Get
                Return CType(Me("SceneHierarchyToolBox"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("SceneHierarchyToolBox") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property ObjectPropertiesToolBox() As Boolean
            Get
                Return CType(Me("ObjectPropertiesToolBox"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ObjectPropertiesToolBox") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property MaterialEditorToolBox() As Boolean
            Get
                Return CType(Me("MaterialEditorToolBox"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("MaterialEditorToolBox") = value
            End Set
        End Property

        <Global.System.Configuration.UserScopedSettingAttribute(), Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), Global.System.Configuration.DefaultSettingValueAttribute("True")> _
        Public Property ObjectCreatinoParametersToolBox() As Boolean
            Get
                Return CType(Me("ObjectCreatinoParametersToolBox"), Boolean)
            End Get
            Set(ByVal value As Boolean)
                Me("ObjectCreatinoParametersToolBox") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.NimbusModeler.My.MySettings
            Get
                Return Global.NimbusModeler.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
