' Runs a traceroute through the inherited retry and hop-matching logic, but sends tracert instead.
Namespace NetSim.AutomatedRegressionTester
   Public Class TracertCommandExecuter : Inherits TracerouteCommandExecuter

      Public Sub New(ByVal engine As nsEngine.clsMain, ByVal command As TracertCommand)
         MyBase.New(engine, command)
      End Sub

      ''' <summary>
      ''' Unlike the base version, this skips the device check and the do prefix.
      ''' </summary>
      Protected Overrides Function GetCommandString() As String
         Return "tracert"
      End Function

   End Class
End Namespace
