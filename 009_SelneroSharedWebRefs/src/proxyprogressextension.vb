' A SOAP client extension that reports upload and download progress for a call. ChainStream gives
' the serializer an in-memory buffer in place of the network stream. After serialization, the
' buffered request is copied to the wire in 8192-byte chunks. Before deserialization, the response
' is copied from the wire into the buffer, which is then rewound for the deserializer. During each
' copy, a proxy implementing IProxyProgressExtension supplies a GUID, a callback and a total size,
' and the callback receives ProgressEventArgs throttled by percent and time. The attribute
' attaches the extension to a web method.
Imports System.Web.Services.Protocols

Public Class ProgressEventArgs
    Inherits EventArgs

    Private _processedSize As Integer
    Private _totalSize As Long
    Private _guid As String
    Private _state As ProgressState


    ''' <summary>
    ''' Snapshot of one progress report: bytes copied so far, the expected total (which may be -1
    ''' when unknown), the proxy's request GUID and whether the extension was sending or retrieving.
    ''' </summary>
    Sub New(ByVal processedSize As Integer, ByVal totalSize As Long, ByVal guid As String, ByVal status As ProgressState)
        Me._processedSize = processedSize
        Me._totalSize = totalSize
        Me._guid = guid
        Me._state = status
    End Sub
Public Property ProcessedSize as Integer
Get
Return _processedSize
End Get
Set (Value as Integer)
_processedSize = Value
End Set
End Property

Public Property TotalSize as Long
Get
Return _totalSize
End Get
Set (Value as Long)
_totalSize = Value
End Set
End Property

Public Property Guid as String
Get
Return _guid
End Get
Set (Value as String)
_guid = Value
End Set
End Property
Public Property State as ProgressState
Get
Return _state
End Get
Set (Value as ProgressState)
_state = Value
End Set
End Property

End Class

Public Class ProgressExtension
    Inherits SoapExtension
    Const CHUNK_SIZE As Integer = 8192
    ''' <summary>
    ''' Set as the total when getContentLength runs at a stage other than AfterSerialize or
    ''' BeforeDeserialize.
    ''' </summary>
    Public Const TOTAL_SIZE_UNKNOWN As Integer = -1

    ''' <summary>
    ''' The real transport stream handed to ChainStream; only the copy routines touch it.
    ''' </summary>
    Private _wireStream As IO.Stream
    ''' <summary>
    ''' Buffer the serializer writes the request into and the deserializer reads the response from.
    ''' </summary>
    Private _applicationStream As IO.Stream
    Private _totalSize As Long
    Private _requestGuid As String
    Private _state As ProgressState
    Private _progressCallback As ProgressDelegate
    Private _lastPercentReported As Integer = 0
    ''' <summary>
    ''' Environment.TickCount value from the last report, used to space reports more than 1000 ms
    ''' apart.
    ''' </summary>
    Private _previousProgressTime As Integer = 0


    Public Overrides Function GetInitializer(ByVal serviceType As System.Type) As Object
        Return Nothing
    End Function

    Public Overrides Function GetInitializer(ByVal methodInfo As System.Web.Services.Protocols.LogicalMethodInfo, ByVal attribute As System.Web.Services.Protocols.SoapExtensionAttribute) As Object
        Return Nothing
    End Function

    Public Overrides Sub Initialize(ByVal initializer As Object)
    End Sub

    ''' <summary>
    ''' The returned MemoryStream is what the rest of the SOAP pipeline sees, so every byte passes
    ''' through copyStream and can be counted.
    ''' </summary>
    Public Overrides Function ChainStream(ByVal stream As System.IO.Stream) As System.IO.Stream
        _wireStream = stream
        _applicationStream = New IO.MemoryStream()
        Return _applicationStream
    End Function

    Public Overrides Sub ProcessMessage(ByVal message As System.Web.Services.Protocols.SoapMessage)
        Select Case message.Stage
            Case SoapMessageStage.BeforeSerialize
            Case SoapMessageStage.AfterSerialize
                writeToWire(message)
            Case SoapMessageStage.BeforeDeserialize
                readFromWire(message)
            Case SoapMessageStage.AfterDeserialize
            Case Else
                Trace.Assert(False, "Unknown stage reported in ProgressExtension::ProcessMessage()")
        End Select
    End Sub

    Private Sub readFromWire(ByVal message As System.Web.Services.Protocols.SoapMessage)
        Dim clientMessage As SoapClientMessage = CType(message, SoapClientMessage)
        _state = ProgressState.Retrieving
        initNotification(clientMessage)
        Try
            copyStream(_wireStream, _applicationStream)
        Finally
            ' Rewinding in Finally leaves the buffer readable from the start even if the copy
            ' throws partway.
            _applicationStream.Position = 0
        End Try
    End Sub

    Private Sub writeToWire(ByVal message As System.Web.Services.Protocols.SoapMessage)
        Dim clientMessage As SoapClientMessage = CType(message, SoapClientMessage)
        _state = ProgressState.Sending
        initNotification(clientMessage)
        ' The serializer leaves the position at the end of the buffer, so without this rewind
        ' nothing would be copied to the wire.
        _applicationStream.Position = 0
        copyStream(_applicationStream, _wireStream)
    End Sub

    Private Sub copyStream(ByVal fromStream As IO.Stream, ByVal toStream As IO.Stream)
        Dim totalSizeRead As Integer = 0
        Dim buffer(CHUNK_SIZE - 1) As Byte
        While (True)
            Dim currentRead As Integer = fromStream.Read(buffer, 0, CHUNK_SIZE)
            ' Read returns 0 only at end of stream, so this is the sole exit from the loop.
            If currentRead = 0 Then
                Return

            End If
            toStream.Write(buffer, 0, currentRead)
            totalSizeRead = totalSizeRead + currentRead
            reportProgress(totalSizeRead)
        End While
    End Sub

    Private Sub initNotification(ByVal clientMessage As SoapClientMessage)
        ' For a client that does not implement the interface, no callback is stored and
        ' reportProgress does nothing.
        If TypeOf (clientMessage.Client) Is IProxyProgressExtension Then
            Dim proxy As IProxyProgressExtension = CType(clientMessage.Client, IProxyProgressExtension)
            _requestGuid = proxy.RequestGuid

            getContentLength(clientMessage, proxy)

            _progressCallback = proxy.Callback
        End If
    End Sub

    Private Sub getContentLength(ByVal clientMessage As SoapClientMessage, ByVal proxy As IProxyProgressExtension)
        Select Case clientMessage.Stage
            Case SoapMessageStage.BeforeDeserialize
                _totalSize = proxy.ResponseContentLength
            Case SoapMessageStage.AfterSerialize
                ' At this stage the whole request has been serialized, so the length is the full
                ' request size.
                _totalSize = clientMessage.Stream.Length
            Case Else
                _totalSize = TOTAL_SIZE_UNKNOWN
        End Select
    End Sub

    Private Sub reportProgress(ByVal processedSize As Integer)
        If _progressCallback IsNot Nothing Then
            If shouldReportProgress(processedSize) Then
                Dim args As New ProgressEventArgs(processedSize, _totalSize, _requestGuid, _state)
                _progressCallback.Invoke(Me, args)
            End If
        End If
    End Sub

    Private Function shouldReportProgress(ByVal currentRead As Integer) As Boolean
        Const TICKS_PER_SECOND As Integer = 1000
        ' For example, 4096 of 16384 bytes gives 25.0 percent. With a total of 0 the result is
        ' infinite or NaN, and with -1 it is negative.
        Dim percentComplete As Double = Convert.ToDouble(currentRead) / Convert.ToDouble(_totalSize) * 100
        Dim currentPercent As Integer = 0

        Try
            ' Infinity or NaN makes Convert.ToInt32 throw OverflowException; that is swallowed,
            ' leaving 0, which blocks the time-based report below.
            currentPercent = Convert.ToInt32(percentComplete)
        Catch ex As OverflowException
        Catch ex As Exception
        End Try

        ' Rounding can reach 100 early, for example 16330 of 16384 is 99.67. Clamping to 99 keeps
        ' 100 for the true end.
        If percentComplete < 100 AndAlso currentPercent >= 100 Then
            currentPercent = 99
        End If

        Dim currentTime As Integer = Environment.TickCount

        ' Masking to 32 bits keeps elapsed time right when TickCount wraps. For example, previous
        ' 2147483000 and current -2147483000 differ by -4294966000, which masks to 1296 ms.
        If currentPercent > 0 AndAlso currentPercent <> _lastPercentReported AndAlso _
          ((CLng(currentTime) - CLng(_previousProgressTime)) And &HFFFFFFFFL) > TICKS_PER_SECOND Then

            _lastPercentReported = currentPercent
            _previousProgressTime = Environment.TickCount

            Return True
        Else
            ' A chunk that brings the count exactly to the total is always reported, even inside
            ' the one-second window.
            Return (currentRead = _totalSize)
        End If
    End Function

End Class


''' <summary>
''' Applied to a proxy method to attach ProgressExtension to its SOAP calls; Priority orders it
''' among other extensions.
''' </summary>
<AttributeUsage(AttributeTargets.Method)> _
    Public Class ProgressExtensionAttribute
    Inherits SoapExtensionAttribute

    Private _priority As Integer = 0

    Public Overrides ReadOnly Property ExtensionType() As System.Type
        Get
            Return GetType(ProgressExtension)
        End Get
    End Property

    Public Overrides Property Priority() As Integer
        Get
            Return _priority
        End Get
        Set(ByVal value As Integer)
            _priority = value
        End Set
    End Property
End Class
