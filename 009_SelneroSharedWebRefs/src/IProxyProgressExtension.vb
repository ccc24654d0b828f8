' Contract for progress-reporting proxies: a request identifier, expected response length, and
' progress callback.
Option Explicit On
Option Strict On

Public Interface IProxyProgressExtension
    Property RequestGuid() As String

    ReadOnly Property ResponseContentLength() As Long

    ReadOnly Property Callback() As ProgressDelegate
End Interface
