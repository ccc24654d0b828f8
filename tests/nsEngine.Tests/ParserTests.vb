Imports nsEngine

Public Class ParserTests

    Private ReadOnly mParser As New Parser_Class()

    Private Function Parse(ByVal text As String, Optional ByVal noCommand As Boolean = False) As Parser_Class
        mParser.Parse_Commands(text, noCommand)
        Return mParser
    End Function

    <Fact>
    Public Sub FullCommand_RunsAndEchoesTheGrammarWords()
        Dim p = Parse("router privmode show running-config")
        Assert.True(p.Should_Execute)
        Assert.False(p.Ambiguous)
        Assert.Equal("router privmode show running-config", p.Full_Command)
        Assert.Equal("privmode", p.CommandMode)
    End Sub

    <Fact>
    Public Sub AbbreviatedCommand_IsExpanded_AndTabCompletesTheLastWord()
        Dim p = Parse("router privmode conf t")
        Assert.True(p.Should_Execute)
        Assert.Equal("router privmode configure terminal", p.Full_Command)
        Assert.Equal("conf terminal", p.Tabbed_Reply)
        Assert.Equal("configure", Parse("router privmode conf").Tabbed_Reply)
    End Sub

    <Fact>
    Public Sub AmbiguousWord_IsNotRun_AndQuestionMarkListsItsCompletions()
        Dim p = Parse("router privmode c")
        Assert.True(p.Ambiguous)
        Assert.False(p.Should_Execute)
        Assert.Equal("", p.Tabbed_Reply)
        Assert.Equal("clock  configure  copy", p.Question_Reply)
    End Sub

    <Fact>
    Public Sub IncompleteCommand_ListsTheNextWordsWithHelp()
        Dim p = Parse("router privmode show")
        Assert.False(p.Should_Execute)
        Assert.True(p.Return_Command_Count > 0)
        Assert.Contains("running-config  Current operating configuration", p.Space_Question_Reply)
        Assert.Contains(vbCrLf & "  <cr>", Parse("router privmode show clock").Space_Question_Reply)
    End Sub

    <Fact>
    Public Sub InvalidWord_PutsTheCaretAtItsStart()
        Dim p = Parse("router privmode show foo")
        Assert.False(p.Should_Execute)
        Assert.Equal(CShort(Len("router privmode show ")), p.Carrot_Count)
        ' An argument out of its token's range is refused the same way.
        p = Parse("router ethemode ip address 10.0.0.300 255.0.0.0")
        Assert.False(p.Should_Execute)
        Assert.Equal(CShort(Len("router ethemode ip address ")), p.Carrot_Count)
    End Sub

    <Fact>
    Public Sub CommandOutsideTheDemoSet_IsRefused()
        Dim p = Parse("router globmode router bgp 65000")
        Assert.False(p.Should_Execute)
        Assert.False(p.Is_Line_Commmand)
        Assert.Equal(CShort(Len("router globmode router ")), p.Carrot_Count)
    End Sub

    <Fact>
    Public Sub Tokens_LineRangeAndNoForm()
        Dim p = Parse("router globmode interface fa0/0")
        Assert.True(p.Is_Line_Commmand)
        Assert.Equal("router globmode interface fa0/0", p.Full_Command)
        ' Prepare_to_Parse puts the range token in place of an access-list number.
        Assert.True(Parse("router globmode access-list <1-99> permit any").Should_Execute)
        Assert.False(Parse("router globmode access-list 150 permit any").Should_Execute)
        ' A "no" form runs without its arguments.
        Assert.False(Parse("router ethemode ip address").Should_Execute)
        Assert.True(Parse("router ethemode ip address", True).Should_Execute)
    End Sub

    <Fact>
    Public Sub FoundCommand_ReachesItsHandler()
        main_bas.init_variables()
        temp_router = New router_type With {.Device_Type = "router", .hostname = "R1", .mode = PrivMode}
        Load_Command("clock set 10:20:30 14 dec 2026")
        execute_cmd.exec_cmd()
        Assert.True(temp_router.clock.clock_is_set)
        Assert.Equal(10S, temp_router.clock.clock_hour)
        Assert.Equal("Dec", temp_router.clock.clock_month)

        Load_Command("configure terminal")
        execute_cmd.exec_cmd()
        Assert.Equal(GlobMode, temp_router.mode)
        Assert.Equal("(config)#", temp_router.curr_prompt)
    End Sub

    ''' <summary>Fills curr as clsDocument.Prepare_to_Parse does for a line the parser accepts.</summary>
    Private Sub Load_Command(ByVal text As String)
        curr.Initialize()
        curr.full_cmd = text
        Dim words() As String = Split(text, " ")
        For i As Integer = 0 To UBound(words)
            curr.cmds_with_case(i + 1) = words(i)
            curr.cmds(i + 1) = LCase(words(i))
        Next
        Dim p = Parse("router " & main_bas.Return_Modename("router", temp_router.mode) & " " & text)
        Assert.True(p.Should_Execute)
        Dim found() As String = Split(p.Full_Command, " ")
        For i As Integer = 2 To UBound(found)
            curr.foundcmds(i - 1) = found(i)
        Next
    End Sub

End Class
