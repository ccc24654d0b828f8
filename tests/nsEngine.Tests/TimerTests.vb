Imports System.Threading
Imports Timers

Public Class TimerTests

    <Fact>
    Public Sub IntervalTimer_ExpiresOnceAfterItsInterval()
        Dim timer As ITimer = New IntervalTimer(1)
        Dim expired As Integer
        Dim done As New ManualResetEventSlim()
        AddHandler timer.Expired, Sub(s, e)
                                  Interlocked.Increment(expired)
                                  done.Set()
                              End Sub
        Assert.Equal(TimeSpan.FromSeconds(1), timer.Interval)
        timer.Start()
        Assert.Equal(0, expired)
        Assert.True(done.Wait(5000))
        Thread.Sleep(1500)
        Assert.Equal(1, expired)
    End Sub

    <Fact>
    Public Sub ManualAndNeverTimers_ExpireAtStartOrNotAtAll()
        Dim manual As ITimer = New ManualTimer()
        Dim never As ITimer = New NeverTimer()
        Dim count As Integer
        AddHandler manual.Expired, Sub(s, e) count += 1
        AddHandler never.Expired, Sub(s, e) count += 100
        manual.Start()
        never.Start()
        Assert.Equal(1, count)
        Assert.Equal(TimeSpan.MaxValue, never.Interval)
    End Sub

    <Fact>
    Public Sub LifecycleTimer_RunsStarterExpirerAndAgerInOrder()
        Dim steps As New List(Of String)
        Dim lifecycle As New LifecycleTimer(New ManualTimer(), New ManualTimer(), New ManualTimer(), TimerState.NonRecurring)
        AddHandler lifecycle.StarterExpired, Sub(s, e) steps.Add("start")
        AddHandler lifecycle.ExpirerExpired, Sub(s, e) steps.Add("expire")
        AddHandler lifecycle.AgerExpired, Sub(s, e) steps.Add("age")
        lifecycle.Start()
        Assert.Equal(New String() {"start", "expire", "age"}, steps.ToArray())
        lifecycle.Start()
        Assert.Equal(3, steps.Count)
    End Sub

    <Fact>
    Public Sub LifecycleTimer_RecurringSwallowsAgeoutAndRejectsSharedTimers()
        Dim aged As Boolean
        Dim lifecycle As New LifecycleTimer(New ManualTimer(), New ManualTimer(), New ManualTimer(), TimerState.Recurring)
        AddHandler lifecycle.AgerExpired, Sub(s, e) aged = True
        lifecycle.Start()
        Assert.False(aged)
        Dim shared1 As New ManualTimer()
        Assert.Throws(Of ArgumentException)(Function() New LifecycleTimer(shared1, shared1, New NeverTimer(), TimerState.NonRecurring))
    End Sub

    <Fact>
    Public Sub TimerConfiguration_RecurringLifeMustStayUnderADay()
        Dim config As New TimerConfiguration()
        config.SetRecurringState(TimerState.Recurring)
        config.SetExpiryNever()
        Assert.Throws(Of Api.EngineException)(Function() config.Build())
        config.SetExpiryInSeconds(CInt(TimeSpan.FromHours(12).TotalSeconds))
        config.SetAgeoutInSeconds(CInt(TimeSpan.FromHours(6).TotalSeconds))
        Assert.Throws(Of Api.EngineException)(Function() config.Build())
        config.SetAgeoutInSeconds(CInt(TimeSpan.FromHours(13).TotalSeconds))
        Assert.Equal(TimeSpan.FromHours(13), config.Build().Interval)
    End Sub

End Class
