Namespace Logging
    ''' <summary>
    ''' Formats the simulated device clock as a log timestamp.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Friend Class TimestampFormatter
        Implements ILogPrefix

        Private _format As String
        ''' <summary>
        ''' Device whose clock is formatted.
        ''' </summary>
        ''' <remarks></remarks>
        Private _device As nsEngine.clsDocument

        Public Sub New(ByVal device As nsEngine.clsDocument)
            Me.New(device, DefaultFormat())
        End Sub

        Public Sub New(ByVal device As nsEngine.clsDocument, ByVal formatString As String)
            Me._device = device
            Me._format = formatString
        End Sub

        ''' <summary>
        ''' Sets the DateFormat
        ''' </summary>
        ''' <param name="formatString"></param>
        ''' <remarks></remarks>
        Public Sub SetFormat(ByVal formatString As String)
            ' Null or empty text is rejected here. The constructors take the format unchecked.
            If String.IsNullOrEmpty(formatString) Then Throw New ArgumentNullException("format")
            Me._format = formatString
        End Sub

        ''' <summary>
        ''' Resets the date format to the default.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ResetFormat()
            Me._format = DefaultFormat()
        End Sub

        ''' <summary>
        ''' Transform date into string
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Format() As String Implements ILogPrefix.Format
            Dim dateformat As String = "{0} {1}, {2} {3}:{4}:{5}"

            ' The clock fields are joined into text and parsed with the current culture. Whether
            ' parsing succeeds depends on that culture and on the field values.
            Dim dateString As String = [String].Format(dateformat, _
             Me._device.Clock.clock_month, Me._device.Clock.clock_day, _
             Me._device.Clock.clock_year, Me._device.Clock.clock_hour, _
             Me._device.Clock.clock_minute, Me._device.Clock.clock_second)

            Dim parsedTime As DateTime
            Dim dateStringFinal As String
            If (DateTime.TryParse(dateString, parsedTime)) Then
                ' This advances the set clock by the engine seconds since it was set. For example,
                ' set at Krang_Time 100 and read at 160 gives 60 seconds later.
                parsedTime = parsedTime.AddSeconds(nsEngine.[Global].Krang_Time - Me._device.Clock.krang_time_at_setting)
                ' Milliseconds come from the host clock, not the simulation. They appear only with
                ' PreciseFormat.
                parsedTime = parsedTime.AddMilliseconds(DateTime.Now.Millisecond)
                dateStringFinal = parsedTime.ToString(Me._format) + ": "
            Else
                ' If the device clock text does not parse, the host's current time is used
                ' instead.
                dateStringFinal = DateTime.Now.ToString(Me._format) & ": "
            End If

            Dim NTP_string As String

            ' Only an unset clock whose Ntp.Stratum equals 16 (unsynchronized) gets a leading "*".
            ' Every other case returns the timestamp unchanged.
            If (Not Me._device.Clock.clock_is_set) Then
                If Me._device.Ntp.Stratum = 16 Then
                    NTP_string = "*" & dateStringFinal
                Else
                    NTP_string = dateStringFinal
                End If
            Else
                NTP_string = dateStringFinal
            End If

            Return NTP_string
        End Function

        ''' <summary>
        ''' Default format.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Function DefaultFormat() As String
            ' The month abbreviation follows the current culture, and the day is not zero-padded.
            Return "MMM d HH:mm:ss"
        End Function

        ''' <summary>
        ''' Date format with milliseconds.
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Function PreciseFormat() As String
            Return "MMM d HH:mm:ss.fff"
        End Function
    End Class

    ''' <summary>
    ''' Formatter that produces no timestamp.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class EmptyTimestampFormatter
        Implements ILogPrefix

#Region " Constructors "
        Public Sub New()

        End Sub
#End Region

#Region " Methods "
        Public Function Format() As String Implements ILogPrefix.Format
            ' Always empty, so log lines get no timestamp or ": " separator.
            Return String.Empty
        End Function
#End Region
    End Class

End Namespace
