Imports System.IO
Imports System.Threading
Imports CytaFen

Public Class ProcessControlTests

    ''' <summary>
    ''' Starts a process, then stops it by name and hears ProcessExited. The program is a copy of
    ''' sleep under a name of its own, so StopProcess meets no other process.
    ''' </summary>
    <Fact>
    Public Sub StartsAndStopsAProcess()
        Dim name As String = "nsps" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim exe As String = Path.Combine(Path.GetTempPath(), name)
        File.Copy("/bin/sleep", exe)
        Try
            Dim pc As New ProcessControl
            Dim exited As New ManualResetEvent(False)
            AddHandler pc.ProcessExited, Sub() exited.Set()
            pc.StartProcess(exe, "60")
            Assert.NotNull(pc.ProcessID)
            pc.StopProcess(name)
            Assert.True(exited.WaitOne(10000))
        Finally
            File.Delete(exe)
        End Try
    End Sub

    ''' <summary>
    ''' A second start while the first process runs starts nothing; once it has exited, ProcessID is
    ''' Nothing.
    ''' </summary>
    <Fact>
    Public Sub SecondStartWhileRunning_StartsNothing_AndExitClearsTheID()
        Dim name As String = "nsps" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim exe As String = Path.Combine(Path.GetTempPath(), name)
        File.Copy("/bin/sleep", exe)
        Try
            Dim pc As New ProcessControl
            Dim exited As New ManualResetEvent(False)
            AddHandler pc.ProcessExited, Sub() exited.Set()
            pc.StartProcess(exe, "60")
            pc.StartProcess(exe, "60")
            Dim running As Integer = Process.GetProcessesByName(name).Length
            pc.StopProcess(name)
            Assert.Equal(1, running)
            Assert.True(exited.WaitOne(10000))
            Assert.Null(pc.ProcessID)
        Finally
            File.Delete(exe)
        End Try
    End Sub

    <Fact>
    Public Sub MissingProgramIsNotStarted()
        Dim pc As New ProcessControl
        pc.StartProcess(Path.Combine(Path.GetTempPath(), "no-such-program-" & Guid.NewGuid().ToString("N")))
        Assert.Null(pc.ProcessID)
    End Sub
End Class
