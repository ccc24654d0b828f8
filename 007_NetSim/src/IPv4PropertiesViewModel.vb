''' <summary>
''' Holds two choices, each between Automatically and Specific: how the IP address is obtained and
''' how the DNS address is obtained. Each public property only stores and returns its own backing
''' field and raises no change notification. A view bound to these properties won't refresh when
''' they are set in code.
''' </summary>
Public Class IPv4PropertiesViewModel

    Private mObtainIPAddressMethod As ObtainAddressEnum
    Private mObtainDnsAddressMethod As ObtainAddressEnum

    Public Enum ObtainAddressEnum
        Automatically
        Specific
    End Enum

    Public Property ObtainIPAddressMethod As ObtainAddressEnum
        Get
            Return _ObtainIPAddressMethod
        End Get
        Set(ByVal value As ObtainAddressEnum)
            _ObtainIPAddressMethod = value
        End Set
    End Property
    Private _ObtainIPAddressMethod As ObtainAddressEnum


    Public Property ObtainDnsAddressMethod As ObtainAddressEnum
        Get
            Return _ObtainDnsAddressMethod
        End Get
        Set(ByVal value As ObtainAddressEnum)
            _ObtainDnsAddressMethod = value
        End Set
    End Property
    Private _ObtainDnsAddressMethod As ObtainAddressEnum


    Public ReadOnly Property CloseCommand As System.Windows.Input.ICommand
        Get
        End Get
    End Property

    Private mCloseCommand As System.Windows.Input.ICommand

    Private Sub CloseCommanedExecuted()

    End Sub


    Public ReadOnly Property CancelCommand As System.Windows.Input.ICommand
        Get
        End Get
    End Property

    Private mCancelCommand As System.Windows.Input.ICommand

    Private Sub CancelCommandExecuted()

    End Sub

End Class
