' ThrowIf.Argument.IsNull throws ArgumentNullException, carrying the given name, when the argument
' is Nothing.
Namespace NetSim.AutomatedRegressionTester
Class ThrowIf

  Class Argument

    Public Shared Sub IsNull(ByVal argument As Object, ByVal argumentName As String)
      If argument Is Nothing Then Throw New ArgumentNullException(argumentName)
    End Sub

  End Class

End Class
End Namespace
