Option Strict On
Option Explicit On


<Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced),  _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0")>  _
Partial Friend NotInheritable Class AppSettings
    Inherits Global.System.Configuration.ApplicationSettingsBase
    
    Private Shared defaultInstance As AppSettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New AppSettings()),AppSettings)
    
    Public Shared ReadOnly Property [Default]() As AppSettings
        Get
            Return defaultInstance
        End Get
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("1024")>  _
    Public Property gImgWidth() As Integer
        Get
            Return CType(Me(StringTable.aw(375543289)),Integer)
        End Get
        Set
            Me(StringTable.aw(375543289)) = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("768")>  _
    Public Property gImgHeight() As Integer
        Get
            Return CType(Me(StringTable.aw(375543273)),Integer)
        End Get
        Set
            Me(StringTable.aw(375543273)) = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("Jpeg")>  _
    Public Property gImgFormat() As Global.System.Drawing.Imaging.ImageFormat
        Get
            Return CType(Me(StringTable.aw(375543194)),Global.System.Drawing.Imaging.ImageFormat)
        End Get
        Set
            Me(StringTable.aw(375543194)) = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("False")>  _
    Public Property gImgOptOnly() As Boolean
        Get
            Return CType(Me(StringTable.aw(375543179)),Boolean)
        End Get
        Set
            Me(StringTable.aw(375543179)) = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("True")>  _
    Public Property gImgMaintainAsp() As Boolean
        Get
            Return CType(Me(StringTable.aw(375543229)),Boolean)
        End Get
        Set
            Me(StringTable.aw(375543229)) = value
        End Set
    End Property
    
    <Global.System.Configuration.UserScopedSettingAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Configuration.DefaultSettingValueAttribute("2")>  _
    Public Property gThreadCount() As Integer
        Get
            Return CType(Me(StringTable.aw(375543203)),Integer)
        End Get
        Set
            Me(StringTable.aw(375543203)) = value
        End Set
    End Property
End Class
