''' <summary>Runs the licence stand-in on 127.0.0.1:8731, once, unless one already runs there.</summary>
Public Class LicenseServerFixture
    Private Shared ReadOnly Server As Net.HttpListener = StartServer()

    Private Shared Function StartServer() As Net.HttpListener
        Try
            Return LicenseServer.Program.Start(8731)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Sub New()
        GC.KeepAlive(Server)
    End Sub

End Class
