''' <summary>
''' Demo startup: loads user settings through Common, then builds a system manager with no switch
''' and keeps it.
''' </summary>
Public Class DemoStartupProcess
    Implements IStartupProcess

    Private mSystemManager As nsEngine.SystemManager

    Public Sub Run() Implements IStartupProcess.Run
        '******** Load user settings ********
        Common.MyUserSettings()

        '******* Load system manager *******
        mSystemManager = New nsEngine.SystemManager()
    End Sub

End Class
