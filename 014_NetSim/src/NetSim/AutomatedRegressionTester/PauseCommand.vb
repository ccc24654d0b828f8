' Pause command bound to a device. Its summary shows the text after "Pause ", and its executer
' comes from GetPauseCommandExecuter.
Imports System.Xml.Serialization

Namespace NetSim.AutomatedRegressionTester
Public Class PauseCommand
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

    Public Overrides Function ToString() As String
        ' For example, text "5" gives the summary "Pause 5".
        Return String.Format("Pause {0}", Text)
    End Function

    Public Overrides Function GetCommandExecuter(ByVal factory As ICommandExecuterFactory) As ICommandExecuter
        Return factory.GetPauseCommandExecuter(Me)
    End Function

End Class
End Namespace
