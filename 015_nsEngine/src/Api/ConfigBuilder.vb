' Accumulates text in a single StringBuilder behind the CommandOutput interface. Each Append
' method returns this same instance so calls can be chained, and ToString yields everything
' written so far in call order.
Namespace Api
    Friend Class ConfigBuilder
        Implements CommandOutput

        Private ReadOnly mBuilder As System.Text.StringBuilder

        Public Sub New()
            mBuilder = New System.Text.StringBuilder()
        End Sub

        Public Function Append(ByVal text As String) As CommandOutput Implements CommandOutput.Append
            mBuilder.Append(text)
            Return Me
        End Function

        ''' <summary>
        ''' Placeholders are resolved at once by StringBuilder.AppendFormat, so a mismatched format
        ''' string throws here rather than at ToString.
        ''' </summary>
        Public Function AppendFormat(ByVal format As String, ByVal ParamArray args As Object()) As CommandOutput Implements CommandOutput.AppendFormat
            mBuilder.AppendFormat(format, args)
            Return Me
        End Function

        Public Function AppendLine() As CommandOutput Implements CommandOutput.AppendLine
            mBuilder.AppendLine()
            Return Me
        End Function

        Public Function AppendLine(ByVal text As String) As CommandOutput Implements CommandOutput.AppendLine
            mBuilder.AppendLine(text)
            Return Me
        End Function

        Public Overrides Function ToString() As String
            Return mBuilder.ToString()
        End Function
    End Class
End Namespace
