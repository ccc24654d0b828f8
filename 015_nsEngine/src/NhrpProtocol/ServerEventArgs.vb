Namespace NhrpProtocol

    ''' <summary>
    ''' Carries the server an event refers to.
    ''' </summary>
    Public Class ServerEventArgs
        Inherits EventArgs

        Private _Server As NhsServer

        ''' <summary>
        ''' Stores the argument through the Server property setter into _Server; Nothing is accepted
        ''' and stored as is.
        ''' </summary>
        Public Sub New(ByVal server As NhsServer)
            Me.Server = server
        End Sub

        ''' <summary>
        ''' The setter is public, so any handler can replace the server the event carries after
        ''' construction.
        ''' </summary>
        Public Property Server() As NhsServer
            Get
                Return _Server
            End Get
            Set(ByVal value As NhsServer)
                _Server = value
            End Set
        End Property

    End Class

End Namespace
