Namespace Global.NetSim.Grade

    ''' <summary>
    ''' How a graded line compares: in both configurations, only in the expected one, or only in
    ''' the submitted one.
    ''' </summary>
    Public Enum DiffType
        Same
        Missing
        Extra
    End Enum

End Namespace
