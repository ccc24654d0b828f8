' Stand-in for the licence-server client library that the engine's
' ActivationManager uses in licence-server mode. The real client asks a licence server for a seat;
' this stand-in has no server to ask and always refuses: once shown, it reports the licence as
' denied and authorises no SKU.
Public Class clsLicenseClient

    ''' <summary>Code the engine reads as a refused seat (ActivationManager.LicenseState.Denied).</summary>
    Private Const LicenseDenied As Integer = 75

    Public Property LicenseClientTitle As String
    Public Property ClientInfo As String
    Public Property AppNameInfo As String
    Public Property ProductIDInfo As String

    ''' <summary>0 until the client is shown, then the refused code.</summary>
    Public ReadOnly Property LicenseAvailable As Integer

    ''' <summary>Comma-separated SKUs the server granted: none.</summary>
    Public ReadOnly Property AuthorizedSkus As String
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>Starts the client: the request for a seat is refused.</summary>
    Public Sub ShowClient()
        _LicenseAvailable = LicenseDenied
    End Sub

End Class
