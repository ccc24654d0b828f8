' Three ranked levels from Low 0 to High 2, so a larger value ranks higher.
Namespace ProductCatalog
    Public Enum Priority As Integer
        Low = 0
        Medium = 1
        High = 2
    End Enum
End Namespace
