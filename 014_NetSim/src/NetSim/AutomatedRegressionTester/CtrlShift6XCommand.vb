' Command holding a device ID and a text. Its summary is that text, and it gets its executer by
' passing itself to GetCtrlShift6XCommandExecuter.
Imports System.Xml.Serialization

Namespace NetSim.AutomatedRegressionTester
Public Class CtrlShift6XCommand
    Inherits BaseCommand

    Public Property Text As String

    <XmlIgnore()>
    Public ReadOnly Property Summary As String
        Get
            Return Me.ToString()
        End Get
    End Property

    Private Sub New()
    End Sub

    Public Sub New(ByVal deviceID As Integer)
        Me.DeviceID = deviceID
    End Sub

    Public Sub New(ByVal deviceID As Integer,
                   ByVal text As String)
        Me.DeviceID = deviceID
        Me.Text = text
    End Sub

    ''' <summary>
    ''' Returns Text unchanged, so Summary is Nothing when the command was built without a text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Text
    End Function

    Public Overrides Function GetCommandExecuter(ByVal factory As ICommandExecuterFactory) As ICommandExecuter
        Return factory.GetCtrlShift6XCommandExecuter(Me)
    End Function

End Class
End Namespace
