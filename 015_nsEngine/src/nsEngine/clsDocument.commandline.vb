Namespace nsEngine
Partial Public Class clsDocument

    ''' <summary>Lines shown before output stops at --MORE--.</summary>
    Private Const SCREEN_LINES As Integer = 24

    Private mLogger As Logging.TrapLogger
    ''' <summary>The last key handed to Parse_KeyStroke.</summary>
    Private curr_keyascii As Short
    ''' <summary>Set by Ctrl-Shift-6 while it waits for the X that suspends a telnet session.</summary>
    Private pause_telnet_ctrl_shift_6 As Boolean
    ''' <summary>The user logged in on this device (telnet, TACACS or local login).</summary>
    Friend current_user As String
    ''' <summary>The user name typed at a Username: prompt, while its password is asked.</summary>
    Private mLoginUser As String

    ''' <summary>
    ''' The device's syslog. Its lines go to the console like any other output, prefixed as the
    ''' device's service timestamps say (GetLogFormat).
    ''' </summary>
    Public ReadOnly Property Logger As Logging.ILogger Implements AccessLists.DeviceBase.Logger
        Get
            If mLogger Is Nothing Then mLogger = New Logging.TrapLogger(AddressOf output_text, Me)
            Return mLogger
        End Get
    End Property

    ''' <summary>The device clock set by "clock set" (SetDeviceClock).</summary>
    Friend ReadOnly Property Clock As clock_type
        Get
            Return Router.clock
        End Get
    End Property

    ''' <summary>The device's NTP settings, read for the log timestamps.</summary>
    Friend ReadOnly Property Ntp As NtpClient.NtpConfig
        Get
            Return Router.ntp
        End Get
    End Property

    ''' <summary>True while output waits at --MORE--.</summary>
    Public ReadOnly Property IsPausedText As Boolean
        Get
            Return Router.Paused_Text
        End Get
    End Property

    ''' <summary>
    ''' Writes text to the device console and hands it on to the navigator and telnet sessions.
    ''' Output longer than a screen stops at --MORE--; the rest waits in Paused_Storage for
    ''' continue_pause. Output while paused is queued behind it.
    ''' </summary>
    Public Sub output_text(ByVal text As String)
        If Router.Paused_Text Then
            Router.Paused_Storage = Router.Paused_Storage & text
            Exit Sub
        End If
        Dim lines() As String = Split(text, vbCrLf)
        If UBound(lines) >= SCREEN_LINES AndAlso Not Loading_config Then
            Dim screen As String = String.Join(vbCrLf, lines, 0, SCREEN_LINES)
            Router.Paused_Storage = text.Substring(screen.Length)
            Router.Paused_Text = True
            text = screen
        End If
        txtout.Text = txtout.Text & text
        txtout.ScrollToEnd()
        If Not Suppress_Navigator_Responses Then Update_Funky_Telnet(text, "OUTPUT", -1)
    End Sub

    ''' <summary>
    ''' A key at --MORE--: space shows the next screen, Enter the next line, any other key drops
    ''' the rest of the output.
    ''' </summary>
    Private Sub continue_pause(ByRef KeyAscii As Short)
        Dim rest As String = Router.Paused_Storage
        Router.Paused_Storage = ""
        Router.Paused_Text = False
        Select Case KeyAscii
            Case 32
                output_text(rest)
            Case 13
                Dim lineEnd As Integer = InStr(3, rest, vbCrLf)
                If lineEnd = 0 Then
                    output_text(rest)
                Else
                    output_text(Left(rest, lineEnd - 1))
                    Router.Paused_Storage = Mid(rest, lineEnd)
                    Router.Paused_Text = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Keys typed at a Username: or Password: prompt (Router.getpass). The text is not echoed;
    ''' Enter checks it: the enable password gives privileged mode, the console password or a
    ''' local user gives user mode (privileged for privilege 15). Three wrong answers end the try.
    ''' </summary>
    Private Sub password_handle(ByRef KeyAscii As Short)
        Dim ok As Boolean
        Dim typed As String = Temp_Pass_Text
        If KeyAscii = 8 Then
            If Len(typed) > 0 Then Temp_Pass_Text = Left(typed, Len(typed) - 1)
            Exit Sub
        ElseIf KeyAscii <> 13 Then
            Temp_Pass_Text = typed & Chr(KeyAscii)
            Exit Sub
        End If
        Temp_Pass_Text = ""
        If Router.getpass = GetPass_Username Or Router.getpass = GetPass_Enable_Username Then
            output_text(vbCrLf & "Username: " & typed)
            mLoginUser = typed
            Router.getpass = GetPass_Username_Password
            Router.curr_prompt = "Password:"
            txtin.Text = Router.curr_prompt
            Exit Sub
        End If
        output_text(vbCrLf & Router.curr_prompt)
        Dim nextMode As Short = UserMode
        Select Case Router.getpass
            Case GetPass_Enable
                ok = (typed = Router.enable_password)
                nextMode = PrivMode
            Case GetPass_Username_Password
                For i As Integer = 0 To Router.user_database_count
                    If Router.user_database(i).userName = mLoginUser AndAlso Router.user_database(i).Password = typed Then
                        ok = True
                        current_user = mLoginUser
                        If Router.user_database(i).privilege_level = "15" Then nextMode = PrivMode
                    End If
                Next
            Case Else
                If Router.Function = "Enable-Password" Then
                    ok = (typed = Router.enable_password)
                Else
                    ok = (typed = Router.console_password)
                End If
        End Select
        If ok Then
            Router.password_attempts = 0
            Router.getpass = GetPass_None
            Router.Function = ""
            Router.mode = nextMode
            Router.curr_prompt = prompts(nextMode)
        ElseIf Router.getpass = GetPass_Username_Password Then
            output_text(vbCrLf & "% Login invalid" & vbCrLf)
            Router.getpass = GetPass_Username
            Router.curr_prompt = "Username:"
        Else
            Router.password_attempts += 1S
            If Router.password_attempts >= 3 Then
                Router.password_attempts = 0
                Router.getpass = GetPass_None
                Router.curr_prompt = prompts(Router.mode)
                output_text(vbCrLf & If(Router.mode = UserMode, "% Bad secrets", "% Bad passwords") & vbCrLf)
            End If
        End If
        txtin.Text = If(Router.getpass = GetPass_None, Router.hostname & Router.curr_prompt, Router.curr_prompt)
    End Sub

    ''' <summary>
    ''' On Enter while a banner is typed (Function "BANNER"): bannerText holds the lines typed since
    ''' the banner command. When the delimiter that opened it (the first character after
    ''' "banner motd") comes, the text before it, with any text typed after the opening delimiter
    ''' on the command line, becomes the banner.
    ''' </summary>
    Private Sub Do_Banner(ByRef bannerText As String)
        Dim opening As String = Mid(curr.whole_line, InStr(curr.whole_line, curr.cmds_with_case(3)))
        Dim closing As Integer = InStr(bannerText, Left(opening, 1))
        If closing = 0 Then
            bannerText = bannerText & vbCrLf
            Exit Sub
        End If
        Dim text As String = Left(bannerText, closing - 1)
        If Len(opening) > 1 Then text = Mid(opening, 2) & vbCrLf & text
        execute_cmd.Set_Banner(Router, curr.foundcmds(2), text)
        Router.Function = ""
        bannerText = ""
        Temp_Pass_Text = ""
    End Sub

End Class
End Namespace
