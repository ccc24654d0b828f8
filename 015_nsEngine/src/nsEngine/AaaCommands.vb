' Applies already parsed AAA commands to the simulated router state in temp_router.aaa, reading
' keyword tokens from curr.foundcmds, the list name from curr.cmds and user values from
' curr.cmds_with_case. Authentication entries sit in a fixed table of six slots numbered 1 to 6:
' an add reuses a matching slot or takes the first empty one, and a delete shifts later slots down
' and clears slot 6. Authorization entries and the TACACS user database are 1-based arrays grown
' or shrunk with ReDim Preserve so their upper bound tracks the count field. Stored_Method lets
' delete and authorization matching compare methods in the form the add code stores them. The user
' commands report through show_output and set show_output_exist.
Namespace nsEngine
Module AaaCommands
    ''' <summary>
    ''' Token 3 selects the mode. For login and enable, a slot with the same mode and list name is
    ''' overwritten in place; otherwise the first empty slot is used, and if none is free nothing
    ''' changes. Method 2 is written only when a second method is given, so an overwritten slot
    ''' keeps its old second method otherwise.
    ''' </summary>
    Public Sub Add_AAA_Authentication(ByRef curr As curr_type)
        Dim empty_record As Integer = 0
        Dim found_rec As Boolean
        Dim my_rec As Integer = 1
        Dim i As Short
        Select Case curr.foundcmds(3)
            Case "ppp"
                i = 1
                ' The list name is not compared here, so a new ppp command replaces the first ppp
                ' entry whatever its list. Because i is a Short that exits at 7, slot 7 is never
                ' indexed.
                While temp_router.aaa.authentication(i).auth_mode <> "ppp" And temp_router.aaa.authentication(i).auth_mode <> ""
                    i += 1
                    If i > 6 Then Exit Sub
                End While
                my_rec = i
