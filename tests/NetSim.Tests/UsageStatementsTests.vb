Imports System.IO
Imports Lrs
Imports Newtonsoft.Json.Linq
Imports NetSim.Caching
Imports Selnero.Shared.Caching

Public Class UsageStatementsTests

    Private Shared Function Attempt() As LabAttempted
        Return New LabAttempted With {.Username = "learner@example.org", .Email = "learner@example.org", .LabName = "Static Routes 1", .LabPack = "Undetermined"}
    End Function

    <Fact>
    Public Sub LabAttemptIsAnAttemptedStatementOnTheLab()
        Dim attempted As LabAttempted = Attempt()
        Dim statement = attempted.ToTinCanStatement()

        Assert.Equal("mailto:learner@example.org", statement.actor.mbox)
        Assert.Equal(New Uri("http://adlnet.gov/expapi/verbs/attempted"), statement.verb.id)
        Assert.Equal(New Uri("http://selnero.example/labActivity/Static_Routes_1/"), statement.target.id)
        Assert.Equal(attempted.TimeStamp, statement.timestamp.Value)
        Assert.Contains("http://selnero.example/extensions/NetSim/SoftwareVersion", statement.ToJSON())
    End Sub

    ''' <summary>
    ''' Resumed and completed statements name the same lab activity; a completion succeeds only
    ''' with a full score.
    ''' </summary>
    <Fact>
    Public Sub ResumeAndCompletionPointAtTheSameLab()
        Dim resumed = New LabResumed With {.Email = "a@b.c", .LabName = "Static Routes 1"}.ToTinCanStatement()
        Dim part = New LabCompleted With {.Email = "a@b.c", .LabName = "Static Routes 1", .Result = 0.8}.ToTinCanStatement()
        Dim full = New LabCompleted With {.Email = "a@b.c", .LabName = "Static Routes 1", .Result = 1.0}.ToTinCanStatement()

        Assert.Equal("http://adlnet.gov/expapi/verbs/resumed", resumed.verb.id.ToString())
        Assert.Equal(Attempt().ToTinCanStatement().target.id, part.target.id)
        Assert.Equal(resumed.target.id, full.target.id)
        Assert.False(part.result.success)
        Assert.Equal(0.8, part.result.score.scaled)
        Assert.True(full.result.success)
    End Sub

    ''' <summary>
    ''' A search statement names the whole term, whatever characters it holds.
    ''' </summary>
    <Fact>
    Public Sub SearchStatementNamesTheWholeTerm()
        Dim searched = New Searched With {.Email = "a@b.c", .Term = "what is ospf?"}.ToTinCanStatement()
        Assert.Equal("http://selnero.example/search/what_is_ospf%3F/", searched.target.id.AbsoluteUri)
    End Sub

    Private Class NoLabs
        Implements ILabTreeDataProvider
        Public Function GetDataSet(Optional searhText As String = "") As System.Data.DataSet Implements ILabTreeDataProvider.GetDataSet
            Return New System.Data.DataSet()
        End Function
        Public Sub SetActivatedSkus(activatedProducts As List(Of String)) Implements ILabTreeDataProvider.SetActivatedSkus
        End Sub
    End Class

    ''' <summary>
    ''' A search the user resets before its delay ends is neither run nor logged.
    ''' </summary>
    <Fact>
    Public Sub SearchResetWithinTheDelayIsNotLogged()
        Dim tree As New ViewModel.SearchableLabTreeViewModel("Standard", New NoLabs())
        Dim searches As Integer = 0
        AddHandler tree.SearchExecuted, Sub(s, e) searches += 1
        tree.SearchText = "ospf"
        tree.ResetSearch()

        Dim frame As New Windows.Threading.DispatcherFrame()
        Dim wait As New Windows.Threading.DispatcherTimer With {.Interval = TimeSpan.FromMilliseconds(800)}
        AddHandler wait.Tick, Sub(s, e)
                                  wait.Stop()
                                  frame.Continue = False
                              End Sub
        wait.Start()
        Windows.Threading.Dispatcher.PushFrame(frame)
        Assert.Equal(0, searches)
    End Sub

    ''' <summary>
    ''' The cached statements reach the statement store named HT2LabsLRS in the configuration;
    ''' a refusal counts as nothing uploaded.
    ''' </summary>
    <Fact>
    Public Sub StatementsAreUploadedToTheConfiguredStore()
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".json")
        Dim store As New StatementStore("http://127.0.0.1:18089/xapi/", file, "learner@example.org", "secret")
        store.Start()
        Try
            Dim json As String = Attempt().ToTinCanStatement().ToJSON(True)
            Assert.Equal(1, New UploadHelper("learner@example.org", "secret", "HT2LabsLRS").UploadStatements({json}))
            Assert.Equal("http://adlnet.gov/expapi/verbs/attempted", CStr(JArray.Parse(IO.File.ReadAllText(file))(0)("verb")("id")))

            Assert.Equal(0, New UploadHelper("learner@example.org", "wrong", "HT2LabsLRS").UploadStatements({json}))
        Finally
            store.Stop()
            If IO.File.Exists(file) Then IO.File.Delete(file)
        End Try
    End Sub

End Class
