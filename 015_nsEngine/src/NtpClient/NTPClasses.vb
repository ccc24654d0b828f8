' Holds NTP settings and per-peer association data and renders them as command-style text.
' SystemState only carries values, while PeerAssociation turns its address, key, stratum and
' reference ID into a config line, a summary row and a multi-line detail block. Stratum 16 is the
' pivot: it changes the summary flag and selects a separate detail text. Every output line begins
' with the caller's indent and ends with a newline.
Imports nsEngine

Namespace NtpClient
''' <summary>
''' Carries system-wide NTP values as plain properties; this class has no logic that reads or checks
''' them.
''' </summary>
Friend Class SystemState
    Public Property IsPeerAuthRequested() As Boolean
    Public Property PeerRequestingKey() As Integer
    Public Property ServerAuthentication() As AuthenticationKey
    Public Property TimeText() As String
    Public Property Offset() As Integer
    Public Property PeerClockStratum() As Integer
    Public Property ReferenceId() As IIPAddress
End Class
Friend Class PeerAssociation

    ' Properties

    Public Property Address() As IIPAddress
    ''' <summary>
    ''' A new peer starts at 16, so until Stratum is set, BuildPeerDetails takes its stratum-16
    ''' branch and BuildPeerSummary never shows the "*" flag.
    ''' </summary>
    Public Property Stratum() As Integer = 16
    Public ReadOnly Property HasKey() As Boolean
        Get
            ' A key number of 0 means no key, and this decides whether the config line and the
            ' detail header mention a key.
            Return Key <> 0
        End Get
    End Property
    Public Property Key() As Integer
    Public Property ReferenceId() As IIPAddress = New IPv4Address("127.127.1.1")
    Public Property IsPreferred() As Boolean
    Public Property LastUpdateTime() As Integer

    ' Methods

    Public Function BuildServerConfig(Optional ByVal indent As String = "") As String
        Dim s As String = ""
        If Me.HasKey Then
            s = (s + indent + String.Format("ntp server {0} key {1}", Me.Address.ToString_Renamed, Me.Key) + ControlChars.NewLine)
        Else
            s = (s + indent + "ntp server " + Me.Address.ToString_Renamed + ControlChars.NewLine)
        End If
        Return s
    End Function

    Public Function BuildPeerSummary(Optional ByVal indent As String = "") As String
        Dim s As String = ""
        s = (s + indent)
        ' Flag choice: preferred with stratum 3 gives "*~", preferred with stratum 16 or higher
        ' gives "#~", and any non-preferred peer gives " ~" whatever its stratum.
        If (Me.IsPreferred AndAlso (Me.Stratum < &H10)) Then
            s = (s + "*~")
        ElseIf Me.IsPreferred Then
            s = (s + "#~")
        Else
            s = (s + " ~")
        End If
        ' Address, reference ID and stratum go to CommonString.FormatString with widths 16, 16 and
        ' 2 and alignments Left, Left and Right; the later columns are literal text.
        s = (s + CommonString.FormatString(Me.Address.ToString_Renamed, &H10, "Left", " "))
        s = (s + CommonString.FormatString(Me.ReferenceId.ToString_Renamed, &H10, "Left", " "))
        s = (s + CommonString.FormatString(CStr(Me.Stratum), 2, "Right", " ") + "    58    64  377     1.8   -0.37     0.3" + ControlChars.NewLine)
        Return s
    End Function

    Public Function BuildPeerDetails(Optional ByVal indent As String = "") As String
        Dim s As String = ""
        ' Any stratum other than 16, including values above 16, takes this branch; here only
        ' indent, address, key presence, stratum, ReferenceId and the cmds_show.build_show_clock
        ' text vary.
        If (Me.Stratum <> &H10) Then
            If Me.HasKey Then
                s = (s + ControlChars.NewLine + indent + Me.Address.ToString_Renamed + " configured, authenticated, our_master, sane, valid, stratum " & Me.Stratum & ControlChars.NewLine)
            Else
                s = (s + ControlChars.NewLine + indent + Me.Address.ToString_Renamed + " configured, our_master, sane, valid, stratum " & Me.Stratum & ControlChars.NewLine)
            End If
            s = (((s + indent + "ref ID " + Me.ReferenceId.ToString_Renamed + ", time BF6C06E0.55040FD5 (" + cmds_show.build_show_clock + ")" + ControlChars.NewLine) + indent + "our mode client, peer mode server, our poll intvl 64, peer poll intvl 64" + ControlChars.NewLine) + indent + "root delay 0.00 msec, root disp 0.03, reach 1, sync dist 15875.977" + ControlChars.NewLine)
            s = (((((s + indent + "delay 1.88 msec, offset -0.3598 msec, dispersion 15875.02" + ControlChars.NewLine) + indent + "precision 2**16, version 3" + ControlChars.NewLine) + indent + "org time BF6C06E1.0EE56FA3 (" + cmds_show.build_show_clock + ")" + ControlChars.NewLine) + indent + "rcv time BF6C06E1.0F3ABCA5 (" + cmds_show.build_show_clock + ")" + ControlChars.NewLine) + indent + "xmt time BF6C06E1.0EBC84F9 (" + cmds_show.build_show_clock + ")" + ControlChars.NewLine)
            s = ((s + indent + "filtdelay =     1.88    0.00    0.00    0.00    0.00    0.00    0.00    0.00" + ControlChars.NewLine) + indent + "filtoffset =   -0.36    0.00    0.00    0.00    0.00    0.00    0.00    0.00" + ControlChars.NewLine) + indent + "filterror =     0.02 16000.0 16000.0 16000.0 16000.0 16000.0 16000.0 16000.0" + ControlChars.NewLine
        Else
            s = (s + ControlChars.NewLine + indent + Me.Address.ToString_Renamed + " configured, insane, invalid, unsynced, stratum 16" + ControlChars.NewLine)
            s = (((((((s + indent + "ref ID 127.127.1.1, time 00000000.00000000 (00:00:00.000 UTC Mon Jan 1 1900)" + ControlChars.NewLine) + indent + "our mode client, peer mode unspec, our poll intvl 64, peer poll intvl 64" + ControlChars.NewLine) + indent + "root delay 0.00 msec, root disp 0.00, reach 0, sync dist 0.000" + ControlChars.NewLine) + indent + "delay 0.00 msec, offset 0.0000 msec, dispersion 16000.00" + ControlChars.NewLine) + indent + "precision 2**5, version 3" + ControlChars.NewLine) + indent + "org time 00000000.00000000 (00:00:00.000 UTC Mon Jan 1 1900)" + ControlChars.NewLine) + indent + "rcv time 00000000.00000000 (00:00:00.000 UTC Mon Jan 1 1900)" + ControlChars.NewLine)
            s = (((s + indent + "xmt time AF3BD13C.DA4D0FEE (00:03:08.852 UTC Mon Mar 1 1993)" + ControlChars.NewLine) + indent + "filtdelay =     0.00    0.00    0.00    0.00    0.00    0.00    0.00    0.00" + ControlChars.NewLine) + indent + "filtoffset =    0.00    0.00    0.00    0.00    0.00    0.00    0.00    0.00" + ControlChars.NewLine) + indent + "filterror =  16000.0 16000.0 16000.0 16000.0 16000.0 16000.0 16000.0 16000.0" + ControlChars.NewLine
        End If
        Return s
    End Function

End Class
End Namespace
