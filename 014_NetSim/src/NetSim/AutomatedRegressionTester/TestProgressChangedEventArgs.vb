Namespace NetSim.AutomatedRegressionTester
''' <summary>
''' Event arguments for test progress changing.
''' </summary>
Public Class TestProgressChangedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' The number of operations completed.
    ''' </summary>
    Property Current As Integer

End Class
End Namespace