' The search stops after slot 6, and the first slot whose mode is "ppp" or empty is picked by it.
ppp_end:
                temp_router.aaa.authentication(my_rec).auth_mode = "ppp"
                temp_router.aaa.authentication(my_rec).auth_list = curr.cmds(4)
                ' ppp stores tokens 5 and 6 as they are, with no skipping of "group": tokens
                ' "group","radius" give method 1 "group" and method 2 "radius".
                temp_router.aaa.authentication(my_rec).login_method(1) = curr.foundcmds(5)
                If curr.foundcmds(6) <> "" Then
                    temp_router.aaa.authentication(my_rec).login_method(2) = curr.foundcmds(6)
                End If
            Case "login"
                i = 1
                ' All six slots are scanned, so an empty slot seen before a later matching slot
                ' does not stop the match; empty_record only remembers the first empty slot.
                While i <= 6
                    If temp_router.aaa.authentication(i).auth_mode = "login" Then
                        If temp_router.aaa.authentication(i).auth_list = curr.cmds(4) Then
                            found_rec = True
                            my_rec = i
                            Exit While
                        End If
                    Else
                        If temp_router.aaa.authentication(i).auth_mode = "" Then
                            If empty_record = 0 Then empty_record = i
                        End If
                    End If
                    i += 1
                End While
                ' empty_record still 0 means the table is full and there is no match, so my_rec
                ' becomes 0 and the sub returns without writing.
                If Not found_rec Then my_rec = empty_record
                If my_rec = 0 Then Exit Sub
                temp_router.aaa.authentication(my_rec).auth_mode = "login"
                temp_router.aaa.authentication(my_rec).auth_list = curr.cmds(4)
                ' Tokens "group","tacacs+","local" store tacacs+ then local; tokens
                ' "local","group","radius" store local then radius, so "group" is never stored for
                ' login.
                If curr.foundcmds(5) = "group" Then
                    temp_router.aaa.authentication(my_rec).login_method(1) = curr.foundcmds(6)
                    If curr.foundcmds(7) <> "" Then
                        temp_router.aaa.authentication(my_rec).login_method(2) = curr.foundcmds(7)
                    End If
                Else
                    temp_router.aaa.authentication(my_rec).login_method(1) = curr.foundcmds(5)
                    If curr.foundcmds(6) <> "" Then
                        If curr.foundcmds(6) = "group" Then
                            temp_router.aaa.authentication(my_rec).login_method(2) = curr.foundcmds(7)
                        Else
                            temp_router.aaa.authentication(my_rec).login_method(2) = curr.foundcmds(6)
                        End If
                    End If
                End If
            ' Follows the same steps as login; only the mode string differs.
            Case "enable"
                i = 1
                While i <= 6
                    If temp_router.aaa.authentication(i).auth_mode = "enable" Then
                        If temp_router.aaa.authentication(i).auth_list = curr.cmds(4) Then
                            found_rec = True
                            my_rec = i
                            Exit While
                        End If
                    Else
                        If temp_router.aaa.authentication(i).auth_mode = "" Then
                            If empty_record = 0 Then empty_record = i
                        End If
                    End If
                    i += 1
                End While
                If Not found_rec Then my_rec = empty_record
                If my_rec = 0 Then Exit Sub
                temp_router.aaa.authentication(my_rec).auth_mode = "enable"
                temp_router.aaa.authentication(my_rec).auth_list = curr.cmds(4)
                If curr.foundcmds(5) = "group" Then
                    temp_router.aaa.authentication(my_rec).login_method(1) = curr.foundcmds(6)
                    If curr.foundcmds(7) <> "" Then
                        temp_router.aaa.authentication(my_rec).login_method(2) = curr.foundcmds(7)
                    End If
                Else
                    temp_router.aaa.authentication(my_rec).login_method(1) = curr.foundcmds(5)
                    If curr.foundcmds(6) <> "" Then
                        If curr.foundcmds(6) = "group" Then
                            temp_router.aaa.authentication(my_rec).login_method(2) = curr.foundcmds(7)
                        Else
                            temp_router.aaa.authentication(my_rec).login_method(2) = curr.foundcmds(6)
                        End If
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Removes one authentication entry whose mode, list and both methods equal the command's, with
    ''' methods compared through Stored_Method so they match the form written by
    ''' Add_AAA_Authentication.
    ''' </summary>
    Public Sub Delete_AAA_Authentication(ByRef curr As curr_type)
        Dim rec_to_del As Integer
        Dim found_rec As Boolean
        Dim i As Short
        Dim new_null_rec As aaa_authentication_type
        new_null_rec.Initialize()
        rec_to_del = 1
        i = 1
        While i <= 6
            ' An entry is deleted only when its mode, list name and both methods all equal those
            ' given by the command. The first slot that matches is the one taken.
            If temp_router.aaa.authentication(i).auth_mode = curr.foundcmds(3) Then
                If temp_router.aaa.authentication(i).auth_list = curr.cmds(4) Then
                    If temp_router.aaa.authentication(i).login_method(1) = Stored_Method(curr, 1) Then
                        If temp_router.aaa.authentication(i).login_method(2) = Stored_Method(curr, 2) Then
                            rec_to_del = i
                            found_rec = True
                            Exit While
                        End If
                    End If
                End If
            End If
            i += 1
        End While
        If found_rec Then
            ' Deleting slot 2 copies 3 to 2, 4 to 3, 5 to 4 and 6 to 5, then slot 6 is reset,
            ' keeping the remaining entries in order.
            For i = rec_to_del To 6 - 1
                temp_router.aaa.authentication(i) = temp_router.aaa.authentication(i + 1)
            Next
            temp_router.aaa.authentication(6) = new_null_rec
        End If
    End Sub

    ''' <summary>
    ''' For login tokens 5 to 7 "local","group","radius": n=1 returns "local"; for n=2, token 6 is
    ''' "group", so token 7 "radius" is returned. With token 5 "group", n=1 and n=2 return tokens 6
    ''' and 7.
    ''' </summary>
    Private Function Stored_Method(ByRef curr As curr_type, ByVal n As Integer) As String
        ' Gives method n as the add commands store it; only ppp keeps the "group" keyword.
        If curr.foundcmds(3) = "ppp" Then Return curr.foundcmds(4 + n)
        If curr.foundcmds(5) = "group" Then Return curr.foundcmds(5 + n)
        If n = 1 Then Return curr.foundcmds(5)
        If curr.foundcmds(6) = "group" Then Return curr.foundcmds(7)
        Return curr.foundcmds(6)
    End Function

    ''' <summary>
    ''' An entry is matched only on mode, list and both methods, so a command that differs in any
    ''' method appends a new entry rather than changing an existing one. The loop does not exit
    ''' early, so the last match wins.
    ''' </summary>
    Public Sub Add_AAA_Authorization(ByRef curr As curr_type)
        Dim found_rec As Boolean
        Dim my_rec As Short
        Dim new_auth As New aaa_authorization_type
        new_auth.Initialize()

        Dim i As Short
        ' With a count of 0 the loop body never runs and the command always appends.
        For i = 1 To temp_router.aaa.authorization_count
            If temp_router.aaa.authorization(i).auth_mode = curr.foundcmds(3) Then
                If temp_router.aaa.authorization(i).auth_list = curr.cmds(4) Then
                    If temp_router.aaa.authorization(i).auth_method(1) = Stored_Method(curr, 1) Then
                        If temp_router.aaa.authorization(i).auth_method(2) = Stored_Method(curr, 2) Then
                            'found a match, do not add any record just update the old one
                            found_rec = True
                            my_rec = i
                        End If
                    End If
                End If
            End If
        Next
        If Not found_rec Then
            ' The count is raised before ReDim Preserve so the new upper bound equals the count;
            ' Initialize then prepares the new element before its fields are written.
            temp_router.aaa.authorization_count += 1
            my_rec = temp_router.aaa.authorization_count
            ReDim Preserve temp_router.aaa.authorization(my_rec)
            temp_router.aaa.authorization(my_rec).Initialize()
        End If
        temp_router.aaa.authorization(my_rec).auth_mode = curr.foundcmds(3)
        temp_router.aaa.authorization(my_rec).auth_list = curr.cmds(4)
        If curr.foundcmds(5) = "group" Then
            temp_router.aaa.authorization(my_rec).auth_method(1) = curr.foundcmds(6)
            If curr.foundcmds(7) <> "" Then
                temp_router.aaa.authorization(my_rec).auth_method(2) = curr.foundcmds(7)
            End If
        Else
            temp_router.aaa.authorization(my_rec).auth_method(1) = curr.foundcmds(5)
            If curr.foundcmds(6) <> "" Then
                If curr.foundcmds(6) = "group" Then
                    temp_router.aaa.authorization(my_rec).auth_method(2) = curr.foundcmds(7)
                Else
                    temp_router.aaa.authorization(my_rec).auth_method(2) = curr.foundcmds(6)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks up the user by the case-kept name in token 3; a match updates the password and, when
    ''' token 7 is given, the enable password, and otherwise a new entry is appended. An existing
    ''' enable password is kept when token 7 is empty.
    ''' </summary>
    Public Sub Add_Tacacs_User(ByRef curr As curr_type)
        Dim found As Boolean
        Dim i, my_object As Short
        Dim username, password As String
        username = curr.cmds_with_case(3)
        password = curr.cmds_with_case(5)
        'find rec
        For i = 1 To temp_router.aaa.tacacs_db_count
            If temp_router.aaa.tacacs_db(i).user = username Then
                found = True
                GoTo found_rec
            End If
        Next
