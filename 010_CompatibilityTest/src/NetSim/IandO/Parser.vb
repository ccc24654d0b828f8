Imports CompatibilityTest.NetSim.Common

Namespace NetSim.IandO
''' <summary>
''' A shared Parser class used to reference anywhere in the application.
''' </summary>
Public Class Parser

#Region " Constructor "
#End Region

#Region " Public Methods "


    Public Shared Function ParseIncomingData(ByVal newData As String) As String

        ' Strips NUL characters from both ends only; embedded NULs stay. A Nothing argument
        ' throws.
        Return newData.Trim(ChrW(0))

    End Function

    Public Shared Function ParseKeyCommand(ByVal asciiInteger As Integer, ByVal deviceID As Integer) As String
        ' Example: asciiInteger 13, deviceID 2 gives "NAVIGATOR/$/2/$/KEY/$/13".
        Return String.Format("NAVIGATOR{1}{0}{1}KEY{1}{2}", deviceID, NSConstants.RCV_DOLLAR_DELIMITER, asciiInteger)
    End Function


    ''' <summary>
    ''' Used to format commands to NetSim 
    ''' </summary>
    ''' <param name="command">The command to send.</param>
    ''' <param name="deviceID">The target device.</param>
    ''' <param name="commandType">Whether the command is a system command or text input.</param>
    ''' <param name="argument">Optional arguments, joined with the delimiter.</param>
    ''' <returns>The formatted command string.</returns>
    Public Shared Function ParseCommand(ByVal command As String, ByVal deviceID As Integer, _
                                        ByVal commandType As NSTypes.NetSimCommandType, ParamArray argument() As String) As String

        ' KeyString matches no Case below, so this field stays empty in the output.
        Dim commandString As String = ""
        Dim arguments As String = String.Empty

        ' Get our descriptor as a String based on the enum we are passed in.
        Select Case commandType
            Case NSTypes.NetSimCommandType.CommandString
                commandString = NSConstants.RCV_SYS_IDENTIFIER
            Case NSTypes.NetSimCommandType.TextInput
                commandString = NSConstants.RCV_TEXT_INPUT
        End Select

        ' Check for any arguments passed to us
        If (Not argument Is Nothing AndAlso (argument.Length > 0)) Then

            ' ToString is called on each element, so every element must be non-Nothing.
            For i As Integer = 0 To argument.Length - 1

                ' From the second index on, we add the "New" RCV dollar delimiter
                If (i > 0) Then
                    arguments &= NSConstants.RCV_DOLLAR_DELIMITER & argument(i).ToString
                Else
                    arguments &= argument(i).ToString
                End If

            Next

        End If
        ' Example: "show", device 1, CommandString, args "a","b" gives
        ' "NAVIGATOR/$/1/$/SYS/$/show/$/a/$/b". With no arguments the result ends in "/$/".
        Return String.Format("NAVIGATOR{1}{0}{1}{2}{1}{3}{1}{4}", deviceID, NSConstants.RCV_DOLLAR_DELIMITER, commandString, command, arguments.ToString)

    End Function

#End Region

End Class
End Namespace
