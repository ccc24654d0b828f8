Namespace NetworkDesigner.Miscellaneous
''' <summary>
''' A device the user added to a design, kept in the recent devices list (saved as XML) so it can be
''' dragged onto a topology again with the same options.
''' </summary>
Public Class RecentDevice
    Public Property ID As Integer
    Public Property Name As String
    Public Property DeviceType As String
    Public Property DeviceData As DeviceSelection
End Class
End Namespace
