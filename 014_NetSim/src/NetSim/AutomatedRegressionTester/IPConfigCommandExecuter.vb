' Sends a command line to one device and repeats it until the captured output satisfies every
' regular-expression match or the retry limit is reached. ExecuteCommand starts attempt 1, either
' at once or after a SecondsToConverge wait. ExecuteAttempt clears the output, echoes and sends
' the line, then schedules ProcessResult one second later. ProcessResult either completes with
' success or schedules the next ExecuteAttempt after a wait that grows with the attempt number.
' The engine handler, subscribed in the constructor, fills the shared output while the waiting
' flag is set; completion unsubscribes it and disposes the timer.
Namespace NetSim.AutomatedRegressionTester
Public Class IPConfigCommandExecuter
    Implements ICommandExecuter

    Private ReadOnly _Engine As nsEngine.clsMain
    Private ReadOnly _Command As IpconfigCommand
    Private _Output As String
    Private _WaitingForResponse As Boolean
    ''' <summary>
    ''' Starts at 1 and is incremented right after each send, so during ProcessResult it already
    ''' holds the next attempt's number.
    ''' </summary>
    Private _AttemptNumber As Integer
    Private _ThreadingTimer As Threading.Timer

    Public Event CommandCompleted As EventHandler(Of CommandCompletedEventArgs) Implements ICommandExecuter.CommandCompleted
    Public Event MessageReceived As EventHandler(Of MessageReceivedEventArgs) Implements INotifyMessageReceived.MessageReceived

    Public Sub New(engine As nsEngine.clsMain, command As IpconfigCommand)
        ThrowIf.Argument.IsNull(engine, "engine")
        ThrowIf.Argument.IsNull(command, "command")

        _Engine = engine
        AddHandler _Engine.OutputMessage, AddressOf Engine_MessageReceived
        _Command = command
    End Sub

    Public Sub ExecuteCommand() Implements ICommandExecuter.ExecuteCommand
        _AttemptNumber = 1

        ' If SecondsToConverge is zero or less, the first attempt runs synchronously on the
        ' caller's thread; otherwise it waits SecondsToConverge seconds, since the multiplier is
        ' 1.
        If _Command.SecondsToConverge > 0 Then
            ExecuteAfterWait(_Command.SecondsToConverge * 1000 * _AttemptNumber, AddressOf ExecuteAttempt)
        Else
            ExecuteAttempt(Nothing)
        End If
    End Sub

    Private Sub ExecuteAttempt(state As Object)
        ' With Retries = 3, attempts 1 to 3 are sent and the command fails when the counter
        ' reaches 4; with Retries of 0 or less it fails without sending anything.
        If _AttemptNumber <= _Command.Retries Then
            ' Set output to blank, waiting for output.
            _Output = String.Empty
            ' Clearing before sending means each evaluation sees only this attempt's response.
            OnMessageReceived(_Command.DeviceID, _Command.Text)

            ' Execute the command.
            _WaitingForResponse = True
            _Engine.ParseSingleLine(_Command.DeviceID, 13, _Command.Text)

            ' Start a 1 second timer and evaluate.
            _AttemptNumber += 1
            ' Output that arrives after this one-second window closes is dropped, because
            ' ProcessResult clears the waiting flag first.
            ExecuteAfterWait(1000, AddressOf ProcessResult)
        Else
            OnCommandCompleted(False)
        End If
    End Sub

    Private Sub ProcessResult(state As Object)
        _WaitingForResponse = False

        ' Check results.
        Dim result As Boolean = True
        ' Same rule as the delayed executer: plain patterns must be found and negated ones absent,
        ' and the first failure ends the check.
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

        ' Each evaluated attempt adds one entry, including failed ones, so three tries leave three
        ' outputs.
        _Command.ActualOutput.Add(_Output)

        ' If we're good, end the command. If we aren't, wait a little longer and try again.
        If result Then
            OnCommandCompleted(result)
        Else
            ' The delay uses the already-incremented counter: with 5 seconds to converge, attempts
            ' 2 and 3 start after 10 s and 15 s. A zero setting retries immediately on the timer
            ' thread.
            ExecuteAfterWait(_Command.SecondsToConverge * 1000 * _AttemptNumber, AddressOf ExecuteAttempt)
        End If
    End Sub

    Protected Overridable Sub OnCommandCompleted(result As Boolean)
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
        ' Disposing the previous timer before creating the next leaves at most one pending
        ' callback between attempts.
        If _ThreadingTimer IsNot Nothing Then _ThreadingTimer.Dispose()
        _ThreadingTimer = New Threading.Timer(callback, Nothing, milliSeconds, Threading.Timeout.Infinite)
    End Sub
End Class
End Namespace
