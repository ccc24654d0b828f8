' Command with a text, match patterns, retry count, convergence wait and captured output. Its
' summary lists the patterns, and it dispatches to GetIPConfigCommandExecuter.
Imports System.Xml.Serialization

Namespace NetSim.AutomatedRegressionTester
Public Class IpconfigCommand
    Inherits BaseCommand

    Public Property Text As String
    Public Property Matches As List(Of MatchPair)
    Public Property Retries As Integer
    Public Property SecondsToConverge As Integer
    Public Property ActualOutput As List(Of String)

    <XmlIgnore()>
    Public ReadOnly Property Summary As String
        Get
            Return Me.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Sets the defaults of 3 retries, a 1 second wait and empty lists. Both public constructors
    ''' run this first, so their arguments override these values.
    ''' </summary>
    Private Sub New()
        Me.Matches = New List(Of MatchPair)
        Me.ActualOutput = New List(Of String)
        Me.Retries = 3
        Me.SecondsToConverge = 1
    End Sub

    Public Sub New(ByVal deviceID As Integer,
                   ByVal text As String)
        Me.New()
        Me.DeviceID = deviceID
        Me.Text = text
    End Sub

    Public Sub New(ByVal deviceID As Integer,
                   ByVal text As String, _
                   ByVal matches As List(Of MatchPair))
        Me.New()
        Me.DeviceID = deviceID
        Me.Text = text
        ' The caller's list takes the place of the empty default list created by Me.New().
        Me.Matches = matches
    End Sub

    Public Overrides Function ToString() As String
        ' Formats like the debug commands but is led by Text. For example, text "abc" with one
        ' negated pattern x gives "abc; Matches: (x), ".
        Dim s = String.Format("{0}; Matches: ", Text)

        For Each match In Matches
            If match.Negate Then
                s = String.Format("{0}({1}), ", s, match.Text)
            Else
                s = String.Format("{0}{1}, ", s, match.Text)
            End If
        Next

        Return s
    End Function

    Public Overrides Function GetCommandExecuter(ByVal factory As ICommandExecuterFactory) As ICommandExecuter
        Return factory.GetIPConfigCommandExecuter(Me)
    End Function

End Class
End Namespace
