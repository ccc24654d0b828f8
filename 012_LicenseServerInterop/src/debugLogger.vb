Imports log4net

''' <summary>The log of the COM classes, written through log4net under the name LicenseServerInterop.</summary>
Public Class debugLogger
    Private Shared ReadOnly log As ILog = LogManager.GetLogger("LicenseServerInterop")

    Public Sub debug(ByVal message As String)
        log.Debug(message)
    End Sub

    Public Sub info(ByVal message As String)
        log.Info(message)
    End Sub
End Class
