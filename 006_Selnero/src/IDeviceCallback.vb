''' <summary>
''' Implementers are told that a device was selected and receive its integer id.
''' </summary>
Public Interface IDeviceCallback
    Sub DeviceSelected(ByVal pId As Integer)
End Interface
