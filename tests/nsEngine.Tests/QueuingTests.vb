Imports nsEngine

''' <summary>
''' Queuing commands of the licensed set (policy-map classes and queue lists), run through
''' execute_cmd with curr filled as Prepare_to_Parse fills it for a found command.
''' </summary>
Public Class QueuingTests

    <Fact>
    Public Sub PolicyClass_TakesChangedBandwidthAndPriority_AndAnUnknownClassKeepsThePolicyPrompt()
        Dim r = DispatcherTests.NewRouter(GlobMode)
        cmds_queuing.Edit_Class_Map("any", "VOICE", r)
        DispatcherTests.Run(r, "policy-map QOS")
        DispatcherTests.Run(r, "class VOICE")
        DispatcherTests.Run(r, "bandwidth percent 50")
        DispatcherTests.Run(r, "bandwidth percent 60")
        Assert.Equal(60S, r.Queuing.policy_maps(1).class_maps(1).Bandwidth.Percent)

        DispatcherTests.Run(r, "bandwidth", True)
        DispatcherTests.Run(r, "priority percent 10 2000")
        With r.Queuing.policy_maps(1).class_maps(1).Bandwidth
            Assert.True(.llq)
            Assert.Equal(10S, .Percent)
            Assert.Equal(2000, .burst)
        End With

        DispatcherTests.Run(r, "exit")
        DispatcherTests.Run(r, "class VIDEO")
        Assert.Contains("class map VIDEO not configured", r.show_output)
        Assert.Equal(PmapMode, r.mode)
    End Sub

    <Fact>
    Public Sub QueueList_FindsItsEntriesAgain_ForAListOrAQueueGivenOneSetting()
        Dim r = DispatcherTests.NewRouter(GlobMode)
        DispatcherTests.Run(r, "queue-list 1 protocol ip 2 list 101")
        DispatcherTests.Run(r, "queue-list 1 protocol ip 2 list 101")
        DispatcherTests.Run(r, "queue-list 1 protocol ip 2 list 101", True)
        Assert.Equal(0S, r.Queuing.queue_lists(1).num_of_protocols)

        DispatcherTests.Run(r, "queue-list 1 queue 3 limit 20")
        DispatcherTests.Run(r, "queue-list 1 queue 3 limit 20")
        Assert.Equal(1S, r.Queuing.queue_lists(1).num_of_queues)
        Assert.Equal(20, r.Queuing.queue_lists(1).queue(1).limit)
    End Sub

End Class
