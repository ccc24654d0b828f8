Namespace BgpAttributes
    ''' <summary>
    ''' Igp is 0, so an unassigned BgpOrigin reads as Igp.
    ''' </summary>
    Friend Enum BgpOrigin As Integer
        Egp = 1
        Igp = 0
        Incomplete = 2
    End Enum

    Friend Enum ToggleState As Integer
        [On] = 1
        Off = 0
    End Enum

    ''' <summary>
    ''' The values are explicit, so member order has no effect. Reserved is 0 and is the default.
    ''' </summary>
    Friend Enum BgpStatusCode As Integer
        Status12 = 12
        Status9 = 9
        Status4 = 4
        Status11 = 11
        Status1 = 1
        Status2 = 2
        Status5 = 5
        Status8 = 8
        Status13 = 13
        Status6 = 6
        Status10 = 10
        Status7 = 7
        Reserved = 0
        Status3 = 3
        ' The codes the table output and the peers test for: valid (*), best (>, also
        ' PATH_SELECTED), internal (i, also iBGP) and atomic aggregate.
        Valid = 14
        Best = 15
        PATH_SELECTED = 15
        Internal = 16
        iBGP = 16
        AtomicAggregate = 17
    End Enum
End Namespace
