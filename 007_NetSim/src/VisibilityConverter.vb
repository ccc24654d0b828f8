' A binding converter between a Boolean and a Visibility, inverted when the parameter converts to
' True.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Public Class VisibilityConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        ' Example: the value True gives Visible, or Collapsed when the parameter is True. A
        ' missing parameter means no inversion.
        Dim hide As Boolean = If(parameter IsNot Nothing, CBool(parameter), False)
        If hide Then
            If CBool(value) Then Return Visibility.Collapsed Else Return Visibility.Visible
        Else
            If CBool(value) Then Return Visibility.Visible Else Return Visibility.Collapsed
        End If
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        ' The value is read through CByte and cast, which fits because Visibility is backed by a
        ' Byte. Hidden and Collapsed both count as not visible, so with no inversion Collapsed
        ' gives False and Visible gives True.
        Dim currentVisibility As Visibility = CType(CByte(value), Visibility)
        Dim hide As Boolean = If(parameter IsNot Nothing, CBool(parameter), False)

        If hide Then
            If currentVisibility = Visibility.Visible Then Return False Else Return True
        Else
            If currentVisibility = Visibility.Visible Then Return True Else Return False
        End If
    End Function
End Class
