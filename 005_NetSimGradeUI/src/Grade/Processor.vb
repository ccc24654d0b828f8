Namespace Global.NetSim.Grade

    ''' <summary>
    ''' Grades running configurations against a lab's solution configurations, line by line.
    ''' </summary>
    Public Class Processor

        ''' <summary>
        ''' Compares each subject configuration with the solution at the same index. Blank and "!"
        ''' lines are not graded, and lines are compared trimmed, as the engine's line diff does.
        ''' </summary>
        ''' <param name="solutions">The expected configurations, one array of lines per device.</param>
        ''' <param name="subjects">The submitted configurations, in the same device order.</param>
        ''' <returns>One result file per device.</returns>
        ''' <exception cref="ArgumentException">The lab has not one solution for each device.</exception>
        Public Function Grade(solutions As List(Of String()), subjects As List(Of String())) As List(Of Result.File)
            If solutions.Count <> subjects.Count Then
                Throw New ArgumentException($"{solutions.Count} solution configurations for {subjects.Count} devices.", NameOf(solutions))
            End If
            Return solutions.Select(Function(solution, index) Compare(Graded(solution), Graded(subjects(index)))).ToList()
        End Function

        ''' <summary>
        ''' The number of expected lines the submitted configuration lacks.
        ''' </summary>
        Public Shared Function MissingCount(file As Result.File) As Integer
            Return file.Lines.Where(Function(line) line.Type = DiffType.Missing).Count()
        End Function

        Private Shared Function Graded(lines As String()) As String()
            Return lines.Where(Function(line) Trim(line) <> "" AndAlso Trim(line) <> "!").ToArray()
        End Function

        ''' <summary>
        ''' The engine's line diff (longest common subsequence, lines compared trimmed): unchanged
        ''' lines are the same, deleted ones missing and inserted ones extra.
        ''' </summary>
        Private Shared Function Compare(expected As String(), submitted As String()) As Result.File
            Dim file As New Result.File
            Dim diff As New Severities.LcsDiff(Of String)(expected, submitted)
            AddHandler diff.LineEmitted,
                Sub(sender, e)
                    If e.Text Is Nothing Then Return
                    Dim type As DiffType = If(e.Kind = Severities.Severity.Deleted, DiffType.Missing, If(e.Kind = Severities.Severity.Inserted, DiffType.Extra, DiffType.Same))
                    file.Lines.Add(New Result.Line With {.Type = type, .Text = e.Text})
                End Sub
            diff.Run()
            Return file
        End Function

    End Class

End Namespace
