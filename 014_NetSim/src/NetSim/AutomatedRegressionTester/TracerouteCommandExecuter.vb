Imports NetSim.AutomatedRegressionTester.NetSim
Imports System.Threading
Namespace NetSim.AutomatedRegressionTester

   ''' <summary>
   ''' Class used to execute Traceroute Commands in the simulator
   ''' </summary>
   Public Class TracerouteCommandExecuter : Implements ICommandExecuter

      Private ReadOnly _Engine As nsEngine.clsMain
      Private ReadOnly _Command As TracerouteCommand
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
      ''' Initializes a new instance of a TracerouteCommandExecuter object
      ''' </summary>
      ''' <param name="engine">A reference to the running engine itself</param>
      ''' <param name="command">The traceroute command to be executed on the simulator</param>
      Public Sub New(ByVal engine As nsEngine.clsMain, ByVal command As TracerouteCommand)

         ThrowIf.Argument.IsNull(engine, "engine")
         ThrowIf.Argument.IsNull(command, "command")

         Me._Engine = engine

         ' Engine output is collected from construction until OnCommandCompleted detaches the
         ' handler.
         AddHandler Me._Engine.OutputMessage, New nsEngine.clsMain.OutputMessageEventHandler(AddressOf Engine_MessageReceived)
         Me._Command = command

      End Sub

      ''' <summary>
      ''' Executes the command itself
      ''' </summary>
      Public Sub ExecuteCommand() Implements ICommandExecuter.ExecuteCommand

         Me._AttemptNumber = 1

         If (Me._Command.SecondsToConverge > 0) Then

            ' For example, SecondsToConverge 3 waits 3000 ms before the first traceroute.
            ExecuteAfterWait(Me._Command.SecondsToConverge * 1000 * Me._AttemptNumber, New TimerCallback(AddressOf ExecuteAttempt))

         Else
            ExecuteAttempt(Nothing)
         End If

      End Sub

      ''' <summary>
      ''' PC devices are sent "do tracert" and other devices "do traceroute". Subclasses may
      ''' override this to change the command text.
      ''' </summary>
      Protected Overridable Function GetCommandString() As String
         If Me._Engine.IsDeviceAPC(Me._Command.DeviceID) Then
            Return "do tracert"
         Else
            Return "do traceroute"
         End If
      End Function

      Private Sub ExecuteAttempt(ByVal state As Object)

         ' There are MaxRetries + 1 attempts. For example, MaxRetries 0 allows one traceroute.
         If (Me._AttemptNumber <= Me._Command.MaxRetries + 1) Then

            Me._Output = String.Empty

            OnMessageReceived(Me._Command.DeviceID, String.Format("{0} {1}", GetCommandString(), Me._Command.Destination))

            Me._WaitingForResponse = True
            Me._Engine.ParseSingleLine(Me._Command.DeviceID, 13S, String.Format("{0} {1}", GetCommandString(), Me._Command.Destination))

            'Process the traceroute result 5 seconds after the traceroute command is issued
            Me._AttemptNumber += 1
            ' The output is checked after a fixed 5000 ms, whatever the converge time is.
            ExecuteAfterWait(5000, New TimerCallback(AddressOf ProcessResult))

         Else
            OnCommandCompleted(False)
         End If

      End Sub

      Private Sub ProcessResult(ByVal state As Object)

         Dim tracerouteComplete As Boolean = False

         Me._WaitingForResponse = False

         ' An empty Hops list can never complete. Every attempt is then retried until the attempts
         ' run out, and the command fails.
         If Me._Command.Hops.Count > 0 Then

            ' Empty lines are dropped, so blank lines between hops do not end the scan.
            Dim lines() As String = Me._Output.Split(New String() {vbNewLine}, StringSplitOptions.RemoveEmptyEntries)

            Dim count As Integer = 0
            tracerouteComplete = False
            For Each line As String In lines

               'TR HOP ID TIME 
               'TR        1 *      *  *

               If (line.Contains(Trim(Me._Command.Hops(count)))) Then

                  ' A matching line that also shows a timeout ends the scan without completion.
                  If line.Contains("*  *  *") Then Exit For

                  ' The hops must appear in order. For example, with Hops {A, B}, lines "1 A" then
                  ' "2 B" complete, but "1 A" then "2 C" do not.
                  If (count = Me._Command.Hops.Count - 1) Then
                     tracerouteComplete = True
                     Exit For
                  Else
                     count += 1
                  End If

               Else

                  ' Lines before the first hop are skipped. After that, any line without the next
                  ' hop ends the scan.
                  If (count > 0) Then Exit For

               End If

            Next

         End If

         If (tracerouteComplete = True) Then

            OnCommandCompleted(tracerouteComplete)

         Else
            ' The retry delay grows with the attempt number. For example, SecondsToConverge 2
            ' before the second attempt gives 4000 ms.
            ExecuteAfterWait(Me._Command.SecondsToConverge * 1000 * Me._AttemptNumber, New TimerCallback(AddressOf ExecuteAttempt))
         End If

      End Sub

      ''' <summary>
      ''' A method for that raises the CommandCompleted event
      ''' </summary>
      Protected Overridable Sub OnCommandCompleted(ByVal result As Boolean)
         ' The delegate is matched by method and instance, which detaches the handler added in the
         ' constructor.
         RemoveHandler Me._Engine.OutputMessage, New nsEngine.clsMain.OutputMessageEventHandler(AddressOf Engine_MessageReceived)
         If Me._ThreadingTimer IsNot Nothing Then Me._ThreadingTimer.Dispose()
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

      Private Sub Engine_MessageReceived(ByVal message As String)

         Dim response As NetSimResponse = NetSimResponse.ParseResponse(message)

         Dim staticPage As Boolean = (response.DeviceId = -1)

         Dim parts() As String = Nothing

         Debug.Print(message)

         If (response.DeviceId >= 0 And response.DeviceId <= 999) Then

            If (response.DeviceId = Me._Command.DeviceID) Then

               OnMessageReceived(Me._Command.DeviceID, message)

               If (Me._WaitingForResponse) Then

                  ' Messages that contain the marker are relayed but excluded from the output that
                  ' is scanned for hops.
                  If (Not message.Contains("/$/KEY/$/PROMPT")) Then Me._Output += message

               End If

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
