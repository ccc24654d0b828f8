Namespace nsEngine
''' <summary>
''' The device a setup wizard runs on: it shows the wizard's text and answers its questions.
''' </summary>
Public Interface ISetupWizardEventHandler
    Sub OutputReceived(ByVal sender As Object, ByVal e As OutputReceivedEventArgs)
    Function IsFirstRun() As Boolean
    ReadOnly Property Hostname As String
    Function GetInterfaceNameList() As List(Of String)
    Function GetInterfaceSummary() As String
    Function IsInterfaceNameValid(ByVal pName As String) As Boolean
End Interface

''' <summary>
''' A component whose messages the device writes to its log (RegisterOutputter).
''' </summary>
Friend Interface IMessageOutputter
    Event OutputMessage As EventHandler(Of Api.ChangeEventArgs)
End Interface
End Namespace
