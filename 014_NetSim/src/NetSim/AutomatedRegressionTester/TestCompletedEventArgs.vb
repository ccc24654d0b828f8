Namespace NetSim.AutomatedRegressionTester
''' <summary>
''' Event arguments for test completion.
''' </summary>
Public Class TestCompletedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The test that was completed
    ''' </summary>
    Property Test As ITestScript

    ''' <summary>
    ''' The results of the test.
    ''' </summary>
    Property Results As TestResults
End Class
End Namespace
