' Four device kinds; Router has value zero, so an unset value reads as Router.
Namespace NetworkDesigner.Devices

    Public Enum DeviceTypes
        Router
        Switch
        PC
        Cloud
    End Enum

End Namespace
