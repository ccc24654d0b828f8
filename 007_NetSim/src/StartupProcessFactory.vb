''' <summary>
''' Chooses how NetSim starts: the demo build (compiled with DEMO) always starts as the demo, the
''' /lic argument starts the licence-server client, anything else the single-user program.
''' </summary>
Public NotInheritable Class StartupProcessFactory

    Private Sub New()
    End Sub

    Public Shared Function FactoryGetStartupProcess() As IStartupProcess
#If DEMO Then
        Return New DemoStartupProcess()
#Else
        If Application.StartupArgs.StartupMode = NetSimStartupArgs.StartupModeEnum.LicenseServer Then
            Return New LSStartupProcess()
        End If
        Return New SUStartupProcess()
#End If
    End Function

End Class
