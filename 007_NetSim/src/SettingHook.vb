''' <summary>
''' One user setting handed to a dialog by name, so that a check box such as "Don't ask me this
''' again." reads and writes the setting itself.
''' </summary>
Public Class SettingHook(Of T)

    Private ReadOnly mSettingName As String

    Public Sub New(ByVal pSettingName As String)
        mSettingName = pSettingName
    End Sub

    Public Property Value As T
        Get
            Return CType(Common.MyUserSettings()(mSettingName), T)
        End Get
        Set(value As T)
            Common.MyUserSettings()(mSettingName) = value
        End Set
    End Property

End Class
