Namespace Logging
    Partial Friend Class TrapLogger
        ''' <summary>
        ''' Keeps the message, with the log prefix, in the recent log without writing it out.
        ''' </summary>
        Public Sub AddToLogBuffer(ByVal message As String) Implements ILogger.AddToLogBuffer
            Do While m_LogBuffer.Count > LogBufferCapacity
                m_LogBuffer.Dequeue()
            Loop
            m_LogBuffer.Enqueue(m_Provider.GetLogFormat().Format() & message)
        End Sub
    End Class
End Namespace
