Imports System.Windows.Input

''' <summary>
''' The console of one device: the engine writes the device's output into TextOut and its
''' prompt line into TextIn (it gets both through IUIDeviceHandler.GetTextOut/GetTextIn). Keys
''' typed into TextIn go to Callback.TextInReceived, which hands them to the engine; a paste
''' goes to Callback.PasteConfig.
''' </summary>
Public Class Console
    Inherits UserControl

    Public Property DeviceIndex As Integer
    Public Property Callback As IConsoleEventHandler

    Public ReadOnly Property TextIn As New nsEngine.ThreadSafeTextbox
    Public ReadOnly Property TextOut As New nsEngine.ThreadSafeTextbox

    Public Sub New()
        ' The look comes from the Console page of the preferences, as it stands when the console
        ' is made (each lab load makes new consoles).
        Dim lSettings = Common.MyUserSettings()
        For Each lBox In {TextOut, TextIn}
            lBox.FontFamily = lSettings.ConsoleFont
            lBox.FontSize = lSettings.ConsoleFontSize
            lBox.FontWeight = lSettings.ConsoleFontWeight
            lBox.Foreground = New SolidColorBrush(lSettings.ConsoleForecolor)
            lBox.Background = New SolidColorBrush(lSettings.ConsoleBackcolor)
            lBox.CaretBrush = lBox.Foreground
            lBox.BorderThickness = New Thickness(0)
        Next
        TextOut.IsReadOnly = True
        TextOut.TextWrapping = TextWrapping.Wrap
        TextOut.VerticalScrollBarVisibility = ScrollBarVisibility.Auto
        TextIn.CommandBindings.Add(New CommandBinding(ApplicationCommands.Paste, AddressOf TextIn_Paste))
        AddHandler TextIn.PreviewKeyDown, AddressOf TextIn_PreviewKeyDown

        Dim lPanel As New DockPanel
        DockPanel.SetDock(TextIn, Dock.Bottom)
        lPanel.Children.Add(TextIn)
        lPanel.Children.Add(TextOut)
        Content = lPanel
    End Sub

    Private Sub TextIn_PreviewKeyDown(sender As Object, e As KeyEventArgs)
        If Callback Is Nothing Then Exit Sub
        ' The paste gesture is left to the Paste command binding, which sends the whole text.
        If ApplicationCommands.Paste.InputGestures.Cast(Of InputGesture)().Any(Function(g) g.Matches(sender, e)) Then Exit Sub
        Callback.TextInReceived(DeviceIndex, sender, e)
    End Sub

    Private Sub TextIn_Paste(sender As Object, e As ExecutedRoutedEventArgs)
        If Callback IsNot Nothing AndAlso Clipboard.ContainsText() Then
            Callback.PasteConfig(DeviceIndex, Clipboard.GetText())
        End If
    End Sub

End Class
