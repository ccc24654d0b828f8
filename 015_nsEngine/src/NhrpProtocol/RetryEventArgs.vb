' Event data for NhsServer.AttemptMade. AttemptNumber counts from 1 after each Start, and
' TimeLapsed is the time since the previous attempt, or since Start for the first.
Namespace NhrpProtocol

    Public Class RetryEventArgs
        Inherits EventArgs

        Private _AttemptNumber As UShort

        ''' <summary>
        ''' Example: the first attempt reports about one second and the third about four, since the
        ''' delays double.
        ''' </summary>
        Private _TimeLapsed As TimeSpan

        Public Sub New()
        End Sub

        Public Property AttemptNumber() As UShort
            Get
                Return _AttemptNumber
            End Get
            Set(ByVal value As UShort)
                _AttemptNumber = value
            End Set
        End Property

        Public Property TimeLapsed() As TimeSpan
            Get
                Return _TimeLapsed
            End Get
            Set(ByVal value As TimeSpan)
                _TimeLapsed = value
            End Set
        End Property

    End Class

End Namespace
