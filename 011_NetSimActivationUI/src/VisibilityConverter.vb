' Maps a Boolean binding value to Visible or Collapsed and back again. An optional converter
' parameter inverts the mapping.
Imports System.Globalization
Imports System.Windows

''' <summary>
''' Converts a <see cref="Boolean"/> Value to some <see cref="Visibility"/>.
''' </summary>
Public Class VisibilityConverter
    Implements System.Windows.Data.IValueConverter
#Region "Methods"
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' A missing parameter means no inversion. Otherwise the parameter goes through CBool, so
        ' the XAML string "True" turns inversion on; for example, value True with parameter True
        ' yields Collapsed.
        Dim invert As Boolean = If(parameter IsNot Nothing, CBool(parameter), False)

        If (invert) Then
            If (CBool(value)) Then
                Return Visibility.Collapsed
            Else
                Return Visibility.Visible
            End If
        Else
            If CBool(value) Then
                Return Visibility.Visible
            Else
                Return Visibility.Collapsed
            End If
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Dim visibilityValue As Visibility = CType(CByte(value), Visibility)

        Dim invert As Boolean = If(parameter IsNot Nothing, CBool(parameter), False)

        ' Hidden and Collapsed are treated alike: any value other than Visible maps to False, or
        ' to True when inverted.
        If (invert) Then
            If visibilityValue = Windows.Visibility.Visible Then
                Return False
            Else
                Return True
            End If
        Else
            If visibilityValue = Windows.Visibility.Visible Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
#End Region
End Class
