' Tracks the last bundled and last unbundled port indexes. Setting either index also stamps the
' current time as a string. The matching time property turns the seconds elapsed since then into
' text through PortChannelInterface.FormatDateTime.
Namespace nsEngine
Public Class PortChannelLastBundled

    Private mLastBundledTime As String
    Private mLastUnbundledTime As String
    Private mLastBundledPortIndex As Integer
    Private mLastUnbundledPortIndex As Integer


    Private Function FormatDateTime(ByVal numberOfSeconds As Long) As String

        ' Builds a new PortChannelInterface on each call only to use its formatter, so the output
        ' format matches that class's Age.
        Dim portChannel As New PortChannelInterface
        If portChannel IsNot Nothing Then
            FormatDateTime = portChannel.FormatDateTime(numberOfSeconds)
        Else
            FormatDateTime = ""
        End If

    End Function
    Public ReadOnly Property LastBundledTime As String
        Get
            ' An unset field is Nothing, which VB's = treats as equal to "", so no time is
            ' reported until the port index has been set.
            If mLastBundledTime = "" Then
                LastBundledTime = ""
            Else
                ' DateDiff converts the stored text back to a Date, relying on the same culture
                ' that produced it.
                Dim numberOfSeconds As Long = DateDiff("s", mLastBundledTime, Now)
                LastBundledTime = FormatDateTime(numberOfSeconds)
            End If
        End Get

    End Property
    Public ReadOnly Property LastUnbundledTime As String
        Get
            If mLastUnbundledTime = "" Then
                LastUnbundledTime = ""
            Else
                Dim numberOfSeconds As Long = DateDiff("s", mLastUnbundledTime, Now)
                LastUnbundledTime = FormatDateTime(numberOfSeconds)
            End If
        End Get

    End Property
    Public Property LastUnbundledPortIndex As Integer
        Get
            LastUnbundledPortIndex = mLastUnbundledPortIndex
        End Get
        Set(value As Integer)
            mLastUnbundledPortIndex = value
            mLastUnbundledTime = Now
        End Set
    End Property

    Public Property LastBundledPortIndex As Integer
        Get
            LastBundledPortIndex = mLastBundledPortIndex
        End Get
        Set(value As Integer)
            mLastBundledPortIndex = value
            mLastBundledTime = Now
        End Set
    End Property
End Class
End Namespace
