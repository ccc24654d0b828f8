''' <summary>
''' Code-behind for an IPv4 properties view; it declares no members.
''' </summary>
Public Class IPv4PropertiesView

End Class
