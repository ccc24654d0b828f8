' Models one traffic class that matches packets either by protocol or by DSCP value, along with
' its rate figures: packets per second, and the average and variance of bytes per packet. The
' Protocol and Dscp setters record which criterion is active. MatchCriteria, IsMatchCriteriaSet,
' ToString, Show and ShowRun all read that choice, so only the most recently set non-empty
' criterion is reported. BytesPerSecond is derived from the packet rate and average size whenever
' its stored value is zero. Equality compares the derived byte rate, both rates, the active
' criterion value and the size statistics.
Option Strict On
Option Explicit On

Imports System

Namespace nsEngine
Friend Class TrafficClass
    Implements IEquatable(Of TrafficClass)

    Private Const LOCK_PACKET_SIZE As Boolean = False
    Private Const PACKET_SIZE As Double = 1500

    ''' <summary>
    ''' Holds "protocol", "dscp" or empty and is written only by the Protocol and Dscp setters; it
    ''' decides which stored value MatchCriteria returns.
    ''' </summary>
    Private m_MatchCriteriaType As String
    Private m_Protocol As String  ' protocol
    Private m_Dscp As String 'dscp

    Private ReadOnly Property MatchCriteriaType() As String
        Get
            MatchCriteriaType = m_MatchCriteriaType
        End Get
    End Property

    Public ReadOnly Property MatchCriteria() As String
        Get

            ' Any other type, including a never-set one, yields the sentinel "NONE" that
            ' IsMatchCriteriaSet tests for.
            If MatchCriteriaType = "protocol" Then
                MatchCriteria = m_Protocol
            ElseIf MatchCriteriaType = "dscp" Then
                MatchCriteria = m_Dscp
            Else
                MatchCriteria = "NONE"
            End If

        End Get
    End Property

    Public ReadOnly Property IsMatchCriteriaSet() As Boolean
        Get
            ' A criterion whose value is literally "NONE" is therefore treated as unset too.
            If MatchCriteria = "NONE" Then
                IsMatchCriteriaSet = False
            Else
                IsMatchCriteriaSet = True
            End If
        End Get
    End Property

    ''' <summary>
    ''' An empty value clears the active type even when the other criterion was set earlier: Dscp =
    ''' "ef" followed by Protocol = "" leaves MatchCriteria as "NONE" while m_Dscp still holds "ef".
    ''' </summary>
    Public WriteOnly Property Protocol() As String
        Set(ByVal value As String)
            m_Protocol = value
            If value = "" Then
                m_MatchCriteriaType = ""
            Else
                m_MatchCriteriaType = "protocol"
            End If
        End Set
    End Property

    Public WriteOnly Property Dscp() As String
        Set(ByVal value As String)
            m_Dscp = value
            If value = "" Then
                m_MatchCriteriaType = ""
            Else
                m_MatchCriteriaType = "dscp"
            End If
        End Set
    End Property

    Private m_PacketsPerSecond As Double
    Public Property PacketsPerSecond() As Double
        Get
            PacketsPerSecond = m_PacketsPerSecond
        End Get
        Set(ByVal value As Double)
            m_PacketsPerSecond = value
        End Set
    End Property

    Private m_BytesPerSecond As Double
    Public ReadOnly Property BytesPerSecond() As Double
        Get
            ' A stored zero means the rate is derived; for example, 100 packets per second at 1500
            ' average bytes gives 150000 bytes per second.
            If m_BytesPerSecond = 0 Then
                BytesPerSecond = PacketsPerSecond * AverageBytesPerPacket
            Else
                BytesPerSecond = m_BytesPerSecond
            End If
        End Get
    End Property

    Private m_AverageBytesPerPacket As Double
    Public Property AverageBytesPerPacket() As Double
        Get
            AverageBytesPerPacket = m_AverageBytesPerPacket
        End Get
        Set(ByVal value As Double)
            ' Negative values are ignored and the previous value is kept; the variance setter
            ' below follows the same rule.
            If value >= 0 Then
                m_AverageBytesPerPacket = value
            End If
        End Set
    End Property

    Private m_VarianceBytesPerPacket As Double
    Public Property VarianceBytesPerPacket() As Double
        Get
            VarianceBytesPerPacket = m_VarianceBytesPerPacket
        End Get
        Set(ByVal value As Double)
            If value >= 0 Then
                m_VarianceBytesPerPacket = value
            End If
        End Set
    End Property

    Public ReadOnly Property IsTrafficClassSet() As Boolean
        Get

            ' Needs a criterion plus nonzero packet and byte rates; because BytesPerSecond is
            ' derived, a zero average packet size also leaves the class unset.
            If IsMatchCriteriaSet And (PacketsPerSecond <> 0) And (BytesPerSecond <> 0) Then
                IsTrafficClassSet = True
            Else
                IsTrafficClassSet = False
            End If

        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Produces a match line such as "match dscp ef", or an empty string when no criterion type
        ' is active.
        If MatchCriteriaType = "protocol" Then
            ToString = "match protocol " & MatchCriteria
        ElseIf MatchCriteriaType = "dscp" Then
            ToString = "match dscp " & MatchCriteria
        Else
            ToString = ""
        End If
    End Function

    ' Equality
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If (obj Is Nothing) Then
            Return False
        End If

        Dim rhs As TrafficClass = TryCast(obj, TrafficClass)
        If rhs Is Nothing Then
            Return False
        End If

        Return Equals(rhs)
    End Function
    Public Overloads Function Equals(ByVal rhs As TrafficClass) As Boolean _
                        Implements IEquatable(Of TrafficClass).Equals
        ' MatchCriteria is compared as text without its type, so a protocol class and a dscp class
        ' holding the same string and the same figures compare equal.
        If BytesPerSecond <> rhs.BytesPerSecond Then
            Equals = False
        ElseIf PacketsPerSecond <> rhs.PacketsPerSecond Then
            Equals = False
        ElseIf MatchCriteria <> rhs.MatchCriteria Then
            Equals = False
        ElseIf AverageBytesPerPacket <> rhs.AverageBytesPerPacket Then
            Equals = False
        ElseIf VarianceBytesPerPacket <> rhs.VarianceBytesPerPacket Then
            Equals = False
        Else
            Equals = True
        End If
    End Function

    Public Function Show(Optional ByVal indention As String = "") As String
        ' An indent containing anything other than spaces is dropped, so only all-space indents
        ' are applied.
        If Replace(indention, " ", "") <> "" Then
            indention = ""
        End If
        ' The listing starts with a blank line, and figures equal to zero are left out.
        If (IsMatchCriteriaSet = True) Then
            Show = vbNewLine & indention & "Traffic-Class: " & ToString() & vbNewLine
            If (PacketsPerSecond <> 0) Then
                Show &= indention & "  " & CStr(PacketsPerSecond) & " packets per second" & vbNewLine
            End If
            If (AverageBytesPerPacket <> 0) Then
                Show &= indention & "  " & CStr(AverageBytesPerPacket) & " bytes per packet" & vbNewLine
            End If
            If (VarianceBytesPerPacket <> 0) Then
                Show &= indention & "  " & CStr(VarianceBytesPerPacket) & " variance bytes per packet" & vbNewLine
            End If
        Else
            Show = ""
        End If
    End Function

    Public Function ShowRun() As String
        ShowRun = String.Empty

        If (IsMatchCriteriaSet = True) Then
            ' Same content as Show but in configuration form with CRLF endings and no leading
            ' blank line; empty when no criterion is set.
            ShowRun = " class " & Me.ToString() & vbCrLf
            If (PacketsPerSecond <> 0) Then
                ShowRun &= " packets " & CStr(PacketsPerSecond) & vbCrLf
            End If
            If (AverageBytesPerPacket <> 0) Then
                ShowRun &= " bytes " & CStr(AverageBytesPerPacket) & vbCrLf
            End If
            If (VarianceBytesPerPacket <> 0) Then
                ShowRun &= " variance " & CStr(VarianceBytesPerPacket) & vbCrLf
            End If
        End If
    End Function


End Class
End Namespace
