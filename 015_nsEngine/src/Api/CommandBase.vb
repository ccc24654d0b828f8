Namespace Api
    ''' <summary>
    ''' A show or config command that writes its lines to a CommandOutput.
    ''' </summary>
    Friend Interface CommandBase
        Sub WriteRoutes(ByVal output As CommandOutput)
    End Interface

    ''' <summary>
    ''' Where a command writes its text (ConfigBuilder). Each call returns the output for chaining.
    ''' </summary>
    Friend Interface CommandOutput
        Function Append(ByVal text As String) As CommandOutput
        Function AppendFormat(ByVal format As String, ByVal ParamArray args As Object()) As CommandOutput
        Function AppendLine() As CommandOutput
        Function AppendLine(ByVal text As String) As CommandOutput
    End Interface
End Namespace
