' Holds the delimiters, key codes and regular-expression pattern strings used to build messages
' for NetSim and to recognize its output. Parser joins every outgoing field with
' RCV_DOLLAR_DELIMITER. The key codes are the integers that ParseKeyCommand places after KEY. The
' patterns are strings only, so callers must build Regex objects from them.
Imports System
Imports System.Text.RegularExpressions

Namespace NetSim.Common
Public Class NSConstants

    ' Misc. Constants
    Public Const RCV_DOLLAR_DELIMITER As String = "/$/"
    Public Const RCV_SYS_IDENTIFIER As String = "SYS"
    Public Const RCV_TEXT_INPUT As String = "INPUT"
    Public Const DEFAULT_CONSOLE_PROMPT As String = "Netlab>"

    ' ASCII
    Public Shared ASCII_RETURN As Integer = 13
    Public Shared ASCII_SPACE As Integer = 32
    Public Shared ASCII_SUB As Integer = 26
    Public Shared ASCII_ETX As Integer = 3
    Public Shared ASCII_RS As Integer = 30
    Public Shared ASCII_UP As Integer = 16
    Public Shared ASCII_DOWN As Integer = 14
    Public Shared ASCII_BACKSPACE As Integer = 8
    Public Shared ASCII_TAB As Integer = 9
    Public Shared ASCII_QUESTIONMARK As Integer = 63
    Public Shared ASCII_Q As Integer = 81
    Public Shared ASCII_Y As Integer = 89
    Public Shared ASCII_Z As Integer = 90

    ' BASE_RECEIVE_PATTERN with our identifiers to capture the ACK value and any error messages (if any)
    Public Shared BaseACKPattern As String = "(\-?\d{1,3}/\$/[A-Z]+/\$/)"
    ''' <summary>
    ''' ESC, "[", one to three digits and one upper-case letter, so TelnetDELCmdLine ("ESC[2K")
    ''' matches it.
    ''' </summary>
    Public Shared TelnetRawPattern As String = "(" & ChrW(27) & "\[\d{1,3}[A-Z]{1})"
    Public Shared TelnetDELCmdLine As String = ChrW(27) & "[2K"
    Public Shared TelnetSCRLHistory As String = ChrW(27) & "[1A"


    ''' <summary>
    ''' Needs leading whitespace, then an optional name, dotted suffix, parenthesized mode and
    ''' colon, ending in # or &gt;, as in " R1(config)#".
    ''' </summary>
    Public Shared NormalPromptPattern As String = "(\s+[\w-]*(\.\w+)?(\([\w\-]+\))?\:?[#>]{1})"
    Public Shared MOREPromptPattern As String = "(\-+MORE\-+)"
    Public Shared QandAPromptPattern As String = "([\S\s]+[:\?]{1}([\S\s]+\[[\w]+\])?)"
    Public Shared ErrorPattern As String = "(%[\S\s]+)"
    Public Shared HostNamePattern As String = "(\s+\w+(\.\w+)?)"
    Public Shared TelnetEnabledPattern As String = "(NETSIMLOADTELNETMODE|NETSIMLOADWIWMODE)"
    ''' <summary>
    ''' Because the prefix group is non-capturing, the digits still appear in the whole match.
    ''' </summary>
    Public Shared TelnetDeviceChangedPattern As String = "(?:TELNETDEVICECONNECTED:)[\d]+"
    Public Shared NetSimExitPattern As String = "TERMINATING"
    Public Shared PasswordPromptPattern As String = "(Password\s*:{1,1})"

    Public Shared CommandListing_ArgsNoSpace_Pattern As String = "[\S]$"
    Public Shared CommandListing_ArgsWithSpace_Pattern As String = "[\s]$"

    ' BANNER REQUEST - Causes NetSim to generate a VB MsgBox to deactivate.
    Public Shared BannerRequest As String = "(banner)\s+(motd)|(login)\s+\S{1,1}"


End Class
End Namespace
