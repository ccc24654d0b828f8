Imports System.Globalization
Imports System.Windows.Data 'IValueConverter

Namespace Common

    ''' <summary>
    ''' Convertes an Enum value to its corresponding
    ''' Boolean value that can be used in IsChecked binding for example
    ''' </summary>
    Public Class EnumToBooleanConverter
        Implements IValueConverter

        ''' <summary>
        ''' Converts Enum Member to its corresponding
        ''' Boolean value - supplied in the ConverterParameter
        ''' </summary>
        Public Function Convert(value As Object, targetType As System.Type,
                                parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert

            ' The parameter must be the enum member itself; a string name never equals an enum
            ' value.
            Return value.Equals(parameter)
        End Function

        Public Function ConvertBack(value As Object, targetType As System.Type,
                                    parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

            ' Unchecking returns DoNothing, so the source keeps the choice another button just
            ' set.
            Return IIf(value.Equals(True), parameter, Binding.DoNothing)
        End Function

    End Class

End Namespace
