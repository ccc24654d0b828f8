' A binding converter that applies the same inversion in both directions, so a two-way binding
' round-trips.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Public Class NegationConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Not is late-bound on Object: a Boolean True becomes False, while an integer would get
        ' its bitwise complement.
        Return Not value
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Not value
    End Function
End Class
