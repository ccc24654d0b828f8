Imports System.Windows

Namespace NetworkDesigner.CommandPattern
''' <remarks>Responsible to store Commands in queues
'''          To undo a command,set its status to Revert and push it to Redo Queue
'''          To redo a command,set its status to not Revert and push it to Undo Queue</remarks>
Public Class Invoker
    ''' <summary> Denotes a list of commands executed, in order of execution </summary>
    Private m_ListOfCommands As New ArrayList
    ''' <summary> Denotes the Index of the last command that was executed in a list of commands</summary>
    Private m_Index As Integer = -1
    ''' <summary>
    ''' This marker is stored in the command list. The commands between two markers undo and redo
    ''' together as one step.
    ''' </summary>
    Private Const m_Delimiter As String = "delimiter"
    Private m_AllowFurtherDelimiters As Boolean = True

    Public Sub AllowFurtherDelimiters()
        m_AllowFurtherDelimiters = True
    End Sub

    Public Sub DisallowFurtherDelimiters()
        m_AllowFurtherDelimiters = False
    End Sub

    ''' <summary>
    ''' Appends a marker and advances the index, unless DisallowFurtherDelimiters was called.
    ''' AllowFurtherDelimiters lets markers be added again.
    ''' </summary>
    Public Sub InsertCommandDelimiter()
        If (m_AllowFurtherDelimiters = True) Then
            m_ListOfCommands.RemoveRange(m_Index + 1, m_ListOfCommands.Count - m_Index - 1)
            m_ListOfCommands.Add(m_Delimiter)
            m_Index += 1
        End If
    End Sub

    ''' <summary>
    ''' The new command becomes the current position, one past the previous index.
    ''' </summary>
    Public Sub InsertCommand(ByVal _Command As Command)

        m_ListOfCommands.RemoveRange(m_Index + 1, m_ListOfCommands.Count - m_Index - 1)
        m_ListOfCommands.Add(_Command)
        m_Index += 1
    End Sub


    ''' <summary>
    ''' When the entry at the index is the marker, moves the index past it (backward when _Revert is
    ''' True) and returns True.
    ''' </summary>
    Private Function IsTheNextCommandADelimiter(Optional ByVal _Revert As Boolean = False) As Boolean
        Dim m_True As Boolean = True
        If (TypeOf (m_ListOfCommands(m_Index)) Is String) Then
            If (CType(m_ListOfCommands(m_Index), String) Is m_Delimiter) Then
                If _Revert = False Then
                    m_Index += 1
                ElseIf _Revert = m_True Then
                    m_Index -= 1
                End If
                Return True
            End If
        Else
            Return False
        End If
    End Function

    Public Sub Undo()

        ' An index of -1 means nothing remains to undo.
        If (m_Index >= 0) Then
            If (IsTheNextCommandADelimiter(_Revert:=True)) Then
                Do
                    CType(m_ListOfCommands(m_Index), Command).execute(_Revert:=True)
                    m_Index -= 1
                Loop Until IsTheNextCommandADelimiter(_Revert:=True)
            Else
                CType(m_ListOfCommands(m_Index), Command).execute(_Revert:=True)
                m_Index -= 1
            End If
        Else
            MessageBox.Show("No more actions to Undo")
        End If
    End Sub

    Public Sub Redo()
        ' Redo needs an entry after the index.
        If (m_Index + 1 < m_ListOfCommands.Count) Then
            m_Index += 1
            If (IsTheNextCommandADelimiter() = True) Then
                Do
                    CType(m_ListOfCommands(m_Index), Command).execute(_Revert:=False)
                    m_Index += 1
                Loop Until IsTheNextCommandADelimiter() = True
                ' The loop leaves the index one past the closing marker. Stepping back rests it on
                ' that marker, where Undo expects a group to end.
                m_Index -= 1
            Else
                CType(m_ListOfCommands(m_Index), Command).execute(_Revert:=False)
            End If
        Else
            MessageBox.Show("No more actions to Redo")
        End If
    End Sub

   
End Class
End Namespace
