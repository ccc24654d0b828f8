' Describes a network setup: counts of devices by kind, plus a list of per-device entries that
' each hold a file number, a GUID and a setup-wizard flag.
Namespace nsEngine
    Public Class NetworkConfig

        Public Property NumberOfDevices As Integer
        Public Property NumberOfRouters As Integer
        Public Property NumberOfSwitches As Integer
        Public Property NumberOfPCs As Integer
        Public Property Devices As New List(Of DeviceConfig)

        Public Class DeviceConfig

            Public Property FileNumber As Integer
            Public Property DeviceGuid As Guid
            Public Property LoadSetupWizard As Boolean
            Public Sub New()

            End Sub
            Public Sub New(fileNumber As Integer, deviceGuid As Guid)
                Me.FileNumber = fileNumber
                Me.DeviceGuid = deviceGuid

            End Sub
        End Class

        ''' <summary>
        ''' Only appends to Devices; the count properties are not updated here and must be set
        ''' separately.
        ''' </summary>
        Public Sub AddDevice(fileNumber As Integer, id As Guid)
            Devices.Add(New DeviceConfig(fileNumber, id))
        End Sub

    End Class
End Namespace
