' A binding converter that compares an integer source with an integer passed as the converter
' parameter, and on the way back returns that parameter.
Imports System.Globalization
Imports System.Windows.Data
Public Class ViewConverter : Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Only a boxed Integer qualifies, so a Long 2 gives False even with the parameter "2". A
        ' missing or unparsable parameter also gives False.
        If Not TypeOf (value) Is Integer Then
            Return False
        End If

        Dim paramInt As Integer
        If Not Integer.TryParse(CStr(parameter), paramInt) Then
            Return False
        End If

        Dim inputInt As Integer = CInt(value)
        Return inputInt = paramInt
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        Dim paramInt As Integer
        ' Returns the parameter's value whatever value is passed back, or 0 when the parameter
        ' doesn't parse.
        If Not Integer.TryParse(CStr(parameter), paramInt) Then
            Return 0
        End If
        Return paramInt

    End Function

End Class
