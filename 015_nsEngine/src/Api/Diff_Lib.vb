#Region " Imports "

Imports System.Linq
Imports System.Collections.Generic

#End Region

Namespace Api
#Region " Exception "

    Friend Class EngineException : Inherits System.Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

    End Class
#End Region
End Namespace


Namespace Severities
#Region " DiffCalculator "

    ''' <summary>
    ''' Produces "+" and "-" lines for the changed lines of two configurations. When an indented
    ''' line changes, its nearest unindented parent line is written once above it so the change
    ''' keeps its context.
    ''' </summary>
    Public Class DiffCalculator

#Region " Members "

        ''' <summary>Contains the changed lines.</summary>
        Private head As IList(Of String)

        ''' <summary>Contains the last line that does not start with spaces.</summary>
        Private lastLine As DiffLineEventArgs(Of String)

        ''' <summary>Indicates that the last line that does not start with spaces was added.</summary>
        Private lastLineAdded As Boolean

#End Region

#Region " Methods "

        ''' <summary>Updates the array list with differences between the files.</summary>
        Public Function Compare(ByVal left() As String, ByVal right() As String) As String()

            ' A new LcsDiff is created for each call and head is reset, so one instance can be
            ' reused for calls made one after another.
            Dim diff As New LcsDiff(Of String)(left, right)

            ' Add hook
            AddHandler diff.LineEmitted, AddressOf Diff_LineProcessing

            ' Reset
            Me.head = New List(Of String)
            Me.lastLine = Nothing
            Me.lastLineAdded = False

            ' Compare
            diff.Run()

            ' Remove hook
            RemoveHandler diff.LineEmitted, AddressOf Diff_LineProcessing

            ' Convert to string array
            Return System.Linq.Enumerable.ToArray(head)

        End Function

        ''' <summary>Receives processed lines from the Diff engine.</summary>
        Private Sub Diff_LineProcessing(ByVal sender As Object, ByVal e As DiffLineEventArgs(Of String))

            ' At the end of file
            If (e.Text Is Nothing) Then
                Exit Sub
            End If

            ' Do not compare empty lines
            If (e.Text.Length = 0) OrElse (e.Text = "!") Then
                ' Empty lines and "!" lines are never written. They also never become the
                ' remembered parent line.
                Exit Sub
            End If

            ' Remember the last line that does not start with spaces
            If LTrim(e.Text) = e.Text Then    ' This is to handle lines that start with spaces e.g. in IOS ACL
                ' Every unindented line becomes the candidate parent, whether it changed or not,
                ' and it has not been written yet.
                Me.lastLine = e
                Me.lastLineAdded = False
            End If

            ' Unchanged lines only update the parent tracking above.
            If e.Kind <> Severity.Unchanged Then

                ' Add the parent line before an indented line
                If (LTrim(e.Text) <> e.Text) And (Not Me.lastLineAdded) And (Me.lastLine IsNot Nothing) Then
                    ' The parent is written at most once per block, using its own kind. An
                    ' unchanged parent gets no prefix.
                    head.Add(FormatLine(Me.lastLine))
                    Me.lastLineAdded = True
                End If

                ' Add the line
                head.Add(FormatLine(e))

                If LTrim(e.Text) = e.Text Then
                    ' A changed unindented line is its own parent, so indented lines under it do
                    ' not repeat it.
                    Me.lastLineAdded = True
                End If

            End If

        End Sub

        ''' <summary>Builds the line with its prefix.</summary>
        Private Function FormatLine(ByVal e As DiffLineEventArgs(Of String)) As String

            Dim line As String
            Dim prefix As String
            Dim spaces As Integer

            ' Get the correct prefix
            If e.Kind = Severity.Inserted Then
                ' For Unchanged, prefix stays Nothing, and concatenating it adds no characters.
                prefix = "+"
            ElseIf e.Kind = Severity.Deleted Then
                prefix = "-"
            End If

            If LTrim(e.Text) = e.Text Then
                line = prefix & e.Text
            Else
                ' Keep the indentation in front of the prefix
                spaces = e.Text.Length - e.Text.TrimStart(" "c).Length
                line = New String(" "c, spaces) & prefix & LTrim(e.Text)
            End If

            Return line

        End Function

#End Region

    End Class
#End Region

#Region " LcsDiff "

    ''' <summary>
    ''' Runs a longest common subsequence diff. Common leading and trailing lines are cut off before
    ''' the matrix is built. Each line is then reported in order through LineEmitted.
    ''' </summary>
    Public Class LcsDiff(Of T As IComparable(Of T))


#Region " Declarations "

        ' LCS related arrays
        Private left() As T
        Private right() As T
        ''' <summary>
        ''' num(i, j) is the LCS length of the first i middle lines of left and the first j middle
        ''' lines of right. Row 0 and column 0 stay 0.
        ''' </summary>
        Private num As Integer(,)

        ' LCS related variables
        Private solved As Boolean
        ''' <summary>
        ''' skipHead and skipTail count the matching lines at the start and end that are kept out of
        ''' the matrix.
        ''' </summary>
        Private skipHead As Integer
        Private skipTail As Integer

        ' Hooking method
        Private Compare As Func(Of T, T, Boolean)

        ' Hooking events
        Public Event LineEmitted As EventHandler(Of DiffLineEventArgs(Of T))

        ' Performances
        Public Property Elapsed() As TimeSpan
            Get
                Return _Elapsed
            End Get
            Private Set(ByVal value As TimeSpan)
                _Elapsed = value

            End Set
        End Property
        Dim _Elapsed As TimeSpan

#End Region

#Region " Methods "

        ''' <summary>
        ''' Creates a new instance of the class LcsDiff with two files to be compared
        ''' </summary>
        ''' <param name="left">New T type array representing the original file</param>
        ''' <param name="right">New T type array representing the modified file</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal left() As T, ByVal right() As T)

            ' Files
            Me.left = left
            Me.right = right

            ' Equality evaluation method
            SetupComparator()

        End Sub

        ''' <summary>
        ''' Sets up the comparison method
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SetupComparator()
            ' Strings are compared after trimming, so differences in leading or trailing
            ' whitespace count as equal. Other types are compared with CompareTo.
            If GetType(T) Is GetType(String) Then
                Compare = AddressOf CompareString
            Else
                Compare = AddressOf CompareObject
            End If
        End Sub

        Private Function CompareString(ByVal left As T, ByVal right As T) As Boolean
            Dim value1 As String
            Dim value2 As String

            value1 = TryCast(left, String)
            value2 = TryCast(right, String)
            'This part trim the line before compare to avoid line format difference
            Return String.Equals(Trim(value1), Trim(value2))
        End Function

        Private Function CompareObject(ByVal left As T, ByVal right As T) As Boolean
            Return left.CompareTo(right) = 0
        End Function


        ''' <summary>
        ''' Process the compare of the two files
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Run()

            Dim sw As Stopwatch
            Dim skipped As Integer

            ' Solve the Longest Common Sub sequence (if not done forced)
            If Not Me.solved Then

                sw = New Stopwatch
                sw.Start()

                ' Sanitize the LCS Matrix by removing the begining and the end of the file
                SanitizeHead()
                SanitizeTail()

                ' Solve the LCS
                ' Longest Common Sub sequence (LCS) Problem
                SolveLCS()

                sw.Stop()

                Me.Elapsed = sw.Elapsed
            End If

            ' Build the differences
            For index As Integer = 0 To Me.skipHead - 1
                RaiseProcessing(Severity.Unchanged, Me.left(index))
            Next index

            skipped = Me.skipHead + Me.skipTail
            ' These are the middle lengths. For example, left 10, right 12, head 3 and tail 2 give
            ' BuildDiff(5, 7).
            BuildDiff(Me.left.Length - skipped, Me.right.Length - skipped)

            For index As Integer = Me.skipTail To 1 Step -1
                ' Counting skipTail down to 1 outputs left(Length - skipTail) through left(Length
                ' - 1) in file order.
                RaiseProcessing(Severity.Unchanged, Me.left((Me.left.Length - index)))
            Next index

        End Sub

        ''' <summary>
        ''' Skip the common head
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SanitizeHead()

            Dim leftLen As Integer
            Dim rightLen As Integer

            leftLen = Me.left.Length
            rightLen = Me.right.Length

            While Me.skipHead < leftLen

                ' Stop at right's end or at uncommmon line
                If (Me.skipHead >= rightLen) OrElse (Not Compare(Me.left(Me.skipHead), Me.right(Me.skipHead))) Then
                    Exit While
                End If

                ' Skip one
                Me.skipHead += 1
            End While

        End Sub

        ''' <summary>
        ''' Skip the common tail
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SanitizeTail()
            Dim leftEnd As Integer
            Dim rightEnd As Integer

            leftEnd = Me.left.Length
            rightEnd = Me.right.Length

            While Me.skipTail < leftEnd
                ' Stop at left's end, at right's end or at uncommon line
                If (Me.skipTail >= (rightEnd - skipHead)) OrElse (Me.skipTail >= (leftEnd - skipHead)) _
                    OrElse (Not Compare(Me.left(leftEnd - Me.skipTail - 1), Me.right(rightEnd - Me.skipTail - 1))) Then
                    Exit While
                End If

                ' Skip one
                Me.skipTail += 1
            End While
        End Sub

        ''' <summary>
        ''' Builds the difference array
        ''' </summary>
        ''' <param name="indexLeft"></param>
        ''' <param name="indexRight"></param>
        ''' <remarks></remarks>
        Private Sub BuildDiff(ByVal indexLeft As Integer, ByVal indexRight As Integer)

            ' SanitizeTail stops before the lines skipHead covers, so indexRight is not negative
            ' here. A negative value would continue with 0 and report the remaining left lines as
            ' deleted.
            If (indexLeft > 0) And (indexRight < 0) Then

                ' Deleted line
                BuildDiff((indexLeft - 1), 0)
                RaiseProcessing(Severity.Deleted, Me.left((Me.skipHead + indexLeft) - 1))

            ElseIf (indexLeft > 0) AndAlso (indexRight > 0) AndAlso (Compare(Me.left(Me.skipHead + indexLeft - 1), Me.right((Me.skipHead + indexRight) - 1))) Then

                ' similar equal key
                BuildDiff((indexLeft - 1), (indexRight - 1))
                ' The recursive call comes before the event, so lines are reported in file order.
                ' Recursion depth grows with indexLeft + indexRight.
                RaiseProcessing(Severity.Unchanged, Me.left((Me.skipHead + indexLeft) - 1))

            Else
                If (indexRight > 0) Then

                    ' On a tie, insertion is chosen. When indexLeft is 0, OrElse skips num, which
                    ' may not have been built.
                    If (indexLeft = 0) OrElse (Me.num(indexLeft, (indexRight - 1)) >= Me.num((indexLeft - 1), indexRight)) Then
                        BuildDiff(indexLeft, indexRight - 1)
                        RaiseProcessing(Severity.Inserted, Me.right((Me.skipHead + indexRight) - 1))
                        Exit Sub
                    End If

                End If

                If (indexLeft > 0) Then
                    ' When indexRight > 0, this is the exact opposite of the insert condition
                    ' above.
                    If (indexRight = 0) OrElse (Me.num(indexLeft, indexRight - 1) < Me.num((indexLeft - 1), indexRight)) Then

                        ' Deleted line
                        BuildDiff(indexLeft - 1, indexRight)
                        RaiseProcessing(Severity.Deleted, Me.left((Me.skipHead + indexLeft) - 1))
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Fills the LCS matrix
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub SolveLCS()

            Dim skipped As Integer = Me.skipHead + Me.skipTail
            Dim leftIndex As Integer
            Dim rightIndex As Integer
            Dim j As Integer

            ' The matrix is built only when both middles are non-empty. Otherwise BuildDiff always
            ' has one index at 0 and never reads num.
            If (skipped < Me.left.Length) AndAlso (skipped < Me.right.Length) Then

                Me.num = New Integer(Me.left.Length - skipped, Me.right.Length - skipped) {}

                For i As Integer = 1 To Me.left.Length - skipped
                    leftIndex = Me.skipHead + i - 1
                    j = 1
                    ' rightIndex is offset by one, so right(rightIndex - 1) is right(skipHead + j
                    ' - 1).
                    rightIndex = Me.skipHead + 1
                    While j <= Me.right.Length - skipped
                        ' If the lines match, extend the diagonal by one. Otherwise take the
                        ' better of dropping a line from either side.
                        Me.num(i, j) = If(Compare(Me.left(leftIndex), Me.right(rightIndex - 1)), Me.num(i - 1, j - 1) + 1, Math.Max(Me.num(i, j - 1), Me.num(i - 1, j)))
                        j += 1
                        rightIndex += 1
                    End While
                Next

                Me.solved = True
            End If

        End Sub

        ''' <summary>
        ''' Raises the LineEmitted event
        ''' </summary>
        ''' <param name="diffType"></param>
        ''' <param name="lineValue"></param>
        ''' <remarks></remarks>
        Private Sub RaiseProcessing(ByVal diffType As Severity, ByVal lineValue As T)

            ' Raises the event
            RaiseEvent LineEmitted(Me, New DiffLineEventArgs(Of T)(diffType, lineValue))

        End Sub
#End Region

    End Class
#End Region

#Region " DiffLineEventArgs "

    Public Class DiffLineEventArgs(Of T) : Inherits EventArgs

        Public Property Kind() As Severity
            Get
                Return _Kind
            End Get
            Set(ByVal value As Severity)
                _Kind = value
            End Set
        End Property
        Private _Kind As Severity

        Public Property Text() As T
            Get
                Return _Text
            End Get
            Set(ByVal value As T)
                _Text = value
            End Set
        End Property
        Private _Text As T

        Public Sub New(ByVal diffType As Severity, ByVal lineValue As T)
            Me.Kind = diffType
            Me.Text = lineValue
        End Sub


    End Class
#End Region

End Namespace
