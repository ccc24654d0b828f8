Imports NetSim.Grade

Public Class ProcessorTests

    Private Shared Function Lines(file As Result.File) As String()
        Return file.Lines.Select(Function(l) $"{l.Type} {l.Text}").ToArray()
    End Function

    <Fact>
    Public Sub GradeMarksSameMissingAndExtraLinesPerDevice()
        Dim solution = {"hostname R1", "!", "interface FastEthernet0/0", " ip address 192.168.1.1 255.255.255.0", "!", "line con 0", " login", " password admin", "line vty 0 4", "end", ""}
        Dim subject = {"hostname R1", "!", "interface FastEthernet0/0", " description extra", " ip address 192.168.1.1 255.255.255.0", "!", "line con 0", "line vty 0 4", "end"}

        Dim results = New Processor().Grade(New List(Of String()) From {solution, New String() {"hostname R2"}}, New List(Of String()) From {subject, New String() {"hostname R2"}})

        Assert.Equal({"Same hostname R1", "Same interface FastEthernet0/0", "Extra  description extra", "Same  ip address 192.168.1.1 255.255.255.0",
                      "Same line con 0", "Missing  login", "Missing  password admin", "Same line vty 0 4", "Same end"}, Lines(results(0)))
        Assert.Equal(2, Processor.MissingCount(results(0)))
        Assert.Equal({"Same hostname R2"}, Lines(results(1)))
        Assert.Equal(0, Processor.MissingCount(results(1)))
    End Sub

    <Fact>
    Public Sub ChangedLineIsMissingThenExtraAndSpacingIsNotGraded()
        Dim results = New Processor().Grade(New List(Of String()) From {New String() {"interface Serial0/0", " ip address 10.0.0.1 255.0.0.0", " no shutdown"}},
                                            New List(Of String()) From {New String() {"interface Serial0/0 ", " ip address 10.0.0.2 255.0.0.0", "  no shutdown "}})

        Assert.Equal({"Same interface Serial0/0", "Missing  ip address 10.0.0.1 255.0.0.0", "Extra  ip address 10.0.0.2 255.0.0.0", "Same  no shutdown"}, Lines(results(0)))
        Assert.Equal(1, Processor.MissingCount(results(0)))
    End Sub

    <Fact>
    Public Sub ARepeatedLineLeftOutIsMissing()
        Dim results = New Processor().Grade(New List(Of String()) From {New String() {"interface Serial0/0", " no shutdown", "interface Serial0/1", " no shutdown"}},
                                            New List(Of String()) From {New String() {"interface Serial0/0", " no shutdown"}})

        Assert.Equal({"Same interface Serial0/0", "Same  no shutdown", "Missing interface Serial0/1", "Missing  no shutdown"}, Lines(results(0)))
    End Sub

    <Fact>
    Public Sub LabWithoutSolutionsForEveryDeviceIsRefused()
        Assert.Throws(Of ArgumentException)(Function() New Processor().Grade(New List(Of String()), New List(Of String()) From {New String() {"hostname R1"}}))
    End Sub

End Class
