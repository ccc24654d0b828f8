' Works like the delayed executer but also sends the command text right after the capture window
' and timer start, so the device's reply is collected and checked.
Namespace NetSim.AutomatedRegressionTester
Public Class InstantDebugCommandExecuter
    Inherits DelayedDebugCommandExecuter

    Private ReadOnly _Command As InstantDebugCommand
    Private ReadOnly _Engine As nsEngine.clsMain

    Public Sub New(engine As nsEngine.clsMain, command As InstantDebugCommand)
        MyBase.New(engine, command)
        _Engine = engine
        _Command = command
    End Sub

    Public Overrides Sub ExecuteCommand()
        ' The base call sets the waiting flag first, so output produced by this send is captured.
        MyBase.ExecuteCommand()
        _Engine.ParseSingleLine(_Command.DeviceID, 13, _Command.Text)
    End Sub
End Class
End Namespace
