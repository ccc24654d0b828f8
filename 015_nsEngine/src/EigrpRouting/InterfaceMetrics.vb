Namespace EigrpRouting

''' <summary>
''' Represents the configuration inputs to the EIGRP metric formula.
''' </summary>
Friend Class InterfaceMetrics
    Inherits Api.NegatableFlag

    ''' <summary>
    ''' None of these values is validated here, so any Integer is accepted.
    ''' </summary>
    Public Property Bandwidth As Integer
    Public Property Delay As Integer
    Public Property Reliability As Integer
    Public Property Load As Integer
    Public Property Mtu As Integer

End Class

End Namespace
