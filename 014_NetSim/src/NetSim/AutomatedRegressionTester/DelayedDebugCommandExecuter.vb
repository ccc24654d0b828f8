' Collects one device's output for a fixed time, then checks it against the command's
' regular-expression matches. The constructor subscribes to the engine's OutputMessage event.
' ExecuteCommand opens the capture window and starts a one-shot timer of SecondsToConverge
' seconds. Messages from the command's device that arrive while the window is open are appended to
' the shared output string. When the timer fires, ProcessResult closes the window, evaluates the
' matches, records the output and raises completion, which also unsubscribes from the engine and
' disposes the timer.
Namespace NetSim.AutomatedRegressionTester
Public Class DelayedDebugCommandExecuter
    Implements ICommandExecuter

    Private ReadOnly _Engine As nsEngine.clsMain
    Private ReadOnly _Command As DelayedDebugCommand
    Private _Output As String
    ''' <summary>
    ''' True only between ExecuteCommand and the timer callback; output arriving outside that window
    ''' is echoed but not captured.
    ''' </summary>
    Private _WaitingForResponse As Boolean
    Private _ThreadingTimer As Threading.Timer

    Public Event CommandCompleted As EventHandler(Of CommandCompletedEventArgs) Implements ICommandExecuter.CommandCompleted
    Public Event MessageReceived As EventHandler(Of MessageReceivedEventArgs) Implements INotifyMessageReceived.MessageReceived

    Public Sub New(engine As nsEngine.clsMain, command As DelayedDebugCommand)
        ThrowIf.Argument.IsNull(engine, "engine")
        ThrowIf.Argument.IsNull(command, "command")

        _Engine = engine
        AddHandler _Engine.OutputMessage, AddressOf Engine_MessageReceived
        _Command = command
        _Output = String.Empty
    End Sub

    Public Overridable Sub ExecuteCommand() Implements ICommandExecuter.ExecuteCommand
        _WaitingForResponse = True
        ' Seconds become milliseconds, e.g. 5 gives 5000; the callback then runs on a thread-pool
        ' thread rather than the caller's.
        ExecuteAfterWait(_Command.SecondsToConverge * 1000, AddressOf ProcessResult)
    End Sub

    Private Sub ProcessResult(state As Object)
        _WaitingForResponse = False

        ' Check results.
        Dim result As Boolean = True
        ' Every match must hold: a plain pattern must occur somewhere in the output, and a negated
        ' one must not. The first failure stops the loop, and with no matches the result stays
        ' True.
        For i = 0 To _Command.Matches.Count - 1
            Debug.Print("Matching " + _Command.Matches(i).Text)
            If Not _Command.Matches(i).Negate Then
                If Not System.Text.RegularExpressions.Regex.IsMatch(_Output, _Command.Matches(i).Text) Then
                    result = False
                    Exit For
                End If
            Else
                If System.Text.RegularExpressions.Regex.IsMatch(_Output, _Command.Matches(i).Text) Then
                    result = False
                    Exit For
                End If
            End If
        Next

        ' The captured text is recorded on the command whether or not the checks passed.
        _Command.ActualOutput.Add(_Output)

        OnCommandCompleted(result)
    End Sub

    Protected Overridable Sub OnCommandCompleted(result As Boolean)
        ' After this the executer stops receiving engine output, so messages that come later are
        ' neither echoed nor captured.
        RemoveHandler _Engine.OutputMessage, AddressOf Engine_MessageReceived
        If _ThreadingTimer IsNot Nothing Then _ThreadingTimer.Dispose()
        RaiseEvent CommandCompleted(Me, New CommandCompletedEventArgs() With {.Command = _Command, .Result = result, .Output = _Output})
    End Sub

    Protected Overridable Sub OnMessageReceived(deviceID As Integer, message As String)
        RaiseEvent MessageReceived(Me, New MessageReceivedEventArgs() With {.DeviceID = deviceID, .Message = message})
    End Sub

    Private Sub Engine_MessageReceived(message As String)
        ' If a response comes in while we're waiting for one, store it in _Output.
        Dim response As NetSim.NetSimResponse = NetSim.NetSimResponse.ParseResponse(message)

        Debug.Print(message)

        ' Echo the response to the user.
        If (response.DeviceId >= 0 And response.DeviceId <= 999) AndAlso response.DeviceId = _Command.DeviceID Then
            OnMessageReceived(_Command.DeviceID, message)

            If _WaitingForResponse Then
                If Not message.Contains("/$/KEY/$/PROMPT") Then
                    _Output &= message
                End If
            End If
        End If
    End Sub

    Private Sub ExecuteAfterWait(milliSeconds As Integer, callback As Threading.TimerCallback)
        _ThreadingTimer = New Threading.Timer(callback, Nothing, milliSeconds, Threading.Timeout.Infinite)
    End Sub
End Class
End Namespace
