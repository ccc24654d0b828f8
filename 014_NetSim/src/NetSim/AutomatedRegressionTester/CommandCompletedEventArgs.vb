Namespace NetSim.AutomatedRegressionTester
''' <summary>
''' Event arguments for a command that an executer has finished.
''' </summary>
Public Class CommandCompletedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The command that was executed.
    ''' </summary>
    Property Command As BaseCommand

    ''' <summary>
    ''' True when the command passed.
    ''' </summary>
    Property Result As Boolean

    ''' <summary>
    ''' The device output the result was judged on; Nothing when none was collected.
    ''' </summary>
    Property Output As String
End Class
End Namespace
