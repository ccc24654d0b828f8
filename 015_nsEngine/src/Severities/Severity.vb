Namespace Severities
    ''' <summary>
    ''' Normal is 0, so an unassigned Severity reads as Normal.
    ''' </summary>
    Public Enum Severity As Integer
        Normal = 0
        Warning = 1
        Critical = 2
    End Enum
End Namespace
