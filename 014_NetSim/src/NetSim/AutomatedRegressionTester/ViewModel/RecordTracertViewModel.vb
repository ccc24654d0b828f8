Namespace NetSim.AutomatedRegressionTester.ViewModel
    ''' <summary>
    ''' A view model for the 'tracert' command, edited like a traceroute.
    ''' </summary>
    Public Class RecordTracertViewModel
        Inherits RecordTracerouteViewModel

        Public Sub New(ByVal pCommand As TracertCommand)
            MyBase.New(pCommand)
        End Sub

        Public Overrides Function GetCommandRecord() As BaseCommand
            If Me.IsValidCommand() Then
                Dim command As New TracertCommand(CInt(mDeviceIndex), Destination, GetHopList())
                command.MaxRetries = mCommand.MaxRetries
                command.SecondsToConverge = mCommand.SecondsToConverge
                Return command
            Else
                Throw New Exception("Command record is not valid.")
            End If
        End Function

    End Class
End Namespace
