Imports System.Configuration
Imports System.Reflection

''' <summary>
''' Under Mono, the first SOAP client in the runner's test domain (which has no entry assembly)
''' swaps the configuration system for System.Web's, which holds none of the test's own file:
''' no appSettings, applicationSettings or service endpoints. This makes the swap happen, then
''' puts the test domain's own file back.
''' </summary>
Public Module TestConfiguration
    Public Sub UseTestConfiguration()
        Call New AnyProxy().Dispose()
        Dim field As FieldInfo = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static)
        If field Is Nothing OrElse field.GetValue(Nothing).GetType().Name = "ClientConfigurationSystem" Then Return
        Dim client As Object = Activator.CreateInstance(GetType(ConfigurationManager).Assembly.GetType("System.Configuration.ClientConfigurationSystem"), True)
        client.GetType().GetField("cfg", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(client, ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None))
        field.SetValue(Nothing, client)
    End Sub

    <Web.Services.WebServiceBinding()>
    Private Class AnyProxy
        Inherits Web.Services.Protocols.SoapHttpClientProtocol
    End Class
End Module
