' Shows an element only while activation is in progress, that is, while the status is Activating
' or PreFetching; every other status collapses it.
Imports System.Windows
Imports System.Windows.Data
Imports NetSim.Activation.UI.Model

''' <summary>
''' Converts a <see cref="ActivationStatus"/> value to some <see cref="Visibility"/>.
''' </summary>
Public Class VisibilityToActivationStatusConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        Dim status As ActivationStatus = CType(value, ActivationStatus)

        ' Each other status, including any that may be added later, falls through to Collapsed.
        If status = ActivationStatus.Activating OrElse status = ActivationStatus.PreFetching Then
            Return Visibility.Visible
        Else
            Return Visibility.Collapsed
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' A visibility is never converted back to a status; this method always returns Nothing.
        Return Nothing
    End Function
End Class
