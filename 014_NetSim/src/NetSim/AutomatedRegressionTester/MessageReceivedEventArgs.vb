Namespace NetSim.AutomatedRegressionTester
''' <summary>
''' Event Args for when a device receives a message over UDP.
''' </summary>
Public Class MessageReceivedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The ID of the device that received the message.
    ''' </summary>
    Property DeviceID As Integer

    ''' <summary>
    ''' The message.
    ''' </summary>
    Property Message As String
End Class
End Namespace
