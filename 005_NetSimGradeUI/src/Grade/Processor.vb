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
        ''' Longest common subsequence of the two line lists; where a line was changed, the
        ''' missing line comes before the extra one.
        ''' </summary>
        Private Shared Function Compare(expected As String(), submitted As String()) As Result.File
            Dim common(expected.Length, submitted.Length) As Integer
            For i = expected.Length - 1 To 0 Step -1
                For j = submitted.Length - 1 To 0 Step -1
                    common(i, j) = If(Trim(expected(i)) = Trim(submitted(j)), common(i + 1, j + 1) + 1, Math.Max(common(i + 1, j), common(i, j + 1)))
                Next
            Next

            Dim file As New Result.File
            Dim e = 0, s = 0
            While e < expected.Length OrElse s < submitted.Length
                If e < expected.Length AndAlso s < submitted.Length AndAlso Trim(expected(e)) = Trim(submitted(s)) Then
                    file.Lines.Add(New Result.Line With {.Type = DiffType.Same, .Text = expected(e)})
                    e += 1
                    s += 1
                ElseIf e < expected.Length AndAlso (s = submitted.Length OrElse common(e + 1, s) >= common(e, s + 1)) Then
                    file.Lines.Add(New Result.Line With {.Type = DiffType.Missing, .Text = expected(e)})
                    e += 1
                Else
                    file.Lines.Add(New Result.Line With {.Type = DiffType.Extra, .Text = submitted(s)})
                    s += 1
                End If
            End While
            Return file
        End Function

    End Class

End Namespace
