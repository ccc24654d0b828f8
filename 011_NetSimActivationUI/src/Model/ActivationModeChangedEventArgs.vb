Imports System.Windows.Controls

Namespace Model
    ''' <summary>
    ''' A class which is used to transfer data during the <see cref="ActivationTypeToggle.ActivationModeChanged"/> Event. 
    ''' </summary>
    Public Class ActivationModeChangedEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Both values are fixed at construction, so no handler can change what later handlers see.
        ''' </summary>
        Private ReadOnly _OldValue As ActivationMode
        ''' <summary>
        ''' Old value of the activation mode selected for a <see cref="ActivationTypeToggle"/> control.
        ''' </summary>
        Public ReadOnly Property OldValue() As ActivationMode
            Get
                Return _OldValue
            End Get
        End Property

        Private ReadOnly _NewValue As ActivationMode
        ''' <summary>
        ''' New value of the activation mode selected for a <see cref="ActivationTypeToggle"/> control. 
        ''' </summary>
        Public ReadOnly Property NewValue() As ActivationMode
            Get
                Return _NewValue
            End Get
        End Property

        ''' <summary>
        ''' Creates a new instance of the class. 
        ''' </summary>
        ''' <param name="oldValue">The <see cref="ActivationMode"/>.</param>
        ''' <param name="newValue">The <see cref="ActivationMode"/>.</param>
        Public Sub New(oldValue As ActivationMode, newValue As ActivationMode)
            ' The values are not compared. An event whose old and new modes are equal is accepted.
            _OldValue = oldValue
            _NewValue = newValue
        End Sub

    End Class
End Namespace
