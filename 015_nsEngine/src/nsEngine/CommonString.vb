' String helpers for fixed-width display. FormatString truncates or pads a value to a set width.
' FormatTime splits a second count into hours, minutes and seconds, padding each through
' FormatString. RandomLong returns a random integer in an inclusive range, and
' InterfaceNameToShort abbreviates interface type names.
Namespace nsEngine
Module CommonString

    Public Function FormatString(ByVal unformattedString As String, ByVal Length As Integer, Optional ByVal justification As String = "Left", Optional ByVal characterToPad As String = " ") As String
        ' Only the first character of the pad string is used.
        characterToPad = Mid(characterToPad, 1, 1)

        If Len(unformattedString) > Length Then
            FormatString = Mid(unformattedString, 1, Length)
        Else
            Dim vLeft, vRight As Int16
            Dim vStuff As Int16

            ' The pad count must fit in a Short, so Length minus the text length cannot exceed
            ' 32767.
            vStuff = CShort(Length - Len(unformattedString))


            If LCase(justification) = "right" Then
                'Pad to the left
                FormatString = New String(characterToPad, vStuff) & unformattedString
            ElseIf LCase(justification) = "center" Then
                'Pad to the left
                vLeft = vStuff / 2
                'Pad the rest to the right
                vRight = vStuff - vLeft
                ' vLeft comes from vStuff / 2 converted to Int16, which rounds half to even: 5
                ' gives 2 left and 3 right, while 7 gives 4 left and 3 right.
                FormatString = New String(characterToPad, vLeft) & unformattedString & New String(characterToPad, vRight)

            Else
                'Pad to the right
                FormatString = unformattedString & New String(characterToPad, vStuff)
            End If
        End If
    End Function

    Public Function RandomLong(ByVal Upper As Integer, ByVal Lower As Integer) As Integer
        Randomize()
        ' Rnd returns a value in [0, 1), so with Upper 10 and Lower 1 the result spans 1 to 10
        ' inclusive.
        RandomLong = Int((Upper - Lower + 1) * Rnd() + Lower)
    End Function
    Public Function FormatTime(pSeconds As Integer) As String
        'The real reason for the Function is to create a method that will
        'calculate and automatically convert seconds to minutes.
        Dim vSeconds As Integer = pSeconds
        Dim vHours, vMinutes As Integer

        If vSeconds > 59 Then
            ' For 3725 seconds this gives 62 minutes and 5 seconds, then 1 hour and 2 minutes, so
            ' the result is "01:02:05".
            vMinutes = Fix(vSeconds / 60)
            vSeconds = vSeconds Mod 60
            If vMinutes > 59 Then
                vHours = Fix(vMinutes / 60)
                vMinutes = vMinutes Mod 60
            End If
        End If
        Return FormatString(CStr(vHours), 2, "Right", "0") & ":" & FormatString(CStr(vMinutes), 2, "Right", "0") & ":" & FormatString(CStr(vSeconds), 2, "Right", "0")
    End Function

    Public Function InterfaceNameToShort(pInterfaceName As String) As String
        ' FastEthernet must be replaced before Ethernet, or it would become "FastEt".
        pInterfaceName = Replace(pInterfaceName, "FastEthernet", "Fa")
        pInterfaceName = Replace(pInterfaceName, "Ethernet", "Et")
        pInterfaceName = Replace(pInterfaceName, "Serial", "Se")
        pInterfaceName = Replace(pInterfaceName, "Loopback", "Lo")
        pInterfaceName = Replace(pInterfaceName, "Tunnel", "Tu")
        pInterfaceName = Replace(pInterfaceName, "Multilink", "Mu")
        pInterfaceName = Replace(pInterfaceName, "Dialer", "Di")
        pInterfaceName = Replace(pInterfaceName, "Virtual-Template", "Vt")
        pInterfaceName = Replace(pInterfaceName, "Virtual-Access", "Vi")
        Return pInterfaceName
    End Function
End Module
End Namespace
