Namespace NetSim.AutomatedRegressionTester
''' <summary>
'''     Tracert Command.
''' </summary>
Public Class TracertCommand
    Inherits TracerouteCommand
    
    ''' <summary>
    ''' Implicitly runs the base constructor, so Hops starts empty and the MaxRetries 3 and
    ''' SecondsToConverge 15 defaults apply.
    ''' </summary>
    Protected Sub New()

    End Sub

    Public Sub New(deviceID As Integer, destination As String, hops As List(Of String))
        MyBase.New(deviceID, destination, hops)

    End Sub

    ''' <summary>
    '''     Returns a <see cref="System.String" /> that represents this instance.  Not that this overridden to output the
    '''     "tracert" command.
    ''' </summary>
    ''' <returns>A <see cref="System.String" /> that represents this instance.</returns>
    Public Overrides Function ToString() As String
        Return String.Format("tracert {0}; Hops: '{1}'", Me.Destination, String.Join("', '", Me.Hops))
    End Function

    ''' <summary>
    ''' Overridden so a tracert command gets its own executer instead of inheriting the traceroute
    ''' one.
    ''' </summary>
    Public Overrides Function GetCommandExecuter(factory As ICommandExecuterFactory) As ICommandExecuter
        Return factory.GetTracertCommandExecuter(Me)
    End Function
End Class
End Namespace
