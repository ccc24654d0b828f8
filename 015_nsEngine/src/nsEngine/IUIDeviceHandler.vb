Namespace nsEngine
    ''' <summary>
    ''' The user interface that hosts the device consoles: the engine asks it to add a console for
    ''' each device it loads and takes that console's input and output boxes.
    ''' </summary>
    Public Interface IUIDeviceHandler
        Sub AddConsole(ByVal pDeviceIndex As Integer, ByVal pDeviceName As String)
        Function GetTextIn(ByVal pDeviceIndex As Integer) As ThreadSafeTextbox
        Function GetTextOut(ByVal pDeviceIndex As Integer) As ThreadSafeTextbox
    End Interface
End Namespace
