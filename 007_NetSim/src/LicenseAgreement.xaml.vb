' Shows one of two license texts, read from resources embedded in the running assembly and chosen
' by LicenseType. Only the Aua variant reveals the button bar, whose yes button sets DialogResult
' to True and so closes a dialog opened with ShowDialog.
#Region "Imports"

Imports System.Windows
Imports System.Windows.Shapes
Imports System.Resources.Tools
Imports System.Resources
Imports System.IO
Imports System.Reflection

#End Region 'Imports

Partial Public Class LicenseAgreement

#Region "Nested Types"

    Public Enum LicenseType
        Sula
        Aua
    End Enum

#End Region

#Region "Methods"

#Region "Private"

#Region "Control Event Handlers"

#Region "yesButton_Click(...)"

    Private Sub yesButton_Click(sender As Object, e As RoutedEventArgs) Handles yesButton.Click
        DialogResult = True
    End Sub 'yesButton_Click(...)

#End Region 'yesButton_Click(...)

#End Region 'Control Event Handlers

#End Region 'Private

#End Region 'Methods

#Region "Constructor"

    Public Sub New(pLicense As LicenseType)
        InitializeComponent()

        Dim path = ""
        ' Every value other than Aua falls through to the Sula text, with the button bar left at
        ' its XAML visibility.
        If pLicense = LicenseType.Aua Then
            buttonBar.Visibility = Windows.Visibility.Visible
            path = "NetSim.selnero_aua.txt"
        Else
            path = "NetSim.selnero_sula.txt"
        End If

        Try
            ' Names are manifest resource names in the form namespace.file. Any failure, including
            ' a missing resource, falls to the catch block and shows the placeholder text instead.
            Using stream As Stream = Assembly.GetExecutingAssembly().GetManifestResourceStream(path)
                Using reader As New StreamReader(stream)
                    LicenseText.Text = reader.ReadToEnd()
                    ' Leaving from inside the Using blocks still disposes the reader and the
                    ' stream.
                    Exit Sub
                End Using
            End Using
        Catch
            LicenseText.Text = "Could not load resource."
        End Try

    End Sub 'New

#End Region 'Constructor

End Class
