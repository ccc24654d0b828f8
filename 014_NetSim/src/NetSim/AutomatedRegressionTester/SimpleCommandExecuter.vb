Namespace NetSim.AutomatedRegressionTester
   ''' <summary>
   ''' Class used to execute Simple Commands in the simulator
   ''' </summary>
   Public Class SimpleCommandExecuter : Implements ICommandExecuter

      Private ReadOnly _Engine As nsEngine.clsMain
      Private ReadOnly _Command As SimpleCommand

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
      ''' Initializes a new instance of a SimpleCommandExecuter object
      ''' </summary>
      ''' <param name="engine">A reference to the running engine itself</param>
      ''' <param name="command">The simple command to be executed on the simulator</param>
      Public Sub New(ByVal engine As nsEngine.clsMain, ByVal command As SimpleCommand)

         ThrowIf.Argument.IsNull(engine, "engine")
         ThrowIf.Argument.IsNull(command, "command")

         ' This executer never subscribes to engine output, so device responses are neither
         ' relayed nor checked.
         Me._Engine = engine

         Me._Command = command
      End Sub

      ''' <summary>
      ''' Executes the command itself
      ''' </summary>
      Public Sub ExecuteCommand() Implements ICommandExecuter.ExecuteCommand

         ' The command text is relayed before it is sent, so listeners see it ahead of any device
         ' response.
         OnMessageReceived(Me._Command.DeviceID, Me._Command.Text)
         Me._Engine.ParseSingleLine(Me._Command.DeviceID, 13S, Me._Command.Text)

         ' The command completes synchronously and always succeeds, without waiting for or reading
         ' any device output.
         OnCommandCompleted()

      End Sub

      ''' <summary>
      ''' A method for that raises the CommandCompleted event
      ''' </summary>
      Protected Overridable Sub OnCommandCompleted()
         ' Output is not set, because no device response is collected here.
         RaiseEvent CommandCompleted(Me, New CommandCompletedEventArgs With {
             .Command = Me._Command,
             .Result = True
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

   End Class

End Namespace
