' Offers MessageBox-style Show overloads that fill any missing argument with a default (no owner,
' empty caption, OK button, no icon, OK default result), and each overload ends in the
' six-argument one. That overload passes everything to ShowContent, which builds a
' NetSimMessageBoxWindow, shows it modally and returns the MessageBoxResult the window recorded.
Imports System.Windows
Imports System.Windows.Interop

''' <summary>
''' A custom messagebox.
''' </summary>
Public NotInheritable Class NetSimMessageBox

    ''' <summary>
    ''' With only text, the box has no owner, an empty caption and a single OK button.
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

    Public Shared Function Show(ByVal pText As String, pCaption As String, ByVal pButtons As MessageBoxButton) As MessageBoxResult
        Return Show(Nothing, pText, pCaption, pButtons, MessageBoxImage.None, MessageBoxResult.OK)
    End Function

    Public Shared Function Show(ByVal pOwner As Window, ByVal pText As String, ByVal pCaption As String) As MessageBoxResult
        Return Show(pOwner, pText, pCaption, MessageBoxButton.OK, MessageBoxImage.None, MessageBoxResult.OK)
    End Function

    Public Shared Function Show(ByVal pText As String, pCaption As String, ByVal pButtons As MessageBoxButton, ByVal pIcon As MessageBoxImage) As MessageBoxResult
        Return Show(Nothing, pText, pCaption, pButtons, pIcon, MessageBoxResult.OK)
    End Function

    Public Shared Function Show(ByVal pOwner As Window, ByVal pText As String, pCaption As String, ByVal pButtons As MessageBoxButton) As MessageBoxResult
        Return Show(pOwner, pText, pCaption, pButtons, MessageBoxImage.None, MessageBoxResult.OK)
    End Function

    Public Shared Function Show(ByVal pText As String, pCaption As String, ByVal pButtons As MessageBoxButton, ByVal pIcon As MessageBoxImage, ByVal pDefaultResult As MessageBoxResult) As MessageBoxResult
        Return Show(Nothing, pText, pCaption, pButtons, pIcon, pDefaultResult)
    End Function

    Public Shared Function Show(ByVal pOwner As Window, ByVal pText As String, pCaption As String, ByVal pButtons As MessageBoxButton, ByVal pIcon As MessageBoxImage) As MessageBoxResult
        Return Show(pOwner, pText, pCaption, pButtons, pIcon, MessageBoxResult.OK)
    End Function

    ''' <summary>
    ''' Every other overload ends here, so a change to the display path for all callers belongs in
    ''' this method or in ShowContent.
    ''' </summary>
    Public Shared Function Show(ByVal pOwner As Window, ByVal pText As String, pCaption As String, ByVal pButtons As MessageBoxButton, ByVal pIcon As MessageBoxImage, ByVal pDefaultResult As MessageBoxResult) As MessageBoxResult
        Return ShowContent(pOwner, pText, pCaption, pButtons, pIcon, pDefaultResult)
    End Function

    Private Shared Function ShowContent(ByVal pOwner As Window, ByVal pText As String, pCaption As String, ByVal pButtons As MessageBoxButton, ByVal pIcon As MessageBoxImage, ByVal pDefaultResult As MessageBoxResult) As MessageBoxResult
        ' A new window is built for each call, and its constructor picks the visible buttons and
        ' the Enter and Escape keys from pButtons.
        Dim messageBoxWindow = New NetSimMessageBoxWindow(pOwner, pText, pCaption, pButtons, pIcon, pDefaultResult)
        ' ShowDialog blocks until the window closes, so Result is read only after a button handler
        ' or the title-bar close has finished.
        messageBoxWindow.ShowDialog()

        ' If the window was closed without a button click, no handler set Result, and it keeps its
        ' default value, MessageBoxResult.None.
        Return messageBoxWindow.Result
    End Function


End Class
