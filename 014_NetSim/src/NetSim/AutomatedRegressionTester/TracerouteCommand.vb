Namespace NetSim.AutomatedRegressionTester
''' <summary>
'''     Traceroute Command
''' </summary>
Public Class TracerouteCommand
    Inherits BaseCommand

    ''' <summary>
    '''     Gets or sets the list of hops to check for during the traceroute.
    ''' </summary>
    Property Hops() As List(Of String)

    ''' <summary>
    '''     Gets or sets the destination of the traceroute command.
    ''' </summary>
    ''' <value>The destination.</value>
    Property Destination() As String

    ''' <summary>
    ''' How many times to retry the Traceroute
    ''' </summary>
    Property MaxRetries() As Integer = 3

    ''' <summary>
    ''' How many seconds after the traceroute command is issued to begin checking 
    ''' for desirable results.
    ''' </summary>
    Property SecondsToConverge() As Integer = 15

    ''' <summary>
    ''' A summary of what will be execute.
    ''' </summary>
    ''' <value>The summary.</value>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property Summary As String
        Get
            Return Me.ToString()
        End Get
    End Property

    ''' <summary>
    '''     Returns a <see cref="System.String" /> that represents this instance.
    ''' </summary>
    ''' <returns>A <see cref="System.String" /> that represents this instance.</returns>
    Public Overrides Function ToString() As String
        Return String.Format("traceroute {0}; Hops: '{1}'", Me.Destination, String.Join("', '", Me.Hops))
    End Function

    Protected Sub New()
        MyBase.New()
        ' Starts Hops empty, so a command built without arguments still formats and serializes.
        Me.Hops = New List(Of String)()
    End Sub

    Public Sub New(ByVal deviceID As Integer, ByVal destination As String, ByVal hops As List(Of String))
        Me.New()

        Me.DeviceID = deviceID
        Me.Destination = destination
        ' Replaces the empty list with the caller's list reference.
        Me.Hops = hops
    End Sub

    Public Overrides Function GetCommandExecuter(factory As ICommandExecuterFactory) As ICommandExecuter
        Return factory.GetTracerouteCommandExecuter(Me)
    End Function
End Class
End Namespace
