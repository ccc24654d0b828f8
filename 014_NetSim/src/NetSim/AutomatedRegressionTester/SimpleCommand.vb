Namespace NetSim.AutomatedRegressionTester
''' <summary>
''' Represents a simple command to execute
''' </summary>
Public Class SimpleCommand
    Inherits BaseCommand

    ''' <summary>
    ''' Gets or sets the text of the command.
    ''' </summary>
    Property Text() As String

    ''' <summary>
    ''' A summary of what will be execute.
    ''' </summary>
    ''' <value>The summary.</value>
    <Xml.Serialization.XmlIgnore()>
    Public ReadOnly Property Summary As String
        Get
            Return Me.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Returns a <see cref="System.String" /> that represents this instance.
    ''' </summary>
    ''' <returns>A <see cref="System.String" /> that represents this instance.</returns>
    Public Overrides Function ToString() As String
        ' Summary and ToString are just Text, so both are Nothing when Text was never set.
        Return Me.Text
    End Function

    Private Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Text is left unset; it must be assigned before the command is shown or run.
    ''' </summary>
    Public Sub New(ByVal deviceID As Integer)
        Me.New()
        Me.DeviceID = deviceID
    End Sub

    Public Sub New(ByVal deviceID As Integer, ByVal text As String)
        Me.New()
        Me.DeviceID = deviceID
        Me.Text = text
    End Sub
    Public Overrides Function GetCommandExecuter(factory As ICommandExecuterFactory) As ICommandExecuter
        Return factory.GetSimpleCommandExecuter(Me)
    End Function
End Class
End Namespace
