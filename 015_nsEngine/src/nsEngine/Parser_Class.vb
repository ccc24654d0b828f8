Imports System.IO

Namespace nsEngine
''' <summary>
''' The command line parser. It matches a typed line, prefixed by the device type and the mode
''' name ("router privmode show ip route"), against the command grammar and reports what the
''' console needs: the expanded command, whether it runs, the help lists for ?, the Tab
''' completion, ambiguity and the caret position under a bad word.
''' The grammar is plain text, one line per node: the words of its path from the device type on,
''' a tab, then the help text. A path ending in &lt;cr&gt; marks its parent as a complete command.
''' Tokens: &lt;n-m&gt; a number in range, A.B.C.D an IPv4 address, H.H.H a MAC address,
''' X:X:X:X::X an IPv6 address, WORD any one word, LINE the rest of the line; any other word is a
''' keyword that may be abbreviated. Lines starting with # are comments.
''' The demo set ships inside the engine; the licensed set (mscon43.dll) is read only once the
''' product is activated (useDemoCommandSet False and a product other than the demo).
''' </summary>
Public Class Parser_Class

    Private Class Node
        Public Token As String
        Public Help As String = ""
        Public CanEnd As Boolean
        Public Children As New List(Of Node)
    End Class

    Private ReadOnly mRoot As New Node

    Public Full_Command As String = ""
    Public TopText As String = ""
    Public CommandMode As String = ""
    Public Tabbed_Reply As String = ""
    Public Ambiguous As Boolean
    Public Is_Line_Commmand As Boolean
    Public Should_Execute As Boolean
    Public Carrot_Count As Short
    Public Return_Command_Count As Integer
    Public Question_Reply As String = ""
    Public Space_Question_Reply As String = ""

    Public Sub New()
        Dim licensedSet As String = gblUserPath & "mscon43.dll"
        If Not useDemoCommandSet AndAlso SingleProductVersion <> Activation.ProductVersionType.DEMO AndAlso File.Exists(licensedSet) Then
            Using reader As New StreamReader(licensedSet)
                Load(reader)
            End Using
        Else
            Using reader As New StreamReader(GetType(Parser_Class).Assembly.GetManifestResourceStream("nsEngine.DemoCommands.txt"))
                Load(reader)
            End Using
        End If
    End Sub

    Private Sub Load(ByVal reader As TextReader)
        Dim line As String = reader.ReadLine()
        While line IsNot Nothing
            line = line.TrimEnd()
            If line <> "" AndAlso Not line.StartsWith("#") Then
                Dim help As String = ""
                Dim tabAt As Integer = line.IndexOf(vbTab)
                If tabAt >= 0 Then
                    help = line.Substring(tabAt + 1).Trim()
                    line = line.Substring(0, tabAt)
                End If
                Dim node As Node = mRoot
                Dim parent As Node = mRoot
                For Each word As String In line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                    If word = "<cr>" Then
                        node.CanEnd = True
                        Exit For
                    End If
                    parent = node
                    node = node.Children.Find(Function(n) n.Token = word)
                    If node Is Nothing Then
                        node = New Node With {.Token = word}
                        parent.Children.Add(node)
                    End If
                Next
                If help <> "" Then node.Help = help
            End If
            line = reader.ReadLine()
        End While
    End Sub

    ''' <summary>
    ''' Parses one line. The first two words (device type and mode name) must match exactly. With
    ''' noCommand a "no" form is parsed: it runs as soon as its keywords are found, arguments may
    ''' be left out.
    ''' </summary>
    Public Sub Parse_Commands(ByVal line As String, ByVal noCommand As Boolean)
        Full_Command = "" : TopText = "" : CommandMode = "" : Tabbed_Reply = ""
        Ambiguous = False : Is_Line_Commmand = False : Should_Execute = False
        Carrot_Count = 0 : Return_Command_Count = 0
        Question_Reply = "" : Space_Question_Reply = ""

        ' Words with their 0-based start in line, for the caret.
        Dim words As New List(Of String)
        Dim starts As New List(Of Integer)
        Dim i As Integer = 0
        While i < line.Length
            If line(i) = " "c Then
                i += 1
            Else
                Dim j As Integer = line.IndexOf(" "c, i)
                If j < 0 Then j = line.Length
                words.Add(line.Substring(i, j - i))
                starts.Add(i)
                i = j
            End If
        End While
        If words.Count < 2 Then Exit Sub
        CommandMode = words(1)

        Dim found As New List(Of String)
        Dim node As Node = mRoot
        Dim parent As Node = mRoot
        For w As Integer = 0 To words.Count - 1
            Dim word As String = words(w)
            Dim exact As Node = Nothing
            Dim keywords As New List(Of Node)
            Dim argument As Node = Nothing
            For Each child As Node In node.Children
                If w < 2 Then
                    If child.Token = word Then exact = child
                ElseIf IsKeyword(child.Token) Then
                    If String.Equals(child.Token, word, StringComparison.OrdinalIgnoreCase) Then
                        exact = child
                    ElseIf child.Token.StartsWith(word, StringComparison.OrdinalIgnoreCase) Then
                        keywords.Add(child)
                    End If
                ElseIf argument Is Nothing AndAlso Accepts(child.Token, word) Then
                    argument = child
                End If
            Next
            Dim isLast As Boolean = (w = words.Count - 1)
            If isLast AndAlso w >= 2 Then
                Question_Reply = Completions(node, word)
            End If
            Dim match As Node = exact
            If match Is Nothing AndAlso keywords.Count = 1 Then match = keywords(0)
            If match Is Nothing AndAlso keywords.Count > 1 Then
                Ambiguous = True
                Exit Sub
            End If
            If match Is Nothing Then match = argument
            If match Is Nothing Then
                Carrot_Count = CShort(starts(w))
                If isLast AndAlso Question_Reply = "" Then Question_Reply = "% Unrecognized command"
                Exit Sub
            End If
            parent = node
            node = match
            If match.Token = "LINE" Then
                ' The rest of the line is free text: it is echoed as typed and always runs.
                For k As Integer = w To words.Count - 1
                    found.Add(LCase(words(k)))
                Next
                If TopText = "" Then TopText = line.Substring(starts(w))
                Is_Line_Commmand = True
                Should_Execute = True
                Full_Command = Join(found.ToArray(), " ")
                Exit Sub
            End If
            If IsKeyword(match.Token) OrElse w < 2 Then
                found.Add(match.Token)
            Else
                found.Add(match.Token)
                If TopText = "" Then TopText = line.Substring(starts(w))
            End If
            If isLast AndAlso w >= 2 AndAlso IsKeyword(match.Token) Then
                words(w) = match.Token
                Tabbed_Reply = Join(words.GetRange(2, words.Count - 2).ToArray(), " ")
            End If
        Next

        Full_Command = Join(found.ToArray(), " ")
        Return_Command_Count = node.Children.Count
        Space_Question_Reply = HelpList(node)
        If words.Count = 2 Then Question_Reply = Completions(node, "")
        Should_Execute = node.CanEnd OrElse (noCommand AndAlso words.Count > 2)
    End Sub

    Private Shared Function IsKeyword(ByVal token As String) As Boolean
        Select Case token
            Case "A.B.C.D", "H.H.H", "X:X:X:X::X", "WORD", "LINE"
                Return False
        End Select
        Return Not (token.StartsWith("<") AndAlso token.EndsWith(">"))
    End Function

    ''' <summary>
    ''' Whether a typed word fits an argument token. A range token also takes its own text, which
    ''' Prepare_to_Parse puts in place of an access-list number.
    ''' </summary>
    Private Shared Function Accepts(ByVal token As String, ByVal word As String) As Boolean
        Select Case token
            Case "WORD", "LINE"
                Return True
            Case "A.B.C.D"
                Dim parts() As String = word.Split("."c)
                If parts.Length <> 4 Then Return False
                For Each p As String In parts
                    Dim n As Integer
                    If Not Integer.TryParse(p, n) OrElse n < 0 OrElse n > 255 OrElse p.Length > 3 Then Return False
                Next
                Return True
            Case "H.H.H"
                Dim parts() As String = word.Split("."c)
                If parts.Length <> 3 Then Return False
                For Each p As String In parts
                    Dim n As Integer
                    If p.Length = 0 OrElse p.Length > 4 OrElse Not Integer.TryParse(p, Globalization.NumberStyles.HexNumber, Nothing, n) Then Return False
                Next
                Return True
            Case "X:X:X:X::X"
                Return word.Contains(":") AndAlso Net.IPAddress.TryParse(word.Split("/"c)(0), Nothing)
        End Select
        If token = word Then Return True
        Dim dash As Integer = token.IndexOf("-"c)
        If token.StartsWith("<") AndAlso dash > 0 Then
            Dim low, high, value As Long
            If Long.TryParse(token.Substring(1, dash - 1), low) AndAlso Long.TryParse(token.Substring(dash + 1, token.Length - dash - 2), high) AndAlso Long.TryParse(word, value) Then
                Return value >= low AndAlso value <= high
            End If
        End If
        Return False
    End Function

    Private Shared Function Sorted(ByVal node As Node) As List(Of Node)
        Dim list As New List(Of Node)(node.Children)
        list.Sort(Function(a, b) String.Compare(a.Token, b.Token, StringComparison.OrdinalIgnoreCase))
        Return list
    End Function

    ''' <summary>Keywords that start with the partial word, as ? shows them after it.</summary>
    Private Shared Function Completions(ByVal node As Node, ByVal typed As String) As String
        Dim list As New List(Of String)
        For Each child As Node In Sorted(node)
            If IsKeyword(child.Token) AndAlso child.Token.StartsWith(typed, StringComparison.OrdinalIgnoreCase) Then
                list.Add(child.Token)
            End If
        Next
        Return Join(list.ToArray(), "  ")
    End Function

    ''' <summary>The words that may follow, one a line with their help, as ? shows them after a space.</summary>
    Private Shared Function HelpList(ByVal node As Node) As String
        If node.Children.Count = 0 AndAlso Not node.CanEnd Then Return ""
        Dim width As Integer = 4
        For Each child As Node In node.Children
            width = Math.Max(width, child.Token.Length)
        Next
        Dim text As New Text.StringBuilder
        For Each child As Node In Sorted(node)
            text.Append(vbCrLf & "  " & child.Token.PadRight(width + 2) & child.Help)
        Next
        If node.CanEnd Then text.Append(vbCrLf & "  <cr>")
        Return text.ToString() & vbCrLf
    End Function

End Class
End Namespace
