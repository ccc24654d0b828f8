' Debug-check command holding match patterns, a convergence wait in seconds and captured output.
' Its summary lists the patterns, and it dispatches to GetDelayedDebugCommandExecuter.
Imports System.Xml.Serialization

Namespace NetSim.AutomatedRegressionTester
Public Class DelayedDebugCommand
    Inherits BaseCommand

    Public Property Matches As List(Of MatchPair)
    Public Property SecondsToConverge As Integer
    Public Property ActualOutput As List(Of String)

    <XmlIgnore()>
    Public ReadOnly Property Summary As String
        Get
            Return Me.ToString()
        End Get
    End Property

    Public Sub New()
        Me.Matches = New List(Of MatchPair)
    End Sub

    ''' <summary>
    ''' Appends each pattern followed by ", " and wraps negated ones in parentheses. For example,
    ''' pattern "up" plus negated "down" gives "Delayed Debug; Matches: up, (down), " with the
    ''' trailing separator kept.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim s = String.Format("Delayed Debug; Matches: ")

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
        Return factory.GetDelayedDebugCommandExecuter(Me)
    End Function

End Class
End Namespace
