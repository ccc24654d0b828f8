' Ping check from one device to a destination string. It holds the expected outcome, the retry and
' convergence settings, and a per-attempt log of results. Its summary names the destination and
' the expected outcome, and it dispatches to GetPingCommandExecuter.
Imports System.Xml.Serialization

Namespace NetSim.AutomatedRegressionTester
Public Class PingCommand
    Inherits BaseCommand

    Public Property PingDestination As String
    Public Property ActualResult As PingResultType
    Public Property ExpectedResult As PingResultType
    Public Property PingRetries As Integer
    Public Property SecondsToConverge As Integer
    Public Property ActualResults As List(Of PingAttemptType)

    <XmlIgnore()>
    Public ReadOnly Property Summary As String
        Get
            Return Me.ToString()
        End Get
    End Property

    ''' <summary>
    ''' None is the zero member, so ExpectedResult and ActualResult read None until they are
    ''' assigned.
    ''' </summary>
    Public Enum PingResultType
        None
        Success
        Failure
        Unreachable
        Unrecognized
    End Enum

    ''' <summary>
    ''' One record per attempt, holding the expected and observed results, the raw output and a
    ''' Correct flag.
    ''' </summary>
    Public Structure PingAttemptType
        Dim Expected As PingResultType
        Dim Result As PingResultType
        Dim Output As String
        Dim Correct As Boolean
    End Structure

    ''' <summary>
    ''' Sets defaults of 3 retries and a 15 second wait. The public constructors chain here before
    ''' setting their own fields.
    ''' </summary>
    Protected Sub New()
        Me.ActualResults = New List(Of PingAttemptType)
        Me.PingRetries = 3
        Me.SecondsToConverge = 15
    End Sub

    Public Sub New(ByVal deviceID As Integer)
        Me.New()
        Me.ActualResults = New List(Of PingAttemptType)
        Me.DeviceID = deviceID
    End Sub

    Public Sub New(ByVal deviceID As Integer,
                   ByVal pingDestination As String)
        Me.New()
        Me.ActualResults = New List(Of PingAttemptType)
        Me.DeviceID = deviceID
        Me.PingDestination = pingDestination
    End Sub

    Public Overrides Function ToString() As String
        ' The enum value formats by name, e.g. "ping R2; Expected: Failure".
        Return String.Format("ping {0}; Expected: {1}", PingDestination, ExpectedResult)
    End Function

    Public Overrides Function GetCommandExecuter(ByVal factory As ICommandExecuterFactory) As ICommandExecuter
        Return factory.GetPingCommandExecuter(Me)
    End Function

End Class
End Namespace
