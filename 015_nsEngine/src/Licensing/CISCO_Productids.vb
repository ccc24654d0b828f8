Namespace Licensing
''' <summary>
''' Each course class pairs a product code with its display title. The fields are Shared and
''' writable, so assigning one changes it for every caller.
''' </summary>
Public Class Icnd1Course100101
    Public Shared Course100101Code As String = "CIS-NS-MH-100101-01"
    Public Shared Course100101Title As String = "NetSim for ICND1 100-101: BelsaDex-Hill Education Edition 10347"
End Class

Public Class Icnd1Course200101
    Public Shared Course200101Code As String = "CIS-NS-MH-200101-01"
    Public Shared Course200101Title As String = "NetSim for ICND1 200-101: BelsaDex-Hill Education Edition 10348"
End Class

Public Class Icnd1Course200120
    Public Shared Course200120Code As String = "CIS-NS-MH-200120-01"
    Public Shared Course200120Title As String = "NetSim for ICND1 200-120: BelsaDex-Hill Education Edition 10349"
End Class


End Namespace
