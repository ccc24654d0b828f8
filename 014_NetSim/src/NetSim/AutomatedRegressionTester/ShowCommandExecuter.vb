Imports NetSim.AutomatedRegressionTester.NetSim
Imports System.Text.RegularExpressions
Imports System.Threading

Namespace NetSim.AutomatedRegressionTester
   ''' <summary>
   ''' Class used to execute Show Commands in the simulator
   ''' </summary>
   Public Class ShowCommandExecuter : Implements ICommandExecuter

      Private ReadOnly _Engine As nsEngine.clsMain
      Private ReadOnly _Command As ShowCommand
      Private _Output As String
      Private _WaitingForResponse As Boolean
      Private _AttemptNumber As Integer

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
      ''' Used to execute the delayed callbacks
      ''' </summary>
      Private _ThreadingTimer As Threading.Timer

      ''' <summary>
      ''' Initializes a new instance of a ShowCommandExecuter object
      ''' </summary>
      ''' <param name="engine">A reference to the running engine itself</param>
      ''' <param name="command">The show command to be executed on the simulator</param>
      Public Sub New(ByVal engine As nsEngine.clsMain, ByVal command As ShowCommand)

         ' The executer subscribes to engine output when it is built, before ExecuteCommand is
         ' called. It unsubscribes only in OnCommandCompleted.
         ThrowIf.Argument.IsNull(engine, "engine")
         ThrowIf.Argument.IsNull(command, "command")

         Me._Engine = engine
         AddHandler Me._Engine.OutputMessage, New nsEngine.clsMain.OutputMessageEventHandler(AddressOf Engine_MessageReceived)
         Me._Command = command

      End Sub

      ''' <summary>
      ''' Executes the command itself
      ''' </summary>
      Public Sub ExecuteCommand() Implements ICommandExecuter.ExecuteCommand

         ' The attempt number also scales each retry delay. It is incremented before each delay is
         ' scheduled, so the first retry waits SecondsToConverge * 2000 ms.
         Me._AttemptNumber = 1

         If (Me._Command.SecondsToConverge > 0) Then

            ' This gives the network time to converge before the first attempt. For example,
            ' SecondsToConverge 5 waits 5000 ms.
            ExecuteAfterWait(Me._Command.SecondsToConverge * 1000 * Me._AttemptNumber, New TimerCallback(AddressOf ExecuteAttempt))

         Else
            ExecuteAttempt(Nothing)
         End If

      End Sub

      Private Sub ExecuteAttempt(ByVal state As Object)

         ' With Retries 3 there are three attempts. With Retries 0 nothing is sent, and the
         ' command fails at once.
         If (Me._AttemptNumber <= Me._Command.Retries) Then

            ' Output is cleared on each attempt, so patterns are checked only against the latest
            ' response.
            Me._Output = String.Empty

            OnMessageReceived(Me._Command.DeviceID, String.Format("do show {0}", Me._Command.Text))

            ' The flag is set before the line is sent so that output raised while ParseSingleLine
            ' runs is still collected.
            Me._WaitingForResponse = True
            Me._Engine.ParseSingleLine(Me._Command.DeviceID, 13S, String.Format("do show {0}", Me._Command.Text))

            Me._AttemptNumber += 1

            ' Device output is checked one second after the command is sent, whether or not the
            ' response has finished.
            ExecuteAfterWait(1000, New TimerCallback(AddressOf ProcessResult))

         Else
            OnCommandCompleted(False)
         End If

      End Sub

      Private Sub ProcessResult(ByVal state As Object)

         ' Clearing the flag stops late engine messages from changing _Output while the patterns
         ' are checked.
         Me._WaitingForResponse = False

         Dim result As Boolean = True

         ' Every non-negated pattern must match and no negated pattern may match. The first
         ' failing pattern ends the check. An empty Matches list passes.
         For i As Integer = 0 To Me._Command.Matches.Count - 1
            Debug.Print("Matching " + Me._Command.Matches(i).Text)
            If Me._Command.Matches(i).Negate = False Then
               If System.Text.RegularExpressions.Regex.IsMatch(Me._Output, Me._Command.Matches(i).Text) = False Then
                  result = False
                  Exit For
               End If
            Else
               If System.Text.RegularExpressions.Regex.IsMatch(Me._Output, Me._Command.Matches(i).Text) Then
                  result = False
                  Exit For
               End If
            End If
         Next

         ' Output from every attempt is recorded, including failed ones.
         Me._Command.ActualOutput.Add(Me._Output)

         If (result = True) Then

            OnCommandCompleted(result)

         Else
            ' The delay grows with each attempt. For example, SecondsToConverge 5 before the third
            ' attempt gives 15000 ms. With SecondsToConverge 0 the retry runs immediately.
            ExecuteAfterWait(Me._Command.SecondsToConverge * 1000 * Me._AttemptNumber, New TimerCallback(AddressOf ExecuteAttempt))
         End If

      End Sub

      ''' <summary>
      ''' A method for that raises the CommandCompleted event
      ''' </summary>
      ''' <param name="result">A boolean providing the result of the command</param>
      Protected Overridable Sub OnCommandCompleted(ByVal result As Boolean)
         ' A new delegate for the same method and instance removes the handler added in the
         ' constructor. This stops output from being collected after completion.
         RemoveHandler Me._Engine.OutputMessage, New nsEngine.clsMain.OutputMessageEventHandler(AddressOf Engine_MessageReceived)
         If Me._ThreadingTimer IsNot Nothing Then
            Me._ThreadingTimer.Dispose()
            Me._ThreadingTimer = Nothing
         End If
         RaiseEvent CommandCompleted(Me, New CommandCompletedEventArgs With {
            .Command = Me._Command,
            .Result = result,
            .Output = Me._Output
         })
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

      ''' <summary>
      ''' Handles the OutoputMessage event of the engine
      ''' </summary>
      ''' <param name="message">An xml string that will be parsed into a NetSimMessageHandler.Response object</param>
      Private Sub Engine_MessageReceived(ByVal message As String)

         Dim response As NetSimResponse = NetSimResponse.ParseResponse(message)

         Dim staticPage As Boolean = (response.DeviceId = -1)

         Dim parts() As String = Nothing

         Debug.Print(message)

         ' Only responses with device IDs 0 to 999 that equal the command's device are considered.
         If (response.DeviceId >= 0 And response.DeviceId <= 999) Then

            If (response.DeviceId = Me._Command.DeviceID) Then

               ' Every message from the device is relayed, even when no attempt is waiting for a
               ' response.
               OnMessageReceived(Me._Command.DeviceID, message)

               If (Me._WaitingForResponse) Then

                  ' Messages that contain the marker are relayed but kept out of the output that
                  ' the patterns are checked against.
                  If (Not message.Contains("/$/KEY/$/PROMPT")) Then Me._Output += message

               End If

            End If

         End If

      End Sub

      ''' <summary>
      ''' Executes a single method after a wait of "milliSeconds" milliseconds has occured
      ''' </summary>
      ''' <param name="milliSeconds">The number of milliseconds to wait</param>
      ''' <param name="callback">The callback method to execute</param>
      Private Sub ExecuteAfterWait(ByVal milliSeconds As Integer, ByVal callback As TimerCallback)

         ' The timer fires once because its period is Infinite. Keeping it in a field stops it
         ' from being garbage collected before it fires. Each call disposes and replaces the
         ' previous timer.
         If Me._ThreadingTimer IsNot Nothing Then Me._ThreadingTimer.Dispose()
         Me._ThreadingTimer = New Threading.Timer(callback, Nothing, milliSeconds, Threading.Timeout.Infinite)

      End Sub

   End Class

End Namespace
