' Sends one fixed control keystroke to a single simulated device through the engine, then reports
' success at once. Listeners get a text label for the action first, then completion. Nothing waits
' for or checks what the device sends back.
Namespace NetSim.AutomatedRegressionTester
Public Class CtrlShift6XCommandExecuter
    Implements ICommandExecuter

    Private ReadOnly _Engine As nsEngine.clsMain
    Private ReadOnly _Command As CtrlShift6XCommand

    Public Sub New(engine As nsEngine.clsMain, command As CtrlShift6XCommand)
        ThrowIf.Argument.IsNull(engine, "engine")
        ThrowIf.Argument.IsNull(command, "command")

        _Engine = engine
        _Command = command
    End Sub

    Public Event CommandCompleted As EventHandler(Of CommandCompletedEventArgs) Implements ICommandExecuter.CommandCompleted
    Public Event MessageReceived As EventHandler(Of MessageReceivedEventArgs) Implements INotifyMessageReceived.MessageReceived

    Public Sub ExecuteCommand() Implements ICommandExecuter.ExecuteCommand
        OnMessageReceived(_Command.DeviceID, "Ctrl+Shift+6 X")
        ' The engine gets code 88 and a one-character string built from character code 30.
        ' Completion is raised as soon as this call returns, and Result is always True.
        _Engine.ParseSingleLine(_Command.DeviceID, 88, CStr(Convert.ToChar(30)))
        OnCommandCompleted()
    End Sub

    Protected Overridable Sub OnCommandCompleted()
        RaiseEvent CommandCompleted(Me, New CommandCompletedEventArgs() With {.Command = _Command, .Result = True})
    End Sub

    Protected Overridable Sub OnMessageReceived(deviceID As Integer, message As String)
        RaiseEvent MessageReceived(Me, New MessageReceivedEventArgs() With {.DeviceID = deviceID, .Message = message})
    End Sub
End Class
End Namespace
