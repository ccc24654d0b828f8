' Debug command that adds a Text field and its own executer. The inherited Summary calls the
' overridden ToString, so it shows the text before the patterns.
Namespace NetSim.AutomatedRegressionTester
Public Class InstantDebugCommand
    Inherits DelayedDebugCommand

    Public Property Text As String

    Public Overrides Function GetCommandExecuter(ByVal factory As ICommandExecuterFactory) As ICommandExecuter
        Return factory.GetInstantDebugCommandExecuter(Me)
    End Function

    Public Overrides Function ToString() As String
        ' Text goes between the label and the pattern list, e.g. "Instant Debug; abc; Matches: x,
        ' ".
        Dim s = String.Format("Instant Debug; {0}; Matches: ", Text)

        For Each match In Matches
            If match.Negate Then
                s = String.Format("{0}({1}), ", s, match.Text)
            Else
                s = String.Format("{0}{1}, ", s, match.Text)
            End If
        Next

        Return s
    End Function

End Class
End Namespace
