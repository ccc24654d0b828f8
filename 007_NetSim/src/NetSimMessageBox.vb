' Puts a custom dialog window behind message-box style overloads. The Show overloads fill in what
' they omit with fixed defaults: no owner, an empty caption, the OK button, no icon and OK as the
' default result. They then forward to the full six-argument Show or straight to ShowContent.
' ShowContent alone builds the dialog, shows it modally and returns its result. Overloads that
' take a SettingHook also show a check box, whose state is read from the hook before the dialog
' opens and written back after it closes.
Imports System.Windows

Public NotInheritable Class NetSimMessageBox


    ''' <summary>
    ''' The shortest overload shows an OK box with no owner and no caption.
    ''' </summary>
    Public Shared Function Show(ByVal pText As String) As MessageBoxResult
        Return Show(Nothing, pText, "", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.OK)
    End Function

    Public Shared Function Show(ByVal pText As String, ByVal pCaption As String) As MessageBoxResult
        Return Show(Nothing, pText, pCaption, MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.OK)
    End Function

    Public Shared Function Show(ByVal pOwner As Window, ByVal pText As String) As MessageBoxResult
        Return Show(pOwner, pText, "", MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.OK)
    End Function

    Public Shared Function Show(ByVal pText As String, ByVal pCaption As String, ByVal pButtons As MessageBoxButton) As MessageBoxResult
        Return Show(Nothing, pText, pCaption, pButtons, MessageBoxImage.None, MessageBoxResult.OK)
    End Function

    Public Shared Function Show(ByVal pOwner As Window, ByVal pText As String, ByVal pCaption As String) As MessageBoxResult
        Return Show(pOwner, pText, pCaption, MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.OK)
    End Function

    Public Shared Function Show(ByVal pText As String, ByVal pCaption As String, ByVal pButtons As MessageBoxButton, _
                                ByVal pIcon As MessageBoxImage) As MessageBoxResult
        Return Show(Nothing, pText, pCaption, pButtons, pIcon, MessageBoxResult.OK)
    End Function

    Public Shared Function Show(ByVal pOwner As Window, ByVal pText As String, ByVal pCaption As String, ByVal pButtons As MessageBoxButton) As MessageBoxResult
        Return Show(pOwner, pText, pCaption, pButtons, MessageBoxImage.None, MessageBoxResult.OK)
    End Function

    Public Shared Function Show(ByVal pText As String, ByVal pCaption As String, ByVal pButtons As MessageBoxButton, _
                                ByVal pIcon As MessageBoxImage, ByVal pDefaultResult As MessageBoxResult) As MessageBoxResult
        Return Show(Nothing, pText, pCaption, pButtons, pIcon, pDefaultResult)
    End Function

    Public Shared Function Show(ByVal pOwner As Window, ByVal pText As String, ByVal pCaption As String, ByVal pButtons As MessageBoxButton, _
                                ByVal pIcon As MessageBoxImage) As MessageBoxResult
        Return Show(pOwner, pText, pCaption, pButtons, pIcon, MessageBoxResult.OK)
    End Function

    ''' <summary>
    ''' pIsChecked is ByRef, but only its Value is changed; the hook reference itself is never
    ''' replaced.
    ''' </summary>
    Public Shared Function Show(ByVal pOwner As Window, ByVal pText As String, ByVal pCaption As String, ByVal pButtons As MessageBoxButton, _
                                ByVal pIcon As MessageBoxImage, ByRef pIsChecked As SettingHook(Of [Boolean])) As MessageBoxResult
        ' Without a custom prompt, the check box reads "Don't ask me this again." and OK is the
        ' default result.
        Return ShowContent(pOwner, pText, pCaption, pButtons, pIcon, pIsChecked, "Don't ask me this again.", MessageBoxResult.OK)
    End Function

    Public Shared Function Show(ByVal pOwner As Window, ByVal pText As String, ByVal pCaption As String, ByVal pButtons As MessageBoxButton, _
                                ByVal pIcon As MessageBoxImage, ByRef pIsChecked As SettingHook(Of [Boolean]), ByVal pAreYouSure As String) As MessageBoxResult
        Return ShowContent(pOwner, pText, pCaption, pButtons, pIcon, pIsChecked, pAreYouSure, MessageBoxResult.OK)
    End Function

    Public Shared Function Show(ByVal pOwner As Window, ByVal pText As String, ByVal pCaption As String, ByVal pButtons As MessageBoxButton, _
                                ByVal pIcon As MessageBoxImage, ByVal pDefaultResult As MessageBoxResult) As MessageBoxResult


        ' Passing Nothing for the hook hides the check box, so the empty prompt text is never
        ' seen.
        Return ShowContent(pOwner, pText, pCaption, pButtons, pIcon, Nothing, "", pDefaultResult)
    End Function

    Public Shared Function Show(ByVal pOwner As Window, ByVal pText As String, ByVal pCaption As String, ByVal pButtons As MessageBoxButton, _
                               ByVal pIcon As MessageBoxImage, ByRef pIsChecked As SettingHook(Of [Boolean]), ByVal pAreYouSure As String, _
                               ByVal pDefaultResult As MessageBoxResult) As MessageBoxResult

        Return ShowContent(pOwner, pText, pCaption, pButtons, pIcon, pIsChecked, pAreYouSure, pDefaultResult)
    End Function

    Private Shared Function ShowContent(ByVal pOwner As Window, ByVal pText As String, ByVal pCaption As String, ByVal pButtons As MessageBoxButton, _
                                ByVal pIcon As MessageBoxImage, ByRef pIsChecked As SettingHook(Of [Boolean]), ByVal pAreYouSure As String, _
                                ByVal pDefaultResult As MessageBoxResult) As MessageBoxResult


        ' The owner may be Nothing, as every owner-less overload passes, and the window receives
        ' it unchanged.
        Dim lWindow As New NetSimMessageBoxWindow(pOwner, pText, pCaption, pButtons, pIcon, pDefaultResult)
        ' The check box shows only with a setting to keep its answer in.
        lWindow.IsCheckboxVisible = pIsChecked IsNot Nothing
        lWindow.CheckboxText = pAreYouSure
        ' A hook that is Nothing leaves the box unchecked; otherwise the box starts from the
        ' stored setting.
        lWindow.IsChecked = pIsChecked IsNot Nothing AndAlso pIsChecked.Value
        ' ShowDialog blocks until the user closes the dialog, so the check state and result are
        ' read only afterwards.
        lWindow.ShowDialog()
        ' The hook is updated on every close, whichever button was pressed, so unchecking the box
        ' also clears the setting.
        If pIsChecked IsNot Nothing Then pIsChecked.Value = lWindow.IsChecked
        ' The value returned comes from the window's own Result, not from ShowDialog's Boolean.
        Return lWindow.Result()
    End Function

End Class
