' Waits for a number of seconds given as the command's text, then reports success. ExecuteCommand
' echoes the text and starts a one-shot timer. The timer callback disposes the timer and raises
' completion on a thread-pool thread. No engine or device output is involved.
Namespace NetSim.AutomatedRegressionTester
Public Class PauseCommandExecuter
    Implements ICommandExecuter

    Private ReadOnly _Command As PauseCommand
    Private _ThreadingTimer As Threading.Timer

    Public Event CommandCompleted As EventHandler(Of CommandCompletedEventArgs) Implements ICommandExecuter.CommandCompleted
    Public Event MessageReceived As EventHandler(Of MessageReceivedEventArgs) Implements INotifyMessageReceived.MessageReceived

    Public Sub New(command As PauseCommand)
        ThrowIf.Argument.IsNull(command, "command")
        _Command = command
    End Sub

    Public Sub ExecuteCommand() Implements ICommandExecuter.ExecuteCommand
        OnMessageReceived(_Command.DeviceID, String.Format("{0}; pausing...", _Command.Text))
        ' The text must be numeric: "3" waits 3000 ms, while non-numeric text makes
        ' Convert.ToInt32 throw before any timer starts or any completion is raised.
        ExecuteAfterWait(Convert.ToInt32(_Command.Text) * 1000, AddressOf FinishCommand)
    End Sub

    Private Sub FinishCommand(state As Object)
        OnCommandCompleted(True)
    End Sub

    Protected Overridable Sub OnCommandCompleted(result As Boolean)
        ' The timer has already fired once and has no repeat period, so disposing it only releases
        ' its resources before completion is reported.
        If _ThreadingTimer IsNot Nothing Then _ThreadingTimer.Dispose()
        RaiseEvent CommandCompleted(Me, New CommandCompletedEventArgs() With {.Command = _Command, .Result = result})
    End Sub

    Protected Overridable Sub OnMessageReceived(deviceID As Integer, message As String)
        RaiseEvent MessageReceived(Me, New MessageReceivedEventArgs() With {.DeviceID = deviceID, .Message = message})
    End Sub

    Private Sub ExecuteAfterWait(milliSeconds As Integer, callback As Threading.TimerCallback)
        _ThreadingTimer = New Threading.Timer(callback, Nothing, milliSeconds, Threading.Timeout.Infinite)
    End Sub
End Class
End Namespace
