Imports NetSim.AutomatedRegressionTester

Public Class RecorderTests

    Public Shared Iterator Function Commands() As IEnumerable(Of Object())
        Yield {New PingCommand(1, "10.0.0.2") With {.ExpectedResult = PingCommand.PingResultType.Success}}
        Yield {New ShowCommand(2, "ip route", New List(Of MatchPair) From {New MatchPair("connected"), New MatchPair("Null0", True)})}
        Yield {New TracerouteCommand(1, "10.0.1.1", New List(Of String) From {"10.0.0.1", "10.0.1.1"})}
        Yield {New TracertCommand(3, "10.0.1.1", New List(Of String) From {"10.0.1.1"})}
        Yield {New SimpleCommand(1, "enable")}
        Yield {New PauseCommand(1, "5")}
        Yield {New NoteCommand(1, "OSPF is up")}
        Yield {New IpconfigCommand(4, "ipconfig", New List(Of MatchPair) From {New MatchPair("10.0.0.5")})}
        Yield {New IpconfigCommand(4, "ipconfig /all", New List(Of MatchPair) From {New MatchPair("DHCP")})}
        Yield {New CtrlShift6XCommand(1, "Ctrl+Shift+6 X")}
        Yield {New DelayedDebugCommand With {.DeviceID = 2, .SecondsToConverge = 5, .Matches = New List(Of MatchPair) From {New MatchPair("FULL")}}}
        Yield {New InstantDebugCommand With {.DeviceID = 2, .Text = "debug ip ospf adj", .SecondsToConverge = 5}}
    End Function

    <Theory, MemberData(NameOf(Commands))>
    Public Sub EachCommandTypeIsEditedByItsOwnRecorder(command As BaseCommand)
        Dim recorder = CommandRecorderFactory.GetCommandRecorder(command)

        Assert.True(recorder.IsValidCommand())
        Dim record = recorder.GetCommandRecord()
        Assert.IsType(command.GetType(), record)
        Assert.Equal(command.ToString(), record.ToString())
        Assert.Equal(command.DeviceID, record.DeviceID)
    End Sub

    <Fact>
    Public Sub PingRecorderKeepsARecordedExpectedResultAndStartsANewPingAtSuccess()
        Dim recorded As New PingCommand(1, "10.0.0.2") With {.ExpectedResult = PingCommand.PingResultType.Unreachable}
        Dim record = DirectCast(CommandRecorderFactory.GetCommandRecorder(recorded).GetCommandRecord(), PingCommand)

        Assert.Equal(PingCommand.PingResultType.Unreachable, record.ExpectedResult)
        Assert.Equal("Success", DirectCast(CommandRecorderFactory.GetCommandRecorder(New PingCommand(1)), ViewModel.RecordPingViewModel).ExpectedResult)
    End Sub

    <Fact>
    Public Sub TimeLimitTooLongForAnIntegerIsInvalid()
        Dim recorder = DirectCast(CommandRecorderFactory.GetCommandRecorder(New PingCommand(1, "10.0.0.2")), ViewModel.RecordPingViewModel)
        recorder.SecondsToConverge = "99999999999"

        Assert.False(recorder.IsValidCommand())
    End Sub

    <Theory>
    <InlineData("2/$/KEY/$/C    10.0.0.0/8 is directly connected", 2)>
    <InlineData("-1/$/KEY/$/WIWMODEENABLED", -1)>
    <InlineData("R2#", -1)>
    Public Sub EngineMessageNamesItsDevice(message As String, device As Integer)
        Assert.Equal(device, NetSim.NetSimResponse.ParseResponse(message).DeviceId)
    End Sub

End Class
