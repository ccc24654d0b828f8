' A modal dialog shows a message beside the system information icon and can show a checkbox whose
' state is read back afterwards. The shared Show overloads build the window, block on ShowDialog
' and return its result. The two-argument form also writes the checkbox state back through its
' ByRef setting. The upgrade button opens the address held in My.Settings.MHUpdateURL and then
' closes the dialog.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Diagnostics

Partial Public Class UpgradeWindow

    Public Property IsChecked As Boolean
    Public Property ImageSource As System.Windows.Media.ImageSource
    Public Property Message As String
    Public Property IsCheckboxVisible As Boolean

    Public Sub New(ByVal message As String)
        ImageSource = NetSim.Common.ToImageSource(System.Drawing.SystemIcons.Information)
        Me.Owner = System.Windows.Application.Current.MainWindow
        Me.Message = message
        Me.InitializeComponent()
    End Sub

    ''' <summary>
    ''' Here setting is only read to seed the checkbox; the caller's variable changes only when Show
    ''' copies IsChecked back after the dialog closes.
    ''' </summary>
    Public Sub New(ByVal message As String, ByRef setting As Boolean)
        ImageSource = NetSim.Common.ToImageSource(System.Drawing.SystemIcons.Information)
        Me.Owner = System.Windows.Application.Current.MainWindow
        Me.Message = message
        IsChecked = setting
        IsCheckboxVisible = True
        Me.InitializeComponent()
    End Sub

    Private Sub UpgradeButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        System.Diagnostics.Process.Start(My.Settings.MHUpdateURL)
        Close()
    End Sub

    Private Sub OKButton_Click(ByVal sender As Object, ByVal e As RoutedEventArgs)
        Close()
    End Sub

    Public Shared Function Show(ByVal message As String, ByRef setting As Boolean) As Boolean
        Dim win As New UpgradeWindow(message, setting)
        Dim result = win.ShowDialog()
        setting = win.IsChecked
        Return result
    End Function

    Public Shared Function Show(ByVal message As String) As Boolean
        Dim win As New UpgradeWindow(message)
        Return win.ShowDialog()
    End Function

End Class
