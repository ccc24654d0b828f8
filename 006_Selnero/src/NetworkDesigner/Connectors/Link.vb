Imports System.Windows.Controls

Namespace NetworkDesigner.Connectors
''' <summary>
''' A link drawn as one element of its own between two devices, which a PathManager keeps beside
''' its plain paths, such as a SerialLink.
''' </summary>
Public MustInherit Class Link
    Inherits Canvas
End Class
End Namespace
