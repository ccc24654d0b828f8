' Root of the serializable regression-test command hierarchy. The XmlInclude list lets
' XmlSerializer write and read each listed subclass through a BaseCommand reference. A subclass
' returns its executer by handing itself to the factory method for its own type.
Imports System.Xml.Serialization

Namespace NetSim.AutomatedRegressionTester
<XmlInclude(GetType(PingCommand)), _
XmlInclude(GetType(SimpleCommand)), _
XmlInclude(GetType(InstantDebugCommand)), _
XmlInclude(GetType(DelayedDebugCommand)), _
XmlInclude(GetType(TracertCommand)), _
XmlInclude(GetType(PauseCommand)), _
XmlInclude(GetType(CtrlShift6XCommand)), _
XmlInclude(GetType(IpconfigCommand)), _
XmlInclude(GetType(TracerouteCommand)), _
XmlInclude(GetType(NoteCommand)), _
XmlInclude(GetType(ShowCommand))> _
Public MustInherit Class BaseCommand
    Implements ICommandExecuterProvider

    Public Property DeviceID As Integer

    Public MustOverride Function GetCommandExecuter(ByVal factory As ICommandExecuterFactory) As ICommandExecuter Implements ICommandExecuterProvider.GetCommandExecuter

End Class
End Namespace
