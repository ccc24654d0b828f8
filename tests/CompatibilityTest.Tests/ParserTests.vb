Imports CompatibilityTest.NetSim
Imports CompatibilityTest.NetSim.IandO

Public Class ParserTests

    <Fact>
    Public Sub ParseCommand_JoinsDeviceTypeCommandAndArguments()
        Assert.Equal("NAVIGATOR/$/1/$/SYS/$/show/$/a/$/b",
                     Parser.ParseCommand("show", 1, NSTypes.NetSimCommandType.CommandString, "a", "b"))
        Assert.Equal("NAVIGATOR/$/3/$/INPUT/$/enable/$/",
                     Parser.ParseCommand("enable", 3, NSTypes.NetSimCommandType.TextInput))
    End Sub

    <Fact>
    Public Sub ParseCommand_KeyStringLeavesTheTypeFieldEmpty()
        Assert.Equal("NAVIGATOR/$/2/$//$/x/$/",
                     Parser.ParseCommand("x", 2, NSTypes.NetSimCommandType.KeyString))
    End Sub

    <Fact>
    Public Sub ParseKeyCommand_FormatsDeviceAndKey()
        Assert.Equal("NAVIGATOR/$/2/$/KEY/$/13", Parser.ParseKeyCommand(13, 2))
    End Sub

    <Fact>
    Public Sub ParseIncomingData_TrimsOnlyOuterNuls()
        Assert.Equal("a" & ChrW(0) & "b", Parser.ParseIncomingData(ChrW(0) & "a" & ChrW(0) & "b" & ChrW(0) & ChrW(0)))
    End Sub

End Class
