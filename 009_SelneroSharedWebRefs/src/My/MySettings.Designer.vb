Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "10.0.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Friend NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://services.example/test/ResultsSubmitter.asmx")>  _
        Public ReadOnly Property Selnero_Shared_WebRefs_ResultsSubmitterServices_ResultsSubmitter() As String
            Get
                Return CType(Me("Selnero_Shared_WebRefs_ResultsSubmitterServices_ResultsSubmitter"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://services.example/FileAccess.asmx")>  _
        Public ReadOnly Property Selnero_Shared_WebRefs_FileAccessServices_FileAccess() As String
            Get
                Return CType(Me("Selnero_Shared_WebRefs_FileAccessServices_FileAccess"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://services.example/Helpers.asmx")>  _
        Public ReadOnly Property Selnero_Shared_WebRefs_HelperServices_Helpers() As String
            Get
                Return CType(Me("Selnero_Shared_WebRefs_HelperServices_Helpers"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://services.example/test/Logging.asmx")>  _
        Public ReadOnly Property Selnero_Shared_WebRefs_LoggingServices_Logging() As String
            Get
                Return CType(Me("Selnero_Shared_WebRefs_LoggingServices_Logging"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://dev-services.example/UserAccess.asmx")>  _
        Public ReadOnly Property Selnero_Shared_WebRefs_UserAccessServices_UserAccess() As String
            Get
                Return CType(Me("Selnero_Shared_WebRefs_UserAccessServices_UserAccess"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://services.example/netsimaccess.asmx")>  _
        Public ReadOnly Property Selnero_Shared_WebRefs_NetSimAccessServices_NetsimAccess() As String
            Get
                Return CType(Me("Selnero_Shared_WebRefs_NetSimAccessServices_NetsimAccess"),String)
            End Get
        End Property
        
        <Global.System.Configuration.ApplicationScopedSettingAttribute(),  _
         Global.System.Configuration.SpecialSettingAttribute(Global.System.Configuration.SpecialSetting.WebServiceUrl),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("http://localhost/Selnero.WebServices/ExSimFileAccess.asmx")>  _
        Public ReadOnly Property Selnero_Shared_WebRefs_ExSimFileAccessServices_ExSimFileAccess() As String
            Get
                Return CType(Me("Selnero_Shared_WebRefs_ExSimFileAccessServices_ExSimFileAccess"),String)
            End Get
        End Property
    End Class
End Namespace
