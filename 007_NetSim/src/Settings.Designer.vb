Option Strict On
Option Explicit On


<Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
 Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "12.0.0.0"), _
 Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
Partial Public NotInheritable Class Settings
    Inherits Global.System.Configuration.ApplicationSettingsBase

    Private Shared defaultInstance As Settings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New Settings()), Settings)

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

    Public Shared ReadOnly Property [Default]() As Settings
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

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property ShowCompilerWelcome() As Boolean
        Get
            Return CType(Me("ShowCompilerWelcome"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("ShowCompilerWelcome") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Courier New")> _
    Public Property ConsoleFont() As Global.System.Windows.Media.FontFamily
        Get
            Return CType(Me("ConsoleFont"), Global.System.Windows.Media.FontFamily)
        End Get
        Set(ByVal value As Global.System.Windows.Media.FontFamily)
            Me("ConsoleFont") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("#FFFFFFFF")> _
    Public Property ConsoleForecolor() As Global.System.Windows.Media.Color
        Get
            Return CType(Me("ConsoleForecolor"), Global.System.Windows.Media.Color)
        End Get
        Set(ByVal value As Global.System.Windows.Media.Color)
            Me("ConsoleForecolor") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("#FF000000")> _
    Public Property ConsoleBackcolor() As Global.System.Windows.Media.Color
        Get
            Return CType(Me("ConsoleBackcolor"), Global.System.Windows.Media.Color)
        End Get
        Set(ByVal value As Global.System.Windows.Media.Color)
            Me("ConsoleBackcolor") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("12")> _
    Public Property ConsoleFontSize() As Integer
        Get
            Return CType(Me("ConsoleFontSize"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("ConsoleFontSize") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Normal")> _
    Public Property ConsoleFontWeight() As Global.System.Windows.FontWeight
        Get
            Return CType(Me("ConsoleFontWeight"), Global.System.Windows.FontWeight)
        End Get
        Set(ByVal value As Global.System.Windows.FontWeight)
            Me("ConsoleFontWeight") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("#FFEFB6B6")> _
    Public Property GradeMissingColor() As Global.System.Windows.Media.Color
        Get
            Return CType(Me("GradeMissingColor"), Global.System.Windows.Media.Color)
        End Get
        Set(ByVal value As Global.System.Windows.Media.Color)
            Me("GradeMissingColor") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("#FF62B0FF")> _
    Public Property GradeExtraColor() As Global.System.Windows.Media.Color
        Get
            Return CType(Me("GradeExtraColor"), Global.System.Windows.Media.Color)
        End Get
        Set(ByVal value As Global.System.Windows.Media.Color)
            Me("GradeExtraColor") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property GradeShowOnlyMissing() As Boolean
        Get
            Return CType(Me("GradeShowOnlyMissing"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("GradeShowOnlyMissing") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property GradeHighlightMissing() As Boolean
        Get
            Return CType(Me("GradeHighlightMissing"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("GradeHighlightMissing") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property GradeHighlightExtra() As Boolean
        Get
            Return CType(Me("GradeHighlightExtra"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("GradeHighlightExtra") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property ShowActivationDetail() As Boolean
        Get
            Return CType(Me("ShowActivationDetail"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("ShowActivationDetail") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("C:\Windows\System32")> _
    Public Property TelnetPath() As String
        Get
            Return CType(Me("TelnetPath"), String)
        End Get
        Set(ByVal value As String)
            Me("TelnetPath") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property AutoCollapseTree() As Boolean
        Get
            Return CType(Me("AutoCollapseTree"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AutoCollapseTree") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property AutoHideMenu() As Boolean
        Get
            Return CType(Me("AutoHideMenu"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AutoHideMenu") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property HideStatusBar() As Boolean
        Get
            Return CType(Me("HideStatusBar"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("HideStatusBar") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property HideToolbar() As Boolean
        Get
            Return CType(Me("HideToolbar"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("HideToolbar") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property LoadNewsFeed() As Boolean
        Get
            Return CType(Me("LoadNewsFeed"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("LoadNewsFeed") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property CheckForUpdates() As Boolean
        Get
            Return CType(Me("CheckForUpdates"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("CheckForUpdates") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("5")> _
    Public Property RecentLabsToShow() As Integer
        Get
            Return CType(Me("RecentLabsToShow"), Integer)
        End Get
        Set(ByVal value As Integer)
            Me("RecentLabsToShow") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property AutoCloseProgress() As Boolean
        Get
            Return CType(Me("AutoCloseProgress"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AutoCloseProgress") = value
        End Set
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("vendor_sula.txt")> _
    Public ReadOnly Property SUAgreementFileName() As String
        Get
            Return CType(Me("SUAgreementFileName"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("vendor_aua.txt")> _
    Public ReadOnly Property LSAgreementFileName() As String
        Get
            Return CType(Me("LSAgreementFileName"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("usermanual.xps")> _
    Public ReadOnly Property UserManualFileName() As String
        Get
            Return CType(Me("UserManualFileName"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("http://www.vendor.example/support/NetSim-Support-Topics.html")> _
    Public ReadOnly Property SupportUrl() As String
        Get
            Return CType(Me("SupportUrl"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("https://www.vendor.example/account/supporttickets")> _
    Public ReadOnly Property SupportTicketUrl() As String
        Get
            Return CType(Me("SupportTicketUrl"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("http://blog.vendor.example/CMS/UI/Modules/BizBlogger/rss.aspx")> _
    Public ReadOnly Property SpecialOffersUrl() As String
        Get
            Return CType(Me("SpecialOffersUrl"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("http://www.youtube.com/playlist?list=PL7a_V2KlyF_z766ibltIJ4HGBiKekTUOy")> _
    Public ReadOnly Property NetSimVideoDemo() As String
        Get
            Return CType(Me("NetSimVideoDemo"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("http://www.vendor.example")> _
    Public ReadOnly Property HomeUrl() As String
        Get
            Return CType(Me("HomeUrl"), String)
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property DontNotifyLabSavePath() As Boolean
        Get
            Return CType(Me("DontNotifyLabSavePath"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("DontNotifyLabSavePath") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property DontConfirmClose() As Boolean
        Get
            Return CType(Me("DontConfirmClose"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("DontConfirmClose") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Direct")> _
    Public Property ProxyConnection() As String
        Get
            Return CType(Me("ProxyConnection"), String)
        End Get
        Set(ByVal value As String)
            Me("ProxyConnection") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property ProxyAddress() As String
        Get
            Return CType(Me("ProxyAddress"), String)
        End Get
        Set(ByVal value As String)
            Me("ProxyAddress") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property ProxyUsername() As String
        Get
            Return CType(Me("ProxyUsername"), String)
        End Get
        Set(ByVal value As String)
            Me("ProxyUsername") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property ProxyPassword() As String
        Get
            Return CType(Me("ProxyPassword"), String)
        End Get
        Set(ByVal value As String)
            Me("ProxyPassword") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property ProxyDomain() As String
        Get
            Return CType(Me("ProxyDomain"), String)
        End Get
        Set(ByVal value As String)
            Me("ProxyDomain") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property ProxyPort() As String
        Get
            Return CType(Me("ProxyPort"), String)
        End Get
        Set(ByVal value As String)
            Me("ProxyPort") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Home")> _
    Public Property StartupView() As String
        Get
            Return CType(Me("StartupView"), String)
        End Get
        Set(ByVal value As String)
            Me("StartupView") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property AutoLoadExternalViewer() As Boolean
        Get
            Return CType(Me("AutoLoadExternalViewer"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AutoLoadExternalViewer") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("http://www.vendor.example/RSS/CustomerOffer2.aspx?AK=")> _
    Public Property CustomerOffersUrl() As String
        Get
            Return CType(Me("CustomerOffersUrl"), String)
        End Get
        Set(ByVal value As String)
            Me("CustomerOffersUrl") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property DontConfirmClear() As Boolean
        Get
            Return CType(Me("DontConfirmClear"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("DontConfirmClear") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property DontConfirmDelete() As Boolean
        Get
            Return CType(Me("DontConfirmDelete"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("DontConfirmDelete") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property FixedWidthFonts() As Boolean
        Get
            Return CType(Me("FixedWidthFonts"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("FixedWidthFonts") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property GradingEnabled() As Boolean
        Get
            Return CType(Me("GradingEnabled"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("GradingEnabled") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property SolutionsEnabled() As Boolean
        Get
            Return CType(Me("SolutionsEnabled"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("SolutionsEnabled") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("Window")> _
    Public Property CliMode() As String
        Get
            Return CType(Me("CliMode"), String)
        End Get
        Set(ByVal value As String)
            Me("CliMode") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property AutoExpandTree() As Boolean
        Get
            Return CType(Me("AutoExpandTree"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AutoExpandTree") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property IsFirstRun() As Boolean
        Get
            Return CType(Me("IsFirstRun"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("IsFirstRun") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property RememberRestoreLabDecision() As Boolean
        Get
            Return CType(Me("RememberRestoreLabDecision"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("RememberRestoreLabDecision") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property RestoreLabDecision() As Boolean
        Get
            Return CType(Me("RestoreLabDecision"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("RestoreLabDecision") = value
        End Set
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public ReadOnly Property SpecialOffersUrl1() As String
        Get
            Return CType(Me("SpecialOffersUrl1"), String)
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property LabFilePath() As String
        Get
            Return CType(Me("LabFilePath"), String)
        End Get
        Set(ByVal value As String)
            Me("LabFilePath") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property CallUpgrade() As Boolean
        Get
            Return CType(Me("CallUpgrade"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("CallUpgrade") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property AutoCollapseNavigation() As Boolean
        Get
            Return CType(Me("AutoCollapseNavigation"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AutoCollapseNavigation") = value
        End Set
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("%AppData%")> _
    Public ReadOnly Property nsAppDataEnvironmentVariable() As String
        Get
            Return CType(Me("nsAppDataEnvironmentVariable"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("%ProgramFiles%")> _
    Public ReadOnly Property nsProgramFilesEnvironmentVariable() As String
        Get
            Return CType(Me("nsProgramFilesEnvironmentVariable"), String)
        End Get
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("http://services.vendor.example/test/netsim11services/NETSIM11_CURRENT_DISTRIB/UpdateM" & _
        "anifest.xml")> _
    Public ReadOnly Property ManifestURL() As String
        Get
            Return CType(Me("ManifestURL"), String)
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("")> _
    Public Property MainWindowPlacement() As String
        Get
            Return CType(Me("MainWindowPlacement"), String)
        End Get
        Set(ByVal value As String)
            Me("MainWindowPlacement") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property AutoOpenConsoles() As Boolean
        Get
            Return CType(Me("AutoOpenConsoles"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AutoOpenConsoles") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property DisplayReleaseNotes() As Boolean
        Get
            Return CType(Me("DisplayReleaseNotes"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("DisplayReleaseNotes") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("9.1")> _
    Public Property ApplicationVersion() As String
        Get
            Return CType(Me("ApplicationVersion"), String)
        End Get
        Set(ByVal value As String)
            Me("ApplicationVersion") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property DontDisplayEvaluateCompiler() As Boolean
        Get
            Return CType(Me("DontDisplayEvaluateCompiler"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("DontDisplayEvaluateCompiler") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property DontDisplayEvaluateDesigner() As Boolean
        Get
            Return CType(Me("DontDisplayEvaluateDesigner"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("DontDisplayEvaluateDesigner") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property DisableTips() As Boolean
        Get
            Return CType(Me("DisableTips"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("DisableTips") = value
        End Set
    End Property

    <Global.System.Configuration.ApplicationScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("http://www.vendor.example/netsim-partners-special-offers")> _
    Public ReadOnly Property MHUpdateURL() As String
        Get
            Return CType(Me("MHUpdateURL"), String)
        End Get
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property DontAskToCloseGuidedTips() As Boolean
        Get
            Return CType(Me("DontAskToCloseGuidedTips"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("DontAskToCloseGuidedTips") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property DataCachingEnabled() As Boolean
        Get
            Return CType(Me("DataCachingEnabled"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("DataCachingEnabled") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("http://www.vendor.example/")> _
    Public Property PrivacyPolicyLink() As String
        Get
            Return CType(Me("PrivacyPolicyLink"), String)
        End Get
        Set(ByVal value As String)
            Me("PrivacyPolicyLink") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("False")> _
    Public Property AcknowledgedPrivacyPolicy() As Boolean
        Get
            Return CType(Me("AcknowledgedPrivacyPolicy"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("AcknowledgedPrivacyPolicy") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("True")> _
    Public Property UserSolutionsEnabled() As Boolean
        Get
            Return CType(Me("UserSolutionsEnabled"), Boolean)
        End Get
        Set(ByVal value As Boolean)
            Me("UserSolutionsEnabled") = value
        End Set
    End Property

    <Global.System.Configuration.UserScopedSettingAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Configuration.DefaultSettingValueAttribute("UnifiedPane")> _
    Public Property GradeResultsViewer() As Global.NetSim.Grade.UI.LabResultsParameters.ResultsViewerEnum
        Get
            Return CType(Me("GradeResultsViewer"), Global.NetSim.Grade.UI.LabResultsParameters.ResultsViewerEnum)
        End Get
        Set(ByVal value As Global.NetSim.Grade.UI.LabResultsParameters.ResultsViewerEnum)
            Me("GradeResultsViewer") = value
        End Set
    End Property
End Class

Namespace My

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()> _
    Friend Module MySettingsProperty

        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.NetSim.Settings
            Get
                Return Global.NetSim.Settings.Default
            End Get
        End Property
    End Module
End Namespace
