Namespace nsEngine
    ''' <summary>
    ''' Provides access members for ini files that stores INI data in a collection
    ''' </summary>
    Public Class memIni

        ''' <summary>
        ''' Each entry is the bracketed section header, SplitChar, then the trimmed source line,
        ''' e.g. "[net]•host=a". Lines read before any header have no section part and start with
        ''' SplitChar.
        ''' </summary>
        Private IniData As List(Of String)
        Private Selections As List(Of String)
        ''' <summary>
        ''' This character must not appear in section headers, because its first occurrence marks
        ''' where the header ends.
        ''' </summary>
        Private Const SplitChar As Char = "•"
        Private Const AssignChar As Char = "="
        Private Const SelectionStart As Char = "["
        Private Const SelectionEnd As Char = "]"
        Private Const IDX_ERROR As Integer = -1

        ''' <summary>
        ''' Erases a key/value pair within a selection
        ''' </summary>
        ''' <param name="selection">The section to delete key from</param>
        ''' <param name="key">The key name to delete</param>
        ''' <returns>True if key was deleted, false otherwise</returns>
        ''' <remarks>Returns false if key could not be deleted</remarks>
        Public Function EraseKey(ByVal selection As String, ByVal key As String) As Boolean
            Dim searchString As String = SelectionStart + selection + SelectionEnd
            Dim res As Boolean = False
            Dim newList As List(Of String) = New List(Of String)
            For Each item As String In IniData
                Dim splitIDX As Integer = item.IndexOf(SplitChar)
                Dim tSel As String = item.Substring(0, splitIDX)

                If tSel.Equals(searchString) Then
                    item = item.Remove(0, splitIDX + 1)

                    ' The key comparison is exact and untrimmed. Every line with that key in the
                    ' section is removed, and True means at least one was.
                    If Not item.Split(AssignChar)(0).Equals(key) Then
                        item = searchString + SplitChar + item
                        newList.Add(item)
                    Else
                        res = True
                    End If
                Else
                    newList.Add(item)
                End If
            Next

            IniData = newList
            newList = Nothing
            Return res
        End Function
        Public Function EraseSection(ByVal selection As String) As Boolean
            Dim searchString As String = SelectionStart + selection + SelectionEnd

            ' check if section not found
            If Not SelectionExists(selection) Then Return False

            Dim newList As List(Of String) = New List(Of String)
            For Each item As String In IniData
                ' The closing bracket keeps "[a]" from also removing "[ab]".
                If Not item.StartsWith(searchString) Then
                    newList.Add(item)
                End If
            Next

            IniData = newList
            Return True
        End Function
        ''' <summary>
        ''' Loads a inidata from file
        ''' </summary>
        ''' <param name="fileName">The filename of the inifile</param>
        Sub LoadFromFile(ByVal fileName As String)
            Try
                Dim r As New System.IO.StreamReader(fileName)
                LoadFromString(r.ReadToEnd)
                r.Close()
            Catch ex As Exception
                ' Any failure, including read errors, is raised as FileNotFoundException without
                ' the original exception.
                Throw New System.IO.FileNotFoundException
            End Try
        End Sub
        Sub LoadFromString(ByVal source As String)
            ' Splitting on LF and then trimming each line also removes the CR of CRLF files. Any
            ' earlier data is replaced.
            Dim lines() As String = source.Split(vbLf)
            Dim line As String = Nothing
            Dim selection As String = Nothing
            IniData = New List(Of String)
            For Each textLine As String In lines
                line = textLine.Trim()
                If line.Length > 0 Then
                    ' Header lines keep their brackets. Every other non-blank line, including
                    ' comment lines, is stored under the most recent header.
                    If line.StartsWith(SelectionStart) And line.EndsWith(SelectionEnd) Then
                        selection = line
                    Else
                        ' put the selection with each item to as a delimiter
                        ' for later parsing.
                        IniData.Add(selection + SplitChar + line)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Tests if a key exists in the specified selection
        ''' </summary>
        ''' <param name="selection">The selection (section) to test</param>
        ''' <param name="key">the key to test</param>
        Public Function KeyExists(ByVal selection As String, ByVal key As String) As Boolean
            Dim searchString As String = SelectionStart + selection + SelectionEnd
            Dim result As Boolean = False

            ' find selection
            For Each iniLine As String In IniData
                Dim splitIdx As Integer = iniLine.IndexOf(SplitChar)
                If splitIdx <> IDX_ERROR Then
                    Dim tSelection As String = iniLine.Substring(0, splitIdx)
                    iniLine = iniLine.Remove(0, splitIdx + 1)
                    If tSelection.Equals(searchString) Then
                        ' Trailing spaces before "=" are ignored, so "host =a" matches "host". The
                        ' comparison is case-sensitive.
                        If iniLine.Split(AssignChar)(0).TrimEnd.Equals(key) Then
                            result = True
                            Exit For
                        End If
                    End If
                End If
            Next

            Return result
        End Function

        Public Sub ReadSelections(ByVal selections As ObjectModel.Collection(Of String))
            For Each iniLine As String In IniData
                ' remove everything except first seletion
                Dim splitError As Integer = iniLine.IndexOf(SplitChar)
                If splitError > 0 Then
                    ' This strips the brackets. "[net]•host=a" has SplitChar at index 5, so
                    ' Substring(1, 3) gives "net". Each name is added once, in first-seen order,
                    ' to the caller's collection, which is not cleared.
                    Dim selection As String = iniLine.Substring(1, splitError - 2)
                    If Not selections.Contains(selection) Then
                        selections.Add(selection)
                    End If
                End If
            Next
        End Sub
        Public Sub ReadSectionValues(ByVal selection As String, ByVal values As ObjectModel.Collection(Of String))
            Dim searchString As String = SelectionStart + selection + SelectionEnd
            Dim splitIndex As Integer
            Dim LocalSelection As String
            For Each iniLine As String In IniData
                splitIndex = iniLine.IndexOf(SplitChar)
                If splitIndex <> IDX_ERROR Then ' error
                    LocalSelection = iniLine.Substring(0, splitIndex)
                    If LocalSelection.Equals(searchString) Then
                        iniLine = iniLine.Remove(0, splitIndex + 1)
                        ' This adds the text before the first AssignChar (the key part),
                        ' left-trimmed. A line without AssignChar is added whole.
                        values.Add(iniLine.Split(AssignChar)(0).TrimStart())
                    End If
                End If
            Next
        End Sub
        Public Function ReadString(ByVal selection As String, ByVal key As String) As String
            Return ReadString(selection, key, Nothing)
        End Function
        Public Function ReadString(ByVal selection As String, ByVal key As String, ByVal defaultValue As String) As String
            Dim searchString As String = SelectionStart + selection + SelectionEnd
            Dim result As String = Nothing

            For Each iniLine As String In IniData

                Dim splitIdx As Integer = iniLine.IndexOf(SplitChar)

                If splitIdx <> IDX_ERROR Then
                    Dim tSelection As String = iniLine.Substring(0, splitIdx)
                    iniLine = iniLine.Remove(0, splitIdx + 1)

                    ' Section and key are compared case-insensitively here, unlike in KeyExists,
                    ' EraseKey and WriteString. The first matching line wins.
                    If UCase(tSelection).Equals(UCase(searchString)) Then
                        If UCase(iniLine.Split(AssignChar)(0).Trim).Equals(UCase(key)) Then
                            ' Everything after the first AssignChar is returned, with leading
                            ' spaces removed.
                            result = iniLine.Split(New Char() {AssignChar}, 2)(1).TrimStart()
                            Exit For
                        End If
                    End If
                End If
            Next

            ' if nothing was found return the given default value
            If String.IsNullOrEmpty(result) Then
                Return defaultValue
            Else
                Return result
            End If

        End Function
        Public Function RenameKey(ByVal selection As String, ByVal oldKey As String, ByVal newKey As String) As Boolean
            Dim idx As Integer = 0
            Dim result As Boolean = False
            Dim searchString As String = SelectionStart + selection + SelectionEnd
            Dim item As String = Nothing
            ' test if section exists
            If Not SelectionExists(selection) Then Return result
            For Each item In IniData
                Dim tmpIdx As Integer = item.IndexOf(SplitChar)
                Dim tmpSel As String = item.Substring(0, tmpIdx)
                If tmpIdx <> -1 AndAlso tmpSel.Equals(searchString) Then
                    item = item.Remove(0, tmpIdx + 1)
                    If item.Split(AssignChar)(0).Trim.Equals(oldKey) Then
                        Exit For
                    End If
                End If ' sel and key test
                ' idx counts entries up to the match. With no match it equals IniData.Count, so
                ' the assignment below throws and the Catch returns False.
                idx = idx + 1
            Next

            Try
                result = True
                IniData.Item(idx) = searchString + SplitChar + newKey + If(item.IndexOf(AssignChar) <> -1, AssignChar & item.Split(New Char() {AssignChar}, 2)(1), String.Empty)

            Catch
                result = False
            End Try

            Return result
        End Function
        Public Function RenameSelection(ByVal oldName As String, ByVal newName As String) As Boolean

            Dim searchString As String = SelectionStart + oldName + SelectionEnd
            Dim newList As New List(Of String)

            ' test if section exists
            If Not SelectionExists(oldName) Then Return False

            For Each item As String In IniData
                Dim splitIdx As Integer = item.IndexOf(SplitChar)
                If splitIdx <> -1 AndAlso item.StartsWith(searchString) Then
                    ' Removing only up to splitIdx keeps SplitChar, so the new header joins
                    ' straight onto it.
                    item = item.Remove(0, splitIdx)
                    item = SelectionStart + newName + SelectionEnd + item
                End If

                newList.Add(item)
            Next

            IniData = newList
            Return True
        End Function
        ''' <summary>
        ''' Tests if a selection exists.
        ''' </summary>
        ''' <param name="selection">The selection to test</param>
        ''' <returns>True if seleciton found, false otherwise</returns>
        Public Function SelectionExists(ByVal selection As String) As Boolean
            Dim searchString As String = SelectionStart + selection + SelectionEnd
            Dim result As Boolean = False
            ' IniData stays Nothing until data is loaded or written.
            If IsNothing(IniData) Then Return False

            For Each selectionLINE As String In IniData
                ' The closing bracket stops "[a]" from matching "[ab]". Only sections with at
                ' least one line are stored, so a header with nothing under it is not found.
                If selectionLINE.StartsWith(searchString) Then
                    result = True
                    Exit For
                End If
            Next


            Return result
        End Function
        ''' <summary>
        ''' Saves inidata to file
        ''' </summary>
        ''' <param name="fileName">Filename to save iniData in</param>
        ''' <returns>True if successfull, False otherwise</returns>
        Public Function SaveToFile(ByVal fileName As String) As Boolean
            Dim k As Boolean = True
            Try
                Dim w As New System.IO.StreamWriter(fileName)
                ' The file is overwritten with the ToString output. Any exception gives False.
                w.Write(ToString)
                w.Close()
            Catch ex As Exception
                k = False
            End Try

            Return k
        End Function

        ''' <summary>
        ''' Gets a serialized ini stream that looks like a regular file
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim k As New Text.StringBuilder

            ' Selections is rebuilt on every call, so edits and reloads since the last call appear.
            Update()

            For Each section As String In Selections
                k.AppendLine(section)
            Next


            Return k.ToString
        End Function
        ''' <summary>
        ''' Updates and orders the Selections array used to export INI Data to files stream
        ''' </summary>
        Public Sub Update()
            Dim searchString As String = Nothing
            Dim idx As Integer = -1
            Dim preambleCount As Integer = 0
            Dim lineCounts As New Dictionary(Of String, Integer)

            Selections = New List(Of String)

            If Not IsNothing(IniData) Then
                For Each str As String In IniData
                    Dim splitIdx As Integer = str.IndexOf(SplitChar)
                    ' Entries with no section part (SplitChar at index 0) are written first,
                    ' before any header, in their original order.
                    If splitIdx = 0 Then
                        Selections.Insert(preambleCount, str.Remove(0, 1))
                        preambleCount += 1
                    ElseIf splitIdx > 0 Then
                        searchString = str.Substring(0, splitIdx)
                        If Not Selections.Contains(searchString) Then
                            Selections.Add(searchString)
                        End If
                        ' remove selection from item
                        str = str.Remove(0, splitIdx + 1)
                        ' find selection insertion index
                        idx = Selections.IndexOf(searchString)
                        If idx <> -1 Then
                            ' insert after the lines already placed for this section
                            Dim placed As Integer = 0
                            lineCounts.TryGetValue(searchString, placed)
                            Selections.Insert(idx + 1 + placed, str)
                            lineCounts(searchString) = placed + 1
                        End If
                    End If
                Next
            End If
        End Sub

        Public Function ValueExsits(ByVal selection As String, ByVal value As String) As Boolean

            Dim res As Boolean = False
            Dim searchString As String = SelectionStart + selection + SelectionEnd

            ' check if section exists
            If Not SelectionExists(selection) Then Return res

            For Each item As String In IniData
                Dim splitIDX As Integer = item.IndexOf(SplitChar)
                If splitIDX <> IDX_ERROR Then
                    Dim tSel As String = item.Substring(0, splitIDX)
                    item = item.Remove(0, splitIDX + 1)
                    If tSel.Equals(searchString) Then
                        ' This compares the text after the first AssignChar with only trailing
                        ' spaces removed, so the line "k = v" gives the value " v".
                        If item.IndexOf(AssignChar) <> -1 AndAlso item.Split(New Char() {AssignChar}, 2)(1).TrimEnd.Equals(value) Then
                            res = True
                            Exit For
                        End If
                    End If
                End If
            Next

            Return res
        End Function
        Public Sub WriteString(ByVal selection As String, ByVal key As String, ByVal value As String)
            Dim searchString As String = SelectionStart + selection + SelectionEnd
            Dim idx As Integer = 0
            If IsNothing(IniData) Then
                IniData = New List(Of String)
            End If

            For Each item As String In IniData
                Dim tmpIdx As String = item.IndexOf(SplitChar)
                If tmpIdx <> IDX_ERROR Then
                    Dim tmpSel As String = item.Substring(0, tmpIdx)
                    item = item.Remove(0, tmpIdx + 1)
                    If tmpSel.Equals(searchString) Then
                        ' Spaces around the key are ignored, but case must match, so "Host" and
                        ' "host" are different keys here.
                        If item.Split(AssignChar)(0).Trim.Equals(key) Then
                            Exit For
                        End If
                    End If
                End If
                ' This search works the same way as in RenameKey. With no matching key, idx ends
                ' at IniData.Count, the assignment throws and the Catch appends a new entry at the
                ' end. A matching key is overwritten in place.
                idx = idx + 1
            Next

            Try
                IniData.Item(idx) = searchString + SplitChar + key + AssignChar + value
            Catch
                IniData.Add(searchString + SplitChar + key + AssignChar + value)
            End Try
        End Sub

    End Class
End Namespace
