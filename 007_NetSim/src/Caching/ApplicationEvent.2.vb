Imports TinCan

Namespace Caching

    ''' <summary>
    ''' Creates a who(agent)-did-what(verb)-whom(activity[object]) statement.
    ''' </summary>
    Public Class ApplicationEvent
        Inherits NetSimStatement

        ''' <summary>
        ''' Gets or sets the name of the event.
        ''' </summary>
        ''' <value>System.String.</value>
        Public Property EventName As String

        ''' <summary>
        ''' Gets or sets the activity name for statement attempting to be stored in the LRS.
        ''' </summary>
        ''' <value>System.String.</value>
        Public Property ActivityName As String

        ''' <summary>
        ''' Converts this object to a <see cref="Statement"/>.
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function ToTinCanStatement() As Statement
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
