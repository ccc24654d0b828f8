Imports System.Configuration
Imports System.Reflection

''' <summary>Runs the licence stand-in on 127.0.0.1:8731, once, unless .ci/run already started it.</summary>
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

    ''' <summary>
    ''' Under Mono, the first SOAP client in the runner's test domain (which has no entry assembly)
    ''' swaps the configuration system for System.Web's, which holds no appSettings. The host of
    ''' 012 reads its service URLs from appSettings, so the test domain's own file is put back.
    ''' </summary>
    Public Shared Sub UseTestConfiguration()
        Call New LicenseServerInterop.netsimAccessLocal.NetsimAccess().Dispose()
        Dim field As FieldInfo = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static)
        If field Is Nothing OrElse ConfigurationManager.AppSettings.Count > 0 Then Return
        Dim client As Object = Activator.CreateInstance(GetType(ConfigurationManager).Assembly.GetType("System.Configuration.ClientConfigurationSystem"), True)
        client.GetType().GetField("cfg", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(client, ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None))
        field.SetValue(Nothing, client)
    End Sub
End Class
