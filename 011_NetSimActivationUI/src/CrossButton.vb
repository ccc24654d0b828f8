Imports System.Windows
Imports System.Windows.Controls

Public Class CrossButton
    Inherits Button

#Region " Constructor "

    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Maps the default style to the CrossButton control.
    ''' </summary>
    Shared Sub New()
        ' Without this override the control takes the plain Button style instead of a theme
        ' style keyed on CrossButton.
        DefaultStyleKeyProperty.OverrideMetadata(GetType(CrossButton), New FrameworkPropertyMetadata(GetType(CrossButton)))
    End Sub

#End Region

End Class
