' Passes a note's text to listeners as a message tagged with the command's device, then reports
' success at once, without using the engine. Its only work is to let a script show text in the
' message stream.
Namespace NetSim.AutomatedRegressionTester
Public Class NoteCommandExecuter
    Implements ICommandExecuter

    Private ReadOnly _Command As NoteCommand

    Public Sub New(command As NoteCommand)
        ThrowIf.Argument.IsNull(command, "command")
        _Command = command
    End Sub

    Public Event CommandCompleted As EventHandler(Of CommandCompletedEventArgs) Implements ICommandExecuter.CommandCompleted
    Public Event MessageReceived As EventHandler(Of MessageReceivedEventArgs) Implements INotifyMessageReceived.MessageReceived

    Public Sub ExecuteCommand() Implements ICommandExecuter.ExecuteCommand
        ' Both events are raised synchronously on the caller's thread before ExecuteCommand
        ' returns. Result is always True and no output is attached.
        OnMessageReceived(_Command.DeviceID, String.Format("Note: {0}", _Command.Text))
        OnCommandCompleted(True)
    End Sub

    Protected Overridable Sub OnCommandCompleted(result As Boolean)
        RaiseEvent CommandCompleted(Me, New CommandCompletedEventArgs() With {.Command = _Command, .Result = result})
    End Sub

    Protected Overridable Sub OnMessageReceived(deviceID As Integer, message As String)
        RaiseEvent MessageReceived(Me, New MessageReceivedEventArgs() With {.DeviceID = deviceID, .Message = message})
    End Sub
End Class
End Namespace
