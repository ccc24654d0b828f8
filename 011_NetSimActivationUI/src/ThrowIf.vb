''' <summary>
''' A helper class for throwing exceptions on conditions.
''' </summary>
''' <remarks>
''' Use this class for simple argument validation checks (null checks etc.) or state checks of the calling object (for example: if a property of the calling type is set correctly to some value.) 
''' </remarks>
Friend NotInheritable Class ThrowIf
    ''' <summary>
    ''' The private constructor keeps this class a holder of shared checks that cannot be
    ''' instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A helper class for throwing exceptions on conditions related to arguments passed.
    ''' </summary>
    Public NotInheritable Class Argument
        ''' <summary>
        ''' The same applies here: only the shared checks are meant to be called.
        ''' </summary>
        Private Sub New()
        End Sub


        ''' <summary>
        ''' Throws an <see cref="System.ArgumentNullException"/> if the argument is null.
        ''' </summary>
        ''' <param name="argument">The argument.</param>
        ''' <param name="argumentName">The name of the argument.</param>
        Public Shared Sub IsNull(argument As Object, argumentName As String)
            ' Only a null reference fails. An empty string or a zero passes. argumentName
            ' becomes the ParamName of the exception.
            If (argument Is Nothing) Then
                Throw New ArgumentNullException(argumentName)
            End If
        End Sub


    End Class

End Class