found_rec:
        If Not found Then
            temp_router.aaa.tacacs_db_count += 1
            ' The grown element is not initialized here; its fields are set just below.
            ReDim Preserve temp_router.aaa.tacacs_db(temp_router.aaa.tacacs_db_count)
            'new username object
            my_object = temp_router.aaa.tacacs_db_count
        Else
            ' GoTo leaves the loop before Next increments i, so i still holds the matching index.
            my_object = i
        End If

        temp_router.aaa.tacacs_db(my_object).user = username
        temp_router.aaa.tacacs_db(my_object).Password = password
        If curr.cmds(7) <> "" Then
            temp_router.aaa.tacacs_db(my_object).enable_password = curr.cmds_with_case(7)
        End If
        If found Then
            ' The message echoes the password back as entered, in its original case.
            temp_router.show_output = ControlChars.CrLf & "User " & username & " has been updated with the password " & password
        Else
            temp_router.show_output = ControlChars.CrLf & "User " & username & " has been added with the password " & password
        End If
        temp_router.show_output_exist = True
    End Sub

    ''' <summary>
    ''' A user is removed only when both name and password match. With count 3 and a match at 1,
    ''' entries 2 and 3 move to 1 and 2, the count becomes 2 and the array is trimmed to upper bound
    ''' 2.
    ''' </summary>
    Public Sub Delete_Tacacs_User(ByRef curr As curr_type)
        Dim found As Boolean
        Dim i, i_rec As Short
        Dim username, password As String
        username = curr.cmds_with_case(3)
        password = curr.cmds_with_case(5)
        For i = 1 To temp_router.aaa.tacacs_db_count
            If temp_router.aaa.tacacs_db(i).user = username And temp_router.aaa.tacacs_db(i).Password = password Then
                found = True
                i_rec = i
                GoTo found_rec
            End If
        Next
found_rec:
        If found Then
            For i = i_rec To temp_router.aaa.tacacs_db_count - 1
                temp_router.aaa.tacacs_db(i) = temp_router.aaa.tacacs_db(i + 1)
            Next
            temp_router.aaa.tacacs_db_count -= 1
            ReDim Preserve temp_router.aaa.tacacs_db(temp_router.aaa.tacacs_db_count)
            temp_router.show_output = ControlChars.CrLf & "User " & username & " deleted."
        Else
            temp_router.show_output = ControlChars.CrLf & "User not found."
        End If
        temp_router.show_output_exist = True
    End Sub

    ''' <summary>
    ''' Builds one block per user with a dashed line before each, a closing line and an end marker;
    ''' a count below 1 gives the empty message instead.
    ''' </summary>
    Public Sub List_Tacacs_Users()
        Dim i As Integer
        Dim listed_users As String = String.Empty
        If temp_router.aaa.tacacs_db_count < 1 Then
            temp_router.show_output = ControlChars.CrLf & "Database is empty"
            temp_router.show_output_exist = True
            Exit Sub
        End If
        For i = 1 To temp_router.aaa.tacacs_db_count
            listed_users &= ControlChars.CrLf & "-------------------------------------" & ControlChars.CrLf
            listed_users &= "username:  " & temp_router.aaa.tacacs_db(i).user & ControlChars.CrLf
            listed_users &= "password:  " & temp_router.aaa.tacacs_db(i).Password & ControlChars.CrLf
            listed_users &= "enable password: " & temp_router.aaa.tacacs_db(i).enable_password & ControlChars.CrLf
        Next
        listed_users &= "-------------------------------------" & ControlChars.CrLf
        listed_users &= "End of records." & ControlChars.CrLf
        temp_router.show_output = listed_users
        temp_router.show_output_exist = True
    End Sub

    ''' <summary>
    ''' The list name in token 3 is searched among all authorization entries whatever their mode. A
    ''' missing list only raises a warning: vty_authorization_list is still assigned in both cases,
    ''' and show_output is set only when the list is missing.
    ''' </summary>
    Public Sub Set_Vty_Authorization(ByRef curr As curr_type)
        Dim i As Short
        Dim found As Boolean
        For i = 1 To temp_router.aaa.authorization_count
            If temp_router.aaa.authorization(i).auth_list = curr.cmds(3) Then
                found = True
                GoTo found_rec
            End If
        Next
found_rec:
        If Not found Then
            temp_router.show_output = ControlChars.CrLf & "AAA: Warning authorization list " & Chr(34) & curr.cmds(3) & Chr(34) & " is not defined for EXEC"
            temp_router.show_output_exist = True
        End If
        temp_router.vty_authorization_list = curr.cmds(3)
    End Sub

End Module
End Namespace
