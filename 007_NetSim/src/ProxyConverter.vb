' A one-way binding converter that gives True only for a value that converts to the integer 2.
' ConvertBack always throws.
Imports System.Globalization
Imports System.Windows.Data
Public Class ProxyConverter : Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Try
            ' CInt rounds numbers and parses strings, so "2" and 2.4 also give True. A value that
            ' can't be converted is caught and gives False.
            Dim pref As Integer = CInt(value)
            Return pref = 2
        Catch : End Try
        Return False
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New Exception("ProxyConverter.ConvertBack() not implemented")
    End Function

End Class
