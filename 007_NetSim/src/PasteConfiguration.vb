''' <summary>
''' Asks for configuration text to paste into the selected device's console. ShowDialog is True
''' when the user confirms; Configurations then holds the text.
''' </summary>
Public Class PasteConfiguration
    Inherits Window

    Private ReadOnly mText As New TextBox With {.AcceptsReturn = True, .AcceptsTab = True, .FontFamily = New FontFamily("Courier New"),
                                                 .VerticalScrollBarVisibility = ScrollBarVisibility.Auto, .HorizontalScrollBarVisibility = ScrollBarVisibility.Auto}

    Public ReadOnly Property Configurations As String
        Get
            Return mText.Text
        End Get
    End Property

    Public Sub New()
        Title = "Paste Configuration"
        Width = 500
        Height = 400
        WindowStartupLocation = WindowStartupLocation.CenterOwner

        Dim lOk As New Button With {.Content = "OK", .Width = 75, .Margin = New Thickness(4), .IsDefault = True}
        Dim lCancel As New Button With {.Content = "Cancel", .Width = 75, .Margin = New Thickness(4), .IsCancel = True}
        AddHandler lOk.Click, Sub() DialogResult = True

        Dim lButtons As New StackPanel With {.Orientation = Orientation.Horizontal, .HorizontalAlignment = HorizontalAlignment.Right}
        lButtons.Children.Add(lOk)
        lButtons.Children.Add(lCancel)
        Dim lPanel As New DockPanel
        DockPanel.SetDock(lButtons, Dock.Bottom)
        lPanel.Children.Add(New TextBlock With {.Text = "Paste the configuration commands below:", .Margin = New Thickness(4)})
        DockPanel.SetDock(lPanel.Children(0), Dock.Top)
        lPanel.Children.Add(lButtons)
        lPanel.Children.Add(mText)
        Content = lPanel
        AddHandler Loaded, Sub() mText.Focus()
    End Sub

End Class
