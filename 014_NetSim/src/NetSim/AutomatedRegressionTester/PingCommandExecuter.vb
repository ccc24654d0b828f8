Imports NetSim.AutomatedRegressionTester.NetSim
Imports System.Threading
Namespace NetSim.AutomatedRegressionTester
   ''' <summary>
   ''' Class used to execute Ping Commands in the simulator
   ''' </summary>
   Public Class PingCommandExecuter : Implements ICommandExecuter

      Private ReadOnly _Engine As nsEngine.clsMain
      Private ReadOnly _Command As PingCommand
      Private _Output As String
      Private _ActualResult As PingCommand.PingResultType
      Private _WaitingForResponse As Boolean
      Private _AttemptNumber As Integer
      Private _CommandHasReported As Boolean
      ''' <summary>
      ''' Held while an attempt's result is taken, by a response or by the fallback timer, so that
      ''' each attempt is handled once.
      ''' </summary>
      Private ReadOnly _ResultLock As New Object

      ''' <summary>
      ''' This event will be fired when the simulator has processed 
      ''' the command ans there is a result
      ''' </summary>
      Public Event CommandCompleted(ByVal sender As Object, ByVal e As CommandCompletedEventArgs) Implements ICommandExecuter.CommandCompleted

      ''' <summary>
      ''' This event will be fired an output message is sent 
      ''' to the simulator or the simulator responds to an issued command
      ''' </summary>
      Public Event MessageReceived(ByVal sender As Object, ByVal e As MessageReceivedEventArgs) Implements ICommandExecuter.MessageReceived

      ''' <summary>
      ''' Initializes a new instance of a PingCommandExecuter object
      ''' </summary>
      ''' <param name="engine">A reference to the running engine itself</param>
      ''' <param name="command">The ping command to be executed on the simulator</param>
      Public Sub New(ByVal engine As nsEngine.clsMain, ByVal command As PingCommand)

         ThrowIf.Argument.IsNull(engine, "engine")
         ThrowIf.Argument.IsNull(command, "command")

         Me._Engine = engine
         ' The handler stays attached from construction until OnCommandCompleted.
         AddHandler Me._Engine.OutputMessage, New nsEngine.clsMain.OutputMessageEventHandler(AddressOf Engine_MessageReceived)
         Me._Command = command
      End Sub

      ''' <summary>
      ''' Executes the command itself
      ''' </summary>
      Public Sub ExecuteCommand() Implements ICommandExecuter.ExecuteCommand

         Me._AttemptNumber = 1

         If (Me._Command.SecondsToConverge > 0) Then

            ' For example, SecondsToConverge 4 waits 4000 ms before the first ping. The wait is
            ' never shorter than one second.
            ExecuteAfterWait(Math.Max(1000, Me._Command.SecondsToConverge * 1000 * Me._AttemptNumber), New TimerCallback(AddressOf ExecuteAttempt))

         Else
            Me.ExecuteAttempt(Nothing)
         End If

      End Sub

      Private Sub ExecuteAttempt(ByVal state As Object)

         ' There are PingRetries + 1 attempts. For example, PingRetries 2 allows three pings.
         If (Me._AttemptNumber <= Me._Command.PingRetries + 1) Then

            Me._Output = String.Empty

            OnMessageReceived(Me._Command.DeviceID, String.Format("do ping {0}", Me._Command.PingDestination))

            Me._WaitingForResponse = True
            Me._Engine.ParseSingleLine(Me._Command.DeviceID, 13S, String.Format("do ping {0}", Me._Command.PingDestination))

            'Process the result after the wait if no response has completed the command
            SyncLock Me._ResultLock
            Me._AttemptNumber += 1
            ' The fallback wait is three times the longer of one second and the scaled converge
            ' time. For example, SecondsToConverge 0 gives 3000 ms, and SecondsToConverge 4 on
            ' attempt 2 gives 24000 ms. A response that came while ParseSingleLine ran has already
            ' handled this attempt, so no fallback then replaces the retry it set.
            If Me._WaitingForResponse Then ExecuteAfterWait(Math.Max(1000, Me._Command.SecondsToConverge * 1000 * Me._AttemptNumber) * 3, New TimerCallback(AddressOf ProcessResultCallback))
            End SyncLock
         Else
            OnCommandCompleted(False)
         End If


      End Sub

      Private Sub ProcessResultCallback(ByVal state As Object)
         ' A response may already have completed the command or handled this attempt. In that case
         ' the timer does nothing; otherwise it takes the attempt, so a late response is ignored.
         SyncLock Me._ResultLock
            If Me._CommandHasReported OrElse Not Me._WaitingForResponse Then Return
            Me._WaitingForResponse = False
         End SyncLock
         ProcessResult()
      End Sub

      Private Sub ProcessResult()
         Dim attempt As PingCommand.PingAttemptType
         attempt.Output = Me._Output
         attempt.Expected = Me._Command.ExpectedResult
         attempt.Result = Me._ActualResult
         ' The command passes only when the observed result equals the expected one. An expected
         ' Failure therefore passes when the ping fails.
         attempt.Correct = (Me._Command.ExpectedResult = Me._ActualResult)
         Me._Command.ActualResults.Add(attempt)

         If (attempt.Correct) Then
            OnCommandCompleted(Me._Command.ExpectedResult = Me._ActualResult)
         Else
            ' The retry delay grows with the attempt number. With SecondsToConverge 0 the retry
            ' runs immediately.
            ExecuteAfterWait(Me._Command.SecondsToConverge * 1000 * Me._AttemptNumber, New TimerCallback(AddressOf ExecuteAttempt))
         End If
      End Sub


      ''' <summary>
      ''' A method for that raises the CommandCompleted event
      ''' </summary>
      Protected Overridable Sub OnCommandCompleted(ByVal result As Boolean)
         ' The delegate is matched by method and instance, which removes the handler attached in
         ' the constructor.
         RemoveHandler Me._Engine.OutputMessage, New nsEngine.clsMain.OutputMessageEventHandler(AddressOf Engine_MessageReceived)
         If Me._ThreadingTimer IsNot Nothing Then Me._ThreadingTimer.Dispose()
         RaiseEvent CommandCompleted(Me, New CommandCompletedEventArgs With {
             .Command = Me._Command,
             .Result = result,
             .Output = Me._Output
         })
         ' ProcessResultCallback checks this flag so that a pending timer does not process the
         ' result again.
         Me._CommandHasReported = True
      End Sub

      ''' <summary>
      ''' A method for that raises the MessageReceived event
      ''' </summary>
      ''' <param name="deviceID">The ID number of the device that sent the list of messages</param>
      ''' <param name="message">The list of messages</param>
      Protected Overridable Sub OnMessageReceived(ByVal deviceID As Integer, ByVal message As String)
         RaiseEvent MessageReceived(Me, New MessageReceivedEventArgs With {
             .DeviceID = deviceID,
             .Message = message
         })
      End Sub

      Private Sub Engine_MessageReceived(ByVal message As String)

         Dim response As NetSimResponse = NetSimResponse.ParseResponse(message)

         Dim staticPage As Boolean = (response.DeviceId = -1)

         Dim parts() As String = Nothing

         Debug.Print(message)

         If (response.DeviceId >= 0 And response.DeviceId <= 999) Then

            If (response.DeviceId = Me._Command.DeviceID) Then

               OnMessageReceived(Me._Command.DeviceID, message)

               ' The lock keeps a firing fallback timer from handling the same attempt.
               SyncLock Me._ResultLock
               If (Me._WaitingForResponse) Then

                  ' Success markers are checked first. A message that contains both success and
                  ' timeout text therefore counts as Success.
                  If (message.Contains("!!!!!") Or message.Contains("Reply from")) Then

                     Me._ActualResult = PingCommand.PingResultType.Success
                     ' Clearing the flag stops later messages from this attempt from reclassifying
                     ' the result.
                     Me._WaitingForResponse = False

                  ElseIf (message.Contains(".....") Or message.Contains("Request timed out.")) Then

                     Me._ActualResult = PingCommand.PingResultType.Failure
                     Me._WaitingForResponse = False

                  ElseIf (message.Contains("UUUUU") Or message.Contains("U.U.U") Or message.Contains("Destination unreachable;")) Then

                     Me._ActualResult = PingCommand.PingResultType.Unreachable
                     Me._WaitingForResponse = False

                  ElseIf (message.Contains("Unrecognized host") Or message.Contains("protocol not running.")) Then

                     Me._ActualResult = PingCommand.PingResultType.Unrecognized
                     Me._WaitingForResponse = False

                  End If

                  ' While waiting, the message is appended even when it matched none of the
                  ' markers.
                  Me._Output += message

                  ' A classified response is processed at once on the engine's thread instead of
                  ' waiting for the timer.
                  If Me._WaitingForResponse = False Then ProcessResult()

               End If
               End SyncLock

            End If

         End If

      End Sub

      ''' <summary>
      ''' Used to execute the delayed callbacks
      ''' </summary>
      Private _ThreadingTimer As Threading.Timer

      ''' <summary>
      ''' Executes a single method after a wait of "milliSeconds" milliseconds has occured
      ''' </summary>
      ''' <param name="milliSeconds">The number of milliseconds to wait</param>
      ''' <param name="callback">The callback method to execute</param>
      Private Sub ExecuteAfterWait(ByVal milliSeconds As Integer, ByVal callback As TimerCallback)

         ' The timer fires once. The field keeps it reachable until then, and each call disposes
         ' and replaces the previous timer.
         If Me._ThreadingTimer IsNot Nothing Then Me._ThreadingTimer.Dispose()
         Me._ThreadingTimer = New Threading.Timer(callback, Nothing, milliSeconds, Threading.Timeout.Infinite)

      End Sub

   End Class

End Namespace
