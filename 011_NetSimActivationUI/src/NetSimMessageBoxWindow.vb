' Implements the dialog behind NetSimMessageBox. The constructor turns the requested buttons and
' icon into plain Boolean and image properties. The XAML bindings read those properties once the
' Loaded handler makes the window its own DataContext. Each button handler records a
' MessageBoxResult and closes the window, and callers read Result after ShowDialog returns.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Interop

Partial Public Class NetSimMessageBoxWindow

#Region " Properties "

    Public Property YesNoVisibility() As Boolean
    Public Property OkVisibility() As Boolean
    Public Property CancelVisibility() As Boolean
    Public Property Message() As String
    Public Property Buttons() As MessageBoxButton
    Public Property ImageSource() As ImageSource
    Public Property IsImageVisible() As Boolean
    Public Property DefaultResult() As MessageBoxResult
    Public Property Result() As MessageBoxResult
    Public Property IsChecked() As Boolean
    Public Property IsCheckboxVisible As Boolean
    Public Property CheckboxText As String

#End Region

#Region " Methods "

    ''' <summary>
    ''' Converts a GDI icon to a WPF BitmapSource through its native handle, using the icon's full
    ''' area and default size options.
    ''' </summary>
    Public Function ToImageSource(ByVal pIcon As System.Drawing.Icon) As ImageSource
        Return System.Windows.Interop.Imaging.CreateBitmapSourceFromHIcon(pIcon.Handle, Int32Rect.Empty, BitmapSizeOptions.FromEmptyOptions())
    End Function


#End Region

#Region "Constructor"

    Public Sub New(ByVal pOwner As Window, ByVal pText As String, ByVal pCaption As String, ByVal pButtons As MessageBoxButton, ByVal pIcon As MessageBoxImage, ByVal pDefaultResult As MessageBoxResult)
        Owner = pOwner
        Title = pCaption
        Message = pText
        Buttons = pButtons
        DefaultResult = pDefaultResult

        ' With MessageBoxImage.None no image is created, and IsImageVisible stays False.
        If pIcon <> MessageBoxImage.None Then
            ImageSource = ToImageSource(GetImage(pIcon))
            IsImageVisible = True
        End If

        ' Only the visibility flags are set here, because the named buttons do not exist until
        ' InitializeComponent runs, so their keyboard roles are assigned after that call.
        If pButtons = MessageBoxButton.OK Then
            OkVisibility = True
        ElseIf pButtons = MessageBoxButton.OKCancel Then
            OkVisibility = True
            CancelVisibility = True
        ElseIf pButtons = MessageBoxButton.YesNo Then
            YesNoVisibility = True
        ElseIf pButtons = MessageBoxButton.YesNoCancel Then
            YesNoVisibility = True
            CancelVisibility = True
        End If

        IsCheckboxVisible = False

        InitializeComponent()

        ' IsDefault makes Enter click a button and IsCancel makes Escape click it. With a single
        ' OK button both keys return OK, and with YesNo, Escape answers No.
        If pButtons = MessageBoxButton.OK Then
            OkButton.IsCancel = True
            OkButton.IsDefault = True
        ElseIf pButtons = MessageBoxButton.OKCancel Then
            OkButton.IsDefault = True
            CancelButton.IsCancel = True
        ElseIf pButtons = MessageBoxButton.YesNo Then
            YesButton.IsDefault = True
            NoButton.IsCancel = True
        ElseIf pButtons = MessageBoxButton.YesNoCancel Then
            ' For YesNoCancel, Escape maps to Cancel rather than No.
            YesButton.IsDefault = True
            CancelButton.IsCancel = True
        End If

    End Sub

#End Region

#Region " Event Handlers "

    Private Sub NetSimMessageBoxWindow_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Setting DataContext to the window itself lets the XAML bind to the properties the
        ' constructor filled in.
        DataContext = Me
    End Sub

    Private Sub YesButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        ' Yes, No and OK all report DialogResult True and only Cancel reports False, so callers
        ' must inspect Result to tell the answers apart.
        Me.DialogResult = True
        Me.Result = MessageBoxResult.Yes
        Me.Close()
    End Sub

    Private Sub NoButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.DialogResult = True
        Me.Result = MessageBoxResult.No
        Me.Close()
    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.DialogResult = True
        Me.Result = MessageBoxResult.OK
        Me.Close()
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Me.DialogResult = False
        Me.Result = MessageBoxResult.Cancel
        Me.Close()
    End Sub

#End Region

#Region " Private Methods "

    Private Function GetImage(ByVal pIcon As MessageBoxImage) As System.Drawing.Icon

        ' Several MessageBoxImage names share one value (Hand and Error, Asterisk and Information,
        ' Exclamation and Warning), so Select Case returns the system icon of the first matching
        ' case.
        Select Case pIcon
            Case MessageBoxImage.Asterisk
                Return System.Drawing.SystemIcons.Asterisk
            Case MessageBoxImage.Error
                Return System.Drawing.SystemIcons.Error
            Case MessageBoxImage.Hand
                Return System.Drawing.SystemIcons.Hand
            Case MessageBoxImage.Exclamation
                Return System.Drawing.SystemIcons.Exclamation
            Case MessageBoxImage.Information
                Return System.Drawing.SystemIcons.Information
            Case MessageBoxImage.Question
                Return System.Drawing.SystemIcons.Question
            Case MessageBoxImage.Warning
                Return System.Drawing.SystemIcons.Warning
            Case Else
                Return Nothing
        End Select
    End Function

#End Region

End Class
