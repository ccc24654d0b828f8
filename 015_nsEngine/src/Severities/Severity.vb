Namespace Severities
    ''' <summary>
    ''' Normal is 0, so an unassigned Severity reads as Normal.
    ''' </summary>
    Public Enum Severity As Integer
        Normal = 0
        Warning = 1
        Critical = 2
        ' Kinds of line in a configuration diff; an unchanged line is a normal one.
        Unchanged = Normal
        Inserted = 3
        Deleted = 4
    End Enum
End Namespace
